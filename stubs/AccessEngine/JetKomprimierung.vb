' Stand-in for the compaction of the Microsoft Access database engine: JRO.JetEngine (Jet
' Replication Objects), CompactDatabase only; DAO's DBEngine is stubs/AccessDao. The database
' files are SQLite files: the compacted copy is written with SQLite's VACUUM INTO. As with
' Access, the target must not exist and the source must not be open (its lock file .ldb/.laccdb
' present).
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetKomprimierung

        Public Sub Komprimieren(sQuelle As String, sZiel As String)
            sQuelle = OleDbConnection.LocalPath(sQuelle)
            sZiel = OleDbConnection.LocalPath(sZiel)
            If Not File.Exists(sQuelle) Then Throw New FileNotFoundException("Die Datenbank '" & sQuelle & "' wurde nicht gefunden.", sQuelle)
            If File.Exists(sZiel) Then Throw New IOException("Die Datenbank '" & sZiel & "' ist bereits vorhanden.")
            If File.Exists(AccessSperrdatei.Sperrdatei(sQuelle)) Then Throw New IOException("Die Datei '" & sQuelle & "' wird bereits verwendet.")
            Using con As New SqliteConnection("Data Source=" & sQuelle)
                con.Open()
                Using cmd As New SqliteCommand("VACUUM INTO @Ziel", con)
                    cmd.Parameters.AddWithValue("@Ziel", Path.GetFullPath(sZiel))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Module

End Namespace

Namespace Global.JRO

    ''' <summary>Stand-in for JRO.JetEngine: CompactDatabase(source, target connection strings).</summary>
    Friend Class JetEngine
        Public Sub CompactDatabase(SourceConnection As String, Destconnection As String)
            Global.System.Data.OleDb.JetKomprimierung.Komprimieren(New Global.System.Data.OleDb.OleDbConnection(SourceConnection).DataSource,
                                                                  New Global.System.Data.OleDb.OleDbConnection(Destconnection).DataSource)
        End Sub
    End Class

End Namespace
