' Looks up the account configured in the local backend on a remote SQL Server and keeps what the
' server returns in properties for later reading. MietAccount_Check reads the account name through
' UserLogin_Auslesen and runs spMietProgCheck with that name and the PCName setting. It stores the
' returned registration key and user ID. CheckToken_Save writes a decoded token into the local
' tblOptionen_User row for this PC, and Zugriffsdatum_WebSave logs a check with time and hardware
' ID on the server. The local methods share the module connection conDatDaten opened by
' DatDatenCon_Open.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class cls_MietProgCheck

    ''' <summary>
    ''' These fields are written only through the property setters, so reading them before a
    ''' successful check gives Nothing or an empty Guid.
    ''' </summary>
    Private strUserName As String
    Private strNewToken As String
    Private strRegKey As String
    Private gUserID As Guid

    Public Property cUserName() As String

        Get
            Return strUserName
        End Get
        Set(ByVal value As String)
            strUserName = value
        End Set

    End Property

    Public Property cNewToken() As String

        Get
            Return strNewToken
        End Get
        Set(ByVal value As String)
            strNewToken = value
        End Set

    End Property

    Public Property cRegKey() As String

        Get
            Return strRegKey
        End Get
        Set(ByVal value As String)
            strRegKey = value
        End Set

    End Property

    Public Property cUserID() As Guid

        Get
            Return gUserID
        End Get
        Set(ByVal value As Guid)
            gUserID = value
        End Set

    End Property


    ''' <summary>
    ''' The f-functions only return the matching property values.
    ''' </summary>
    Public Function fUserName() As String

        fUserName = cUserName

    End Function

    Public Function fNewToken() As String

        fNewToken = cNewToken

    End Function

    Public Function fNewTokenRegKey() As String

        fNewTokenRegKey = cRegKey

    End Function


    Public Function fUserID() As Guid

        fUserID = cUserID

    End Function


    ''' <summary>
    ''' Returns 1 once the procedure yields at least one row, otherwise 0. It also returns 0 when no
    ''' account name is configured or any exception occurs. With several rows the last row's values
    ''' win.
    ''' </summary>
    Public Function MietAccount_Check() As Byte

        Dim strManualConnectionString As String
        Dim myConnection As SqlConnection
        Dim cmd As SqlCommand
        Dim wcp As New cls_MietProgCheck
        Dim strUserName As String

        MietAccount_Check = 0

        strManualConnectionString = My.Settings.WebConStr
        myConnection = New SqlConnection(strManualConnectionString)
        cmd = New SqlCommand
        strUserName = Nothing

        Try
            strUserName = UserLogin_Auslesen(frmProgStart.FirstDBSave)
            ' xxx is the marker UserLogin_Auslesen returns when no account name could be read. In
            ' that case the server is not contacted, and Finally still closes the unopened
            ' connection.
            If strUserName = "xxx" Then
                Exit Try
            End If

            cmd.CommandText = "dbo.spMietProgCheck"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add(New SqlParameter("@UserName", strUserName))
            cmd.Parameters.Add(New SqlParameter("@PCID", My.Settings.PCName))
            cmd.Connection = myConnection

            myConnection.Open()
            Dim myReader As Data.SqlClient.SqlDataReader = cmd.ExecuteReader

            ' Call Read before accessing data.
            While myReader.Read()

                ' HasRows is always true inside the Read loop, so every row read sets the result
                ' to 1.
                If (myReader.HasRows = True) Then

                    MietAccount_Check = 1

                    If Not System.DBNull.Value.Equals(myReader.Item("Regkey")) Then
                        cRegKey = myReader.Item("Regkey")
                    Else
                        ' +++ marks a key that the server returned as NULL. A NULL UserId leaves
                        ' the previous cUserID in place.
                        cRegKey = "+++"
                    End If

                    If Not System.DBNull.Value.Equals(myReader.Item("UserId")) Then
                        cUserID = myReader.Item("UserId")
                    End If
                End If

            End While

            myReader.Close()
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            myConnection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns UserAccountName from tblOptionen, or xxx when the backend cannot be opened, there is
    ''' no row, the value is NULL or an error occurs. If several rows exist, the last one decides.
    ''' conDatDaten is left open for later callers.
    ''' </summary>
    Private Function UserLogin_Auslesen(ByVal strBackendDB_Daten As String) As String

        Dim myCmdT_Netz As OleDb.OleDbCommand
        Dim myReaderT_Netz As OleDb.OleDbDataReader
        Dim strTempStr As String

        UserLogin_Auslesen = "xxx"

        Try
            If DatDatenCon_Open(strBackendDB_Daten) = True Then
                strTempStr = "SELECT tblOptionen.UserAccountName FROM tblOptionen;"

                myCmdT_Netz = New OleDb.OleDbCommand(strTempStr, conDatDaten)
                myReaderT_Netz = myCmdT_Netz.ExecuteReader

                While myReaderT_Netz.Read
                    If (myReaderT_Netz.HasRows = True) Then
                        If Not System.DBNull.Value.Equals(myReaderT_Netz.Item("UserAccountName")) Then
                            UserLogin_Auslesen = myReaderT_Netz.Item("UserAccountName")
                        Else
                            UserLogin_Auslesen = "xxx"
                        End If

                    End If
                End While
                myReaderT_Netz.Close()
            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Returns True once the UPDATE has run, even if no row matched this PC. Returns False when the
    ''' backend did not open or the command threw.
    ''' </summary>
    Public Function CheckToken_Save(ByVal strBackendDB_Daten As String, ByVal strToken As String) As Boolean

        Dim myCmdT_Netz As OleDb.OleDbCommand
        Dim strTempStr As String
        Dim cls_MietChk As New ClsSSP

        CheckToken_Save = False

        Try
            If DatDatenCon_Open(strBackendDB_Daten) = True Then
                strTempStr = "UPDATE tblOptionen_User SET tblOptionen_User.RegToken = @Token WHERE tblOptionen_User.PCID = @PCID"

                myCmdT_Netz = New OleDb.OleDbCommand(strTempStr, conDatDaten)

                With myCmdT_Netz
                    ' The token passes through ClsSSP.DecodeString with VerschluesselungsPasswort
                    ' before it is stored. The second parameter is named @IDKey, but OleDb binds
                    ' by position, so it fills @PCID.
                    .Parameters.Add(New OleDbParameter("@Token", (cls_MietChk.DecodeString((strToken), cls_MietChk.VerschluesselungsPasswort))))
                    .Parameters.Add(New OleDbParameter("@IDKey", My.Settings.PCName))

                    .ExecuteNonQuery()
                End With

                CheckToken_Save = True

            End If

        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Inserts one check record on the server with the given user ID, the current local time and
    ''' the hardware ID from ClsSSP.GetHardwareID. Failures are logged, and Finally closes the
    ''' connection in every case.
    ''' </summary>
    Public Sub Zugriffsdatum_WebSave(UserID As Guid)

        Dim strManualConnectionString As String
        Dim myConnection As SqlConnection
        Dim cmd As SqlCommand
        Dim strHardwareID As String

        strManualConnectionString = My.Settings.WebConStr
        myConnection = New SqlConnection(strManualConnectionString)
        cmd = New SqlCommand
        strHardwareID = Nothing

        Try

            Dim cls_SpezSSP As New ClsSSP

            strHardwareID = cls_SpezSSP.GetHardwareID()


            cmd.CommandText = "dbo.sptblMietcheck_Insert"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier)
            cmd.Parameters("@UserID").Value = UserID
            cmd.Parameters.Add("@CheckDate", SqlDbType.DateTime)
            cmd.Parameters("@CheckDate").Value = Now
            cmd.Parameters.Add(New SqlParameter("@HardwareID", strHardwareID))

            cmd.Connection = myConnection

            myConnection.Open()
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            myConnection.Close()
        End Try

    End Sub

End Class
