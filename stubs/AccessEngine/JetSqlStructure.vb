' Stand-in for more of the Jet/ACE SQL dialect of the Microsoft Access database engine: the rewrite
' steps (listed in JetSql.Steps) for multi-table UPDATE, ALTER COLUMN, SELECT ... INTO with the source
' column types, INSERT ... IN 'path' after a column list, VBA Format patterns, text comparisons
' that ignore case, and dates joined into text with &.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetSqlStructure

        Private Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        ''' <summary>Splits at commas outside parentheses.</summary>
        Private Function SplitTop(s As String) As List(Of String)
            Dim l As New List(Of String)
            Dim depth = 0, start = 0
            For i = 0 To s.Length - 1
                If s(i) = "("c Then depth += 1
                If s(i) = ")"c Then depth -= 1
                If s(i) = ","c AndAlso depth = 0 Then l.Add(s.Substring(start, i - start)) : start = i + 1
            Next
            l.Add(s.Substring(start))
            Return l
        End Function

        ''' <summary>UPDATE over joined tables: INNER JOINs become SQLite's UPDATE ... FROM, a LEFT JOIN
        ''' picks the target's rows by rowid. The target is the table the SET columns belong to.</summary>
        Public Function UpdateJoin(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*UPDATE\s+(.*?\bJOIN\b.*?)\s+SET\s+(.*?)(?:\s+WHERE\s+(.*?))?\s*;?\s*$", Opt)
            If Not m.Success Then Return s
            Dim parts = Regex.Split(m.Groups(1).Value, "\s+(INNER|LEFT)\s+JOIN\s+", RegexOptions.IgnoreCase)
            Dim refs As New List(Of String), aliases As New List(Of String), conds As New List(Of String)
            Dim outer = False
            For i = 0 To parts.Length - 1 Step 2
                Dim p = parts(i).Trim().TrimStart("("c).Trim()
                If i > 0 AndAlso parts(i - 1).Equals("LEFT", StringComparison.OrdinalIgnoreCase) Then outer = True
                Dim onM = Regex.Match(p, "\s+ON\s+", RegexOptions.IgnoreCase)
                If onM.Success Then
                    Dim c = p.Substring(onM.Index + onM.Length).Trim()
                    While c.EndsWith(")") AndAlso c.Count(Function(x) x = ")"c) > c.Count(Function(x) x = "("c)
                        c = c.Substring(0, c.Length - 1).TrimEnd()
                    End While
                    conds.Add("(" & c & ")")
                    p = p.Substring(0, onM.Index).Trim()
                End If
                Dim r = Regex.Match(p, "^(\S+)(?:\s+(?:AS\s+)?(\S+))?$", RegexOptions.IgnoreCase)
                refs.Add(p)
                aliases.Add(If(r.Groups(2).Success, r.Groups(2).Value, Regex.Replace(r.Groups(1).Value, "^.*\.", "")))
            Next
            Dim sets = SplitTop(m.Groups(2).Value)
            Dim q = Regex.Match(sets(0), "^\s*(" & JetSql.NameTok & ")\.")
            Dim target = 0
            If q.Success Then target = Math.Max(0, aliases.FindIndex(Function(a) st.Name(a).Equals(st.Name(q.Groups(1).Value), StringComparison.OrdinalIgnoreCase)))
            Dim assigns = String.Join(", ", sets.Select(Function(x) Regex.Replace(x.Trim(), "^" & JetSql.NameTok & "\.", "")))
            Dim where = If(m.Groups(3).Success, m.Groups(3).Value, Nothing)
            If outer Then
                Return "UPDATE " & refs(target) & " SET " & assigns & " WHERE rowid IN (SELECT " & aliases(target) & ".rowid FROM " & m.Groups(1).Value &
                    If(where Is Nothing, "", " WHERE " & where) & ")"
            End If
            Dim others = refs.Where(Function(x, i) i <> target)
            If where IsNot Nothing Then conds.Add("(" & where & ")")
            Return "UPDATE " & refs(target) & " SET " & assigns & " FROM " & String.Join(", ", others) & " WHERE " & String.Join(" AND ", conds)
        End Function

        ''' <summary>ALTER TABLE t ALTER COLUMN c type [CONSTRAINT n PRIMARY KEY]: the table is rebuilt with
        ''' the new column type; COUNTER(1,1) starts the AutoNumber anew after the highest number kept.</summary>
        Public Function AlterColumn(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*ALTER\s+TABLE\s+(" & JetSql.NameTok & ")\s+ALTER\s+COLUMN\s+(" & JetSql.NameTok & ")\s+(.*?)\s*;?\s*$", Opt)
            If Not m.Success Then Return s
            Dim table = st.Name(m.Groups(1).Value), col = st.Name(m.Groups(2).Value)
            Dim def = Regex.Replace(st.Plain(m.Groups(3).Value), "CONSTRAINT\s+\S+\s+", "", RegexOptions.IgnoreCase)
            If Regex.IsMatch(def, "^(INTEGER PRIMARY KEY AUTOINCREMENT|COUNTER)", RegexOptions.IgnoreCase) Then
                st.Custom = Sub(c)
                                Using cmd As New SqliteCommand("DELETE FROM sqlite_sequence WHERE name = @t", c)
                                    cmd.Parameters.AddWithValue("@t", table)
                                    Try : cmd.ExecuteNonQuery() : Catch ex As SqliteException : End Try
                                End Using
                            End Sub
                Return "SELECT 0"
            End If
            st.Custom = Sub(c) JetSchema.RebuildTable(c, table, Function(create) Regex.Replace(create,
                "(?<=[(,]\s*)(?:\[" & Regex.Escape(col) & "\]|""" & Regex.Escape(col) & """|" & Regex.Escape(col) & "\b)\s[^,]*?(?=\s*,|\s*\)\s*$)",
                "[" & col & "] " & def, RegexOptions.IgnoreCase))
            Return "SELECT 0"
        End Function

        ''' <summary>ALTER TABLE t DROP CONSTRAINT n: an index n is dropped; otherwise the table is rebuilt
        ''' without the constraint n (PrimaryKey: without its primary key).</summary>
        Public Function DropConstraint(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*ALTER\s+TABLE\s+(" & JetSql.NameTok & ")\s+DROP\s+CONSTRAINT\s+(" & JetSql.NameTok & ")\s*;?\s*$", Opt)
            If Not m.Success Then Return s
            Dim table = st.Name(m.Groups(1).Value), name = st.Name(m.Groups(2).Value)
            st.Custom = Sub(c)
                            Using cmd As New SqliteCommand("SELECT count(*) FROM sqlite_master WHERE type = 'index' AND name = @n", c)
                                cmd.Parameters.AddWithValue("@n", table & "_" & name)
                                If CLng(cmd.ExecuteScalar()) > 0 Then JetSchema.Exec(c, "DROP INDEX [" & table & "_" & name & "]") : Return
                            End Using
                            Dim named = ",\s*CONSTRAINT\s+[\[""]?" & Regex.Escape(name) & "[\]""]?\s+(?:[^,()]|\([^)]*\))*"
                            JetSchema.RebuildTable(c, table, Function(create)
                                                                 If Regex.IsMatch(create, named, RegexOptions.IgnoreCase) Then Return Regex.Replace(create, named, "", RegexOptions.IgnoreCase)
                                                                 Return Regex.Replace(create, "\s+PRIMARY\s+KEY(\s+AUTOINCREMENT)?(?=\s*[,)])|,\s*PRIMARY\s+KEY\s*\([^)]*\)", "", RegexOptions.IgnoreCase)
                                                             End Function)
                        End Sub
            Return "SELECT 0"
        End Function

        ''' <summary>ALTER TABLE t ADD COLUMN c ... PRIMARY KEY: SQLite cannot add a key column, so the table
        ''' is rebuilt with it; an AutoNumber numbers the rows kept.</summary>
        Public Function AddKeyColumn(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*ALTER\s+TABLE\s+(" & JetSql.NameTok & ")\s+ADD\s+COLUMN\s+(.*\bPRIMARY\s+KEY\b.*?)\s*;?\s*$", Opt)
            If Not m.Success Then Return s
            Dim table = st.Name(m.Groups(1).Value)
            Dim def = Regex.Replace(st.Plain(m.Groups(2).Value), "CONSTRAINT\s+\S+\s+(?=PRIMARY)", "", RegexOptions.IgnoreCase)
            st.Custom = Sub(c) JetSchema.RebuildTable(c, table, Function(create) create.Substring(0, create.LastIndexOf(")"c)) & ", " & def & ")")
            Return "SELECT 0"
        End Function

        ''' <summary>Names and declared types of a query's columns. The query is run once first, so that a table
        ''' another connection changed is read anew.</summary>
        Private Function ResultColumns(sql As String, c As SqliteConnection) As List(Of KeyValuePair(Of String, String))
            JetSchema.Exec(c, "SELECT 0 FROM (" & sql & ") LIMIT 0")
            Dim l As New List(Of KeyValuePair(Of String, String))
            Using cmd As New SqliteCommand(sql, c), r = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                For i = 0 To r.FieldCount - 1
                    l.Add(New KeyValuePair(Of String, String)(r.GetName(i), If(r.GetDataTypeName(i), "")))
                Next
            End Using
            Return l
        End Function

        ''' <summary>DELETE *, t.* or a field list: Access deletes whole rows, over joined tables those of the
        ''' table named with .* in the list.</summary>
        Public Function DeleteFields(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*DELETE\s+(.+?)\s+FROM\s+(.*?)(?:\s+WHERE\s+(.*?))?\s*;?\s*$", Opt)
            If Not m.Success Then Return s
            Dim where = If(m.Groups(3).Success, " WHERE " & m.Groups(3).Value, "")
            If Not m.Groups(2).Value.ToUpperInvariant().Contains("JOIN") Then Return "DELETE FROM " & m.Groups(2).Value & where
            Dim t = Regex.Match(m.Groups(1).Value, "(" & JetSql.NameTok & ")\.\*\s*$").Groups(1).Value
            Dim r = Regex.Match(m.Groups(2).Value, "(\S+)\s+(?:AS\s+)?" & Regex.Escape(t) & "\b(?!\.)", RegexOptions.IgnoreCase)
            Dim table = If(r.Success AndAlso Not Regex.IsMatch(r.Groups(1).Value, "^(JOIN|FROM|\()$", RegexOptions.IgnoreCase), r.Groups(1).Value.TrimStart("("c), t)
            Return "DELETE FROM " & table & " WHERE rowid IN (SELECT " & t & ".rowid FROM " & m.Groups(2).Value & where & ")"
        End Function

        ''' <summary>INSERT INTO t SELECT ... without a column list: Access fills the columns of the same names.</summary>
        Public Function InsertByName(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*INSERT\s+INTO\s+(\S+)\s+(SELECT\s.*?)\s*;?\s*$", Opt)
            If Not m.Success Then Return s
            Dim cols = ResultColumns(st.Plain(m.Groups(2).Value), st.Owner.Sqlite).Select(Function(x) "[" & x.Key & "]")
            Return "INSERT INTO " & m.Groups(1).Value & " (" & String.Join(", ", cols) & ") " & m.Groups(2).Value
        End Function

        ''' <summary>SELECT ... INTO t: Access gives t the types of the source columns (SQLite's CREATE TABLE AS
        ''' does not), and reports the rows copied.</summary>
        Public Function SelectIntoTyped(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*SELECT\s+(.*?)\s+INTO\s+(\S+)\s+FROM\s(.*?)\s*;?\s*$", Opt)
            If Not m.Success Then Return s
            Dim sel = "SELECT " & m.Groups(1).Value & " FROM " & m.Groups(3).Value
            Dim cols = ResultColumns(st.Plain(sel), st.Owner.Sqlite).Select(Function(x) "[" & x.Key & "] " & x.Value)
            ' The table is made here, so that the statement run reports just the rows copied.
            JetSchema.Exec(st.Owner.Sqlite, "CREATE TABLE " & st.Plain(m.Groups(2).Value) & " (" & String.Join(", ", cols) & ")")
            Return "INSERT INTO " & m.Groups(2).Value & " " & sel
        End Function

        ''' <summary>INSERT INTO t (columns) IN 'path' SELECT ...: t in the other database file.</summary>
        Public Function InsertInPath(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "^(\s*INSERT\s+INTO\s+)(" & JetSql.NameTok & ")(\s*\([^)]*\))\s+IN\s+\x01(\d+)\x01",
                                 Function(m) m.Groups(1).Value & st.Owner.AliasFor(st.Literals(CInt(m.Groups(4).Value)).Replace("''", "'")) & "." & m.Groups(2).Value & m.Groups(3).Value,
                                 RegexOptions.IgnoreCase)
        End Function

        ''' <summary>Format patterns as VBA reads them: m is the month (minutes only after h), n the minutes.</summary>
        Public Function FormatPatterns(s As String, st As JetStatement) As String
            For Each m As Match In Regex.Matches(s, "\bFormat\s*\([^,]*,\s*\x01(\d+)\x01", RegexOptions.IgnoreCase)
                Dim n = CInt(m.Groups(1).Value)
                st.Literals(n) = Regex.Replace(Regex.Replace(st.Literals(n), "(?<!h\W?)m+", Function(x) x.Value.ToUpperInvariant()), "n", "m")
            Next
            Return s
        End Function

        ''' <summary>Access compares text ignoring case.</summary>
        Public Function TextCompareNoCase(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "(?:=|<>)\s*\x01\d+\x01", "$0 COLLATE NOCASE")
        End Function

        ''' <summary>A date joined into text with &amp; is written as Access writes a date, and text set into
        ''' a date column is read as a date.</summary>
        Public Function DateConcatenation(s As String, st As JetStatement) As String
            If Not s.Contains("&") Then Return s
            Dim c = st.Owner.Sqlite
            Dim operand = "(?:jet_(?:dateserial|dateadd|cdate|now)\((?:[^()]|\((?:[^()]|\([^()]*\))*\))*\)|" & JetSql.ColRef & "(?![\w\x02(]))"
            s = Regex.Replace(s, "(?<=&\s*)" & operand & "|" & operand & "(?=\s*&)",
                              Function(x) If(x.Value.StartsWith("jet_", StringComparison.OrdinalIgnoreCase) OrElse
                                             JetSchema.IsDateColumn(c, st.Name(Regex.Replace(x.Value, "^.*[.!]", ""))), "jet_datetext(" & x.Value & ")", x.Value), RegexOptions.IgnoreCase)
            Return Regex.Replace(s, "^(\s*UPDATE\s+\S+\s+SET\s+)(" & JetSql.NameTok & ")\s*=\s*(.*?)(\s+WHERE\s.*)?$",
                                 Function(x) If(JetSchema.IsDateColumn(c, st.Name(x.Groups(2).Value)), x.Groups(1).Value & x.Groups(2).Value & " = jet_cdate(" & x.Groups(3).Value & ")" & x.Groups(4).Value, x.Value), Opt)
        End Function

    End Module

    ''' <summary>A date as Access writes it into text: the date, the time, or both.</summary>
    <SqliteFunction(Name:="jet_datetext", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetDateText : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If JetFunctions.IsNull(args(0)) Then Return DBNull.Value
            Dim d = JetFunctions.ToDate(args(0))
            If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString("d")
            If d.Date = New DateTime(1899, 12, 30) Then Return d.ToString("T")
            Return d.ToString("d") & " " & d.ToString("T")
        End Function
    End Class

End Namespace
