''' <summary>Sets a socio's FechaBaja.</summary>
Public Class frmBajaSocios
    Inherits frmBase

    ''' <summary>
    ''' Only socios without FechaBaja are listed, so after the reload the socio just given baja
    ''' leaves the grid.
    ''' </summary>
    Const SqlSocios As String = "select idSocio, Nombre, NIF, FechaAlta from socios where FechaBaja is null"
    Friend txtCodigo As New TextBox
    Friend dtpFecha As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Friend WithEvents btnBaja As New Button With {.Text = "Dar de baja", .AutoSize = True}

    Public Sub New()
        MyBase.New("Bajas de socios")
        pnlControles.Controls.AddRange({New Label With {.Text = "Código de socio", .AutoSize = True}, txtCodigo, dtpFecha, btnBaja})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Carga(SqlSocios)
    End Sub

    Private Sub btnBaja_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBaja.Click
        Using cn = Conexion()
            ' The code is trimmed here and in the update, so both statements find the same socio.
            Dim socio = ProcesosClienteTaltatecSocios.Consulta(cn, "select FechaBaja from socios where idSocio=@p0", txtCodigo.Text.Trim)
            If socio.Rows.Count = 0 Then
                MsgBox("No hay ningún socio con el código " & txtCodigo.Text & ".", MsgBoxStyle.Exclamation)
            ElseIf Not IsDBNull(socio.Rows(0)("FechaBaja")) Then
                MsgBox("El socio ya está de baja desde " & socio.Rows(0)("FechaBaja") & ".", MsgBoxStyle.Exclamation)
            Else
                ' Only the date part of the picker is stored.
                ProcesosClienteTaltatecSocios.Ejecuta(cn, "update socios set FechaBaja=@p0 where idSocio=@p1", dtpFecha.Value.Date, txtCodigo.Text.Trim)
                MsgBox("Socio dado de baja.", MsgBoxStyle.Information)
            End If
        End Using
        Carga(SqlSocios)
    End Sub

End Class
