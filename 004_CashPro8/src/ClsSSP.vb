Imports System.Data.OleDb
Imports System.Text

''' <summary>
''' Registers this PC with the licence database over SqlClient and keeps a per-PC registration token
''' in tblOptionen_User of the local backend through OleDb. The token is stored scrambled by
''' DecodeString and read back to plain text with EncodeString. The OleDb methods share the
''' connection conDatDaten, which DatDatenCon_Open opens and each of them checks first.
''' </summary>
Public Class ClsSSP

    ''' <summary>
    ''' Holds every builder returned by GenerateKassID from this instance, so the list lives as long
    ''' as the ClsSSP object that produced them.
    ''' </summary>
    Private allocated As List(Of StringBuilder) = New List(Of StringBuilder)()

    ''' <summary>
    ''' Shared key for DecodeString/EncodeString on stored tokens, for scrambling ProgVersion and
    ''' for RegKey_Erzeugen. Changing it makes every token already written unreadable and every
    ''' stored registration key fail the comparison in SSPZugriff_Check.
    ''' </summary>
    Public Const password As String = "htz76"
    Private Const conTestaccount As String = "Testaccount"
    Private Const conDemoZeitraum As Integer = 30
    ''' <summary>
    ''' Day count handed out by Zeitraum_Vollversion.
    ''' </summary>
    Private Const conVollZeitraum As Integer = 15

    ''' <summary>
    ''' Returns the sum of the decimal digits of the key, for example 4711 gives 4+7+1+1 = 13. Zero
    ''' returns zero directly. The key must be non-negative, because a leading minus sign is not a
    ''' digit for CDbl.
    ''' </summary>
    Public Function RegSumCalculate(lRegKey As Long) As Long
        Dim i As Integer
        Dim lKeySum As Long = 0

        If lRegKey = 0 Then
            RegSumCalculate = lRegKey
        Else
            ' Walks the decimal text of the key one character at a time and adds each digit's
            ' numeric value.
            For i = 0 To Len(CStr(lRegKey)) - 1
                lKeySum = lKeySum + CDbl(CStr(lRegKey).Substring(i, 1))
            Next i
            RegSumCalculate = lKeySum
        End If

    End Function


    Public Function VerschluesselungsPasswort() As String
        VerschluesselungsPasswort = password
    End Function

    Public Function Testzugang() As String
        Testzugang = conTestaccount
    End Function

    Public Function Zeitraum_Vollversion() As Integer
        Zeitraum_Vollversion = conVollZeitraum
    End Function

    ''' <summary>
    ''' Returns 1 when this PC was newly registered online and the local token was saved. Returns 2
    ''' when it was already registered and the local token was saved with the online registration
    ''' date. Returns 0 when the local save failed, and also after an exception, because the Catch
    ''' path ends without a Return.
    ''' </summary>
    Public Function SSPReg_Save(UserID As Guid, BackendDB_DatDaten As String, strUserAccount As String, strVersionsArt As String,
                                ByRef bNewDaten As Byte) As Byte

        Dim conWebDB_Con As String = My.MySettings.Default.WebConStr
        Dim conNewRegCheck As New SqlClient.SqlConnection(conWebDB_Con)
        Dim cmdRegCheck As New SqlClient.SqlCommand
        Dim dRegCheck As Date
        Dim dRegZeit As Date
        Dim strVersion As String
        Dim objUp As New ClsUpdate
        Dim iReadtyp As Byte

        Try
            ' FProgDatenFrontend has to run before MasterFrontend and MasterBackend are read on
            ' the next line.
            objUp.FProgDatenFrontend()
            ' ProgVersion is appended straight after MasterBackend with no separator. For example,
            ' MasterFrontend 3, MasterBackend 2, ProgVersion "x" and ProgArt "y" give "7.3.2x_y".
            strVersion = "7." & objUp.MasterFrontend & "." & objUp.MasterBackend & My.MySettings.Default.ProgVersion & "_" & My.MySettings.Default.ProgArt

            ' Only the current time of day is kept for @RegZeit; the date part is sent separately
            ' as @RegDatum.
            dRegZeit = TimeOfDay()
            With cmdRegCheck
                .CommandText = "dbo.spRegCheck"
                .CommandType = CommandType.StoredProcedure
                ' The registration check is keyed by account name, PC name, Windows user name and
                ' the account SID from GetHardwareID.
                .Parameters.Add(New SqlClient.SqlParameter("@UserName", strUserAccount))
                .Parameters.Add(New SqlClient.SqlParameter("@IDKey", My.MySettings.Default.PCName))
                .Parameters.Add(New SqlClient.SqlParameter("@PCUserName", Environment.UserName))
                .Parameters.Add(New SqlClient.SqlParameter("@HardwareID", GetHardwareID()))
                .Connection = conNewRegCheck

                conNewRegCheck.Open()
                ' An empty result from spRegCheck means this PC is not yet registered for the
                ' account. Any other value takes the already-registered branch.
                Select Case .ExecuteScalar
                    Case Is = "" 'PC wurde bis jetzt noch nicht registriert
                        ' The insert procedure takes a different parameter set, so the check's
                        ' parameters are removed before the new ones are added.
                        .Parameters.Clear()
                        .CommandText = "dbo.sptblLizenzen_Insert"
                        .CommandType = CommandType.StoredProcedure
                        .Parameters.Add(New SqlClient.SqlParameter("@IDKey", My.MySettings.Default.PCName))
                        .Parameters.Add("@RegKey", SqlDbType.NVarChar)
                        Dim conSSP As New ClsSSP
                        ' The registration key is derived from the PC name, so the same PC name
                        ' always yields the same key.
                        .Parameters("@RegKey").Value = conSSP.RegKey_Erzeugen(My.MySettings.Default.PCName, conSSP.VerschluesselungsPasswort)
                        .Parameters.Add("@UserID", SqlDbType.UniqueIdentifier)
                        .Parameters("@UserID").Value = UserID
                        .Parameters.Add("@RegDatum", SqlDbType.Date)
                        .Parameters("@RegDatum").Value = Format(Date.Now, "dd.MM.yyyy")
                        .Parameters.Add(New SqlClient.SqlParameter("@PCUserName", Environment.UserName))
                        .Parameters.Add(New SqlClient.SqlParameter("@HardwareID", GetHardwareID()))
                        .Parameters.Add("@RegZeit", SqlDbType.DateTime2)
                        .Parameters("@RegZeit").Value = dRegZeit
                        .Parameters.Add("@CashProVersion", SqlDbType.NVarChar)
                        .Parameters("@CashProVersion").Value = strVersion
                        .ExecuteNonQuery()

                        ' For a first registration the install date written into the token is
                        ' today. The empty manual key and False flag make RegWerteInAccessDB_Save
                        ' append the computed registration key.
                        If RegWerteInAccessDB_Save(BackendDB_DatDaten, strVersionsArt, Now.Date, bNewDaten, "", False) = True Then
                            iReadtyp = 1
                        Else
                            iReadtyp = 0
                        End If
                    Case Else 'PC wurde bereits im Kassenzeitraum als Nutzer registriert
                        ' Runs the same spRegCheck command again, parameters unchanged, this time
                        ' as a reader so the RegDatum column can be read.
                        Dim dbReader As SqlClient.SqlDataReader = .ExecuteReader
                        While dbReader.Read
                            If dbReader.HasRows Then
                                If Not DBNull.Value.Equals(dbReader("RegDatum")) Then
                                    ' The last non-null RegDatum wins. If every row is null,
                                    ' dRegCheck stays at the Date default, and that value becomes
                                    ' the token's install date.
                                    dRegCheck = CDate(dbReader("RegDatum"))
                                End If
                            End If
                        End While
                        dbReader.Close()
                        If RegWerteInAccessDB_Save(BackendDB_DatDaten, strVersionsArt, dRegCheck, bNewDaten, "", False) = True Then
                            iReadtyp = 2
                        Else
                            iReadtyp = 0
                        End If
                End Select
            End With

            Return iReadtyp

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)

        Finally
            ' Closing here also covers the path where the insert or the reader threw.
            conNewRegCheck.Close()

        End Try

    End Function

    ''' <summary>
    ''' Returns 3 when the account is unknown or has no licences. Returns 4 when this PC is already
    ''' registered, or when a licence slot is still free. Returns 5 when every licence is in use.
    ''' Codes 0, 1 and 2 only come back if an exception stops the sequence early, because
    ''' bLizenzCheck keeps whatever value it had reached.
    ''' </summary>
    Public Function SSP_LizenzenCheck(strUserName As String) As Byte

        Dim conWebDB_Con As String = My.MySettings.Default.WebConStr
        Dim conLizenzen As New SqlClient.SqlConnection(conWebDB_Con)
        Dim cmdLizenzen As New SqlClient.SqlCommand
        Dim iLizenzen As Integer = 0
        Dim iKassenAnzahl As Integer = 0
        Dim gUserGUID As Guid
        Dim bLizenzCheck As Byte = 0
        Dim bPCNichtReg As Byte = 0

        Try
            With cmdLizenzen
                .CommandText = "dbo.spSSPLizenzenCheck"
                .CommandType = CommandType.StoredProcedure
                .Parameters.Add(New SqlClient.SqlParameter("@Variant", 0))
                .Parameters.Add(New SqlClient.SqlParameter("@UserName", strUserName))
                .Connection = conLizenzen

                conLizenzen.Open()
                Dim dbReader As SqlClient.SqlDataReader = .ExecuteReader
                ' If several rows come back, the last row's licence count is used.
                While dbReader.Read
                    iLizenzen = CInt(dbReader("Lizenzen"))
                    gUserGUID = dbReader("UserID")
                End While
                If dbReader.HasRows = True Then
                    bLizenzCheck = 1
                Else
                    iLizenzen = 0
                    bLizenzCheck = 2
                End If
                dbReader.Close()


                ' This overrides the 2 set for an unknown account, so "no rows" and "zero
                ' licences" both end as 3.
                If iLizenzen = 0 Then bLizenzCheck = 3

                If iLizenzen > 0 Then
                    .CommandText = "dbo.spSSPLizenzenCheck"
                    .CommandType = CommandType.StoredProcedure
                    ' The command and its first two parameters are reused for variant 3; only the
                    ' PC name and SID are added.
                    .Parameters("@Variant").Value = 3
                    .Parameters("@UserName").Value = strUserName
                    .Parameters.Add(New SqlClient.SqlParameter("@PCID", Environment.UserName))
                    .Parameters.Add(New SqlClient.SqlParameter("@HardwareID", GetHardwareID))


                    dbReader = .ExecuteReader
                    If dbReader.HasRows = True Then
                        bLizenzCheck = 4
                    Else
                        bPCNichtReg = 1
                    End If
                    dbReader.Close()


                    If bPCNichtReg = 1 Then
                        ' Variant 1 needs only the variant and the user name, so the variant-3
                        ' parameters are cleared rather than left attached.
                        .Parameters.Clear()
                        .CommandText = "dbo.spSSPLizenzenCheck"
                        .CommandType = CommandType.StoredProcedure
                        .Parameters.Add(New SqlClient.SqlParameter("@Variant", 1))
                        .Parameters.Add(New SqlClient.SqlParameter("@UserName", strUserName))

                        dbReader = .ExecuteReader
                        While dbReader.Read
                            If dbReader.HasRows = True Then
                                iKassenAnzahl = CInt(dbReader("MaxLizenz"))
                            Else
                                iKassenAnzahl = 0
                            End If
                        End While
                        dbReader.Close()
                        ' MaxLizenz is compared with the licence count. With 3 licences, a
                        ' MaxLizenz of 2 gives 4 (slot free) and a MaxLizenz of 3 gives 5.
                        If iKassenAnzahl < iLizenzen Then
                            bLizenzCheck = 4
                        Else
                            bLizenzCheck = 5
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)

        Finally
            conLizenzen.Close()

        End Try

        Return bLizenzCheck

    End Function

    ''' <summary>
    ''' Writes this PC's registration token into tblOptionen_User. It either updates the PC's row,
    ''' takes over another register's row after the replacement dialog, or inserts a new row through
    ''' AddUser. Returns True only when every step ran. It returns False if the connection cannot be
    ''' opened or an exception is logged. An error inside AddUser is logged there and does not
    ''' change the result.
    ''' </summary>
    Public Function RegWerteInAccessDB_Save(strBackendDB_Daten As String, strVersArt As String, dRegDatum As Date, bNewDaten As Byte, strRegKeyManuell As String, bOhneRegKey As Boolean) As Boolean

        Dim strAccessQuery As String
        Dim strToken As String = Nothing
        Dim bExistToken As Byte = 0
        Dim iLfdUsID As Long = 0
        Dim iExistKassenID As Byte
        Dim iKassenIDNewChange As Integer
        Dim iKassenNrNext As Integer = 0
        Dim bExistKassWechselHistorie As Byte
        Dim dbReader As OleDbDataReader
        Dim strKassHistorie As String = Nothing
        Dim strOldPCNameforChange As String = Nothing

        Try

            ' Looked up before the token row is read, so AddUser later knows whether a KassenID
            ' column exists to fill.
            If TabellenFelder_Check(strBackendDB_Daten, "KassenID") = True Then
                iExistKassenID = 1
            End If

            If DatDatenCon_Open(strBackendDB_Daten) = False Then Exit Function

            strAccessQuery = "SELECT tblOptionen_User.PCID, tblOptionen_User.RegToken FROM tblOptionen_User WHERE (((tblOptionen_User.PCID) = @PCID));"
            Dim cmdRegRead As New OleDbCommand(strAccessQuery, conDatDaten)
            ' OleDb binds parameters by position, so this value fills the @PCID placeholder even
            ' though the parameter is named @IDKey.
            cmdRegRead.Parameters.Add(New OleDbParameter("@IDKey", My.MySettings.Default.PCName))
            dbReader = cmdRegRead.ExecuteReader
            While dbReader.Read
                If dbReader.HasRows = True Then
                    If Not DBNull.Value.Equals(dbReader("RegToken")) Then
                        strToken = CStr(dbReader("RegToken"))
                        ' Stored tokens are the output of DecodeString, so EncodeString turns them
                        ' back into plain text. A null token is marked with "Leer", which has no
                        ' LASTWEBCHECK part and later falls back to a freshly built token.
                        strToken = EncodeString(strToken, password)
                    Else
                        strToken = "Leer"
                    End If
                    ' Set for any row with this PC name, whether or not its token was null, so
                    ' such a row is updated rather than duplicated.
                    bExistToken = 1
                End If
            End While
            dbReader.Close()

            cmdRegRead.CommandText = "SELECT tblOptionen.ID_Opt FROM tblOptionen"
            dbReader = cmdRegRead.ExecuteReader
            While dbReader.Read
                If dbReader.HasRows = True Then
                    If Not DBNull.Value.Equals(dbReader("ID_Opt")) Then
                        ' If tblOptionen holds several rows, the ID_Opt of the last one read is
                        ' kept for the new user row.
                        iLfdUsID = CLng(dbReader("ID_Opt"))
                    End If
                End If
            End While
            dbReader.Close()

            ' Reads only the first row of a descending sort, so the next register number is the
            ' highest plus one. For example, a highest KassenNr of 3 gives 4. An empty table gives
            ' 1, and a null top value leaves 0.
            cmdRegRead.CommandText = "SELECT tblOptionen_User.KassenNr FROM tblOptionen_User ORDER BY tblOptionen_User.KassenNr DESC;"
            dbReader = cmdRegRead.ExecuteReader
            dbReader.Read()
            If dbReader.HasRows = True Then
                If Not DBNull.Value.Equals(dbReader("KassenNr")) Then
                    iKassenNrNext = CInt(dbReader("KassenNr"))
                    iKassenNrNext = iKassenNrNext + 1
                End If
            Else
                iKassenNrNext = 1
            End If
            dbReader.Close()


            If TabellenFelder_Check(strBackendDB_Daten, "KassWechselHistorie") = True Then
                bExistKassWechselHistorie = 1
                ' The replacement dialog only appears when the history column exists, other
                ' registers already exist and this PC has no row of its own. A positive KassenIDNr
                ' from the dialog turns the insert into an update of the chosen row.
                If iKassenNrNext > 1 And bExistToken = 0 Then
                    Dim frmkass As New frmKassenwechsel
                    frmkass.ShowDialog()
                    iKassenIDNewChange = frmkass.KassenIDNr
                    strOldPCNameforChange = frmkass.PCNameChange
                    frmkass.Dispose()
                    If iKassenIDNewChange > 0 Then
                        bExistToken = 1
                    End If
                End If
            End If

            ' For a replacement, the old register's row is renamed to this PC and a history line
            ' is appended. A fresh token is built with the given date and scrambled for storage.
            If iKassenIDNewChange > 0 And bExistKassWechselHistorie = 1 Then
                cmdRegRead.Parameters.Clear()
                strKassHistorie = Nothing
                strToken = SSPToken(strVersArt, dRegDatum)
                strToken = DecodeString(strToken, password)
                cmdRegRead.CommandText = "UPDATE tblOptionen_User SET PCID = @PCIDNew, KassWechselHistorie = tblOptionen_User.KassWechselHistorie & @KassHistorie " &
                                  "WHERE (((tblOptionen_User.PCID)=@PCIExists));"
                cmdRegRead.Parameters.Add(New OleDbParameter("@PCIDNew", My.MySettings.Default.PCName))
                strKassHistorie = "Die bisher verwendete Kasse unter der PC-Kennung: " & strOldPCNameforChange & " wurde am " & Date.Now() &
                    " durch den neuen PC: " & My.MySettings.Default.PCName & " ersetzt." & vbNewLine
                cmdRegRead.Parameters.Add(New OleDbParameter("@KassHistorie", strKassHistorie))
                cmdRegRead.Parameters.Add(New OleDbParameter("@PCIExists", strOldPCNameforChange))

                cmdRegRead.ExecuteNonQuery()

                cmdRegRead.Parameters.Clear()
                ' KasseInstall is only filled when it does not yet hold a date, so an existing
                ' install date survives the takeover.
                cmdRegRead.CommandText = "UPDATE tblOptionen_User SET tblOptionen_User.KasseInstall = IIf(IsDate([KasseInstall])=0,Format(Now(),'dd.MM.yyyy'),[KasseInstall]) " &
                    "WHERE (((tblOptionen_User.PCID)= @PCIDNew));"
                cmdRegRead.Parameters.Add(New OleDbParameter("@PCIDNew", My.MySettings.Default.PCName))
                cmdRegRead.ExecuteNonQuery()
                cmdRegRead.Parameters.Clear()
            End If

            ' The parameters are cleared first because this command object carried the SELECT and
            ' any replacement UPDATE parameters.
            If bExistToken = 1 Then
                cmdRegRead.Parameters.Clear()
                cmdRegRead.CommandText = "UPDATE tblOptionen_User SET tblOptionen_User.RegToken = @Token WHERE tblOptionen_User.PCID = @PCID"
                ' AktuellenZugriff_StringSetzen succeeds only on a plain token whose last "L" sits
                ' at index 40. Otherwise a fresh token is built from the version type and date.
                If AktuellenZugriff_StringSetzen(strToken) = "Failed" Then
                    strToken = SSPToken(strVersArt, dRegDatum)
                Else
                    strToken = AktuellenZugriff_StringSetzen(strToken)
                End If

                ' New backend data always gets a fresh token, whatever the old token held.
                If bNewDaten = 1 Then
                    strToken = SSPToken(strVersArt, dRegDatum)
                End If
                ' The token is scrambled before the "+++" and registration key are appended, so
                ' that tail is stored as plain digits. SSPZugriff_Check relies on this when it
                ' reads the key before unscrambling.
                strToken = DecodeString(strToken, password)
                If bOhneRegKey = False Then
                    If strRegKeyManuell = "" Then
                        strToken = strToken & "+++" & RegKey_Erzeugen(My.MySettings.Default.PCName, VerschluesselungsPasswort())
                    Else
                        strToken = strToken & "+++" & strRegKeyManuell
                    End If

                End If
                cmdRegRead.Parameters.Add(New OleDbParameter("@Token", strToken))
                cmdRegRead.Parameters.Add(New OleDbParameter("@PCID", My.MySettings.Default.PCName))
                cmdRegRead.ExecuteNonQuery()
            End If

            ' With no row for this PC and no replacement chosen, a new row is inserted with the
            ' next register number.
            If bExistToken = 0 Then
                cmdRegRead.Parameters.Clear()
                strToken = SSPToken(strVersArt, dRegDatum)
                strToken = DecodeString(strToken, password)
                If bOhneRegKey = False Then
                    If strRegKeyManuell = "" Then
                        strToken = strToken & "+++" & RegKey_Erzeugen(My.MySettings.Default.PCName, VerschluesselungsPasswort)

                    Else
                        strToken = strToken & "+++" & strRegKeyManuell

                    End If
                End If

                AddUser(iLfdUsID, iKassenNrNext, strToken, iExistKassenID, bExistKassWechselHistorie, iKassenIDNewChange)
            End If

            RegWerteInAccessDB_Save = True

        Catch ex As Exception

            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 when this PC has no row or a null token, and 2 when the trailing registration key
    ''' does not match this PC. Returns 3 for a "Demo" token, or for a "Voll" token without a key.
    ''' Any other case returns 0, including a matching key on a "Voll" token and an exception. When
    ''' the install date plus 30 days is still ahead, it also stores an expiry in RegAblaufdatum.
    ''' </summary>
    Public Function SSPZugriff_Check(strBackendDB_Daten As String) As Byte

        Dim strCheckQuery As String
        Dim strToken As String = Nothing
        Dim dbReaderTokenRead As OleDbDataReader
        Dim strZugriff As String = String.Empty
        Dim strZeitraum As String = String.Empty
        Dim dInstallDate As Date
        Dim iDatumPos As Integer

        Try
            SSPZugriff_Check = 0
            If DatDatenCon_Open(strBackendDB_Daten) = False Then Exit Function
            strCheckQuery = "SELECT tblOptionen_User.PCID, tblOptionen_User.RegToken FROM tblOptionen_User WHERE (((tblOptionen_User.PCID) = @PCID));"
            Dim cmdTokenRead As New OleDbCommand(strCheckQuery, conDatDaten)
            cmdTokenRead.Parameters.Add(New OleDbParameter("@IDKey", My.MySettings.Default.PCName))
            dbReaderTokenRead = cmdTokenRead.ExecuteReader
            ' With no row the While loop never runs, so 1 is the final result.
            If dbReaderTokenRead.HasRows = False Then
                SSPZugriff_Check = 1
            End If

            While dbReaderTokenRead.Read

                If dbReaderTokenRead.HasRows = True Then

                    If Not DBNull.Value.Equals(dbReaderTokenRead("RegToken")) Then
                        strToken = CStr(dbReaderTokenRead("RegToken"))
                        ' The key is read from the stored value before unscrambling, because it
                        ' was appended in plain text after the last "+++". When that tail is not
                        ' numeric, strZugriff stays empty and the key comparison is skipped.
                        If IsNumeric(Mid(strToken, InStrRev(strToken, "+++") + 3)) Then
                            strZugriff = Mid(strToken, InStrRev(strToken, "+++") + 3)
                        End If
                        strToken = EncodeString(strToken, password)
                        If strZugriff <> "" And strZugriff <> RegKey_Erzeugen(My.MySettings.Default.PCName, password) Then
                            SSPZugriff_Check = 2
                        Else
                            ' In the plain token "VERSION:" fills positions 1 to 8, so positions 9
                            ' to 12 hold a four-character version type such as "Demo" or "Voll".
                            strZeitraum = Mid(strToken, 9, 4)
                            If strZeitraum = "Demo" Then
                                iDatumPos = strToken.LastIndexOf("I")
                                If IsDate(Mid(strToken, iDatumPos + 13, 10)) Then
                                    dInstallDate = Mid(strToken, iDatumPos + 13, 10)

                                Else
                                    ' An unreadable date is replaced by 30 days ago, so install
                                    ' date plus 30 equals today. That is not later than today, so
                                    ' no expiry is stored.
                                    dInstallDate = Format(Date.Now.AddDays(-30), "dd.MM.yyyy")

                                End If

                                ' Example: installed 10 days ago, so the expiry stored is 20 days
                                ' ahead. Both branches return 3.
                                If dInstallDate.AddDays(30) > CDate(Now.Date) Then
                                    My.MySettings.Default.RegAblaufdatum = dInstallDate.AddDays(30)
                                    SSPZugriff_Check = 3
                                Else
                                    SSPZugriff_Check = 3
                                End If

                            End If
                            If strZeitraum = "Voll" And strZugriff = "" Then
                                iDatumPos = strToken.LastIndexOf("I")
                                ' There is no IsDate check here, so an unreadable date raises a
                                ' conversion error. That error is caught below, and the result
                                ' stays at its last value.
                                dInstallDate = Mid(strToken, iDatumPos + 13, 10)
                                If dInstallDate.AddDays(30) > CDate(Now.Date) Then
                                    ' The window is tested with 30 days, but the stored expiry is
                                    ' install date plus 15 days.
                                    My.MySettings.Default.RegAblaufdatum = dInstallDate.AddDays(15)
                                    SSPZugriff_Check = 3
                                Else
                                    SSPZugriff_Check = 3
                                End If
                            End If
                        End If

                    Else
                        SSPZugriff_Check = 1
                    End If



                Else
                    SSPZugriff_Check = 0

                End If


            End While
            dbReaderTokenRead.Close()


        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Returns this PC's token as plain text, or "Failed" when the connection fails, no row matches
    ''' or the token is null. If several rows match, the last one decides.
    ''' </summary>
    Public Function BackendDB_TokenRead(strBackendDB_Daten As String) As String

        Dim strCheckQuery As String
        Dim strToken As String = Nothing
        Dim dbReaderTokenRead As OleDbDataReader
        BackendDB_TokenRead = "Failed"

        Try
            If DatDatenCon_Open(strBackendDB_Daten) = False Then Exit Function
            strCheckQuery = "SELECT tblOptionen_User.PCID, tblOptionen_User.RegToken FROM tblOptionen_User WHERE (((tblOptionen_User.PCID) = @PCID));"
            Dim cmdTokenRead As New OleDbCommand(strCheckQuery, conDatDaten)
            cmdTokenRead.Parameters.Add(New OleDbParameter("@IDKey", My.MySettings.Default.PCName))
            dbReaderTokenRead = cmdTokenRead.ExecuteReader
            While dbReaderTokenRead.Read
                If dbReaderTokenRead.HasRows = True Then
                    If Not DBNull.Value.Equals(dbReaderTokenRead("RegToken")) Then
                        strToken = CStr(dbReaderTokenRead("RegToken"))
                        strToken = EncodeString(strToken, password)
                        BackendDB_TokenRead = strToken
                    Else
                        BackendDB_TokenRead = "Failed"
                    End If
                Else
                    BackendDB_TokenRead = "Failed"

                End If
            End While

            dbReaderTokenRead.Close()

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Function


    ''' <summary>
    ''' Works like RegWerteInAccessDB_Save, with the same row lookup, replacement dialog and
    ''' insert-or-update choice. The difference is that it writes the caller's token exactly as
    ''' given, so the caller must pass it already scrambled.
    ''' </summary>
    Public Sub SperrToken_Save(strBackendDB_Daten As String, strToken As String)

        Dim strAccessQuery As String
        Dim bExistToken As Byte = 0
        Dim iLfdUsID As Long = 0
        Dim dbReader As OleDbDataReader
        Dim iKassenNrNext As Integer = 0
        Dim bExistKassWechselHistorie As Byte
        Dim iKassenIDNewChange As Integer
        Dim strKassHistorie As String = Nothing
        Dim strOldPCNameforChange As String = Nothing

        Try

            If DatDatenCon_Open(strBackendDB_Daten) = False Then Exit Sub

            strAccessQuery = "SELECT tblOptionen_User.PCID, tblOptionen_User.RegToken FROM tblOptionen_User WHERE (((tblOptionen_User.PCID) = @PCID));"
            Dim cmdTokenRead As New OleDbCommand(strAccessQuery, conDatDaten)
            cmdTokenRead.Parameters.Add(New OleDbParameter("@IDKey", My.MySettings.Default.PCName))
            dbReader = cmdTokenRead.ExecuteReader

            While dbReader.Read
                If dbReader.HasRows = True Then
                    bExistToken = 1
                End If
            End While
            dbReader.Close()

            cmdTokenRead.CommandText = "SELECT tblOptionen.ID_Opt FROM tblOptionen"
            dbReader = cmdTokenRead.ExecuteReader

            While dbReader.Read
                If dbReader.HasRows = True Then
                    If Not DBNull.Value.Equals(dbReader("ID_Opt")) Then
                        iLfdUsID = CLng(dbReader("ID_Opt"))
                    End If
                End If
            End While

            dbReader.Close()


            cmdTokenRead.CommandText = "SELECT tblOptionen_User.KassenNr FROM tblOptionen_User ORDER BY tblOptionen_User.KassenNr DESC;"
            dbReader = cmdTokenRead.ExecuteReader
            dbReader.Read()
            If dbReader.HasRows = True Then
                If Not DBNull.Value.Equals(dbReader("KassenNr")) Then
                    iKassenNrNext = CInt(dbReader("KassenNr"))
                    iKassenNrNext = iKassenNrNext + 1
                End If
            Else
                iKassenNrNext = 1
            End If

            dbReader.Close()

            If TabellenFelder_Check(strBackendDB_Daten, "KassWechselHistorie") = True Then
                bExistKassWechselHistorie = 1
                If iKassenNrNext > 1 And bExistToken = 0 Then
                    Dim frmkass As New frmKassenwechsel
                    frmkass.ShowDialog()
                    iKassenIDNewChange = frmkass.KassenIDNr
                    strOldPCNameforChange = frmkass.PCNameChange
                    frmkass.Dispose()
                    If iKassenIDNewChange > 0 Then
                        bExistToken = 1
                    End If
                End If

            End If

            If iKassenIDNewChange > 0 And bExistKassWechselHistorie = 1 Then
                cmdTokenRead.Parameters.Clear()
                strKassHistorie = Nothing

                cmdTokenRead.CommandText = "UPDATE tblOptionen_User SET PCID = @PCIDNew, KassWechselHistorie = tblOptionen_User.KassWechselHistorie & @KassHistorie " &
                                  "WHERE (((tblOptionen_User.PCID)=@PCIExists));"
                cmdTokenRead.Parameters.Add(New OleDbParameter("@PCIDNew", My.MySettings.Default.PCName))
                strKassHistorie = "Die bisher verwendete Kasse unter der PC-Kennung: " & strOldPCNameforChange & " wurde am " & Date.Now() &
                    " durch den neuen PC: " & My.MySettings.Default.PCName & " ersetzt." & vbNewLine
                cmdTokenRead.Parameters.Add(New OleDbParameter("@KassHistorie", strKassHistorie))
                cmdTokenRead.Parameters.Add(New OleDbParameter("@PCIExists", strOldPCNameforChange))
                cmdTokenRead.ExecuteNonQuery()
                cmdTokenRead.Parameters.Clear()
                cmdTokenRead.CommandText = "UPDATE tblOptionen_User SET tblOptionen_User.KasseInstall = IIf(IsDate([KasseInstall])=0,Format(Now(),'dd.mm.yyyy'),[KasseInstall]) " &
                    "WHERE (((tblOptionen_User.PCID)= @PCIDNew));"
                cmdTokenRead.Parameters.Add(New OleDbParameter("@PCIDNew", My.MySettings.Default.PCName))
                cmdTokenRead.ExecuteNonQuery()
                cmdTokenRead.Parameters.Clear()

            End If

            If bExistToken = 1 Then
                cmdTokenRead.Parameters.Clear()
                cmdTokenRead.CommandText = "UPDATE tblOptionen_User SET tblOptionen_User.RegToken = @Token WHERE tblOptionen_User.PCID = @PCID"

                cmdTokenRead.Parameters.Add(New OleDbParameter("@Token", strToken))
                cmdTokenRead.Parameters.Add(New OleDbParameter("@PCID", My.MySettings.Default.PCName))
                cmdTokenRead.ExecuteNonQuery()
            End If

            If bExistToken = 0 Then
                ' Passes 1 for the KassenID flag without checking the column, so a new row always
                ' gets a generated KassenID.
                AddUser(iLfdUsID, iKassenNrNext, strToken, 1, bExistKassWechselHistorie, iKassenIDNewChange)

            End If

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Shifts each character code up by a password-derived amount, wrapping past 255. This reverses
    ''' DecodeString for single-byte characters, because both use the same key position for each
    ''' character index.
    ''' </summary>
    Public Function EncodeString(strToEncode As String, strPassword As String) As String

        Dim strLoesung As String = Nothing
        Dim i As Long

        ' The array has Len-1 slots starting at 0, and only slots 1 to Len-1 are filled. Slot i
        ' holds the code of password character i, since Right$ followed by Asc yields the i-th
        ' character.
        Dim sPassword(Len(strPassword) - 1) As Integer
        For i = 1 To UBound(sPassword)
            sPassword(i) = Asc(Right$(strPassword, Len(strPassword) - i + 1))
        Next i
        For i = 1 To Len(strToEncode)
            ' Right$ with Len-i+1 characters followed by Asc yields the i-th character of the
            ' input.
            strLoesung = strLoesung & Chr(AddToIndex(Asc(Right$(strToEncode, Len(strToEncode) - i + 1)), VirtPos(i, sPassword)))
        Next
        EncodeString = strLoesung
    End Function
    Public Function DecodeString(strToDecode As String, strPassword As String) As String
        Dim strLoesung As String = Nothing
        Dim i As Long

        ' Builds the same key slots as EncodeString; sToDecode is not read afterwards.
        Dim sPassword(Len(strPassword) - 1) As Integer
        Dim sToDecode(Len(strToDecode) - 1) As Integer
        For i = 1 To UBound(sPassword)
            sPassword(i) = Asc(Right$(strPassword, Len(strPassword) - i + 1))
        Next i
        For i = 1 To Len(strToDecode)
            strLoesung = strLoesung & Chr(GetOfIndex(Asc(Right$(strToDecode, Len(strToDecode) - i + 1)), VirtPos(i, sPassword)))
        Next
        DecodeString = strLoesung
    End Function
    ''' <summary>
    ''' Maps a character position onto a key slot by subtracting UBound until it fits. For example,
    ''' with UBound 4, position 6 uses slot 2 and position 9 uses slot 1.
    ''' </summary>
    Private Function VirtPos(I As Long, a() As Integer) As Integer
        If I > UBound(a) Then
            VirtPos = VirtPos(I - UBound(a), a)
        Else
            VirtPos = a(I)
        End If
    End Function
    Private Function AddToIndex(I As Integer, j As Integer) As Integer
        ' Wraps modulo 255 rather than 256. For example, 200 + 100 = 300 becomes 45, and
        ' GetOfIndex maps 45 - 100 back to 200.
        If I + j > 255 Then
            AddToIndex = I + j - 255
        Else
            AddToIndex = I + j
        End If
    End Function
    Private Function GetOfIndex(I As Integer, j As Integer) As Integer
        If I - j < 0 Then
            GetOfIndex = I - j + 255
        Else
            GetOfIndex = I - j
        End If
    End Function

    ''' <summary>
    ''' Produces a key made only of decimal digits from the upper-cased source text, so the same PC
    ''' name always gives the same key. Any runtime error is skipped by On Error Resume Next, and
    ''' processing continues with whatever has been built.
    ''' </summary>
    Public Function RegKey_Erzeugen(SrcString As String, Pass As String) As String
        On Error Resume Next
        Dim i As Integer
        Dim n As Integer
        Dim Char_To_Code As Integer
        Dim strKassID As String = String.Empty
        Dim intNumb() As Integer
        ReDim intNumb(Len(Pass))
        Dim sBuffer As String = String.Empty

        RegKey_Erzeugen = String.Empty
        SrcString = UCase(SrcString)


        For i = 1 To Len(Pass)
            intNumb(i) = Asc(Mid(Pass, i, 1))
        Next i
        For i = 1 To Len(SrcString)
            ' Each pass overwrites Char_To_Code, so the value kept is the source character XOR the
            ' last password character.
            For n = 1 To Len(Pass)
                Char_To_Code = Asc(Mid(SrcString, i, 1)) Xor intNumb(n)
            Next n
            If Char_To_Code > 0 Then
                sBuffer = sBuffer & Chr(Char_To_Code)
            Else
                ' A zero XOR result is replaced by a marker string instead of a NUL character, and
                ' the marker's characters are turned into digits in the next loop like any others.
                sBuffer = sBuffer & "%$0$%"
            End If
        Next i


        For i = 1 To Len(sBuffer)
            ' Each buffer character becomes its decimal code with no separator. For example, codes
            ' 17 and 5 give "175", which is why SSPZugriff_Check tests the key with IsNumeric.
            strKassID = strKassID & Asc(Mid(sBuffer, i, 1))
        Next

        sBuffer = strKassID

        RegKey_Erzeugen = sBuffer

    End Function

    ''' <summary>
    ''' Expects a plain token from SSPToken with a four-character version type. There the only
    ''' capital L begins "LASTWEBCHECK:" at index 40, and the first 53 characters run up to its
    ''' colon. The rest is replaced by today's date and "+++Zugriff:Erlaubt+++", so any appended key
    ''' or denial is dropped. Any other input returns "Failed".
    ''' </summary>
    Private Function AktuellenZugriff_StringSetzen(strString As String) As String
        Dim iNewZugriff As Integer
        Dim strNewInsertString As String
        AktuellenZugriff_StringSetzen = "Failed"

        Try
            iNewZugriff = strString.LastIndexOf("L")
            If iNewZugriff <> 40 Then Exit Function
            strNewInsertString = Left(strString, 53) & CStr(Now.Date) & "+++Zugriff:Erlaubt+++"
            AktuellenZugriff_StringSetzen = strNewInsertString

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' The layout here fixes the offsets that SSPZugriff_Check, InstallDate_Auslesen and
    ''' AktuellenZugriff_StringSetzen read: version type at positions 9 to 12, and install date
    ''' starting right after "INSTALLDATE:".
    ''' </summary>
    Private Function SSPToken(strVersionsArt As String, dInstallDate As Date) As String
        SSPToken = "VERSION:" & strVersionsArt & "+++INSTALLDATE:" & Format(dInstallDate, "dd.MM.yyyy") &
            "+++LASTWEBCHECK:" & Format(Now.Date, "dd.MM.yyyy") & "+++Zugriff:Erlaubt+++"
    End Function

    ''' <summary>
    ''' Returns the install date from this PC's token. It returns the current date and time when
    ''' there is no connection, no row or a null token, or when the date text cannot be converted
    ''' and the exception is logged.
    ''' </summary>
    Public Function InstallDate_Auslesen(strBackendDB_Daten As String) As Date

        Dim strCheckQuery As String
        Dim strToken As String = String.Empty
        Dim iDatumPos As Integer = Nothing
        Dim dbReaderTokenRead As OleDbDataReader

        InstallDate_Auslesen = Now

        Try
            If DatDatenCon_Open(strBackendDB_Daten) = False Then Exit Function
            strCheckQuery = "SELECT tblOptionen_User.PCID, tblOptionen_User.RegToken FROM tblOptionen_User WHERE (((tblOptionen_User.PCID) = @PCID));"
            Dim cmdTokenRead As New OleDbCommand(strCheckQuery, conDatDaten)
            cmdTokenRead.Parameters.Add(New OleDbParameter("@IDKey", My.MySettings.Default.PCName))
            dbReaderTokenRead = cmdTokenRead.ExecuteReader
            While dbReaderTokenRead.Read
                If dbReaderTokenRead.HasRows = True Then
                    If Not DBNull.Value.Equals(dbReaderTokenRead("RegToken")) Then
                        strToken = CStr(dbReaderTokenRead("RegToken"))
                    Else
                        strToken = ""

                    End If
                End If
            End While
            dbReaderTokenRead.Close()
            If strToken <> "" Then
                strToken = EncodeString(strToken, password)
                iDatumPos = strToken.LastIndexOf("I")
                InstallDate_Auslesen = Mid(strToken, iDatumPos + 13, 10)

            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Function

    Public Sub ProgVers_Save(strBackendDB_Daten As String)
        Dim strAccessQuery As String
        Dim objUp As New ClsUpdate

        Try
            If DatDatenCon_Open(strBackendDB_Daten) = False Then Exit Sub
            strAccessQuery = "UPDATE tblOptionen_User SET tblOptionen_User.ProgVersion = @ProgVersion WHERE tblOptionen_User.PCID = @PCID"
            Dim cmdProgVers As New OleDbCommand(strAccessQuery, conDatDaten)
            ' The version is stored in scrambled form, using the same key as the tokens.
            cmdProgVers.Parameters.Add(New OleDbParameter("@ProgVersion", DecodeString(My.MySettings.Default.ProgVersion, password)))
            cmdProgVers.Parameters.Add(New OleDbParameter("@PCID", My.MySettings.Default.PCName))
            cmdProgVers.ExecuteNonQuery()
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Marks this PC as locked by rewriting its token's access part. "...+++Zugriff:Erlaubt+++"
    ''' becomes "...+++Zugriff:Verweigert+++", and any appended key is dropped. The result is
    ''' scrambled and saved through SperrToken_Save.
    ''' </summary>
    Public Sub AccessProg_Systemsperre_setzen()
        Dim strToken As String = String.Empty
        Dim iZurPos As Integer
        Dim strNewToken As String = String.Empty

        Try
            strToken = BackendDB_TokenRead(frmProgStart.FirstDBSave)
            ' When BackendDB_TokenRead returns "Failed" there is no Z, so the index is -1 and Left
            ' throws. The exception is logged and nothing is saved.
            iZurPos = strToken.LastIndexOf("Z")
            strNewToken = Left(strToken, iZurPos) & "Zugriff:Verweigert+++"
            strNewToken = DecodeString(strNewToken, VerschluesselungsPasswort)
            SperrToken_Save(frmProgStart.FirstDBSave, strNewToken)

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Ensures a folder named "Update" exists beside the backend database file. Returns True when
    ''' it already existed or was created, and False after a logged error.
    ''' </summary>
    Public Function Update_Verzeichnis() As Boolean
        Dim strDatenbankPfad As String = Nothing

        Try
            Update_Verzeichnis = False
            strDatenbankPfad = System.IO.Path.GetDirectoryName(frmProgStart.FirstDBSave) & "\"
            If Not System.IO.Directory.Exists(strDatenbankPfad & "Update") Then
                My.Computer.FileSystem.CreateDirectory(strDatenbankPfad & "Update")
            End If
            Update_Verzeichnis = True

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Function


    ''' <summary>
    ''' The value is the security identifier of the signed-in Windows account, so it follows the
    ''' user account rather than the machine.
    ''' </summary>
    Public Function GetHardwareID() As String
        Dim wi As System.Security.Principal.WindowsIdentity
        wi = System.Security.Principal.WindowsIdentity.GetCurrent
        Dim Sid As String = wi.User.Value
        GetHardwareID = Sid
    End Function

    ''' <summary>
    ''' Fills the whole tblOptionen_User table just to read its column names, then compares each
    ''' name case-sensitively with sFieldName. Returns False when the connection cannot be opened or
    ''' an error is logged.
    ''' </summary>
    Private Function TabellenFelder_Check(strBackendDB_Daten As String, sFieldName As String) As Boolean
        TabellenFelder_Check = False
        Dim ds As DataSet = New DataSet
        Dim sSql As String

        Try
            If DatDatenCon_Open(strBackendDB_Daten) = False Then Exit Function
            sSql = "SELECT * from tblOptionen_User"
            Dim cmd As OleDbCommand = New OleDbCommand(sSql, conDatDaten)
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
            da.Fill(ds, "tblOptionen_User")

            For Each dataTable As DataTable In ds.Tables
                For Each column As DataColumn In dataTable.Columns
                    If column.ColumnName = sFieldName Then
                        TabellenFelder_Check = True
                        Exit For
                    Else
                        TabellenFelder_Check = False
                    End If
                Next
            Next

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Appends eight random characters from letters and digits, records the builder in allocated
    ''' and returns its text. AddUser combines it with the register number and ddMMyy, giving for
    ''' example "XXXXXXXX-4-ddMMyy" for register 4.
    ''' </summary>
    Public Function GenerateKassID() As String
        Dim syllables = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        Dim random = New Random()
        Dim sb = New StringBuilder()

        Do
            For i = 1 To 8
                Dim index = random.Next(0, 35)
                sb.Append(syllables.Substring(index, 1))
            Next
        Loop While allocated.Contains(sb)

        allocated.Add(sb)

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Inserts one row for this PC through a DataAdapter on the already-open conDatDaten. The
    ''' command builder derives the INSERT from the columns of the filter query. Errors are logged
    ''' with the method name and are not passed back to the caller.
    ''' </summary>
    Private Sub AddUser(lIDOPT As Integer, iKassenNr As Integer, sToken As String, bExistKassenID As Byte, bExistKassenChange As Byte, iKassenIDNewChange As Integer)

        Try
            Dim daAllgRechte As OleDbDataAdapter
            Dim dsAllgRechte As New DataSet
            Dim dtAllgRechte As DataTable
            Dim drAllgRechte As DataRow
            daAllgRechte = New OleDbDataAdapter("SELECT * FROM tblOptionen_User where LfdUsID = 0", conDatDaten)
            Dim cbr As OleDbCommandBuilder = New OleDbCommandBuilder(daAllgRechte)
            daAllgRechte.Fill(dsAllgRechte, "DT_OptionenUser")
            dtAllgRechte = dsAllgRechte.Tables("DT_OptionenUser")
            drAllgRechte = dtAllgRechte.NewRow
            drAllgRechte("Opt_Id") = lIDOPT
            drAllgRechte("PCID") = My.MySettings.Default.PCName
            drAllgRechte("KassenNr") = iKassenNr
            drAllgRechte("RegToken") = sToken
            ' KassenID is only written when the caller found that column, because assigning a
            ' missing column throws.
            If bExistKassenID = 1 Then
                drAllgRechte("KassenID") = GenerateKassID() & "-" & iKassenNr & "-" & Format(Date.Now, "ddMMyy")
            End If
            ' The install date, first history line and KassenGuid are set only for a genuinely new
            ' register with history support, not when the row came from a replacement.
            If bExistKassenChange = 1 And iKassenIDNewChange = 0 Then
                drAllgRechte("KasseInstall") = Format(Date.Now(), "dd.MM.yyyy")
                Dim strKassHistorie As String = "Kasse mit der LfdKassen-Nummer: " & iKassenNr & " am " & Format(Date.Now, "dd.MM.yyyy") &
                    " auf dem PC: " & My.MySettings.Default.PCName & " in Betrieb genommen." & vbNewLine
                drAllgRechte("KassWechselHistorie") = strKassHistorie
                drAllgRechte("KassenGuid") = Guid.NewGuid.ToString
            End If
            drAllgRechte("DigZugFeRD") = True
            drAllgRechte("DigRePrint") = True
            drAllgRechte("DigTAPrint") = True
            dtAllgRechte.Rows.Add(drAllgRechte)

            ' Update sends only the single added row, as an INSERT generated by the command
            ' builder.
            daAllgRechte.Update(dsAllgRechte, "DT_OptionenUser")
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace & vbNewLine & "Fehler in AddUser")

        End Try

    End Sub


End Class
