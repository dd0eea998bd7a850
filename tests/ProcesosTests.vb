Imports ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios

Public Class ProcesosTests

    Public Sub New()
        Bd("delete from movimientosrecibos; delete from recibos; delete from socios")
    End Sub

    ''' <summary>
    ''' Opens the option on a fresh main form and returns the text of the only grid on the last open
    ''' form whose caption is titulo.
    ''' </summary>
    Private Function Informe(ByVal opcion As String, ByVal titulo As String) As String
        Menu(Arranca(), opcion)
        Return Texto(Application.OpenForms.Cast(Of Form).Last(Function(x) x.Text = titulo).Controls.OfType(Of DataGridView).Single().DataSource)
    End Function

    <Fact>
    Public Sub ImportarDatos_UnSocioPorLinea()
        Dim fichero = IO.Path.GetTempFileName()
        ' The first line is the header. The empty last field leaves FechaBaja empty, and the
        ' 7-digit NIF is stored as given, not completed.
        IO.File.WriteAllLines(fichero, {"Nombre;NIF;FechaBaja", "Ana;1234567;", "Luis;12345678Z;2020-01-01"})
        Menu(Arranca(), "Importar datos", fichero)
        Assert.Equal("Ana 1234567 |Luis 12345678Z 2020-01-01", Texto(Bd("select Nombre, NIF, date_format(FechaBaja, '%Y-%m-%d') from socios")))
    End Sub

    <Fact>
    Public Sub CorrigeSocios8_CompletaLosDNI()
        ' Only the 7-digit DNI changes: 1234567 mod 23 is 19, which gives letter L, and the number
        ' is padded to eight digits. The NIF that already has its letter and the X one stay as
        ' they are.
        Bd("insert into socios (idSocio, NIF) values (1, '1234567'), (2, '12345678Z'), (3, 'X1234567L')")
        Menu(Arranca(), "Corregir NIF")
        Assert.Equal("1 01234567L|2 12345678Z|3 X1234567L", Texto(Bd("select idSocio, NIF from socios")))
    End Sub

    <Fact>
    Public Sub RecalculaIBAN_DeLosCCCDe20Digitos()
        ' Only the 20-digit CCC gets an IBAN, and the 10-digit one leaves it empty.
        Bd("insert into socios (idSocio, CCC) values (1, '21000418450200051332'), (2, '2100041845')")
        Menu(Arranca(), "Recalcular IBAN")
        Assert.Equal("1 ES9121000418450200051332|2 ", Texto(Bd("select idSocio, IBAN from socios")))
    End Sub

    <Fact>
    Public Sub ReglasDelDNIYDelIBAN()
        ' The DNI letter is the number mod 23 indexed into TRWAGMYFPDXBNJZSQVHLCKE. 12345678 gives
        ' 14, which is Z and replaces the lower-case a. 23 gives 0 (T) and 22 gives E, both padded
        ' to eight digits. Nine digits come back unchanged.
        Assert.Equal("12345678Z", NIFCorregido("12345678a"))
        Assert.Equal("00000023T", NIFCorregido("23"))
        Assert.Equal("00000022E", NIFCorregido("22"))
        Assert.Equal("123456789", NIFCorregido("123456789"))
        ' The check digits follow ISO 13616 mod 97: the CCC followed by ES00 as 142800 is
        ' 00000000000000000010142800, which mod 97 is 92, and 98 - 92 = 6, hence ES06. A non-digit
        ' or a 21st digit gives an empty string.
        Assert.Equal("ES0600000000000000000010", IBANDeCCC("00000000000000000010"))
        Assert.Equal("", IBANDeCCC("2100041845020005133A"))
        Assert.Equal("", IBANDeCCC("210004184502000513321"))
    End Sub

    <Fact>
    Public Sub Informes_RecibosPorEstadoYDevueltosSinPagar()
        Bd("insert into socios (idSocio, Nombre) values (1, 'Ana'); insert into recibos (codigorecibo, idSocio, Importe, idUltimoMovimientoEconomico, FechaPago) values (7, 1, 10, 1, null), (8, 1, 5.5, 1, null), (9, 1, 3, 4, null), (10, 1, 1, 4, now())")
        ' State 1 holds receipts 7 and 8 (10 + 5.5 = 15.50). State 4 counts 9 and 10 whether paid
        ' or not (3 + 1 = 4.00). The other states show zero.
        Assert.Equal("Generado 2 15.50|Enviado al banco 0 0.00|Pagado 0 0.00|Devuelto 2 4.00|Pendiente de pago 0 0.00", Informe("Informe global", "Informe global"))
        ' Only receipt 9 is in state 4 and unpaid, because 10 has a FechaPago.
        Assert.StartsWith("9 1 Ana", Informe("Devueltos pendientes", "Recibos devueltos pendientes"))
    End Sub

    <Fact>
    Public Sub Corrigemoveco_TomaElUltimoMovimiento()
        ' Receipt 7 holds state 1, but its latest movement, in February, is state 4. Receipt 8
        ' already matches its only movement.
        Bd("insert into recibos (codigorecibo, idUltimoMovimientoEconomico) values (7, 1), (8, 2); insert into movimientosrecibos values (1, 7, 1, '2026-01-01'), (2, 7, 4, '2026-02-01'), (3, 8, 2, '2026-01-01')")
        Menu(Arranca(), "Corregir movimientos")
        Assert.Equal("7 4|8 2", Texto(Bd("select codigorecibo, idUltimoMovimientoEconomico from recibos")))
    End Sub

End Class
