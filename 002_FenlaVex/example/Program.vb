''' <summary>
''' Does the host's part for FenlaVex: the till's Access front end is not here, so this program
''' calls the library's classes as the front end would and prints what came back.
''' Argument: a working folder (default: FenlaVexExample under the temp folder); it is laid anew.
''' </summary>
Module Program

    Sub Main(args As String())
        Console.OutputEncoding = Text.Encoding.UTF8
        Dim baseDir As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "FenlaVexExample"))
        If Directory.Exists(baseDir) Then Directory.Delete(baseDir, True)
        Directory.CreateDirectory(baseDir)
        Console.WriteLine("Arbeitsordner: " & baseDir)

        TseJobs.Run(baseDir)
        PrinterJobs.Run(baseDir)
        DbJobs.Run(baseDir)
        LogUpdateJobs.Run(baseDir)
    End Sub

End Module
