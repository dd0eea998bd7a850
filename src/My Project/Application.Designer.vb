Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Cliente_Taltatec_Socios.frminicio
        End Sub

    End Class

End Namespace
