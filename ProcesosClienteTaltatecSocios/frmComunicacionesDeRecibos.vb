''' <summary>A letter from a plantilla for each unpaid receipt in state MOVREC.DV, all in one text file.</summary>
Public Class frmComunicacionesDeRecibos
    Inherits frmBase

    Friend cboPlantilla As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Friend txtFichero As New TextBox With {.Width = 300}
    Friend WithEvents btnGenerar As New Button With {.Text = "Generar"}

    Public Sub New()
        MyBase.New("Cartas de recibos devueltos")
        pnlControles.Controls.AddRange({New Label With {.Text = "Plantilla", .AutoSize = True}, cboPlantilla, New Label With {.Text = "Fichero", .AutoSize = True}, txtFichero, btnGenerar})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The list shows each plantilla's Nombre, and SelectedValue is its Texto, the body of the
        ' letter.
        cboPlantilla.DisplayMember = "Nombre"
        cboPlantilla.ValueMember = "Texto"
        cboPlantilla.DataSource = ProcesosClienteTaltatecSocios.Consulta(Conexion(), "select Nombre, Texto from plantillas")
        ' No plantilla is chosen at first, which the check in btnGenerar_Click relies on.
        cboPlantilla.SelectedIndex = -1
        Carga(ProcesosClienteTaltatecSocios.SqlDevueltosPendientes)
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerar.Click
        If cboPlantilla.SelectedIndex < 0 Then
            MsgBox("Elija la plantilla de las cartas.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The receipts are queried again at the click, so the letters match both the current data
        ' and the grid.
        Dim recibos = Carga(ProcesosClienteTaltatecSocios.SqlDevueltosPendientes)
        ' Each placeholder is replaced literally, wherever it appears. Importe uses the format
        ' 0.00 with the current culture's decimal separator, so 25.5 gives 25.50. A misspelt
        ' placeholder stays in the letter as written.
        Dim cartas = recibos.Rows.Cast(Of DataRow).Select(Function(r) cboPlantilla.SelectedValue.ToString.Replace("[Nombre]", r("Nombre").ToString).Replace("[Direccion]", r("Direccion").ToString).Replace("[Concepto]", r("Concepto").ToString).Replace("[Importe]", Format(r("Importe"), "0.00")).Replace("[Recibo]", r("codigorecibo").ToString))
        ' Each letter starts on a new page.
        File.WriteAllText(txtFichero.Text, String.Join(vbCrLf & ControlChars.FormFeed, cartas))
        ' With no receipts the file is written empty and the count is 0.
        MsgBox(recibos.Rows.Count & " cartas generadas en " & txtFichero.Text & ".", MsgBoxStyle.Information)
    End Sub

End Class
