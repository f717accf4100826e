''' <summary>The manual, the licence dialog, debug mode and the log viewer of ken2kerio.</summary>
Public Class LicenceAndViewerTests

    ''' <summary>
    ''' Installed runs before the form is shown, so whatever the form reads while loading is already
    ''' in place. My.MyProject.Forms returns the default instance, the same object that the handlers
    ''' and the other forms reach.
    ''' </summary>
    Private Shared Function Started(work As String) As Global.ken2kerio.ken2kerio
        Installed(work)
        Dim main = Global.ken2kerio.My.MyProject.Forms.ken2kerio
        main.Show()
        Return main
    End Function

    <Fact>
    Public Sub ManualClickWithAndWithoutPdf()
        OnUiThread(Sub(work)
                       Dim main = Started(work)
                       Handler(main, "Button101_Click")
                       Assert.Equal("ken2kerio.pdf nicht gefunden", main.ToolStripStatusLabel1.Text)
                       ' The first click runs with no ken2kerio.pdf in the current folder, so the
                       ' handler reports it missing. Copying the file from the test's base
                       ' directory then lets the second click get past that check.
                       File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ken2kerio.pdf"), "ken2kerio.pdf")
                       Handler(main, "Button101_Click")
                       ' Mono opens no document, so the program's own message shows and nothing is stored.
                       Assert.Equal("Kein PDF Reader vorhanden", main.ToolStripStatusLabel1.Text)
                       ' ReadManual stays False, which keeps Button102 disabled, as the next test
                       ' expects when no ini sets it.
                       Assert.False(main.ReadManual)
                   End Sub)
    End Sub

    <Fact>
    Public Sub LicenceDialogOpensOnceManualWasReadAndHides()
        OnUiThread(Sub(work)
                       ' With no ini setting, the licence button starts disabled.
                       Assert.False(Started(work).Button102.Enabled)
                   End Sub)
        OnUiThread(Sub(work)
                       ' Writing ReadManual=True into [Common] before the form loads is what
                       ' enables Button102 at start.
                       File.WriteAllText("ken2kerio.ini", "[Common]" & vbCrLf & "ReadManual=True" & vbCrLf)
                       Dim main = Started(work)
                       Assert.True(main.Button102.Enabled)
                       ' Button103, the wizard's Weiter, stays disabled because no licence is
                       ' active.
                       Assert.False(main.Button103.Enabled)
                       Handler(main, "Button102_Click")
                       Dim lic = Global.ken2kerio.My.MyProject.Forms.License
                       Assert.True(lic.Visible)
                       ' The licence dialog is placed 30 pixels right of and below the main form's
                       ' corner; for example, a main form at (100, 50) puts it at (130, 80).
                       Assert.Equal(New Point(main.Location.X + 30, main.Location.Y + 30), lic.Location)
                       ' Without a licence entry, both labels and the status bar show the
                       ' no-licence texts.
                       Assert.Equal({"Lizenz: Keine", "Nicht aktiviert", "Lizenz ungültig"}, {lic.Label131.Text, lic.Label132.Text, lic.ToolStripStatusLabel1.Text})
                       ' The test checks only that Visible becomes False, not whether the form is
                       ' disposed.
                       Handler(lic, "Button103_Click")
                       Assert.False(lic.Visible)
                   End Sub)
    End Sub

    <Fact>
    Public Sub RegistrationNeedsCompleteData()
        OnUiThread(Sub(work)
                       Dim main = Started(work)
                       Dim lic = Global.ken2kerio.My.MyProject.Forms.License
                       lic.Show()
                       Dim fill = Sub(nr As String, pin As String, firm As String, name As String, mail As String)
                                      lic.TextBox111.Text = nr
                                      lic.TextBox112.Text = pin
                                      lic.TextBox121.Text = firm
                                      lic.TextBox122.Text = name
                                      lic.TextBox123.Text = mail
                                  End Sub
                       For Each incomplete As String() In {
                               New String() {"12345", "1234", "Firma", "Anna", "anna@firma.example"},
                               New String() {"123456", "123", "Firma", "Anna", "anna@firma.example"},
                               New String() {"123456", "1234", "Fi", "Anna", "anna@firma.example"},
                               New String() {"123456", "1234", "Firma", "An", "anna@firma.example"},
                               New String() {"123456", "1234", "Firma", "Anna", "anna.firma.example"},
                               New String() {"123456", "1234", "Firma", "Anna", "anna@firma"},
                               New String() {"123456", "1234", "Firma", "Anna", "a@b.c"}}
                           fill(incomplete(0), incomplete(1), incomplete(2), incomplete(3), incomplete(4))
                           Assert.False(lic.RegisterComplete(), String.Join(" ", incomplete))
                       Next
                       ' The last incomplete row is still in the fields, so the click reports
                       ' missing or wrong data and leaves one tab only.
                       Handler(lic, "Button101_Click")
                       Assert.Equal("Es sind fehlende oder unrichtige Angaben festgestellt worden.", lic.ToolStripStatusLabel1.Text)
                       Assert.Equal(1, lic.TabControl1.TabCount)

                       fill("123456", "1234", "Firma", "Anna", "anna@firma.example")
                       lic.TextBox113.Text = ""
                       ' With complete data and an empty TextBox113, the OK answer is expected to
                       ' select TabPage2, ask for activation and store LizenzNr in the ini.
                       Answering(DialogResult.OK, Sub() Handler(lic, "Button101_Click"), Function() True)
                       Assert.Same(lic.TabPage2, lic.TabControl1.SelectedTab)
                       Assert.Equal("Aktivierung anfordern", lic.ToolStripStatusLabel1.Text)
                       Assert.Contains("LizenzNr=123456", File.ReadAllText("ken2kerio.ini"))
                       ' Registration alone does not enable the wizard.
                       Assert.False(main.Button103.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DebugModeWritesLogFolderAndConfigDump()
        OnUiThread(Sub(work)
                       ' The dumps go to .\log, the folder is made beside the program: start there.
                       Environment.CurrentDirectory = Application.StartupPath
                       ' Finally deletes the ini so that Debug=True does not carry into a later
                       ' test that also starts in the program folder.
                       Try
                           File.WriteAllText("ken2kerio.ini", "[Common]" & vbCrLf & "Debug=True" & vbCrLf)
                           Dim main = Started(work)
                           Assert.True(Directory.Exists(Path.Combine(Application.StartupPath, "log")))
                           ' The dump in log\kenConfig.xml is expected to contain the UserID
                           ' element read from the prepared installation.
                           Assert.Contains("<UserID>4a1b2c3d-0001-0aa1</UserID>", File.ReadAllText("log\kenConfig.xml"))
                           ' Debug mode also shows Button104 and enables Button102, even though
                           ' ReadManual is not set.
                           Assert.True(main.Button104.Visible)
                           Assert.True(main.Button102.Enabled)
                       Finally
                           File.Delete("ken2kerio.ini")
                       End Try
                   End Sub)
    End Sub

    <Fact>
    Public Sub LogFileOpensInWordPadWhereItIsRegistered()
        OnUiThread(Sub(work)
                       Dim main = Started(work)
                       ' The log is written relative to the current folder, matching the .\log
                       ' path the handler is expected to pass on.
                       Directory.CreateDirectory("log")
                       File.WriteAllText("log\ken2kerio.log", "Start der Migration")
                       ' The registered WordPad stand-in, replaced by one that notes what it was given.
                       File.WriteAllText(Path.Combine(work, "servers", "viewers", "WORDPAD.EXE"), "#!/bin/sh" & vbLf & "echo ""$@"" > " & Path.Combine(work, "opened") & vbLf)
                       ' Answering waits until the script has written a non-empty file named
                       ' opened. No message text is expected, and the argument must be the
                       ' relative log path.
                       Assert.Empty(Answering(DialogResult.OK, Sub() Handler(main, "Button501_Click_1"), Function() File.Exists("opened") AndAlso New FileInfo("opened").Length > 0))
                       Assert.Equal(".\log\ken2kerio.log", File.ReadAllText("opened").Trim())

                       ' Removing the document class key from HKEY_CLASSES_ROOT makes the
                       ' handler's lookup fail, so it shows its not-found message instead of
                       ' starting a program.
                       Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("Wordpad.Document.1")
                       Dim texts = Answering(DialogResult.OK, Sub() Handler(main, "Button501_Click_1"), Function() True)
                       Assert.Equal({"Wordpad nicht im System gefunden!"}, texts)
                   End Sub)
    End Sub

End Class
