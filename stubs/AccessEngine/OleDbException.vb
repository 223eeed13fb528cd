' Stand-in for System.Data.OleDb.OleDbException: the error the Microsoft Access database engine
' raises, here carrying SQLite's message or the engine's own (missing file, missing parameter value).
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    <Serializable>
    Public NotInheritable Class OleDbException
        Inherits DbException

        Friend Sub New(message As String, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub

    End Class
End Namespace
