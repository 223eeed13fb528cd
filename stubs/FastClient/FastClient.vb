' Stand-in for FastClient.exe, the remote-support client (a host program not here). A plain
' program: it records each start (time and command line) in FastClient.log beside itself, then ends.
Imports System.IO

Module FastClient

    Sub Main(args As String())
        Dim sLog As String = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "FastClient.log")
        File.AppendAllText(sLog, Now.ToString() & " FastClient gestartet: " & String.Join(" ", args) & Environment.NewLine)
    End Sub

End Module
