' Runs a migration driven by the rows of dtMigrate, where each row names a source folder under
' KenMail and a target folder under KerioMail\mail that gets #assoc and #msgs subfolders and a
' status.fld. Source *.m files are either copied byte for byte into #msgs as numbered .eml files
' or, for organizer sources, parsed and written out as short header-plus-vCard or header-only
' files. Numbering starts from the U and M values read from the target's status.fld (or from 1 and
' 0), and after the files are written that status.fld is either rebuilt or rewritten with both
' values advanced by the file count. File channel 1 holds the run log for the whole loop, channel
' 2 is reused for each single file, and channel 3 is used only while status.fld is being
' rewritten. Errors in decoding an item or writing status.fld are logged and counted in fehler,
' and the loop goes on.
Imports System.Text
Imports System.IO

Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads KerioMail, KenMail, EchtMigr, CheckBox232 and dtMigrate as shared form state and
    ''' writes only files and the log.
    ''' </summary>
    Private Sub MigrationJob()
        ' Migrationsjob
        Dim erg As Integer
        Dim line As String, mailobjekt As String, filen As String
        Dim fehler As Integer, i As Integer, z As Byte()
        Dim dat As Date
        Dim fromuser As String
        Dim base64 As String
        ' letzterKombiinterneid is the first message number for the current row, taken from the U
        ' line, and letzterEintrag is the count from the M line. Both are declared outside the row
        ' loop, so a status.fld without a U or M line leaves the previous row's value in place.
        Dim letzterKombiinterneid As Integer, typ As String, subfolder As String
        Dim root As String, content As String, betreff As String
        Dim r As Integer, letzterEintrag As Integer, header As String
        Dim epoch As Date, headerTime As Integer, creationTime As Date, benutzerFolder As String
        Dim anzahl As Integer
        Dim dbInfo As System.IO.DirectoryInfo, dbFiles() As System.IO.FileInfo, dbFile As System.IO.FileInfo
        ' s is late bound, so s(0), s(1) and s(2) are looked up at run time and converted
        ' implicitly to String and Integer.
        Dim s As Object
        fehler = 0
        ' With no rows in dtMigrate nothing happens at all: no log is opened and no existing log
        ' is truncated.
        If dtMigrate.Rows.Count > 0 Then
            If Not Directory.Exists(Application.StartupPath & "\log") Then
                Directory.CreateDirectory(Application.StartupPath & "\log")
            End If
            ' OpenMode.Output truncates, so each run replaces the previous log. Channel 1 stays
            ' open until the final FileClose.
            FileOpen(1, Application.StartupPath & "\log\ken2kerio.log", OpenMode.Output)
            WriteLine(1, "Start der Migration von " & TextBox214.Text & " - " & Now)

            For Each s In dtMigrate.Rows
                ' Column 0 is the source path relative to KenMail, and column 1 is the target path
                ' relative to KerioMail\mail.
                fromuser = s(0)
                root = s(1)
                erg = s(2)
                If Not Directory.Exists(KerioMail & "\mail\" & root) Then
                    Directory.CreateDirectory(KerioMail & "\mail\" & root)
                    Directory.CreateDirectory(KerioMail & "\mail\" & root & "\#assoc")
                    Directory.CreateDirectory(KerioMail & "\mail\" & root & "\#msgs")
                End If
                ' For a root inside #public\benutzer\, the two levels above it also need a
                ' status.fld. InStr gives the position of '#', and +15 keeps 16 of the marker's 17
                ' characters, dropping its trailing backslash. For example, root
                ' '#public\Benutzer\anna\Kontakte' gives benutzerFolder '#public\Benutzer', with
                ' the case taken from root.
                If InStr(LCase(root), "#public\benutzer\") <> 0 Then
                    benutzerFolder = Mid(root, 1, InStr(LCase(root), "#public\benutzer\") + 15)
                    ' #public\benutzer\user\ - Existenz prüfen
                    If Not Directory.Exists(KerioMail & "\mail\" & benutzerFolder & "\#msgs") Then
                        ' wenn nicht neu anlegen
                        Directory.CreateDirectory(KerioMail & "\mail\" & benutzerFolder & "\#assoc")
                        Directory.CreateDirectory(KerioMail & "\mail\" & benutzerFolder & "\#msgs")
                        ' A bare folder's status.fld has the same six-line layout as the one
                        ' rebuilt after the file loop, with T0, a new GUID, V from the folder's
                        ' creation time, U00000001, M0 and the Note class.
                        FileOpen(2, KerioMail & "\mail\" & benutzerFolder & "\status.fld", OpenMode.Output)
                        PrintLine(2, "T0")
                        PrintLine(2, Guid.NewGuid.ToString)
                        creationTime = IO.Directory.GetCreationTime(KerioMail & "\mail\" & benutzerFolder).ToUniversalTime
                        epoch = New DateTime(1970, 1, 1, 0, 0, 0)
                        ' Seconds since the Unix epoch in UTC. Assigning the Double to an Integer
                        ' rounds it, and Right(...,8) pads the lowercase hex to eight digits, so
                        ' 1,600,000,000 seconds gives V5f5e1000.
                        headerTime = (creationTime - epoch).TotalSeconds
                        PrintLine(2, "V" & Microsoft.VisualBasic.Right("00000000" & Convert.ToString(headerTime, 16), 8))
                        PrintLine(2, "U00000001")
                        PrintLine(2, "M0")
                        PrintLine(2, "WIPF.Note")
                        FileClose(2)
                    End If
                    ' user\subfolder - Existenz prüfen
                    subfolder = Mid(root, Len(benutzerFolder) + 2)
                    ' Mid from Len+2 skips benutzerFolder and the backslash after it, and cutting
                    ' at the next backslash keeps only the user's folder name. In the example
                    ' above, 'anna\Kontakte' becomes 'anna' and subfolder becomes
                    ' '#public\Benutzer\anna'.
                    If InStr(subfolder, "\") <> 0 Then
                        subfolder = Mid(subfolder, 1, InStr(subfolder, "\") - 1)
                    End If
                    subfolder = benutzerFolder & "\" & subfolder
                    ' When root is itself the user folder and was just created above, its #msgs
                    ' already exists, so this block skips it and leaves its status.fld to the step
                    ' after the file loop.
                    If Not Directory.Exists(KerioMail & "\mail\" & subfolder & "\#msgs") Then
                        ' wenn nicht neu anlegen
                        Directory.CreateDirectory(KerioMail & "\mail\" & subfolder & "\#assoc")
                        Directory.CreateDirectory(KerioMail & "\mail\" & subfolder & "\#msgs")
                        FileOpen(2, KerioMail & "\mail\" & subfolder & "\status.fld", OpenMode.Output)
                        PrintLine(2, "T0")
                        PrintLine(2, Guid.NewGuid.ToString)
                        creationTime = IO.Directory.GetCreationTime(KerioMail & "\mail\" & subfolder).ToUniversalTime
                        epoch = New DateTime(1970, 1, 1, 0, 0, 0)
                        headerTime = (creationTime - epoch).TotalSeconds
                        PrintLine(2, "V" & Microsoft.VisualBasic.Right("00000000" & Convert.ToString(headerTime, 16), 8))
                        PrintLine(2, "U00000001")
                        PrintLine(2, "M0")
                        PrintLine(2, "WIPF.Note")
                        FileClose(2)
                    End If
                End If

                ' Unless CheckBox232 is checked, numbering continues from the existing status.fld.
                ' A later line with the same first letter overwrites an earlier one.
                If CheckBox232.Checked = False And File.Exists(KerioMail & "\mail\" & root & "\status.fld") Then
                    ' komplett
                    FileOpen(2, KerioMail & "\mail\" & root & "\status.fld", OpenMode.Input)
                    While Not EOF(2)
                        line = LineInput(2)
                        If Mid(line, 1, 1) = "U" Then
                            ' The '&H' prefix makes the implicit string-to-Integer conversion read
                            ' the digits as hex, so 'U0000002a' gives 42, while the M line is read
                            ' as decimal, so 'M17' gives 17.
                            letzterKombiinterneid = "&H" & Mid(line, 2)
                        ElseIf Mid(line, 1, 1) = "M" Then
                            letzterEintrag = Mid(line, 2)
                        End If
                    End While
                    FileClose(2)
                Else
                    ' With CheckBox232 checked or no status.fld, numbering restarts at file 1 with
                    ' a count of 0, and status.fld is rebuilt after the loop.
                    letzterKombiinterneid = 1
                    letzterEintrag = 0
                End If
                '
                ShowStatus(anzahl, fromuser, "")
                '
                dbInfo = New System.IO.DirectoryInfo(KenMail & "\" & fromuser)
                ' Only *.m files are taken, in the order GetFiles returns them. Their zero-based
                ' index r drives both the target names and the final U and M values.
                dbFiles = dbInfo.GetFiles("*.m")
                r = -1
                typ = ""
                If dbFiles.Length > 0 Then
                    For Each dbFile In dbFiles
                        ' The target name is the eight-digit lowercase hex of start + r, so
                        ' starting at 42 the first three files become 0000002a.eml, 0000002b.eml
                        ' and 0000002c.eml. r advances for every source file, including those for
                        ' which nothing is written in this pass.
                        r = r + 1
                        ' Dateinamen bilden
                        filen = KerioMail & "\mail\" & root & "\#msgs\" & Microsoft.VisualBasic.Right("00000000" & Convert.ToString(letzterKombiinterneid + r, 16), 8) & ".eml"
                        '
                        If Len(fromuser) > 18 And Mid(fromuser, 9, 1) = "-" And Mid(fromuser, 14, 1) = "-" Or LCase(fromuser).StartsWith("archive\") Then
                            ' Email
                            FileCopy(dbFile.FullName, filen)
                            ' In the test above, And binds tighter than Or, so it reads as either
                            ' a name longer than 18 characters with dashes at characters 9 and 14
                            ' (as in a GUID's text form) or a path starting with archive\. typ
                            ' becomes 'Mail' only while still empty, and 'Mail' later falls to the
                            ' T0 and Note branch.
                            WriteLine(1, "User", dbFile.FullName, filen)
                            If typ = "" Then typ = "Mail"
                        ElseIf LCase(fromuser).StartsWith("ken! organizer") Then
                            ' Ken! Organizer
                            dat = dbFile.LastWriteTime
                            ' The raw bytes are decoded with Encoding.Default, and the same
                            ' encoding is used again for the decoded item below.
                            z = IO.File.ReadAllBytes(dbFile.FullName)
                            mailobjekt = Encoding.Default.GetString(z)
                            ' Header
                            header = ""
                            ' header becomes the text from 'Subject:' up to the first CR. Mid
                            ' throws on a start of 0 or a negative length. Without 'Subject:',
                            ' header stays empty; with 'Subject:' but no CR after it, the second
                            ' Mid throws and header keeps the whole tail from 'Subject:' to the
                            ' end.
                            Try
                                header = Mid(mailobjekt, InStr(mailobjekt, "Subject:"))
                                header = Mid(header, 1, InStr(header, Chr(13)) - 1)
                            Catch ex As Exception
                            End Try

                            ' With EchtMigr False, a target file is written for every organizer
                            ' item. With EchtMigr True, only contacts are rewritten and the other
                            ' folders just record their type.
                            If EchtMigr = False Then
                                '
                                '
                                ' Neu erzeugen oder updaten
                                '
                                '
                                If InStr(mailobjekt, ".item") <> 0 Then
                                    ' +9 skips ".item" and the four characters after it. -3 drops
                                    ' the two characters before the "--AVM_Mime" boundary. An item
                                    ' without that boundary or with no valid base64 is logged as an
                                    ' error and written without its fields.
                                    Try
                                        base64 = Mid(mailobjekt, InStr(mailobjekt, ".item") + 9)
                                        base64 = Mid(base64, 1, InStr(base64, "--AVM_Mime") - 3)
                                        z = Convert.FromBase64String(base64)
                                        base64 = Encoding.Default.GetString(z)
                                    Catch ex As Exception
                                        WriteLine(1, "Fehler im Objekt", Fehlermeldung(ex.ToString), dbFile.FullName)
                                        fehler = fehler + 1
                                        base64 = ""
                                    End Try
                                    ' KENitem and KenContact are called even when decoding failed,
                                    ' in that case with an empty string. betreff is only written
                                    ' into the NOTE line of contacts.
                                    KENitem(base64, filen)
                                    betreff = KenContact(base64)
                                Else
                                    betreff = ""
                                End If
                                If LCase(fromuser).StartsWith("ken! organizer\kontakte") Then
                                    '
                                    ' KONTAKT
                                    '
                                    If InStr(mailobjekt, "BEGIN:VCARD") <> 0 Then
                                        ' The card runs from BEGIN:VCARD to two characters before
                                        ' END:VCARD, which drops the line break before it when
                                        ' that is CR LF. END:VCARD is written again after the NOTE
                                        ' line so the note sits inside the card.
                                        content = Mid(mailobjekt, InStr(mailobjekt, "BEGIN:VCARD"))
                                        content = Mid(content, 1, InStr(content, "END:VCARD") - 2)
                                    Else
                                        content = ""
                                    End If
                                    ' OpenMode.Output creates or truncates the target, so a rerun
                                    ' with the same numbers replaces earlier output. The file is
                                    ' the Subject line, two MIME headers, a blank line and the
                                    ' card body.
                                    FileOpen(2, filen, OpenMode.Output)
                                    PrintLine(2, header)
                                    PrintLine(2, "Content-Type: text/vcard; charset=""iso-8859-1""")
                                    PrintLine(2, "Content-Transfer-Encoding: 8bit")
                                    PrintLine(2, "")
                                    PrintLine(2, content)
                                    PrintLine(2, "NOTE:" & betreff)
                                    PrintLine(2, "END:VCARD")
                                    FileClose(2)
                                    ' ChangeFileDateTime is given the source's last write time,
                                    ' which was captured in dat before the file was read.
                                    ChangeFileDateTime(filen, dat)
                                    WriteLine(1, "Contact", dbFile.FullName, filen)
                                    ' typ is overwritten for each contact here, unlike the mail
                                    ' and update branches, which set it only while it is empty.
                                    typ = "Kontakt"
                                ElseIf LCase(fromuser).StartsWith("ken! organizer\kalender") Then
                                    '
                                    ' TERMIN
                                    '
                                    FileOpen(2, filen, OpenMode.Output)
                                    ' Appointments and tasks are written as headers only, with
                                    ' nothing after the blank line; their item data goes only to
                                    ' KENitem above.
                                    PrintLine(2, header)
                                    PrintLine(2, "Content-Type: text/vcalendar; charset=""iso-8859-1""")
                                    PrintLine(2, "Content-Transfer-Encoding: 8bit")
                                    PrintLine(2, "")
                                    FileClose(2)
                                    ChangeFileDateTime(filen, dat)
                                    WriteLine(1, "Calendar", dbFile.FullName, filen)
                                    typ = "Kalender"
                                ElseIf LCase(fromuser).StartsWith("ken! organizer\aufgaben") Then
                                    '
                                    ' AUFGABE
                                    '
                                    FileOpen(2, filen, OpenMode.Output)
                                    PrintLine(2, header)
                                    PrintLine(2, "Content-Type: text/vcalendar; charset=""iso-8859-1""")
                                    PrintLine(2, "Content-Transfer-Encoding: 8bit")
                                    PrintLine(2, "")
                                    FileClose(2)
                                    ChangeFileDateTime(filen, dat)
                                    WriteLine(1, "Todo", dbFile.FullName, filen)
                                    typ = "Aufgabe"
                                Else
                                    '
                                    ' SICHERN
                                    '
                                    FileOpen(2, filen, OpenMode.Output)
                                    ' Any other organizer folder, notes included in this pass,
                                    ' gets a file holding just the Subject line and typ
                                    ' 'Unbekannt', which maps to T0 and the Note class.
                                    PrintLine(2, header)
                                    FileClose(2)
                                    ChangeFileDateTime(filen, dat)
                                    WriteLine(1, "Unknown", dbFile.FullName, filen)
                                    typ = "Unbekannt"
                                End If
                            Else
                                '
                                '
                                ' Nur updaten
                                '
                                '
                                If LCase(fromuser).StartsWith("ken! organizer\kontakte") Then
                                    ' In the update pass, only contacts that contain a vCard are
                                    ' written. r has still advanced, so items without a vCard
                                    ' leave a gap in the numbering.
                                    If InStr(mailobjekt, ".item") <> 0 Then
                                        Try
                                            base64 = Mid(mailobjekt, InStr(mailobjekt, ".item") + 9)
                                            base64 = Mid(base64, 1, InStr(base64, "--AVM_Mime") - 3)
                                            z = Convert.FromBase64String(base64)
                                            base64 = Encoding.Default.GetString(z)
                                        Catch ex As Exception
                                            WriteLine(1, "Fehler im Objekt", Fehlermeldung(ex.ToString), dbFile.FullName)
                                            fehler = fehler + 1
                                            base64 = ""
                                        End Try
                                        betreff = KenContact(base64)
                                    Else
                                        betreff = ""
                                    End If
                                    ' KONTAKT
                                    If InStr(mailobjekt, "BEGIN:VCARD") <> 0 Then
                                        content = Mid(mailobjekt, InStr(mailobjekt, "BEGIN:VCARD"))
                                        content = Mid(content, 1, InStr(content, "END:VCARD") - 2)
                                        FileOpen(2, filen, OpenMode.Output)
                                        PrintLine(2, header)
                                        PrintLine(2, "Content-Type: text/vcard; charset=""iso-8859-1""")
                                        PrintLine(2, "Content-Transfer-Encoding: 8bit")
                                        PrintLine(2, "")
                                        PrintLine(2, content)
                                        PrintLine(2, "NOTE:" & betreff)
                                        PrintLine(2, "END:VCARD")
                                        FileClose(2)
                                        ChangeFileDateTime(filen, dat)
                                        WriteLine(1, "Contact", dbFile.FullName, filen)
                                        If typ = "" Then typ = "Kontakt"
                                    End If
                                ElseIf LCase(fromuser).StartsWith("ken! organizer\kalender") Then
                                    ' Calendar, task and note items write nothing in this pass;
                                    ' they only set typ for a status.fld that is rebuilt below.
                                    typ = "Kalender"
                                ElseIf LCase(fromuser).StartsWith("ken! organizer\aufgaben") Then
                                    typ = "Aufgabe"
                                ElseIf LCase(fromuser).StartsWith("ken! organizer\notizen") Then
                                    typ = "Notizen"
                                End If
                            End If
                        End If
                    Next
                Else
                    ' An empty source folder still takes its type from the path prefix, and with r
                    ' at -1 the U and M values below equal the start values.
                    If LCase(fromuser).StartsWith("ken! organizer\kontakte") Then
                        typ = "Kontakt"
                    ElseIf LCase(fromuser).StartsWith("ken! organizer\kalender") Then
                        typ = "Kalender"
                    ElseIf LCase(fromuser).StartsWith("ken! organizer\aufgaben") Then
                        typ = "Aufgabe"
                    ElseIf LCase(fromuser).StartsWith("ken! organizer\notizen") Then
                        typ = "Notizen"
                    End If
                    r = -1
                End If
                Try
                    ' status.fld is rebuilt when CheckBox232 is checked or the file is missing;
                    ' otherwise only its U and M lines are replaced. Both use start + r + 1, the
                    ' number after the last file: starting at 1 with three files, r ends at 2,
                    ' giving U00000004 and M3.
                    If CheckBox232.Checked = True Or Not File.Exists(KerioMail & "\mail\" & root & "\status.fld") Then
                        ' Status.fld neu erzeugen
                        FileOpen(2, KerioMail & "\mail\" & root & "\status.fld", OpenMode.Output)
                        ' typ chooses both the type code here and the class line further down:
                        ' contacts T1, calendar T2, tasks T3, notes T5, and mail or anything else
                        ' T0.
                        If typ = "Kontakt" Then
                            PrintLine(2, "T1")
                        ElseIf typ = "Kalender" Then
                            PrintLine(2, "T2")
                        ElseIf typ = "Aufgabe" Then
                            PrintLine(2, "T3")
                        ElseIf typ = "Notizen" Then
                            PrintLine(2, "T5")
                        Else
                            PrintLine(2, "T0")
                        End If
                        ' Every rebuild writes a fresh GUID, so a rebuilt folder does not keep its
                        ' earlier one.
                        PrintLine(2, Guid.NewGuid.ToString)
                        creationTime = IO.Directory.GetCreationTime(KerioMail & "\mail\" & root).ToUniversalTime
                        epoch = New DateTime(1970, 1, 1, 0, 0, 0)
                        headerTime = (creationTime - epoch).TotalSeconds
                        PrintLine(2, "V" & Microsoft.VisualBasic.Right("00000000" & Convert.ToString(headerTime, 16), 8))
                        PrintLine(2, "U" & Microsoft.VisualBasic.Right("00000000" & Convert.ToString(letzterKombiinterneid + r + 1, 16), 8))
                        PrintLine(2, "M" & Trim(letzterEintrag + r + 1))
                        If typ = "Kontakt" Then
                            PrintLine(2, "WIPF.Contact")
                        ElseIf typ = "Kalender" Then
                            PrintLine(2, "WIPF.Appointment")
                        ElseIf typ = "Aufgabe" Then
                            PrintLine(2, "WIPF.Task")
                        ElseIf typ = "Notizen" Then
                            PrintLine(2, "WIPF.StickyNote")
                        Else
                            PrintLine(2, "WIPF.Note")
                        End If
                        FileClose(2)
                    Else
                        ' Status.fld updaten
                        If File.Exists(KerioMail & "\mail\" & root & "\status.bak") Then Kill(KerioMail & "\mail\" & root & "\status.bak")
                        ' The old file is kept as status.bak, after any earlier backup is deleted,
                        ' and is streamed into a new status.fld. Every line is copied except U and
                        ' M, which get the advanced values, so U0000002a and M17 with three files
                        ' become U0000002d and M20.
                        Rename(KerioMail & "\mail\" & root & "\status.fld", KerioMail & "\mail\" & root & "\status.bak")
                        FileOpen(2, KerioMail & "\mail\" & root & "\status.bak", OpenMode.Input)
                        FileOpen(3, KerioMail & "\mail\" & root & "\status.fld", OpenMode.Output)
                        While Not EOF(2)
                            line = LineInput(2)
                            If Mid(line, 1, 1) = "U" Then
                                PrintLine(3, "U" & Microsoft.VisualBasic.Right("00000000" & Convert.ToString(letzterKombiinterneid + r + 1, 16), 8))
                            ElseIf Mid(line, 1, 1) = "M" Then
                                PrintLine(3, "M" & Trim(letzterEintrag + r + 1))
                            Else
                                PrintLine(3, line)
                            End If
                        End While
                        FileClose(2)
                        FileClose(3)
                        ' index.fld löschen
                        If File.Exists(KerioMail & "\mail\" & root & "\index.fld") Then
                            ' After the message set changes, index.fld is renamed to index.bad,
                            ' replacing any earlier index.bad, so no index.fld is left in the
                            ' folder.
                            If File.Exists(KerioMail & "\mail\" & root & "\index.bad") Then Kill(KerioMail & "\mail\" & root & "\index.bad")
                            Rename(KerioMail & "\mail\" & root & "\index.fld", KerioMail & "\mail\" & root & "\index.bad")
                        End If
                    End If
                    i = 0
                Catch ex As Exception
                    ' A failure anywhere in the status step is logged with the status.fld path and
                    ' counted in fehler, and the loop moves on to the next row.
                    WriteLine(1, "Fehler mit Status.fld", Fehlermeldung(ex.ToString), KerioMail & "\mail\" & root & "\status.fld")
                    fehler = fehler + 1
                End Try
            Next
            ' The closing log line records GesamtObj and the number of errors counted in fehler
            ' over all rows, then the log channel is closed.
            WriteLine(1, "Ende (Objekte,Fehler)", GesamtObj, fehler)
            FileClose(1)
        End If

    End Sub

End Class
