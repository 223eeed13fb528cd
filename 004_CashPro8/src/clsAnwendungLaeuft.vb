Public Class clsAnwendungLaeuft

    ''' <summary>
    ''' True when a running process has a main window with exactly this title.
    ''' </summary>
    Public Function AnwendunginTaskManager(ByVal strTitel As String) As Boolean
        For Each p As Process In Process.GetProcesses()
            Try
                If p.MainWindowTitle = strTitel Then Return True
            Catch ex As Exception
                ' Prozess ist beendet oder nicht zugänglich
            End Try
        Next
        Return False
    End Function

End Class
