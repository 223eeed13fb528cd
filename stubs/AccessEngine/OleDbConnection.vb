' Stand-in for System.Data.OleDb.OleDbConnection with the Microsoft Access database engine (ACE/Jet
' OLE DB provider): opens the .mdb/.accdb file, which here is a SQLite file, through Mono.Data.Sqlite.
' The provider and the Jet password option are accepted; SQLite keeps no password, so it is not enforced.
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Owns one SQLite connection from Open to Close, which commands and schema queries reach
    ''' through Sqlite. It also remembers the other database files attached to that connection and
    ''' forgets them on Close.
    ''' </summary>
    Public Class OleDbConnection
        Inherits DbConnection

        Private sConnectionString As String = ""
        Private oSqlite As SqliteConnection
        Private ReadOnly attached As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            sConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return sConnectionString
            End Get
            Set(value As String)
                sConnectionString = If(value, "")
            End Set
        End Property

        ''' <summary>The file named by Data Source, with Windows separators made local.</summary>
        Public Overrides ReadOnly Property DataSource As String
            Get
                Dim m = Regex.Match(sConnectionString, "(?:^|;)\s*Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
                Return If(m.Success, LocalPath(m.Groups(1).Value.Trim()), "")
            End Get
        End Property

        Friend Shared Function LocalPath(p As String) As String
            If Path.DirectorySeparatorChar = "/"c Then p = p.Replace("\"c, "/"c)
            Return p.Replace("//", "/")
        End Function

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' This value is fixed and is given even while the connection is closed; the real property
        ''' reports the provider's version and throws on a closed connection.
        ''' </summary>
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return "12.0"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If oSqlite Is Nothing Then Return ConnectionState.Closed
                Return oSqlite.State
            End Get
        End Property

        Friend ReadOnly Property Sqlite As SqliteConnection
            Get
                If oSqlite Is Nothing Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
                Return oSqlite
            End Get
        End Property

        Public Overrides Sub Open()
            If oSqlite IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Dim file = DataSource
            If Not IO.File.Exists(file) Then Throw New OleDbException("Could not find file '" & file & "'.")
            JetFunctions.Register()
            Dim c As New SqliteConnection("Data Source=" & file & ";Version=3;Pooling=False")
            c.Open()
            JetSchema.Exec(c, "PRAGMA foreign_keys=ON")
            JetSchema.Exec(c, "PRAGMA busy_timeout=10000")
            oSqlite = c
            AccessSperrdatei.Belegen(file)
        End Sub

        Public Overrides Sub Close()
            If oSqlite Is Nothing Then Return
            oSqlite.Close()
            oSqlite.Dispose()
            oSqlite = Nothing
            attached.Clear()
            AccessSperrdatei.Freigeben(DataSource)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Transactions are refused here, while the real OleDbConnection begins them on an Access
        ''' database.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Return JetSchema.GetSchema(Sqlite, schema, restrictions)
        End Function

        ''' <summary>The alias another database file is attached under (path.table and IN 'path').</summary>
        Friend Function AliasFor(file As String) As String
            file = LocalPath(file)
            Dim a As String = Nothing
            If Not attached.TryGetValue(file, a) Then
                If Not IO.File.Exists(file) Then Throw New OleDbException("Could not find file '" & file & "'.")
                a = "db" & (attached.Count + 1)
                Using cmd As New SqliteCommand("ATTACH DATABASE @Datei AS " & a, Sqlite)
                    cmd.Parameters.AddWithValue("@Datei", file)
                    cmd.ExecuteNonQuery()
                End Using
                attached(file) = a
            End If
            Return a
        End Function

    End Class
End Namespace
