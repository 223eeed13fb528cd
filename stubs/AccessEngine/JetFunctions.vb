' Stand-in for the VBA functions that the Microsoft Access database engine evaluates inside SQL
' (Now, Format, Left, Right, InStr, CDate, IsDate, IIf, DateSerial, DateAdd) and the & operator, as SQLite functions.
' JetSql renames them to jet_...; dates are Access day numbers (OLE Automation dates).
Imports System.Collections.Generic
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetFunctions
        Private registered As Boolean

        Public Sub Register()
            If registered Then Return
            registered = True
            For Each t In GetType(JetFunctions).Assembly.GetTypes()
                If t.IsSubclassOf(GetType(SqliteFunction)) AndAlso t.Namespace = GetType(JetFunctions).Namespace AndAlso
                    t.GetCustomAttributes(GetType(SqliteFunctionAttribute), False).Length > 0 Then SqliteFunction.RegisterFunction(t)
            Next
        End Sub

        Public Function IsNull(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function

        ''' <summary>A value as a date: day numbers as Access keeps them, or text as CDate reads it.</summary>
        Public Function ToDate(v As Object) As DateTime
            If TypeOf v Is String Then
                Dim d As Double
                If Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return DateTime.FromOADate(d)
                Return CDate(v)
            End If
            If TypeOf v Is DateTime Then Return CDate(v)
            Return DateTime.FromOADate(Convert.ToDouble(v))
        End Function

        Public Function Truth(v As Object) As Boolean
            If IsNull(v) Then Return False
            If TypeOf v Is String Then Return CBool(v)
            Return Convert.ToDouble(v) <> 0
        End Function
    End Module

    <SqliteFunction(Name:="jet_now", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class JetNow : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return DateTime.Now.ToOADate()
        End Function
    End Class

    <SqliteFunction(Name:="jet_left", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetLeft : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return Microsoft.VisualBasic.Left(CStr(args(0)), CInt(args(1)))
        End Function
    End Class

    <SqliteFunction(Name:="jet_right", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetRight : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return Microsoft.VisualBasic.Right(CStr(args(0)), CInt(args(1)))
        End Function
    End Class

    ''' <summary>InStr(text, search), compared as text (ignoring case) as Access does.</summary>
    <SqliteFunction(Name:="jet_instr", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetInStr : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Return Microsoft.VisualBasic.InStr(1, CStr(args(0)), CStr(args(1)), CompareMethod.Text)
        End Function
    End Class

    ''' <summary>Format(date, pattern): the project formats only dates inside SQL.</summary>
    <SqliteFunction(Name:="jet_format", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetFormat : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            ' ToDate always reads the first argument as a date, so a plain number such as 5 is
            ' formatted as the date with day number 5. The Format function of Access formats a
            ' number as a number.
            Return Microsoft.VisualBasic.Format(ToDate(args(0)), CStr(args(1)))
        End Function
    End Class

    <SqliteFunction(Name:="jet_cdate", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetCDate : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return ToDate(args(0)).ToOADate()
        End Function
    End Class

    <SqliteFunction(Name:="jet_isdate", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetIsDate : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsNull(args(0)) Then Return 0
            If TypeOf args(0) Is String Then Return If(Microsoft.VisualBasic.IsDate(args(0)), -1, 0)
            ' Here any value that is neither Null nor text, a number included, gives -1 (True).
            ' IsDate in Access gives False for a plain number.
            Return -1
        End Function
    End Class

    <SqliteFunction(Name:="jet_iif", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class JetIIf : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return If(Truth(args(0)), args(1), args(2))
        End Function
    End Class

    <SqliteFunction(Name:="jet_dateserial", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class JetDateSerial : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return DateAndTime.DateSerial(CInt(args(0)), CInt(args(1)), CInt(args(2))).ToOADate()
        End Function
    End Class

    ''' <summary>a & b & ...: a Null operand counts as empty text; Null only when all are Null.</summary>
    <SqliteFunction(Name:="jet_concat", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend Class JetConcat : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If Array.TrueForAll(args, AddressOf IsNull) Then Return DBNull.Value
            Return String.Concat(Array.ConvertAll(args, Function(a) If(IsNull(a), "", CStr(a))))
        End Function
    End Class

    ''' <summary>DateAdd(interval, number, date) with the VBA interval letters (yyyy, q, m, d, ww, h, n, s).</summary>
    <SqliteFunction(Name:="jet_dateadd", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class JetDateAdd : Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsNull(args(2)) Then Return DBNull.Value
            Return DateAndTime.DateAdd(CStr(args(0)), Convert.ToDouble(args(1)), ToDate(args(2))).ToOADate()
        End Function
    End Class

End Namespace
