''' <summary>
''' The direct-collection receipts, neither paid nor annulled, in state MOVREC.GR and generated over
''' Dias days ago; the button sets them pending.
''' </summary>
Public Class frmPonerCobrosDirectosPendientes
    Inherits frmBase

    ''' <summary>
    ''' Dias must be set before the form loads, since OnLoad queries with it. Left at 0, any
    ''' matching receipt whose latest movement is already past qualifies.
    ''' </summary>
    Public Dias As Integer
    Friend WithEvents btnPendientes As New Button With {.Text = "Poner como pendientes de pago", .AutoSize = True}

    Public Sub New()
        MyBase.New("Cobros directos pendientes")
        pnlControles.Controls.Add(btnPendientes)
    End Sub

    Private Function Recibos() As DataTable
        ' FechaGeneracion is the latest FechaValor among the receipt's movements. A receipt with
        ' none gets NULL, which is never below @p0, so it is left out. With Dias = 30, only
        ' receipts whose latest movement is over 30 days old appear.
        Return Carga("select * from (select recibos.*, max(movimientosrecibos.FechaValor) as FechaGeneracion from recibos left join movimientosrecibos on movimientosrecibos.codigorecibo=recibos.codigorecibo " &
                     "where recibos.FechaAnulacion is null and recibos.FechaPago is null and recibos.idFormaPago=(select idenumeracion from enumeraciones where Codigo='FORPAG.CD') " &
                     "and recibos.idUltimoMovimientoEconomico=(select idenumeracion from enumeraciones where Codigo='MOVREC.GR') group by recibos.codigorecibo) as recibosgenerados where FechaGeneracion<@p0", Now.AddDays(-Dias))
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Recibos()
    End Sub

    Private Sub btnPendientes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPendientes.Click
        Dim lista = Recibos()
        Using cn = Conexion()
            For Each r As DataRow In lista.Rows
                ' Only the state changes and FechaPago stays empty. The last movement becomes
                ' MOVREC.PP, so the reload below drops these receipts.
                ProcesosClienteTaltatecSocios.CambiaEstado(cn, r("codigorecibo"), "MOVREC.PP")
            Next
        End Using
        MsgBox(lista.Rows.Count & " recibos puestos como pendientes de pago.", MsgBoxStyle.Information)
        Recibos()
    End Sub

End Class
