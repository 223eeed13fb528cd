''' <summary>
''' Dialog form whose one handler closes it when btnSchliessen is clicked.
''' </summary>
Public Class frmFehlermeldung

    Private Sub btnSchliessen_Click(sender As Object, e As EventArgs) Handles btnSchliessen.Click
        Me.Close()
    End Sub

End Class
