' Stand-in for System.Data.OleDb.OleDbCommand with the Microsoft Access database engine: the Jet SQL
' text is translated by JetSql and run by SQLite; the parameters bind by position.
Imports System.Data.Common
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private oConnection As OleDbConnection
        Private ReadOnly oParameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            oConnection = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None

        Public Shadows Property Connection As OleDbConnection
            Get
                Return oConnection
            End Get
            Set(value As OleDbConnection)
                oConnection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return oConnection
            End Get
            Set(value As DbConnection)
                oConnection = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return oParameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return oParameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction

        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        ''' <summary>The SQLite command for the text, or Nothing when a step did the work itself.</summary>
        Private Function Translate() As SqliteCommand
            If oConnection Is Nothing Then Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
            Dim c = oConnection.Sqlite
            Dim st As JetStatement
            Try
                st = JetSql.Translate(CommandText, oConnection)
                If st.Custom IsNot Nothing Then
                    st.Custom(c)
                    Return Nothing
                End If
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
            Dim cmd As New SqliteCommand(st.Sql, c)
            For i = 0 To st.ParamColumns.Count - 1
                If i >= oParameters.Count Then Throw New OleDbException("No value given for one or more required parameters.")
                cmd.Parameters.Add(New SqliteParameter("@p" & i, Bind(oParameters(i).Value, st.ParamColumns(i), c)))
            Next
            Return cmd
        End Function

        ''' <summary>The value as SQLite keeps it: dates as Access day numbers, True as -1, and text
        ''' given for a date column read as a date in the current culture, as Access does.</summary>
        Friend Shared Function Bind(v As Object, column As String, c As SqliteConnection) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            If TypeOf v Is DateTime Then Return CDate(v).ToOADate()
            If TypeOf v Is Boolean Then Return If(CBool(v), -1L, 0L)
            ' Decimal values reach SQLite as Double, so digits beyond a Double's precision are
            ' lost; Access's Currency and Decimal columns keep them.
            If TypeOf v Is Decimal Then Return Convert.ToDouble(v)
            If TypeOf v Is String AndAlso column IsNot Nothing AndAlso IsDate(v) AndAlso JetSchema.IsDateColumn(c, column) Then
                Return CDate(v).ToOADate()
            End If
            Return v
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Dim cmd = Translate()
            If cmd Is Nothing Then Return 0
            Using cmd
                Try
                    Return cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New OleDbException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using r = ExecuteReader()
                If r.Read() AndAlso r.FieldCount > 0 Then Return r.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim cmd = Translate()
            If cmd Is Nothing Then cmd = New SqliteCommand("SELECT 0 WHERE 0", oConnection.Sqlite)
            Try
                Return New OleDbDataReader(cmd.ExecuteReader(behavior), cmd)
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

    End Class
End Namespace
