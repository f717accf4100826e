' Dumps and parses raw item text taken from mail files, and builds a contact string from the same
' record layout: strings that follow a Chr(1) Chr(2) marker and end at the next null character.
' KENitem writes the raw item and two parsed views to text files beside the source file, reusing
' file number 2 for each in turn. KenContact and FLDStatus turn item text and folder type names
' into plain values. The remaining methods save form and license fields through SaveCfg, build a
' display version string, and ask LicActivate.LCheck whether the entered license is valid.
Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

  Private Sub KENitem(ByVal item, ByVal emlfile)
    ' Drops the last four characters of the name, so "mail.eml" gives the base "mail" for the
    ' _org, _ok1 and _ok2 outputs.
    Dim outfile = Mid(emlfile, 1, Len(emlfile) - 4)
    Dim l As Integer

    Try
      ' Ganze Datei speichern
      FileOpen(2, outfile & "_org.txt", OpenMode.Output)
      Print(2, item)
      FileClose(2)
    Catch ex As Exception
      ' Do nothing
    End Try
    Try
      Dim instring As String = item
      Dim outstring As String
      Dim flag As String

      FileOpen(2, outfile & "_ok1.txt", OpenMode.Output)
      ' Text before the first marker is written with index 0.
      If InStr(instring, Chr(1) & Chr(2), CompareMethod.Binary) <> 0 Then
        outstring = Mid(instring, 1, InStr(instring, Chr(1) & Chr(2), CompareMethod.Binary) - 1)
        WriteLine(2, 0, outstring)
      End If
      Do While InStr(instring, Chr(1) & Chr(2), CompareMethod.Binary) <> 0
        l = l + 1

        ' Each record is the marker, then one flag character, then text up to the next null; "AB"
        ' flag x then "Name" gives the line l, Asc("x"), "Name".
        instring = Mid(instring, InStr(instring, Chr(1) & Chr(2), CompareMethod.Binary))
        flag = Mid(instring, 3, 1)
        instring = Mid(instring, 4)
        ' If no null follows, Mid gets a length of -1 and throws, so the Catch ends parsing with
        ' only the lines already written.
        outstring = Mid(instring, 1, InStr(instring, vbNullChar, CompareMethod.Binary) - 1)
        WriteLine(2, l, Asc(flag), outstring)
        instring = Mid(instring, InStr(instring, vbNullChar, CompareMethod.Binary) + 1)
      Loop
    Catch ex As Exception
      ' Do nothing
    End Try
    Try
      ' Closing is in a separate Try so file 2 is freed even after a parse exception and can be
      ' reopened below.
      FileClose(2)
    Catch ex As Exception
      ' Do nothing
    End Try
    Try
      Dim instring As String = item
      Dim outstring As String

      FileOpen(2, outfile & "_ok2.txt", OpenMode.Output)
      Do While InStr(instring, vbNullChar, CompareMethod.Binary) <> 0
        ' l is not reset, so numbering in _ok2 continues from the last _ok1 index.
        l = l + 1

        ' Runs of nulls are skipped, so empty segments are never written; a final segment with no
        ' closing null is also not written.
        Do While Strings.Left(instring, 1) = vbNullChar
          instring = Mid(instring, 2)
        Loop
        If instring = "" Then Exit Do
        If InStr(instring, vbNullChar, CompareMethod.Binary) <> 0 Then
          outstring = Mid(instring, 1, InStr(instring, vbNullChar, CompareMethod.Binary) - 1)
          WriteLine(2, l, outstring)
          instring = Mid(instring, InStr(instring, vbNullChar, CompareMethod.Binary) + 1)
        End If
      Loop
    Catch ex As Exception
      ' Do nothing
    End Try
    Try
      FileClose(2)
    Catch ex As Exception
      ' Do nothing
    End Try

  End Sub


  Private Function KenContact(ByVal item As String) As String
    Try
      Dim instring As String = item
      Dim outstring As String
      Dim l As Integer
      KenContact = ""

      Do While InStr(instring, Chr(1) & Chr(2), CompareMethod.Binary) <> 0
        l = l + 1
        instring = Mid(instring, InStr(instring, Chr(1) & Chr(2), CompareMethod.Binary))
        ' Skips the marker and the flag character, so the text starts at the fourth character.
        instring = Mid(instring, 3 + 1)
        outstring = Mid(instring, 1, InStr(instring, vbNullChar, CompareMethod.Binary) - 1)
        ' Keeps only entries of two or more characters with no line feed, and drops "smtp" and
        ' "ipm.contact" in any letter case.
        If Len(outstring) >= 2 And InStr(outstring, vbLf, CompareMethod.Binary) = 0 _
              And LCase(outstring) <> "smtp" And LCase(outstring) <> "ipm.contact" Then
          If KenContact = "" Then
            KenContact = outstring
          Else
            ' Joins entries with the two literal characters backslash and n, not a newline.
            KenContact = KenContact & "\n" & outstring
          End If
        End If
        instring = Mid(instring, InStr(instring, vbNullChar, CompareMethod.Binary) + 1)
      Loop
    Catch e As Exception
      ' Any exception discards the partial result and returns an empty string.
      KenContact = ""
      Exit Function
    End Try
  End Function

  Private Function FLDStatus(Status As String) As String
    ' Skips the first five characters, so "IPM.Contact" gives "Contact" and then "T1"; an
    ' unmatched name returns the input unchanged.
    Dim LC As String = Mid(Status, 6)

    If LC = "Note" Then
      Status = "T0"
    ElseIf LC = "Contact" Then
      Status = "T1"
    ElseIf LC = "Appointment" Then
      Status = "T2"
    ElseIf LC = "Task" Then
      Status = "T3"
    ElseIf LC = "Journal" Then
      Status = "T4"
    ElseIf LC = "StickyNote" Then
      Status = "T5"
    End If
    FLDStatus = Status
  End Function

    Public Sub SaveConfig()
    ' The license number is upper-cased in the textbox before saving, so the stored value and the
    ' shown value match.
    License.TextBox111.Text = UCase(License.TextBox111.Text)
    SaveCfg("Lizenz", "LizenzNr", License.TextBox111.Text)
    SaveCfg("Lizenz", "LizenzPIN", License.TextBox112.Text)
    SaveCfg("Lizenz", "Aktivierungscode", License.TextBox113.Text)

    SaveCfg("User", "Firma", License.TextBox121.Text)
    SaveCfg("User", "Name", License.TextBox122.Text)
    SaveCfg("User", "eMail", License.TextBox123.Text)
    ' The mailstore path is stored only when KerioPrg is empty.
    If KerioPrg = "" Then
      SaveCfg("Connect", "Mailstore", KerioMail)
    End If

    ' Checkboxen
    SaveCfg("Connect", "EmptyMailstore", CheckBox232.Checked.ToString)
    SaveCfg("Connect", "CreateUserCfg", CheckBox233.Checked.ToString)
    SaveCfg("Connect", "CreateSMTPRelay", CheckBox234.Checked.ToString)
  End Sub

  Public Function Version() As String
    Dim FVI As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
    Dim aver As String = ProductVersion
    If Strings.Right(aver, 2) = ".0" Then aver = Mid(aver, 1, Len(aver) - 2)
    ' The tag comes from the file version's minor part, not from ProductVersion: minor 8 adds "
    ' Beta" and minor 9 adds " RC".
    If FVI.FileMinorPart = 8 Then
      aver = aver & " Beta"
    ElseIf FVI.FileMinorPart = 9 Then
      aver = aver & " RC"
    End If
    Version = aver
  End Function

  Private Function CheckLicense() As Boolean
    ' Returns True only when LCheck returns True; the two empty strings are passed as given.
    If LicActivate.LCheck(License.TextBox111.Text, License.TextBox112.Text, _
                          License.TextBox122.Text, License.TextBox123.Text,
                          TextBox213.Text, KenShowKey, "", "", License.TextBox113.Text) = True Then
      Return True
    End If
    Return False
  End Function
End Class
