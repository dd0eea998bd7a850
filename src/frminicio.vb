Imports tsl5.Rutinas

Public Class frminicio

    Private WithEvents fActivo As Windows.Forms.Form

    Dim bPrimerTabPagEliminado As Boolean 'Indica que el primer temp enter que se ha eliminado ha sido el primero en el tabpage (0).
    Dim datconfcli As New tsl5.Datos.DatosConfiguracionCliente
    Dim datconexcli As tsl5.Datos.DatosConexionCliente
    Dim datsesioncli As tsl5.Datos.DatosSesionCliente

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmInicio_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Environment.Exit ends the whole process, so other open windows or foreground threads
        ' cannot keep the application running after the main window closes.
        Environment.Exit(0)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub frmInicio_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Repaints the whole window on every resize, so the zoomed background image is redrawn at
        ' the new size.
        Refresh()
    End Sub

    Public Sub OcultaOmuestraLogo(ByVal f As Form)
    End Sub

    Private Sub tcFormularios_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcFormularios.SelectedIndexChanged
        Dim i As Integer
        Try
            'Cuando seleccionas un Tab entonces maximizas el formulario asociado al Tab que seleccionas y restauras el resto de formularios.
            If tcFormularios.TabPages.Count > 0 Then
                ' If the tab just removed was at index 0, the next selection change always shows
                ' MdiChildren(1). This needs at least two MDI children to remain.
                If bPrimerTabPagEliminado Then
                    'Si se ha eliminado el primer TabPage y quedan más, puede que el indice del formulario asociado haya cambiado. Segun tengo entendido, este no cambia. Entonces el segundo formulario, el del primer TabPage es el que hay que maximizar, no el primero como ocurre normalmente.
                    Me.MdiChildren(1).WindowState = Windows.Forms.FormWindowState.Maximized
                    Me.MdiChildren(1).Visible = True
                Else
                    ' This assumes tab i belongs to MDI child i, so tabs and children must be
                    ' added in the same order. Children that are not selected are hidden, not
                    ' closed.
                    For i = 0 To Me.MdiChildren.Length - 1
                        'El Tab i-ésimo esta asociado al formulario i-ésimo.
                        If i = tcFormularios.SelectedIndex Then
                            Me.MdiChildren(i).WindowState = Windows.Forms.FormWindowState.Maximized
                            Me.MdiChildren(i).Visible = True
                        Else
                            Me.MdiChildren(i).Visible = False
                        End If
                    Next i
                End If
            End If
            ' The flag is cleared after every selection change, so the special case applies only
            ' to the first change after a removal.
            bPrimerTabPagEliminado = False
        Catch ex As Exception
            Throw New System.Exception(ex.Message & vbNewLine & ex.StackTrace & ". En tcFormularios_SelectedIndexChanged", ex)
        End Try
    End Sub

    Friend Sub AddTabPage(ByVal tp As System.Windows.Forms.TabPage)
        Try
            'Añade un TabPage al TabControl y lo selecciona. Hace visible al TabControl.
            With tcFormularios
                .TabPages.Add(tp)
                .SelectedTab = tp
            End With
            tcFormularios.Visible = True
        Catch ex As Exception
            Throw New System.Exception(ex.Message & vbNewLine & ex.StackTrace & ". En AddTabPage", ex)
        End Try
    End Sub

    Friend Sub RemoveTabPage(ByVal tp As System.Windows.Forms.TabPage)
        Try
            'Elimina un TabPage y oculta el TabControl si así procede.
            bPrimerTabPagEliminado = tcFormularios.TabPages.IndexOf(tp) = 0
            tcFormularios.TabPages.Remove(tp)
            If tcFormularios.TabPages.Count = 0 Then tcFormularios.Visible = False
        Catch ex As Exception
            Throw New System.Exception(ex.Message & vbNewLine & ex.StackTrace & ". En RemoveTabPage", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the form held in fActivo is hooked, so this fires only for the MDI child that is active
    ''' when it closes.
    ''' </summary>
    Private Sub fActivo_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles fActivo.FormClosed
        Try
            ' sender is late bound, so the closing form must expose a tp member holding its tab.
            ' Any error here is discarded, so the form still closes.
            RemoveTabPage(sender.tp)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fActivo_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles fActivo.VisibleChanged
        Try
            If sender.visible Then
                OcultaOmuestraLogo(sender)
            End If
        Catch ex As Exception
            Throw New System.Exception(ex.Message & vbNewLine & ex.StackTrace & ". En fActivo_VisibleChanged", ex)
        End Try
    End Sub

    Private Sub frmInicio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim rutaconfcli As String
        Dim rutaconfclidesarrollo As String
        Dim nombreaplicacion As String
        Dim cn As MySql.Data.MySqlClient.MySqlConnection
        Dim drPermiso As DataRow
        Dim drUsuario As DataRow
        Dim idMovimientoEconomico As String
        Dim FechaLimiteMySQL As String

        rutaconfclidesarrollo = "C:\jalberen.tfs\DatosDeProgramas\Clientes\TALTATEC\TaltatecSocios\Cliente\ClienteConfig.xml"

        nombreaplicacion = "TaltatecSocios"
        rutaconfcli = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\TaltatecSocios\Cliente\ClienteConfig.xml"

        ' datconexcli and datsesioncli are used from here on, so this call must come before the
        ' connection is built.
        tsl5.Rutinas.InicioCliente(nombreaplicacion, Me, tcFormularios, rutaconfcli, rutaconfclidesarrollo, AddressOf AccionClick, datconfcli, datconexcli, datsesioncli)

        cn = New MySql.Data.MySqlClient.MySqlConnection(tsl5.bbdd.GeneraConnectionStringMySQL(datconexcli.BasesDatos(0).Servidor, datconexcli.BasesDatos(0).DataBase, datconexcli.BasesDatos(0).Usuario, datconexcli.BasesDatos(0).Password, datconexcli.BasesDatos(0).Puerto, 60))

        'Buscamos permiso
        drPermiso = tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from autorizaciones where CodigoPermiso='VAR.PONPAGREC' and OtrosPermisos=1 and Tipo='USUARIO' AND idUsuarioOgrupo=" & datsesioncli.idUsuario, Nothing)
        If drPermiso Is Nothing Then
            'No hay permisos de usuario, buscamos de grupo
            drUsuario = tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from usuarios where idUsuarios=" & datsesioncli.idUsuario, Nothing)

            drPermiso = tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from autorizaciones where CodigoPermiso='VAR.PONPAGREC' and OtrosPermisos=1 and Tipo='GRUPO' AND idUsuarioOgrupo=" & drUsuario("idGrupo").ToString, Nothing)
        End If
        ' Without either grant, neither overdue-receipt check runs.
        If Not drPermiso Is Nothing Then

            'buscamos el estado de "enviado al banco"
            idMovimientoEconomico = tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from enumeraciones where codigo='MOVREC.EC'", Nothing)("idenumeracion").ToString

            ' The limit is now minus 58 days, and the query uses a strict less-than. A receipt
            ' last moved 60 days ago qualifies; one moved 30 days ago does not.
            FechaLimiteMySQL = tsl5.bbdd.FechaMySQL(Now.AddDays(-58))

            'buscamos si hay recibos enviados al banco y con más de esa cantidad de días y sin movimiento para cambiar el estado.
            If tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from (SELECT recibos.*, max(movimientosrecibos.FechaValor) as FechaEnvio FROM asajasocios.recibos left join movimientosrecibos on movimientosrecibos.codigorecibo=recibos.codigorecibo where recibos.idUltimoMovimientoEconomico=" & idMovimientoEconomico & " group by movimientosrecibos.codigorecibo) as recibosenviados where FechaEnvio<'" & FechaLimiteMySQL & "'", Nothing) IsNot Nothing Then

                ' The 58 in this message, in both date limits and in f.Dias must stay equal.
                If MsgBox("Hay recibos enviados al banco con más de 58 días y que no han sido puesto como pagados. ¿Desea ponerlos como pagados?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Atención") = MsgBoxResult.Yes Then

                    Dim f As New ProcesosClienteTaltatecSocios.frmPonerRecibosPagados
                    f.dcfg = datconfcli
                    f.dcn = datconexcli
                    f.dsc = datsesioncli
                    ' The tab is appended before the form joins MdiChildren, which keeps tab i
                    ' paired with child i.
                    AddTabPage(f.tp, Me)
                    f.MdiParent = Me
                    f.Show()

                End If
            End If

            '#Cobros contrareembolso pendientes de pago.

            'buscamos el estado de "pendiente de generar"
            idMovimientoEconomico = tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from enumeraciones where codigo='MOVREC.GR'", Nothing)("idenumeracion").ToString

            FechaLimiteMySQL = tsl5.bbdd.FechaMySQL(Now.AddDays(-58))

            Dim idFormaPagoDire As String = cablin.clFuncionesGenericas.LeeRegistroMySQL(cn, "enumeraciones", "Codigo='FORPAG.CD'", "", 0, False, True, Nothing).Item("idenumeracion").ToString

            'Todo lo que no está "pagado" ni "anulado", de cobro directo
            'y generado hace más de 58 días.
            If tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from (SELECT recibos.*, max(movimientosrecibos.FechaValor) as FechaGeneracion FROM asajasocios.recibos left join movimientosrecibos on movimientosrecibos.codigorecibo=recibos.codigorecibo where recibos.FechaAnulacion is null and recibos.FechaPago is null and recibos.idFormaPago=" & idFormaPagoDire & " and recibos.idUltimoMovimientoEconomico=" & idMovimientoEconomico & " group by movimientosrecibos.codigorecibo) as recibosenviados where FechaGeneracion<'" & FechaLimiteMySQL & "'", Nothing) IsNot Nothing Then

                If MsgBox("Hay recibos de cobro directo genereados desde hace más de 58 días y que no han sido pagados. ¿Desea ponerlos como pendientes de pago?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Atención") = MsgBoxResult.Yes Then

                    Dim f As New ProcesosClienteTaltatecSocios.frmPonerCobrosDirectosPendientes
                    f.Dias = 58
                    f.dcfg = datconfcli
                    f.dcn = datconexcli
                    f.dsc = datsesioncli
                    AddTabPage(f.tp, Me)
                    f.MdiParent = Me
                    f.Show()

                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Reassigning fActivo moves the WithEvents handlers to the newly active child. It is Nothing
    ''' when no child is active.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub frmInicio_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate
        Try
            'El Form Activado en cada momento dentro del Mdi Padre.
            fActivo = Me.ActiveMdiChild
        Catch ex As Exception
            Throw New System.Exception(ex.Message & vbNewLine & ex.StackTrace & ". En frmInicio_MdiChildActivate", ex)
        End Try
    End Sub

    Private Sub AccionClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim nombre_clase As String
        Dim tipo As Type
        Dim ens_dll As String
        Dim nombre_metodo As String
        Dim param As String
        ' The menu item's Tag carries the keys CLASE, ENS, SUB and PAR. An empty CLASE means the
        ' item does nothing.
        nombre_clase = Ttagi(sender.tag, "CLASE")
        If nombre_clase = "" Then Exit Sub
        ens_dll = Ttagi(sender.tag, "ENS")
        If ens_dll <> "" Then

            'Have a play with the example code below. You can create an instance within a new AppDomain, call it's method with some variables, and then unload the AppDomain to clean up the stuff in-memory.

            Dim appDom As AppDomain = AppDomain.CreateDomain("prueba2", Nothing)
            Dim byteArray() As Byte = System.IO.File.ReadAllBytes(ens_dll)
            Dim _assembly As System.Reflection.Assembly = appDom.Load(byteArray)

            tipo = _assembly.GetType(nombre_clase, False, True)
            Try
                tipo.GetMethod(Ttagi(sender.tag, "SUB")).Invoke(Nothing, Nothing)
            Catch ex As Exception
                Throw New System.Exception(ex.Message & vbNewLine & ex.StackTrace & ". En AccionClick", ex)
            Finally
                AppDomain.Unload(appDom)
            End Try
            Exit Sub
        Else
            tipo = FindType(nombre_clase)
        End If

        nombre_metodo = Ttagi(sender.tag, "SUB")

        param = Ttagi(sender.tag, "PAR")

        ' Without PAR, the method receives the main form, the three data objects and the Tag. With
        ' PAR, that string is added first, so target methods must take one of these two argument
        ' lists.
        If param = "" Then
            tipo.GetMethod(nombre_metodo).Invoke(Nothing, New Object() {Me, datconfcli, datconexcli, datsesioncli, sender.tag})
        Else
            tipo.GetMethod(nombre_metodo).Invoke(Nothing, New Object() {param, Me, datconfcli, datconexcli, datsesioncli, sender.tag})
        End If
    End Sub

    ''' <summary>
    ''' This shared version lets other forms add a tab to a given main window. It follows the same
    ''' steps as the instance AddTabPage.
    ''' </summary>
    Public Shared Sub AddTabPage(ByVal tp As System.Windows.Forms.TabPage, ByVal FormularioPadre As frminicio)
        Try
            'Añade un TabPage al TabControl y lo selecciona. Hace visible al TabControl.
            With FormularioPadre.tcFormularios
                .TabPages.Add(tp)
                .SelectedTab = tp
            End With
            FormularioPadre.tcFormularios.Visible = True
        Catch ex As Exception
            Throw New System.Exception(ex.Message & vbNewLine & ex.StackTrace & ". En AddTabPage", ex)
        End Try
    End Sub

End Class
