' Stand-in for System.Data.OleDb.OleDbDataReader with the Microsoft Access database engine: reads
' the SQLite rows and gives the values in Access's types (dates from day numbers, Yes/No as
' Boolean, Currency as Decimal, Long as Integer), by the declared column types.
Imports System.Collections
Imports System.Data.Common
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Wraps a SqliteDataReader together with the SqliteCommand that made it, and Close disposes
    ''' that command. GetValue converts each value to the type GetFieldType settles for its column.
    ''' Every typed getter goes through GetValue except GetBytes and GetChars, which read SQLite's
    ''' raw value.
    ''' </summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly r As SqliteDataReader
        Private ReadOnly cmd As SqliteCommand
        Private types() As Type

        Friend Sub New(reader As SqliteDataReader, command As SqliteCommand)
            r = reader
            cmd = command
        End Sub

        ''' <summary>The Access type of column i: by its declared type, else by the value SQLite has.</summary>
        Public Overrides Function GetFieldType(i As Integer) As Type
            If types Is Nothing Then ReDim types(r.FieldCount - 1)
            If types(i) Is Nothing Then
                Dim t = JetSchema.ClrType(r.GetDataTypeName(i))
                If t Is Nothing Then
                    ' A column with no Access type declared takes the type of the value SQLite
                    ' holds on the first call, and that type is cached for the rest of the read,
                    ' so it can change from query to query. The real OleDbDataReader takes column
                    ' types from the table's definition.
                    t = r.GetFieldType(i)
                    If t Is GetType(Long) Then t = GetType(Integer)
                End If
                types(i) = t
            End If
            Return types(i)
        End Function

        Public Overrides Function GetValue(i As Integer) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            Dim t = GetFieldType(i)
            If t Is GetType(DateTime) Then
                Try
                    Return DateTime.FromOADate(r.GetDouble(i))
                Catch ex As InvalidCastException
                    Dim s = r.GetString(i)
                    If IsDate(s) Then Return CDate(s)
                    Return s
                End Try
            End If
            Dim v As Object
            Try
                v = r.GetValue(i)
            Catch ex As FormatException
                v = r.GetString(i)
            End Try
            If v.GetType() Is t Then Return v
            Try
                If t Is GetType(Boolean) Then Return Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0
                ' A Long outside Integer's range, and any value that fails to convert, comes back
                ' unconverted, so GetValue can give a type other than the one GetFieldType
                ' reports; in the real reader, values match the reported field type.
                If t Is GetType(Integer) AndAlso TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then Return v
                Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return v
            End Try
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n = Math.Min(values.Length, FieldCount)
            For i = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Default Public Overrides ReadOnly Property Item(i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetOrdinal(name As String) As Integer
            For i = 0 To r.FieldCount - 1
                If String.Equals(r.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        ''' <summary>SQLite's schema table, with the DataType column giving Access's types.</summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Dim st = r.GetSchemaTable()
            If st Is Nothing Then Return Nothing
            For Each row As DataRow In st.Rows
                Dim i = CInt(row("ColumnOrdinal"))
                If i < r.FieldCount Then row("DataType") = GetFieldType(i)
            Next
            Return st
        End Function

        Public Overrides Function Read() As Boolean
            Try
                Return r.Read()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public Overrides Sub Close()
            r.Close()
            cmd.Dispose()
        End Sub

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function

        Public Overrides Function GetName(i As Integer) As String
            Return r.GetName(i)
        End Function

        Public Overrides Function GetDataTypeName(i As Integer) As String
            Return r.GetDataTypeName(i)
        End Function

        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return r.IsDBNull(i)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return CBool(GetValue(i))
        End Function

        Public Overrides Function GetByte(i As Integer) As Byte
            Return CByte(GetValue(i))
        End Function

        Public Overrides Function GetBytes(i As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return r.GetBytes(i, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(i As Integer) As Char
            Return CChar(GetValue(i))
        End Function

        Public Overrides Function GetChars(i As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return r.GetChars(i, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(i As Integer) As DateTime
            Return CDate(GetValue(i))
        End Function

        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return CDec(GetValue(i))
        End Function

        Public Overrides Function GetDouble(i As Integer) As Double
            Return CDbl(GetValue(i))
        End Function

        Public Overrides Function GetFloat(i As Integer) As Single
            Return CSng(GetValue(i))
        End Function

        Public Overrides Function GetGuid(i As Integer) As Guid
            Return New Guid(CStr(GetValue(i)))
        End Function

        Public Overrides Function GetInt16(i As Integer) As Short
            Return CShort(GetValue(i))
        End Function

        Public Overrides Function GetInt32(i As Integer) As Integer
            Return CInt(GetValue(i))
        End Function

        Public Overrides Function GetInt64(i As Integer) As Long
            Return CLng(GetValue(i))
        End Function

        Public Overrides Function GetString(i As Integer) As String
            Return CStr(GetValue(i))
        End Function

    End Class
End Namespace
