' Turns the list of source archive folders into a migration job table, then runs that job and
' reports progress and completion on the form. CreateMigrationJob reads dtArchive, dtUser,
' dtKerioUser and the public-folder grid. It fills dtMigrate with one row per archive: the source
' path relative to KenMail, the target mail store path and the message file count, and it adds
' each count to GesamtObj. StartMigration runs MigrationJob on the calling thread, while the
' bgwMigrate handlers run it on a BackgroundWorker and pass progress to ShowStatus. Both paths
' close file number 1 once the job stops, and they call MigrationEnd only when no exception
' escapes.
Imports System.IO

Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

#Region "Feldabmessungen"

#End Region

#Region "MigrationJob"

    ''' <summary>
    ''' Needs a filled dtArchive, which it resets at the end. dtMigrate is rebuilt on every call,
    ''' while GesamtObj is only added to.
    ''' </summary>
    Private Sub CreateMigrationJob()

        ToolStripStatusLabel1.Text = "Erstelle Job"
        ToolStripStatusLabel2.Text = ""

        Dim intObj As Integer
        Dim str1 As String
        Dim TmpStr As String
        Dim TmpFlag As Boolean

        Dim endme As Integer

        Dim szStr As String = ""

        ' When the box is checked, the user list and configuration are saved before any mapping is
        ' built.
        If CheckBox233.Checked Then

            SaveKerioUser()
            SaveKerioCfg()

        End If


        Dim szTargetPath As String

        ' Public folders go either to "#public" or below the domain, e.g. KerioDomain "dom" gives
        ' "dom\#public".
        If GlobalPublic Then
            szTargetPath = "#public"
        Else
            szTargetPath = KerioDomain & "\#public"
        End If

        dtMigrate.Reset()
        dtMigrate.Columns.Add("KenArchive", Type.GetType("System.String"))
        dtMigrate.Columns.Add("MailStore", Type.GetType("System.String"))
        dtMigrate.Columns.Add("Count", Type.GetType("System.Int32"))

        Dim TmpSrcStr As String
        Dim Str2 As String

        For Each drow As Object In dtArchive.Rows

            Dim userDomainName As String

            TmpSrcStr = drow(0)   'Lese Name des aktuellen Archives

            TmpStr = Trim(TmpSrcStr)

            ' Counts only *.m files directly in the archive folder. A missing folder makes
            ' GetFiles throw and stops the whole job.
            intObj = CountFiles(TmpStr, "*.m")
            ' Drops KenMail and the separator after it, e.g. "C:\mail" and "C:\mail\abc" give
            ' "abc", since Mid starts at 7 + 2 = 9.
            str1 = Mid(TmpStr, Len(KenMail) + 2)

            If InStr(TmpStr, "mailroot\archive") Then

                ' 16 is the length of "mailroot\archive", so the user lookup runs only when
                ' something follows that marker.
                If Len(TmpStr) > InStr(TmpStr, "mailroot\archive") + 16 Then

                    For Each row As Object In dtUser.Rows

                        ' The first user whose row(0) occurs after position 1 wins. Its text is
                        ' replaced by row(2) when that is set, otherwise by row(1).
                        If InStr(LCase(TmpStr), LCase(row(0))) > 1 Then

                            If Trim(row(2)) = "" Then

                                TmpStr = Replace(TmpStr, LCase(row(0)), row(1))

                                GoTo assignJob

                            Else

                                TmpStr = Replace(TmpStr, LCase(row(0)), row(2))

                                GoTo assignJob

                            End If


                        End If

                    Next

                End If
