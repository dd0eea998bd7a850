''' <summary>
''' What every screen shares: the data that the menu hands in, the tab that frminicio shows for it,
''' a bar for its controls and a grid.
''' </summary>
Public Class frmBase
    Inherits Form

    Public dcfg As tsl5.Datos.DatosConfiguracionCliente
    Public dcn As tsl5.Datos.DatosConexionCliente
    Public dsc As tsl5.Datos.DatosSesionCliente
    Public OtrosParametros As String
    Public tp As New TabPage
    Friend dg As New DataGridView With {.Dock = DockStyle.Fill}
    Friend pnlControles As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
    Protected da As MySqlDataAdapter

    Public Sub New(ByVal titulo As String)
        Text = titulo
        tp.Text = titulo
        WindowState = FormWindowState.Maximized
        Controls.Add(dg)
        Controls.Add(pnlControles)
    End Sub

    Protected Function Conexion() As MySqlConnection
        Return ProcesosClienteTaltatecSocios.Conexion(dcn)
    End Function

    ''' <summary>Shows the rows of a query, whose values are @p0, @p1..., in the grid.</summary>
    Protected Function Carga(ByVal sql As String, ByVal ParamArray valores() As Object) As DataTable
        Dim t As New DataTable
        da = New MySqlDataAdapter(ProcesosClienteTaltatecSocios.Comando(Conexion(), sql, valores))
        da.Fill(t)
        dg.DataSource = t
        Return t
    End Function

End Class
