' Drives a desktop form for moving from a legacy mail server to the service named KerioMailserver.
' It stops the old server's services, sets their start mode to manual, adjusts file rights,
' optionally swaps in a migrated configuration, and starts the new server. On load it picks the
' legacy system by which migration executable sits in the working directory. Then ReadRegistry
' records which services are installed and where the new server lives. ReadServices then polls
' every second, colouring status labels and enabling only the buttons valid for the current
' service states. The public fields carry that shared state between the handlers.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Management

Public Class toolbox

    ''' <summary>
    ''' Marker for the legacy system chosen in toolbox_Load ("David", "KEN!" or empty when no
    ''' migration tool was found); every other method branches on it, and an empty value leaves all
    ''' four action buttons disabled.
    ''' </summary>
    Public AltServer As String
    ''' <summary>
    ''' Install directory of the new mail server, derived in ReadRegistry from the service ImagePath
    ''' with the executable name and quotes stripped; the configuration file paths are built from
    ''' it.
    ''' </summary>
    Public KerioPrg As String
    ''' <summary>
    ''' Message store directory read from the StoreDir key of mailserver.cfg; empty when that file
    ''' or key is not found.
    ''' </summary>
    Public KerioMail As String
    ''' <summary>
    ''' Admin port as text from mailserver.cfg; WaitForKerio treats empty and "0" alike as no admin
    ''' page to open.
    ''' </summary>
    Public AdminPort As String
    ''' <summary>
    ''' Installation flags set by ReadRegistry when the matching service key has a non-empty
    ''' ImagePath; ReadServices queries only services whose flag is True.
    ''' </summary>
    Public DavidPM As Boolean
    Public DavidGS As Boolean
    Public DavidWB As Boolean
    Public KenSrv As Boolean
    ''' <summary>
    ''' True only when the directory derived from the new server's ImagePath exists; ReadServices
    ''' needs it before it queries that service.
    ''' </summary>
    Public KerioConnect As Boolean

    ''' <summary>
    ''' ANSI variants of the Windows INI-file API, declared for reading and writing private profile
    ''' strings.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Integer

    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer




    ''' <summary>
    ''' Sets the form up for whichever migration tool is present, then loads registry data before
    ''' the first status poll.
    ''' </summary>
    Private Sub toolbox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.ProductName


        ToolStripStatusLabel1.Text = ""
        ToolStripStatusLabel2.Text = ""

        ' The three legacy status labels start grey and hidden; ReadServices makes each visible
        ' only if its service is installed, while Label104 stays visible.
        Label101.BackColor = Color.Gray
        Label101.Visible = False
        Label102.BackColor = Color.Gray
        Label102.Visible = False
        Label103.BackColor = Color.Gray
        Label103.Visible = False
        Label104.BackColor = Color.Gray

        ' Flags are reset here because ReadRegistry only ever sets them to True.
        DavidPM = False
        DavidGS = False
        KenSrv = False
        KerioConnect = False

        ' Button105 starts blank and disabled; nothing in this form enables it.
        Button105.Text = ""
        Button105.Enabled = False

        ToolTip1.SetToolTip(Label104, "Status des Kerio Connect Servers")

        ' The first migration executable found decides AltServer; if both exist, the first check
        ' wins.
        If File.Exists(".\dv2kerio.exe") Then
            'Migration von David nach Kerio
            Button101.Text = "Tobit David" & vbLf & "Dienste anhalten +" & vbLf & "Startart=Manuell"
            Label101.Text = "P"
            Label102.Text = "G"
            Label103.Text = "W"
            ToolTip1.SetToolTip(Label101, "Status des David Postman")
            ToolTip1.SetToolTip(Label102, "Status des David Grabbing Servers")
            ToolTip1.SetToolTip(Label103, "Status der David Webbox")

            Button103.Text = "dv2kerio"
            AltServer = "David"
        ElseIf File.Exists(".\ken2kerio.exe") Then
            'Migration von KEN! nach Kerio
            Button101.Text = "AVM KEN!" & vbLf & "Dienste anhalten +" & vbLf & "Startart=Manuell"
            ' This system has one service, so only the middle label is labelled and used.
            Label101.Text = ""
            Label102.Text = "K!"
            Label103.Text = ""
            ToolTip1.SetToolTip(Label102, "Status des AVM KEN! Servers")

            Button103.Text = "ken2kerio"
            AltServer = "KEN!"
        Else
            'letzte Anpassung
            AltServer = ""
            ' With AltServer empty, ReadRegistry reads only the new server's key and ReadServices
            ' leaves every action button disabled.
            ToolStripStatusLabel1.Text = "Migrationstool nicht gefunden"

        End If

        ' ReadRegistry must run before ReadServices, since the polling depends on the flags and
        ' KerioConnect it sets.
        ReadRegistry()
        ReadServices()

        ' A one-second poll keeps labels and buttons in step with service states changed by the
        ' buttons or from outside.
        Timer1.Interval = 1000
        Timer1.Start()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ReadServices()
    End Sub

    ''' <summary>
    ''' Timer2 is started only by Button104_Click and runs until WaitForKerio sees the new server
    ''' running.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        WaitForKerio()
    End Sub

    ''' <summary>
    ''' Each lookup sits in its own Try: OpenSubKey returns Nothing for a missing key, so GetValue
    ''' then throws and the flag stays False without affecting the other lookups.
    ''' </summary>
    Private Sub ReadRegistry()
        Dim DavPMPath As String
        Dim DavGSPath As String
        Dim DavWBPath As String
        Dim KenSrvPath As String
        Dim KerioSrvPath As String


        Dim regKey As RegistryKey


        If AltServer = "David" Then
            Try
                'Dienst DavPostMan
                regKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\DavidPostMan")
                DavPMPath = regKey.GetValue("ImagePath", "")
                regKey.Close()
                If (DavPMPath <> "") Then
                    DavidPM = True
                End If
            Catch ex As Exception
            End Try
            Try
                'Dienst DavGrabbingServer
                regKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\DavidGrabbingServer")
                DavGSPath = regKey.GetValue("ImagePath", "")
                regKey.Close()
                If (DavGSPath <> "") Then
                    DavidGS = True
                End If
            Catch ex As Exception
            End Try
            Try
                'Dienst DavWebBox
                regKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\DavidWebBox")
                DavWBPath = regKey.GetValue("ImagePath", "")
                regKey.Close()
                If (DavWBPath <> "") Then
                    DavidWB = True
                End If
            Catch ex As Exception
            End Try
        ElseIf AltServer = "KEN!" Then
            Try
                'Dienst KEN Service
                regKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\KEN Service")
                KenSrvPath = regKey.GetValue("ImagePath", "")
                regKey.Close()
                If (KenSrvPath <> "") Then
                    KenSrv = True
                End If
            Catch ex As Exception
            End Try
        End If
        ' Strips the executable from the ImagePath to get the install directory, for example
        ' "C:\Srv\mailserver.exe" in quotes (ending in 16 characters: backslash, mailserver, .exe
        ' and the closing quote) becomes a path with only a leading quote, which the quote removal
        ' then drops, leaving C:\Srv.
        Try
            'Dienst KerioMailserver
            regKey = My.Computer.Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Services\KerioMailserver")
            KerioSrvPath = regKey.GetValue("ImagePath", "")
            regKey.Close()
            If (KerioSrvPath <> "") And (KerioSrvPath.EndsWith("\mailserver.exe""")) Then
                KerioSrvPath = Mid$(KerioSrvPath, 1, Len(KerioSrvPath) - 16)
            End If
            ' Second trim handles an ImagePath without quotes, where the executable suffix is 15
            ' characters long.
            If (KerioSrvPath <> "") And (KerioSrvPath.EndsWith("\mailserver.exe")) Then
                KerioSrvPath = Mid$(KerioSrvPath, 1, Len(KerioSrvPath) - 15)
            End If


            If InStr(KerioSrvPath, """") <> 0 Then
                KerioSrvPath = Replace(KerioSrvPath, """", "")
            End If

            'Pfade evtl.anpassen bzw. Verzeichnisse pruefen

            If Directory.Exists(KerioSrvPath) Then
                ' KerioPrg must be set before the ReadKerioCfg calls, since that function looks
                ' for mailserver.cfg in KerioPrg first; KerioMail is still empty at the first
                ' call.
                KerioConnect = True
                KerioPrg = KerioSrvPath

                'Konfiguration des Kerio Connect Servers auesseres Verzeichnis
                KerioMail = ReadKerioCfg("Directories", "StoreDir")

                'Port des Kerio Connect Admin
                AdminPort = ReadKerioCfg("service-admin", "Port")
            End If

        Catch ex As Exception

            'kein Kerio Server eingerichtet

        End Try

    End Sub

    ''' <summary>
    ''' Runs once at load and then on every Timer1 tick; all four buttons are first disabled, then
    ''' re-enabled only by the states found below.
    ''' </summary>
    Private Sub ReadServices()
        Dim SC As System.ServiceProcess.ServiceController
        'alle Buttons deaktivieren und ggf. freischalten
        Button101.Enabled = False
        Button102.Enabled = False
        Button103.Enabled = False
        Button104.Enabled = False

        'Status der Dienste
        If AltServer = "David" Then
            'Postman
            If DavidPM = True Then
                Label101.Visible = True
                ' ServiceController.Status is read without a Try; the flag check keeps this to
                ' services whose registry key was found.
                SC = New System.ServiceProcess.ServiceController("DavidPostMan")
                If (SC.Status = ServiceProcess.ServiceControllerStatus.Running) Then
                    Label101.BackColor = Color.Green
                    Button101.Enabled = True
                ElseIf (SC.Status = ServiceProcess.ServiceControllerStatus.Stopped) Then
                    Label101.BackColor = Color.Red
                    Button101.Enabled = False
                Else
                    Label101.BackColor = Color.Gray
                    Button101.Enabled = False
                End If
            End If

            'GrabbingServer
            If DavidGS = True Then
                Label102.Visible = True
                SC = New System.ServiceProcess.ServiceController("DavidGrabbingServer")
                ' Button101 ends up enabled if any checked service is running, but a later service
                ' in a transitional state (neither Running nor Stopped) disables it again, so the
                ' order PostMan, GrabbingServer, WebBox decides the result.
                If (SC.Status = ServiceProcess.ServiceControllerStatus.Running) Then
                    Label102.BackColor = Color.Green
                    Button101.Enabled = True
                ElseIf (SC.Status = ServiceProcess.ServiceControllerStatus.Stopped) Then
                    Label102.BackColor = Color.Red
                    If Button101.Enabled = False Then
                        Button101.Enabled = False
                    End If
                Else
                    Label102.BackColor = Color.Gray
                    Button101.Enabled = False
                End If
            End If

            'WebBox
            If DavidWB = True Then
                Label103.Visible = True
                SC = New System.ServiceProcess.ServiceController("DavidWebBox")
                If (SC.Status = ServiceProcess.ServiceControllerStatus.Running) Then
                    Label103.BackColor = Color.Green
                    Button101.Enabled = True
                ElseIf (SC.Status = ServiceProcess.ServiceControllerStatus.Stopped) Then
                    Label103.BackColor = Color.Red
                    If Button101.Enabled = False Then
                        Button101.Enabled = False
                    End If
                Else
                    Label103.BackColor = Color.Gray
                    Button101.Enabled = False
                End If
            End If

        ElseIf (AltServer = "KEN!") And (KenSrv = True) Then
            Label102.Visible = True
            SC = New System.ServiceProcess.ServiceController("KEN Service")
            If (SC.Status = ServiceProcess.ServiceControllerStatus.Running) Then
                Label102.BackColor = Color.Green
                Button101.Enabled = True
            ElseIf (SC.Status = ServiceProcess.ServiceControllerStatus.Stopped) Then
                Label102.BackColor = Color.Red
                Button101.Enabled = False
            Else
                Label102.BackColor = Color.Gray
                Button101.Enabled = False
            End If
        End If

        ' Running new server enables only the stop button; stopped enables the migration and start
        ' buttons; any pending state disables all three.
        If (AltServer <> "") And (KerioConnect = True) Then
            SC = New System.ServiceProcess.ServiceController("KerioMailserver")
            If (SC.Status = ServiceProcess.ServiceControllerStatus.Running) Then
                Label104.BackColor = Color.Green
                Button102.Enabled = True
                Button103.Enabled = False
                Button104.Enabled = False
            ElseIf (SC.Status = ServiceProcess.ServiceControllerStatus.Stopped) Then
                Label104.BackColor = Color.Red
                Button102.Enabled = False
                Button103.Enabled = True
                Button104.Enabled = True
            Else
                Label104.BackColor = Color.Gray
                Button102.Enabled = False
                Button103.Enabled = False
                Button104.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Timer2 handler: relies on the label colour set by ReadServices on Timer1, so it reacts at
    ''' most one poll after the service reports Running.
    ''' </summary>
    Private Sub WaitForKerio()
        'Wenn Kerio laeuft Admin aufrufen?
        If (Label104.BackColor = Color.Green) Then
            ' The timer is stopped before the modal question so the prompt is not raised again on
            ' the next ticks.
            Timer2.Stop()

            'Admin starten?
            If (AdminPort <> "") And (AdminPort <> "0") Then

                Dim CfgResult As Integer
                CfgResult = MsgBox("Soll der Kerio Connect Administrator gestartet werden?", MsgBoxStyle.YesNo, "Info")
                If CfgResult = vbYes Then
                    Try
                        System.Diagnostics.Process.Start("http://localhost:" + AdminPort)
                    Catch ex As Exception
                        MsgBox("Beim Aufruf des Kerio Connect Administrators ist ein Fehler aufgetreten!", MsgBoxStyle.Exclamation)
                    End Try
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans mailserver.cfg line by line for Key inside the table or list named Section and returns
    ''' the text between the variable tag and "&lt;/variable&gt;", or "" when the file, section or
    ''' key is absent or parsing fails.
    ''' </summary>
    Private Function ReadKerioCfg(ByVal Section As String, ByVal Key As String) As String
        Dim tmpfPath As String
        Dim tmpLine As String
        Dim tmpSect As String
        Dim KeyFound As Boolean = False
        'Pfade evtl.anpassen bzw. Verzeichnisse pruefen
        Dim FindKey As String = "<variable name=" & """" & Key & """" & ">"
        tmpLine = ""
        tmpSect = ""

        ' The copy in the program directory is preferred; KerioMail serves as the fallback once
        ' StoreDir has been read.
        If (KerioPrg <> "") And (File.Exists(KerioPrg & "\mailserver.cfg")) Then
            'Konfiguration aus Programmpfad
            tmpfPath = KerioPrg & "\mailserver.cfg"
        ElseIf (File.Exists(KerioMail & "\mailserver.cfg")) Then
            'Konfiguration aus Serverpfad
            tmpfPath = KerioMail & "\mailserver.cfg"
        Else
            tmpfPath = ""
        End If

        If (File.Exists(tmpfPath)) Then

            Try
                ' File number 1 is also used by SetRights; both close it on every path so neither
                ' call finds it still open.
                FileOpen(1, tmpfPath, OpenMode.Input)
                Do While Not EOF(1)
                    tmpLine = Trim(LineInput(1))
                    ' Once the section opener has been seen, tmpSect stays set, so the first later
                    ' line containing the key is taken.
                    If (tmpLine = "<table name=" & """" & Section & """" & ">") Or (tmpLine = "<list name=" & """" & Section & """" & ">") Then
                        tmpSect = Section
                    ElseIf (tmpSect = Section) Then
                        If InStr(tmpLine, FindKey) <> 0 Then
                            ' For the line <variable name="Port">4040</variable>, FindKey is 22
                            ' characters long, so Mid starts right after it at "4040</variable>"
                            ' and the next step keeps the 4 characters before the closing tag.
                            tmpLine = Mid$(tmpLine, InStr(tmpLine, FindKey) + Len(FindKey))
                            ' If the closing tag is missing, InStr gives 0 and Mid gets length -1,
                            ' which throws and lands in the Catch, so the result is "".
                            tmpLine = Mid$(tmpLine, 1, InStr(tmpLine, "</variable>") - 1)
                            KeyFound = True
                            Exit Do
                        End If
                    End If

                Loop
                FileClose(1)
                ' Without this, the last line read would be returned when the key never appears.
                If Not KeyFound Then
                    tmpLine = ""
                End If

            Catch ex As Exception
                FileClose(1)
                tmpLine = ""
            End Try
        End If
        ReadKerioCfg = tmpLine
    End Function

    Private Function Version() As String
        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
        Dim tmpVers As String = Me.ProductVersion
        If Strings.Right(tmpVers, 2) = ".0" Then
            tmpVers = Mid$(tmpVers, 1, Len(tmpVers) - 2)
        End If
        If fvi.FileMinorPart = 8 Then
            tmpVers = tmpVers & " Beta"
        ElseIf fvi.FileMinorPart = 9 Then
            tmpVers = tmpVers & " RC"
        End If
        Version = tmpVers
    End Function

    ''' <summary>
    ''' For each legacy service, sets the start mode to Manual through WMI
    ''' Win32_Service.ChangeStartMode and then stops it; every step has its own Try, so one failure
    ''' does not block the rest and errors are not reported.
    ''' </summary>
    Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button101.Click
        If AltServer = "David" Then
            'David Starttyp Manuel
            'Postman
            'GrabbingServer
            'WebBox
            'Dienste anhalten

            Try
                Dim mc As ManagementObject
                Dim moParams As ManagementBaseObject
                Dim outParams As ManagementBaseObject
                Dim result As Integer

                mc = New ManagementObject("\\.\root\cimv2:Win32_Service.Name='DavidPostMan'")
                moParams = mc.GetMethodParameters("ChangeStartMode")
                moParams("StartMode") = "Manual"
                outParams = mc.InvokeMethod("ChangeStartMode", moParams, Nothing)

                result = Convert.ToInt32(outParams("returnValue"))
                ' A non-zero WMI return value is turned into an exception only to leave this Try;
                ' the following Stop still runs.
                If (result <> 0) Then Throw New Exception("ChangeStartMode method error code " & result)
            Catch
            End Try
            Try
                Dim SC As System.ServiceProcess.ServiceController
                SC = New System.ServiceProcess.ServiceController("DavidPostMan")
                ' Stop only sends the request; the label turns red once a later poll of
                ' ReadServices sees the Stopped state.
                SC.Stop()
            Catch
            End Try

            Try
                Dim mc As ManagementObject
                Dim moParams As ManagementBaseObject
                Dim outParams As ManagementBaseObject
                Dim result As Integer

                mc = New ManagementObject("\\.\root\cimv2:Win32_Service.Name='DavidGrabbingServer'")
                moParams = mc.GetMethodParameters("ChangeStartMode")
                moParams("StartMode") = "Manual"
                outParams = mc.InvokeMethod("ChangeStartMode", moParams, Nothing)

                result = Convert.ToInt32(outParams("returnValue"))
                If (result <> 0) Then Throw New Exception("ChangeStartMode method error code " & result)
            Catch
            End Try
            Try
                Dim SC As System.ServiceProcess.ServiceController
                SC = New System.ServiceProcess.ServiceController("DavidGrabbingServer")
                SC.Stop()
            Catch
            End Try

            Try
                Dim mc As ManagementObject
                Dim moParams As ManagementBaseObject
                Dim outParams As ManagementBaseObject
                Dim result As Integer

                mc = New ManagementObject("\\.\root\cimv2:Win32_Service.Name='DavidWebBox'")
                moParams = mc.GetMethodParameters("ChangeStartMode")
                moParams("StartMode") = "Manual"
                outParams = mc.InvokeMethod("ChangeStartMode", moParams, Nothing)

                result = Convert.ToInt32(outParams("returnValue"))
                If (result <> 0) Then Throw New Exception("ChangeStartMode method error code " & result)
            Catch
            End Try
            Try
                Dim SC As System.ServiceProcess.ServiceController
                SC = New System.ServiceProcess.ServiceController("DavidWebBox")
                SC.Stop()
            Catch
            End Try
        ElseIf AltServer = "KEN!" Then
            'KEN Starttyp Manuel
            'KEN Service
            'Dienst anhalten
            Try
                Dim mc As ManagementObject
                Dim moParams As ManagementBaseObject
                Dim outParams As ManagementBaseObject
                Dim result As Integer

                ' The WMI object path quotes the service name, which contains a space.
                mc = New ManagementObject("\\.\root\cimv2:Win32_Service.Name='KEN Service'")
                moParams = mc.GetMethodParameters("ChangeStartMode")
                moParams("StartMode") = "Manual"
                outParams = mc.InvokeMethod("ChangeStartMode", moParams, Nothing)

                result = Convert.ToInt32(outParams("returnValue"))
                If (result <> 0) Then Throw New Exception("ChangeStartMode method error code " & result)
            Catch
            End Try
            Try
                Dim SC As System.ServiceProcess.ServiceController
                SC = New System.ServiceProcess.ServiceController("KEN Service")
                SC.Stop()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stops the new server and then grants file rights; a failure in either shows one error
    ''' message.
    ''' </summary>
    Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button102.Click
        Try
            Dim SC As System.ServiceProcess.ServiceController
            SC = New System.ServiceProcess.ServiceController("KerioMailserver")
            SC.Stop()
            SetRights()
        Catch
            MsgBox("Beim Anhalten des Kerio Connect Servers ist ein Fehler aufgetreten!", MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a temporary batch file that runs Cacls to give the local group named "Jeder" full
    ''' control over both configuration files, the store directory and, recursively, its mail
    ''' subfolder, runs it hidden, then deletes it.
    ''' </summary>
    Private Sub SetRights()
        'Rechtevergabe
        Button103.Enabled = False
        Dim CMDStr1 As String
        Dim CMDStr2 As String
        Dim CMDStr3 As String
        Dim CMDStr4 As String
        Try
            ' "echo j|" pipes the confirmation answer into Cacls; /e edits the existing ACL
            ' instead of replacing it and /p sets the permission for the named account.
            CMDStr1 = "echo j|Cacls """ & KerioPrg & "\mailserver.cfg"" /e /p ""Jeder"":F"
            CMDStr2 = "echo j|Cacls """ & KerioPrg & "\users.cfg"" /e /p ""Jeder"":F"
            CMDStr3 = "echo j|Cacls """ & KerioMail & """ /e /p ""Jeder"":F"
            CMDStr4 = "echo j|Cacls """ & KerioMail & "\mail"" /t /e /p ""Jeder"":F"

            FileOpen(1, ".\filerights.cmd", OpenMode.Output)
            PrintLine(1, "@echo off")
            PrintLine(1, "echo Passe Rechte für Kerio Connect an")
            PrintLine(1, CMDStr1)
            PrintLine(1, CMDStr2)
            PrintLine(1, CMDStr3)
            PrintLine(1, CMDStr4)
            FileClose(1)
            If File.Exists(".\filerights.cmd") Then
                ' Shell waits for the batch to finish, so the file is deleted only after the
                ' rights are applied, and the form does not respond meanwhile.
                Shell(".\filerights.cmd", AppWinStyle.Hide, True)
            End If
            If File.Exists(".\filerights.cmd") Then
                Kill(".\filerights.cmd")
            End If
        Catch ex As Exception

        End Try
        ' Button103 is disabled during the run; the next ReadServices tick sets it from the
        ' service state again.
        Button103.Enabled = True

    End Sub

    ''' <summary>
    ''' Only tells the user to run the migration tool outside this program with normal user rights.
    ''' </summary>
    Private Sub Button103_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button103.Click
        'Wenn die Kerio Dienste angehalten sind
        MsgBox("Starten Sie das Migrationstool direkt außerhalb der Toolbox mit normalen Benutzerrechten.", MsgBoxStyle.Information, "Info")
    End Sub

    ''' <summary>
    ''' Offers to replace the installed configuration with the copy in the local cfg folder when
    ''' that copy is newer, then starts the new server and arms Timer2 for the admin prompt.
    ''' </summary>
    Private Sub Button104_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button104.Click

        Dim CfgResult As Integer
        Dim AltName As String = ""
        'Kerio Server starten
        'Abfrage ob lokaler mailserver.cfg aktueller als der im Kerio Ordner
        Try
            ' The swap is offered only when both files exist and the local one has the later write
            ' time.
            If (File.Exists(KerioPrg & "\mailserver.cfg")) And (File.Exists(".\cfg\mailserver.cfg")) Then

                If Date.Compare(File.GetLastWriteTime(".\cfg\mailserver.cfg"), File.GetLastWriteTime(KerioPrg & "\mailserver.cfg")) > 0 Then

                    If AltServer = "David" Then
                        AltName = "dv2kerio"
                    ElseIf AltServer = "KEN!" Then
                        AltName = "ken2kerio"


                    End If
                    'Aktueller als die im Kerio Ordner gespeicherte
                    CfgResult = MsgBox("Es wurde eine von " & AltName & " erzeugte Konfiguration gefunden" & vbLf & _
                                       "Soll diese die vorhandene Kerio Connect Konfiguration" & vbLf & _
                                       "überschreiben?", MsgBoxStyle.YesNo, "Info")
                    'Tausch der Konfigurationsdateien
                    If CfgResult = vbYes Then

                        'mailserver.cfg
                        If File.Exists(KerioPrg & "\mailserver.cfg.old") Then
                            ' Rename fails if the target exists, so an older .old backup is
                            ' deleted first; only one backup generation is kept.
                            Kill(KerioPrg & "\mailserver.cfg.old")
                        End If
                        Rename(KerioPrg & "\mailserver.cfg", KerioPrg & "\mailserver.cfg.old")
                        FileCopy(".\cfg\mailserver.cfg", KerioPrg & "\mailserver.cfg")
                        'users.cfg
                        If (File.Exists(KerioPrg & "\users.cfg")) And (File.Exists(".\cfg\users.cfg")) Then

                            ' users.cfg is replaced only when the user agreed for mailserver.cfg
                            ' and the local users.cfg is also newer.
                            If Date.Compare(File.GetLastWriteTime(".\cfg\users.cfg"), File.GetLastWriteTime(KerioPrg & "\users.cfg")) > 0 Then
                                If File.Exists(KerioPrg & "\users.cfg.old") Then
                                    Kill(KerioPrg & "\users.cfg.old")
                                End If
                                Rename(KerioPrg & "\users.cfg", KerioPrg & "\users.cfg.old")
                                FileCopy(".\cfg\users.cfg", KerioPrg & "\users.cfg")
                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            ' The user is told of a failed swap, and a renamed file gets its name back.
            MsgBox("Beim Tausch der Konfigurationsdateien ist ein Fehler aufgetreten!", MsgBoxStyle.Exclamation)
            ' If the failure happened between rename and copy, the backup is renamed back so the
            ' server is not left without a configuration.
            If Not File.Exists(KerioPrg & "\mailserver.cfg") And File.Exists(KerioPrg & "\mailserver.cfg.old") Then Rename(KerioPrg & "\mailserver.cfg.old", KerioPrg & "\mailserver.cfg")
            If Not File.Exists(KerioPrg & "\users.cfg") And File.Exists(KerioPrg & "\users.cfg.old") Then Rename(KerioPrg & "\users.cfg.old", KerioPrg & "\users.cfg")
        End Try


        Try
            Dim SC As System.ServiceProcess.ServiceController
            SC = New System.ServiceProcess.ServiceController("KerioMailserver")
            ' The start is attempted whether or not the swap happened or failed; start errors are
            ' ignored, and the status label shows the outcome.
            SC.Start()
        Catch
        End Try
        'ggf. Admin starten?
        Timer2.Interval = 1000
        ' WaitForKerio then polls once per second until the server is running.
        Timer2.Start()

    End Sub

    ''' <summary>
    ''' Asks a yes/no question and only shows the chosen answer back to the user.
    ''' </summary>
    Private Sub Button105_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button105.Click

        Dim CfgResult As Integer
        CfgResult = MsgBox("Wollen Sie die David Signaturen für die Outlook Clients bereitstellen?", MsgBoxStyle.YesNo, "Info")
        If CfgResult = vbYes Then
            MsgBox("Ja", MsgBoxStyle.Information, "Info")
        Else
            MsgBox("Nein", MsgBoxStyle.Information, "Info")
        End If

    End Sub

    ''' <summary>
    ''' Shows product name, computed version, fixed credit lines and the installation flags found by
    ''' ReadRegistry for the chosen legacy system and the new server.
    ''' </summary>
    Private Sub Button106_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button106.Click
        Dim AboutText = Me.ProductName & " " & Version() & vbLf
        AboutText = AboutText & "(C) 2012-14 by Beispiel Systemhaus" & vbLf
        AboutText = AboutText & "Erika Musterfrau" & vbLf
        AboutText = AboutText & vbLf
        If AltServer = "David" Then
            AboutText = AboutText & "D.PM:" & DavidPM.ToString & vbLf & "D.GS:" & DavidGS.ToString & vbLf & "D.WB:" & DavidWB.ToString & vbLf
        ElseIf AltServer = "KEN!" Then
            AboutText = AboutText & "KEN:" & KenSrv.ToString & vbLf
        End If
        AboutText = AboutText & "Kerio:" & KerioConnect.ToString & vbLf

        MsgBox(AboutText, MsgBoxStyle.Information, "Info")

    End Sub

    ''' <summary>
    ''' Returns True only when the named service is currently Running; every other state gives
    ''' False.
    ''' </summary>
    Function ServiceAvailable(ByVal Dienst As String) As Boolean

        Dim SC As System.ServiceProcess.ServiceController
        SC = New System.ServiceProcess.ServiceController(Dienst)
        ServiceAvailable = SC.Status = ServiceProcess.ServiceControllerStatus.Running

    End Function

End Class
