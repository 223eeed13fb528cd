''' <summary>
''' Manual registration control: on load it shows the machine name and today's date. On OK it
''' compares the typed key with one built by ClsSSP from that date and its password. A match saves a
''' token and starts the login system; a mismatch shows an error and stops.
''' </summary>
Public Class uctl_ManuellMietReg

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim ClsSSP As New ClsSSP
        Dim Mietprogcheck As New cls_MietProgCheck

        Try
            If txtMietRegKey.Text = "" Then
                MessageBox.Show("Bitte geben Sie einen gültigen Lizenzschlüssel ein!", "Manuelle Registrierung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The expected key is built from today's date as dd.MM.yyyy, so a key matches only on
            ' the day it was made for.
            If ClsSSP.RegKey_Erzeugen(Format(DateTime.Now, "dd.MM.yyyy"), ClsSSP.VerschluesselungsPasswort) <> txtMietRegKey.Text Then
                MessageBox.Show("Fehlerhafte Eingabe des Registrierungskeys. Bitte versuchen Sie es erneut!", "Registrierungsinformationen", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Else
                ' The stored value joins the new token and its registration key with "+++" between
                ' them.
                Mietprogcheck.CheckToken_Save(frmProgStart.FirstDBSave, Mietprogcheck.cNewToken & "+++" & Mietprogcheck.fNewTokenRegKey)
                frmProgStart.LoginSystem_Starten()
            End If
        Catch ex As Exception
            Fehlerbehandlung(Now(), ex.Message & vbNewLine & "ErrNumber: " & Err.Number)
        End Try
    End Sub

    Private Sub uctl_ManuellMietReg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The date shown here is formatted the same way as the date the key is checked
            ' against.
            Me.lblManuellRegInfo.Text = System.Environment.MachineName & " - " & Format(DateTime.Now, "dd.MM.yyyy")

        Catch ex As Exception
            Fehlerbehandlung(Now(), ex.Message & vbNewLine & "ErrNumber: " & Err.Number)
        End Try
    End Sub

    Private Sub btnManuell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManuell.Click
        Event_Mangagement.EventExitApp(True)
    End Sub
End Class
