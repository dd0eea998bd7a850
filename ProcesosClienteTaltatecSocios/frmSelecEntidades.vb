''' <summary>Búsquedas: the socios whose Nombre or NIF contains the text.</summary>
Public Class frmSelecEntidades
    Inherits frmBase

    Friend txtBuscar As New TextBox With {.Width = 250}
    Friend WithEvents btnBuscar As New Button With {.Text = "Buscar"}

    Public Sub New()
        MyBase.New("Búsquedas")
        pnlControles.Controls.AddRange({txtBuscar, btnBuscar})
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBuscar.Click
        If txtBuscar.Text.Trim = "" Then
            MsgBox("Escriba el nombre o el NIF que busca.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' One value serves both uses of @p0. A % or _ typed in the box acts as a LIKE wildcard.
        Carga("select * from socios where Nombre like @p0 or NIF like @p0", "%" & txtBuscar.Text.Trim & "%")
    End Sub

End Class
