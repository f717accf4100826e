' Stand-in installations of the two mail servers, host programs that are not rebuilt here: copies
' stubs/servers (the source server's ken.cfg and mail folder, the target server's mailserver.cfg,
' users.cfg and store) into a scratch folder and writes their registry keys and services, running,
' under MONO_REGISTRY_PATH, and registers the WordPad stand-in (a copy of stubs/viewers/notepad)
' under HKEY_CLASSES_ROOT as Windows does. Usage: mono Setup.exe FOLDER
Imports System.IO
Imports Microsoft.Win32

Public Module Setup

    Public Sub Main(ByVal args As String())
        Console.WriteLine(Install(args(0)))
    End Sub

    ''' <summary>
    ''' Installs into folder and returns it as the registry holds it (with backslashes, as on Windows).
    ''' </summary>
    Public Function Install(ByVal folder As String) As String
        Dim root As String = Path.GetFullPath(folder).Replace("/", "\")
        CopyTree(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "servers"), Path.GetFullPath(folder), root)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\AVM\KEN\CurrentVersion")
            key.SetValue("InstallDirectory", root & "\ken")
            key.SetValue("MailImapDirectory", root & "\ken\mailroot")
            key.SetValue("CDKey", "KEN40000" & "1517" & "ABCDEF")
        End Using
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Kerio\Mailserver")
            key.SetValue("InstallPath", root & "\kerio\")
        End Using
        AddService("KEN Service", root & "\ken\KENService.exe")
        AddService("KerioMailserver", """" & root & "\kerio\mailserver.exe""")
        For Each name As String In {"DavidPostMan", "DavidGrabbingServer", "DavidWebBox"}
            AddService(name, root & "\david\" & name & ".exe")
        Next
        Directory.CreateDirectory(Path.Combine(folder, "viewers"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "viewers", "notepad"), Path.Combine(folder, "viewers", "WORDPAD.EXE"), True)
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey("Wordpad.Document.1")
            ' The program is started by this path, so it stands as this machine writes it.
            key.SetValue("FriendlyTypeName", "@""" & Path.GetFullPath(folder) & "/viewers/WORDPAD.EXE"",-190", RegistryValueKind.ExpandString)
        End Using
        Return root
    End Function

    ' A running service with automatic start, as the service stand-in keeps it.
    Private Sub AddService(ByVal name As String, ByVal imagePath As String)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\" & name)
            key.SetValue("ImagePath", imagePath)
            key.SetValue("Start", 2, RegistryValueKind.DWord)
            key.SetValue("Status", 4, RegistryValueKind.DWord)
        End Using
    End Sub

    ' Copies a folder; in the .cfg files %ROOT% becomes the installation folder.
    Private Sub CopyTree(ByVal source As String, ByVal target As String, ByVal root As String)
        Directory.CreateDirectory(target)
        For Each name As String In Directory.GetFiles(source)
            Dim copy As String = Path.Combine(target, Path.GetFileName(name))
            If name.EndsWith(".cfg") Then
                File.WriteAllText(copy, File.ReadAllText(name).Replace("%ROOT%", root))
            Else
                File.Copy(name, copy, True)
            End If
        Next
        For Each folder As String In Directory.GetDirectories(source)
            CopyTree(folder, Path.Combine(target, Path.GetFileName(folder)), root)
        Next
    End Sub

End Module
