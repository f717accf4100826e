Imports System.ServiceProcess
Imports Microsoft.Win32

''' <summary>The toolbox, started in a folder that holds the migration tool, on the stand-in services.</summary>
Public Class ToolboxTests

    ''' <summary>
    ''' Installed runs first. An empty file named after the migration tool and a copy of the toolbox
    ''' assembly as toolbox.exe are then placed in the current folder. The form's texts depend on
    ''' which tool file is present, as the tests below check.
    ''' </summary>
    Private Shared Function Toolbox(work As String, tool As String) As Global.toolbox.toolbox
        Installed(work)
        File.WriteAllText(tool, "")
        File.Copy(GetType(Global.toolbox.toolbox).Assembly.Location, "toolbox.exe")
        Dim box = Global.toolbox.My.MyProject.Forms.toolbox
        box.Show()
        Return box
    End Function

    ''' <summary>
    ''' Reads a value under the service's registry key. OpenSubKey returns Nothing for a missing
    ''' key, so the call then fails. A Start value of 3 is the Windows demand-start (manual)
    ''' setting.
    ''' </summary>
    Private Shared Function Service(name As String, value As String) As Integer
        Return Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & name).GetValue(value)
    End Function

    <Fact>
    Public Sub StartWithKenToolShowsItsServicesAndTarget()
        OnUiThread(Sub(work)
                       Dim root As String = Installed(work)
                       Dim box = Toolbox(work, "ken2kerio.exe")
                       ' With ken2kerio.exe present, the first button describes stopping the
                       ' source services. Only Label102 and Label104 show, green while the
                       ' services run.
                       Assert.Equal("AVM KEN!" & vbLf & "Dienste anhalten +" & vbLf & "Startart=Manuell", box.Button101.Text)
                       Assert.Equal("K!", box.Label102.Text)
                       Assert.Equal({Color.Green, Color.Green}, {box.Label102.BackColor, box.Label104.BackColor})
                       Assert.False(box.Label101.Visible Or box.Label103.Visible)
                       ' Buttons 103 and 104 stay disabled until the target service is stopped.
                       Assert.Equal({True, True, False, False}, {box.Button101.Enabled, box.Button102.Enabled, box.Button103.Enabled, box.Button104.Enabled})
                       ' KerioPrg, KerioMail and AdminPort are expected to hold the program
                       ' folder, the store under it and the admin port.
                       Assert.Equal({root & "\kerio", root & "\kerio\store", "4040"}, {box.KerioPrg, box.KerioMail, box.AdminPort})
                   End Sub)
    End Sub

    <Fact>
    Public Sub StartWithDavidToolShowsTheThreeDavidServices()
        OnUiThread(Sub(work)
                       ' dv2kerio.exe switches the form to three source-service labels instead of
                       ' one.
                       Dim box = Toolbox(work, "dv2kerio.exe")
                       Assert.Equal("dv2kerio", box.Button103.Text)
                       Assert.Equal({"P", "G", "W"}, {box.Label101.Text, box.Label102.Text, box.Label103.Text})
                       Assert.True(box.Label101.Visible And box.Label102.Visible And box.Label103.Visible)
                       Assert.Equal({Color.Green, Color.Green, Color.Green}, {box.Label101.BackColor, box.Label102.BackColor, box.Label103.BackColor})
                   End Sub)
    End Sub

    <Fact>
    Public Sub AltServerStopsOldServicesAndSetsThemToManual()
        OnUiThread(Sub(work)
                       Dim box = Toolbox(work, "ken2kerio.exe")
                       ' The stop shows in the registry at once, but label colours change only on
                       ' a Timer1 tick, so the tick handler is called by hand.
                       Handler(box, "Button101_Click")
                       Assert.Equal({1, 3}, {Service("KEN Service", "Status"), Service("KEN Service", "Start")})
                       Handler(box, "Timer1_Tick")
                       Assert.Equal(Color.Red, box.Label102.BackColor)
                       Assert.False(box.Button101.Enabled)
                   End Sub)
        OnUiThread(Sub(work)
                       Dim box = Toolbox(work, "dv2kerio.exe")
                       Handler(box, "Button101_Click")
                       For Each name As String In {"DavidPostMan", "DavidGrabbingServer", "DavidWebBox"}
                           ' Each of the three services must end with Status 1 and Start 3.
                           Assert.Equal({1, 3}, {Service(name, "Status"), Service(name, "Start")})
                       Next
                       Handler(box, "Timer1_Tick")
                       Assert.Equal({Color.Red, Color.Red, Color.Red}, {box.Label101.BackColor, box.Label102.BackColor, box.Label103.BackColor})
                   End Sub)
    End Sub

    <Fact>
    Public Sub StoppingTargetServiceLeavesRightsScript()
        OnUiThread(Sub(work)
                       Dim root As String = Installed(work)
                       Dim box = Toolbox(work, "ken2kerio.exe")
                       ' Button102 stops the target service. After the tick, Label104 turns red
                       ' and both Button103 and Button104 become enabled.
                       Handler(box, "Button102_Click")
                       Assert.Equal(ServiceControllerStatus.Stopped, New ServiceController("KerioMailserver").Status)
                       Handler(box, "Timer1_Tick")
                       Assert.Equal(Color.Red, box.Label104.BackColor)
                       Assert.True(box.Button103.Enabled And box.Button104.Enabled)
                       ' cmd cannot run the script here, so it stays behind.
                       Dim script As String() = File.ReadAllLines("filerights.cmd")
                       ' script(2) and script(5) grant full rights to the config file and,
                       ' recursively through /t, to the mail folder. /e edits the existing ACL,
                       ' and the echoed j answers the confirmation prompt.
                       Assert.Equal("echo j|Cacls """ & root & "\kerio\mailserver.cfg"" /e /p ""Jeder"":F", script(2))
                       Assert.Equal("echo j|Cacls """ & root & "\kerio\store\mail"" /t /e /p ""Jeder"":F", script(5))
                   End Sub)
    End Sub

    <Fact>
    Public Sub StartingTargetServiceSwapsNewerConfigOnly()
        ' Runs twice: the migrated cfg files are dated an hour after or an hour before now, so
        ' they are newer or older than the installed files written just before.
        For Each newer As Boolean In {True, False}
            OnUiThread(Sub(work)
                           Dim kerio As String = Path.Combine(work, "servers", "kerio")
                           Dim box = Toolbox(work, "ken2kerio.exe")
                           ' The service is stopped directly; the tick then updates the form so
                           ' that Button104 can be used.
                           Call New ServiceController("KerioMailserver").Stop()
                           Handler(box, "Timer1_Tick")
                           Directory.CreateDirectory("cfg")
                           File.WriteAllText("cfg\mailserver.cfg", "migrated")
                           File.WriteAllText("cfg\users.cfg", "migrated users")
                           For Each name As String In {"mailserver.cfg", "users.cfg"}
                               File.SetLastWriteTime(Path.Combine("cfg", name), Now.AddHours(If(newer, 1, -1)))
                           Next
                           ' Answering replies Yes to every prompt and keeps going until Timer2 is
                           ' off. With newer files, the first prompt offers the generated
                           ' configuration, and the installed files are kept as .old before the
                           ' migrated ones replace them.
                           Dim asked = Answering(DialogResult.Yes, Sub() Handler(box, "Button104_Click"), Function() Not box.Timer2.Enabled)
                           Assert.Equal(ServiceControllerStatus.Running, New ServiceController("KerioMailserver").Status)
                           Assert.Equal(newer, File.Exists(Path.Combine(kerio, "mailserver.cfg.old")))
                           Assert.Equal(newer, File.Exists(Path.Combine(kerio, "users.cfg.old")))
                           Assert.Equal(newer, File.ReadAllText(Path.Combine(kerio, "mailserver.cfg")) = "migrated")
                           Assert.Equal(newer, asked(0).StartsWith("Es wurde eine von ken2kerio erzeugte Konfiguration gefunden"))
                           Assert.Contains("Soll der Kerio Connect Administrator gestartet werden?", asked)
                       End Sub)
        Next
    End Sub

    <Fact>
    Public Sub MigrationHintAndInfo()
        OnUiThread(Sub(work)
                       Dim box = Toolbox(work, "ken2kerio.exe")
                       ' Both handlers run inside one Answering call, so texts(0) is the hint and
                       ' texts(1) the info box.
                       Dim texts = Answering(DialogResult.OK, Sub()
                                                                  Handler(box, "Button103_Click")
                                                                  Handler(box, "Button106_Click")
                                                              End Sub, Function() True)
                       Assert.StartsWith("Starten Sie das Migrationstool direkt außerhalb der Toolbox", texts(0))
                       Dim version As String = If(box.ProductVersion.EndsWith(".0"), box.ProductVersion.Substring(0, box.ProductVersion.Length - 2), box.ProductVersion)
                       Assert.Equal(box.ProductName & " " & version & vbLf & "(C) 2012-14 by Beispiel Systemhaus" & vbLf & "Erika Musterfrau" & vbLf & vbLf & "KEN:True" & vbLf & "Kerio:True" & vbLf, texts(1))
                   End Sub)
    End Sub

End Class
