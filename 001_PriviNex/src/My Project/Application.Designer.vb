Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PriviNex.Principal
        End Sub
    End Class
End Namespace
