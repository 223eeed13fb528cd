''' <summary>
''' If an MSACCESS process is running, blocks the caller about one second while pumping messages,
''' after which the shared timer's tick sets exitFlag and clears TopMost on frmProgStart.
''' </summary>
Public Class ClsTimer
    Private Shared myTimer As New System.Windows.Forms.Timer()
    Private Shared exitFlag As Boolean = False

    Private Shared Sub TimerEventProcessor(ByVal myObject As Object, ByVal myEventArgs As EventArgs)
        Try
            myTimer.Stop()
            exitFlag = True
            My.Forms.frmProgStart.TopMost = False
        Catch ex As Exception
            Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub TimerStarten()
        ' Removing before adding keeps one handler on the shared timer across repeated calls.
        RemoveHandler myTimer.Tick, AddressOf TimerEventProcessor
        AddHandler myTimer.Tick, AddressOf TimerEventProcessor
        exitFlag = False
        Try
            myTimer.Interval = 1000
            myTimer.Start()
            ' A Forms timer ticks only through the message loop, so without DoEvents this loop
            ' never ends.
            While exitFlag = False
                Application.DoEvents()
            End While
        Catch ex As Exception
            Fehlerbehandlung(CStr(Now), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Public Sub AccessGestartet()
        For Each pp As Process In Process.GetProcesses
            ' UCase makes the match case-insensitive; one match is enough.
            If UCase(pp.ProcessName) = "MSACCESS" Then
                TimerStarten()
                Exit For
            End If
        Next
    End Sub

End Class
