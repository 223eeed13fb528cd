' Stand-in for System.Data.OleDb.OleDbType: the OLE DB parameter types the code names.
Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        Empty = 0
        SmallInt = 2
        [Integer] = 3
        [Single] = 4
        [Double] = 5
        Currency = 6
        [Date] = 7
        BSTR = 8
        [Boolean] = 11
        [Variant] = 12
        [Decimal] = 14
        TinyInt = 16
        UnsignedTinyInt = 17
        BigInt = 20
        VarChar = 200
        LongVarChar = 201
        VarWChar = 202
        LongVarWChar = 203
        WChar = 130
        [Char] = 129
    End Enum
End Namespace
