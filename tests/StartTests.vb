''' <summary>
''' Starts the ken2kerio main form or the toolbox form on the UI thread and checks what each shows
''' right after loading. The cases cover a missing source server, a toolbox without the migration
''' tool beside it, and discovery of both installations with their domains, users and dtGrab
''' entries. One case saves settings with SaveConfig and reads them back in a second start in the
''' same folder. Another checks that an activation code not matching a real licence is refused.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Ken2kerioWithoutSourceServerShowsAbort()
        OnUiThread(Sub(work)
                       ' NoSourceServer runs before the form is shown, so loading finds nothing to
                       ' reach and selects TabPage5.
                       NoSourceServer()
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
                       ' No migration tool file is written beside the toolbox here, unlike in
                       ' ToolboxTests.
                       box.Show()
                       Assert.Equal("Migrationstool nicht gefunden", box.ToolStripStatusLabel1.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Ken2kerioFindsStandInInstallations()
        OnUiThread(Sub(work)
                       Dim root As String = Installed(work)
                       ' The provider of an address may stand without quotes.
                       Dim cfg As String = Path.Combine(work, "servers", "ken", "ken.cfg")
                       ' Rewrites the quoted provider value to its unquoted form, so the reader
                       ' must accept both.
                       File.WriteAllText(cfg, File.ReadAllText(cfg).Replace("mailaccount_mailprovider = ""Provider"";", "mailaccount_mailprovider = Provider;"))
                       Dim main = Global.ken2kerio.My.MyProject.Forms.ken2kerio
                       main.Show()
                       Assert.Equal("Autokonfiguration / KEN!4:Gefunden, Zugriff möglich. / Kerio:Gefunden", main.ToolStripStatusLabel1.Text)
                       Assert.Equal(root & "\ken", main.TextBox211.Text)
                       ' The store path is expected in lower case, while the source path in
                       ' TextBox211 keeps its case.
                       Assert.Equal(LCase(root & "\kerio\store"), main.TextBox222.Text)
                       Assert.Equal({"firma.example", "filiale.example"}, main.ComboBox221.Items.Cast(Of String)())
                       ' Column 1 holds the display name and column 6 a one-letter kind: U for the
                       ' two live users and D for the third entry, in this order.
                       Dim users = CType(Field(main, "dtUser"), DataTable).Rows.Cast(Of DataRow).Select(Function(r) r(1) & "/" & r(6))
                       Assert.Equal({"Anna Schmidt/U", "Jürgen Müller/U", "Gelöscht1/D"}, users)
                       ' dtGrab rows give host and port; the one host is expected on both 110 and
                       ' 995.
                       Dim grab = CType(Field(main, "dtGrab"), DataTable).Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1))
                       Assert.Equal({"pop.provider.example:110", "pop.provider.example:995"}, grab)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SettingsSavedComeBackAtNextStart()
        ' The first run returns its working folder so that the second run can start in it and read
        ' the ini it left.
        Dim work As String = OnUiThread(Sub(w)
                                            Installed(w)
                                            Dim main = Global.ken2kerio.My.MyProject.Forms.ken2kerio
                                            main.Show()
                                            ' The number is entered in lower case and is expected
                                            ' upper-cased after the reload, both in the field and
                                            ' as LizenzNr in the ini.
                                            Global.ken2kerio.My.MyProject.Forms.License.TextBox111.Text = "ab123k"
                                            Global.ken2kerio.My.MyProject.Forms.License.TextBox122.Text = "Anna Schmidt"
                                            main.CheckBox232.Checked = False
                                            ' SaveConfig is called directly, so the result does
                                            ' not depend on the form closing.
                                            main.SaveConfig()
                                        End Sub)
        OnUiThread(Sub(w)
                       ' The second start uses the first run's folder instead of its own new one.
                       Environment.CurrentDirectory = work
                       Dim main = Global.ken2kerio.My.MyProject.Forms.ken2kerio
                       main.Show()
                       Assert.Equal("AB123K", Global.ken2kerio.My.MyProject.Forms.License.TextBox111.Text)
                       Assert.Equal("Anna Schmidt", Global.ken2kerio.My.MyProject.Forms.License.TextBox122.Text)
                       Assert.False(main.CheckBox232.Checked)
                   End Sub)
        ' Checked after both UI runs, on the ini left in the first folder.
        Assert.Contains("LizenzNr=AB123K", File.ReadAllText(Path.Combine(work, "ken2kerio.ini")))
    End Sub

    <Fact>
    Public Sub MadeUpActivationCodeIsRefused()
        OnUiThread(Sub(work)
                       Installed(work)
                       Dim main = Global.ken2kerio.My.MyProject.Forms.ken2kerio
                       main.Show()
                       Dim lic = Global.ken2kerio.My.MyProject.Forms.License
                       lic.Show()
                       lic.TextBox111.Text = "123456K"
                       lic.TextBox112.Text = "1234"
                       ' The code is base64 of pipe-joined fields beginning with the entered
                       ' licence number, built with Text.Encoding.Default; Button102 must still
                       ' reject it.
                       lic.TextBox113.Text = Convert.ToBase64String(Text.Encoding.Default.GetBytes("123456K|301231|123456789"))
                       Handler(lic, "Button102_Click")
                       Assert.Equal("Lizenz ungültig", lic.ToolStripStatusLabel1.Text)
                       Assert.Equal("Lizenz: Keine", lic.Label131.Text)
                       ' A refused code leaves the wizard locked.
                       Assert.False(main.Button103.Enabled)
                   End Sub)
    End Sub

End Class
