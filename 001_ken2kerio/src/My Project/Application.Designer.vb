Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ken2kerio.ken2kerio
        End Sub
    End Class
End Namespace
