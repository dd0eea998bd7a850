Imports ProcesosClienteTaltatecSocios

Public Class PantallasTests

    Public Sub New()
        ' Socios are cleared too, because each test inserts its own rows with fixed idSocio
        ' values.
        Bd("delete from movimientosrecibos; delete from recibos; delete from socios")
    End Sub

    <Fact>
    Public Sub Tablas_MuestranYGuardanSusFilas()
        Bd("insert into socios (idSocio, Nombre) values (1, 'Ana')")
        Dim s As frmSocios = Abre("Socios")
        Dim t As DataTable = s.dg.DataSource
        t.Rows(0)("Nombre") = "Ana María"
        ' The new row gets Nothing for idSocio. Saving must write both the edited name and the
        ' inserted row.
        t.Rows.Add(Nothing, "Luis")
        s.btnGuardar.PerformClick()
        Assert.Equal("Ana María|Luis", Texto(Bd("select Nombre from socios")))
    End Sub

    <Fact>
    Public Sub Busquedas_PorNombreOPorNIFYAvisaSinTexto()
        Bd("insert into socios (idSocio, Nombre, NIF) values (1, 'Ana Pérez', '11111111H'), (2, 'Luis Gil', '22222222J')")
        Dim b As frmSelecEntidades = Abre("Búsquedas")
        ' Searching with an empty box is expected to give 1 from Dialogos.
        Assert.Equal(1, Dialogos(AddressOf b.btnBuscar.PerformClick))
        ' The lower-case "pérez" must find "Ana Pérez", and the fragment "2222" must find only
        ' Luis through his NIF.
        b.txtBuscar.Text = "pérez"
        b.btnBuscar.PerformClick()
        Assert.Equal("1", Columna(b, "idSocio"))
        b.txtBuscar.Text = "2222"
        b.btnBuscar.PerformClick()
        Assert.Equal("2", Columna(b, "idSocio"))
    End Sub

End Class
