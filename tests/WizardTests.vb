''' <summary>
''' The migration wizard behind the licence: tries begin at the handler of "Weiter" on the welcome
''' tab (Button103), which a valid licence would enable.
''' </summary>
Public Class WizardTests

    ''' <summary>
    ''' Calls the Weiter handler directly, which moves past the welcome tab even though the disabled
    ''' button could not be clicked without a licence.
    ''' </summary>
    Private Shared Function Wizard() As Global.ken2kerio.ken2kerio
        Dim main = Global.ken2kerio.My.MyProject.Forms.ken2kerio
        main.Show()
        Handler(main, "Button103_Click")
        Return main
    End Function

    ''' <summary>
    ''' Builds name@domain from columns 0 and 1 of dtKerioUser, read by reflection through Field.
    ''' </summary>
    Private Shared Function KerioUsers(main As Object) As String()
        Return CType(Field(main, "dtKerioUser"), DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "@" & r(1))).ToArray()
    End Function

    ' Prüfen, Weiter, scan and migration; returns the target store's mail folder.
    Private Shared Function Migrate(main As Global.ken2kerio.ken2kerio, emptyStore As Boolean, onePublicFolder As Boolean) As String
        ' Prüfen must run first: it checks the store path and reads the target users, which the
        ' later steps depend on.
        Handler(main, "Button201_Click_1")
        ' The three check boxes are set after Prüfen and before Weiter. Ticking CheckBox241 makes
        ' the user list include the third, deleted entry.
        main.CheckBox231.Checked = onePublicFolder
        main.CheckBox232.Checked = emptyStore
        main.CheckBox241.Checked = True
        Handler(main, "Button202_Click")
        Handler(main, "Button304_Click")
        ' The scan completes asynchronously; Pump keeps the UI running until Button404, which
        ' starts the migration, becomes enabled.
        Pump(Function() main.Button404.Enabled)
        Handler(main, "Button404_Click")
        ' Returns the firma.example mail folder under the target store path.
        Return main.TextBox222.Text & "\mail\firma.example"
    End Function

    <Fact>
    Public Sub PruefenChecksStorePathAndReadsTargetUsers()
        OnUiThread(Sub(work)
                       Dim root As String = Installed(work)
                       Dim main = Wizard()
                       ' \tmp is refused: the field is cleared and Button202 stays disabled.
                       main.TextBox222.Text = "\tmp"
                       Handler(main, "Button201_Click_1")
                       Assert.Equal("", main.TextBox222.Text)
                       Assert.False(main.Button202.Enabled)

                       ' A trailing backslash is stripped and the missing folder is created; for
                       ' example, root\neu\store\ becomes root\neu\store.
                       main.TextBox222.Text = root & "\neu\store\"
                       Handler(main, "Button201_Click_1")
                       Assert.Equal(root & "\neu\store", main.TextBox222.Text)
                       Assert.True(Directory.Exists(Path.Combine(work, "servers", "neu", "store")))
                       Assert.Equal({"admin@firma.example"}, KerioUsers(main))
                       Assert.True(main.Button202.Enabled)
                       ' Prüfen also writes the current EmptyMailstore setting to the ini.
                       Assert.Contains("EmptyMailstore=True", File.ReadAllText("ken2kerio.ini"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub PruefenReadsUsersExportWhereItLies()
        OnUiThread(Sub(work)
                       Installed(work)
                       ' A users.csv in the target program folder supplies the users. Of its
                       ' quoted, comma-separated addresses, the first gives name@domain and the
                       ' second lands in column 3.
                       File.WriteAllLines(Path.Combine(work, "servers", "kerio", "users.csv"), {
                           "Name;Fullname;a;b;c;d;e;f;Addresses;",
                           "paul;Paul Meier;;;;;;;""paul@firma.example,pm@firma.example"";"})
                       Dim main = Wizard()
                       Handler(main, "Button201_Click_1")
                       Assert.Equal({"paul@firma.example"}, KerioUsers(main))
                       Assert.Equal("pm@firma.example", CType(Field(main, "dtKerioUser"), DataTable).Rows(0)(3))
                   End Sub)
    End Sub

    <Fact>
    Public Sub UserSelectionListsUsersAndActsOnChosenUserAndFolder()
        OnUiThread(Sub(work)
                       Installed(work)
                       Dim main = Wizard()
                       Handler(main, "Button201_Click_1")
                       Handler(main, "Button202_Click")
                       Assert.Same(main.TabPage3, main.TabControl1.SelectedTab)
                       ' Without CheckBox241 two users are listed; running Weiter again after
                       ' ticking it adds the deleted entry as a third row.
                       Assert.Equal(2, main.DataGridView301.RowCount)
                       main.CheckBox241.Checked = True
                       Handler(main, "Button202_Click")
                       Dim rows = main.DataGridView301.Rows.Cast(Of DataGridViewRow)
                       Assert.Equal({"1 Anna Schmidt", "2 Jürgen Müller", "3 Gelöscht1"}, rows.Select(Function(r) r.Cells(0).Value & " " & r.Cells(1).Value))
                       ' ticks renders cells 3 to 6 of each row as x or -, with rows joined by
                       ' spaces, so "---- x--- ----" means only row 2's first folder column is
                       ' ticked.
                       Dim ticks = Function() String.Join(" ", rows.Select(Function(r) String.Concat(Enumerable.Range(3, 4).Select(Function(c) If(r.Cells(c).Value, "x", "-")))))

                       ' Button302 clears every tick.
                       Handler(main, "Button302_Click")
                       Assert.Equal("---- ---- ----", ticks())
                       main.ComboBox301.SelectedIndex = 2
                       main.ComboBox302.SelectedIndex = 1
                       ' User index 2 and folder index 1 tick one cell: row 2, first folder. Then
                       ' Button303 with user index 0 toggles that folder for every user, giving
                       ' "x--- ---- x---". Index 0 in both lists with Button301 ticks everything.
                       Handler(main, "Button301_Click")
                       Assert.Equal("---- x--- ----", ticks())
                       main.ComboBox301.SelectedIndex = 0
                       Handler(main, "Button303_Click")
                       Assert.Equal("x--- ---- x---", ticks())
                       main.ComboBox302.SelectedIndex = 0
                       Handler(main, "Button301_Click")
                       Assert.Equal("xxxx xxxx xxxx", ticks())
                   End Sub)
    End Sub

    <Fact>
    Public Sub ScanListsPublicFoldersAndArchivesDecoded()
        OnUiThread(Sub(work)
                       Installed(work)
                       Dim main = Wizard()
                       Handler(main, "Button201_Click_1")
                       Handler(main, "Button202_Click")
                       Handler(main, "Button304_Click")
                       Pump(Function() main.Button404.Enabled)
                       Assert.Same(main.TabPage4, main.TabControl1.SelectedTab)
                       Dim rows = main.DataGridView401.Rows.Cast(Of DataGridViewRow)
                       ' Folder names are listed in lower case and in tree order, each parent
                       ' before its children.
                       Assert.Equal({"archive", "archive\anna", "archive\anna\entwürfe", "ken! organizer", "ken! organizer\kontakte"}, rows.Select(Function(r) CStr(r.Cells(0).Value)))
                       ' Button402 clears. Button403 inverts, so the only ticked first row ends
                       ' unticked and the rest ticked. Button401 ticks all rows.
                       Handler(main, "Button402_Click")
                       Assert.All(rows, Sub(r) Assert.False(r.Cells(1).Value))
                       rows.First().Cells(1).Value = True
                       Handler(main, "Button403_Click")
                       Assert.Equal({False, True, True, True, True}, rows.Select(Function(r) CBool(r.Cells(1).Value)))
                       Handler(main, "Button401_Click")
                       Assert.All(rows, Sub(r) Assert.True(r.Cells(1).Value))

                       ' A public folder whose name holds a user's folder name is still listed.
                       Dim mailroot As String = Path.Combine(work, "servers", "ken", "mailroot")
                       Directory.CreateDirectory(Path.Combine(mailroot, "kopie 4a1b2c3d-0001-0aa1"))
                       Handler(main, "Button304_Click")
                       ' Pump waits for the status text that marks the end of the repeated scan.
                       Pump(Function() main.ToolStripStatusLabel1.Text = "Warte auf Start der Migration")
                       Assert.Contains("kopie 4a1b2c3d-0001-0aa1", rows.Select(Function(r) CStr(r.Cells(0).Value)))

                       ' A ticked folder that a user lacks stops the scan with its error, and the
                       ' migration stays locked.
                       Directory.Delete(Path.Combine(mailroot, "5b2c3d4e-0002-0bb2", "gesendete objekte"), True)
                       Handler(main, "Button304_Click")
                       ' The failing scan re-enables TabPage3, which ends the pumping.
                       Pump(Function() main.TabPage3.Enabled)
                       Assert.Equal("Fehler beim Lesen der Ordner", main.ToolStripStatusLabel1.Text)
                       Assert.False(main.Button404.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub MigrationFillsTargetStoreAndContinuesNumberingOnSecondRun()
        ' log and store are filled inside the first UI run and read after it ends.
        Dim log As String = ""
        Dim store As String = ""
        Dim work As String = OnUiThread(Sub(w)
                                            Installed(w)
                                            ' An organizer item whose attachment is no base64 is logged and the run goes on.
                                            Dim kontakte As String = Path.Combine(w, "servers", "ken", "mailroot", "ken! organizer", "kontakte")
                                            Directory.CreateDirectory(Path.Combine(kontakte, "privat"))
                                            ' A copy of the first contact is placed under privat
                                            ' with its attachment text broken.
                                            File.WriteAllText(Path.Combine(kontakte, "privat", "00000001.m"), File.ReadAllText(Path.Combine(kontakte, "00000001.m")).Replace("AQIB", "#"))
                                            Dim main = Wizard()
                                            ' First run: empty target store, and CheckBox231
                                            ' unticked.
                                            store = Migrate(main, True, False)
                                            Assert.Equal("Abgeschlossen", main.ToolStripStatusLabel1.Text)
                                            Assert.Equal(100, main.ProgressBar501.Value)
                                            Assert.True(main.Button502.Enabled)
                                            log = File.ReadAllText(Path.Combine(Application.StartupPath, "log", "ken2kerio.log"))
                                        End Sub)
        Dim kerio As String = Path.Combine(work, "servers", "kerio")
        ' Every listed target folder must hold its first message as 00000001.eml. The deleted
        ' entry's mail is expected under #public\Benutzer.
        For Each folder As String In {"anna\Inbox", "anna\Inbox\2010", "anna\Sent Items", "anna\Drafts", "anna\projekte", "juergen\Inbox", "#public\ken! organizer\kontakte", "#public\archive\anna\entw&apw-rfe", "#public\Benutzer\Gelöscht1\Inbox"}
            Assert.True(File.Exists(store & "\" & folder & "\#msgs\00000001.eml"), folder)
        Next
        ' Only lines starting with T, U, M or W are compared; after one message the inbox status
        ' holds U00000003 and M2.
        Assert.Equal({"T0", "U00000003", "M2", "WIPF.Note"}, File.ReadAllLines(store & "\anna\Inbox\status.fld").Where(Function(l) "TUMW".Contains(l(0))))
        ' Messages are expected unchanged, text for text, from the source file.
        Assert.Equal(File.ReadAllText(Path.Combine(work, "servers", "ken", "mailroot", "4a1b2c3d-0001-0aa1", "inbox", "2010", "00000001.m")), File.ReadAllText(store & "\anna\Inbox\2010\#msgs\00000001.eml"))
        Dim contact As String = File.ReadAllText(store & "\#public\ken! organizer\kontakte\#msgs\00000001.eml")
        Assert.Contains("Content-Type: text/vcard", contact)
        ' The contact becomes a text/vcard message whose NOTE keeps its line break as an escaped
        ' \n.
        Assert.Contains("NOTE:Erika Mustermann\nerika@example.org", contact)
        Assert.Contains("T1", File.ReadAllLines(store & "\#public\ken! organizer\kontakte\status.fld"))
        ' The broken contact still yields a vCard, with an empty NOTE.
        Assert.Contains("NOTE:" & vbCrLf & "END:VCARD", File.ReadAllText(store & "\#public\ken! organizer\kontakte\privat\#msgs\00000001.eml"))
        ' The run goes on, and the log names the object error, the Contact type and the path of a
        ' written message.
        Assert.Contains("""Fehler im Objekt""", log)
        Assert.Contains("""Contact""", log)
        Assert.Contains("anna\Inbox\2010\#msgs\00000001.eml", log)
        Assert.Contains("<variable name=""Fullname"">Jürgen Müller</variable>", File.ReadAllText(Path.Combine(kerio, "users.cfg")))
        ' The configs replaced by the first run are kept as _v1 copies.
        Assert.True(File.Exists(Path.Combine(kerio, "users_v1.cfg")))
        Assert.True(File.Exists(Path.Combine(kerio, "mailserver_v1.cfg")))
        Assert.Contains("<variable name=""Domain"">filiale.example</variable>", File.ReadAllText(Path.Combine(kerio, "mailserver.cfg")))

        ' Second run in the same folder, without emptying the store and with CheckBox231 ticked.
        OnUiThread(Sub(w)
                       Environment.CurrentDirectory = work
                       Dim main = Wizard()
                       Assert.Equal("firma.example", ReadKerioCfg(main, "Domain", "Domain"))
                       ' Before this run, the values written by the first run are read back.
                       Assert.Equal("1", ReadKerioCfg(main, "Misc", "PublicFoldersPerDomain"))
                       Migrate(main, False, True)
                       ' Ticking CheckBox231 turns PublicFoldersPerDomain from 1 into 0.
                       Assert.Equal("0", ReadKerioCfg(main, "Misc", "PublicFoldersPerDomain"))
                   End Sub)
        ' Numbering continues: the next message is 00000004.eml, and status.bak keeps the old
        ' U00000003. The new status holds U00000005 and M4, and a _v2 config copy is made.
        Assert.True(File.Exists(store & "\anna\Inbox\#msgs\00000004.eml"))
        Assert.Contains("U00000003", File.ReadAllLines(store & "\anna\Inbox\status.bak"))
        Assert.Equal({"U00000005", "M4"}, File.ReadAllLines(store & "\anna\Inbox\status.fld").Where(Function(l) "UM".Contains(l(0))))
        Assert.True(File.Exists(Path.Combine(kerio, "mailserver_v2.cfg")))
    End Sub

    Private Shared Function ReadKerioCfg(main As Object, section As String, key As String) As String
        ' Invokes the form's non-public instance ReadKerioCfg by reflection; GetMethod returns
        ' Nothing if no such method exists, and the Invoke call then fails.
        Return main.GetType().GetMethod("ReadKerioCfg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, {section, key})
    End Function

End Class
