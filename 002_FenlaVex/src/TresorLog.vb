' Stores log records in a password-protected database file through the ACE OLE DB provider, and
' reads them back. It covers a user log, article and customer master-data change logs, a register
' security log, a TSE transaction log and a TSE outage/activation table. To write, callers set the
' scalar properties, call ColLogDatenSave_Fill to snapshot them into colLogDatenSave, and then
' call one of the *Write methods or TSEOutGrund_Fill, which inserts every queued record into its
' table. To read, ColLogDaten_Fill or GetTSELogDaten load rows into colLogDaten under keys "1"
' upward, and ColLogRead copies one of them back into the property fields. Most methods catch
' errors, show them in a message box and return their default result.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports System.Security
Imports System.Data.OleDb.OleDbConnection
Imports System.Data.OleDb.OleDbException
Imports System.Windows.Forms
Imports System.Data.Common.DbDataAdapter
Imports System.Data
Imports System.DBNull
''' <summary>
''' The ComClass attribute exposes the class to COM using the three GUID constants below; COM
''' clients bind to these identifiers, so they must not change once clients are registered.
''' </summary>
<ComClass(TresorLog.ClassId, TresorLog.InterfaceId, TresorLog.EventsId)> _
Public Class TresorLog
    Public Const ClassId As String = "3A3E6D42-03EF-4648-B267-54146BD4AB0F"
    Public Const InterfaceId As String = "0E140F28-39F6-4CEA-96E4-E52F2766AF9C"
    Public Const EventsId As String = "020DBABE-9D6D-47FD-9626-FD07495556F0"

    ''' <summary>
    ''' Records read from the database by ColLogDaten_Fill or GetTSELogDaten, stored under the
    ''' string keys "1", "2", … in read order; ColLogRead fetches one by that key.
    ''' </summary>
    Public colLogDaten As New Collection
    ''' <summary>
    ''' Records queued for writing: ColLogDatenSave_Fill appends to it, and each *Write method
    ''' inserts all of its items into one table. No write method clears it, so calling a second
    ''' writer without ColLogDatenSave_Anlegen writes the same records again.
    ''' </summary>
    Public colLogDatenSave As New Collection


    ''' <summary>
    ''' One log record, shared by all tables. Each table uses only some fields, and some fields
    ''' change meaning by table: iPCKennung is written to the Benutzer column of the change logs,
    ''' and iOutTime holds OutTime, TSEOnTime or LogTime depending on which reader filled it.
    ''' </summary>
    Private Class InitLogProtClass
        Public iLogTime As DateTime
        Public iPCKennung As String
        Public iUserName As String
        Public iProgFunktion As String
        Public iLogInfo As String
        Public iArtikelNr As String
        Public iChangeTyp As Byte
        Public iArtikelID As Integer            'Neu für Artikelstammprotokoll
        Public iKundenNr As String              'Neu für Kundenstammprotokoll
        Public iKundenID As Integer
        ''' <summary>
        ''' Filled from the LfdID column on read; the write methods never set it because the
        ''' database assigns LfdID.
        ''' </summary>
        Public iLogID As Integer                'Nach der ID kann sortiert werden.

        'Neu TSE Komponents
        Public iTSESerialNo As String
        Public iTSEError As String
        Public iTSETransactNo As Integer
        Public iSigCounter As Integer
        Public iSignatur As String
        Public iFinishTrans As Date
        Public iStartTrans As Date
        Public iTSEID As Integer
        Public iProcessData As String
        Public iProcessTypeID As Byte
        Public iKassenID As String
        Public iTransaktionsTypID As Byte
        Public iUniqueID As String
        Public iPublicKey As String
        Public iOutTime As DateTime
        ''' <summary>
        ''' 1 marks a tblLogTSEOut row that carries a TSEOnTime, 0 one that does not; only
        ''' ColLogDaten_Fill with mode 6 sets it.
        ''' </summary>
        Public iRowColor As Byte
    End Class

    ''' <summary>
    ''' One connection shared by every method. LogConnectionOpen opens it on first use and leaves it
    ''' open, so later calls reuse it until AccLogCon_Close.
    ''' </summary>
    Public conLog As OleDbConnection = New OleDbConnection

    ''' <summary>
    ''' Backing fields of the public properties. ColLogDatenSave_Fill copies them into a queued
    ''' record, and ColLogRead overwrites them from a stored one.
    ''' </summary>
    Private LogTimeValue As Date
    Private PCKennungValue As String
    Private sUserName_ As String
    Private ProgFunktionValue_ As String
    Private LogInfoValue_ As String
    Private ArtikelNrValue As String
    Private ChangeTypValue As Byte
    Private ArtikelIDValue As Integer
    Private KundenIDValue As Integer
    Private KundenNrValue As String
    Private _iLogID As Integer

    'Neu in CashPro TSE Variablen
    Private TSESerialNo_ As String
    Private TSEError_ As String
    Private TSETransactNo_ As Integer
    Private iSigCounter_ As Integer
    Private sSignatur_ As String
    Private dFinishTrans_ As Date
    Private dStartTrans_ As Date
    Private iTSEID_ As Integer
    Private sProcessData_ As String
    Private bProcessTypeID_ As Byte
    Private sKassenID_ As String
    Private bTransaktionsTypID_ As Byte

    Private sUniqueID_ As String
    Private sPublicKey_ As String
    Private dOutTime_ As Date
    Private bRowColor_ As Byte
    ''' <summary>
    ''' Opens the log database at the given path and, on success, stores the path in
    ''' My.Settings.glDBLogPath, which all methods without a path argument use. On failure it
    ''' returns the function's default value, False.
    ''' </summary>
    Public Function AccLogCon_Open(ByVal sBackendPath As String) As Boolean
        If LogConnectionOpen(sBackendPath) Then
            My.Settings.glDBLogPath = sBackendPath
            Return True
        End If
        Return AccLogCon_Open
    End Function
    ''' <summary>
    ''' Closes and disposes the shared connection; every other method reopens it through
    ''' LogConnectionOpen.
    ''' </summary>
    Public Sub AccLogCon_Close()
        conLog.Close()
        conLog.Dispose()
    End Sub
    ''' <summary>
    ''' Returns True when the connection is usable. If it is already open, the path argument is
    ''' ignored, so a method that passes another database path only reaches that file while the
    ''' connection is closed.
    ''' </summary>
    Private Function LogConnectionOpen(ByVal sBackendPath As String) As Boolean
        LogConnectionOpen = False
        Try
            If conLog.State = ConnectionState.Open Then

            Else
                ' The database password comes from My.Settings.TresorPassword and is placed in the
                ' provider's database-password property of the connection string.
                conLog.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";" & "Jet OLEDB:Database Password=" & My.Settings.TresorPassword & ""
                conLog.Open()

            End If
            LogConnectionOpen = True
        Catch ex As Exception
            ' Any open failure, such as a missing file or a wrong password, is shown to the user
            ' and leaves the result False.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - LogConnectionOpen")
        End Try
    End Function

    ''' <summary>
    ''' Inserts every record queued in colLogDatenSave into tblLogProtokoll, using only time, PC,
    ''' user, program-function and info fields. Returns True only when the update call completes.
    ''' </summary>
    Public Function UserLogWrite() As Boolean
        UserLogWrite = False
        Dim dsLogDatenSave As DataSet
        Dim dtLogDatenSave As DataTable
        Dim drLogDatenSave As DataRow
        Dim daLogDatenSave As OleDbDataAdapter
        Dim cmLogDatenSave As OleDbCommandBuilder
        Dim colLogDatenSave_ As InitLogProtClass

        Try
            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                dsLogDatenSave = New DataSet
                ' The SELECT gives the DataTable the table's columns, and the command builder
                ' creates the INSERT from it; the LfdID = 0 filter limits which existing rows are
                ' loaded.
                daLogDatenSave = New OleDbDataAdapter("SELECT * FROM tblLogProtokoll where LfdID = 0", conLog)
                cmLogDatenSave = New OleDbCommandBuilder(daLogDatenSave)
                daLogDatenSave.Fill(dsLogDatenSave, "DT_LogProtokoll")
                dtLogDatenSave = dsLogDatenSave.Tables("DT_LogProtokoll")

                ' The loop variable is typed InitLogProtClass, so each Collection item is cast on
                ' the way; an item of another type throws and ends up in the Catch.
                For Each colLogDatenSave_ In colLogDatenSave
                    drLogDatenSave = dtLogDatenSave.NewRow
                    drLogDatenSave("LogTime") = colLogDatenSave_.iLogTime
                    drLogDatenSave("PCKennung") = colLogDatenSave_.iPCKennung
                    drLogDatenSave("UserName") = colLogDatenSave_.iUserName
                    drLogDatenSave("ProgFunktion") = colLogDatenSave_.iProgFunktion
                    drLogDatenSave("LogInfo") = colLogDatenSave_.iLogInfo
                    dtLogDatenSave.Rows.Add(drLogDatenSave)
                Next
                ' Update sends one INSERT per row added above; rows keep their Added state only
                ' until this call.
                daLogDatenSave.Update(dsLogDatenSave, "DT_LogProtokoll")
                UserLogWrite = True
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - LogDB_UserLogWrite")
        End Try
    End Function

    ''' <summary>
    ''' Inserts every queued record into tblLogTSE. Start and finish times are written only when
    ''' they are later than the first day of 2000, so a record whose times were never set
    ''' (Date.MinValue) leaves those columns unset.
    ''' </summary>
    Public Function TSELogWrite() As Boolean
        Dim dsLogDatenSave As DataSet
        Dim dtLogDatenSave As DataTable
        Dim drLogDatenSave As DataRow
        Dim daLogDatenSave As OleDbDataAdapter
        Dim cmLogDatenSave As OleDbCommandBuilder

        TSELogWrite = False
        Try
            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                dsLogDatenSave = New DataSet
                daLogDatenSave = New OleDbDataAdapter("SELECT * FROM tblLogTSE where LfdID = 0", conLog)
                cmLogDatenSave = New OleDbCommandBuilder(daLogDatenSave)
                daLogDatenSave.Fill(dsLogDatenSave, "DT_LogTSE")
                dtLogDatenSave = dsLogDatenSave.Tables("DT_LogTSE")

                For Each colLogDatenSave_ As InitLogProtClass In colLogDatenSave
                    If colLogDatenSave_.iTransaktionsTypID = 2281 Then
                        MsgBox("Datensatz in Logdatei gespeichert")
                    End If
                    drLogDatenSave = dtLogDatenSave.NewRow
                    drLogDatenSave("LogTime") = colLogDatenSave_.iLogTime
                    ' tblLogTSE names its PC column PCID, not PCKennung as in tblLogProtokoll.
                    drLogDatenSave("PCID") = colLogDatenSave_.iPCKennung
                    drLogDatenSave("UserName") = colLogDatenSave_.iUserName
                    drLogDatenSave("ProcessTypeID") = colLogDatenSave_.iProcessTypeID
                    drLogDatenSave("ProcessData") = colLogDatenSave_.iProcessData
                    drLogDatenSave("TSE_ID") = colLogDatenSave_.iTSEID
                    ' Example: a record whose iStartTrans is still Date.MinValue fails the test,
                    ' and TSE_StartTrans stays unassigned in the new row.
                    If colLogDatenSave_.iStartTrans > #1/1/2000# Then drLogDatenSave("TSE_StartTrans") = colLogDatenSave_.iStartTrans
                    If colLogDatenSave_.iFinishTrans > #1/1/2000# Then drLogDatenSave("TSE_FinishTrans") = colLogDatenSave_.iFinishTrans
                    drLogDatenSave("TSE_Signatur") = colLogDatenSave_.iSignatur
                    drLogDatenSave("TSE_SigCounter") = colLogDatenSave_.iSigCounter
                    drLogDatenSave("TSE_TransactionNo") = colLogDatenSave_.iTSETransactNo
                    drLogDatenSave("TSE_Error") = colLogDatenSave_.iTSEError
                    drLogDatenSave("TSE_SerialNumber") = colLogDatenSave_.iTSESerialNo
                    drLogDatenSave("KassenID") = colLogDatenSave_.iKassenID
                    drLogDatenSave("TransaktionsTypID") = colLogDatenSave_.iTransaktionsTypID
                    ' These column names are spelled as in tblLogTSE (Loginfo, ProgFunction); the
                    ' reading methods use the same names to read them back.
                    drLogDatenSave("Loginfo") = colLogDatenSave_.iLogInfo
                    drLogDatenSave("ProgFunction") = colLogDatenSave_.iProgFunktion
                    dtLogDatenSave.Rows.Add(drLogDatenSave)
                Next
                daLogDatenSave.Update(dsLogDatenSave, "DT_LogTSE")
                TSELogWrite = True
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - LogDB_TSELogWrite")
        End Try
    End Function
    ''' <summary>
    ''' Inserts every queued record into tblKassSicherheit. It is the same pattern as TSELogWrite,
    ''' but with different column names and no serial-number, register, info or program-function
    ''' columns beyond those shown.
    ''' </summary>
    Public Function KassenLogWrite() As Boolean
        Dim dsLogDatenSave As DataSet
        Dim dtLogDatenSave As DataTable
        Dim drLogDatenSave As DataRow
        Dim daLogDatenSave As OleDbDataAdapter
        Dim cmLogDatenSave As OleDbCommandBuilder

        KassenLogWrite = False
        Try
            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                dsLogDatenSave = New DataSet
                daLogDatenSave = New OleDbDataAdapter("SELECT * FROM tblKassSicherheit where LfdID = 0", conLog)
                cmLogDatenSave = New OleDbCommandBuilder(daLogDatenSave)
                daLogDatenSave.Fill(dsLogDatenSave, "DT_KassSicherheit")
                dtLogDatenSave = dsLogDatenSave.Tables("DT_KassSicherheit")

                For Each colLogDatenSave_ As InitLogProtClass In colLogDatenSave
                    drLogDatenSave = dtLogDatenSave.NewRow
                    drLogDatenSave("LogTime") = colLogDatenSave_.iLogTime
                    drLogDatenSave("PCID") = colLogDatenSave_.iPCKennung
                    drLogDatenSave("UserName") = colLogDatenSave_.iUserName
                    ' In this table the info text goes to Bemerkung, and ColLogDaten_Fill mode 3
                    ' reads it back from there into iLogInfo.
                    drLogDatenSave("Bemerkung") = colLogDatenSave_.iLogInfo
                    drLogDatenSave("TSE_ProcessTypeID") = colLogDatenSave_.iProcessTypeID
                    drLogDatenSave("TSE_ProcessData") = colLogDatenSave_.iProcessData
                    drLogDatenSave("TSE_ID") = colLogDatenSave_.iTSEID

                    ' As in TSELogWrite, unset transaction times (not later than the first day of
                    ' 2000) are not written.
                    If colLogDatenSave_.iStartTrans > #1/1/2000# Then drLogDatenSave("TSE_StartTrans") = colLogDatenSave_.iStartTrans
                    If colLogDatenSave_.iFinishTrans > #1/1/2000# Then drLogDatenSave("TSE_FinishTrans") = colLogDatenSave_.iFinishTrans

                    drLogDatenSave("TSE_Signatur") = colLogDatenSave_.iSignatur
                    ' The counter and transaction-number columns here are TSE_SignaturCounter and
                    ' TSE_TransaktionsNr, which differ from tblLogTSE's TSE_SigCounter and
                    ' TSE_TransactionNo.
                    drLogDatenSave("TSE_SignaturCounter") = colLogDatenSave_.iSigCounter
                    drLogDatenSave("TSE_TransaktionsNr") = colLogDatenSave_.iTSETransactNo
                    drLogDatenSave("TSE_Error") = colLogDatenSave_.iTSEError
                    drLogDatenSave("TransaktionstypID") = colLogDatenSave_.iTransaktionsTypID
                    dtLogDatenSave.Rows.Add(drLogDatenSave)
                Next
                daLogDatenSave.Update(dsLogDatenSave, "DT_KassSicherheit")
                KassenLogWrite = True
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - KassenLogWrite")
        End Try
    End Function

    ''' <summary>
    ''' Inserts every queued record into the article change log tblDtsProtokoll: the article number
    ''' goes to Bezeichner and the article ID to DTSID.
    ''' </summary>
    Public Function ArtikelStammLogWrite() As Boolean
        Dim dsDtsProtokoll As DataSet
        Dim dtDtsProtokoll As DataTable
        Dim drDtsProtokoll As DataRow
        Dim daDtsProtokoll As OleDbDataAdapter
        Dim cmDtsProtokoll As OleDbCommandBuilder
        Dim colArtikelStammSave_ As InitLogProtClass
        ArtikelStammLogWrite = False
        Try
            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                dsDtsProtokoll = New DataSet
                daDtsProtokoll = New OleDbDataAdapter("SELECT * FROM tblDtsProtokoll where LfdID = 0", conLog)
                cmDtsProtokoll = New OleDbCommandBuilder(daDtsProtokoll)
                daDtsProtokoll.Fill(dsDtsProtokoll, "DT_DtsProtokoll")
                dtDtsProtokoll = dsDtsProtokoll.Tables("DT_DtsProtokoll")
                For Each colArtikelStammSave_ In colLogDatenSave
                    drDtsProtokoll = dtDtsProtokoll.NewRow
                    drDtsProtokoll("AenderungsDate") = colArtikelStammSave_.iLogTime
                    drDtsProtokoll("Bezeichner") = colArtikelStammSave_.iArtikelNr
                    drDtsProtokoll("Aenderungen") = colArtikelStammSave_.iLogInfo
                    drDtsProtokoll("Typ") = colArtikelStammSave_.iChangeTyp
                    ' Benutzer receives the PCKennung value. ColLogDaten_Fill mode 2 reads
                    ' Benutzer back into iUserName, so the value set through PCKennung comes back
                    ' through LogUserName.
                    drDtsProtokoll("Benutzer") = colArtikelStammSave_.iPCKennung
                    drDtsProtokoll("DTSID") = colArtikelStammSave_.iArtikelID
                    dtDtsProtokoll.Rows.Add(drDtsProtokoll)
                Next
                daDtsProtokoll.Update(dsDtsProtokoll, "DT_DtsProtokoll")
                ArtikelStammLogWrite = True
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - KassenLogWrite")
        End Try
    End Function

    ''' <summary>
    ''' Inserts every queued record into the customer change log tblKdnProtokoll. It mirrors
    ''' ArtikelStammLogWrite but uses customer number and ID, and a column named ChangeTyp instead
    ''' of Typ.
    ''' </summary>
    Public Function KundenStammLogWrite() As Boolean
        Dim dsKdnProtokoll As DataSet
        Dim dtKdnProtokoll As DataTable
        Dim drKdnProtokoll As DataRow
        Dim daKdnProtokoll As OleDbDataAdapter
        Dim cmKdnProtokoll As OleDbCommandBuilder
        Dim colKundenStammSave_ As InitLogProtClass
        KundenStammLogWrite = False
        Try
            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                dsKdnProtokoll = New DataSet
                daKdnProtokoll = New OleDbDataAdapter("SELECT * FROM tblKdnProtokoll where LfdID = 0", conLog)
                cmKdnProtokoll = New OleDbCommandBuilder(daKdnProtokoll)
                daKdnProtokoll.Fill(dsKdnProtokoll, "DT_KdnProtokoll")
                dtKdnProtokoll = dsKdnProtokoll.Tables("DT_KdnProtokoll")
                For Each colKundenStammSave_ In colLogDatenSave
                    drKdnProtokoll = dtKdnProtokoll.NewRow
                    drKdnProtokoll("AenderungsDate") = colKundenStammSave_.iLogTime
                    drKdnProtokoll("Bezeichner") = colKundenStammSave_.iKundenNr
                    drKdnProtokoll("Aenderungen") = colKundenStammSave_.iLogInfo
                    drKdnProtokoll("ChangeTyp") = colKundenStammSave_.iChangeTyp
                    drKdnProtokoll("Benutzer") = colKundenStammSave_.iPCKennung
                    drKdnProtokoll("KdnID") = colKundenStammSave_.iKundenID
                    dtKdnProtokoll.Rows.Add(drKdnProtokoll)
                Next
                daKdnProtokoll.Update(dsKdnProtokoll, "DT_KdnProtokoll")
                KundenStammLogWrite = True
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - KundenStammLogWrite")
        End Try
    End Function
    ''' <summary>
    ''' Inserts every queued record into tblLogTSEOut as an outage entry, with the info text as
    ''' OutGrund and iOutTime as OutTime. TSEOnTime is not written, and TSELogInfo relies on that to
    ''' tell outage rows from activation rows.
    ''' </summary>
    Public Function TSEOutGrund_Fill() As Boolean
        Dim dsTSEOut As DataSet
        Dim dtTSEOut As DataTable
        Dim drTSEOut As DataRow
        Dim daTSEOut As OleDbDataAdapter
        Dim cmTSEOut As OleDbCommandBuilder
        Dim colTSEOut_ As InitLogProtClass

        TSEOutGrund_Fill = False
        Try
            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                dsTSEOut = New DataSet
                daTSEOut = New OleDbDataAdapter("SELECT * FROM tblLogTSEOut where LfdID = 0", conLog)
                cmTSEOut = New OleDbCommandBuilder(daTSEOut)
                daTSEOut.Fill(dsTSEOut, "DT_TSEOut")
                dtTSEOut = dsTSEOut.Tables("DT_TSEOut")
                For Each colTSEOut_ In colLogDatenSave
                    drTSEOut = dtTSEOut.NewRow
                    drTSEOut("TSEID") = colTSEOut_.iTSEID
                    drTSEOut("SerialNumber") = colTSEOut_.iTSESerialNo
                    drTSEOut("UniqueID") = colTSEOut_.iUniqueID
                    drTSEOut("PublicKey") = colTSEOut_.iPublicKey
                    drTSEOut("OutTime") = colTSEOut_.iOutTime
                    drTSEOut("OutGrund") = colTSEOut_.iLogInfo
                    drTSEOut("OutProgFunction") = colTSEOut_.iProgFunktion
                    drTSEOut("KassenID") = colTSEOut_.iKassenID
                    drTSEOut("UserName") = colTSEOut_.iUserName
                    dtTSEOut.Rows.Add(drTSEOut)
                Next
                daTSEOut.Update(dsTSEOut, "DT_TSEOut")
                TSEOutGrund_Fill = True

            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - KundenStammLogWrite")
        End Try
    End Function
    ''' <summary>
    ''' Writes a "TSE Aktiv" row to tblLogTSEOut for a register unless the register's newest row
    ''' already has a TSEOnTime. Returns True only when it inserted a row.
    ''' </summary>
    Public Function TSELogInfo(ByVal sKassenID As String,
                               ByVal lTSEID As Integer,
                               ByVal sSerialNo As String,
                               ByVal sUniqueID As String,
                               ByVal sPublicKey As String,
                               ByVal sUserName As String) As Boolean
        TSELogInfo = False

        ' Starts at 0; it is set to 1 to request the insert.
        Dim i As Byte

        Dim sSql As String
        Dim cmdLogReader As OleDbDataReader
        Dim txtTimeStamp As String
        sSql = Nothing
        Try
            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                ' The rows are ordered by LfdID descending, so the single Read below sees the
                ' register's most recent entry.
                sSql = "SELECT tblLogTSEOut.KassenID, tblLogTSEOut.LfdID, tblLogTSEOut.TSEOnTime, tblLogTSEOut.OutTime " &
                       "FROM tblLogTSEOut " &
                       "WHERE tblLogTSEOut.KassenID=@KassenID " &
                       "ORDER BY tblLogTSEOut.LfdID DESC;"

                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)
                ' OLE DB binds parameters by position, not by name, so the order of Parameters.Add
                ' calls must match the order of the placeholders in the SQL.
                cmdLog.Parameters.Add(New OleDbParameter("@KassenID", sKassenID))
                Dim daLogRead As OleDbDataAdapter = New OleDbDataAdapter(cmdLog)
                cmdLogReader = cmdLog.ExecuteReader()
                cmdLogReader.Read()
                ' Example: if the newest row for the register was written by TSEOutGrund_Fill, its
                ' TSEOnTime is empty, i becomes 1 and an activation row follows. If the newest row
                ' already has a TSEOnTime, nothing is written and the function returns False.
                If Not cmdLogReader.HasRows Then
                    i = 1
                Else
                    If Not IsDate(cmdLogReader("TSEOnTime")) Then
                        i = 1
                    End If
                End If
                ' The command object is reused for the INSERT, so the old @KassenID must be
                ' removed. The reader must also be closed before the same connection can execute
                ' another command.
                cmdLog.Parameters.Clear()
                cmdLogReader.Close()
                If i = 1 Then
                    sSql = "INSERT INTO tblLogTSEOut (TSEID, SerialNumber, UniqueID, PublicKey, KassenID, OutGrund, UserName, TSEOnTime, OutProgFunction) " &
                           "Values (@TSEID, @SerialNo, @UniqueID, @PublicKey, @KassenID, @OutGrund, @UserName, @dTimeStamp, @ProgFunction)"
                    cmdLog.CommandText = sSql
                    cmdLog.Parameters.Add(New OleDbParameter("@TSEID", lTSEID))
                    cmdLog.Parameters.Add(New OleDbParameter("@SerialNo", sSerialNo))
                    cmdLog.Parameters.Add(New OleDbParameter("@UniqueID", sUniqueID))
                    cmdLog.Parameters.Add(New OleDbParameter("@PublicKey", sPublicKey))
                    cmdLog.Parameters.Add(New OleDbParameter("@KassenID", sKassenID))
                    cmdLog.Parameters.Add(New OleDbParameter("@OutGrund", "TSE Aktiv"))
                    cmdLog.Parameters.Add(New OleDbParameter("@UserName", sUserName))
                    ' Builds a text timestamp from today's date and the current time of day; each
                    ' part is turned into text using the current culture's date format, and the
                    ' database converts it when storing TSEOnTime.
                    txtTimeStamp = CDate(Format(Date.Now, "yyyy-MM-dd")) & " " & TimeOfDay
                    cmdLog.Parameters.Add(New OleDbParameter("@dTimeStamp", txtTimeStamp))
                    cmdLog.Parameters.Add(New OleDbParameter("@ProgFunction", "CashPro-ProgrammStart"))
                    cmdLog.ExecuteNonQuery()
                    TSELogInfo = True
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - TSELogInfo")
        End Try
    End Function

    ''' <summary>
    ''' Loads the last tblLogTSE row with the given transaction number into the start time, process
    ''' type, transaction type, program function and info fields. If no row matches, these fields
    ''' keep their previous values. It returns True whenever no exception occurs, even if the
    ''' connection could not be opened.
    ''' </summary>
    Public Function GetOpenTransaktionNo(ByVal lTransactNo As Integer) As Boolean
        GetOpenTransaktionNo = False
        Dim sSql As String
        Dim cmdLogReader As OleDbDataReader = Nothing
        Dim daLogRead As OleDbDataAdapter

        sSql = Nothing
        Try
            ' Clears colLogDaten and resets RowColor to 0 before the lookup.
            ColLogDaten_Anlegen()
            ' The transaction number is an Integer, so it is inserted into the SQL as plain
            ' digits.
            sSql = "SELECT tblLogTSE.ProgFunction, tblLogTSE.ProcessTypeID, tblLogTSE.LogInfo, tblLogTSE.ProcessData, tblLogTSE.KassenID, " &
                   "tblLogTSE.TSE_StartTrans, tblLogTSE.TSE_TransactionNo, tblLogTSE.TransaktionsTypID " &
                   "FROM tblLogTSE " &
                   "WHERE (((tblLogTSE.TSE_TransactionNo)=" & lTransactNo & "));"


            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)
                daLogRead = New OleDbDataAdapter(cmdLog)

                cmdLogReader = cmdLog.ExecuteReader()


                ' Each matching row overwrites the fields, so with several rows the last one read
                ' determines the result.
                While cmdLogReader.Read
                    If cmdLogReader.HasRows Then
                        ' A missing start time becomes Date.MinValue. TSELogWrite and
                        ' KassenLogWrite treat that value as not set and skip the column.
                        If IsDBNull(cmdLogReader("TSE_StartTrans")) Then
                            dStartTrans_ = Date.MinValue
                        Else
                            dStartTrans_ = CDate(cmdLogReader("TSE_StartTrans"))
                        End If
                        bProcessTypeID_ = CByte(cmdLogReader("ProcessTypeID"))
                        bTransaktionsTypID_ = CByte(cmdLogReader("TransaktionsTypID"))
                        ' A null program function or info text becomes Nothing instead of failing
                        ' the string assignment.
                        ProgFunktionValue_ = If(IsDBNull(cmdLogReader("ProgFunction")), Nothing, cmdLogReader("ProgFunction"))
                        LogInfoValue_ = If(IsDBNull(cmdLogReader("LogInfo")), Nothing, cmdLogReader("LogInfo"))
                    Else
                        dStartTrans_ = Date.MinValue
                        bProcessTypeID_ = 0
                        bTransaktionsTypID_ = 0
                        ProgFunktionValue_ = Nothing
                        LogInfoValue_ = Nothing
                    End If
                End While
                cmdLogReader.Close()
            End If
            GetOpenTransaktionNo = True
            Exit Function
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - GetOpenTransaktionNo")
        Finally
            ' Finally also runs after the Exit Function above, so the reader is closed on the
            ' success path as well as after an error.
            If cmdLogReader IsNot Nothing Then cmdLogReader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Replaces colLogDaten with an empty collection. Call it before ColLogDaten_Fill or
    ''' GetTSELogDaten, which add keys from "1" upward and would fail on keys already present.
    ''' </summary>
    Public Sub ColLogDaten_Anlegen()
        colLogDaten = New Collection
        RowColor = 0
    End Sub
    ''' <summary>
    ''' Empties the write queue. Call it before queuing a new batch, because the writers leave the
    ''' queue as it is.
    ''' </summary>
    Public Sub ColLogDatenSave_Anlegen()
        colLogDatenSave = New Collection
    End Sub
    ''' <summary>
    ''' Snapshots the current property values into a new record and appends it to colLogDatenSave
    ''' under key sID. A duplicate sID makes Collection.Add throw, which is caught and shown, and
    ''' the record is not queued. LogID and RowColor are not copied.
    ''' </summary>
    Public Sub ColLogDatenSave_Fill(ByVal sID As String)
        Try
            Dim initColLogDaten As InitLogProtClass = New InitLogProtClass
            initColLogDaten.iLogTime = LogTimeValue
            initColLogDaten.iPCKennung = PCKennungValue
            initColLogDaten.iUserName = sUserName_
            initColLogDaten.iProgFunktion = ProgFunktionValue_
            initColLogDaten.iLogInfo = LogInfoValue_
            initColLogDaten.iArtikelNr = ArtikelNrValue
            initColLogDaten.iChangeTyp = ChangeTypValue
            initColLogDaten.iArtikelID = ArtikelIDValue
            initColLogDaten.iKundenID = KundenIDValue
            initColLogDaten.iKundenNr = KundenNrValue
            initColLogDaten.iTSESerialNo = TSESerialNo_
            initColLogDaten.iTSEError = TSEError_
            initColLogDaten.iTSETransactNo = TSETransactNo
            initColLogDaten.iSigCounter = iSigCounter_
            initColLogDaten.iSignatur = sSignatur_
            initColLogDaten.iFinishTrans = dFinishTrans_
            initColLogDaten.iStartTrans = dStartTrans_
            initColLogDaten.iTSEID = iTSEID_
            initColLogDaten.iProcessData = sProcessData_
            initColLogDaten.iProcessTypeID = bProcessTypeID_
            initColLogDaten.iTransaktionsTypID = bTransaktionsTypID_
            initColLogDaten.iKassenID = sKassenID_
            initColLogDaten.iUniqueID = sUniqueID_
            initColLogDaten.iPublicKey = sPublicKey_
            initColLogDaten.iOutTime = dOutTime_
            colLogDatenSave.Add(initColLogDaten, sID, Nothing, Nothing)
            Return
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - ColLogDatenSave_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Loads the rows of one table whose day falls between dStartDate and dEndDate, inclusive, into
    ''' colLogDaten and returns colLogDaten.Count. Mode 1 reads tblLogProtokoll, 2 tblDtsProtokoll,
    ''' 3 tblKassSicherheit, 4 tblKdnProtokoll, 5 tblLogTSE and 6 tblLogTSEOut. Any other mode
    ''' leaves the SQL empty, so execution throws and 0 is returned.
    ''' </summary>
    Public Function ColLogDaten_Fill(ByVal bErstellArt As Byte, ByVal dStartDate As Date, ByVal dEndDate As Date, Optional iCashProVersion As Integer = 0) As Integer
        ColLogDaten_Fill = 0
        Dim sSql As String = Nothing
        Dim txtStartDate As String
        Dim txtEndDate As String
        Dim cmdLogReader As OleDbDataReader
        ' Running key for colLogDaten; Collection.Add turns it into the string key "1", "2", …
        ' that ColLogRead looks up.
        Dim i As Long = 1

        Try
            ' The dates become Jet/ACE date literals such as #yyyy-MM-dd#. The time of day is
            ' dropped from both bounds.
            txtStartDate = "#" & Format(dStartDate, "yyyy-MM-dd") & "#"
            txtEndDate = "#" & Format(dEndDate, "yyyy-MM-dd") & "#"

            Select Case bErstellArt
                Case 1
                    ' Each row's timestamp is also reduced to its day before comparing, so an
                    ' entry at 23:59 on the end day still matches.
                    sSql = "Select * FROM tblLogProtokoll " &
                               "WHERE CDate(Format([LogTime],'yyyy-MM-dd')) >= " & txtStartDate & " And  " &
                               "CDate(Format([LogTime],'yyyy-MM-dd')) <=" & txtEndDate & ";"
                Case 2
                    sSql = "SELECT * from tblDtsProtokoll " &
                               "WHERE CDate(Format([AenderungsDate],'yyyy-MM-dd')) >= " & txtStartDate & " And  " &
                               "CDate(Format([AenderungsDate],'yyyy-MM-dd')) <=" & txtEndDate & ";"

                Case 3
                    sSql = "SELECT * from tblKassSicherheit " &
                               "WHERE CDate(Format([LogTime],'yyyy-MM-dd')) >= " & txtStartDate & " And  " &
                               "CDate(Format([LogTime],'yyyy-MM-dd')) <=" & txtEndDate & ";"
                Case 4
                    sSql = "SELECT * from tblKdnProtokoll " &
                              "WHERE CDate(Format([AenderungsDate],'yyyy-MM-dd')) >= " & txtStartDate & " And  " &
                              "CDate(Format([AenderungsDate],'yyyy-MM-dd')) <=" & txtEndDate & ";"
                Case 5
                    sSql = "SELECT * FROM tblLogTSE " &
                               "WHERE CDate(Format([LogTime],'yyyy-MM-dd')) >= " & txtStartDate & " And  " &
                               "CDate(Format([LogTime],'yyyy-MM-dd')) <=" & txtEndDate & ";"
                Case 6
                    ' IsDate returns 0 in Jet/ACE SQL when the value is not a date, and the raw
                    ' value (normally Null) then fails the comparison. A row matches if either its
                    ' OutTime day or its TSEOnTime day lies in the range.
                    sSql = "Select * FROM tblLogTSEOut " &
                               "WHERE IIf(IsDate([outtime])=0,[Outtime],CDate(Format([OutTime],'yyyy-mm-dd'))) >= " & txtStartDate & " And  " &
                               "IIf(IsDate([outtime])=0,[Outtime],CDate(Format([OutTime],'yyyy-mm-dd'))) <=" & txtEndDate & " " &
                               "OR " &
                               "IIf(IsDate([TSEOnTime])=0,[TSEOnTime],CDate(Format([TSEOnTime],'yyyy-mm-dd'))) >= " & txtStartDate & " And  " &
                               "IIf(IsDate([TSEOnTime])=0,[TSEOnTime],CDate(Format([TSEOnTime],'yyyy-mm-dd'))) <=" & txtEndDate & ";"

            End Select

            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)
                Dim daLogRead As OleDbDataAdapter = New OleDbDataAdapter(cmdLog)

                cmdLogReader = cmdLog.ExecuteReader()
                While cmdLogReader.Read
                    If cmdLogReader.HasRows Then
                        Dim initColLogDaten As InitLogProtClass = New InitLogProtClass
                        If bErstellArt = 1 Then

                            ' Unreadable or null timestamps become Date.MinValue instead of
                            ' raising a conversion error.
                            If IsDate(cmdLogReader("LogTime")) Then
                                initColLogDaten.iLogTime = CDate(cmdLogReader("LogTime"))
                            Else
                                initColLogDaten.iLogTime = Date.MinValue
                            End If
                            If Not IsDBNull(cmdLogReader("PCKennung")) Then initColLogDaten.iPCKennung = cmdLogReader("PCKennung")
                            If Not IsDBNull(cmdLogReader("UserName")) Then initColLogDaten.iUserName = cmdLogReader("UserName")
                            If Not IsDBNull(cmdLogReader("ProgFunktion")) Then initColLogDaten.iProgFunktion = cmdLogReader("ProgFunktion")
                            If Not IsDBNull(cmdLogReader("LogInfo")) Then initColLogDaten.iLogInfo = cmdLogReader("LogInfo")
                            If Not IsDBNull(cmdLogReader("LfdID")) Then initColLogDaten.iLogID = cmdLogReader("LfdID")

                        ElseIf bErstellArt = 2 Then

                            If IsDate(cmdLogReader("AenderungsDate")) Then
                                initColLogDaten.iLogTime = CDate(cmdLogReader("AenderungsDate"))
                            Else
                                initColLogDaten.iLogTime = Date.MinValue
                            End If
                            ' Benutzer holds the PCKennung value written by ArtikelStammLogWrite,
                            ' but it is read into iUserName here.
                            If Not IsDBNull(cmdLogReader("Benutzer")) Then initColLogDaten.iUserName = cmdLogReader("Benutzer")
                            If Not IsDBNull(cmdLogReader("Bezeichner")) Then initColLogDaten.iArtikelNr = cmdLogReader("Bezeichner")
                            If Not IsDBNull(cmdLogReader("Typ")) Then initColLogDaten.iChangeTyp = CByte(cmdLogReader("Typ"))
                            If Not IsDBNull(cmdLogReader("Aenderungen")) Then initColLogDaten.iLogInfo = CStr(cmdLogReader("Aenderungen"))
                            If Not IsDBNull(cmdLogReader("LfdID")) Then initColLogDaten.iLogID = cmdLogReader("LfdID")

                        ElseIf bErstellArt = 3 Then
                            If IsDate(cmdLogReader("LogTime")) Then
                                initColLogDaten.iLogTime = CDate(cmdLogReader("LogTime"))
                            Else
                                initColLogDaten.iLogTime = Date.MinValue
                            End If
                            If Not IsDBNull(cmdLogReader("PCID")) Then initColLogDaten.iPCKennung = cmdLogReader("PCID")
                            If Not IsDBNull(cmdLogReader("UserName")) Then initColLogDaten.iUserName = cmdLogReader("UserName")
                            If Not IsDBNull(cmdLogReader("Bemerkung")) Then initColLogDaten.iLogInfo = cmdLogReader("Bemerkung")
                            If Not IsDBNull(cmdLogReader("LfdID")) Then initColLogDaten.iLogID = cmdLogReader("LfdID")

                        ElseIf bErstellArt = 4 Then
                            If IsDate(cmdLogReader("AenderungsDate")) Then
                                initColLogDaten.iLogTime = CDate(cmdLogReader("AenderungsDate"))
                            Else
                                initColLogDaten.iLogTime = Date.MinValue
                            End If
                            If Not IsDBNull(cmdLogReader("Benutzer")) Then initColLogDaten.iUserName = cmdLogReader("Benutzer")
                            If Not IsDBNull(cmdLogReader("Bezeichner")) Then initColLogDaten.iKundenNr = cmdLogReader("Bezeichner")
                            If Not IsDBNull(cmdLogReader("ChangeTyp")) Then initColLogDaten.iChangeTyp = CByte(cmdLogReader("ChangeTyp"))
                            If Not IsDBNull(cmdLogReader("Aenderungen")) Then initColLogDaten.iLogInfo = CStr(cmdLogReader("Aenderungen"))
                            If Not IsDBNull(cmdLogReader("LfdID")) Then initColLogDaten.iLogID = cmdLogReader("LfdID")

                        ElseIf bErstellArt = 5 Then

                            If IsDate(cmdLogReader("TSE_StartTrans")) Then
                                initColLogDaten.iStartTrans = CDate(cmdLogReader("TSE_StartTrans"))
                            Else
                                initColLogDaten.iStartTrans = Date.MinValue
                            End If
                            If IsDate(cmdLogReader("TSE_FinishTrans")) Then
                                initColLogDaten.iFinishTrans = CDate(cmdLogReader("TSE_FinishTrans"))
                            Else
                                initColLogDaten.iFinishTrans = Date.MinValue
                            End If
                            ' In mode 5 the row's LogTime is stored in iOutTime, not iLogTime, so
                            ' callers read it through the OutTime property after ColLogRead.
                            If IsDate(cmdLogReader("LogTime")) Then
                                initColLogDaten.iOutTime = CDate(cmdLogReader("LogTime"))
                            Else
                                initColLogDaten.iOutTime = Date.MinValue
                            End If


                            If Not IsDBNull(cmdLogReader("LogInfo")) Then initColLogDaten.iLogInfo = cmdLogReader("LogInfo")
                            If Not IsDBNull(cmdLogReader("ProgFunction")) Then initColLogDaten.iProgFunktion = cmdLogReader("ProgFunction")
                            If Not IsDBNull(cmdLogReader("ProcessTypeID")) Then initColLogDaten.iProcessTypeID = cmdLogReader("ProcessTypeID")
                            If Not IsDBNull(cmdLogReader("ProcessData")) Then initColLogDaten.iProcessData = cmdLogReader("ProcessData")
                            If Not IsDBNull(cmdLogReader("TSE_TransactionNo")) Then initColLogDaten.iTSETransactNo = cmdLogReader("TSE_TransactionNo")
                            If Not IsDBNull(cmdLogReader("KassenID")) Then initColLogDaten.iKassenID = cmdLogReader("KassenID")

                            If Not IsDBNull(cmdLogReader("LfdID")) Then initColLogDaten.iLogID = CInt(cmdLogReader("LfdID"))

                        ElseIf bErstellArt = 6 Then
                            ' Rows without TSEOnTime keep RowColor 0 and show OutTime. Rows with a
                            ' TSEOnTime (as TSELogInfo writes them) get RowColor 1, and their
                            ' TSEOnTime replaces OutTime in iOutTime.
                            initColLogDaten.iRowColor = 0
                            If IsDate(cmdLogReader("OutTime")) Then
                                initColLogDaten.iOutTime = CDate(cmdLogReader("OutTime"))
                            Else
                                initColLogDaten.iOutTime = Date.MinValue
                            End If
                            If IsDate(cmdLogReader("TSEOnTime")) Then
                                initColLogDaten.iOutTime = CDate(cmdLogReader("TSEOnTime"))
                                initColLogDaten.iRowColor = 1
                            End If
                            If Not IsDBNull(cmdLogReader("OutGrund")) Then initColLogDaten.iLogInfo = cmdLogReader("OutGrund")
                            If Not IsDBNull(cmdLogReader("KassenID")) Then initColLogDaten.iKassenID = cmdLogReader("KassenID")
                            If Not IsDBNull(cmdLogReader("UserName")) Then initColLogDaten.iUserName = cmdLogReader("UserName")
                            If Not IsDBNull(cmdLogReader("SerialNumber")) Then initColLogDaten.iTSESerialNo = CStr(cmdLogReader("SerialNumber"))
                            If Not IsDBNull(cmdLogReader("TSEID")) Then initColLogDaten.iTSEID = CInt(cmdLogReader("TSEID"))
                            If Not IsDBNull(cmdLogReader("LfdID")) Then initColLogDaten.iLogID = CInt(cmdLogReader("LfdID"))


                        End If
                        ' The collection is not cleared here; without a prior ColLogDaten_Anlegen,
                        ' key "1" may already exist and Add throws.
                        colLogDaten.Add(initColLogDaten, i, Nothing, Nothing)
                        i = i + 1
                    End If
                End While
                cmdLogReader.Close()
                ' The count includes any records that were already in colLogDaten. If the
                ' connection cannot be opened, the function returns 0.
                ColLogDaten_Fill = colLogDaten.Count
                Exit Function
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colLogDaten_Fill")
        End Try
    End Function
    ''' <summary>
    ''' Loads tblLogTSE rows in the day range that have non-empty ProcessData, and returns
    ''' colLogDaten.Count. sLogDB is used only if the shared connection is closed, because
    ''' LogConnectionOpen keeps an open connection unchanged.
    ''' </summary>
    Public Function GetTSELogDaten(ByVal sLogDB As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Integer
        GetTSELogDaten = 0

        Dim sSql As String = Nothing
        Dim txtStartDate As String
        Dim txtEndDate As String
        Dim cmdLogReader As OleDbDataReader
        Dim i As Long = 1

        Try
            txtStartDate = "#" & Format(dStartDate, "yyyy-MM-dd") & "#"
            txtEndDate = "#" & Format(dEndDate, "yyyy-MM-dd") & "#"


            If LogConnectionOpen(sLogDB) Then
                sSql = "SELECT * FROM tblLogTSE " &
                "WHERE CDate(Format([LogTime],'yyyy-MM-dd')) >= " & txtStartDate & " And  " &
                "CDate(Format([LogTime],'yyyy-MM-dd')) <=" & txtEndDate & " " &
                "AND ProcessData>"""";"

                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)
                Dim daLogRead As OleDbDataAdapter = New OleDbDataAdapter(cmdLog)

                cmdLogReader = cmdLog.ExecuteReader()
                While cmdLogReader.Read
                    If cmdLogReader.HasRows Then
                        Dim initColLogDaten As InitLogProtClass = New InitLogProtClass


                        If IsDate(cmdLogReader("TSE_StartTrans")) Then
                            initColLogDaten.iStartTrans = CDate(cmdLogReader("TSE_StartTrans"))
                        Else
                            initColLogDaten.iStartTrans = Date.MinValue
                        End If
                        If IsDate(cmdLogReader("TSE_FinishTrans")) Then
                            initColLogDaten.iFinishTrans = CDate(cmdLogReader("TSE_FinishTrans"))
                        Else
                            initColLogDaten.iFinishTrans = Date.MinValue
                        End If
                        ' Unlike ColLogDaten_Fill mode 5, the LogTime is stored in both iOutTime
                        ' and, via the null check below, iLogTime.
                        If IsDate(cmdLogReader("LogTime")) Then
                            initColLogDaten.iOutTime = CDate(cmdLogReader("LogTime"))
                        Else
                            initColLogDaten.iOutTime = Date.MinValue
                        End If
                        If Not IsDBNull(cmdLogReader("LogInfo")) Then initColLogDaten.iLogInfo = cmdLogReader("LogInfo")
                        If Not IsDBNull(cmdLogReader("ProgFunction")) Then initColLogDaten.iProgFunktion = cmdLogReader("ProgFunction")
                        If Not IsDBNull(cmdLogReader("ProcessTypeID")) Then initColLogDaten.iProcessTypeID = cmdLogReader("ProcessTypeID")
                        If Not IsDBNull(cmdLogReader("ProcessData")) Then initColLogDaten.iProcessData = cmdLogReader("ProcessData")
                        If Not IsDBNull(cmdLogReader("TSE_TransactionNo")) Then initColLogDaten.iTSETransactNo = cmdLogReader("TSE_TransactionNo")
                        If Not IsDBNull(cmdLogReader("KassenID")) Then initColLogDaten.iKassenID = cmdLogReader("KassenID")
                        If Not IsDBNull(cmdLogReader("LfdID")) Then initColLogDaten.iLogID = CInt(cmdLogReader("LfdID"))

                        If Not IsDBNull(cmdLogReader("LogTime")) Then initColLogDaten.iLogTime = CDate(cmdLogReader("LogTime"))
                        If Not IsDBNull(cmdLogReader("UserName")) Then initColLogDaten.iUserName = cmdLogReader("UserName")
                        If Not IsDBNull(cmdLogReader("TSE_ID")) Then initColLogDaten.iTSEID = cmdLogReader("TSE_ID")
                        If Not IsDBNull(cmdLogReader("TSE_Signatur")) Then initColLogDaten.iSignatur = cmdLogReader("TSE_Signatur")
                        If Not IsDBNull(cmdLogReader("TSE_SigCounter")) Then initColLogDaten.iSigCounter = cmdLogReader("TSE_SigCounter")
                        If Not IsDBNull(cmdLogReader("TSE_Error")) Then initColLogDaten.iTSEError = cmdLogReader("TSE_Error")
                        If Not IsDBNull(cmdLogReader("TransaktionsTypID")) Then initColLogDaten.iTransaktionsTypID = cmdLogReader("TransaktionsTypID")
                        colLogDaten.Add(initColLogDaten, i, Nothing, Nothing)
                        i = i + 1
                    End If
                End While
                cmdLogReader.Close()
            End If
            ' The count is returned even when the connection could not be opened, so it can
            ' reflect records loaded earlier.
            GetTSELogDaten = colLogDaten.Count
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Fehler in - GetTSELogDaten")
        End Try
    End Function

    ''' <summary>
    ''' Copies the stored record with key CStr(iColIndex) into the property fields, so valid indices
    ''' run from 1 to colLogDaten.Count. ArtikelID and KundenID are not copied and keep their old
    ''' values. An unknown key throws, is shown in a message box, and leaves all fields unchanged.
    ''' </summary>
    Public Sub ColLogRead(ByVal iColIndex As Integer)
        Try
            Dim colLogRead_ As InitLogProtClass = CType(colLogDaten.Item(CStr(iColIndex)), InitLogProtClass)
            LogTimeValue = colLogRead_.iLogTime
            PCKennungValue = colLogRead_.iPCKennung
            sUserName_ = colLogRead_.iUserName
            ProgFunktionValue_ = colLogRead_.iProgFunktion
            LogInfoValue_ = colLogRead_.iLogInfo
            ArtikelNrValue = colLogRead_.iArtikelNr
            ChangeTypValue = colLogRead_.iChangeTyp
            KundenNrValue = colLogRead_.iKundenNr
            _iLogID = colLogRead_.iLogID

            sKassenID_ = colLogRead_.iKassenID

            dStartTrans_ = colLogRead_.iStartTrans
            dFinishTrans_ = colLogRead_.iFinishTrans
            bProcessTypeID_ = colLogRead_.iProcessTypeID
            TSETransactNo_ = colLogRead_.iTSETransactNo
            sProcessData_ = colLogRead_.iProcessData
            bTransaktionsTypID_ = colLogRead_.iTransaktionsTypID

            sUniqueID_ = colLogRead_.iUniqueID
            sPublicKey_ = colLogRead_.iPublicKey
            dOutTime_ = colLogRead_.iOutTime

            TSESerialNo_ = colLogRead_.iTSESerialNo
            iTSEID_ = colLogRead_.iTSEID
            bRowColor_ = colLogRead_.iRowColor
            sSignatur_ = colLogRead_.iSignatur
            iSigCounter_ = colLogRead_.iSigCounter
            TSEError_ = colLogRead_.iTSEError
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colLogRead")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True if any tblLogTSEOut row has an OutTime on the given day. Rows that only carry a
    ''' TSEOnTime have no OutTime and do not count.
    ''' </summary>
    Public Function GetTSEAusfallDate(ByVal dDate As Date) As Boolean
        GetTSEAusfallDate = False

        Dim sDate As String
        Dim sSql As String = Nothing
        Dim cmdLogReader As OleDbDataReader

        Try
            sDate = Format(dDate, "yyyy-MM-dd")
            ' Both sides are compared as yyyy-MM-dd text, so only the day matters; the parameter
            ' is passed as that string.
            sSql = "SELECT * FROM tblLogTSEOut " &
                   "WHERE Format([OutTime],'yyyy-MM-dd')=@SearchDate;"


            If LogConnectionOpen(My.Settings.glDBLogPath) Then
                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)

                cmdLog.Parameters.Add(New OleDbParameter("@SearchDate", sDate))
                Dim daLogRead As OleDbDataAdapter = New OleDbDataAdapter(cmdLog)

                cmdLogReader = cmdLog.ExecuteReader()
                While cmdLogReader.Read
                    If cmdLogReader.HasRows Then
                        GetTSEAusfallDate = True
                    End If
                End While
                cmdLogReader.Close()
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - GetTSEAusfallDate")
        End Try
    End Function
    ''' <summary>
    ''' Returns the first recorded activation time of a TSE, or Date.MinValue if none is found. An
    ''' empty path means the configured log database, but as elsewhere an already open connection is
    ''' used as it is.
    ''' </summary>
    Public Function GetTSEInstallDate(ByVal sLogDBPath As String, ByVal lTSEID As Integer) As Date
        GetTSEInstallDate = Date.MinValue


        Dim sSql As String = Nothing
        Dim cmdLogReader As OleDbDataReader
        Dim sLogDB As String
        Try
            ' The rows are ordered ascending, so the single Read sees the earliest TSEOnTime.
            ' Jet/ACE text comparison ignores case, so 'tse aktiv' matches the "TSE Aktiv" rows
            ' written by TSELogInfo.
            sSql = "SELECT TSEID, OutGrund, TSEOnTime FROM tblLogTSEOut " &
                       "WHERE TSEID = @TSEID " &
                       "AND tblLogTSEOut.OutGrund = 'tse aktiv' " &
                    "ORDER BY TSEOnTime;"
            If sLogDBPath = "" Then
                sLogDB = My.Settings.glDBLogPath
            Else
                sLogDB = sLogDBPath
            End If
            If LogConnectionOpen(sLogDB) Then
                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)
                cmdLog.Parameters.Add(New OleDbParameter("@TSEID", lTSEID))
                Dim daLogRead As OleDbDataAdapter = New OleDbDataAdapter(cmdLog)
                cmdLogReader = cmdLog.ExecuteReader()
                cmdLogReader.Read()

                If cmdLogReader.HasRows Then
                    If IsDate(cmdLogReader("TSEOnTime")) Then
                        GetTSEInstallDate = CDate(cmdLogReader("TSEOnTime"))
                    Else
                        GetTSEInstallDate = Date.MinValue
                    End If
                End If
                cmdLogReader.Close()
                ' Fallback when no activation row gives a date: the earliest tblLogTSE row for the
                ' TSE, taking its start time if present and otherwise its LogTime.
                If GetTSEInstallDate = Date.MinValue Then
                    sSql = "SELECT LogTime, TSE_ID, TSE_StartTrans FROM tblLogTSE " &
                           "WHERE TSE_ID = @TSEID " &
                           "ORDER BY LogTime;"
                    ' The new SQL again has exactly one placeholder, so the @TSEID parameter
                    ' already on the command binds to it unchanged.
                    cmdLog.CommandText = sSql
                    cmdLogReader = cmdLog.ExecuteReader()

                    cmdLogReader.Read()
                    If cmdLogReader.HasRows Then
                        If IsDate(cmdLogReader("TSE_StartTrans")) Then
                            GetTSEInstallDate = CDate(cmdLogReader("TSE_StartTrans"))
                        ElseIf IsDate(cmdLogReader("LogTime")) Then
                            GetTSEInstallDate = CDate(cmdLogReader("LogTime"))
                        End If
                    End If
                    cmdLogReader.Close()

                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - GetTSEInstallDate")
        End Try
    End Function
    ''' <summary>
    ''' Returns the transaction number of the register's tblLogTSE row with the latest LogTime among
    ''' rows with a number above 0. Because rows are sorted by time rather than by number, this is
    ''' the most recent value, not necessarily the largest. Returns 10 when there is no such row,
    ''' the value is not numeric, or the connection fails.
    ''' </summary>
    Public Function GetMaxTransactNo(ByVal sLogDBPath As String, ByVal sKassenID As String) As Integer
        GetMaxTransactNo = 10
        Dim sSql As String = Nothing
        Dim sLogDB As String = Nothing
        Dim cmdLogReader As OleDbDataReader
        Try
            sSql = "SELECT LogTime, KassenID, TSE_TransactionNo FROM tblLogTSE " &
                        "WHERE KassenID=@KassenID " &
                        "AND TSE_TransactionNo>0 " &
                        "ORDER BY LogTime DESC;"

            If sLogDBPath = "" Then sLogDB = My.Settings.glDBLogPath Else sLogDB = sLogDBPath

            If LogConnectionOpen(sLogDB) Then
                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)
                cmdLog.Parameters.Add(New OleDbParameter("@KassenID", sKassenID))
                Dim daLogRead As OleDbDataAdapter = New OleDbDataAdapter(cmdLog)
                cmdLogReader = cmdLog.ExecuteReader()
                cmdLogReader.Read()
                If cmdLogReader.HasRows Then
                    If IsNumeric(cmdLogReader("TSE_TransactionNo")) Then
                        GetMaxTransactNo = CInt(cmdLogReader("TSE_TransactionNo"))
                    Else
                        GetMaxTransactNo = 10
                    End If
                End If
                cmdLogReader.Close()
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - GetMaxTransactNo")
        End Try
    End Function
    ''' <summary>
    ''' Returns the ProcessData of the register's tblLogTSE row with the given transaction number
    ''' and non-empty ProcessData. With several matches, the last row read wins. Returns Nothing if
    ''' no row matches or the connection cannot be opened.
    ''' </summary>
    Public Function GetTSE_ProcessData(ByVal sDBPath As String,
                                       ByVal sKassenID As String,
                                       ByVal lTransactNo As Integer) As String
        GetTSE_ProcessData = Nothing
        Try
            If LogConnectionOpen(sDBPath) Then
                Dim sSql As String = "SELECT KassenID, ProcessData, TSE_TransactionNo " &
                                     "FROM tblLogTSE " &
                                     "WHERE KassenID=@KassenID " &
                                     "And ProcessData >'' " &
                                     "And TSE_TransactionNo=@TransactNo;"


                Dim cmdLog As OleDbCommand = New OleDbCommand(sSql, conLog)
                cmdLog.Parameters.Add(New OleDbParameter("@KassenID", sKassenID))
                cmdLog.Parameters.Add(New OleDbParameter("@TransactNo", lTransactNo))
                Dim daLogRead As OleDbDataAdapter = New OleDbDataAdapter(cmdLog)
                Dim cmdLogReader As OleDbDataReader = cmdLog.ExecuteReader()
                Dim ProcessData As String = Nothing

                While cmdLogReader.Read
                    If cmdLogReader.HasRows Then
                        If IsDBNull(cmdLogReader("ProcessData")) Then
                            ProcessData = Nothing
                        Else
                            ProcessData = cmdLogReader("ProcessData")
                        End If

                    End If
                End While
                cmdLogReader.Close()

                GetTSE_ProcessData = ProcessData
            End If
        Catch Err As Exception
            MsgBox(Err.Message, MsgBoxStyle.Critical, "Fehler in - GetTSE_ProcessData")
        End Try
    End Function

    Public Property LogTime() As Date
        Get
            LogTime = LogTimeValue
        End Get
        Set(ByVal value As Date)
            LogTimeValue = value
        End Set
    End Property

    Public Property PCKennung() As String
        Get
            PCKennung = PCKennungValue
        End Get
        Set(ByVal value As String)
            PCKennungValue = value
        End Set
    End Property
    Public Property LogUserName() As String
        Get
            LogUserName = sUserName_
        End Get
        Set(ByVal value As String)
            sUserName_ = value
        End Set
    End Property
    Public Property ProgFunktion() As String
        Get
            Return ProgFunktionValue_
        End Get
        Set(ByVal value As String)

            ProgFunktionValue_ = value
        End Set
    End Property

    Public Property LogInfo() As String
        Get
            Return LogInfoValue_
        End Get
        Set(ByVal value As String)
            LogInfoValue_ = value
        End Set
    End Property
    Public Property ArtikelNr() As String
        Get
            ArtikelNr = ArtikelNrValue
        End Get
        Set(ByVal value As String)
            ArtikelNrValue = value
        End Set
    End Property
    Public Property ChangeTyp() As Byte
        Get
            Return ChangeTypValue
        End Get
        Set(ByVal value As Byte)
            ChangeTypValue = value
        End Set
    End Property
    Public Property ArtikelID() As Integer
        Get
            Return ArtikelIDValue
        End Get
        Set(ByVal value As Integer)
            ArtikelIDValue = value
        End Set
    End Property
    ''' <summary>
    ''' Carries the LfdID of the record last loaded by ColLogRead; setting it has no effect on any
    ''' write, because writes never include LfdID.
    ''' </summary>
    Public Property LogID() As Integer
        Get
            Return _iLogID
        End Get
        Set(ByVal value As Integer)
            _iLogID = value
        End Set
    End Property
    Public Property KundenID() As Integer
        Get
            Return KundenIDValue
        End Get
        Set(ByVal value As Integer)
            KundenIDValue = value
        End Set
    End Property
    Public Property KundenNr() As String
        Get
            Return KundenNrValue
        End Get
        Set(ByVal value As String)
            KundenNrValue = value
        End Set
    End Property
    Public Property ProcessTypeID() As Byte
        Get
            Return bProcessTypeID_
        End Get
        Set(ByVal value As Byte)
            bProcessTypeID_ = value
        End Set
    End Property

    Public Property ProcessData() As String
        Get
            ProcessData = sProcessData_
        End Get
        Set(ByVal value As String)
            sProcessData_ = value
        End Set
    End Property
    Public Property TSEID() As Integer
        Get
            TSEID = iTSEID_
        End Get
        Set(ByVal value As Integer)
            iTSEID_ = value
        End Set
    End Property
    ''' <summary>
    ''' The write methods store this value only if it is later than the first day of 2000; leaving
    ''' it at Date.MinValue means the start time is not written.
    ''' </summary>
    Public Property TSEStartTrans() As Date
        Get
            TSEStartTrans = dStartTrans_
        End Get
        Set(ByVal value As Date)
            dStartTrans_ = value
        End Set
    End Property
    Public Property TSEFinishTrans() As Date
        Get
            TSEFinishTrans = dFinishTrans_
        End Get
        Set(ByVal value As Date)
            dFinishTrans_ = value
        End Set
    End Property
    Public Property TransaktionsTypID() As Byte
        Get
            Return bTransaktionsTypID_
        End Get
        Set(ByVal value As Byte)
            bTransaktionsTypID_ = value
        End Set
    End Property
    Public Property TSESignatur() As String
        Get
            Return sSignatur_
        End Get
        Set(ByVal value As String)
            sSignatur_ = value
        End Set
    End Property
    Public Property TSESigCounter() As Integer
        Get
            TSESigCounter = iSigCounter_
        End Get
        Set(value As Integer)
            iSigCounter_ = value
        End Set
    End Property
    ''' <summary>
    ''' ColLogDatenSave_Fill reads this property, rather than its field, when queuing a record; both
    ''' give the same value.
    ''' </summary>
    Public Property TSETransactNo() As Integer
        Get
            TSETransactNo = TSETransactNo_
        End Get
        Set(ByVal value As Integer)
            TSETransactNo_ = value
        End Set
    End Property
    Public Property TSEError() As String
        Get
            TSEError = TSEError_
        End Get
        Set(ByVal value As String)
            TSEError_ = value
        End Set
    End Property
    Public Property TSESerialNo() As String
        Get
            TSESerialNo = TSESerialNo_
        End Get
        Set(ByVal value As String)
            TSESerialNo_ = value
        End Set
    End Property
    ' Neu Variablen in logDB
    Public Property TSEKassenID() As String
        Get
            TSEKassenID = sKassenID_
        End Get
        Set(ByVal value As String)
            sKassenID_ = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            UniqueID = sUniqueID_
        End Get
        Set(ByVal value As String)
            sUniqueID_ = value
        End Set
    End Property
    Public Property PublicKey() As String
        Get
            PublicKey = sPublicKey_
        End Get
        Set(ByVal value As String)
            sPublicKey_ = value
        End Set
    End Property
    ''' <summary>
    ''' Its meaning depends on the source: the OutTime or TSEOnTime of a tblLogTSEOut row, or the
    ''' LogTime of a tblLogTSE row after ColLogRead.
    ''' </summary>
    Public Property OutTime() As Date
        Get
            OutTime = dOutTime_
        End Get
        Set(ByVal value As Date)
            dOutTime_ = value
        End Set
    End Property

    ''' <summary>
    ''' Set from a record by ColLogRead and reset to 0 by ColLogDaten_Anlegen; 1 means the loaded
    ''' tblLogTSEOut row carried a TSEOnTime.
    ''' </summary>
    Public Property RowColor() As Byte
        Get
            RowColor = bRowColor_
        End Get
        Set(ByVal value As Byte)
            bRowColor_ = value
        End Set
    End Property
End Class
