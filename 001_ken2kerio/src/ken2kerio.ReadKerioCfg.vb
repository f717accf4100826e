' Reads the mail server's settings and user list from text files, taken either from the folder in
' KerioPrg or from a copy in the cfg folder under the startup path, and fills form tables and
' checkboxes from them. ReadKerioCfg scans mailserver.cfg for one variable inside a named section.
' ReadCfgSwitches and TempKerioCfg combine such values with the tool's own saved settings into
' checkbox states. ReadKerioUser and ReadKerioUserExport each rebuild dtKerioUser, from users.cfg
' or users.csv. SearchDelUser compares store folders gathered in dtFolder with dtUser. Every file
' read uses file number 1, so these reads must not be nested.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Resources
Imports System.Management

Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs dtUser already filled, with the user name in column 0, and ScanDir to put folder names
    ''' into dtFolder when Scanwahl is "dir". GesamtUserDel is reset here and numbers the
    ''' placeholder rows.
    ''' </summary>
    Private Sub SearchDelUser()
        'schaut im Kerio-Store nach nicht mehr vorhandenen Benutzern

        GesamtUserDel = 0

        ' The column is added before scanning; Reset at the end drops rows and columns, so the
        ' next call can add it again without a duplicate column name.
        dtFolder.Columns.Add("Folder", Type.GetType("System.String"))

        Scanwahl = "dir"    'nur Ordner suchen
        ScanDir(KenMail)

        For Each row As Object In dtFolder.Rows

            ' A folder that matches a user exactly is blanked, which also makes the length test
            ' below fail, so it is skipped. Without Option Compare the match is case-sensitive.
            Dim Folder As String = row(0)

            For Each rowU As Object In dtUser.Rows
                If rowU(0) = Folder Then
                    Folder = ""
                    Exit For
                End If
            Next

            ' Only names of at least 18 characters with hyphens at positions 9 and 14 count as
            ' user folders; "public" fails. Because And evaluates both sides, Mid runs on short
            ' names too and returns "" there, without error.
            If Len(Folder) >= 18 And Mid(Folder, 9, 1) = "-" And Mid(Folder, 14, 1) = "-" Then

                Dim MailStore As String = KenMail & "\"

                ' The existence check uses the lowercased name, but the added row keeps the name
                ' as scanned.
                If Directory.Exists(MailStore + LCase(row(0))) Then
                    'Postordner vorhanden, Benutzer aber nicht mehr, dann Löschvormerken
                    GesamtUserDel = GesamtUserDel + 1
                    ' Adds the folder name, a label such as "Gelöscht3" for the third hit, four
                    ' empty columns and flag "D". Str(3) gives " 3" with a sign space, hence Trim.
                    dtUser.Rows.Add(row(0), "Gelöscht" & Trim(Str(GesamtUserDel)), "", "", "", "", "D")
                End If
            End If
        Next


        dtFolder.Reset()

    End Sub


    ''' <summary>
    ''' First turns seven backslash sequences into the umlauts and ß from the table, then replaces
    ''' every other backslash with the three characters after it by one underscore. For example,
    ''' "M\374ller" becomes "Müller" and "a\123b" becomes "a_b".
    ''' </summary>
    Private Function utf82text(ByVal Wert As String) As String
        ' ersetzt die utf8 Escape Sequenz gemäß Kerio Konventionen in Textzeichen

        Dim Utf8Code As String = ""
        Dim Alpha As String = ""
        Dim x As Integer

        For x = 1 To 7
            Select Case x
                Case 1
                    Utf8Code = "\344"
                    Alpha = "ä"
                Case 2
                    Utf8Code = "\366"
                    Alpha = "ö"
                Case 3
                    Utf8Code = "\374"
                    Alpha = "ü"
                Case 4
                    Utf8Code = "\304"
                    Alpha = "Ä"
                Case 5
                    Utf8Code = "\326"
                    Alpha = "Ö"
                Case 6
                    Utf8Code = "\334"
                    Alpha = "Ü"
                Case 7
                    Utf8Code = "\337"
                    Alpha = "ß"
            End Select

            While InStr(Wert, Utf8Code) <> 0
                Wert = Replace(Wert, Utf8Code, Alpha)
            End While
        Next

        ' Each pass takes the first backslash and up to three following characters and replaces
        ' all equal sequences. This removes that backslash, so the loop ends when none remain. At
        ' the end of the string Mid returns fewer characters, so a trailing "\1" becomes "_".
        While InStr(Wert, "\") <> 0
            Utf8Code = Mid(Wert, InStr(Wert, "\"), 4)
            Wert = Replace(Wert, Utf8Code, "_")
        End While

        utf82text = Wert

    End Function


    ''' <summary>
    ''' Strips all double quotes, then maps exactly "no" and "yes" to "False" and "True",
    ''' case-sensitive. For example, "yes" in quotes becomes "True". Other values pass through
    ''' unchanged.
    ''' </summary>
    Private Function CleanKenCFG(ByVal Wert As String) As String
        If InStr(Wert, Chr(34)) <> 0 Then
            Wert = Replace(Wert, Chr(34), "")
        End If
        If Wert = "no" Then
            Wert = "False"
        ElseIf Wert = "yes" Then
            Wert = "True"
        End If
        CleanKenCFG = Wert
    End Function

    ''' <summary>
    ''' Prefers mailserver.cfg in KerioPrg. Otherwise it uses the cfg-folder copy and sets
    ''' CfgInStore. It returns the text between the key's opening tag and "&lt;/variable&gt;" on the
    ''' first matching line after the section header, so &lt;variable name="X"&gt;0&lt;/variable&gt;
    ''' yields "0".
    ''' </summary>
    Private Function ReadKerioCfg(ByVal Section As String, ByVal Key As String) As String
        'liest die Konfiguration aus der mailserver.cfg

        Dim Path As String
        Dim Zeile, Wert, ActSection As String

        Wert = "<variable name=" & Chr(34) & Key & Chr(34) & ">"
        Zeile = ""
        ActSection = ""

        If KerioPrg <> "" And File.Exists(KerioPrg & "\mailserver.cfg") Then
            Path = KerioPrg & "\mailserver.cfg"
        Else
            If File.Exists(Application.StartupPath & "\cfg\mailserver.cfg") Then
                Path = Application.StartupPath & "\cfg\mailserver.cfg"
                CfgInStore = True
            Else
                Path = ""
            End If
        End If

        If File.Exists(Path) Then

            Try
                FileOpen(1, Path, OpenMode.Input)
                Do While EOF(1) <> True
                    Zeile = Trim(LineInput(1))

                    ' A header counts only when the trimmed line equals the table or list tag
                    ' exactly. ActSection is never cleared, so after the header every later line
                    ' is searched until the key is found.
                    If Zeile = "<table name=" & Chr(34) & Section & Chr(34) & ">" Or Zeile = "<list name=" & Chr(34) & Section & Chr(34) & ">" Then
                        ActSection = Section
                    ElseIf ActSection = Section Then
                        If InStr(Zeile, Wert) <> 0 Then
                            Zeile = Mid(Zeile, InStr(Zeile, Wert) + Len(Wert))
                            ' If "</variable>" is not on the same line, InStr gives 0 and Mid with
                            ' length -1 throws. The Catch then closes the file and returns "".
                            Zeile = Mid(Zeile, 1, InStr(Zeile, "</variable>") - 1)
                            Exit Do
                        End If
                    End If

                Loop

                FileClose(1)
            Catch ex As Exception
                FileClose(1)
                Zeile = ""
            End Try

        End If

        ' This is empty when neither config file exists or it cannot be read.
        ReadKerioCfg = Zeile

    End Function


    ''' <summary>
    ''' Clears KerioPrg so ReadKerioCfg and the user readers fall back to the cfg folder. Any
    ''' exception in the Try block, such as from LoadCfg or the Boolean conversion, leads to the
    ''' defaults below. SaveConfig runs on both paths and stores whichever result was reached.
    ''' </summary>
    Private Sub TempKerioCfg()
        'versucht Konfiguration aus der Backup-Konfiguration zu lesen

        KerioPrg = ""

        Try
            KerioMail = LoadCfg("Connect", "Mailstore")
            ' With Option Strict Off the value is converted to Boolean implicitly; a value that
            ' cannot be converted throws and leads to the defaults.
            Dim EmptyMailstore As Boolean = LoadCfg("Connect", "EmptyMailstore")
            If EmptyMailstore Then
                CheckBox232.Checked = True
            Else
                CheckBox232.Checked = False
            End If

            ' With the copied mailserver.cfg present, the switches are read from it. Without it,
            ' both creation options are cleared and disabled.
            If File.Exists(Application.StartupPath + "\cfg\mailserver.cfg") Then
                ReadCfgSwitches()
            Else
                SwitchKerioKonfig(False)
            End If

        Catch ex As Exception
            'Defaultwerte setzen

            KerioMail = "C:\Kerio\MailServer\store"
            If ComboBox221.Text <> "" Then
                KerioDomain = ComboBox221.Text
            Else
                KerioDomain = ""
            End If
            GlobalPublic = True
            CheckBox231.Checked = False
            CheckBox232.Checked = True
            CheckBox233.Checked = True
            SwitchKerioKonfig(False)

        End Try

        SaveConfig()

    End Sub


    ''' <summary>
    ''' A PublicFoldersPerDomain value of "0" means global public folders. Any other value,
    ''' including "" when the file or key is missing, means per-domain. For both Connect settings an
    ''' empty value counts as true, so a missing entry turns the option on.
    ''' </summary>
    Private Sub ReadCfgSwitches()
        'liest die Konfiguration aus der mailserver.cfg ein

        If ReadKerioCfg("Misc", "PublicFoldersPerDomain") = "0" Then
            GlobalPublic = True
            CheckBox231.Checked = True
        Else
            GlobalPublic = False
            CheckBox231.Checked = False
        End If

        Dim Wert As String = LoadCfg("Connect", "CreateUserCfg")

        If Wert = "" Or LCase(Wert) = "true" Then
            CheckBox233.Checked = True
        Else
            CheckBox233.Checked = False
        End If

        Wert = LoadCfg("Connect", "CreateSMTPRelay")

        If Wert = "" Or LCase(Wert) = "true" Then
            CheckBox234.Checked = True
        Else
            CheckBox234.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Sets the checked and enabled state of CheckBox233 and CheckBox234 together: True makes both
    ''' checked and editable, False makes both unchecked and locked.
    ''' </summary>
    Private Sub SwitchKerioKonfig(ByVal OnOff As Boolean)
        If OnOff Then
            CheckBox233.Checked = True
            CheckBox234.Checked = True
            CheckBox233.Enabled = True
            CheckBox234.Enabled = True
        Else
            CheckBox233.Checked = False
            CheckBox234.Checked = False
            CheckBox233.Enabled = False
            CheckBox234.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds dtKerioUser from the "user" list in users.cfg. Name, domain and fullname are kept
    ''' across lines, and one row is written at each "&lt;/listitem&gt;". Reading stops at the first
    ''' "&lt;/list&gt;" after the list begins.
    ''' </summary>
    Private Sub ReadKerioUser()
        ' liest die Kerio-Benutzer aus der users.cfg

        Dim Path As String
        Dim Wert As String
        Dim KerioName As String = ""
        Dim Domain As String = ""
        Dim Fullname As String = ""
        Dim Listname As String = ""

        Dim myName As String = "<variable name=" & Chr(34) & "name" & Chr(34) & ">"
        Dim myDomain As String = "<variable name=" & Chr(34) & "domain" & Chr(34) & ">"
        Dim myFullname As String = "<variable name=" & Chr(34) & "fullname" & Chr(34) & ">"

        dtKerioUser.Reset()
        dtKerioUser.Columns.Add("Name", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Domain", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Fullname", Type.GetType("System.String"))

        If KerioPrg <> "" And File.Exists(KerioPrg & "\users.cfg") Then
            Path = KerioPrg & "\users.cfg"
        Else
            Path = Application.StartupPath & "\cfg\users.cfg"
        End If

        If File.Exists(Path) Then
            FileOpen(1, Path, OpenMode.Input)

            Listname = ""

            Do While EOF(1) <> True
                Wert = Trim(LineInput(1))

                If LCase(Wert) = "<list name=" & Chr(34) & "user" & Chr(34) & ">" Then
                    Listname = "User"
                ElseIf Listname = "User" Then
                    If InStr(LCase(Wert), myName) <> 0 Then
                        ' Tags are found in the lowercased line, but values are cut from the
                        ' original line, so their case is kept. LCase keeps the length, so the
                        ' positions still match.
                        Wert = Mid(Wert, InStr(LCase(Wert), myName) + Len(myName))
                        KerioName = Mid(Wert, 1, InStr(Wert, "</variable>") - 1)
                    ElseIf InStr(LCase(Wert), myDomain) <> 0 Then
                        Wert = Mid(Wert, InStr(LCase(Wert), myDomain) + Len(myDomain))
                        Domain = Mid(Wert, 1, InStr(Wert, "</variable>") - 1)
                    ElseIf InStr(LCase(Wert), myFullname) <> 0 Then
                        Wert = Mid(Wert, InStr(LCase(Wert), myFullname) + Len(myFullname))
                        Fullname = Mid(Wert, 1, InStr(Wert, "</variable>") - 1)
                    ElseIf Wert = "</listitem>" Then
                        ' The three fields are not reset after a row, so an item that lacks one of
                        ' them repeats the previous item's value.
                        dtKerioUser.Rows.Add(KerioName, Domain, Fullname)
                    ElseIf Wert = "</list>" Then
                        Exit Do
                    End If
                End If

            Loop

            FileClose(1)
        End If

        ' The dump path is relative to the current directory, not the startup folder.
        If Debug Then
            dtKerioUser.WriteXml(".\log\KerioUser.xml")
        End If

    End Sub


    ''' <summary>
    ''' Reads a semicolon-separated export instead of users.cfg and adds a MailAdr column. Every row
    ''' gets KerioDomain as its domain, and the first line is skipped as a header. A missing file or
    ''' any error sets scanError, which adds a message to RichTextBox501.
    ''' </summary>
    Private Sub ReadKerioUserExport()
        ' liest die Kerio-Benutzer aus der users.csv

        RichTextBox501.Text = RichTextBox501.Text & "Benutzer werden aus USERS.CSV statt USERS.CFG gelesen." & Chr(10)

        Dim scanError As Boolean = False
        Dim Path As String
        Dim Zeile As String
        Dim n As Integer
        Dim Fullname As String = ""
        Dim KerioName As String = ""

        dtKerioUser.Reset()
        dtKerioUser.Columns.Add("Name", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Domain", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Fullname", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("MailAdr", Type.GetType("System.String"))

        If KerioPrg <> "" And File.Exists(KerioPrg & "\users.csv") Then
            Path = KerioPrg & "\users.csv"
        Else
            If File.Exists(Application.StartupPath & "\cfg\users.csv") Then
                Path = Application.StartupPath & "\cfg\users.csv"
                CfgInStore = True
            Else
                Path = ""
            End If
        End If

        Try
            If File.Exists(Path) Then
                FileOpen(1, Path, OpenMode.Input)

                Zeile = LineInput(1)  ' Kopfzeile überlesen

                Dim MailAdr As String = ""

                Do While EOF(1) <> True

                    Zeile = Trim(LineInput(1))
                    n = 0

                    ' Each pass takes the text up to the next ";" and then drops it with its
                    ' separator, so n counts fields from 1. Only fields 1, 2 and 9 are kept, and
                    ' the last field, which has no trailing ";", is never read.
                    Do While InStr(Zeile, ";") <> 0
                        n = n + 1
                        Select Case n
                            Case 1
                                KerioName = Mid(Zeile, 1, InStr(Zeile, ";") - 1) ' Kerio - Username
                            Case 2
                                Fullname = Mid(Zeile, 1, InStr(Zeile, ";") - 1)
                            Case 9
                                ' The first address in the quoted comma list is dropped and the
                                ' rest are joined with ";". So "a@x,b@x,c@x" gives "b@x;c@x", and
                                ' a lone "a@x" gives "". Each branch leaves the field loop.
                                MailAdr = Mid(Zeile, 1, InStr(Zeile, ";") - 1)
                                If InStr(MailAdr, Chr(34)) <> 0 Then
                                    MailAdr = Replace(MailAdr, Chr(34), "")
                                End If
                                If InStr(MailAdr, ",") <> 0 Then
                                    MailAdr = Mid(MailAdr, InStr(MailAdr, ",") + 1)
                                    If InStr(MailAdr, ",") = 0 Then
                                        Exit Do
                                    Else
                                        MailAdr = Replace(MailAdr, ",", ";")
                                        Exit Do
                                    End If
                                Else
                                    MailAdr = ""
                                    Exit Do
                                End If
                        End Select
                        Zeile = Mid(Zeile, InStr(Zeile, ";") + 1)
                    Loop

                    ' The field variables live outside the line loop, so a line with fewer fields
                    ' reuses values from the previous line.
                    dtKerioUser.Rows.Add(KerioName, KerioDomain, Fullname, MailAdr)

                Loop

                FileClose(1)

                If Debug Then
                    dtKerioUser.WriteXml(".\log\KerioUser.xml")
                End If
            Else
                scanError = True
            End If
        Catch ex As Exception
            FileClose(1)
            scanError = True
        End Try

        If scanError Then
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen des Kerio Benutzerexports. Zugriffsrechte?" & Chr(10)
        End If


    End Sub

End Class
