' Writes user and mail server settings from the form's data tables into XML-style config files:
' users.cfg and mailserver.cfg. SaveKerioUser rebuilds users.cfg from dtUser. It writes into the
' KerioPrg folder when a rename probe succeeds there, and otherwise into the local cfg folder, and
' it first moves the old file to the first free _vN name. SaveKerioCfg loads mailserver.cfg as a
' list of lines and edits it through SetCfgVariable and CfgSection. CfgSection finds or creates a
' named table or list and returns the index of its closing line. Both save routines use file
' number 2, close it on error and report failures in RichTextBox501.
Option Strict Off
Option Explicit On
Imports System.IO

Partial Public Class ken2kerio
	Inherits System.Windows.Forms.Form


    Private Sub SaveKerioUser()
        Dim i As Integer
        i = 1 ' insert version history
        Dim UserName As String
        Dim Domain As String
        Dim strFile As String
        Dim row As Object

        UserName = ""
        Domain = ""
        strFile = ""

        Try
            ' users.cfg goes into KerioPrg only when a file of that name already exists there;
            ' otherwise the local cfg folder is the target.
            If KerioPrg <> "" And File.Exists(KerioPrg & "\users.cfg") Then
                strFile = KerioPrg & "\users.cfg"
                ' The probe renames the server file to a "!"-prefixed name, appends an empty line
                ' and renames it back. Any exception along the way counts as the folder not being
                ' writable.
                Dim tmpFile As String = Path.Combine(Path.GetDirectoryName(strFile), "!" & Path.GetFileName(strFile))
                Try
                    Rename(strFile, tmpFile)
                    FileOpen(2, tmpFile, OpenMode.Append)
                    PrintLine(2, "")
                    FileClose(2)
                    Rename(tmpFile, strFile)
                    GoTo Schreiben
                Catch ex As Exception
                    ' A probe that failed after the rename gives the server file its name back.
                    FileClose(2)
                    If File.Exists(tmpFile) Then Rename(tmpFile, strFile)
                    ' The local copy is seeded from the server file only once, and an existing
                    ' local users.cfg is left as it is.
                    If Not File.Exists(Application.StartupPath & "\cfg\users.cfg") Then
                        File.Copy(strFile, Application.StartupPath & "\cfg\users.cfg")
                    End If
                    strFile = Application.StartupPath & "\cfg\users.cfg"
                    GoTo Schreiben
                End Try
            Else
                strFile = Application.StartupPath & "\cfg\users.cfg"
            End If

            GoTo Schreiben

BackUp:
            i = i + 1

Schreiben:
            ' BackUp and Schreiben form a loop that raises i from 1 until the backup name is free.
            ' Mid with Len-4 drops ".cfg", so with users_v1.cfg and users_v2.cfg present the old
            ' file becomes users_v3.cfg.
            If File.Exists(Mid(strFile, 1, Len(strFile) - 4) & "_v" & Trim(Str(i)) & ".cfg") Then GoTo BackUp


            If File.Exists(strFile) Then Rename(strFile, Mid(strFile, 1, Len(strFile) - 4) & "_v" & Trim(Str(i)) & ".cfg")

            FileOpen(2, strFile, OpenMode.Output)

            PrintLine(2, "<config>")
            PrintLine(2, "<list name=""User"">")


            ' Reset also drops the columns, so they are added again on every save, and dtKerioUser
            ' ends up holding just the users written below.
            dtKerioUser.Reset()
            dtKerioUser.Columns.Add("Name", System.Type.GetType("System.String"))
            dtKerioUser.Columns.Add("Domain", System.Type.GetType("System.String"))
            dtKerioUser.Columns.Add("Fullname", System.Type.GetType("System.String"))

            ' i now counts rows instead of backup numbers.
            i = 1
            For Each row In dtUser.Rows
                If InStr(row(3), "@") Then
                    UserName = Mid(row(3), 1, InStr(row(3), "@") - 1)
                    Domain = Mid(row(3), InStr(row(3), "@") + 1)

                    PrintLine(2, "  <listitem>")
                    PrintLine(2, "    <variable name=""name"">" & UserName & "</variable>")
                    PrintLine(2, "    <variable name=""domain"">" & Domain & "</variable>")
                    ' Every save creates a fresh GUID for each user, with an empty password and
                    ' auth_type and rights both set to 0.
                    PrintLine(2, "    <variable name=""Guid"">" & System.Guid.NewGuid.ToString & "</variable>")
                    PrintLine(2, "    <variable name=""auth_type"">0</variable>")
                    PrintLine(2, "    <variable name=""password""></variable>")
                    PrintLine(2, "    <variable name=""rights"">0</variable>")
                    PrintLine(2, "    <variable name=""Fullname"">" & Text2UTF8(row(1)) & "</variable>")
                    PrintLine(2, "    <variable name=""Description"">KEN! User: " & Text2UTF8(row(2)) & ", " + row(0) + "</variable>")
                    PrintLine(2, "  </listitem>")
                    dtKerioUser.Rows.Add(UserName, Domain, row(1))
                End If

                i = i + 1
                ' With Tester set, i reaches 2 after the first row, so only the first row of
                ' dtUser is handled.
                If Tester And i >= 2 Then GoTo MadeabreakNieMehrDieseScheis
            Next
