' Makes the database files the tests open from the shipped schema scripts
' (004_CashPro8/src/Datenbanken/<file name>.sql), with sqlite3 as the build does.
Public Module TestDatenbanken

    Public ReadOnly Property Skripte As String
        Get
            Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While d IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(d.FullName, "004_CashPro8"))
                d = d.Parent
            End While
            Return Path.Combine(d.FullName, "004_CashPro8", "src", "Datenbanken")
        End Get
    End Property

    ''' <summary>Creates dbPath from the script of the same file name (e.g. DatLog.accdb.sql), or from the
    ''' script named by skript, replacing any file there.</summary>
    Public Sub Anlegen(dbPath As String, Optional skript As String = Nothing)
        If File.Exists(dbPath) Then File.Delete(dbPath)
        Dim psi As New Diagnostics.ProcessStartInfo("sqlite3", "-bail """ & dbPath & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardError = True,
            .WorkingDirectory = Skripte}
        Using p = Diagnostics.Process.Start(psi)
            p.StandardInput.Write(File.ReadAllText(Path.Combine(Skripte, If(skript, Path.GetFileName(dbPath)) & ".sql")))
            p.StandardInput.Close()
            Dim err = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("sqlite3: " & err)
        End Using
    End Sub

End Module
