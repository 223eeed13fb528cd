''' <summary>
''' Offers the choice between demo and full registration inside frmProgStart.Panel1. On load it
''' disables the demo button when My.Settings.DemoStop is 1 and the full-version button when
''' ProgVersion is "TE". Each button clears the panel and adds a new uctl_Demo or uctl_RegVoll, then
''' calls Application.DoEvents so pending window messages are handled at once. The exit button calls
''' Event_Mangagement.EventExitApp(True).
''' </summary>
Public Class uctl_Reg

    Private Sub frmForm1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'demoversion deaktivieren
        If My.Settings.DemoStop = 1 Then
            btnDemo.Enabled = False

        End If

        'vollversion deaktivieren bei TE
        If My.Settings.ProgVersion = "TE" Then
            btnVollversion.Enabled = False

        End If


    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Event_Mangagement.EventExitApp(True)
    End Sub

    Private Sub btnDemo_Click(sender As Object, e As EventArgs) Handles btnDemo.Click

        frmProgStart.Panel1.Controls.Clear()

        Dim RegAblauf As New uctl_Demo

        frmProgStart.Panel1.Controls.Add(RegAblauf)
        Application.DoEvents()

    End Sub

    Private Sub btnVollversion_Click(sender As Object, e As EventArgs) Handles btnVollversion.Click

        frmProgStart.Panel1.Controls.Clear()

        Dim RegVoll As New uctl_RegVoll

        frmProgStart.Panel1.Controls.Add(RegVoll)
        Application.DoEvents()

    End Sub
End Class
