' Stand-in for the Microsoft Access runtime (MSACCESS.EXE): it opens no database, it only writes
' the command line it was started with (time and arguments, one line per start) to
' MSACCESS_Aufrufe.txt beside itself.
Module modMSAccess

    Sub Main()
        Dim sLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MSACCESS_Aufrufe.txt")
        Dim sArgs As String() = Environment.GetCommandLineArgs()
        Dim sZeile As String = String.Join(" ", sArgs.Skip(1).Select(Function(a) If(a.Contains(" "), """" & a & """", a)))
        File.AppendAllText(sLog, DateTime.Now.ToString("s") & vbTab & sZeile & Environment.NewLine)
        Console.WriteLine(sZeile)
    End Sub

End Module