assignJob:

                ' The lowercased relative path, after any replacement, is used only if no user
                ' matches below, as the public-folder name.
                userDomainName = LCase(Mid(TmpStr, Len(KenMail) + 2))


            Else

                userDomainName = str1

            End If

            ' Str2 is matched and consumed in lowercase. TmpStr keeps the original-case remainder
            ' after the first 18 characters, so folder names are written with their source case.
            Str2 = str1
            endme = Len(Str2)

            TmpSrcStr = drow(0)

            TmpStr = Mid(Trim(TmpSrcStr), Len(KenMail) + 2)
            TmpStr = Mid(TmpStr, 19)

            ToolStripStatusLabel2.Text = str1

            For Each row As Object In dtUser.Rows 'Lese alle User

                ' An archive belongs to the first user whose row(0) starts its relative path.
                ' Exactly one job row is added for it.
                If LCase(Str2).StartsWith(LCase(row(0))) Then

                    ' Without KerioPrg and without loaded target users, each user gets a folder
                    ' named by row(1) under the public Benutzer folder.
                    If KerioPrg = "" And dtKerioUser.Rows.Count = 0 Then

                        szStr = szTargetPath + "\Benutzer\" + row(1)

                    Else

                        TmpFlag = False
                        ' Compares columns 3 to 5 of the user whose row(0) equals the first 18
                        ' characters with name@domain of each target user; a hit gives
                        ' domain\name. Exit For leaves only the innermost loop, so a later match
                        ' overwrites szStr.
                        For Each row2 As Object In dtUser.Rows
                            If LCase(row2(0)) = LCase(Mid(Str2, 1, 18)) Then
                                For i = 3 To 5
                                    If row2(i).ToString <> "" Then
                                        For Each row3 As Object In dtKerioUser.Rows
                                            If row2(i) = row3(0) + "@" + row3(1) Then
                                                szStr = row3(1) + "\" + row3(0)
                                                TmpFlag = True

                                                Exit For
                                            End If
                                        Next

                                    End If
                                Next
                            End If
                        Next
                        If TmpFlag = False Then
                            szStr = szTargetPath + "\Benutzer\" + row(1)
                        End If
                    End If

                    ' Str2 becomes the folder part after the 18-character user prefix, e.g.
                    ' "\inbox\projekte".
                    Str2 = Mid(Str2, 19)
                    endme = Len(Str2)

                    If Str2 <> "" Then

                        Select Case True


                            Case Str2.StartsWith("\inbox")
                                ' A folder maps only as a whole segment. "\inbox\Projekte" has
                                ' length 15 and a "\" at position 7, so szStr gets "\Inbox" plus
                                ' Mid(TmpStr, 7) = "\Projekte". "\inboxalt" adds nothing and keeps
                                ' the mailbox root.
                                If endme = 6 Or (endme > 7 And Mid(Str2, 7, 1) = "\") Then
                                    szStr = szStr & "\Inbox"
                                    endme = 6
                                    If endme < Len(Str2) Then
                                        szStr = szStr & Mid(TmpStr, endme + 1)
                                    End If

                                End If

                            ' Uses the same segment rule with the source name's length: 18 here,
                            ' 13 for drafts and 12 for junk mail.
                            Case Str2.StartsWith("\gesendete objekte")

                                If endme = 18 Or (endme > 19 And Mid(Str2, 19, 1) = "\") Then
                                    szStr = szStr & "\Sent Items"
                                    endme = 18
                                    If endme < Len(Str2) Then
                                        szStr = szStr & Mid(TmpStr, endme + 1)
                                    End If

                                End If

                            Case Str2.StartsWith("\entw&apw-rfe")
                                '\Entwürfe

                                If endme = 13 Or (endme > 14 And Mid(Str2, 14, 1) = "\") Then
                                    szStr = szStr & "\Drafts"
                                    endme = 13
                                    If endme < Len(Str2) Then
                                        szStr = szStr & Mid(TmpStr, endme + 1)
                                    End If

                                End If

                            Case Str2.StartsWith("\junk-e-mail")

                                If endme = 12 Or (endme > 13 And Mid(Str2, 13, 1) = "\") Then
                                    szStr = szStr & "\Junk E-mail"
                                    endme = 12
                                    If endme < Len(Str2) Then
                                        szStr = szStr & Mid(TmpStr, endme + 1)
                                    End If

                                End If

                            ' Any other folder keeps its source name and case below the mailbox
                            ' root.
                            Case Else

                                szStr = szStr & TmpStr
                                If InStr(Mid(Str2, 2), "\") Then
                                    endme = InStr(Mid(Str2, 2), "\")
                                Else
                                    endme = Len(Str2)
                                End If

                        End Select

                    End If

                    dtMigrate.Rows.Add(str1, szStr, intObj)

                    GesamtObj = GesamtObj + intObj

                    ' An empty Str2 marks the archive as handled, so the public-folder branch
                    ' below is skipped.
                    Str2 = ""

                    Exit For

                End If
            Next

            ' An unmatched archive counts as a public folder. It gets one row per grid row whose
            ' first cell equals the decoded name and whose second cell is checked, so an unlisted
            ' name is left out.
            If Str2 <> "" Then

                szStr = szTargetPath & "\" & userDomainName

                For i As Integer = 0 To DataGridView401.RowCount - 1
                    If _
                        UTF7Decode(userDomainName) = DataGridView401.Rows(i).Cells(0).Value _
                        And DataGridView401.Rows(i).Cells(1).Value = True Then

                        dtMigrate.Rows.Add(str1, szStr, intObj)
                        GesamtObj = GesamtObj + intObj
                    End If

                Next

            End If

        Next

        ' In debug mode the job table is written to log\kenMigrate.xml below the current
        ' directory.
        If Debug Then

            dtMigrate.WriteXml(".\log\kenMigrate.xml")

        End If


        ' Reset also drops the columns, so the archive list must be rebuilt before another call.
        dtArchive.Reset()

    End Sub

    ''' <summary>
    ''' Counts the files in Folder itself that match Filemask. An empty folder gives 0.
    ''' </summary>
    Private Function CountFiles(ByVal Folder As String, ByVal Filemask As String) As Integer

        Dim intTeil As Integer = 0

        Dim dirInfo As DirectoryInfo
        Dim fileList() As FileInfo
        Dim fileInfo As FileInfo

        dirInfo = New DirectoryInfo(Folder)

        fileList = dirInfo.GetFiles(Filemask)

        For Each fileInfo In fileList

            intTeil += 1

        Next

        Return intTeil

    End Function

#End Region

#Region "Migration"

    Private Sub StartMigration()

        ToolStripStatusLabel1.Text = "Übernehme ... "
        Label501.Text = "Datenübernahme läuft ..."

        ' Repaints the new labels before MigrationJob blocks the UI thread.
        Me.Refresh()
        Try
            MigrationJob()
        Finally
            ' The log (file number 1) is closed even when the job stops on an error.
            FileClose(1)
        End Try
        ' Skipped when MigrationJob throws; the exception then reaches the caller.
        MigrationEnd()

    End Sub
#End Region

#Region "BackgroundWorker"
    Private Sub bgwMigrate_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
        Handles bgwMigrate.DoWork

        Try
            ' Runs on the worker thread. An exception reaches RunWorkerCompleted as e.Error after
            ' the Finally has closed file 1.
            MigrationJob()
        Finally
            FileClose(1)
        End Try

    End Sub

    Private Sub bgwMigrate_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) _
        Handles bgwMigrate.ProgressChanged

        ' UserState must be a string array holding at least the archive name and the display name.
        Dim userstate As String() = DirectCast(e.UserState, String())
        ShowStatus(e.ProgressPercentage, userstate(0), userstate(1))

    End Sub

    Private Sub bgwMigrate_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles bgwMigrate.RunWorkerCompleted

        ' An error in the worker is reported instead of the completion.
        If e.Error IsNot Nothing Then
            RichTextBox501.Text = RichTextBox501.Text & "Fehler bei der Migration: " & Fehlermeldung(e.Error.Message) & vbLf
            ToolStripStatusLabel1.Text = "Abbruch mit Fehler"
            ' MigrationEnd is skipped here, so the button is re-enabled directly to allow another
            ' run.
            Button502.Enabled = True
            Exit Sub
        End If
        MigrationEnd()

    End Sub

    ''' <summary>
    ''' Logs the decoded archive name only when one is given, so an empty name updates progress
    ''' alone. Prozent must lie within the bar's Minimum and Maximum, or setting Value throws.
    ''' </summary>
    Private Sub ShowStatus(ByVal Prozent As Integer, ByVal Archive As String, ByVal Showname As String)

        If Archive <> "" Then
            RichTextBox501.Text = RichTextBox501.Text & UTF7Decode(Archive) & vbLf
            ToolStripStatusLabel2.Text = Showname
        End If

        ProgressBar501.Value = Prozent
        ' Str puts a leading space before non-negative numbers, so 45 shows as " 45%".
        Label503.Text = Str(Prozent) & "%"

    End Sub

    ''' <summary>
    ''' Shared by both run paths. Sets the final status and re-enables Button502 for another run.
    ''' </summary>
    Private Sub MigrationEnd()

        Label501.Text = "Datenübernahme"
        ProgressBar501.Value = 100
        Label503.Text = "100%"
        ToolStripStatusLabel1.Text = "Abgeschlossen"
        ToolStripStatusLabel2.Text = ""
        Button502.Enabled = True

    End Sub

#End Region

End Class
