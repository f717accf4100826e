Public Class StartTests

    <Fact>
    Public Sub Ken2kerioWithoutSourceServerShowsAbort()
        OnUiThread(Sub(work)
                       Dim main = Global.ken2kerio.My.MyProject.Forms.ken2kerio
                       main.Show()
                       Assert.Equal("Abbruch, KEN! nicht verfügbar!", main.ToolStripStatusLabel1.Text)
                       Assert.Same(main.TabPage5, main.TabControl1.SelectedTab)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ToolboxWithoutMigrationToolSaysNotFound()
        OnUiThread(Sub(work)
                       Dim box = Global.toolbox.My.MyProject.Forms.toolbox
                       box.Show()
                       Assert.Equal("Migrationstool nicht gefunden", box.ToolStripStatusLabel1.Text)
                   End Sub)
    End Sub

End Class
