' Drives a step-by-step form that moves mail from the source installation found under
' KenPrg/KenMail into the target store under KerioPrg/KerioMail. On load it hides the later tabs
' and reads the ini flags and command line. AutoKonfig then finds both installations through the
' registry and their config files and fills in the path boxes. The user goes through the tabs in
' order: manual and license, target paths and options, per-user folder selection in
' DataGridView301, the selection in DataGridView401, and the migration report. Tabs are re-added
' and buttons enabled only as each step succeeds, and shared fields such as KerioMail,
' KerioDomain, GlobalPublic, ReadManual and Debug carry state between the handlers.
Imports System.ComponentModel
Imports System.IO.Directory
Imports System.IO.Path
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Math
Imports Microsoft.Win32
Imports System.Management
Imports Microsoft.VisualBasic
Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Puts the form into its starting state, with every "next step" button disabled and tabs 3 to
    ''' 5 removed. The handlers further down re-add those tabs when their step is reached. It then
    ''' loads the flags, shows the form and runs the auto-detection.
    ''' </summary>
    Private Sub ken2kerio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.ProductName
        Label111.Text = Me.ProductName & " " & Version()
        Label112.Text = "(C) 2013 by Bririvik IT Service"
        Label113.Text = "Fenmetor Bririvik"
        ToolStripStatusLabel1.Text = ""
        ToolStripStatusLabel2.Text = ""
        Button102.Enabled = False
        Button103.Enabled = False
        Button104.Visible = False
        TabPage2.Enabled = False
        Button202.Enabled = False
        CheckBox232.Checked = True
        Button404.Enabled = False
        Button502.Enabled = False
        ' These tabs come back later: TabPage3 through Button202, TabPage5 through Button404 or
        ' the abort path in AutoKonfig.
        TabControl1.TabPages.Remove(TabPage3)
        TabControl1.TabPages.Remove(TabPage4)
        TabControl1.TabPages.Remove(TabPage5)
        ComboBox301.Items.Add("Alle User")
        ComboBox301.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox301.SelectedIndex = 0
        ComboBox302.Items.Add("Alle Ordner")
        ComboBox302.Items.Add("(Ein)gang")
        ComboBox302.Items.Add("(Aus)gang")
        ComboBox302.Items.Add("(Ent)würfe")
        ComboBox302.Items.Add("(Eig)ene Ordner")
        ComboBox302.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox302.SelectedIndex = 0
        ProgressBar501.Minimum = 0
        ProgressBar501.Maximum = 100
        RichTextBox501.Text = "Migrationsbericht" & ControlChars.Lf
        ' Both background workers must report progress and accept cancellation, because the scan
        ' and migration code relies on these settings.
        bgwScan.WorkerReportsProgress = True
        bgwScan.WorkerSupportsCancellation = True
        bgwMigrate.WorkerReportsProgress = True
        bgwMigrate.WorkerSupportsCancellation = True

        ToolTip1.SetToolTip(Me.CheckBox231, "Soll ein Public Ordner für alle Domänen" & vbLf & "in Kerio Connect angelegt werden, oder je" & vbLf & "einer für jede Domäne?")
        ToolTip1.SetToolTip(Me.CheckBox232, "Haben Sie Kerio Connect bereits verwendet," & vbLf & "oder ist die Kerio Ordnerstruktur leer?")
        ToolTip1.SetToolTip(Me.CheckBox233, "Sollen die Benutzer sowie die Domäne(n) über-" & vbLf & "nommen werden? (Dies ist nur Vollständig" & vbLf & "möglich und überschreibt vorhandene User.)")
        ToolTip1.SetToolTip(Me.CheckBox234, "Soll der SMTP Relay Eintrag aus der Postman" & vbLf & "Konfiguration übernommen werden?")
        ToolTip1.SetToolTip(Me.CheckBox235, "Sollen SMTP Weiterleitungen aus der Postman" & vbLf & "Konfiguration übernommen werden?")

        ' CheckBox235 gets a tooltip but stays hidden, so its option cannot be changed from this
        ' form.
        CheckBox235.Visible = False

        EchtMigr = True

        INIFile = ".\ken2kerio.ini"


        ' Each ini value is read in its own Try. A missing or unconvertible value then leaves its
        ' field unchanged without blocking the other read.
        If IO.File.Exists(INIFile) Then
            Try
                ReadManual = UCase(LoadCfg("Common", "ReadManual"))
            Catch ex As Exception

            End Try
            Try
                Debug = UCase(LoadCfg("Common", "Debug"))
            Catch ex As Exception

            End Try
        End If

        ' A /debug argument turns Debug on regardless of the ini value, and the match ignores case
        ' and surrounding spaces.
        For Each xArg As String In My.Application.CommandLineArgs
            Select Case Trim(LCase(xArg))
                Case "/debug"
                    Debug = True
            End Select
        Next

        ' The log folder is created only in debug mode, next to the executable. Button501 later
        ' opens .\log\ken2kerio.log from there.
        If Debug Then
            If Not Exists(Application.StartupPath & "\log") Then
                CreateDirectory(Application.StartupPath & "\log")
            End If
        End If

        ' The form is shown and repainted before AutoKonfig, so the status text stays visible
        ' while the registry and file checks run.
        Me.Show()

        ToolStripStatusLabel1.Text = "Bitte haben Sie Geduld ..."
        Me.Refresh()

        AutoKonfig()

    End Sub

    ''' <summary>
    ''' Opens the manual through the shell association for .pdf and stores ReadManual in the ini, so
    ''' AutoKonfig can unlock the buttons directly on the next start. The license check decides
    ''' whether Button103 (continue) is enabled as well as Button102. If the PDF cannot be started,
    ''' the catch leaves ReadManual unchanged.
    ''' </summary>
    Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button101.Click

        If IO.File.Exists(".\ken2kerio.pdf") Then
            Try
                Process.Start(".\ken2kerio.pdf")
                ReadManual = True
                SaveCfg("Common", "ReadManual", ReadManual)

                If CheckLicense() Then
                    Button102.Enabled = True
                    Button103.Enabled = True
                    Button103.Select()
                Else
                    Button102.Enabled = True
                    Button102.Select()
                End If
            Catch ex As Exception
                ToolStripStatusLabel1.Text = "Kein PDF Reader vorhanden"
            End Try
        Else
            ToolStripStatusLabel1.Text = "ken2kerio.pdf nicht gefunden"
        End If


    End Sub

    Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button102.Click

        License.Show()

    End Sub

    Private Sub Button103_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button103.Click
        TabPage2.Enabled = True
        TabControl1.SelectedTab = TabPage2
        Button201.Select()

    End Sub

    ''' <summary>
    ''' Opens the ini file in the editor for inspection. The button is only made visible in debug
    ''' mode by AutoKonfig.
    ''' </summary>
    Private Sub Button104_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button104.Click
        Shell("notepad " & INIFile, AppWinStyle.NormalFocus, False)

    End Sub


    ''' <summary>
    ''' Mirrors the checkbox into GlobalPublic. It also fires when Button201 sets Checked from the
    ''' target config, so the field and the box stay in step.
    ''' </summary>
    Private Sub CheckBox231_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox231.CheckedChanged
        If CheckBox231.Checked = True Then
            GlobalPublic = True
        Else
            GlobalPublic = False
        End If

    End Sub

    ''' <summary>
    ''' Checks the target mailstore path from TextBox222 and reads the target configuration and user
    ''' list. It then saves the settings and enables Button202 only if a path survived and a first
    ''' user was loaded.
    ''' </summary>
    Private Sub Button201_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button201.Click

        KerioMail = TextBox222.Text
        KerioDomain = ComboBox221.Text

        ' Paths of four characters or fewer are rejected. A trailing backslash is trimmed, so
        ' "D:\store\" becomes "D:\store". A missing folder is created, and if creation fails the
        ' path is cleared.
        If Len(KerioMail) > 4 Then
            If Strings.Right(KerioMail, 1) = "\" Then
                KerioMail = Mid(KerioMail, 1, Len(KerioMail) - 1)
            End If
            If Not Exists(KerioMail) Then
                Try
                    CreateDirectory(KerioMail)
                Catch ex As Exception
                    KerioMail = ""
                End Try
            End If
        Else
            KerioMail = ""
        End If

        TextBox222.Text = KerioMail

        If Exists(KerioMail) Then
            ' And binds tighter than Or here. The config is taken from KerioPrg when that path is
            ' set and holds mailserver.cfg, or from the cfg folder beside the executable when
            ' KerioPrg is empty.
            If KerioPrg <> "" And IO.File.Exists(KerioPrg & "\mailserver.cfg") Or KerioPrg = "" And IO.File.Exists(Application.StartupPath & "\cfg\mailserver.cfg") Then
                If KerioPrg = "" Then
                    RichTextBox501.Text = RichTextBox501.Text & "Lese Kerio Konfiguration aus Mailstore Verzeichnis." & ControlChars.Lf
                    CfgInStore = True
                End If

                ' A PublicFoldersPerDomain value of "0" means a single public folder for all
                ' domains. Any other value, including an empty one, means one per domain.
                If ReadKerioCfg("Misc", "PublicFoldersPerDomain") = "0" Then
                    GlobalPublic = True
                    CheckBox231.Checked = True
                Else
                    GlobalPublic = False
                    CheckBox231.Checked = False
                End If

                If Not CheckBox233.Enabled Then SwitchKerioKonfig(True)

                If KerioPrg <> "" And IO.File.Exists(KerioPrg & "\users.csv") Then
                    ReadKerioUserExport()
                ElseIf KerioMail <> "" And IO.File.Exists(Application.StartupPath & "\cfg\users.csv") Then
                    ReadKerioUserExport()
                Else
                    ReadKerioUser()
                End If

            Else
                SwitchKerioKonfig(False)
            End If
        End If


        ' Settings are saved only when the path box is non-empty and the first cell of the first
        ' dtUser row holds a value. This gate is what unlocks Button202.
        If TextBox222.Text <> "" Then
            If dtUser.Rows(0).Item(0) <> "" Then
                SaveConfig()
                Button202.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves again so any option changes made since Button201 are kept, fills the folder grid and
    ''' moves to tab 3.
    ''' </summary>
    Private Sub Button202_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button202.Click
        SaveConfig()

        ShowUserFolder()
        ' The count check keeps repeated clicks from adding TabPage3 a second time. It relies on
        ' three pages having been removed at load.
        If TabControl1.TabCount < 3 Then TabControl1.TabPages.Add(TabPage3)

        TabControl1.SelectedTab = TabPage3
    End Sub

    ''' <summary>
    ''' Sets folder checkboxes in DataGridView301. ComboBox301 index 0 means every row, and index n
    ''' means row n-1. ComboBox302 index 0 means columns 3 to 6, and index k means column k+2. For
    ''' example, user index 2 with "(Ein)gang" (index 1) sets row 1, cell 3.
    ''' </summary>
    Private Sub Button301_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button301.Click
        Dim i As Integer
        Dim j As Integer

        If ComboBox301.SelectedIndex = 0 Then
            For i = 0 To DataGridView301.RowCount - 1
                If ComboBox302.SelectedIndex <> 0 Then
                    DataGridView301.Rows(i).Cells(ComboBox302.SelectedIndex + 2).Value = True
                Else
                    For j = 3 To 6
                        DataGridView301.Rows(i).Cells(j).Value = True
                    Next j
                End If
            Next i
        Else

            If ComboBox302.SelectedIndex <> 0 Then
                DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = True
            Else
                For j = 3 To 6
                    DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(j).Value = True
                Next j

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same row and column mapping as Button301, but it clears the chosen checkboxes.
    ''' </summary>
    Private Sub Button302_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button302.Click
        Dim i As Integer
        Dim j As Integer

        If ComboBox301.SelectedIndex = 0 Then
            For i = 0 To DataGridView301.RowCount - 1
                If ComboBox302.SelectedIndex <> 0 Then
                    DataGridView301.Rows(i).Cells(ComboBox302.SelectedIndex + 2).Value = False
                Else
                    For j = 3 To 6
                        DataGridView301.Rows(i).Cells(j).Value = False
                    Next j
                End If
            Next i
        Else

            If ComboBox302.SelectedIndex <> 0 Then
                DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = False
            Else
                For j = 3 To 6
                    DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(j).Value = False
                Next j

            End If
        End If

    End Sub

    ''' <summary>
    ''' Same row and column mapping as Button301, but it inverts each chosen checkbox. Any value
    ''' that does not compare equal to True becomes True.
    ''' </summary>
    Private Sub Button303_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button303.Click
        Dim i As Integer
        Dim j As Integer

        If ComboBox301.SelectedIndex = 0 Then
            For i = 0 To DataGridView301.RowCount - 1
                If ComboBox302.SelectedIndex <> 0 Then
                    If DataGridView301.Rows(i).Cells(ComboBox302.SelectedIndex + 2).Value = True Then
                        DataGridView301.Rows(i).Cells(ComboBox302.SelectedIndex + 2).Value = False
                    Else
                        DataGridView301.Rows(i).Cells(ComboBox302.SelectedIndex + 2).Value = True
                    End If
                Else
                    For j = 3 To 6
                        If DataGridView301.Rows(i).Cells(j).Value = True Then
                            DataGridView301.Rows(i).Cells(j).Value = False
                        Else
                            DataGridView301.Rows(i).Cells(j).Value = True
                        End If
                    Next j
                End If
            Next i
        Else

            If ComboBox302.SelectedIndex <> 0 Then
                If DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = True Then
                    DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = False
                Else
                    DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = True
                End If
            Else
                For j = 3 To 6
                    If DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(j).Value = True Then
                        DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(j).Value = False
                    Else
                        DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(j).Value = True
                    End If
                Next j

            End If
        End If

    End Sub

    ''' <summary>
    ''' Tab 3 is locked before the scan job is built, so the folder selection cannot change during
    ''' the scan.
    ''' </summary>
    Private Sub Button304_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button304.Click
        TabPage3.Enabled = False
        CreateScanJob()

    End Sub

    ''' <summary>
    ''' Column 1 of DataGridView401 is the selection checkbox. This handler and the next two set,
    ''' clear or invert it on every row.
    ''' </summary>
    Private Sub Button401_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button401.Click
        Dim i As Integer

        For i = 0 To DataGridView401.RowCount - 1
            DataGridView401.Rows(i).Cells(1).Value = True
        Next i

    End Sub

    Private Sub Button402_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button402.Click
        Dim i As Integer

        For i = 0 To DataGridView401.RowCount - 1
            DataGridView401.Rows(i).Cells(1).Value = False
        Next i

    End Sub

    Private Sub Button403_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button403.Click
        Dim i As Integer

        For i = 0 To DataGridView401.RowCount - 1
            If DataGridView401.Rows(i).Cells(1).Value = True Then
                DataGridView401.Rows(i).Cells(1).Value = False
            Else
                DataGridView401.Rows(i).Cells(1).Value = True
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Locks all earlier tabs so no setting can change mid-run, then shows the report tab. The
    ''' migration job must be created before StartMigration runs it.
    ''' </summary>
    Private Sub Button404_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button404.Click
        TabPage1.Enabled = False
        TabPage2.Enabled = False
        TabPage3.Enabled = False
        TabPage4.Enabled = False

        ' Guards against adding TabPage5 twice, for example after the abort path in AutoKonfig has
        ' already added it.
        If TabControl1.TabCount < 5 Then TabControl1.TabPages.Add(TabPage5)
        TabControl1.SelectedTab = TabPage5

        CreateMigrationJob()

        StartMigration()

    End Sub

    ''' <summary>
    ''' Moves the caret to the end after each appended line, so the report box scrolls to the newest
    ''' entry.
    ''' </summary>
    Private Sub RichTextBox501_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichTextBox501.TextChanged
        If RichTextBox501.Text.Length > 0 Then
            RichTextBox501.Focus()
            RichTextBox501.Select(RichTextBox501.Text.Length, 0)
        End If

    End Sub

    ''' <summary>
    ''' Finds the WordPad executable through its registered FriendlyTypeName and opens the log with
    ''' it. A missing key makes progId Nothing, and the catch then shows the "not found" message.
    ''' </summary>
    Private Sub Button501_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button501.Click

        Try
            Dim progId As Microsoft.Win32.RegistryKey = My.Computer.Registry.ClassesRoot.OpenSubKey("Wordpad.Document.1")
            Dim progIdName As String = Replace(progId.GetValue("FriendlyTypeName", ""), """", "") ' to remove qoutes on XP system
            ' Takes the text from its second character to the end of ".EXE". Example: for
            ' "@C:\W.EXE,-1", InStr returns 6 and the length is 8, giving "C:\W.EXE".
            progIdName = Mid(progIdName, 2, (InStr(progIdName, ".EXE", CompareMethod.Binary) + 2))
            If IO.File.Exists(progIdName) And IO.File.Exists(".\log\ken2kerio.log") Then
                Shell(progIdName & " .\log\ken2kerio.log", AppWinStyle.NormalFocus, False)
            End If

        Catch ex As Exception
            MsgBox("Wordpad nicht im System gefunden!", MsgBoxStyle.Information, "Info")
        End Try

    End Sub

    ''' <summary>
    ''' End stops the whole application at once, without further form events.
    ''' </summary>
    Private Sub Button502_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button502.Click
        End
    End Sub

    ''' <summary>
    ''' Detects both installations and fills the form. It loads the license and user fields into the
    ''' License form and the empty-store option from the ini. It then reads the source install from
    ''' the registry and its config, and locates the target program folder, store and domain. If the
    ''' source is unusable it switches to the abort state; otherwise it unlocks buttons according to
    ''' ReadManual, Debug and the license.
    ''' </summary>
    Private Sub AutoKonfig()
        Dim EmptyStore As Boolean
        Dim KenOk As Boolean = False
        DvRoot = ""
        KerioMail = ""
        KerioDomain = ""
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim regPath As String
        Dim StatusText As String = ""

        If IO.File.Exists(INIFile) Then
            License.TextBox111.Text = LoadCfg("Lizenz", "LizenzNr")
            License.TextBox112.Text = LoadCfg("Lizenz", "LizenzPIN")
            License.TextBox113.Text = LoadCfg("Lizenz", "Aktivierungscode")
            License.TextBox121.Text = LoadCfg("User", "Firma")
            License.TextBox122.Text = LoadCfg("User", "Name")
            License.TextBox123.Text = LoadCfg("User", "eMail")
        Else
            License.TextBox111.Text = ""
            License.TextBox112.Text = ""
            License.TextBox113.Text = ""
        End If

        Try
            ' The ini text is converted to Boolean. If the conversion throws, the catch keeps
            ' CheckBox232 as Load set it (checked).
            EmptyStore = UCase(LoadCfg("Connect", "EmptyMailstore"))
            If EmptyStore Then
                CheckBox232.Checked = True
            Else
                CheckBox232.Checked = False
            End If
        Catch ex As Exception

        End Try

        Try
            regPath = "Software\AVM\KEN\CurrentVersion"
            ' If the key is missing, OpenSubKey returns Nothing and the next line throws. The
            ' outer catch then logs the error, and KenOk stays False.
            regKey = My.Computer.Registry.LocalMachine.OpenSubKey(regPath)
            KenPrg = regKey.GetValue("InstallDirectory", "").ToString()
            KenMail = regKey.GetValue("MailImapDirectory", "").ToString()
            KenKey = regKey.GetValue("CDKey", "").ToString()
            ' Both the program and the mail folder must exist. Otherwise KenPrg is cleared and the
            ' source counts as not found.
            If Exists(KenPrg) And Exists(KenMail) Then
                StatusText = "KEN!:Gefunden"
            Else
                KenPrg = ""
            End If

            If KenPrg = "" Then
                StatusText = "KEN!:Nicht gefunden"
            Else
                TextBox211.ReadOnly = True
                TextBox212.ReadOnly = True
                TextBox211.Text = KenPrg
                TextBox212.Text = KenMail

                ' Characters 9 to 12 of the key pick the edition label shown in TextBox214.
                ' Unknown values fall back to the generic label.
                Select Case Mid(KenKey, 9, 4)
                    Case "1515"
                        TextBox214.Text = "KEN!3"
                    Case "1516"
                        TextBox214.Text = "KEN!3 Update"
                    Case "1517"
                        TextBox214.Text = "KEN!4"
                    Case "1518"
                        TextBox214.Text = "KEN!4 Update"
                    Case Else
                        TextBox214.Text = "KEN!"
                End Select

                TextBox213.Text = My.Computer.Name
                ' Splits an 18-character key into six groups of three for display. For example,
                ' "ABCDEFGHIJKLMNOPQR" becomes "ABC.DEF/GHI.JKL/MNO.PQR".
                KenShowKey = Mid(KenKey, 1, 3) & "." & Mid(KenKey, 4, 3) & "/" & Mid(KenKey, 7, 3) & "." & Mid(KenKey, 10, 3) & "/" & Mid(KenKey, 13, 3) & "." & Mid(KenKey, 16, 3)

                ' KenOk becomes True only when ken.cfg exists and ReadKenCfg does not throw. Every
                ' other outcome leads to the abort branch below.
                If IO.File.Exists(KenPrg & "\ken.cfg") Then
                    Try
                        ReadKenCfg()
                        KenOk = True
                        StatusText = TextBox214.Text & ":Gefunden, Zugriff möglich."
                    Catch ex As Exception
                        StatusText = TextBox214.Text & ":Gefunden, kein Zugriff möglich. Rechte?"
                    End Try
                End If
            End If
        Catch ex As Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Zugriff auf KEN! Registry Werte" & ControlChars.Lf
        End Try

        ' Abort state: the later tabs are disabled, the report tab is shown and only the exit
        ' button (Button502) is enabled.
        If Not KenOk Then
            RichTextBox501.Text = RichTextBox501.Text & "Abbruch, KEN! nicht verfügbar!" & ControlChars.Lf
            ToolStripStatusLabel1.Text = "Abbruch, KEN! nicht verfügbar!"
            Button103.Enabled = False
            TabPage2.Enabled = False
            TabPage3.Enabled = False
            TabPage4.Enabled = False
            Button502.Enabled = True
            TabControl1.TabPages.Add(TabPage5)
            TabControl1.SelectedTab = TabPage5
        Else
            Try
                RichTextBox501.Text = RichTextBox501.Text & "Suche Kerio Connect via Registry (Software)" & ControlChars.Lf
                ' The service key below is tried only when this lookup throws, for example on a
                ' missing key. An existing key with an empty InstallPath leaves KerioPrg empty
                ' with no fallback.
                regKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Kerio\Mailserver")
                KerioPrg = regKey.GetValue("InstallPath", "")
                If KerioPrg <> "" And Strings.Right(KerioPrg, 1) = "\" Then
                    KerioPrg = Mid(KerioPrg, 1, Len(KerioPrg) - 1)
                End If
            Catch ex As Exception
                Try
                    If KerioPrg = "" Then
                        RichTextBox501.Text = RichTextBox501.Text & "Suche Kerio Connect via Registry (System)" & ControlChars.Lf
                        regKey = My.Computer.Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Services\KerioMailserver")
                        KerioPrg = regKey.GetValue("ImagePath", "")
                        ' ImagePath may be quoted. The 16 characters removed are "\mailserver.exe"
                        ' plus the closing quote, the unquoted case removes 15, and the leading
                        ' quote is stripped afterwards.
                        If KerioPrg <> "" And KerioPrg.EndsWith("\mailserver.exe""") Then
                            KerioPrg = Mid(KerioPrg, 1, Len(KerioPrg) - 16)
                        End If
                        If KerioPrg <> "" And KerioPrg.EndsWith("\mailserver.exe") Then
                            KerioPrg = Mid(KerioPrg, 1, Len(KerioPrg) - 15)
                        End If
                        If InStr(KerioPrg, """") <> 0 Then
                            KerioPrg = Replace(KerioPrg, """", "")
                        End If
                    End If
                Catch ex2 As Exception
                    RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Zugriff auf Kerio Registry Werte" & ControlChars.Lf
                End Try
            End Try

            Try
                If Exists(KerioPrg) Then
                    RichTextBox501.Text = RichTextBox501.Text & "Lese Kerio Connect Konfiguration" & ControlChars.Lf
                    ' The domain and option switches are read only when the config names a store
                    ' directory.
                    KerioMail = ReadKerioCfg("Directories", "StoreDir")
                    If KerioMail <> "" Then
                        KerioDomain = ReadKerioCfg("Domain", "Domain")
                        ReadCfgSwitches()
                    End If

                    ' The store is accepted only if its mail folder, or mail\<domain> when a
                    ' domain is known, exists. Only then are the values lower-cased and "found"
                    ' added to the status. Otherwise the raw values are kept.
                    If KerioMail <> "" And KerioDomain <> "" Then
                        If Exists(KerioMail & "\mail\" & KerioDomain) Then
                            KerioMail = LCase(KerioMail)
                            KerioDomain = LCase(KerioDomain)
                            StatusText = StatusText & " / Kerio:Gefunden"
                            RichTextBox501.Text = RichTextBox501.Text & "Kerio:Gefunden" & ControlChars.Lf
                            Thread.Sleep(500)
                        End If
                    ElseIf KerioMail <> "" Then
                        If Exists(KerioMail & "\mail") Then
                            KerioMail = LCase(KerioMail)
                            StatusText = StatusText & " / Kerio:Gefunden"
                            RichTextBox501.Text = RichTextBox501.Text & "Kerio:Gefunden" & ControlChars.Lf
                            Thread.Sleep(500)
                        End If
                    Else
                        RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen der Kerio Konfiguration. Zugriffsrechte?" & ControlChars.Lf
                    End If
                Else
                    RichTextBox501.Text = RichTextBox501.Text & "Kerio Programmverzeichnis aus Registry nicht gefunden." & ControlChars.Lf
                End If
            Catch ex As Exception
                RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen der Kerio Konfiguration. Zugriffsrechte?" & ControlChars.Lf
            End Try

            ' Without a store directory, a temporary target config is used instead, and the status
            ' shows "Temp Export".
            If KerioMail = "" Then
                TempKerioCfg()
                StatusText = StatusText & " / Kerio:Temp Export"
                RichTextBox501.Text = RichTextBox501.Text & "Kerio:Temp Export" & ControlChars.Lf
            End If

            TextBox221.Text = KerioPrg
            TextBox222.Text = KerioMail
            ComboBox221.SelectedItem = KerioDomain
            ToolStripStatusLabel1.Text = "Autokonfiguration / " & StatusText

            ' When the manual was read earlier or in debug mode, the step buttons are enabled
            ' according to the license. Otherwise only the focus moves: to the manual button when
            ' licensed, else to the license button.
            If ReadManual Or Debug Then
                If CheckLicense() Then
                    Button102.Enabled = True
                    Button103.Enabled = True
                    Button103.Select()
                Else
                    Button102.Enabled = True
                    Button102.Select()
                End If
                If Debug Then Button104.Visible = True
            ElseIf CheckLicense() Then
                Button101.Select()
            Else
                Button102.Select()
            End If
        End If

    End Sub


End Class
