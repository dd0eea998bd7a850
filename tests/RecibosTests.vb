Imports ProcesosClienteTaltatecSocios

Public Class RecibosTests

    ' Socios 1 (FORPAG.DB) and 2 (FORPAG.CD) of cuota 1, and 3, already off.
    Public Sub New()
        ' Cuota 1 costs 30.5, the amount generated receipts take. Luis has no CCC and Eva no
        ' address.
        Bd("delete from movimientosrecibos; delete from recibos; delete from socios; delete from cuotas; delete from plantillas; insert into cuotas values (1, 'Anual', 30.5); " &
           "insert into socios (idSocio, Nombre, Direccion, CCC, idCuota, idFormaPago, FechaBaja) values (1, 'Ana', 'Calle 1', '21000418450200051332', 1, 6, null), (2, 'Luis', 'Calle 2', '', 1, 7, null), (3, 'Eva', '', '', 1, 6, '2020-01-01')")
    End Sub

    <Fact>
    Public Sub Generar_UnReciboPorSocioDeLaCuotaNoDeBaja()
        Dim g As frmGeneracionRecibosOrdinarios = Abre("Generar recibos de cuota")
        ' Generating with no cuota chosen is expected to give 1 from Dialogos.
        Assert.Equal(1, Dialogos(AddressOf g.btnGenerar.PerformClick))
        g.cboCuota.SelectedIndex = 0
        g.txtConcepto.Text = "Cuota"
        Dialogos(AddressOf g.btnGenerar.PerformClick)
        ' Eva is skipped for her FechaBaja. Each other socio gets one receipt of 30.50 with their
        ' own form of payment in state 1, plus one movement in state 1.
        Assert.Equal("1 Cuota 30.50 6 1 1|2 Cuota 30.50 7 1 1", Texto(Bd("select r.idSocio, Concepto, Importe, idFormaPago, idUltimoMovimientoEconomico, idMovimientoEconomico from recibos r join movimientosrecibos m on m.codigorecibo=r.codigorecibo")))
    End Sub

    <Fact>
    Public Sub Envio_EscribeElCuaderno19YPasaLosRecibosAEnviados()
        ' Receipts 7 and 9 belong to Ana with form of payment 6, and receipt 8 is Luis's with form
        ' 7.
        Bd("insert into recibos (codigorecibo, idSocio, Concepto, Importe, idFormaPago, idUltimoMovimientoEconomico) values (7, 1, 'Cuota', 30.50, 6, 1), (8, 2, 'Cuota', 30.50, 7, 1), (9, 1, 'Otra', 12.25, 6, 1)")
        Dim e As frmEnvioRecibosABanco = Abre("Enviar recibos al banco")
        e.txtFichero.Text = IO.Path.GetTempFileName()
        e.dtpCargo.Value = #12/31/2026#
        Dialogos(AddressOf e.btnGenerar.PerformClick)
        Dim l = IO.File.ReadAllLines(e.txtFichero.Text)
        ' Every line has 162 characters: one 5180 record, one 5380, one 5680 for each receipt sent
        ' (7 and 9, not Luis's 8), then the 5880 and 5980 totals.
        Assert.Equal({"5180 162", "5380 162", "5680 162", "5680 162", "5880 162", "5980 162"}, l.Select(Function(x) x.Substring(0, 4) & " " & x.Length))
        ' The charge date 31/12/2026 appears as 311226, in day, month, year order.
        Assert.Equal("311226ASOCIACION", l(1).Substring(22, 16))
        Assert.Equal("G12345678000000000000001Ana", l(2).Substring(4, 27))
        ' Amounts are in cents, zero-padded to ten digits, so 30.50 is 0000003050. The receipt
        ' code 7 follows in ten digits, then the concept.
        Assert.Equal("0000003050      0000000007Cuota", l(2).Substring(88, 31))
        ' The totals add 30.50 + 12.25 = 42.75 as 0000004275 over 2 receipts. The record count is
        ' 4 in the 5880 line and 6 in the 5980 line.
        Assert.Equal("0000004275      00000000020000000004", l(4).Substring(88, 36))
        Assert.Equal("0000004275      00000000020000000006", l(5).Substring(88, 36))
        ' The sent receipts 7 and 9 move to state 2, while 8 stays in state 1.
        Assert.Equal("7 2|8 1|9 2", Texto(Bd("select codigorecibo, idUltimoMovimientoEconomico from recibos")))
        ' A second run, with nothing left in state 1 for form 6, is expected to give 1 from
        ' Dialogos.
        Assert.Equal(1, Dialogos(AddressOf e.btnGenerar.PerformClick))
    End Sub

    <Fact>
    Public Sub Cartas_SoloDeLosDevueltosSinPagar()
        ' Only receipt 7 is both in state 4 and unpaid: 8 is in state 2 and 9 already has a
        ' FechaPago. The bracketed names in the template take the socio's and the receipt's
        ' fields.
        Bd("insert into plantillas (Nombre, Texto) values ('Aviso', '[Nombre], [Direccion]: [Recibo] [Concepto] [Importe]'); " &
           "insert into recibos (codigorecibo, idSocio, Concepto, Importe, idUltimoMovimientoEconomico, FechaPago) values (7, 1, 'Cuota', 30.5, 4, null), (8, 2, 'Cuota', 30.5, 2, null), (9, 2, 'Otra', 5, 4, now())")
        Dim c As frmComunicacionesDeRecibos = Abre("Cartas de recibos devueltos")
        c.txtFichero.Text = IO.Path.GetTempFileName()
        ' Generating with no template chosen is expected to give 1 from Dialogos.
        Assert.Equal(1, Dialogos(AddressOf c.btnGenerar.PerformClick))
        c.cboPlantilla.SelectedIndex = 0
        Dialogos(AddressOf c.btnGenerar.PerformClick)
        ' Format uses the current culture's decimal separator, so the expected amount matches
        ' however the letter writes it.
        Assert.Equal("Ana, Calle 1: 7 Cuota " & Format(30.5, "0.00"), IO.File.ReadAllText(c.txtFichero.Text))
    End Sub

    <Fact>
    Public Sub Baja_PoneLaFechaYRechazaDesconocidosYYaDeBaja()
        Dim b As frmBajaSocios = Abre("Bajas de socios")
        b.dtpFecha.Value = #6/30/2026#
        ' Code 99 does not exist, 3 is already off and 1 is valid, and each is expected to give 1
        ' from Dialogos.
        For Each codigo In {"99", "3", "1"}
            b.txtCodigo.Text = codigo
            Assert.Equal(1, Dialogos(AddressOf b.btnBaja.PerformClick))
        Next
        ' Only socio 1 takes the new date. Socio 3 keeps 2020-01-01, and socio 2 stays without
        ' one.
        Assert.Equal("1 2026-06-30|3 2020-01-01", Texto(Bd("select idSocio, date_format(FechaBaja, '%Y-%m-%d') from socios where FechaBaja is not null")))
    End Sub

End Class
