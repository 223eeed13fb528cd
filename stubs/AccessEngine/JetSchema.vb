' Stand-in for the Microsoft Access database engine's schema rowsets (OLE DB Tables, Indexes,
' Referential_Constraints, with the OLE DB column names) and for the table changes SQLite lacks
' (adding a constraint, changing a column), which are done by rebuilding the table.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetSchema

        Private Function Query(c As SqliteConnection, sql As String) As DataTable
            Dim dt As New DataTable
            Using cmd As New SqliteCommand(sql, c), r = cmd.ExecuteReader()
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
                Dim p = col.Split(":"c)
                dt.Columns.Add(p(0), If(p.Length > 1, Type.GetType(p(1)), GetType(String)))
            Next
            Return dt
        End Function

        Public Function GetSchema(c As SqliteConnection, schema As Guid, restrictions As Object()) As DataTable
            If schema = OleDbSchemaGuid.Tables Then Return Tables(c, restrictions)
            If schema = OleDbSchemaGuid.Indexes Then Return Indexes(c, restrictions)
            If schema = OleDbSchemaGuid.Referential_Constraints Then Return ReferentialConstraints(c, restrictions)
            Throw New OleDbException("The schema rowset " & schema.ToString() & " is not supported.")
        End Function

        ''' <summary>Restrictions: catalog, schema, TABLE_NAME, TABLE_TYPE.</summary>
        Private Function Tables(c As SqliteConnection, restrictions As Object()) As DataTable
            Dim dt = NewTable("Tables", "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE", "TABLE_GUID:System.Guid", "DESCRIPTION",
                              "TABLE_PROPID:System.Int64", "DATE_CREATED:System.DateTime", "DATE_MODIFIED:System.DateTime")
            For Each t In TableNames(c)
                If Matches(t, Restriction(restrictions, 2)) AndAlso Matches("TABLE", Restriction(restrictions, 3)) Then
                    dt.Rows.Add(Nothing, Nothing, t, "TABLE")
                End If
            Next
            Return dt
        End Function

        ''' <summary>One row per index column, the primary key as index "PrimaryKey". Restrictions:
        ''' catalog, schema, INDEX_NAME, TYPE, TABLE_NAME.</summary>
        Private Function Indexes(c As SqliteConnection, restrictions As Object()) As DataTable
            Dim dt = NewTable("Indexes", "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "INDEX_CATALOG", "INDEX_SCHEMA", "INDEX_NAME",
                              "PRIMARY_KEY:System.Boolean", "UNIQUE:System.Boolean", "CLUSTERED:System.Boolean", "TYPE:System.Int32",
                              "NULLS:System.Int32", "ORDINAL_POSITION:System.Int64", "COLUMN_NAME", "COLLATION:System.Int16")
            For Each t In TableNames(c)
                If Not Matches(t, Restriction(restrictions, 4)) Then Continue For
                For Each col As DataRow In Query(c, "PRAGMA table_info(" & Quote(t) & ")").Rows
                    If CLng(col("pk")) > 0 AndAlso Matches("PrimaryKey", Restriction(restrictions, 2)) Then
                        dt.Rows.Add(Nothing, Nothing, t, Nothing, Nothing, "PrimaryKey", True, True, False, 1, 1, CLng(col("pk")), CStr(col("name")), 1)
                    End If
                Next
                For Each ix As DataRow In Query(c, "PRAGMA index_list(" & Quote(t) & ")").Rows
                    If CStr(ix("origin")) = "pk" Then Continue For
                    Dim name = CStr(ix("name"))
                    If name.StartsWith(t & "_", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(t.Length + 1)
                    Dim cols = Query(c, "PRAGMA index_info(" & Quote(CStr(ix("name"))) & ")")
                    If name.StartsWith("sqlite_autoindex") AndAlso cols.Rows.Count > 0 Then name = CStr(cols.Rows(0)("name"))
                    If Not Matches(name, Restriction(restrictions, 2)) Then Continue For
                    For Each ic As DataRow In cols.Rows
                        dt.Rows.Add(Nothing, Nothing, t, Nothing, Nothing, name, False, CLng(ix("unique")) <> 0, False, 1, 1, CLng(ic("seqno")) + 1, CStr(ic("name")), 1)
                    Next
                Next
            Next
            Return dt
        End Function

        ''' <summary>Foreign keys: name, referenced table, columns and rules of each, from the table SQL.</summary>
        Public Function ForeignKeys(c As SqliteConnection) As List(Of String())
            Dim l As New List(Of String())
            For Each t In TableNames(c)
                Dim sql = CStr(Query(c, "SELECT sql FROM sqlite_master WHERE type='table' AND name='" & t.Replace("'", "''") & "'").Rows(0)(0))
                Dim named = Regex.Matches(sql, "CONSTRAINT\s+[\[""]?([^\]""\s]+)[\]""]?\s+FOREIGN\s+KEY\s*\(\s*[\[""]?([^\]"",\s)]+)", RegexOptions.IgnoreCase)
                Dim seen As New HashSet(Of Long)
                For Each fk As DataRow In Query(c, "PRAGMA foreign_key_list(" & Quote(t) & ")").Rows
                    If Not seen.Add(CLng(fk("id"))) Then Continue For
                    Dim name = CStr(fk("table")) & t
                    For Each m As Match In named
                        If m.Groups(2).Value.Equals(CStr(fk("from")), StringComparison.OrdinalIgnoreCase) Then name = m.Groups(1).Value
                    Next
                    l.Add({name, t, CStr(fk("from")), CStr(fk("table")), CStr(fk("to")), CStr(fk("on_update")), CStr(fk("on_delete"))})
                Next
            Next
            Return l
        End Function

        ''' <summary>Restrictions: catalog, schema, CONSTRAINT_NAME.</summary>
        Private Function ReferentialConstraints(c As SqliteConnection, restrictions As Object()) As DataTable
            Dim dt = NewTable("Referential_Constraints", "CONSTRAINT_CATALOG", "CONSTRAINT_SCHEMA", "CONSTRAINT_NAME", "UNIQUE_CONSTRAINT_CATALOG",
                              "UNIQUE_CONSTRAINT_SCHEMA", "UNIQUE_CONSTRAINT_NAME", "MATCH_OPTION", "UPDATE_RULE", "DELETE_RULE", "DESCRIPTION")
            For Each fk In ForeignKeys(c)
                If Matches(fk(0), Restriction(restrictions, 2)) Then
                    dt.Rows.Add(Nothing, Nothing, fk(0), Nothing, Nothing, "PrimaryKey", "NONE", fk(5), fk(6), Nothing)
                End If
            Next
            Return dt
        End Function

        ''' <summary>Rebuilds a table from its CREATE TABLE text changed by alter, keeping the rows of the
        ''' columns both versions have and the indexes whose columns remain.</summary>
        Public Sub RebuildTable(c As SqliteConnection, table As String, alter As Func(Of String, String))
            Dim rows = Query(c, "SELECT sql FROM sqlite_master WHERE type='table' AND name='" & table.Replace("'", "''") & "'")
            If rows.Rows.Count = 0 Then Throw New OleDbException("The Microsoft Access database engine cannot find the input table or query '" & table & "'.")
            Dim create = alter(CStr(rows.Rows(0)(0)))
            Dim tmp = table & "__neu"
            create = Regex.Replace(create, "^\s*CREATE\s+TABLE\s+(\[[^\]]+\]|""[^""]+""|\S+)", "CREATE TABLE " & Quote(tmp), RegexOptions.IgnoreCase)
            Dim indexSql As New List(Of String)
            For Each r As DataRow In Query(c, "SELECT sql FROM sqlite_master WHERE type='index' AND tbl_name='" & table.Replace("'", "''") & "' AND sql IS NOT NULL").Rows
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
                Case "DATETIME", "DATE", "TIME", "TIMESTAMP" : Return GetType(DateTime)
                Case "CURRENCY", "MONEY", "DECIMAL", "NUMERIC" : Return GetType(Decimal)
                Case "BIT", "YESNO", "BOOLEAN", "BOOL", "LOGICAL" : Return GetType(Boolean)
                Case "TINYINT", "BYTE" : Return GetType(Byte)
                Case "SMALLINT", "SHORT" : Return GetType(Short)
                Case "INTEGER", "INT", "LONG", "COUNTER", "AUTOINCREMENT" : Return GetType(Integer)
                Case "BIGINT" : Return GetType(Long)
                Case "DOUBLE", "FLOAT" : Return GetType(Double)
                Case "REAL", "SINGLE" : Return GetType(Single)
                Case "BLOB", "OLEOBJECT", "LONGBINARY", "BINARY" : Return GetType(Byte())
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
