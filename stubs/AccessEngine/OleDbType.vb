' Stand-in for System.Data.OleDb.OleDbType: the OLE DB parameter types the code names.
Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        [Integer] = 3
        [Date] = 7
        [Boolean] = 11
        VarChar = 200
    End Enum
End Namespace
