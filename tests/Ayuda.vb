' The tests share one database, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The database of the installed config, the program's start and menu, and answers to its modal dialogs.</summary>
Module Ayuda

    Function Bd(ByVal sql As String) As DataTable
        Dim b = XDocument.Load(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/TaltatecSocios/Cliente/ClienteConfig.xml").Root.<BaseDatos>.First()
        Using cn As New MySqlConnection(tsl5.bbdd.GeneraConnectionStringMySQL(b.@Servidor, b.@DataBase, b.@Usuario, b.@Password, b.@Puerto, 60))
            Return ProcesosClienteTaltatecSocios.ProcesosClienteTaltatecSocios.Consulta(cn, sql)
        End Using
    End Function

    ''' <summary>Rows as text: cells joined by a space, rows by |.</summary>
    Function Texto(ByVal t As DataTable) As String
        Return String.Join("|", t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    Function Columna(ByVal p As ProcesosClienteTaltatecSocios.frmBase, ByVal nombre As String) As String
        Return Texto(CType(p.dg.DataSource, DataTable).DefaultView.ToTable(False, nombre))
    End Function

    Function Arranca() As Cliente_Taltatec_Socios.frminicio
        Dim f As New Cliente_Taltatec_Socios.frminicio
        Dialogos(AddressOf f.Show)
        Return f
    End Function

    Sub Menu(ByVal f As Form, ByVal opcion As String, Optional ByVal fichero As String = "")
        Dim item = f.MainMenuStrip.Items.Cast(Of ToolStripMenuItem).SelectMany(Function(m) m.DropDownItems.Cast(Of ToolStripItem)).Single(Function(o) o.Text = opcion)
        Dialogos(AddressOf item.PerformClick, fichero)
    End Sub

    Function Abre(ByVal opcion As String) As Object
        Dim f = Arranca()
        Menu(f, opcion)
        Return f.MdiChildren.Last()
    End Function

    ''' <summary>Runs accion, answering each modal dialog (fichero in its editable box, then its accept button); returns how many.</summary>
    Function Dialogos(ByVal accion As Action, Optional ByVal fichero As String = "") As Integer
        Dim n = 0
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                   Dim cb = f.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList)
                                   If cb IsNot Nothing Then cb.Text = fichero
                                   f.AcceptButton.PerformClick()
                                   n += 1
                               Next
                           End Sub
        t.Start()
        accion()
        Application.DoEvents()
        t.Stop()
        Return n
    End Function

End Module
