''' <summary>
''' Form that collects licence data, requests an activation code through an embedded web page and
''' checks the code the user enters. Load and the check buttons call CheckLicense, which passes the
''' licence fields, values read from the ken2kerio form and a hardware ID to LCheck. LCheck
''' Base64-decodes the code, rebuilds a checksum from those inputs and compares it and an expiry
''' date. RegLicense shows the second tab and loads the page, DocumentCompleted fills that page from
''' the same fields, Button201 submits it, and Button202 returns to the first tab.
''' </summary>
Public Class License

    Private Sub license_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Location = New Point(ken2kerio.Location.X + 30, ken2kerio.Location.Y + 30)
        Me.Text = "Lizensierung"
        ' The activation tab stays hidden until RegLicense adds it back, which it does only when
        ' the tab count is below 2.
        TabControl1.TabPages.Remove(TabPage2)
        Label131.Text = "Lizenz: Keine"
        Label132.Text = "Nicht aktiviert"
        Label133.Text = ""
        Button201.Enabled = False
        Button202.Enabled = False
        ' A code saved from an earlier run is checked straight away; if it is valid, the request
        ' and check buttons are locked and only the continue button stays active.
        If CheckLicense() Then
            ToolStripStatusLabel1.Text = "Bereit"
            Button101.Enabled = False
            Button102.Enabled = False
            Button103.Enabled = True
        Else
            ToolStripStatusLabel1.Text = "Lizenz ungültig"
        End If
    End Sub


    Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button101.Click ' -> Lizenz anfordern
        ' RegLicense clears the stored code in TextBox113, so a user who already has a code must
        ' confirm before a new one is requested.
        If TextBox111.Text <> "" Then
            ken2kerio.SaveConfig()
            If TextBox113.Text = "" Then
                RegLicense()
            ElseIf MsgBox("Soll einer neuer Aktivierungscode angefordert werden?", MsgBoxStyle.YesNo, "Info") = MsgBoxResult.Yes Then
                RegLicense()
            End If
        End If
    End Sub

    Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button102.Click 'TASTE -> Lizenz pruefen

        ' An empty code field is ignored. Otherwise the config is saved before the check, so the
        ' entered values are persisted whether or not they pass.
        If TextBox113.Text <> "" Then
            ken2kerio.SaveConfig()
            If CheckLicense() Then
                ToolStripStatusLabel1.Text = "Bereit"
                Button101.Enabled = False
                Button102.Enabled = False
                Button103.Enabled = True
                ' The main form's Button103 is unlocked here only when ken2kerio.ReadManual is
                ' set, which mirrors Button103_Click below.
                If ken2kerio.ReadManual Then ken2kerio.Button103.Enabled = True
            Else
                ToolStripStatusLabel1.Text = "Lizenz ungültig"
            End If
        End If

    End Sub

    Private Sub Button103_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button103.Click

        If CheckLicense() Then
            Button101.Enabled = False
            Button102.Enabled = False
            If ken2kerio.ReadManual Then
                ken2kerio.Button103.Enabled = True
                ken2kerio.Button103.Select()
            Else
                ken2kerio.Button101.Select()
            End If
        End If
        ' The form is hidden rather than closed, whatever the check returns, so its field values
        ' stay available to CheckLicense on later calls.
        Me.Hide()

    End Sub


    Private Sub Button201_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button201.Click
        ' Submits the first form of the loaded activation page. The button is disabled so the page
        ' is not sent twice; DocumentCompleted or Button202 enables it again.
        Me.WebBrowser1.Document.Forms(0).InvokeMember("submit")
        Button201.Enabled = False
    End Sub

    Private Sub Button202_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button202.Click
        Button201.Enabled = True
        TabControl1.SelectedTab = TabPage1
        ' Removing the tab restores the layout from Load, and focus moves to the check button so
        ' the received code can be tested next.
        TabControl1.TabPages.Remove(TabPage2)
        Button102.Select()
    End Sub

    Private Sub RegLicense()
        ToolStripStatusLabel1.Text = "Aktivierung anfordern"
        ' Nothing is requested unless RegisterComplete accepts every field. The old code is
        ' cleared because a new one will replace it.
        If RegisterComplete() Then
            Button202.Enabled = True
            TextBox113.Text = ""
            If TabControl1.TabCount < 2 Then
                TabControl1.TabPages.Add(TabPage2)
            End If
            TabControl1.SelectedTab = TabPage2
            Button201.Select()
            Try
                ' The page fields are filled only in DocumentCompleted, after navigation finishes.
                ' The Catch only covers errors thrown by Navigate itself.
                WebBrowser1.Navigate("http://www.activation.example/activate.html")
            Catch ex As Exception
                MsgBox("Webseite für Aktivierung nicht erreichbar!", MsgBoxStyle.OkOnly, "Info")
            End Try
        Else
            ToolStripStatusLabel1.Text = "Es sind fehlende oder unrichtige Angaben festgestellt worden."
        End If
    End Sub

    Public Function CheckLicense() As Boolean
        ' Key7 and Key8 are passed empty because LCheck overwrites them with parts of the hardware
        ' ID.
        If LCheck(TextBox111.Text, TextBox112.Text, TextBox122.Text, TextBox123.Text, ken2kerio.TextBox213.Text, ken2kerio.KenShowKey, "", "", TextBox113.Text) Then
            ' The last character of the licence number picks the licence type. Any other letter
            ' changes neither Label131 nor ken2kerio.Tester, and "K" leaves Tester as it was.
            Select Case UCase(Strings.Right(TextBox111.Text, 1))
                Case "K"
                    Label131.Text = "Lizenz: Vollversion"
                Case "C"
                    Label131.Text = "Lizenz: ConfigOnly"
                    ken2kerio.Tester = False
                Case "T"
                    Label131.Text = "Lizenz: Test"
                    ken2kerio.Tester = True
            End Select
            Label132.Text = "Erfolgreich aktiviert"
            ' LValid is only reached after LCheck has decoded the same code, so its unguarded
            ' Base64 decode and pipe splitting receive text that is already known to parse.
            Label133.Text = "Gültig bis: " & LValid(TextBox113.Text)
            Return True
        End If
        Label131.Text = "Lizenz: Keine"
        Label132.Text = "Nicht aktiviert"
        Label133.Text = ""
        Return False
    End Function

    Public Function RegisterComplete() As Boolean
        If Len(TextBox111.Text) <> 6 Then Return False
        If Len(TextBox112.Text) <> 4 Then Return False
        If Len(TextBox122.Text) < 3 Then Return False
        If Len(TextBox121.Text) < 3 Then Return False
        If InStr(TextBox123.Text, "@") <> 0 Then
            If InStr(Mid(TextBox123.Text, InStr(TextBox123.Text, "@") + 1), ".") <> 0 AndAlso Len(TextBox123.Text) > 6 Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' Field IDs must match the page. This handler runs for every completed document, so it
        ' also runs again for whatever page loads after the submit.
        WebBrowser1.Document.GetElementById("Name").InnerText = TextBox122.Text
        WebBrowser1.Document.GetElementById("Firma").InnerText = TextBox121.Text
        WebBrowser1.Document.GetElementById("eMail").InnerText = TextBox123.Text
        WebBrowser1.Document.GetElementById("Produkt").InnerText = "ken2kerio " & ken2kerio.Version
        WebBrowser1.Document.GetElementById("LizenzNr").InnerText = TextBox111.Text & "/" & TextBox112.Text
        WebBrowser1.Document.GetElementById("Server").InnerText = ken2kerio.TextBox213.Text
        WebBrowser1.Document.GetElementById("Key").InnerText = ken2kerio.KenShowKey
        WebBrowser1.Document.GetElementById("Hardware").InnerText = GenerateUniqueComputerID()
        ' Locking the input panel keeps the fields from drifting away from the values already
        ' copied into the page.
        Panel1.Enabled = False
        Button201.Enabled = True
        Button201.Select()
    End Sub


    ' LIZENCSIERUNGSMODUL

    Function LCheck(ByVal Key1 As String, ByVal Key2 As String, ByVal Key3 As String, ByVal Key4 As String, ByVal Key5 As String, ByVal Key6 As String, ByVal Key7 As String, ByVal Key8 As String, ByVal Code As String) As Boolean
        Dim TMP1 As String
        Dim Datum As Date
        Dim Date1 As Date
        Dim Zahl As Double
        Dim Zahl2 As Double
        Dim D1 As String
        Dim D2 As String
        Dim D3 As String
        Dim D4 As String
        Dim WD As String

        ' HOLE HARDWAREID
        Dim HID As String = GenerateUniqueComputerID()
        '----------------------------------------------------------
        Key6 = Replace(Replace(Key6, "/", ""), ".", "")
        ' The key is stripped of "/" and "." and cut to its last 10 characters, for example
        ' "12/34.567890123" becomes "4567890123"; the two 5-digit halves are used as numbers
        ' below.
        Key6 = Strings.Right(Key6, 10)
        ' For HID "ABCDEFGH-XYZ12345", Key7 is "AB" plus "DEFGH" and Key8 is "12345".
        Key7 = Mid(HID, 1, 2) & Strings.Right(Mid(HID, 1, InStr(HID, "-") - 1), 5)
        Key8 = Strings.Right(Mid(HID, InStr(HID, "-") + 1), 5)
        '----------------------------------------------------------
        'Key7 = Prozessor-ID 1. + 2. Stelle + letzten 5 Stellen
        'Key8 = Letzten 5 Stellen der Festplatten-Seriennummer
        '----------------------------------------------------------
        ' DATUMSUEBERPRUEFUNG VON INTERNET ODER rechnerdatum
        Datum = CDate(Today)
        Try
            Dim objWebClient As New System.Net.WebClient()
            Date1 = CDate(objWebClient.DownloadString("http://www.activation.example/checkdate.php"))
            ' The later of the local date and the downloaded date is used, so setting the clock
            ' back does not extend a licence while the request succeeds. Any download or parse
            ' error falls back to the local date.
            If Date1 > Datum Then Datum = Date1
        Catch ex As Exception

        End Try
        '----------------------------------------------------------
        Try
            ' The decoded code must have the form D3|D1|number, where D3 is the licence number and
            ' D1 is six digits yymmdd; D1 "AABBCC" becomes the date CC.BB.20AA.
            TMP1 = ReadCode(Code)
            If InStr(TMP1, "|") Then
                D3 = Mid(TMP1, 1, InStr(TMP1, "|") - 1)
                TMP1 = Mid(TMP1, InStr(TMP1, "|") + 1)
                If InStr(TMP1, "|") Then
                    D1 = Mid(TMP1, 1, InStr(TMP1, "|") - 1)
                    Zahl = CDbl(Mid(TMP1, InStr(TMP1, "|") + 1))
                    Date1 = CDate(Mid(D1, 5, 2) & "." & Mid(D1, 3, 2) & ".20" & Mid(D1, 1, 2))
                    D2 = "35"
                    If UCase(D3) = UCase(Key1) Then
                        WD = "94"
                        If Key5 <> "" Then
                            D4 = "27"
                            ' The checksum is the integer square root of a weighted sum of the
                            ' inputs times the number made by joining "1" with D4, D2 and WD. For
                            ' the date term, D1 "102030" gives 10*4=40, 20*7=140 and 30*3=90,
                            ' which are joined to 4014090 and multiplied by 16.
                            Zahl2 = CDbl(Trim(Str(Int(Math.Sqrt(CInt(Mid(Key1, 1, 5)) * 512 + _
                                                                GetWert(UCase(Mid(Key1, 6, 1))) * 8192 + _
                                                                GetWert(LCase(Key5)) * 1024 + _
                                                                CInt(Mid(Key6, 1, 5)) + CInt(Mid(Key6, 6, 5)) * 128 + _
                                                                GetWert(LCase(Key7)) * 256 + _
                                                                GetWert(LCase(Key8)) * 2048 + _
                                                                CInt(Trim(Str(CInt(Mid(D1, 1, 2)) * 4)) & Trim(Str(CInt(Mid(D1, 3, 2)) * 7)) & Trim(Str(CInt(Mid(D1, 5, 2)) * 3))) * 16) * CInt("1" & D4 & D2 & WD)))))
                            If Zahl = Zahl2 Then
                                ' Expiry is strict: the licence still passes on the day that
                                ' equals the encoded date.
                                If Datum > Date1 Then
                                    MsgBox("Lizenz abgelaufen!", MsgBoxStyle.OkOnly, "Info")
                                    Return False
                                Else
                                    Return True
                                End If
                            End If
                        End If
                    End If
                    Return False
                End If
            End If
            Return False
        Catch ex As Exception
            ' Bad Base64, non-numeric parts and other conversion errors all end here as an invalid
            ' licence, with no message.
            Return False
        End Try

    End Function

    Function LValid(ByVal Code As String) As String
        Dim L1 As String
        Dim D1 As String

        L1 = ReadCode(Code)
        ' The text between the first and second "|" is taken, which is the date field D1, and it
        ' is formatted the same way LCheck formats it.
        L1 = Mid(L1, InStr(L1, "|") + 1)
        L1 = Mid(L1, 1, InStr(L1, "|") - 1)
        D1 = Mid(L1, 5, 2) & "." & Mid(L1, 3, 2) & ".20" & Mid(L1, 1, 2)
        Return D1
    End Function

    Private Function GetWert(ByVal Wert As String) As Integer
        Dim R1 As Integer
        Dim I As Integer
        ' Longer strings add each character code plus its 1-based position, so "ab" gives
        ' (97+1)+(98+2)=198. An empty string goes to the Else branch, where Asc throws; LCheck's
        ' Try turns that into False.
        If Len(Wert) > 1 Then
            For I = 1 To Len(Wert)
                R1 = R1 + Asc(Mid(Wert, I, 1)) + I
            Next
            Return R1
        Else
            ' Single characters in the listed codes get a fixed offset; every other character
            ' counts as 0.
            Select Case Asc(Wert)
                Case 83
                    Return Asc(Wert) + 5
                Case 77
                    Return Asc(Wert) + 25
                Case 76
                    Return Asc(Wert) + 50
                Case 75
                    Return Asc(Wert) + 10
                Case 67
                    Return Asc(Wert) + 15
                Case 84
                    Return Asc(Wert) + 30
                Case Else
                    Return 0
            End Select
        End If
    End Function

    Function ReadCode(ByVal str As String) As String
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        ' Input that is not valid Base64 throws FormatException to the caller. The bytes are read
        ' with the system's default ANSI encoding.
        Dim bytData As Byte() = System.Convert.FromBase64String(str)
        ReadCode = encoding.GetString(bytData)
    End Function

    'HARDWAREID

    Public Function GenerateUniqueComputerID() As String
        Dim Code As String
        ' The result is "processor-id-disk-signature"; LCheck splits it on the first "-" to build
        ' Key7 and Key8.
        Code = Identifier("Win32_Processor", "UniqueId") ' retrieves the Processor's serial No
        If Code = "" Then
            Code = Identifier("Win32_Processor", "ProcessorId") ' in case the first one does not work try this
        End If
        Return Code & "-" & Identifier("Win32_DiskDrive", "Signature")
    End Function

    Private Function Identifier(ByVal wmiClass As String, ByVal wmiProperty As String) As String
        Dim result As String = ""
        Dim mc As New System.Management.ManagementClass(wmiClass)
        Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
        ' The first instance whose property can be read wins. A property that is Nothing throws in
        ' ToString, which is caught so the loop tries the next instance, and "" comes back if none
        ' succeeds.
        For Each mo As System.Management.ManagementObject In moc
            If result = "" Then
                Try
                    result = mo(wmiProperty).ToString()
                    Exit For
                Catch
                End Try
            End If
        Next
        Return result
    End Function

End Class
