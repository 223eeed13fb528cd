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

    ''' <summary>Creates dbPath from the script of the same file name (e.g. DatLog.accdb.sql), replacing any
    ''' file there.</summary>
    Public Sub Anlegen(dbPath As String)
        If File.Exists(dbPath) Then File.Delete(dbPath)
        Ausfuehren(dbPath, File.ReadAllText(Path.Combine(Skripte, Path.GetFileName(dbPath) & ".sql")))
    End Sub

    ' Runs SQLite statements on a database file with sqlite3 (to set up the state a test needs).
    Public Sub Ausfuehren(dbPath As String, sql As String)
        Dim psi As New Diagnostics.ProcessStartInfo("sqlite3", "-bail """ & dbPath & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardError = True,
            .WorkingDirectory = Skripte}
        Using p = Diagnostics.Process.Start(psi)
            Dim bytes = New Text.UTF8Encoding(False).GetBytes(sql & ";" & vbLf)
            p.StandardInput.BaseStream.Write(bytes, 0, bytes.Length)
            p.StandardInput.Close()
            Dim err = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("sqlite3: " & err)
        End Using
    End Sub

    ''' <summary>The rows of a query as "a|b;c|d" (dates as yyyy-MM-dd HH:mm:ss, numbers invariant, Null empty).</summary>
    Public Function Abfrage(dbPath As String, sql As String) As String
        Using c As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbPath)
            c.Open()
            Dim zeilen As New List(Of String)
            Using r = New System.Data.OleDb.OleDbCommand(sql, c).ExecuteReader()
                While r.Read()
                    Dim werte As New List(Of String)
                    For i = 0 To r.FieldCount - 1
                        Dim v = r.GetValue(i)
                        werte.Add(If(IsDBNull(v), "", If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd HH:mm:ss"), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
                    Next
                    zeilen.Add(String.Join("|", werte))
                End While
            End Using
            Return String.Join(";", zeilen)
        End Using
    End Function

End Module
