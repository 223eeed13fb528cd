' Stand-in for System.Data.OleDb.OleDbSchemaGuid: the schema rowsets the code asks the Microsoft
' Access database engine for (built by JetSchema).
Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Indexes As New Guid("c8b5221e-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Referential_Constraints As New Guid("c8b52222-5cf3-11ce-ade5-00aa0044773d")
    End Class
End Namespace
