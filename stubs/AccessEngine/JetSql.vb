' Stand-in for the Jet/ACE SQL dialect of the Microsoft Access database engine: translates the
' statements the project writes into SQLite's dialect, as a list of small named rewrite steps.
' A step gets the statement with string literals and [bracketed names] masked (see Mask), so it
' may use plain regular expressions. Add a step with one line in Steps and one small function.
Imports System.Collections.Generic
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    ''' <summary>One statement on its way from Jet to SQLite.</summary>
    Friend Class JetStatement
        Public Sql As String
        ''' <summary>Masked literals, without quotes ('' doubled as in SQLite).</summary>
        Public Literals As New List(Of String)
        ''' <summary>Masked bracket contents, without brackets.</summary>
        Public Names As New List(Of String)
        ''' <summary>For each placeholder in order: the column it is compared with or written to.</summary>
        Public ParamColumns As New List(Of String)
        ''' <summary>Set by a step for a statement SQLite lacks: it is done by this instead.</summary>
        Public Custom As Action(Of Mono.Data.Sqlite.SqliteConnection)
        Public Owner As OleDbConnection

        Public Function Name(token As String) As String
            Dim m = Regex.Match(token, "^\x02(\d+)\x02$")
            If m.Success Then Return Names(CInt(m.Groups(1).Value))
            Return token
        End Function
        ''' <summary>The unmasked text of a piece of the masked statement.</summary>
        Public Function Plain(masked As String) As String
            Dim s = Regex.Replace(masked, "\x02(\d+)\x02", Function(m) "[" & Names(CInt(m.Groups(1).Value)) & "]")
            Return Regex.Replace(s, "\x01(\d+)\x01", Function(m) "'" & Literals(CInt(m.Groups(1).Value)) & "'")
        End Function
    End Class

    Friend Module JetSql

        Public Delegate Function RewriteStep(sql As String, st As JetStatement) As String

        ' Masked tokens: \x01n\x01 is literal n, \x02n\x02 is bracketed name n.
        Public Const NameTok As String = "(?:\x02\d+\x02|[A-Za-z_äöüÄÖÜß][\wäöüÄÖÜß]*)"
        Public Const ColRef As String = "(?:" & NameTok & "(?:[.!]" & NameTok & ")?)"

        ''' <summary>The rewrite steps, run in this order on the masked statement.</summary>
        Public ReadOnly Steps As New List(Of KeyValuePair(Of String, RewriteStep)) From {
            Pair("Bang to dot ([t]![c])", AddressOf BangToDot),
            Pair("Like pattern * and ?", AddressOf LikePattern),
            Pair("#date# literals", AddressOf DateLiterals),
            Pair("Placeholders by position", AddressOf Placeholders),
            Pair("True/False", AddressOf TrueFalse),
            Pair("Text compared ignoring case", AddressOf TextCompareNoCase),
            Pair("Format patterns as VBA reads them", AddressOf FormatPatterns),
            Pair("VBA functions", AddressOf VbaFunctions),
            Pair("Dates joined into text", AddressOf DateConcatenation),
            Pair("& concatenation", AddressOf Concatenation),
            Pair("@@IDENTITY", AddressOf Identity),
            Pair("DELETE * / DELETE with a field list", AddressOf DeleteFields),
            Pair("TOP n", AddressOf TopN),
            Pair("UPDATE t SET t.c", AddressOf UpdateQualifiedSet),
            Pair("Cross-database [path].table", AddressOf PathTable),
            Pair("IN 'path'", AddressOf InPath),
            Pair("INSERT INTO t (columns) IN 'path'", AddressOf InsertInPath),
            Pair("UPDATE over joined tables", AddressOf UpdateJoin),
            Pair("INSERT INTO t SELECT by column name", AddressOf InsertByName),
            Pair("SELECT ... INTO with the source types", AddressOf SelectIntoTyped),
            Pair("CREATE INDEX names per table", AddressOf IndexNames),
            Pair("DDL types", AddressOf DdlTypes),
            Pair("ADD without COLUMN", AddressOf AddColumn),
            Pair("ADD CONSTRAINT (rebuild)", AddressOf AddConstraint),
            Pair("ALTER COLUMN (rebuild)", AddressOf AlterColumn),
            Pair("DROP CONSTRAINT", AddressOf DropConstraint),
            Pair("ADD COLUMN with a key (rebuild)", AddressOf AddKeyColumn)
        }

        Private Function Pair(name As String, f As RewriteStep) As KeyValuePair(Of String, RewriteStep)
            Return New KeyValuePair(Of String, RewriteStep)(name, f)
        End Function

        Public Function Translate(jetSql As String, owner As OleDbConnection) As JetStatement
            Dim st As New JetStatement With {.Owner = owner}
            Dim s = Mask(jetSql, st)
            For Each stp In Steps
                s = stp.Value(s, st)
            Next
            st.Sql = st.Plain(s)
            Return st
        End Function

        ''' <summary>Replaces '..' and ".." literals and [..] names by tokens.</summary>
        Private Function Mask(sql As String, st As JetStatement) As String
            Dim sb As New Text.StringBuilder
            Dim i = 0
            While i < sql.Length
                Dim c = sql(i)
                If c = "'"c OrElse c = """"c Then
                    Dim lit As New Text.StringBuilder
                    i += 1
                    While i < sql.Length
                        If sql(i) = c Then
                            If i + 1 < sql.Length AndAlso sql(i + 1) = c Then
                                lit.Append(c) : i += 2 : Continue While
                            End If
                            Exit While
                        End If
                        lit.Append(sql(i)) : i += 1
                    End While
                    i += 1
                    st.Literals.Add(lit.ToString().Replace("'", "''"))
                    sb.Append(ChrW(1)).Append(st.Literals.Count - 1).Append(ChrW(1))
                ElseIf c = "["c Then
                    Dim e = sql.IndexOf("]"c, i)
                    If e < 0 Then e = sql.Length
                    st.Names.Add(sql.Substring(i + 1, Math.Max(0, e - i - 1)))
                    sb.Append(ChrW(2)).Append(st.Names.Count - 1).Append(ChrW(2))
                    i = e + 1
                Else
                    sb.Append(c) : i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        Private Function IsDdl(s As String) As Boolean
            Return Regex.IsMatch(s, "^\s*(CREATE|ALTER)\s", RegexOptions.IgnoreCase)
        End Function

        Private Function BangToDot(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "(" & NameTok & ")!(" & NameTok & ")", "$1.$2")
        End Function

        ''' <summary>
        ''' Only * and ? in a literal that directly follows Like become % and _. Access also reads #
        ''' as any digit and [list] as a set of characters, and it takes % and _ as plain
        ''' characters. SQLite's LIKE reads [ and # as plain characters and % and _ as wildcards. A
        ''' pattern passed as a parameter is left as it is.
        ''' </summary>
        Private Function LikePattern(s As String, st As JetStatement) As String
            For Each m As Match In Regex.Matches(s, "\bLike\s+\x01(\d+)\x01", RegexOptions.IgnoreCase)
                Dim n = CInt(m.Groups(1).Value)
                st.Literals(n) = st.Literals(n).Replace("*", "%").Replace("?", "_")
            Next
            Return s
        End Function

        ''' <summary>Dates are kept as Access day numbers (OLE Automation dates) in REAL columns.</summary>
        Private Function DateLiterals(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "#([^#\r\n]+)#", Function(m) JetDate(DateTime.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)))
        End Function

        Public Function JetDate(d As DateTime) As String
            Return d.ToOADate().ToString("R", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>@name and ? become @p0, @p1, ...; the parameters bind by position, one to each ?
        ''' and one to each distinct @name (a name used twice is one parameter, as in Access).</summary>
        Private Function Placeholders(s As String, st As JetStatement) As String
            Dim insertCols As String() = Nothing
            Dim im = Regex.Match(s, "^\s*INSERT\s+INTO\s+\S+(?:\s+IN\s+\x01\d+\x01)?\s*\(([^)]*)\)\s*VALUES\s*\(", RegexOptions.IgnoreCase)
            If im.Success Then insertCols = im.Groups(1).Value.Split(","c)
            Dim names As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim n = 0
            Return Regex.Replace(s, "@[\w@]+|\?", Function(m)
                                                      If m.Value.StartsWith("@@") Then Return m.Value
                                                      Dim col As String = Nothing
                                                      If insertCols IsNot Nothing AndAlso m.Index > im.Length Then
                                                          If n < insertCols.Length Then col = insertCols(n)
                                                      Else
                                                          Dim b = Regex.Match(s.Substring(0, m.Index), "(" & ColRef & ")\)*\s*(?:=|<>|<=|>=|<|>)\s*\(*$")
                                                          If b.Success Then col = b.Groups(1).Value
                                                      End If
                                                      n += 1
                                                      If col IsNot Nothing Then col = st.Name(Regex.Replace(col.Trim(), "^.*[.!]", ""))
                                                      Dim i As Integer
                                                      If m.Value = "?" OrElse Not names.TryGetValue(m.Value, i) Then
                                                          i = st.ParamColumns.Count
                                                          st.ParamColumns.Add(col)
                                                          If m.Value <> "?" Then names(m.Value) = i
                                                      End If
                                                      Return "@p" & i
                                                  End Function)
        End Function

        Private Function TrueFalse(s As String, st As JetStatement) As String
            s = Regex.Replace(s, "\bTrue\b", "-1", RegexOptions.IgnoreCase)
            Return Regex.Replace(s, "\bFalse\b", "0", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>a & b & c as jet_concat(a, b, c): Jet's & takes a Null operand as empty text.</summary>
        Private Function Concatenation(s As String, st As JetStatement) As String
            Dim operand = "(\w+\s*\((?>[^()]+|\((?<d>)|\)(?<-d>))*(?(d)(?!))\)|" & ColRef & "|\x01\d+\x01|@p\d+|[\d.]+)"
            s = Regex.Replace(s, operand & "(?:\s*&\s*" & operand & ")+",
                              Function(m) "jet_concat(" & m.Groups(1).Value & String.Concat(From c As Capture In m.Groups(2).Captures Select ", " & c.Value) & ")")
            Return s.Replace("&", "||")
        End Function

        ''' <summary>VBA functions inside SQL run as the jet_ functions in JetFunctions.vb.</summary>
        Public ReadOnly VbaFunctionNames As New List(Of String) From {
            "Now", "Format", "Left", "Right", "InStr", "CDate", "IsDate", "IIf", "DateSerial", "DateAdd"}

        Private Function VbaFunctions(s As String, st As JetStatement) As String
            Dim names = String.Join("|", VbaFunctionNames)
            ' Only the ten names in VbaFunctionNames are mapped to jet_ functions. Any other VBA
            ' function that Access would evaluate goes to SQLite under its own name.
            Return Regex.Replace(s, "(?<![\w.])(" & names & ")\s*\(", Function(m) "jet_" & m.Groups(1).Value.ToLowerInvariant() & "(", RegexOptions.IgnoreCase)
        End Function

        Private Function Identity(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "@@IDENTITY", "last_insert_rowid()", RegexOptions.IgnoreCase)
        End Function

        Private Function TopN(s As String, st As JetStatement) As String
            ' Access's TOP n also returns the rows that tie with the nth row under ORDER BY, but
            ' LIMIT n stops at exactly n rows. Only the first SELECT TOP in the statement is
            ' rewritten, and its LIMIT is appended at the very end. So a TOP in a subquery limits
            ' the outer statement here.
            Dim m = Regex.Match(s, "\bSELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If Not m.Success Then Return s
            s = s.Remove(m.Index, m.Length).Insert(m.Index, "SELECT ")
            Return Regex.Replace(s, "\s*;?\s*$", "") & " LIMIT " & m.Groups(1).Value
        End Function

        ''' <summary>A one-table UPDATE may name its columns as t.c; SQLite takes plain c.</summary>
        Private Function UpdateQualifiedSet(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*UPDATE\s+(" & NameTok & ")\s+SET\s", RegexOptions.IgnoreCase)
            If Not m.Success Then Return s
            Dim t = Regex.Escape(m.Groups(1).Value)
            Dim tn = Regex.Escape(st.Name(m.Groups(1).Value))
            Return m.Value & Regex.Replace(s.Substring(m.Length), "(?<![\w\x02])(?:" & t & "|" & tn & "|\x02\d+\x02)\.(?=" & NameTok & ")",
                                           Function(x) If(st.Name(x.Value.TrimEnd("."c)).Equals(st.Name(m.Groups(1).Value), StringComparison.OrdinalIgnoreCase), "", x.Value),
                                           RegexOptions.IgnoreCase)
        End Function

        Private Function IsDbPath(p As String) As Boolean
            Return p.Contains("\") OrElse p.Contains("/") OrElse Regex.IsMatch(p, "\.(mdb|accdb)$", RegexOptions.IgnoreCase)
        End Function

        Private Function PathTable(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "\x02(\d+)\x02\.", Function(m)
                                                          Dim p = st.Names(CInt(m.Groups(1).Value))
                                                          If Not IsDbPath(p) Then Return m.Value
                                                          Return st.Owner.AliasFor(p) & "."
                                                      End Function)
        End Function

        Private Function InPath(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "(" & NameTok & ")\s+IN\s+\x01(\d+)\x01", Function(m)
                                                                                 Dim p = st.Literals(CInt(m.Groups(2).Value)).Replace("''", "'")
                                                                                 If Not IsDbPath(p) Then Return m.Value
                                                                                 Return st.Owner.AliasFor(p) & "." & m.Groups(1).Value
                                                                             End Function, RegexOptions.IgnoreCase)
        End Function

        ''' <summary>Access scopes index names to their table, SQLite to the database: the SQLite name
        ''' is table_name, and the schema rowsets give back the Access name.</summary>
        Private Function IndexNames(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "^(\s*CREATE\s+(?:UNIQUE\s+)?INDEX\s+)(" & NameTok & ")(\s+ON\s+)(" & NameTok & ")",
                                 Function(m) m.Groups(1).Value & "[" & st.Name(m.Groups(4).Value) & "_" & st.Name(m.Groups(2).Value) & "]" & m.Groups(3).Value & m.Groups(4).Value,
                                 RegexOptions.IgnoreCase)
        End Function

        ''' <summary>Access column types to the SQLite declared types the readers map back.</summary>
        Public ReadOnly DdlTypeMap As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("Counter(?:\s*\(\s*\d+\s*,\s*\d+\s*\))?(?:\s+CONSTRAINT\s+" & NameTok & ")?(?:\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT"),
            New KeyValuePair(Of String, String)("YesNo", "BIT"),
            New KeyValuePair(Of String, String)("Memo", "LONGTEXT"),
            New KeyValuePair(Of String, String)("Byte", "TINYINT"),
            New KeyValuePair(Of String, String)("Int|Long", "INTEGER"),
            New KeyValuePair(Of String, String)("Date", "DATETIME")
        }

        Private Function DdlTypes(s As String, st As JetStatement) As String
            If Not IsDdl(s) Then Return s
            s = Regex.Replace(s, "\s+WITH\s+COMPRESSION\b", "", RegexOptions.IgnoreCase)
            For Each t In DdlTypeMap
                s = Regex.Replace(s, "(?<=" & NameTok & "\s+)(?:" & t.Key & ")\b(?!\s*\()", t.Value, RegexOptions.IgnoreCase)
            Next
            Return s
        End Function

        Private Function AddColumn(s As String, st As JetStatement) As String
            Return Regex.Replace(s, "^(\s*ALTER\s+TABLE\s+" & NameTok & "\s+ADD)\s+(?!COLUMN\b|CONSTRAINT\b)", "$1 COLUMN ", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>SQLite cannot add a constraint to a table: the table is rebuilt with it.</summary>
        Private Function AddConstraint(s As String, st As JetStatement) As String
            Dim m = Regex.Match(s, "^\s*ALTER\s+TABLE\s+(" & NameTok & ")\s+ADD\s+(CONSTRAINT\s+.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Return s
            Dim table = st.Name(m.Groups(1).Value)
            Dim clause = st.Plain(m.Groups(2).Value)
            st.Custom = Sub(c) JetSchema.RebuildTable(c, table, Function(create) create.Substring(0, create.LastIndexOf(")"c)) & ", " & clause & ")")
            Return "SELECT 0"
        End Function

    End Module
End Namespace
