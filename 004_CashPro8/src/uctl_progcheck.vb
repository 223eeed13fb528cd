''' <summary>
''' Runs an online rental-license check when the user confirms, and offers quitting or switching to
''' manual registration otherwise. The OK handler first probes the server, then queries the rental
''' account; a passing check saves a token and continues to login, a failing one shows a message and
''' sets a system lock. A failed connection reveals the manual button, whose handler swaps the start
''' form's panel content for the manual registration control.
''' </summary>
Public Class uctl_progcheck

    ' Online-Lizenzprüfung starten
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim MProgCheck As New cls_MietProgCheck
        Dim ProgStartAccess As New clsProgStart
        Dim FLicNotOK As Byte = 0
        Dim SSPAccess As New ClsSSP

        Try
            ' Statusmeldung leeren
            lblStatus.Text = ""
            ' Feedback, dass Online-Check eingeleitet wird 
            lblStatus.Text = "Online-Datenabfrage wird durchgeführt. Bitte haben Sie etwas Geduld..."
            ' Refresh repaints the label now, before the blocking network calls that follow.
            lblStatus.Refresh()

            ' Internetverbindung prüfen
            If testconnection() = 1 Then
                lblStatus.Text = "Verbindung zum ZalveLio-Server erfolgreich hergestellt..."
                lblStatus.Refresh()
            ElseIf testconnection() = 0 Then
                'Verbindung mit dem Server fehlgeschlagen. Warnung bringen und raus
                lblStatus.Text = "Verbindung zum ZalveLio-Server konnte nicht hergestellt werden." & vbCrLf &
                                 "Bitte versuchen Sie es nochmal!"
                lblStatus.Refresh()
                ' Only a connection result of 0 reveals the manual route; any result other than 1
                ' or 0 falls through to the account check.
                btnManuell.Visible = True
                Exit Sub
            End If

            ' Datenbank  MietAccount abfragen, und ggf. notwendige Daten auslesen
            If MProgCheck.MietAccount_Check() = 1 Then
                ' The stored value joins the new token and its registry key with "+++" as
                ' separator.
                MProgCheck.CheckToken_Save(frmProgStart.FirstDBSave, MProgCheck.cNewToken & "+++" & MProgCheck.fNewTokenRegKey())
            Else
                ' Lizenz ungühltig
                FLicNotOK = 1
            End If

            ' The flag is 1 only when MietAccount_Check returned anything but 1.
            If FLicNotOK = 1 Then
                ' Lizenz ungültig
                lblStatus.Text = ""
                lblStatus.Text = lblStatus.Text & "Lizenzprüfung nicht erfolgreich!" & vbCrLf &
                         "Bitte setzen Sie sich mit ZalveLio in Verbindung!"
                lblStatus.Refresh()

                SSPAccess.AccessProg_Systemsperre_setzen()
            Else
                ' Manage Systemtable 
                ProgStartAccess.LoginSystem(frmProgStart.FLoginStarten())
            End If


        Catch ex As Exception
            ' Any exception from these steps is logged with the current time rather than rethrown.
            Fehlerbehandlung(Now, ex.Message & vbCrLf)
        End Try



    End Sub


    ' Programm komplett beenden
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Event_Mangagement.EventExitApp(True)
    End Sub

    ' UserControl der manuellen Mietnehmer-Registrierung zeigen
    Private Sub btnManuell_Click(sender As Object, e As EventArgs) Handles btnManuell.Click
        Try
            'ControlProgCheck ausblenden und durch UserControl manuelle Mieterregistrierung ersetzen
            frmProgStart.Panel1.Controls.Clear()
            frmProgStart.Panel1.Controls.Add(New uctl_ManuellMietReg)
            ' DoEvents lets pending messages run before the panel is shown.
            Application.DoEvents()
            frmProgStart.Panel1.Visible = True
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & Err.Number)
        End Try

    End Sub



End Class
