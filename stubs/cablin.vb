' STAND-IN: a small replacement for the maker's own library cablin, which no registry serves.
' Only the member that the client calls.
Namespace cablin

    Public Class clFuncionesGenericas

        ''' <summary>The first row of select * from tabla where condicion (ordered when orden isn't empty), or Nothing. The last four arguments are taken and not used.</summary>
        Public Shared Function LeeRegistroMySQL(ByVal cn As MySqlConnection, ByVal tabla As String, ByVal condicion As String, ByVal orden As String, ByVal sinUso1 As Integer, ByVal sinUso2 As Boolean, ByVal sinUso3 As Boolean, ByVal sinUso4 As Object) As DataRow
            Return tsl5.bbdd.ObtienePrimeraFilaMysql(cn, "select * from " & tabla & " where " & condicion & If(orden = "", "", " order by " & orden), Nothing)
        End Function

    End Class

End Namespace
