''' <summary>
''' Shows the days left until My.Settings.RegAblaufdatum and lets the user continue or register. On
''' load, DateDiff counts days from today to that date; an expiry date of tomorrow gives 1 and "1
''' Tag ab!". Below 15 days the label turns orange, and below 8 days indian red. At 0 or less the
''' text becomes "ist abgelaufen!", VollStop is set to 1, OK is disabled and
''' ClsSSP.AccessProg_Systemsperre_setzen runs. OK calls frmProgStart.LoginSystem_Starten.
''' Registering swaps Panel1 to a uctl_RegVoll and sets DemoStop to 1, which makes uctl_Reg disable
''' its demo button. Errors go to modFehlerbehandlung.Fehlerbehandlung.
''' </summary>
Public Class uctl_RegAblauf

    Private Sub btnManuell_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        frmProgStart.LoginSystem_Starten()

    End Sub


    Private Sub frmForm1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim RestTage As Long
        Dim classSSP As New ClsSSP
        Try

            RestTage = DateDiff(DateInterval.Day, Now.Date, My.Settings.RegAblaufdatum)

            If RestTage = 1 Then
                lblRestTage.Text = RestTage & " Tag ab!"
            Else
                lblRestTage.Text = RestTage & " Tagen ab!"
            End If

            If RestTage <= 0 Then
                lblRestTage.Text = "ist abgelaufen!"
                My.Settings.VollStop = 1
                btnOK.Enabled = False

                'SSP
                classSSP.AccessProg_Systemsperre_setzen()


            End If

            ' ActiveCaption, Orange, IndianRed 
            If RestTage < 15 Then
                lblRestTage.ForeColor = System.Drawing.Color.Orange
            End If
            If RestTage < 8 Then
                lblRestTage.ForeColor = System.Drawing.Color.IndianRed
            End If

            'registrieren deaktivieren bei TE
            If My.Settings.ProgVersion = "TE" Then
                btnRegistrieren.Enabled = False

            End If

        Catch ex As Exception
            modFehlerbehandlung.Fehlerbehandlung(Now, ex.Message & "-" & ex.StackTrace & vbCrLf & vbCrLf)
        End Try

    End Sub

    Private Sub btnRegistrieren_Click(sender As Object, e As EventArgs) Handles btnRegistrieren.Click
        Try

            frmProgStart.Panel1.Controls.Clear()

            Dim RegVoll As New uctl_RegVoll

            frmProgStart.Panel1.Controls.Add(RegVoll)
            Application.DoEvents()

            frmProgStart.Panel1.Visible = True

            My.Settings.DemoStop = 1

        Catch ex As Exception
            modFehlerbehandlung.Fehlerbehandlung(Now, ex.Message & "-" & ex.StackTrace & vbCrLf & vbCrLf)
        End Try

    End Sub

End Class
