Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.toolbox.toolbox
        End Sub
    End Class
End Namespace
