' Lets a user start the program with a shared demo account. The OK handler checks the server
' connection, looks up the demo user's ID with a stored procedure, saves a registration for it
' through cRegclass, then starts the login on the start form. The Exit handler instead shows the
' control named in the UFBack setting. The two handlers share only the cRegclass field.
Imports System.Data.SqlClient
Public Class uctl_Demo
    ''' <summary>
    ''' Kept across handler calls; supplies the demo user name (Testzugang) for the lookup and
    ''' performs the registration save.
    ''' </summary>
    Private cRegclass As New ClsSSP

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Dim cUserControl As New clsUserControl

        ' Switches back to the control whose name comes from the UFBack setting; this handler
        ' touches no data.
        Call cUserControl.ControlEinblenden(My.Settings.UFBack)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim sConnStr As String = My.Settings.WebConStr
        Dim SQLDAConn As New SqlConnection(sConnStr)
        Dim cmd As SqlCommand = New SqlCommand
        Dim userGuid As Guid
        ' intDemoAnmeldung becomes 1 when the lookup finds no row; intDemoLogin holds the save
        ' result 0, 1 or 2.
        Dim intDemoAnmeldung As Byte = 0
        Dim intDemoLogin As Byte = 0

        Try
            btnOK.Cursor = Cursors.WaitCursor

            '###################################################################################
            'Abfrage, ob Testanmeldung noch vorhanden oder eine Sommerloch-Version existiert oder
            'die Testanmeldung neu eingerichtet werden muss. 
            '###################################################################################
            lblStatus.Text = ""
            lblStatus.Text = "Online-Datenabfrage wird durchgeführt. Bitte haben Sie etwas Geduld..."
            lblStatus.Refresh()
            ' testconnection runs here and again in the ElseIf whenever the first call does not
            ' return 1; a result other than 0 or 1 falls through, so the lookup still runs.
            If testconnection() = 1 Then 'Verbindung zum Server wurde hergestellt
                lblStatus.Text = "Verbindung zum ZalveLio-Server erfolgreich hergestellt..."
                lblStatus.Refresh()
            ElseIf testconnection() = 0 Then
                lblStatus.Text = "Verbindung zum ZalveLio-Server konnte nicht hergestellt werden." + vbNewLine +
                                 "Bitte versuchen Sie es nochmal!"
                lblStatus.Refresh()
                btnOK.Cursor = Cursors.Default

                Exit Sub
            End If

            cmd.CommandText = "dbo.spSSPLizenzenCheck"
            cmd.CommandType = CommandType.StoredProcedure
            ' Per the inline comment, Variant 0 selects the test-access check in the stored
            ' procedure.
            cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Variant", 0)) 'Testzugang
            cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@UserName", cRegclass.Testzugang))
            cmd.Connection = SQLDAConn
            lblStatus.Text = ""
            'Verbindung öffnen und SELECT Abfrage ausführen
            SQLDAConn.Open()
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            ' If several rows come back, userGuid keeps the UserID of the last one; with no rows
            ' it stays Guid.Empty.
            While reader.Read()
                userGuid = reader("UserID")
            End While
            ' HasRows is read after the loop and still tells whether the result set had any rows.
            If reader.HasRows = False Then
                lblStatus.Text = lblStatus.Text & vbNewLine & "Zugangsdaten konnten nicht verifiziert werden!"
                lblStatus.Refresh()
                intDemoAnmeldung = 1
            End If

            'Reader schließen
            reader.Close()
            btnOK.Cursor = Cursors.Default

            '#################################################################################################
            'Anmeldung als neuen DemoUser vorbereiten - Einen neuen Testuser anmelden                       'sp_SSP_C_SaveSSPRegistration,
            '#################################################################################################
            If intDemoAnmeldung = 1 Then
                lblStatus.Text = lblStatus.Text & vbNewLine & "Testzugang kann nicht eingerichtet werden!"

                ' Exit Try skips the save and start steps but still runs Finally, which closes the
                ' connection.
                Exit Try
            End If

            'Anmeldung als persönlicher Test-User mit eigenen User-Einstellungen 
            'und Login-Daten starten
            intDemoLogin = cRegclass.SSPReg_Save(userGuid, My.Forms.frmProgStart.FirstDBSave, cRegclass.Testzugang, "Demo", 0)
            ' Example: a return of 2 means the registration already existed; the status line says
            ' so and the program still starts, because the start step at the end is skipped only
            ' for 0.
            Select Case intDemoLogin
                Case 0 '- notwendige Registrierungsdaten konnten nicht in Tabellen gespeichert werden!
                    lblStatus.Text = "Notwendige Registrierungsdaten konnten nicht in Tabellen gespeichert werden!"
                    MessageBox.Show("Die Programmausführung wird beendet, da die notwendigen Sicherheitsfeatures nicht gespeichert werden konnten!",
                                    "Systemausführung",
                                     MessageBoxButtons.OK,
                                     MessageBoxIcon.Stop)
                    ' Calls the exit event after the stop message; Exit Try then skips the start
                    ' step, and Finally still closes the connection.
                    Event_Mangagement.EventExitApp(True)

                    Exit Try
                Case 1 '- Registrierungsdaten erfolgreich in den Tabellen gespeichert 
                    lblStatus.Text = "Registrierungsdaten erfolgreich in den Tabellen gespeichert!"
                Case 2 '- Registrierungsdaten existieren schon
                    lblStatus.Text = "Registrierungsdaten wurden bereits gespeichert!"
            End Select

            '################################################
            'Programm starten
            '################################################
            If intDemoLogin <> 0 Then
                My.Forms.frmProgStart.LoginSystem_Starten()
            End If
        Catch ex As Exception
            ' Any exception goes to Fehlerbehandlung with the current time, message, stack trace
            ' and Err.Number.
            Call Fehlerbehandlung(Now, ex.Message & "-" & ex.StackTrace & vbNewLine & Err.Number)
        Finally
            ' Runs on every path, including both early exits, so the connection opened for the
            ' lookup is released.
            SQLDAConn.Close()
        End Try
    End Sub

End Class
