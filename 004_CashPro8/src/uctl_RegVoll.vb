Imports System.Data.OleDb
Imports System.Data.SqlClient
Public Class uctl_RegVoll
    ''' <summary>
    ''' Shared ClsSSP instance that btnOK_Click uses for the registration period, the license check
    ''' and for saving registration values; the manual-key handler creates its own ClsSSP instead.
    ''' </summary>
    Dim SSPReg As New ClsSSP
    ''' <summary>
    ''' Hands control back to the user control named in My.Settings.UFBack; like every handler here,
    ''' errors are logged through Fehlerbehandlung with a timestamp, the message and the stack trace
    ''' rather than shown.
    ''' </summary>
    Private Sub btnExit_Click(sender As System.Object, e As System.EventArgs) Handles btnExit.Click
        Try
            Dim ObjControl As New clsUserControl
            ObjControl.ControlEinblenden(My.Settings.UFBack)
        Catch ex As Exception
            Dim fehler = Now
            Fehlerbehandlung(fehler, ex.Message & "-" & ex.StackTrace & vbNewLine & vbNewLine)
        End Try
    End Sub
    ''' <summary>
    ''' Prefills the account name from the local database and focuses the box only if nothing was
    ''' stored; when ProgArt is "M" the manual key entry is switched off.
    ''' </summary>
    Private Sub frmForm1(sender As System.Object, e As System.EventArgs) Handles Me.Load
        UserName_Load()
        If Len(txtUserAccount.Text) = 0 Then
            txtUserAccount.Focus()
        End If
        If My.Settings.ProgArt = "M" Then
            btnManuell.Enabled = False
        End If
    End Sub
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Dim SQLServer As String = My.Settings.WebConStr
        Dim sConSQL As New SqlConnection(SQLServer)
        Dim sCmdSQL As New SqlCommand
        Dim UserID As Guid
        ' Outcome of the stored-procedure query: 0 means continue to the license check, 1 means
        ' the account could not be verified, and 2 means a full version that is approved but not
        ' yet paid.
        Dim intHasResults As Byte = 0
        Dim bytRegOK As Byte
        Dim strTMP As String = Nothing
        Try
            ''''''''''''''''''''''''''''''''''''''''
            ''''''''Überprüfung der Eingabewerte
            If Not Validate_Username(txtUserAccount.Text) Then
                MessageBox.Show("Bitte geben Sie den Benutzernamen Ihres Webaccounts von ZalveLio ein!", "Benutzeraccount", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            lblStatus.ForeColor = Color.WhiteSmoke
            lblStatus.Text = ""
            lblStatus.Text = "Online-Datenabfrage wird durchgeführt. Bitte haben Sie etwas Geduld..."
            lblStatus.Refresh()
            btnOK.Cursor = Cursors.WaitCursor
            '''''''Internetverbindung zum Server überprüfen
            If testconnection() = 1 Then
                lblStatus.Text = "Verbindung zum ZalveLio-Server erfolgreich hergestellt..."
                lblStatus.Refresh()
            Else
                lblStatus.Text = "Verbindung zum ZalveLio-Server konnte nicht hergestellt werden." & vbNewLine & "Bitte versuchen Sie es nochmal!"
                lblStatus.Refresh()
                btnOK.Cursor = Cursors.Default
                Dim intTMP As Integer = MessageBox.Show("Eine Internetverbindung zum Online-Server besteht nicht. Wenn Sie die Anmeldung fortsetzen, wird das Benutzerkonto auf dem Rechner aktiviert. Nach Ablauf des Registrationszeitraumes von " & SSPReg.Zeitraum_Vollversion & " Tagen müssen Sie die Version aktivieren!", "CashPro-Sicherheitsprogrammierung", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If intTMP = Windows.Forms.DialogResult.OK Then
                    SSPReg.RegWerteInAccessDB_Save(frmProgStart.FirstDBSave, "Voll", Date.Now.Date, 1, "", True)
                    If My.Settings.VollStop = 0 Then
                        frmProgStart.LoginSystem_Starten()
                    End If
                End If
                Exit Sub
            End If
            ' Defaults to "Voll" and is replaced by MietVollVersion from the query, then passed as
            ' the version type to the later saves.
            strTMP = "Voll"
            sCmdSQL.CommandText = "dbo.spSSPLizenzenCheck"
            sCmdSQL.CommandType = CommandType.StoredProcedure
            sCmdSQL.Parameters.Add(New SqlParameter("@Variant", 2))
            sCmdSQL.Parameters.Add(New SqlParameter("@UserName", txtUserAccount.Text))
            sCmdSQL.Connection = sConSQL
            lblStatus.Text = String.Empty
            sConSQL.Open()
            Dim sRdrSQL As SqlDataReader = sCmdSQL.ExecuteReader
            ' Each row overwrites UserID and strTMP, so the last row wins; once a row flags the
            ' unpaid, approved "Voll" case, intHasResults stays 2 because later rows never reset
            ' it.
            While sRdrSQL.Read
                If sRdrSQL.HasRows Then
                    UserID = sRdrSQL("UserID")
                    If sRdrSQL("Bezahlt") = False And sRdrSQL("IsApproved") = True And sRdrSQL("MietVollVersion") = "Voll" Then
                        intHasResults = 2
                    End If
                    strTMP = sRdrSQL("MietVollVersion")
                Else
                    lblStatus.Text = "Zugangsdaten konnten nicht verifiziert werden!"
                    lblStatus.Refresh()
                    intHasResults = 1
                End If
            End While
            sRdrSQL.Close()
            If intHasResults = 1 Then
                lblStatus.Text = lblStatus.Text & vbNewLine & "Online-Registrierung war leider nicht erfolgreich!"
                Exit Sub
            ElseIf intHasResults = 2 Then
                MessageBox.Show("Der Zahlungseingang wurde noch nicht bestätigt. Die Onlineregistrierung wurde noch nicht freigeschaltet!", "Softwaresicherheitsprogrammierung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Dim dteTMP As Date = SSPReg.InstallDate_Auslesen(frmProgStart.FirstDBSave)
                SSPReg.RegWerteInAccessDB_Save(frmProgStart.FirstDBSave, strTMP, dteTMP, 1, "", True)
                frmProgStart.LoginSystem_Starten()
                Exit Sub
            End If
            ' Codes 1, 2, 3 and 5 only set a status text and the form stays open; only 4 leads on
            ' to saving, and any other code falls through with the status text unchanged.
            bytRegOK = SSPReg.SSP_LizenzenCheck(txtUserAccount.Text)
            Select Case bytRegOK
                Case 1
                    lblStatus.Text = "Lizenzdaten wurden erfolgreich heruntergeladen..."
                Case 2
                    lblStatus.Text = "Die Lizenzdaten konnten nicht verifiziert werden..."
                Case 3
                    lblStatus.Text = "Die Lizenzierung kann nicht durchgeführt werden, da der Benutzeraccount nicht erkannt wurde!"
                Case 5
                    lblStatus.Text = "Ihre maximale Lizenzzahl wurde erreicht. Sie können keine weiteren Registrierungen mehr vornehmen!"
            End Select
            lblStatus.Refresh()
            If bytRegOK = 4 Then
                ' Save result: 0 ends the application through EventExitApp(True); 1 (saved) and 2
                ' (already saved) both go on to set the update trigger, store the account name
                ' locally and start the login.
                bytRegOK = SSPReg.SSPReg_Save(UserID, frmProgStart.FirstDBSave, txtUserAccount.Text, strTMP, 1)
                Select Case bytRegOK
                    Case 0
                        lblStatus.Text = "Notwendige Registrierungsdaten konnten nicht in Tabellen gespeichert werden!"
                        MessageBox.Show("Die Programmausführung wird beendet, da die notwendigen Sicherheitsfeatures nicht gespeichert werden konnten!", "Systemausführung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Event_Mangagement().EventExitApp(True)
                    Case 1
                        lblStatus.Text = "Registrierungsdaten erfolgreich in den Tabellen gespeichert!"
                    Case 2
                        lblStatus.Text = "Registrierungsdaten wurden bereits gespeichert!"
                End Select
                If bytRegOK <> 0 Then
                    'Trigger des Updates setzen
                    Dim objTMP As New ClsUpdate
                    objTMP.FUpdateDate_Refresh(0)
                    UserName_Save(txtUserAccount.Text)
                    frmProgStart.LoginSystem_Starten()
                End If
            End If
            ' Leaving here still runs Finally, so the connection is closed on every path,
            ' including the earlier Exit Sub branches where it was never opened.
            Exit Sub
        Catch ex As Exception
            btnOK.Cursor = Cursors.Default
            Dim fehler = Now
            Fehlerbehandlung(fehler, ex.Message & "-" & ex.StackTrace & vbNewLine & vbNewLine)
        Finally
            sConSQL.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns True for any name with at least one character; for example "" or Nothing gives
    ''' False, while a name of only spaces gives True.
    ''' </summary>
    Private Function Validate_Username(ByVal strUserName As String) As Boolean
        Validate_Username = False
        Try
            If Len(strUserName) > 0 Or strUserName <> Nothing Then Validate_Username = True
        Catch ex As Exception
            Dim fehler = Now
            Fehlerbehandlung(fehler, ex.Message & "-" & ex.StackTrace & vbNewLine & vbNewLine)
        End Try
    End Function

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles btnManuell.Click
        Try
            ' Lowered first so the start form does not stay above the input box.
            frmProgStart.TopMost = False
            Dim RegKey As String = String.Empty
            Dim prompt As String = "Bitte geben Sie den Registrierungsschlüssel ein:"
            Dim title As String = "Manuelle Eingabe - Registrierungsschlüssel"
            Dim defaultResponse As String = ""
            Dim xpos As Integer = -1
            Dim ypos As Integer = -1
            Dim response As Object = InputBox(prompt, title, defaultResponse, ypos, ypos)
            If response IsNot "" Then
                If Not response = "" Then
                    Dim objTMP As New ClsSSP
                    ' The expected key is built from My.Settings.PCName and
                    ' VerschluesselungsPasswort, so a key only matches on the machine whose name
                    ' it was made for.
                    If Not objTMP.RegKey_Erzeugen(My.Settings.PCName, objTMP.VerschluesselungsPasswort) = response Then
                        MessageBox.Show("Fehlerhafte Eingabe des Registrierungskeys. Bitte versuchen Sie es erneut!", "Registrierungsinformationen", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        'Trigger des Updates setzen
                        Dim objUpdate As New ClsUpdate
                        objUpdate.FUpdateDate_Refresh(0)
                        ' Unlike the online paths, this stores the entered key and passes False as
                        ' the last argument, with today's date as the registration date.
                        objTMP.RegWerteInAccessDB_Save(frmProgStart.FirstDBSave, "Voll", Date.Now.Date, 1, response, False)
                        frmProgStart.LoginSystem_Starten()
                    End If
                Else
                    MessageBox.Show("Ohne Eingabe des Registrierungsschlüssels kann die Anwendung nicht fortgesetzt werden!", "Manuelle Eingabe des Registrierungsschlüssel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            Dim fehler = Now
            Fehlerbehandlung(fehler, ex.Message & "-" & ex.StackTrace & vbNewLine & vbNewLine)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the shared conDatDaten connection opened by DatDatenCon_Open and returns quietly if it
    ''' cannot be opened; every row is read, so the last non-null UserAccountName ends up in the
    ''' text box, and null values leave it unchanged.
    ''' </summary>
    Private Sub UserName_Load()
        Try
            Dim strSelect As String
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) = True Then Exit Sub
            ''''Gespeicherte Werte auslesen
            strSelect = "SELECT tblOptionen.UserAccountName FROM tblOptionen"
            Dim cmdDB As New OleDbCommand(strSelect, conDatDaten)
            Dim recSet As OleDb.OleDbDataReader = cmdDB.ExecuteReader()
            While recSet.Read
                If recSet.HasRows Then
                    If Not DBNull.Value.Equals(recSet.Item("UserAccountName")) Then txtUserAccount.Text = recSet.Item("UserAccountName")
                End If
            End While
            recSet.Close()
        Catch ex As Exception
            Dim fehler = Now
            Fehlerbehandlung(fehler, ex.Message & "-" & ex.StackTrace & vbNewLine & vbNewLine)
        End Try
    End Sub
    Private Sub UserName_Save(ByVal strUserAccount As String)
        Try
            Dim strUpdate As String
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) = True Then Exit Sub
            strUpdate = "UPDATE tblOptionen SET tblOptionen.UserAccountName = @UserAccount"
            Dim cmdDB As New OleDbCommand(strUpdate, conDatDaten)
            cmdDB.Parameters.Add(New OleDbParameter("@UserAccount", strUserAccount))
            cmdDB.ExecuteNonQuery()
        Catch ex As Exception
            Dim fehler = Now
            Fehlerbehandlung(fehler, ex.Message & "-" & ex.StackTrace & vbNewLine & vbNewLine)
        End Try
    End Sub
End Class
