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
            If KerioPrg <> "" And File.Exists(KerioPrg & "\users.cfg") Then
                strFile = KerioPrg & "\users.cfg"
                Try
                    ' Write-access probe: rename to a "!"-prefixed name, append an empty line,
                    ' rename back. Any failure falls back to the local copy under cfg.
                    Dim tmpFile As String = Path.Combine(Path.GetDirectoryName(strFile), "!" & Path.GetFileName(strFile))
                    Rename(strFile, tmpFile)
                    FileOpen(2, tmpFile, OpenMode.Append)
                    PrintLine(2, "")
                    FileClose(2)
                    Rename(tmpFile, strFile)
                    GoTo Schreiben
                Catch ex As Exception
                    ' An existing local copy is kept and not overwritten by the server file.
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
            ' Finds the lowest unused backup number. With users_v1.cfg and users_v2.cfg present, i
            ' ends at 3. Mid strips the ".cfg" extension.
            If File.Exists(Mid(strFile, 1, Len(strFile) - 4) & "_v" & Trim(Str(i)) & ".cfg") Then GoTo BackUp


            If File.Exists(strFile) Then Rename(strFile, Mid(strFile, 1, Len(strFile) - 4) & "_v" & Trim(Str(i)) & ".cfg")

            FileOpen(2, strFile, OpenMode.Output)

            PrintLine(2, "<config>")
            PrintLine(2, "<list name=""User"">")


            ' Reset also drops the columns, so they are added again on each run.
            dtKerioUser.Reset()
            dtKerioUser.Columns.Add("Name", System.Type.GetType("System.String"))
            dtKerioUser.Columns.Add("Domain", System.Type.GetType("System.String"))
            dtKerioUser.Columns.Add("Fullname", System.Type.GetType("System.String"))

            ' i is reused here as a row counter, after its use as the backup number.
            i = 1
            For Each row In dtUser.Rows
                If InStr(row(3), "@") Then
                    UserName = Mid(row(3), 1, InStr(row(3), "@") - 1)
                    Domain = Mid(row(3), InStr(row(3), "@") + 1)

                    PrintLine(2, "  <listitem>")
                    PrintLine(2, "    <variable name=""name"">" & UserName & "</variable>")
                    PrintLine(2, "    <variable name=""domain"">" & Domain & "</variable>")
                    ' A new Guid is generated on every export.
                    PrintLine(2, "    <variable name=""Guid"">" & System.Guid.NewGuid.ToString & "</variable>")
                    PrintLine(2, "    <variable name=""auth_type"">0</variable>")
                    PrintLine(2, "    <variable name=""password""></variable>")
                    PrintLine(2, "    <variable name=""rights"">0</variable>")
                    PrintLine(2, "    <variable name=""Fullname"">" & Text2UTF8(row(1)) & "</variable>")
                    PrintLine(2, "    <variable name=""Description"">KEN! User: " & Text2UTF8(row(2)) & ", " + row(0) + "</variable>")
                    PrintLine(2, "  </listitem>")
                End If
                dtKerioUser.Rows.Add(UserName, Domain, row(1))

                i = i + 1
                ' i starts at 1, so in test mode the loop stops after the first row, whether or
                ' not it had an "@".
                If Tester And i >= 2 Then GoTo MadeabreakNieMehrDieseScheis
            Next
MadeabreakNieMehrDieseScheis:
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
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Speichern der Kerio Benutzerkonfiguration. Zugriffsrechte?" & vbLf
        End Try
    End Sub


End Class
