' Stand-in for System.Data.OleDb.OleDbParameter: a value for one placeholder of a statement to the
' Microsoft Access database engine. As in OLE DB, it binds by its position, not by its name.
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Private oValue As Object
        Private eOleDbType As OleDbType = OleDbType.VarWChar
        Private eDbType As DbType = DbType.String

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Sub New(name As String, dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
        End Sub

        Public Sub New(name As String, dataType As OleDbType, size As Integer)
            Me.New(name, dataType)
            Me.Size = size
        End Sub

        Public Property OleDbType As OleDbType
            Get
                Return eOleDbType
            End Get
            Set(value As OleDbType)
                eOleDbType = value
            End Set
        End Property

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

        Public Overrides Function ToString() As String
            Return ParameterName
        End Function

    End Class
End Namespace
