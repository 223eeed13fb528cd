' Stand-in for System.Data.OleDb.OleDbParameter: a value for one placeholder of a statement to the
' Microsoft Access database engine. As in OLE DB, it binds by its position, not by its name.
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Private oValue As Object
        Private eDbType As DbType = DbType.String

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        ''' <summary>The type is not kept: the value binds as it is given (see OleDbCommand.Bind).</summary>
        Public Sub New(name As String, dataType As OleDbType)
            ParameterName = name
        End Sub

        Public Overrides Property DbType As DbType
            Get
                Return eDbType
            End Get
            Set(value As DbType)
                eDbType = value
            End Set
        End Property

        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current

        Public Overrides Property Value As Object
            Get
                Return oValue
            End Get
            Set(value As Object)
                oValue = value
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            eDbType = DbType.String
        End Sub

    End Class
End Namespace
