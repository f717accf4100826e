' Builds the list of mail folders to migrate and walks them on a background worker so the form
' stays responsive. CreateScanJob fills dtScanjob from the user grid's checkboxes and from the
' public folders under KenMail, then starts bgwScan. The shared flag Scanwahl switches ScanDir
' between listing direct subfolders into dtFolder ("dir") and recursing into dtArchive with
' progress reports ("dirs"). When the worker finishes, ShowPublicFolder turns dtArchive into
' display rows and the migration tab is unlocked.
Imports Microsoft.VisualBasic.Strings
Imports System.ComponentModel
Imports System.IO
Imports System.Management


Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

#Region " Scan DVMail Directories "
    Private Sub CreateScanJob()
        Dim dtPath As String
        Dim i As Integer
        Dim j As Integer
        Dim x, y, oDir
        ToolStripStatusLabel1.Text = "Lese ... "
        ' Reset drops the columns as well as the rows, so the Target column must be added again on
        ' every run.
        dtScanjob.Reset()
        dtScanjob.Columns.Add("Target", Type.GetType("System.String"))

        For j = 0 To DataGridView301.Rows.Count - 1

            ' Cells 3 to 5 are checkboxes, each mapped to one fixed folder name below; dtPath is
            ' rebuilt on every pass so that only one name is appended.
            For i = 3 To 5
                dtPath = KenMail & "\" + DataGridView301.Rows(j).Cells(2).Value + "\"
                If DataGridView301.Rows(j).Cells(i).Value = True Then
                    Select Case i
                        Case 3
                            dtPath = dtPath & "inbox"
                        Case 4
                            dtPath = dtPath & "gesendete objekte"
                        Case 5
                            dtPath = dtPath & "entw&apw-rfe"

                    End Select
                    dtScanjob.Rows.Add(dtPath)
                End If
            Next
            ' Cell 6 adds every other subfolder of the user. The fixed folders and junk-e-mail are
            ' skipped so they are not queued twice or against the user's choice.
            If DataGridView301.Rows(j).Cells(6).Value = True Then

                ' dtFolder must have no columns here; the Reset after each use keeps that true for
                ' the next user.
                dtFolder.Columns.Add("Folder", Type.GetType("System.String"))
                Scanwahl = "dir"
                ScanDir(KenMail & "\" + DataGridView301.Rows(j).Cells(2).Value)

                For Each x In dtFolder.Rows
                    Select Case LCase(x(0))
                        Case "inbox", "gesendete objekte", "entw&apw-rfe", "junk-e-mail"
                            'do nothing
                        Case Else
                            dtScanjob.Rows.Add(KenMail & "\" + DataGridView301.Rows(j).Cells(2).Value + "\" + x(0))
                    End Select
                Next
                dtFolder.Reset()
            End If
        Next

        'get all public folders
        dtFolder.Columns.Add("Folder", Type.GetType("System.String"))
        Scanwahl = "dir"
        ScanDir(KenMail)

        ' A top-level folder whose name equals a user's column 0 is that user's mailbox. Any other
        ' folder except spool is queued as public.
        For Each oDir In dtFolder.Rows
            dtPath = oDir(0)
            For Each y In dtUser.Rows
                If y(0) = dtPath Then
                    dtPath = ""
                    Exit For
                End If
            Next

            Select Case LCase(dtPath)
                Case ""
                    'do nothing ; if it is not in the list of users already, it must be a public folder
                Case "spool"
                    'spool should always be ignored
                Case Else
                    dtScanjob.Rows.Add(KenMail & "\" + LCase(oDir(0)))
            End Select

        Next
        dtFolder.Reset()
        dtArchive.Reset()
        dtArchive.Columns.Add("Folder", Type.GetType("System.String"))
        ' Must be "dirs" before the worker starts, because ScanDir and the completion handler both
        ' branch on it.
        Scanwahl = "dirs"
        bgwScan.RunWorkerAsync()
    End Sub
    Private Sub bgwScan_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwScan.DoWork

        Dim Row
        ' RunWorkerAsync without an argument passes Nothing, which compares equal to "" in VB, so
        ' the whole job list is scanned.
        If e.Argument = "" Then
            For Each Row In dtScanjob.Rows
                ScanDir(Row(0))
            Next
            Exit Sub
        Else
            ScanDir(e.Argument)
            Exit Sub
        End If

    End Sub
    Private Sub bgwScan_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwScan.RunWorkerCompleted
        ' A folder that could not be read stops the scan: the error is shown, the user selection
        ' opens again and the migration stays locked.
        If e.Error IsNot Nothing Then
            TabPage3.Enabled = True
            Button404.Enabled = False
            ToolStripStatusLabel1.Text = "Fehler beim Lesen der Ordner"
            ToolStripStatusLabel2.Text = e.Error.Message
            Exit Sub
        End If
        Select Case Scanwahl
            Case "dirs"
                If Debug Then dtArchive.WriteXml(".\log\kenArchiv.xml")
                ShowPublicFolder()
                TabPage3.Enabled = True
                ToolStripStatusLabel1.Text = "Warte auf Start der Migration"
                ToolStripStatusLabel2.Text = ""
                ' TabPage4 is added only when it is not already present, so repeated scans do not
                ' add it twice.
                If TabControl1.TabCount < 4 Then
                    TabControl1.TabPages.Add(TabPage4)
                End If
                TabControl1.SelectedTab = TabPage4
                Button404.Enabled = True

        End Select

    End Sub
    Private Sub ScanDir(ByVal oDir As String)

        Dim di As New IO.DirectoryInfo(oDir)
        Dim diar1 As IO.DirectoryInfo
        If Scanwahl = "dirs" Then
            dtArchive.Rows.Add(oDir)
            ' Each path is reported while recursion goes depth-first, so dtArchive lists a parent
            ' before its subfolders.
            bgwScan.ReportProgress(0, Mid(oDir, Len(DvRoot) + 10))

            For Each diar1 In di.GetDirectories()
                ScanDir(oDir & "\" & diar1.Name)
            Next
        End If
        ' Only direct subfolder names are collected here, not full paths, and there is no
        ' recursion.
        If Scanwahl = "dir" Then
            For Each diar1 In di.GetDirectories()
                dtFolder.Rows.Add(diar1.Name)
            Next
            Exit Sub
        End If
    End Sub
#End Region

#Region "Show Directories to be processed"

    Private Sub ShowUserFolder()
        DataGridView301.Rows.Clear()
        Dim zeile As Integer = 0
        ComboBox301.ResetText()
        ComboBox301.Items.Clear()
        ComboBox301.IntegralHeight = False
        ComboBox301.Items.Add("Alle User")
        Dim row
        For Each row In dtUser.Rows
            ' zeile counts every dtUser row, shown or not. If the second of three users is hidden,
            ' the grid shows 1 and 3, and the combo box gets "User 1" and "User 3".
            If row(6) = "U" Or (CheckBox241.Checked And row(6) = "D") Then
                DataGridView301.Rows.Add(zeile + 1, row(1), row(0), True, True, True, True)

                ComboBox301.Items.Add("User " & zeile + 1)
            End If
            zeile = zeile + 1
        Next
        ComboBox301.SelectedIndex = 0
    End Sub
    Private Sub ShowPublicFolder()
        DataGridView401.Rows.Clear()
        Dim dgvFolder As String
        Dim z
        For Each z In dtArchive.Rows
            Dim x, y
            Dim dtPath As String
            dtPath = Trim(z(0))
            If InStr(dtPath, "mailroot\archive") Then
                ' "mailroot\archive" is 16 characters, so at least two characters must follow it.
                ' A path ending in "mailroot\archive\" is left unchanged.
                If Len(dtPath) > InStr(dtPath, "mailroot\archive") + 16 Then
                    For Each y In dtUser.Rows
                        ' The first user whose column 0 appears after position 1 gets it replaced
                        ' by column 2, or by column 1 when column 2 is blank.
                        If InStr(LCase(dtPath), LCase(y(0))) > 1 Then
                            If Trim(y(2)) = "" Then
                                dtPath = Replace(dtPath, y(0), y(1), 1, -1, CompareMethod.Binary)
                                Exit For
                            Else
                                dtPath = Replace(dtPath, y(0), y(2), 1, -1, CompareMethod.Binary)
                                Exit For
                            End If
                        End If
                    Next
                End If
            Else
                ' A path in a user's own folder is no public folder.
                For Each x In dtUser.Rows
                    ' The appended backslashes make this a whole-segment prefix match, so user
                    ' "ab" does not hide folder "abc".
                    If InStr(dtPath & "\", KenMail & "\" & x(0) & "\") = 1 Then
                        dtPath = ""
                        Exit For
                    End If
                Next
            End If
            If dtPath <> "" Then
                ' Drops KenMail and the next backslash. For example, KenMail "C:\m" (length 4) and
                ' "C:\m\Public" give Mid from 6, which is "public".
                dgvFolder = LCase(Mid(dtPath, Len(KenMail) + 2))
                DataGridView401.Rows.Add(UTF7Decode(dgvFolder), True)
            End If
        Next
    End Sub
#End Region

End Class
