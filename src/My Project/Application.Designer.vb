Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.VWS2SQL.formexe
        End Sub
    End Class
End Namespace
