' Stand-in for the compaction of the Microsoft Access database engine by JRO.JetEngine (Jet
' Replication Objects), CompactDatabase only: the file names are taken from the connection
' strings and the work is handed on to the DAO DBEngine stand-in (stubs/AccessDao). Compiled only
' into the projects that reference that stand-in.

Namespace Global.JRO

    ''' <summary>Stand-in for JRO.JetEngine: CompactDatabase(source, target connection strings).</summary>
    Friend Class JetEngine
        Public Sub CompactDatabase(SourceConnection As String, Destconnection As String)
            Call New Global.Microsoft.Office.Interop.Access.Dao.DBEngine().CompactDatabase(New Global.System.Data.OleDb.OleDbConnection(SourceConnection).DataSource,
                                                                                         New Global.System.Data.OleDb.OleDbConnection(Destconnection).DataSource)
        End Sub
    End Class

End Namespace
