''' <summary>The receipts sent to the bank whose last movement is over 58 days old; the button sets them paid.</summary>
Public Class frmPonerRecibosPagados
    Inherits frmBase

    Friend WithEvents btnPagados As New Button With {.Text = "Poner como pagados", .AutoSize = True}

    Public Sub New()
        MyBase.New("Poner recibos pagados")
        pnlControles.Controls.Add(btnPagados)
    End Sub

    Private Function Recibos() As DataTable
        ' FechaEnvio is the latest FechaValor among the receipt's movements. Receipts with no
        ' movement get NULL and are left out.
        Return Carga("select * from (select recibos.*, max(movimientosrecibos.FechaValor) as FechaEnvio from recibos left join movimientosrecibos on movimientosrecibos.codigorecibo=recibos.codigorecibo " &
                     "where recibos.idUltimoMovimientoEconomico=(select idenumeracion from enumeraciones where Codigo='MOVREC.EC') group by recibos.codigorecibo) as recibosenviados where FechaEnvio<@p0", Now.AddDays(-58))
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Recibos()
    End Sub

    Private Sub btnPagados_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPagados.Click
        Dim lista = Recibos()
        Using cn = Conexion()
            For Each r As DataRow In lista.Rows
                ' FechaPago is set first, then the state. Both go through the one connection that
                ' the first Ejecuta opens.
                ProcesosClienteTaltatecSocios.Ejecuta(cn, "update recibos set FechaPago=now() where codigorecibo=@p0", r("codigorecibo"))
                ProcesosClienteTaltatecSocios.CambiaEstado(cn, r("codigorecibo"), "MOVREC.PA")
            Next
        End Using
        MsgBox(lista.Rows.Count & " recibos puestos como pagados.", MsgBoxStyle.Information)
        ' The handled receipts are now MOVREC.PA, so the reload shows only those still waiting.
        Recibos()
    End Sub

End Class
