' Reads the ken.cfg file in the KenPrg folder and turns its provider, mail account, e-mail address
' and user lists into DataTables on the form. Those tables are then joined into user, domain,
' mail-fetch and SMTP-relay tables. Parsing is a line-by-line state machine: a section header sets
' txtTrenner, "key = value;" lines fill shared scratch strings, and "} {" or "}" flushes one
' record into that section's table. The joins match on login name, account POP name and provider
' name, so they can only run after the whole file has been read. SearchDelUser runs while the
' parsed tables are still filled; they are cleared only afterwards.
Imports System.Management
Imports System.IO
Imports System.IO.Directory


Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

    Private Sub ReadKenCfg()

        ' Holds the name of the section currently open ("Provider", "Account", "MailAdr" or
        ' "Userlist"); empty means the next line is only tested against the section headers.
        Dim txtTrenner As String = ""
        ' Six slots, indices 0 to 5, collect one user's addresses; only slots 0 to 2 reach the
        ' MailAdr1 to MailAdr3 columns of dtUser.
        Dim txtDomainTemp() As String = New String(5) {}
        ' Accumulates every domain already added, each wrapped as "!domain!". The closing "!"
        ' keeps "sub.d" from counting as "d" already being present, because "!sub.d!" contains
        ' "d!" but not "!d!".
        Dim txtData As String = ""
        Dim txtLine, txtDomain As String

        ' Each section reuses these scratch strings whatever their names say, for example
        ' txtSMTPServer holds pop_name in accounts, the address in e-mail lists and the login name
        ' in user lists. The order in which they are passed to Rows.Add decides the target column.
        Dim txtProvider As String = ""
        Dim txtSMTPServer As String = ""
        Dim txtSMTPPort As String = ""
        Dim txtSMTPSSLPort As String = ""
        Dim txtPOP3Server As String = ""
        Dim txtPOP3Port As String = ""
        Dim txtPOP3SSLPort As String = ""
        Dim txtAfterPop As String = ""
        Dim txtGrabServer As String = ""
        Dim txtGrabPort As String = ""
        Dim txtDefault As String = ""
        Dim txtUserID As String = ""
        Dim txtInactive As String = ""
        ' The three relay values are filled at most once across the whole grabber loop and end up
        ' in the single dtSMTPRelay row.
        Dim txtKenSMTPRelay As String = ""
        Dim txtKenSMTPRelayPort As String = ""
        Dim txtKenSMTPRelayUser As String = ""

        ' Clears dsTemp before any table is rebuilt.
        dsTemp.Reset()

        '##################################################################

        dtProvider.Reset()
        ' DataTable.Reset removes columns as well as rows, so the column set of each table has to
        ' be added again on every call, in the order the Rows.Add calls below rely on.
        dtProvider.Columns.Add("Provider", Type.GetType("System.String"))
        dtProvider.Columns.Add("SMTP_Server", Type.GetType("System.String"))
        dtProvider.Columns.Add("SMTP_Port", Type.GetType("System.String"))
        dtProvider.Columns.Add("SMTP_SSLPort", Type.GetType("System.String"))
        dtProvider.Columns.Add("POP3_Server", Type.GetType("System.String"))
        dtProvider.Columns.Add("POP3_Port", Type.GetType("System.String"))
        dtProvider.Columns.Add("POP3_SSLPort", Type.GetType("System.String"))
        dtAccounts.Reset()
        dtAccounts.Columns.Add("Provider", Type.GetType("System.String"))
        dtAccounts.Columns.Add("POP_Name", Type.GetType("System.String"))
        dtAccounts.Columns.Add("POP_SSL", Type.GetType("System.String"))
        dtAccounts.Columns.Add("SMTP_AUTH", Type.GetType("System.String"))
        dtAccounts.Columns.Add("SMTP_AUTH_POPVALUES", Type.GetType("System.String"))
        dtAccounts.Columns.Add("SMTP_AUTH_Name", Type.GetType("System.String"))
        dtAccounts.Columns.Add("SMTP_SSL", Type.GetType("System.String"))
        dtAccounts.Columns.Add("SMTP_AFTER_POP", Type.GetType("System.String"))
        dtMailAdr.Reset()
        dtMailAdr.Columns.Add("Active", Type.GetType("System.String"))
        dtMailAdr.Columns.Add("MailAdr", Type.GetType("System.String"))
        dtMailAdr.Columns.Add("Provider", Type.GetType("System.String"))
        dtMailAdr.Columns.Add("Account", Type.GetType("System.String"))
        dtMailAdr.Columns.Add("User", Type.GetType("System.String"))
        dtUserlist.Reset()
        dtUserlist.Columns.Add("UserName", Type.GetType("System.String"))
        dtUserlist.Columns.Add("LoginName", Type.GetType("System.String"))
        dtUserlist.Columns.Add("UserID", Type.GetType("System.String"))

        '##################################################################

        dsUser.Reset()

        ' dsUser.Reset just above removes the tables this method added to it on an earlier debug
        ' run, so they can be added again without clashing.
        dtUser.Reset()
        dtUser.Columns.Add("UserID", Type.GetType("System.String"))
        dtUser.Columns.Add("UserName", Type.GetType("System.String"))
        dtUser.Columns.Add("LoginName", Type.GetType("System.String"))
        dtUser.Columns.Add("MailAdr1", Type.GetType("System.String"))
        dtUser.Columns.Add("MailAdr2", Type.GetType("System.String"))
        dtUser.Columns.Add("MailAdr3", Type.GetType("System.String"))
        dtUser.Columns.Add("Status", Type.GetType("System.String"))

        dtDomain.Reset()
        dtDomain.Columns.Add("Domains", Type.GetType("System.String"))

        dtGrab.Reset()
        dtGrab.Columns.Add("Server", Type.GetType("System.String"))
        dtGrab.Columns.Add("Port", Type.GetType("System.String"))
        dtGrab.Columns.Add("POP3Auth", Type.GetType("System.String"))
        dtGrab.Columns.Add("SMTPto", Type.GetType("System.String"))
        dtGrab.Columns.Add("Username", Type.GetType("System.String"))
        dtGrab.Columns.Add("UserID", Type.GetType("System.String"))
        dtGrab.Columns.Add("Inactive", Type.GetType("System.String"))

        dtSMTPRelay.Reset()
        dtSMTPRelay.Columns.Add("Server", Type.GetType("System.String"))
        dtSMTPRelay.Columns.Add("Port", Type.GetType("System.String"))
        dtSMTPRelay.Columns.Add("Username", Type.GetType("System.String"))

        ' If the file is missing, all parsed tables stay empty; the later loops then add no users
        ' or grab rows, but one relay row with empty values is still written.
        If File.Exists(KenPrg & "\ken.cfg") Then
            '###########################################################
            '#### Die üblichen Verdächtigen einsammeln.
            '###########################################################

            FileOpen(1, KenPrg & "\ken.cfg", OpenMode.Input)
            ' The file is read under file number 1, so no other code may hold that number open
            ' while this runs.
            txtTrenner = ""

            While (Not EOF(1))
                ' Lines are trimmed, so indentation is ignored. Headers are compared in lower
                ' case, but the record separators "} {" and "}" must match exactly.
                txtLine = Trim(LineInput(1))
                ' Headers are tested before the open-section branches, so a header is only
                ' recognised once the previous section was closed by a bare "}". The
                ' mailprovider_list header is the only one tested ahead of every open section.
                If LCase(txtLine) = "mailprovider_list {" Then
                    txtTrenner = "Provider"

                ElseIf txtTrenner = "Provider" Then
                    ' The value starts right after the key, so each offset equals the key's length
                    ' ("name = " is 7 characters). The value ends before the first semicolon. For
                    ' pop_server = "h"; the value starts at the key position plus 13 and keeps "h"
                    ' with its quotes, which are then passed to CleanKenCFG.
                    If InStr(LCase(txtLine), "name = ") Then
                        txtLine = Mid(txtLine, InStr(LCase(txtLine), "name = ") + 7)
                        txtProvider = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                    Else
                        ' The keys are tested with InStr, not StartsWith, so order matters.
                        ' "smtp_server = " does not occur inside "smtp_server_port = ", because an
                        ' underscore follows "smtp_server" there, so the longer keys are still
                        ' reached.
                        If InStr(LCase(txtLine), "smtp_server = ") Then
                            txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtp_server = ") + 14)
                            txtSMTPServer = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                        Else
                            If InStr(LCase(txtLine), "smtp_server_port = ") Then
                                txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtp_server_port = ") + 19)
                                txtSMTPPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                            Else
                                If InStr(LCase(txtLine), "smtp_server_sslport = ") Then
                                    txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtp_server_sslport = ") + 22)
                                    txtSMTPSSLPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                Else
                                    If InStr(LCase(txtLine), "pop_server = ") Then
                                        txtLine = Mid(txtLine, InStr(LCase(txtLine), "pop_server = ") + 13)
                                        txtPOP3Server = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                    Else
                                        If InStr(LCase(txtLine), "pop_server_port = ") Then
                                            txtLine = Mid(txtLine, InStr(LCase(txtLine), "pop_server_port = ") + 18)
                                            txtPOP3Port = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                        Else
                                            If InStr(LCase(txtLine), "pop_server_sslport = ") Then
                                                txtLine = Mid(txtLine, InStr(LCase(txtLine), "pop_server_sslport = ") + 21)
                                                txtPOP3SSLPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                            Else
                                                ' "} {" closes one provider record and opens the
                                                ' next without leaving the section.
                                                If txtLine = "} {" Then
                                                    dtProvider.Rows.Add(New Object() {CleanKenCFG(txtProvider), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort), CleanKenCFG(txtSMTPSSLPort), CleanKenCFG(txtPOP3Server), CleanKenCFG(txtPOP3Port), CleanKenCFG(txtPOP3SSLPort)})
                                                    '################################################################################
                                                    '#### Variablen  löschen
                                                    '################################################################################
                                                    txtProvider = ""
                                                    txtSMTPServer = ""
                                                    txtSMTPPort = ""
                                                    txtSMTPSSLPort = ""
                                                    txtPOP3Server = ""
                                                    txtPOP3Port = ""
                                                    txtPOP3SSLPort = ""
                                                    txtAfterPop = ""
                                                Else
                                                    ' A bare "}" closes the last record and also clears
                                                    ' txtTrenner, ending the section. A record is
                                                    ' therefore only stored when one of these two
                                                    ' closers follows it.
                                                    If txtLine = "}" Then
                                                        dtProvider.Rows.Add(New Object() {CleanKenCFG(txtProvider), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort), CleanKenCFG(txtSMTPSSLPort), CleanKenCFG(txtPOP3Server), CleanKenCFG(txtPOP3Port), CleanKenCFG(txtPOP3SSLPort)})
                                                        '################################################################################
                                                        '#### Variablen löschen
                                                        '################################################################################
                                                        txtProvider = ""
                                                        txtSMTPServer = ""
                                                        txtSMTPPort = ""
                                                        txtSMTPSSLPort = ""
                                                        txtPOP3Server = ""
                                                        txtPOP3Port = ""
                                                        txtPOP3SSLPort = ""
                                                        txtAfterPop = ""
                                                        txtTrenner = ""
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf LCase(txtLine) = "mailaccount_list {" Then
                    txtTrenner = "Account"

                ElseIf txtTrenner = "Account" Then
                    ' Account fields map in column order: mailprovider, pop_name, pop_ssl,
                    ' smtpauth_active, smtpauth_use_pop_values, smtpauth_name, smtp_ssl and
                    ' smtp_after_pop, held in txtProvider through txtAfterPop.
                    If InStr(LCase(txtLine), "mailprovider = ") Then
                        txtLine = Mid(txtLine, InStr(LCase(txtLine), "mailprovider = ") + 15)
                        txtProvider = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                    Else
                        If InStr(LCase(txtLine), "pop_name = ") Then
                            txtLine = Mid(txtLine, InStr(LCase(txtLine), "pop_name = ") + 11)
                            txtSMTPServer = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                        Else
                            If InStr(LCase(txtLine), "pop_ssl = ") Then
                                txtLine = Mid(txtLine, InStr(LCase(txtLine), "pop_ssl = ") + 10)
                                txtSMTPPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                            Else
                                If InStr(LCase(txtLine), "smtpauth_active = ") Then
                                    txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtpauth_active = ") + 18)
                                    txtSMTPSSLPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                Else
                                    If InStr(LCase(txtLine), "smtpauth_use_pop_values = ") Then
                                        txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtpauth_use_pop_values = ") + 26)
                                        txtPOP3Server = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                    Else
                                        If InStr(LCase(txtLine), "smtpauth_name = ") Then
                                            txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtpauth_name = ") + 16)
                                            txtPOP3Port = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                        Else
                                            If InStr(LCase(txtLine), "smtp_ssl = ") Then
                                                txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtp_ssl = ") + 11)
                                                txtPOP3SSLPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                            Else
                                                If InStr(LCase(txtLine), "smtp_after_pop = ") Then
                                                    txtLine = Mid(txtLine, InStr(LCase(txtLine), "smtp_after_pop = ") + 17)
                                                    txtAfterPop = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                                Else
                                                    ' One account row is stored with all eight values;
                                                    ' the scratch strings are then emptied so fields
                                                    ' missing from the next record stay empty.
                                                    If txtLine = "} {" Then
                                                        dtAccounts.Rows.Add(New Object() {CleanKenCFG(txtProvider), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort), CleanKenCFG(txtSMTPSSLPort), CleanKenCFG(txtPOP3Server), CleanKenCFG(txtPOP3Port), CleanKenCFG(txtPOP3SSLPort), CleanKenCFG(txtAfterPop)})
                                                        '################################################################################
                                                        '#### Variablen reinitialisieren.
                                                        '################################################################################
                                                        txtProvider = "" : txtSMTPServer = "" : txtSMTPPort = "" : txtSMTPSSLPort = "" : txtPOP3Server = "" : txtPOP3Port = "" : txtPOP3SSLPort = "" : txtAfterPop = ""
                                                    Else
                                                        ' Besides storing the last account, this ends the
                                                        ' Account section so the next header can be
                                                        ' recognised.
                                                        If txtLine = "}" Then
                                                            dtAccounts.Rows.Add(New Object() {CleanKenCFG(txtProvider), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort), CleanKenCFG(txtSMTPSSLPort), CleanKenCFG(txtPOP3Server), CleanKenCFG(txtPOP3Port), CleanKenCFG(txtPOP3SSLPort), CleanKenCFG(txtAfterPop)})
                                                            '################################################################################
                                                            '#### Variablen reinitialisieren.
                                                            '################################################################################
                                                            txtProvider = "" : txtSMTPServer = "" : txtSMTPPort = "" : txtSMTPSSLPort = "" : txtPOP3Server = "" : txtPOP3Port = "" : txtPOP3SSLPort = "" : txtAfterPop = ""
                                                            txtTrenner = ""

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf LCase(txtLine) = "emailaddress_list {" Then
                    txtTrenner = "MailAdr"

                ElseIf txtTrenner = "MailAdr" Then
                    ' E-mail list fields map to the Active, MailAdr, Provider, Account and User
                    ' columns: active, address, mailaccount_mailprovider, mailaccount_pop_name and
                    ' user_list.
                    If InStr(LCase(txtLine), "active = ") Then
                        txtLine = Mid(txtLine, InStr(LCase(txtLine), "active = ") + 9)
                        txtProvider = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                    Else
                        If InStr(LCase(txtLine), "address = ") Then
                            txtLine = Mid(txtLine, InStr(LCase(txtLine), "address = ") + 10)
                            txtSMTPServer = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                        Else
                            If InStr(LCase(txtLine), "mailaccount_mailprovider = ") Then
                                txtLine = Mid(txtLine, InStr(LCase(txtLine), "mailaccount_mailprovider = ") + 27)
                                txtSMTPPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                            Else
                                If InStr(LCase(txtLine), "mailaccount_pop_name = ") Then
                                    txtLine = Mid(txtLine, InStr(LCase(txtLine), "mailaccount_pop_name = ") + 23)
                                    txtSMTPSSLPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                Else
                                    If InStr(LCase(txtLine), "user_list = ") Then
                                        txtLine = Mid(txtLine, InStr(LCase(txtLine), "user_list = ") + 12)
                                        txtPOP3Server = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                                    Else
                                        If txtLine = "} {" Then
                                            ' Only the first five scratch strings are stored; the
                                            ' rest are still cleared so no account value leaks
                                            ' into the next record.
                                            dtMailAdr.Rows.Add(New Object() {CleanKenCFG(txtProvider), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort), CleanKenCFG(txtSMTPSSLPort), CleanKenCFG(txtPOP3Server)})

                                            txtProvider = "" : txtSMTPServer = "" : txtSMTPPort = "" : txtSMTPSSLPort = "" : txtPOP3Server = "" : txtPOP3Port = "" : txtPOP3SSLPort = "" : txtAfterPop = ""
                                        Else
                                            ' Ends the e-mail list section after its last record.
                                            If txtLine = "}" Then
                                                dtMailAdr.Rows.Add(New Object() {CleanKenCFG(txtProvider), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort), CleanKenCFG(txtSMTPSSLPort), CleanKenCFG(txtPOP3Server)})
                                                txtProvider = "" : txtSMTPServer = "" : txtSMTPPort = "" : txtSMTPSSLPort = "" : txtPOP3Server = "" : txtPOP3Port = "" : txtPOP3SSLPort = "" : txtAfterPop = ""
                                                txtTrenner = ""
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf LCase(txtLine) = "userlist {" Then
                    txtTrenner = "Userlist"

                ElseIf txtTrenner = "Userlist" Then
                    ' StartsWith is used here because "personal_name = " contains "name = ".
                    ' Testing personal_name first and anchoring at the line start keeps each key
                    ' from being taken for the other.
                    If LCase(txtLine).StartsWith("personal_name = ") Then
                        txtLine = Mid(txtLine, InStr(LCase(txtLine), "personal_name = ") + 16)
                        txtProvider = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                    Else
                        If LCase(txtLine).StartsWith("name = ") Then
                            txtLine = Mid(txtLine, InStr(LCase(txtLine), "name = ") + 7)
                            txtSMTPServer = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                        Else
                            If LCase(txtLine).StartsWith("id = ") Then
                                txtLine = Mid(txtLine, InStr(LCase(txtLine), "id = ") + 5)
                                txtSMTPPort = Mid(txtLine, 1, InStr(txtLine, ";") - 1)
                            Else
                                If txtLine = "} {" Then
                                    ' The personal name is passed through utf82text after
                                    ' CleanKenCFG; the login name and the id are only cleaned.
                                    dtUserlist.Rows.Add(New Object() {utf82text(CleanKenCFG(txtProvider)), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort)})
                                    txtProvider = "" : txtSMTPServer = "" : txtSMTPPort = "" : txtSMTPSSLPort = "" : txtPOP3Server = "" : txtPOP3Port = "" : txtPOP3SSLPort = "" : txtAfterPop = ""
                                Else
                                    ' Ends the user list section after its last record.
                                    If txtLine = "}" Then
                                        dtUserlist.Rows.Add(New Object() {utf82text(CleanKenCFG(txtProvider)), CleanKenCFG(txtSMTPServer), CleanKenCFG(txtSMTPPort)})
                                        txtProvider = "" : txtSMTPServer = "" : txtSMTPPort = "" : txtSMTPSSLPort = "" : txtPOP3Server = "" : txtPOP3Port = "" : txtPOP3SSLPort = "" : txtAfterPop = ""
                                        txtTrenner = ""
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End While
            FileClose(1)
        End If

        '###########################################################
        '#### nachfolge Tabellen müssen vorher gefüllt sein.
        '###########################################################

        GesamtUser = 0

        'Userdaten  ermitteln Tabelle UserList
        For Each SearchUsr As Object In dtUserlist.Rows
            ' Counts this user's addresses so each match goes into the next slot of txtDomainTemp.
            Dim iUser As Int32 = 0

            For Each SearchMail As Object In dtMailAdr.Rows
                ' An address belongs to a user when its user_list value equals the user's login
                ' name.
                If SearchUsr(1) = SearchMail(4) Then
                    txtDomainTemp(iUser) = SearchMail(1)
                    ' The domain is the text after the first "@": with "@" at position 5 it starts
                    ' at position 6. Without "@", InStr gives 0 and the whole address is taken.
                    txtDomain = Mid(txtDomainTemp(iUser), InStr(txtDomainTemp(iUser), "@") + 1)
                    ' The empty branch skips domains already seen, as well as empty results, since
                    ' an empty string equals Nothing in a VB string comparison.
                    If InStr(txtData, "!" & txtDomain & "!") > 0 Or txtDomain = Nothing Then

                    Else
                        ' Each new domain goes to both dtDomain and the combo box, so both get the
                        ' same distinct list in first-seen order.
                        dtDomain.Rows.Add(New Object() {txtDomain})
                        ComboBox221.Items.Add(txtDomain)
                        txtData = txtData & "!" & txtDomain & "!"
                    End If
                    iUser = iUser + 1
                End If
            Next
            ''Tabelle User
            dtUser.Rows.Add(New Object() {SearchUsr(2), SearchUsr(0), SearchUsr(1), txtDomainTemp(0), txtDomainTemp(1), txtDomainTemp(2), "U"})
            ' GesamtUser ends up equal to the number of rows in dtUserlist.
            GesamtUser = GesamtUser + 1
            ' Slots 0 to 2 are cleared so a user with fewer addresses does not inherit the
            ' previous user's entries.
            txtDomainTemp(0) = "" : txtDomainTemp(1) = Nothing : txtDomainTemp(2) = Nothing
        Next

        '######### Tabelle GrabberOptions und SMTPRelays
        For Each SearchMail As Object In dtMailAdr.Rows
            ' Only addresses that name an account POP name produce a row in dtGrab.
            If SearchMail(3).ToString <> "" Then

                For Each SearchAcc As Object In dtAccounts.Rows
                    ' The address's mailaccount_pop_name is matched against the account's
                    ' POP_Name; the first match wins.
                    If SearchAcc(1) = SearchMail(3) Then
                        txtDefault = SearchAcc(1)

                        ' Only the first matching account seen in the whole loop sets the relay
                        ' user. When smtpauth_use_pop_values is "true" the POP name is used,
                        ' otherwise smtpauth_name.
                        If txtKenSMTPRelayUser = "" Then
                            If LCase(SearchAcc(4)) = "true" Then
                                txtKenSMTPRelayUser = SearchAcc(1)
                            Else
                                txtKenSMTPRelayUser = SearchAcc(5)
                            End If
                            ' For now the relay port holds the account's smtp_ssl flag; the
                            ' provider loop below replaces it with a real port.
                            txtKenSMTPRelayPort = SearchAcc(6)
                        End If
                        ' txtGrabPort holds the account's pop_ssl flag until the matching provider
                        ' turns it into a port.
                        txtGrabPort = SearchAcc(2)
                        Exit For
                    End If
                Next

                For Each SearchProv As Object In dtProvider.Rows
                    ' The relay server is taken from the first provider row the loop meets,
                    ' independent of this address's provider. Its port is chosen by the stored
                    ' flag: "false" gives SMTP_Port, anything else, including an empty flag when
                    ' no account matched, gives SMTP_SSLPort.
                    If txtKenSMTPRelay = "" Then
                        txtKenSMTPRelay = SearchProv(1)
                        If LCase(txtKenSMTPRelayPort) = "false" Then
                            txtKenSMTPRelayPort = SearchProv(2)
                        Else
                            txtKenSMTPRelayPort = SearchProv(3)
                        End If
                    End If
                    ' The provider is matched by the address's mailaccount_mailprovider value.
                    If SearchProv(0) = SearchMail(2) Then
                        txtGrabServer = SearchProv(4)
                        ' "false" selects POP3_Port, any other pop_ssl value selects POP3_SSLPort.
                        ' If no provider matches, the server stays empty and the port keeps the
                        ' raw flag text.
                        If LCase(txtGrabPort) = "false" Then
                            txtGrabPort = SearchProv(5)
                        Else
                            txtGrabPort = SearchProv(6)
                        End If
                        ' Inactive is the inverse of the address's active flag: only a
                        ' case-insensitive "true" gives "false", every other value gives "true".
                        ' Without a matching provider it stays empty.
                        If LCase(SearchMail(0)) = "true" Then
                            txtInactive = "false"
                            Exit For
                        End If
                        txtInactive = "true"
                        Exit For
                    End If
                Next

                ' The user id is found by the same login-name match as in the user loop; if none
                ' matches it stays empty.
                For Each SearchUsr As Object In dtUserlist.Rows
                    If SearchUsr(1) = SearchMail(4) Then
                        txtUserID = SearchUsr(2)
                        Exit For
                    End If
                Next

                ' Username carries the account's POP name; the POP3Auth and SMTPto columns are
                ' always left empty here.
                dtGrab.Rows.Add(New Object() {txtGrabServer, txtGrabPort, "", "", txtDefault, txtUserID, txtInactive})
                ' The per-address values are cleared so a failed lookup for the next address
                ' cannot reuse them.
                txtGrabServer = "" : txtGrabPort = "" : txtDefault = "" : txtUserID = "" : txtInactive = ""
            End If
        Next

        ' Preselects the first domain in the combo box, if any was found.
        If ComboBox221.Items.Count > 0 Then ComboBox221.SelectedIndex = 0

        ' Exactly one relay row is added per call, with empty values when no account or provider
        ' was found.
        dtSMTPRelay.Rows.Add(New Object() {txtKenSMTPRelay, txtKenSMTPRelayPort, txtKenSMTPRelayUser})
        txtKenSMTPRelay = "" : txtKenSMTPRelayPort = "" : txtKenSMTPRelayUser = ""

        '########################################################################################

        SearchDelUser()

        ' The four result tables are attached to dsUser and saved as XML under a log folder
        ' relative to the current working directory.
        If Debug Then
            dsUser.Tables.Add(dtUser)
            dsUser.Tables.Add(dtDomain)
            dsUser.Tables.Add(dtGrab)
            dsUser.Tables.Add(dtSMTPRelay)
            dsUser.WriteXml(".\log\kenConfig.xml")
        End If

        '########################################################################################

        dsTemp.Reset()
        ' The parsed source tables are emptied, with their columns, only after SearchDelUser, so
        ' only the four result tables keep their data.
        dtProvider.Reset()
        dtAccounts.Reset()
        dtMailAdr.Reset()
        dtUserlist.Reset()

    End Sub
End Class
