Public Class frmUpdate

    Dim cUpdate As New ClsUpdate

    Private WithEvents cCheckEventUctl As clsSystemCheckEvent

    ''' <summary>
    ''' Event für Meldungen
    ''' </summary>
    ''' <param name="eInhalt">Meldungstext</param>
    ''' <remarks></remarks>
    Private Sub EventMeldung_(ByVal eInhalt As String) Handles cCheckEventUctl.Event_Meldung
        Try
            lblStatus.Text = eInhalt
        Catch ex As Exception
            Call Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Event für einschalten des Updatebutton
    ''' </summary>
    ''' <param name="eButton">Status toggle button</param>
    ''' <remarks></remarks>
    Private Sub EventButtonEnable_(ByVal eButton As Boolean) Handles cCheckEventUctl.Event_ButtonEnable
        Try
            ' Toggle der Button wird aktiviert
            If eButton Then
                btnOKUpdate.Enabled = True
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Event für das Programm fortsetzen
    ''' </summary>
    ''' <param name="eButton">Booleanwert</param>
    ''' <remarks>Sub steuert das Programm am Ende</remarks>
    Private Sub EventCashProFortsetzen_(ByVal eButton As Boolean) Handles cCheckEventUctl.Event_CashProFortsetzen
        Try
            ' Toggle der Button wird aktiviert
            If eButton Then
                btnOKUpdate.Enabled = True
                btnOKUpdate.Text = "OK"
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub frmUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            cCheckEventUctl = Event_Mangagement()

            Me.Show()
            Application.DoEvents()
            cUpdate.FWebUpdate(My.Forms.frmProgStart.FirstDBSave)


        Catch ex As Exception
            Call Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Button OK klicken um eine Aktualisierung zu erzeugen
    ''' </summary>
    ''' <param name="sender">OK-Buttom</param>
    ''' <param name="e">OK-Buttom</param>
    ''' <remarks></remarks>
    Private Sub btnOKUpdate_Click(sender As Object, e As EventArgs) Handles btnOKUpdate.Click
        Try
            btnOKUpdate.Enabled = False
            If btnOKUpdate.Text = "OK" Then
                cUpdate.FUpdateDate_Refresh(0)
                Me.Close()
            Else
                If cUpdate.FDownloadFile(My.Settings.UpdateKassenID) Then
                    ' für eine Datumsaktualisierung
                    cUpdate.FUpdateDate_Refresh(0)
                    Event_Mangagement().EventExitApp(True)
                    Me.Close()
                Else
                    Me.Close()
                End If

            End If
        Catch ex As Exception
            btnOKUpdate.Enabled = True
            Call Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            btnCancel.Enabled = False
            Me.Close()

            'Button deaktiviert
            If btnOKUpdate.Enabled = False Then
                Dim cUpdate As New ClsUpdate
                ' für eine Datumsaktualisierung
                cUpdate.FUpdateDate_Refresh(1)
            End If

        Catch ex As Exception
            btnCancel.Enabled = True
            Call Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

End Class
