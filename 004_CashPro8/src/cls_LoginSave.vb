' Records which user is logged in on this PC in the local table tblNetzwerk_tmp, keyed by the
' PCName setting. The single method deletes the PC's existing row and then inserts a fresh one.
' The table therefore ends up with just the latest entry for the PC whenever both commands
' succeed.
Imports System.Data.OleDb
Public Class cls_LoginSave

    Public Sub Userrechte_TmpDatei_speichern(strUserName As String, lUserID As Long, bLogStart As Boolean)
        Dim conT_Netz As OleDb.OleDbConnection
        Dim myCmdT_Netz As OleDb.OleDbCommand
        Dim strTempPath As String
        Dim strSql As String

        conT_Netz = New OleDb.OleDbConnection
        strTempPath = Nothing

        Try
            ' The database is looked for beside the executable first, then in its Datenbanken
            ' folder. If neither exists the path stays Nothing, and opening the connection fails
            ' into the Catch.
            If System.IO.File.Exists(GetPath() & "DatTemp_be.mdb") Then
                strTempPath = GetPath() & "DatTemp_be.mdb"
            ElseIf System.IO.File.Exists(GetPath() & "Datenbanken\DatTemp_be.mdb") Then
                strTempPath = GetPath() & "Datenbanken\DatTemp_be.mdb"
            End If
            conT_Netz = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strTempPath & "")

            strSql = "DELETE * FROM tblNetzwerk_tmp WHERE PCID = @PCID"

            myCmdT_Netz = New OleDbCommand(strSql, conT_Netz)
            With myCmdT_Netz
                .Parameters.Add(New OleDbParameter("@PCID", My.Settings.PCName))

                conT_Netz.Open()
                .ExecuteNonQuery()

                ' The @PCID parameter from the DELETE stays in the collection. OleDb binds
                ' parameters by position, so it fills the first placeholder of the INSERT.
                .CommandText = "INSERT INTO tblNetzwerk_tmp (PCID, UserName, UserID, LogStart) Values (@PCID, @UserName, @UserID, @LogStart)"

                .Parameters.Add("@UserName", OleDbType.VarChar)
                .Parameters("@UserName").Value = strUserName

                .Parameters.Add("@UserID", OleDbType.Integer)
                .Parameters("@UserID").Value = lUserID

                .Parameters.Add("@LogStart", OleDbType.Boolean)
                .Parameters("@LogStart").Value = bLogStart

                .ExecuteNonQuery()
            End With

            conT_Netz.Close()
        Catch ex As Exception
            conT_Netz.Close()
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

End Class
