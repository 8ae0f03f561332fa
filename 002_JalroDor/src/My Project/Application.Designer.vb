Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JalroDor.Principal
        End Sub
    End Class
End Namespace