MadeabreakNieMehrDieseScheis:
            ' The Group and Alias lists are always written empty.
            PrintLine(2, "</list>")

            PrintLine(2, "")
            PrintLine(2, "<list name=""Group"">")
            PrintLine(2, "</list>")

            PrintLine(2, "")
            PrintLine(2, "<list name=""Alias"">")
            PrintLine(2, "</list>")

            PrintLine(2, "")
            PrintLine(2, "</config>")

            FileClose(2)
        Catch ex As Exception
            FileClose(2)
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Speichern der Kerio Benutzerkonfiguration. Zugriffsrechte?" & vbLf
        End Try
    End Sub


    ''' <summary>
    ''' Writes the domains of dtDomain, the public folder switch and, when CheckBox234 is ticked, the
    ''' SMTP relay into the target's mailserver.cfg at the place CfgFilePlace picks. The previous
    ''' file is kept as a numbered backup, every other line of it stays as it was.
    ''' </summary>
    Private Sub SaveKerioCfg()
        Dim strFile As String
        Dim Zeilen As New List(Of String)
        Dim Zeile As String
        Dim Start As Integer
        Dim Ende As Integer
        Dim row As Object

        Try
            strFile = CfgFilePlace("\mailserver.cfg")
            If File.Exists(strFile) Then
                FileOpen(2, strFile, OpenMode.Input)
                ' The whole file is held in Zeilen so that sections can be found and lines
                ' inserted by index before it is written back.
                Do While Not EOF(2)
                    Zeilen.Add(LineInput(2))
                Loop
                FileClose(2)
            Else
                ' A new file starts as a bare config element, so CfgSection can add tables in
                ' front of "</config>".
                Zeilen.Add("<?xml version=""1.0"" encoding=""utf-8""?>")
                Zeilen.Add("<config>")
                Zeilen.Add("</config>")
            End If

            ' Every domain gets a row of the Domain table, unless one stands there already.
            For Each row In dtDomain.Rows
                Zeile = "<variable name=""Domain"">" & Text2UTF8(row(0)) & "</variable>"
                ' The section is looked up again for each domain because earlier inserts shift the
                ' indices; the first call creates the Domain table if it is missing.
                Ende = CfgSection(Zeilen, "Domain", Start)
                ' The duplicate test is a case-insensitive substring match limited to the
                ' section's lines, so saving again adds no second row for a domain.
                If Not Zeilen.GetRange(Start, Ende - Start).Exists(Function(z) InStr(LCase(z), LCase(Zeile)) <> 0) Then
                    Zeilen.Insert(Ende, "    <listitem>")
                    Zeilen.Insert(Ende + 1, "      " & Zeile)
                    Zeilen.Insert(Ende + 2, "    </listitem>")
                End If
            Next

            ' "0" is one public folder for all domains, "1" one per domain.
            If GlobalPublic Then
                SetCfgVariable(Zeilen, "Misc", "PublicFoldersPerDomain", "0")
            Else
                SetCfgVariable(Zeilen, "Misc", "PublicFoldersPerDomain", "1")
            End If

            If CheckBox234.Checked And dtSMTPRelay.Rows.Count > 0 Then
                row = dtSMTPRelay.Rows(0)
                SetCfgVariable(Zeilen, "SMTPRelay", "Server", Text2UTF8(row(0)))
                SetCfgVariable(Zeilen, "SMTPRelay", "Port", Text2UTF8(row(1)))
                SetCfgVariable(Zeilen, "SMTPRelay", "Username", Text2UTF8(row(2)))
            End If

            ' Lines that were not edited are written back exactly as they were read.
            BackupFile(strFile)
            FileOpen(2, strFile, OpenMode.Output)
            For Each Zeile In Zeilen
                PrintLine(2, Zeile)
            Next
            FileClose(2)
        Catch ex As Exception
            FileClose(2)
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Speichern der Kerio Konfiguration. Zugriffsrechte?" & vbLf
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the line that closes the table or list Section, with Start at its opening
    ''' line. A missing section is added as a table before "&lt;/config&gt;".
    ''' </summary>
    Private Function CfgSection(ByVal Zeilen As List(Of String), ByVal Section As String, ByRef Start As Integer) As Integer
        Dim i As Integer
        Dim EndTag As String = ""

        Start = -1
        ' The first line that equals an opening tag after trimming fixes Start and the closing tag
        ' to look for. The next line equal to that closing tag is returned.
        For i = 0 To Zeilen.Count - 1
            If Start < 0 Then
                If Trim(Zeilen(i)) = "<table name=" & Chr(34) & Section & Chr(34) & ">" Then
                    Start = i
                    EndTag = "</table>"
                ElseIf Trim(Zeilen(i)) = "<list name=" & Chr(34) & Section & Chr(34) & ">" Then
                    Start = i
                    EndTag = "</list>"
                End If
            ElseIf Trim(Zeilen(i)) = EndTag Then
                Return i
            End If
        Next

        ' This point is reached when the section is missing or never closed. The new table goes
        ' before the last "</config>", or at the end of the list when there is none.
        Start = Zeilen.FindLastIndex(Function(z) Trim(z) = "</config>")
        If Start < 0 Then Start = Zeilen.Count
        Zeilen.Insert(Start, "  <table name=" & Chr(34) & Section & Chr(34) & ">")
        Zeilen.Insert(Start + 1, "  </table>")
        Return Start + 1
    End Function

    ' Replaces the value of Key in Section, or adds the variable at the end of the section.
    Private Sub SetCfgVariable(ByVal Zeilen As List(Of String), ByVal Section As String, ByVal Key As String, ByVal Wert As String)
        Dim Variable As String = "<variable name=" & Chr(34) & Key & Chr(34) & ">"
        Dim Start As Integer
        Dim Ende As Integer = CfgSection(Zeilen, Section, Start)
        Dim i As Integer

        ' Only lines strictly between the opening and closing tags are searched, so a variable of
        ' the same name in another section is left alone.
        For i = Start + 1 To Ende - 1
            If InStr(Zeilen(i), Variable) <> 0 Then
                ' Any indentation in front of the variable tag is kept, and everything from the
                ' tag onward is replaced with the new value.
                Zeilen(i) = Mid(Zeilen(i), 1, InStr(Zeilen(i), Variable) - 1) & Variable & Wert & "</variable>"
                Exit Sub
            End If
        Next
        ' Inserting at Ende puts the new variable directly above the section's closing tag.
        Zeilen.Insert(Ende, "    " & Variable & Wert & "</variable>")
    End Sub

End Class
