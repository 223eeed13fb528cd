' Stand-in for DAO's DBEngine (assembly Microsoft.Office.Interop.Access.Dao), CompactDatabase only.
' The database files are SQLite files (see stubs/AccessEngine): the compacted copy is written with
' SQLite's VACUUM INTO. The source must exist and must not be open (its lock file .laccdb/.ldb
' present), the target must not exist; a refusal is a COMException, as DAO's errors reach .NET
' code. A password in the last argument (";pwd=...") is accepted, as the engine stand-in accepts
' Jet passwords.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Public Class DBEngine

    Public Sub CompactDatabase(SrcName As String, DstName As String, Optional DstLocale As Object = Nothing, Optional Options As Object = Nothing, Optional Password As Object = Nothing)
        If Path.DirectorySeparatorChar = "/"c Then
            SrcName = SrcName.Replace("\"c, "/"c)
            DstName = DstName.Replace("\"c, "/"c)
        End If
        If Not File.Exists(SrcName) Then Throw New COMException("Die Datenbank '" & SrcName & "' wurde nicht gefunden.")
        If File.Exists(DstName) Then Throw New COMException("Die Datenbank '" & DstName & "' ist bereits vorhanden.")
        If File.Exists(Path.ChangeExtension(SrcName, If(Path.GetExtension(SrcName).ToLowerInvariant() = ".accdb", ".laccdb", ".ldb"))) Then
            Throw New COMException("Die Datei '" & SrcName & "' wird bereits verwendet.")
        End If
        Using con As New SqliteConnection("Data Source=" & SrcName)
            con.Open()
            Using cmd As New SqliteCommand("VACUUM INTO @Ziel", con)
                cmd.Parameters.AddWithValue("@Ziel", Path.GetFullPath(DstName))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
