''' <summary>
''' The menu's maintenance jobs and reports, which take only dcn, and the database access that the
''' screens share. Values go into the SQL as the parameters @p0, @p1...
''' </summary>
Public Class ProcesosClienteTaltatecSocios

    ''' <summary>
    ''' Lists receipts with no FechaPago whose last movement is the one coded MOVREC.DV. The report
    ''' and the letters screen both read it, and the letters screen reads codigorecibo, Nombre,
    ''' Direccion, Concepto and Importe by name, so those columns must stay.
    ''' </summary>
    Public Const SqlDevueltosPendientes As String = "select r.codigorecibo, r.idSocio, s.Nombre, s.Direccion, r.Concepto, r.Importe, r.FechaEmision from recibos r join socios s on s.idSocio=r.idSocio where r.FechaPago is null and r.idUltimoMovimientoEconomico=(select idenumeracion from enumeraciones where Codigo='MOVREC.DV')"

    ''' <summary>
    ''' Builds the connection from the first entry of BasesDatos only, with a 60-second timeout. It
    ''' returns the connection unopened, and the caller owns it.
    ''' </summary>
    Public Shared Function Conexion(ByVal dcn As tsl5.Datos.DatosConexionCliente) As MySqlConnection
        Dim bd = dcn.BasesDatos(0)
        Return New MySqlConnection(tsl5.bbdd.GeneraConnectionStringMySQL(bd.Servidor, bd.DataBase, bd.Usuario, bd.Password, bd.Puerto, 60))
    End Function

    Public Shared Function Comando(ByVal cn As MySqlConnection, ByVal sql As String, ByVal ParamArray valores() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, cn)
        For i = 0 To valores.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, valores(i))
        Next
        Return cmd
    End Function

    Public Shared Function Consulta(ByVal cn As MySqlConnection, ByVal sql As String, ByVal ParamArray valores() As Object) As DataTable
        Dim t As New DataTable
        ' The adapter opens a closed connection for the fill and closes it again, so callers need
        ' not open cn first.
        Call New MySqlDataAdapter(Comando(cn, sql, valores)).Fill(t)
        Return t
    End Function

    Public Shared Function Ejecuta(ByVal cn As MySqlConnection, ByVal sql As String, ByVal ParamArray valores() As Object) As Integer
        ' The connection is left open after the command, so a loop of calls on one connection
        ' opens it only once. The result is the affected rows, which the jobs add up for their
        ' messages.
        If cn.State <> ConnectionState.Open Then cn.Open()
        Return Comando(cn, sql, valores).ExecuteNonQuery()
    End Function

    ''' <summary>A receipt changes state by a new movement, which becomes its last one.</summary>
    Public Shared Sub CambiaEstado(ByVal cn As MySqlConnection, ByVal codigorecibo As Object, ByVal estado As String)
        ' Both statements run in one command and share @p0 and @p1. If no enumeraciones row has
        ' Codigo estado, no movement is inserted and the update sets the last movement to NULL.
        ' FechaValor is the server's now(), which Corrigemoveco and the date-filtered screens use.
        Ejecuta(cn, "insert into movimientosrecibos (codigorecibo, idMovimientoEconomico, FechaValor) select @p0, idenumeracion, now() from enumeraciones where Codigo=@p1; " &
                    "update recibos set idUltimoMovimientoEconomico=(select idenumeracion from enumeraciones where Codigo=@p1) where codigorecibo=@p0", codigorecibo, estado)
    End Sub

    ''' <summary>Inserts a socio for each line of a ';'-separated file whose first line names the socios columns.</summary>
    Public Shared Sub ImportarDatos(ByVal dcn As tsl5.Datos.DatosConexionCliente)
        Dim dlg As New OpenFileDialog With {.Title = "Fichero de socios separado por ';'"}
        If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim lineas = File.ReadAllLines(dlg.FileName)
        ' The header's names are trimmed and backquoted as column names. Each later line's fields
        ' go to them by position as @p0, @p1 and so on.
        Dim columnas = lineas(0).Split(";"c)
        Dim sql = "insert into socios (" & String.Join(",", columnas.Select(Function(c) "`" & c.Trim & "`")) & ") values (" & String.Join(",", columnas.Select(Function(c, i) "@p" & i)) & ")"
        Dim n = 0
        Using cn = Conexion(dcn)
            For Each linea In lineas.Skip(1).Where(Function(l) l.Trim <> "")
                ' Only an exactly empty field becomes NULL; a field of spaces is sent as spaces.
                ' Blank lines are skipped, and n adds each insert's affected rows.
                n += Ejecuta(cn, sql, linea.Split(";"c).Select(Function(v) If(v = "", DBNull.Value, CObj(v))).ToArray())
            Next
        End Using
        MsgBox(n & " socios importados.", MsgBoxStyle.Information)
    End Sub

    Public Shared Sub CorrigeSocios8(ByVal dcn As tsl5.Datos.DatosConexionCliente)
        Dim n = 0
        Using cn = Conexion(dcn)
            ' Every socio is read, but only those whose NIF NIFCorregido changes are written back,
            ' so a second run corrects nothing.
            For Each r As DataRow In Consulta(cn, "select idSocio, NIF from socios").Rows
                ' A NULL NIF reads as "" and comes back as "", so it is left alone. Surrounding
                ' spaces or a lowercase letter count as a change: "12345678z" becomes "12345678Z".
                Dim nif = NIFCorregido(r("NIF").ToString)
                If nif <> r("NIF").ToString Then n += Ejecuta(cn, "update socios set NIF=@p0 where idSocio=@p1", nif, r("idSocio"))
            Next
        End Using
        MsgBox(n & " NIF corregidos.", MsgBoxStyle.Information)
    End Sub

    ''' <summary>A DNI of up to 8 digits, with or without its letter, as 8 digits and its right letter; any other NIF as it is.</summary>
    Public Shared Function NIFCorregido(ByVal nif As String) As String
        ' The match is on the trimmed, upper-case text. An unmatched NIF comes back untrimmed, so
        ' CorrigeSocios8 sees no change.
        Dim m = Regex.Match(nif.Trim.ToUpper, "^(\d{1,8})[A-Z]?$")
        If Not m.Success Then Return nif
        Dim numero = CInt(m.Groups(1).Value)
        ' The number is padded to 8 digits, and the letter is the number mod 23 looked up in the
        ' DNI table. For example, "1234567" gives 1234567 mod 23 = 19, which is L, so the result
        ' is "01234567L". Any letter supplied is replaced.
        Return numero.ToString("00000000") & "TRWAGMYFPDXBNJZSQVHLCKE"(numero Mod 23)
    End Function

    Public Shared Sub InformeGlobal(ByVal dcn As tsl5.Datos.DatosConexionCliente)
        Using cn = Conexion(dcn)
            ' The left join from enumeraciones keeps every MOVREC.% state. A state with no
            ' receipts shows 0 receipts and, through coalesce, 0 Importe. Each receipt counts
            ' once, under its last movement.
            MuestraInforme("Informe global", Consulta(cn, "select e.Descripcion as Estado, count(r.codigorecibo) as Recibos, coalesce(sum(r.Importe), 0) as Importe from enumeraciones e left join recibos r on r.idUltimoMovimientoEconomico=e.idenumeracion where e.Codigo like 'MOVREC.%' group by e.idenumeracion, e.Descripcion order by e.idenumeracion"))
        End Using
    End Sub

    Public Shared Sub InformeDevueltosPendientes(ByVal dcn As tsl5.Datos.DatosConexionCliente)
        Using cn = Conexion(dcn)
            MuestraInforme("Recibos devueltos pendientes", Consulta(cn, SqlDevueltosPendientes))
        End Using
    End Sub

    ''' <summary>
    ''' The table is already filled and the window is modeless, so the caller's connection closes
    ''' while the report stays open.
    ''' </summary>
    Private Shared Sub MuestraInforme(ByVal titulo As String, ByVal datos As DataTable)
        Dim f As New Form With {.Text = titulo, .Width = 800, .Height = 500}
        f.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .DataSource = datos})
        f.Show()
    End Sub

    Public Shared Sub RecalculaIBAN(ByVal dcn As tsl5.Datos.DatosConexionCliente)
        Dim n = 0
        Using cn = Conexion(dcn)
            For Each r As DataRow In Consulta(cn, "select idSocio, CCC from socios").Rows
                Dim iban = IBANDeCCC(r("CCC").ToString)
                ' Only socios with a 20-digit CCC are written; the others keep their IBAN, which
                ' is not cleared. A NULL CCC reads as "" and is skipped.
                If iban <> "" Then n += Ejecuta(cn, "update socios set IBAN=@p0 where idSocio=@p1", iban, r("idSocio"))
            Next
        End Using
        MsgBox(n & " IBAN calculados.", MsgBoxStyle.Information)
    End Sub

    ''' <summary>The Spanish IBAN of a 20-digit CCC, with its ISO 7064 mod 97-10 check digits; "" for any other CCC.</summary>
    Public Shared Function IBANDeCCC(ByVal ccc As String) As String
        ' The CCC must be exactly 20 digits; spaces or dashes make the function return "".
        If Not Regex.IsMatch(ccc, "^[0-9]{20}$") Then Return ""
        Dim resto = 0
        ' ES is 1428 in the check, and the check digits 00 go last.
        For Each c In ccc & "142800"
            ' Folding in one digit at a time keeps resto below 97. It then equals the whole
            ' 26-digit number mod 97 without overflowing Integer.
            resto = (resto * 10 + AscW(c) - AscW("0"c)) Mod 97
        Next
        ' 98 - resto lies between 2 and 98, so the "00" format always gives two check digits.
        Return "ES" & (98 - resto).ToString("00") & ccc
    End Function

    ''' <summary>Each receipt's idUltimoMovimientoEconomico becomes that of its latest movement.</summary>
    Public Shared Sub Corrigemoveco(ByVal dcn As tsl5.Datos.DatosConexionCliente)
        Dim n As Integer
        Using cn = Conexion(dcn)
            ' A receipt's latest movement is the one with the greatest FechaValor, with ties going
            ' to the higher idMovimientoRecibo. Receipts with no movement find no row in the join
            ' and are not touched.
            n = Ejecuta(cn, "update recibos r join movimientosrecibos m on m.idMovimientoRecibo=(select m2.idMovimientoRecibo from movimientosrecibos m2 where m2.codigorecibo=r.codigorecibo order by m2.FechaValor desc, m2.idMovimientoRecibo desc limit 1) " &
                            "set r.idUltimoMovimientoEconomico=m.idMovimientoEconomico where not r.idUltimoMovimientoEconomico <=> m.idMovimientoEconomico")
        End Using
        MsgBox(n & " recibos corregidos.", MsgBoxStyle.Information)
    End Sub

End Class
