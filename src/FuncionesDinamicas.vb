' Supplies static entry points that share one signature (parent form, configuration data,
' connection data, session data and a free-form parameter string), so each can be invoked the same
' way. Most create a form from ProcesosClienteTaltatecSocios, copy the four context values into
' it, attach its tab page to the parent's tab control through AddTabPage, make it an MDI child and
' show it. AbrirAp instead chooses the form type by name at run time and sets it up through late
' binding in AbrirFrm. The remaining entry points open no form and pass only the connection data
' to shared routines.
Imports tsl5.Datos
Imports tsl5.Rutinas

Public Class FuncionesDinamicas

    ''' <summary>
    ''' Ends the whole process at once with exit code 0 and ignores every argument.
    ''' </summary>
    Public Shared Sub Salir(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        System.Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' The context values are assigned before Show because Show raises the form's Load event, so
    ''' values set later would not be there while it loads.
    ''' </summary>
    Public Shared Sub AbrirSocios(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmSocios
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        ' FormularioPadre is declared as Form, but AddTabPage expects frminicio, so this relies on
        ' an implicit narrowing conversion; a parent of any other type raises InvalidCastException
        ' here, before the form is shown.
        AddTabPage(f.tp, FormularioPadre)
        ' The tab page is added before the form becomes an MDI child and is shown, the same order
        ' every opener here follows.
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub AbrirEnumeraciones(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmEnumeraciones
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub AbrirBusquedas(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmSelecEntidades
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub AbrirOrganosDirectivos(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmOrganosDirectivos

        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub AbrirPlantillas(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmPlantillas

        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub AbrirPermisos(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmPermisos

        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()

    End Sub

    ''' <summary>
    ''' The type named by Tipo must have a public parameterless constructor, because GetConstructor
    ''' with an empty type array returns Nothing otherwise and the following Invoke then fails with
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Sub AbrirAp(ByVal Tipo As String, ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim t As Type = FindType(Tipo)
        Dim o As Object = t.GetConstructor(New Type() {}).Invoke(New Object() {})
        AbrirFrm(o, FormularioPadre, dcfg, dcn, dsc, OtrosParametros)
    End Sub

    ''' <summary>
    ''' F is typed as Object, so every member access below is resolved at run time; the object must
    ''' expose dcfg, dcn, dsc, OtrosParametros, tp, MdiParent and Show, or a MissingMemberException
    ''' is raised partway through setup.
    ''' </summary>
    Public Shared Sub AbrirFrm(ByVal F As Object, ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)

        F.dcfg = dcfg
        F.dcn = dcn
        F.dsc = dsc
        F.OtrosParametros = OtrosParametros

        ' F.tp is evaluated at run time and converted to TabPage, so tp must hold a TabPage for
        ' the call to succeed.
        AddTabPage(F.tp, FormularioPadre)
        F.MdiParent = FormularioPadre
        F.Show()

    End Sub

    ''' <summary>
    ''' Follows the same create, assign, attach and show order as the other openers, differing only
    ''' in the form type created.
    ''' </summary>
    Public Shared Sub GenerarRecibosCuota(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmGeneracionRecibosOrdinarios
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub GenerarCuadernoAEB(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmEnvioRecibosABanco
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub EnvioCartasDeRecibos(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmComunicacionesDeRecibos
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub BajaSocios(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmBajaSocios
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub AbrirRecibos(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmRecibos
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    Public Shared Sub AbrirCuotas(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        Dim f As New ProcesosClienteTaltatecSocios.frmCuotas
        f.dcfg = dcfg
        f.dcn = dcn
        f.dsc = dsc
        f.OtrosParametros = OtrosParametros

        AddTabPage(f.tp, FormularioPadre)
        f.MdiParent = FormularioPadre
        f.Show()
    End Sub

    ''' <summary>
    ''' Adds the page to the parent's tcFormularios, selects it so the new form's tab is the one in
    ''' front, then shows the tab control, which may have been hidden while it held no pages.
    ''' </summary>
    Friend Shared Sub AddTabPage(ByVal tp As TabPage, ByVal FormularioPadre As frminicio)
        Try
            With FormularioPadre.tcFormularios
                ' A TabPage can belong to only one tab control's collection, so each call needs a
                ' tab page that is not already placed elsewhere.
                .TabPages.Add(tp)
                .SelectedTab = tp
            End With
            FormularioPadre.tcFormularios.Visible = True
        Catch ex As Exception
            ' Any failure is rethrown as a new exception whose message joins the original message,
            ' its stack trace and a location suffix, with the original kept as InnerException so
            ' callers can still inspect it.
            Throw New Exception(ex.Message & vbCrLf & ex.StackTrace & ". En AddTabPage", ex)
        End Try
    End Sub

    ''' <summary>
    ''' These entry points open no form and pass only dcn on; FormularioPadre, dcfg, dsc and
    ''' OtrosParametros are accepted only to match the shared signature.
    ''' </summary>
    Public Shared Sub ImportarDatos(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios.ImportarDatos(dcn)
    End Sub

    ''' <summary>
    ''' Like ImportarDatos, this hands only the connection data to the shared routine of the same
    ''' name.
    ''' </summary>
    Public Shared Sub CorrigeSocios8(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios.CorrigeSocios8(dcn)
    End Sub

    ''' <summary>
    ''' Runs the shared InformeGlobal routine on the same connection data, with no form or tab page
    ''' involved.
    ''' </summary>
    Public Shared Sub InformeGlobal(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios.InformeGlobal(dcn)
    End Sub

    Public Shared Sub InformeDevueltosPendientes(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios.InformeDevueltosPendientes(dcn)
    End Sub

    ''' <summary>
    ''' Passes only the connection data to RecalculaIBAN, so the routine gets no session or
    ''' configuration values from here.
    ''' </summary>
    Public Shared Sub RecalculaIBAN(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios.RecalculaIBAN(dcn)
    End Sub

    ''' <summary>
    ''' The last forwarding entry point; like the others, it lets any exception from the shared
    ''' routine pass unchanged to its caller.
    ''' </summary>
    Public Shared Sub Corrigemoveco(ByVal FormularioPadre As Form, ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String)
        ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios.Corrigemoveco(dcn)
    End Sub

End Class
