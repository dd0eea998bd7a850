' STAND-IN for the maker's own library tsl5, which no registry serves: only the members the client
' calls. Its sign-in only looks the configured login up in the usuarios table.

Namespace tsl5.Datos

    Public Class DatosConfiguracionCliente
    End Class

    Public Class DatosBaseDatos
        Public Servidor, DataBase, Usuario, Password, Puerto As String
    End Class

    Public Class DatosConexionCliente
        Public BasesDatos As New List(Of DatosBaseDatos)
    End Class

    Public Class DatosSesionCliente
        Public idUsuario As Integer
    End Class

End Namespace

Namespace tsl5

    Public Module bbdd

        Public Function GeneraConnectionStringMySQL(ByVal servidor As String, ByVal database As String, ByVal usuario As String, ByVal password As String, ByVal puerto As String, ByVal timeout As Integer) As String
            Return New MySqlConnectionStringBuilder With {.Server = servidor, .Database = database, .UserID = usuario, .Password = password, .Port = CUInt(puerto), .ConnectionTimeout = CUInt(timeout), .SslMode = MySqlSslMode.Disabled}.ConnectionString
        End Function

        ' Fill opens and closes a closed connection itself.
        Public Function ObtienePrimeraFilaMysql(ByVal cn As MySqlConnection, ByVal sql As String, ByVal tr As MySqlTransaction) As DataRow
            Dim t As New DataTable
            Using da As New MySqlDataAdapter(New MySqlCommand(sql, cn, tr))
                da.Fill(t)
            End Using
            If t.Rows.Count = 0 Then Return Nothing
            Return t.Rows(0)
        End Function

        Public Function FechaMySQL(ByVal fecha As Date) As String
            Return fecha.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module

    Public Module Rutinas

        Public Function Ttagi(ByVal tag As String, ByVal clave As String) As String
            For Each par In If(tag, "").Split(";"c)
                Dim i = par.IndexOf("="c)
                If i > 0 AndAlso String.Equals(par.Substring(0, i).Trim, clave, StringComparison.OrdinalIgnoreCase) Then Return par.Substring(i + 1).Trim
            Next
            Return ""
        End Function

        Public Function FindType(ByVal nombre As String) As Type
            Dim ensamblados = AppDomain.CurrentDomain.GetAssemblies().ToList()
            If Assembly.GetEntryAssembly() IsNot Nothing Then ensamblados.AddRange(Assembly.GetEntryAssembly().GetReferencedAssemblies().Select(AddressOf Assembly.Load))
            Return ensamblados.Select(Function(a) a.GetType(nombre, False, True)).FirstOrDefault(Function(t) t IsNot Nothing)
        End Function

        Public Sub InicioCliente(ByVal aplicacion As String, ByVal formulario As Form, ByVal tc As TabControl, ByVal ruta As String, ByVal rutaDesarrollo As String, ByVal accion As EventHandler, ByVal dcfg As Datos.DatosConfiguracionCliente, ByRef dcn As Datos.DatosConexionCliente, ByRef dsc As Datos.DatosSesionCliente)
            Dim cfg = XDocument.Load(If(File.Exists(rutaDesarrollo), rutaDesarrollo, ruta)).Root
            dcn = New Datos.DatosConexionCliente
            For Each b In cfg.<BaseDatos>
                dcn.BasesDatos.Add(New Datos.DatosBaseDatos With {.Servidor = b.@Servidor, .DataBase = b.@DataBase, .Usuario = b.@Usuario, .Password = b.@Password, .Puerto = b.@Puerto})
            Next

            Dim bd = dcn.BasesDatos(0)
            Dim id As Object
            Using cn As New MySqlConnection(GeneraConnectionStringMySQL(bd.Servidor, bd.DataBase, bd.Usuario, bd.Password, bd.Puerto, 60))
                Dim cmd As New MySqlCommand("select idUsuarios from usuarios where Login=@login", cn)
                cmd.Parameters.AddWithValue("@login", cfg.<Usuario>.Value)
                cn.Open()
                id = cmd.ExecuteScalar()
            End Using
            If id Is Nothing Then
                MsgBox("Usuario desconocido: " & cfg.<Usuario>.Value, MsgBoxStyle.Critical, aplicacion)
                Environment.Exit(1)
            End If
            dsc = New Datos.DatosSesionCliente With {.idUsuario = CInt(id)}

            Dim ms As New MenuStrip
            For Each m In cfg.<Menu>
                Dim menu As New ToolStripMenuItem(m.@Texto)
                For Each o In m.<Opcion>
                    Dim opcion As New ToolStripMenuItem(o.@Texto) With {.Tag = o.@Tag}
                    AddHandler opcion.Click, accion
                    menu.DropDownItems.Add(opcion)
                Next
                ms.Items.Add(menu)
            Next
            formulario.MainMenuStrip = ms
            formulario.Controls.Add(ms)
        End Sub

    End Module

End Namespace
