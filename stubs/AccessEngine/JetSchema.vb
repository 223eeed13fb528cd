' Stand-in for the Microsoft Access database engine's schema rowsets (OLE DB Tables, Indexes,
' Referential_Constraints, with the OLE DB column names) and for the table changes SQLite lacks
' (adding a constraint, changing a column), which are done by rebuilding the table.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetSchema

        ''' <summary>The rows of sql; werte bind to @p0, @p1, ...</summary>
        Private Function Query(c As SqliteConnection, sql As String, ParamArray werte As Object()) As DataTable
            Dim dt As New DataTable
            Using cmd As New SqliteCommand(sql, c)
                For i = 0 To werte.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, werte(i))
                Next
                Using r = cmd.ExecuteReader()
                    For i = 0 To r.FieldCount - 1
                        dt.Columns.Add(r.GetName(i), GetType(Object))
                    Next
                    While r.Read()
                        Dim vals(r.FieldCount - 1) As Object
                        For i = 0 To r.FieldCount - 1
                            vals(i) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                        Next
                        dt.Rows.Add(vals)
                    End While
                End Using
            End Using
            Return dt
        End Function

        Private Function Quote(name As String) As String
            Return "[" & name & "]"
        End Function

        Public Function TableNames(c As SqliteConnection) As List(Of String)
            Dim l As New List(Of String)
            For Each r As DataRow In Query(c, "SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' ORDER BY name").Rows
                l.Add(CStr(r(0)))
            Next
            Return l
        End Function

        Private Function Restriction(restrictions As Object(), i As Integer) As String
            If restrictions Is Nothing OrElse restrictions.Length <= i OrElse restrictions(i) Is Nothing Then Return Nothing
            Return CStr(restrictions(i))
        End Function

        Private Function Matches(value As String, restriction As String) As Boolean
            Return restriction Is Nothing OrElse String.Equals(value, restriction, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function NewTable(name As String, ParamArray cols() As String) As DataTable
            Dim dt As New DataTable(name)
            For Each col In cols
                dt.Columns.Add(col)
            Next
            Return dt
        End Function

        ''' <summary>The rowsets with the columns the code reads; only the Indexes rowset is restricted (by table).</summary>
        Public Function GetSchema(c As SqliteConnection, schema As Guid, restrictions As Object()) As DataTable
            If schema = OleDbSchemaGuid.Tables Then Return Tables(c)
            If schema = OleDbSchemaGuid.Indexes Then Return Indexes(c, restrictions)
            ' No restrictions are passed on, so every foreign key of every table is returned. The
            ' Access provider can filter this rowset by constraint name.
            If schema = OleDbSchemaGuid.Referential_Constraints Then Return ReferentialConstraints(c)
            ' This stub has only these three rowsets and throws for any other GUID. The OLE DB
            ' provider of Access serves many more, Columns among them.
            Throw New OleDbException("The schema rowset " & schema.ToString() & " is not supported.")
        End Function

        Private Function Tables(c As SqliteConnection) As DataTable
            Dim dt = NewTable("Tables", "TABLE_NAME", "TABLE_TYPE")
            For Each t In TableNames(c)
                ' Every table is listed with TABLE_TYPE TABLE and any restrictions are ignored.
                ' The Access provider also lists system tables as SYSTEM TABLE and stored queries
                ' as VIEW, and it honours the restrictions.
                dt.Rows.Add(t, "TABLE")
            Next
            Return dt
        End Function

        ''' <summary>One row per index column, the primary key as index "PrimaryKey". Restrictions:
        ''' catalog, schema, INDEX_NAME, TYPE, TABLE_NAME (only TABLE_NAME is used).</summary>
        Private Function Indexes(c As SqliteConnection, restrictions As Object()) As DataTable
            Dim dt = NewTable("Indexes", "TABLE_NAME", "INDEX_NAME", "COLUMN_NAME")
            For Each t In TableNames(c)
                If Not Matches(t, Restriction(restrictions, 4)) Then Continue For
                For Each col As DataRow In Query(c, "PRAGMA table_info(" & Quote(t) & ")").Rows
                    If CLng(col("pk")) > 0 Then dt.Rows.Add(t, "PrimaryKey", CStr(col("name")))
                Next
                For Each ix As DataRow In Query(c, "PRAGMA index_list(" & Quote(t) & ")").Rows
                    If CStr(ix("origin")) = "pk" Then Continue For
                    Dim name = CStr(ix("name"))
                    If name.StartsWith(t & "_", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(t.Length + 1)
                    Dim cols = Query(c, "PRAGMA index_info(" & Quote(CStr(ix("name"))) & ")")
                    If name.StartsWith("sqlite_autoindex") AndAlso cols.Rows.Count > 0 Then name = CStr(cols.Rows(0)("name"))
                    For Each ic As DataRow In cols.Rows
                        dt.Rows.Add(t, name, CStr(ic("name")))
                    Next
                Next
            Next
            Return dt
        End Function

        ''' <summary>The names of the foreign keys, from the table SQL (else as Access names a relationship).</summary>
        Private Function ForeignKeys(c As SqliteConnection) As List(Of String)
            Dim l As New List(Of String)
            For Each t In TableNames(c)
                Dim sql = CStr(Query(c, "SELECT sql FROM sqlite_master WHERE type='table' AND name=@p0", t).Rows(0)(0))
                Dim named = Regex.Matches(sql, "CONSTRAINT\s+[\[""]?([^\]""\s]+)[\]""]?\s+FOREIGN\s+KEY\s*\(\s*[\[""]?([^\]"",\s)]+)", RegexOptions.IgnoreCase)
                Dim seen As New HashSet(Of Long)
                For Each fk As DataRow In Query(c, "PRAGMA foreign_key_list(" & Quote(t) & ")").Rows
                    If Not seen.Add(CLng(fk("id"))) Then Continue For
                    Dim name = CStr(fk("table")) & t
                    For Each m As Match In named
                        If m.Groups(2).Value.Equals(CStr(fk("from")), StringComparison.OrdinalIgnoreCase) Then name = m.Groups(1).Value
                    Next
                    l.Add(name)
                Next
            Next
            Return l
        End Function

        Private Function ReferentialConstraints(c As SqliteConnection) As DataTable
            Dim dt = NewTable("Referential_Constraints", "CONSTRAINT_NAME")
            For Each name In ForeignKeys(c)
                dt.Rows.Add(name)
            Next
            Return dt
        End Function

        ''' <summary>Rebuilds a table from its CREATE TABLE text changed by alter, keeping the rows of the
        ''' columns both versions have and the indexes whose columns remain.</summary>
        Public Sub RebuildTable(c As SqliteConnection, table As String, alter As Func(Of String, String))
            Dim rows = Query(c, "SELECT sql FROM sqlite_master WHERE type='table' AND name=@p0", table)
            If rows.Rows.Count = 0 Then Throw New OleDbException("The Microsoft Access database engine cannot find the input table or query '" & table & "'.")
            Dim create = alter(CStr(rows.Rows(0)(0)))
            Dim tmp = table & "__neu"
            create = Regex.Replace(create, "^\s*CREATE\s+TABLE\s+(\[[^\]]+\]|""[^""]+""|\S+)", "CREATE TABLE " & Quote(tmp), RegexOptions.IgnoreCase)
            Dim indexSql As New List(Of String)
            For Each r As DataRow In Query(c, "SELECT sql FROM sqlite_master WHERE type='index' AND tbl_name=@p0 AND sql IS NOT NULL", table).Rows
                indexSql.Add(CStr(r(0)))
            Next
            Exec(c, "PRAGMA foreign_keys=OFF")
            Try
                Exec(c, "BEGIN")
                Try
                    Exec(c, create)
                    Dim newCols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    For Each r As DataRow In Query(c, "PRAGMA table_info(" & Quote(tmp) & ")").Rows
                        newCols.Add(CStr(r("name")))
                    Next
                    Dim common As New List(Of String)
                    For Each r As DataRow In Query(c, "PRAGMA table_info(" & Quote(table) & ")").Rows
                        If newCols.Contains(CStr(r("name"))) Then common.Add(Quote(CStr(r("name"))))
                    Next
                    Dim cols = String.Join(", ", common)
                    Exec(c, "INSERT INTO " & Quote(tmp) & " (" & cols & ") SELECT " & cols & " FROM " & Quote(table))
                    Exec(c, "DROP TABLE " & Quote(table))
                    Exec(c, "ALTER TABLE " & Quote(tmp) & " RENAME TO " & Quote(table))
                    For Each s In indexSql
                        Try
                            Exec(c, s)
                        Catch ex As SqliteException
                        End Try
                    Next
                    Exec(c, "COMMIT")
                Catch
                    Exec(c, "ROLLBACK")
                    Throw
                End Try
            Finally
                Exec(c, "PRAGMA foreign_keys=ON")
            End Try
        End Sub

        ''' <summary>The .NET type Access gives for a declared column type (Nothing for an expression).</summary>
        Public Function ClrType(declared As String) As Type
            Dim t = Regex.Replace(If(declared, ""), "\(.*$", "").Trim().ToUpperInvariant()
            Select Case t
                Case "" : Return Nothing
                Case "DATETIME" : Return GetType(DateTime)
                Case "CURRENCY" : Return GetType(Decimal)
                Case "BIT" : Return GetType(Boolean)
                Case "TINYINT", "BYTE" : Return GetType(Byte)
                Case "SMALLINT" : Return GetType(Short)
                Case "INTEGER" : Return GetType(Integer)
                Case "DOUBLE" : Return GetType(Double)
                ' Any other declared type gives String here, so LONG, COUNTER, REAL or DECIMAL
                ' columns come out as text. The Access engine gives these columns numeric types.
                Case Else : Return GetType(String)
            End Select
        End Function

        ''' <summary>True if a table of the main database has a date column of this name.</summary>
        Public Function IsDateColumn(c As SqliteConnection, column As String) As Boolean
            For Each t In TableNames(c)
                For Each col As DataRow In Query(c, "PRAGMA table_info(" & Quote(t) & ")").Rows
                    If String.Equals(CStr(col("name")), column, StringComparison.OrdinalIgnoreCase) AndAlso
                        ClrType(If(col("type"), "").ToString()) Is GetType(DateTime) Then Return True
                Next
            Next
            Return False
        End Function

        Public Sub Exec(c As SqliteConnection, sql As String)
            Using cmd As New SqliteCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Module
End Namespace
