''' <summary>One receipt in state MOVREC.GR for each socio of a cuota who isn't off.</summary>
Public Class frmGeneracionRecibosOrdinarios
    Inherits frmBase

    Friend WithEvents cboCuota As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Friend txtConcepto As New TextBox With {.Width = 250}
    Friend WithEvents btnGenerar As New Button With {.Text = "Generar"}

    Public Sub New()
        MyBase.New("Generación de recibos ordinarios")
        pnlControles.Controls.AddRange({New Label With {.Text = "Cuota", .AutoSize = True}, cboCuota, New Label With {.Text = "Concepto", .AutoSize = True}, txtConcepto, btnGenerar})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' ValueMember is set before the DataSource, so SelectedValue is the idCuota.
        cboCuota.DisplayMember = "Descripcion"
        cboCuota.ValueMember = "idCuota"
        cboCuota.DataSource = ProcesosClienteTaltatecSocios.Consulta(Conexion(), "select idCuota, Descripcion from cuotas")
        ' No cuota is chosen at first, which the check in btnGenerar_Click relies on.
        cboCuota.SelectedIndex = -1
    End Sub

    ''' <summary>The grid shows the socios who get a receipt.</summary>
    Private Function SociosDeCuota() As DataTable
        ' Each row carries the cuota's Importe and the socio's own idFormaPago, which the receipt
        ' copies. Socios with a FechaBaja get no receipt.
        Return Carga("select s.idSocio, s.Nombre, s.idFormaPago, c.Importe from socios s join cuotas c on c.idCuota=s.idCuota where s.idCuota=@p0 and s.FechaBaja is null", cboCuota.SelectedValue)
    End Function

    Private Sub cboCuota_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCuota.SelectedIndexChanged
        SociosDeCuota()
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerar.Click
        If cboCuota.SelectedIndex < 0 Then
            MsgBox("Elija la cuota de los recibos.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The socios are queried again at the click, so the receipts match the grid as it then
        ' stands.
        Dim socios = SociosDeCuota()
        Using cn = Conexion()
            ' Comando does not open the connection, and ExecuteNonQuery needs it open.
            cn.Open()
            For Each s As DataRow In socios.Rows
                Dim cmd = ProcesosClienteTaltatecSocios.Comando(cn, "insert into recibos (idSocio, Concepto, Importe, FechaEmision, idFormaPago) values (@p0, @p1, @p2, now(), @p3)", s("idSocio"), txtConcepto.Text, s("Importe"), s("idFormaPago"))
                cmd.ExecuteNonQuery()
                ' LastInsertedId is the new receipt's generated code, read from this command
                ' before CambiaEstado inserts its movement. The receipt has no state until that
                ' movement makes it MOVREC.GR.
                ProcesosClienteTaltatecSocios.CambiaEstado(cn, cmd.LastInsertedId, "MOVREC.GR")
            Next
        End Using
        ' The count is the number of socios found, one receipt each.
        MsgBox(socios.Rows.Count & " recibos generados.", MsgBoxStyle.Information)
    End Sub

End Class
