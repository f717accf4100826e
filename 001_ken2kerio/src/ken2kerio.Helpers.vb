' Helpers for a form that handles config files: one picks a writable location for a config file,
' one renames a file to a free numbered backup, one strips line breaks from error text, and one
' sets file times. Text2UTF8 and UTF7Decode convert text for writing and reading, and LoadCfg and
' SaveCfg read and write INI values in INIFile through GetPrivateProfileString and
' WritePrivateProfileString. The state they share is KerioPrg, used as a directory prefix, and the
' CfgInStore flag.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Management
Imports System.Runtime.InteropServices


Partial Public Class ken2kerio
    Inherits Form

    'Globale Variablen

    Private Function CfgFilePlace(ByVal Filename As String) As String
        Dim BackupFile As String = ""
        BackupFile = Mid(KerioPrg & Filename, 1, Len(KerioPrg & Filename) - 1) & "!"

        'Exceptions wenn die datei nicht beschreibbar ist
        If KerioPrg <> "" And File.Exists(KerioPrg & Filename) Then
            ' This tests whether the file can be written. It copies the file aside, appends an
            ' empty line, then copies the original content back over it and deletes the copy. Any
            ' exception, including File.Copy failing because an old "!" file still exists, leads
            ' to the local fallback.
            Try
                File.Copy(KerioPrg & Filename, BackupFile)
                FileOpen(2, KerioPrg & Filename, OpenMode.Append)
                PrintLine(2, "")
                FileClose(2)
                File.Copy(BackupFile, KerioPrg & Filename, True)
                If File.Exists(BackupFile) Then Kill(BackupFile)
                Return KerioPrg & Filename
            Catch ex As Exception
                ' An existing local copy is kept as it is; the Kerio file is copied only when
                ' there is none. CfgInStore is set here only, to mark that the local store is in
                ' use.
                If File.Exists(BackupFile) Then Kill(BackupFile)
                If Not File.Exists(Application.StartupPath & "\cfg" & Filename) Then
                    If Not Directory.Exists(Application.StartupPath & "\cfg") Then
                        Directory.CreateDirectory(Application.StartupPath & "\cfg")
                    End If
                    File.Copy(KerioPrg & Filename, Application.StartupPath & "\cfg" & Filename)
                End If
                CfgInStore = True
                Return Application.StartupPath & "\cfg" & Filename
            End Try
        Else
            ' With no KerioPrg or no source file, only the local path is returned. Nothing is
            ' copied and CfgInStore is left unchanged.
            If File.Exists(BackupFile) Then Kill(BackupFile)
            If Not Directory.Exists(Application.StartupPath & "\cfg") Then
                Directory.CreateDirectory(Application.StartupPath & "\cfg")
            End If
            Return Application.StartupPath & "\cfg" & Filename
        End If

    End Function

    Private Function BackupFile(ByVal Filename As String) As String
        Dim i As Integer
        Dim BackupName As String

        i = 1
        BackupName = ""
        If File.Exists(Filename) Then
            Do While File.Exists(Mid(Filename, 1, Len(Filename) - 4) & "_v" & Trim(Str(i)) & ".cfg")
                i = i + 1
            Loop
            BackupName = Mid(Filename, 1, Len(Filename) - 4) & "_v" & Trim(Str(i)) & ".cfg"
            Rename(Filename, BackupName)
        End If
        Return BackupName

    End Function

    ''' <summary>
    ''' Every CR and LF is removed without putting a separator in its place, so two lines are joined
    ''' directly into one.
    ''' </summary>
    Private Function Fehlermeldung(ByVal ErrText As String) As String
        Do While InStr(ErrText, vbCr) <> 0
            ErrText = Replace(ErrText, vbCr, "")
        Loop
        Do While InStr(ErrText, vbLf) <> 0
            ErrText = Replace(ErrText, vbLf, "")
        Loop
        Return ErrText
    End Function

    ''' <summary>
    ''' Sets both creation and last-write time to the same value, and does nothing if the file is
    ''' missing.
    ''' </summary>
    Private Sub ChangeFileDateTime(ByVal fileName As String, ByVal fileTime As DateTime)
        If File.Exists(fileName) Then
            File.SetCreationTime(fileName, fileTime)
            File.SetLastWriteTime(fileName, fileTime)
        End If
    End Sub

    Private Function Text2UTF8(ByVal Wert As String) As String
        Dim sourceStr, destStr, igPrint, igReplace, igSkip As String
        Dim i As Integer

        ' Listed characters pass unchanged, "&" becomes "&amp;", the umlauts and symbols in
        ' igReplace get their fixed sequences, the characters in igSkip are dropped, and any other
        ' character becomes "_".
        sourceStr = " !#$%'()+,-.0123456789;=ABCDEFGHIJKLMNOPQRSTUVWXYZ[]^_`abcdefghijklmnopqrstuvwxyz{}~\/:*?|"
        igReplace = "&€´°²§³ßüÜöÖäÄ"
        igSkip = "<>@" & Chr(34)
        destStr = ""
        i = 1
        ' Example: "Köln & Co" becomes "KÃ¶ln &amp; Co", "<a@b>" becomes "ab", and a tab becomes
        ' "_".
        Do While i <= Len(Wert)
            igPrint = Mid(Wert, i, 1)
            If InStr(sourceStr, igPrint) <> 0 Then
                destStr = destStr & igPrint
            Else
                If InStr(igReplace, igPrint) <> 0 Then
                    If igPrint = "&" Then
                        destStr = destStr & "&amp;"
                    ElseIf igPrint = "€" Then
                        destStr = destStr & "â‚¬"
                    ElseIf igPrint = "´" Then
                        destStr = destStr & "Â´"
                    ElseIf igPrint = "°" Then
                        destStr = destStr & "Â°"
                    ElseIf igPrint = "²" Then
                        destStr = destStr & "Â²"
                    ElseIf igPrint = "§" Then
                        destStr = destStr & "Â§"
                    ElseIf igPrint = "³" Then
                        destStr = destStr & "Â³"
                    ElseIf igPrint = "ß" Then
                        destStr = destStr & "ÃŸ"
                    ElseIf igPrint = "ü" Then
                        destStr = destStr & "Ã¼"
                    ElseIf igPrint = "Ü" Then
                        destStr = destStr & "Ãœ"
                    ElseIf igPrint = "ö" Then
                        destStr = destStr & "Ã¶"
                    ElseIf igPrint = "Ö" Then
                        destStr = destStr & "Ã–"
                    ElseIf igPrint = "ä" Then
                        destStr = destStr & "Ã¤"
                    ElseIf igPrint = "Ä" Then
                        destStr = destStr & "Ã„"
                    End If
                Else
                    If InStr(igSkip, igPrint) <> 0 Then
                        destStr = destStr & ""
                    Else
                        destStr = destStr & "_"
                    End If
                End If
            End If
            i = i + 1
        Loop
        ' The sequences above are UTF-8 as the ANSI code page shows it. Where the ANSI code page is
        ' UTF-8 itself (Mono), they are turned back, so the file holds UTF-8 all the same.
        If System.Text.Encoding.Default.CodePage = System.Text.Encoding.UTF8.CodePage Then destStr = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.GetEncoding(1252).GetBytes(destStr))
        Return destStr
    End Function

    Private Function UTF7Decode(ByVal Wert As String) As String
        Dim i As Integer
        Dim Test As String

        ' The whole text is lowercased first, so the result is lowercase except for the capital
        ' umlauts that the replacements below put in.
        Test = LCase(Wert)
        Test = Replace(Test, "&ala-", "°")
        Test = Replace(Test, "&ali-", "²")
        Test = Replace(Test, "&akc-", "§")
        Test = Replace(Test, "&alm-", "³")
        Test = Replace(Test, "&an8-", "ß")
        Test = Replace(Test, "&alq-", "´")
        Test = Replace(Test, "&ikw-", "€")
        Test = Replace(Test, "&apw-", "ü")
        Test = Replace(Test, "&anw-", "Ü")
        Test = Replace(Test, "&apy-", "ö")
        Test = Replace(Test, "&any-", "Ö")
        Test = Replace(Test, "&aoq-", "ä")
        Test = Replace(Test, "&amq-", "Ä")

        ' Any other "&...-" sequence collapses to a single "_": "a&xyz-b" gives "a_b". With no "-"
        ' after it, only the "&" becomes "_". "&-" is skipped here because it stands for a literal
        ' "&".
        For i = 1 To Len(Test)
            If Mid(Test, i, 1) = "&" Then
                Dim Rest As String = Mid(Test, i + 1)
                If Not Rest.StartsWith("-") Then
                    Test = Mid(Test, 1, i - 1) & "_" & Mid(Rest, InStr(Rest, "-") + 1)
                End If
            End If
        Next
        ' Example: "M&APw-nchen &- Co" gives "münchen & co".
        Test = Replace(Test, "&-", "&")

        Return Test

    End Function

    Private Function LoadCfg(ByVal strSection As String, ByVal strKey As String) As String

        'Variablen deklarieren
        Dim strTemp As String
        Dim intNumChars As Int32

        ' The buffer holds 1024 characters, so longer values come back cut off. The call returns
        ' the count of characters copied, and a missing key yields the default "", so the
        ' Substring returns "".
        strTemp = Space(1024)
        intNumChars = GetPrivateProfileString(strSection, strKey, _
        "", strTemp, strTemp.Length, INIFile)

        'Gefundenen Wert zurückgeben
        Return strTemp.Substring(0, intNumChars)

    End Function

    ''' <summary>
    ''' WritePrivateProfileString returns zero on failure, so any nonzero value is reported as True.
    ''' </summary>
    Private Function SaveCfg(ByVal _
    strSection As String, ByVal strKey As String, ByVal strValue As String) As Boolean

        ' Geben Sie True oder False entsprechend des Erfolges zurück
        Return (Not (WritePrivateProfileString(strSection, _
        strKey, strValue, INIFile) = 0))

    End Function


End Class
