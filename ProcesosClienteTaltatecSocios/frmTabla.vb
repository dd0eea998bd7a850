''' <summary>
''' A maintenance screen: the rows of one table in the grid; Guardar writes the new, changed and
''' deleted rows back.
''' </summary>
Public Class frmTabla
    Inherits frmBase

    Friend WithEvents btnGuardar As New Button With {.Text = "Guardar"}
    Private ReadOnly tabla As String

    Public Sub New(ByVal titulo As String, ByVal tabla As String)
        MyBase.New(titulo)
        Me.tabla = tabla
        pnlControles.Controls.Add(btnGuardar)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Carga keeps the adapter of this select in da, which Guardar needs to build its commands.
        Carga("select * from " & tabla)
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGuardar.Click
        ' This commits the cell still being edited into the DataTable; without it, that change
        ' would not be saved.
        dg.EndEdit()
        ' The builder derives insert, update and delete commands from da's select, which needs the
        ' table to have a primary key. Update sends only the rows added, changed or deleted since
        ' the load, and opens the connection itself.
        Using cb As New MySqlCommandBuilder(da)
            da.Update(CType(dg.DataSource, DataTable))
        End Using
        ' The reload shows values the server filled in, such as generated keys.
        Carga("select * from " & tabla)
    End Sub

End Class

''' <summary>
''' Each of these screens is frmTabla on one table. The first argument is only the title; the second
''' is the table name, put into the SQL as it stands.
''' </summary>
Public Class frmSocios
    Inherits frmTabla
    Public Sub New()
        MyBase.New("Socios", "socios")
    End Sub
End Class

Public Class frmEnumeraciones
    Inherits frmTabla
    Public Sub New()
        MyBase.New("Enumeraciones", "enumeraciones")
    End Sub
End Class

Public Class frmOrganosDirectivos
    Inherits frmTabla
    Public Sub New()
        MyBase.New("Órganos directivos", "organosdirectivos")
    End Sub
End Class

Public Class frmPlantillas
    Inherits frmTabla
    Public Sub New()
        MyBase.New("Plantillas", "plantillas")
    End Sub
End Class

Public Class frmPermisos
    Inherits frmTabla
    Public Sub New()
        MyBase.New("Permisos", "autorizaciones")
    End Sub
End Class

Public Class frmRecibos
    Inherits frmTabla
    Public Sub New()
        MyBase.New("Recibos", "recibos")
    End Sub
End Class

Public Class frmCuotas
    Inherits frmTabla
    Public Sub New()
        MyBase.New("Cuotas", "cuotas")
    End Sub
End Class
