Imports Cliente_Taltatec_Socios
Imports ProcesosClienteTaltatecSocios

Public Class InicioTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with no receipts and no
    ''' receipt movements.
    ''' </summary>
    Public Sub New()
        Bd("delete from movimientosrecibos; delete from recibos")
    End Sub

    <Fact>
    Public Sub Inicio_ConstruyeElMenuDeLaConfig()
        ' The top-level captions must come in exactly this order, so adding, renaming or
        ' reordering a menu in the configuration breaks this assertion.
        Assert.Equal({"Archivo", "Socios", "Recibos", "Informes", "Configuración"}, Arranca().MainMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(m) m.Text))
    End Sub

    <Fact>
    Public Sub Opciones_AbrenSuPantallaEnUnaPestanaTambienPorAbrirAp()
        Dim f = Arranca()
        Menu(f, "Socios")
        Menu(f, "Poner recibos pagados")
        ' MdiChildren and the tab pages both keep the order in which the options were opened, so
        ' index 0 is Socios and index 1 is the second option.
        Assert.IsType(Of frmSocios)(f.MdiChildren(0))
        Assert.IsType(Of frmPonerRecibosPagados)(f.MdiChildren(1))
        Assert.Equal({"Socios", "Poner recibos pagados"}, f.tcFormularios.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
    End Sub

    ' Run by an option whose ENS names this assembly file.
    Public Shared Sub Ens()
        ' The variable is process-wide, so the test can see from outside that the menu option
        ' really invoked this method.
        Environment.SetEnvironmentVariable("ENS", "1")
    End Sub

    <Fact>
    Public Sub Opciones_EjecutanElMetodoDeUnEnsamblado()
        Dim f = Arranca()
        ' The first item of the first menu, reached below by its caption Salir, gets a tag naming
        ' this class, the method Ens and this test assembly's path. Clicking it must then load
        ' that assembly and call Ens.
        CType(f.MainMenuStrip.Items(0), ToolStripMenuItem).DropDownItems(0).Tag = "CLASE=" & GetType(InicioTests).FullName & ";SUB=Ens;ENS=" & GetType(InicioTests).Assembly.Location
        Menu(f, "Salir")
        Assert.Equal("1", Environment.GetEnvironmentVariable("ENS"))
    End Sub

    <Fact>
    Public Sub Pestanas_MuestranSuPantallaYSeQuitanAlCerrarla()
        Dim f = Arranca()
        Menu(f, "Socios")
        Menu(f, "Cuotas")
        ' Selecting a tab shows only its own form and hides the others.
        f.tcFormularios.SelectedIndex = 0
        Assert.True(f.MdiChildren(0).Visible)
        Assert.False(f.MdiChildren(1).Visible)
        f.tcFormularios.SelectedIndex = 1
        Assert.False(f.MdiChildren(0).Visible)
        ' Closing the form itself, not its tab, must be enough to remove the tab page.
        f.MdiChildren(1).Close()
        Assert.Equal({"Socios"}, f.tcFormularios.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
    End Sub

    ' Receipt 7 moved 60 days ago and 8 moved 30 days ago, both in state estado.
    Private Function Inicio(ByVal estado As Integer, ByVal formaPago As Integer) As frmBase
        ' Both receipts share estado and formaPago and differ only in the date of their movement,
        ' so the screen opened at start-up can only choose between them by age.
        Bd("insert into recibos (codigorecibo, idFormaPago, idUltimoMovimientoEconomico) values (7, " & formaPago & ", " & estado & "), (8, " & formaPago & ", " & estado & "); " &
           "insert into movimientosrecibos values (1, 7, " & estado & ", now() - interval 60 day), (2, 8, " & estado & ", now() - interval 30 day)")
        Dim f As New frminicio
        ' Opening the main form is expected to give 1 from Dialogos. It must also leave a single
        ' child form whose first row is receipt 7, the 60-day one.
        Assert.Equal(1, Dialogos(AddressOf f.Show))
        Dim p As frmBase = f.MdiChildren.Single()
        Assert.Equal("7", Columna(p, "codigorecibo"))
        Return p
    End Function

    <Fact>
    Public Sub Inicio_PonePagadosLosEnviadosHaceMasDe58Dias()
        ' Sent receipts in state 2 with form of payment 6: only receipt 7 moves to state 3 and
        ' gets a FechaPago. Receipt 8, at 30 days, stays in state 2 without one.
        Dim p As frmPonerRecibosPagados = Inicio(2, 6)
        Dialogos(AddressOf p.btnPagados.PerformClick)
        Assert.Equal("7 3 1|8 2 0", Texto(Bd("select codigorecibo, idUltimoMovimientoEconomico, FechaPago is not null from recibos")))
    End Sub

    <Fact>
    Public Sub Inicio_PonePendientesLosCobrosDirectosDeMasDe58Dias()
        ' Receipt 7, in state 1 with form of payment 7, goes to state 5, while receipt 8 is too
        ' recent and stays in state 1.
        Dim p As frmPonerCobrosDirectosPendientes = Inicio(1, 7)
        Dialogos(AddressOf p.btnPendientes.PerformClick)
        Assert.Equal("7 5|8 1", Texto(Bd("select codigorecibo, idUltimoMovimientoEconomico from recibos")))
    End Sub

    <Fact>
    Public Sub Inicio_BastaElPermisoDelUsuarioYSinPermisoNoPregunta()
        ' With every user in group 2 and the authorisations of type USUARIO, the user's own
        ' permission is enough for the start-up prompt to appear.
        Bd("update usuarios set idGrupo=2; update autorizaciones set Tipo='USUARIO'")
        Try
            Inicio(2, 6)
            Bd("update autorizaciones set Tipo='GRUPO'")
            ' Once the authorisations are of type GRUPO, group 2 has none, so start-up shows
            ' nothing even with the same old receipts.
            Assert.Equal(0, Dialogos(AddressOf New frminicio().Show))
        Finally
            ' Puts every user back in group 1 for the tests that follow.
            Bd("update usuarios set idGrupo=1")
        End Try
    End Sub

End Class
