Imports CashPro8.modFehlerbehandlung
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.Linq
Imports System.Linq

Public Class ClsUpdate
    ''' <summary>
    ''' Read from the CashProHauptNo setting once, when the instance is created; the version methods
    ''' below read that setting directly rather than this field.
    ''' </summary>
    Public AktProgVersion As Integer = My.Settings.CashProHauptNo
    Private _ProgVersion As Integer
    ''' <summary>
    ''' The Back values come from tblOptionen in the backend database through FProgDaten_Backend,
    ''' and the Master values come from VersionSetting.xml through FProgDatenFrontend. Each pair has
    ''' to be loaded on this instance before any comparison that uses it.
    ''' </summary>
    Private _BackBackend As Integer
    Private _BackFrontend As Integer
    Private _MasterFrontend As Integer
    Private _MasterBackend As Integer
    Private _UserAccount As String
    ''' <summary>
    ''' WebUpdateLink and the UpdateFile name come from the web procedure result, and FDownloadFile
    ''' combines them with UpdateOrdner to download the installer.
    ''' </summary>
    Private _WebUpdateLink As String
    Private _sExeFile As String
    Private strDownloadFile As String

    Private _UpdateDate As DateTime
    Private _AutoUpdate As Boolean
    Private gUserID As System.Guid
    ''' <summary>
    ''' Being a field, it keeps its value between calls. If tblOptionen has no Jahr column,
    ''' AutoUpdateCheck compares the previous value, or 0 on a new instance.
    ''' </summary>
    Private iDBYear As Integer
    ''' <summary>
    ''' Raised once, at the start of FWebUpdate_Allowed, before any database or web access.
    ''' </summary>
    Public Event NachrichtAnAlle(ByVal Nachrichtentext As String)
    Private _dUpdateVers As DateTime
    Private _UpdateOrdner As String
    ''' <summary>
    ''' Server version number with its dots removed. It stays 0 until FWebUpdate_Allowed reads a
    ''' non-null VersNr, so with no server value the version branch in FWebUpdate never fires.
    ''' </summary>
    Private _ServerDownVerStand As Integer = 0
    ' Setting ClassVariablesinPropertys that can be accessed by a Form

#Region "Properties"
    ''' <summary>
    ''' These private properties are filled by FWebUpdate_Allowed and FWebUpdate, then read by
    ''' FDownloadFile and FUpdateLog_Create, so those calls must run on the same instance first.
    ''' </summary>
    Private Property ServerDownloadVersStand As Integer
        Get
            Return _ServerDownVerStand
        End Get
        Set(ByVal value As Integer)
            _ServerDownVerStand = value
        End Set
    End Property
    Private Property UpdateFile As String
        Get
            Return _sExeFile
        End Get
        Set(ByVal value As String)
            _sExeFile = value
        End Set
    End Property
    Private Property UpdateOrdner As String
        Get
            Return _UpdateOrdner
        End Get
        Set(ByVal value As String)
            _UpdateOrdner = value
        End Set
    End Property

    ''' <summary>
    ''' Holds only the day of the server's VerStand value and is compared against FLastPCUpdate to
    ''' decide whether a newer download exists.
    ''' </summary>
    Private Property UpdateServerDate As Date
        Get
            Return _dUpdateVers
        End Get
        Set(ByVal value As Date)
            _dUpdateVers = value
        End Set
    End Property
#End Region
    Public Property ProgVersion As Integer
        Get
            Return _ProgVersion
        End Get
        Set(ByVal value As Integer)
            _ProgVersion = value
        End Set
    End Property
    Public Property BackBackend As Integer
        Get
            Return _BackBackend
        End Get
        Set(ByVal value As Integer)
            _BackBackend = value
        End Set
    End Property
    Public Property BackFrontend As Integer
        Get
            Return _BackFrontend
        End Get
        Set(ByVal value As Integer)
            _BackFrontend = value
        End Set
    End Property
    Public Property MasterFrontend As Integer
        Get
            Return _MasterFrontend
        End Get
        Set(ByVal value As Integer)
            _MasterFrontend = value
        End Set
    End Property
    Public Property MasterBackend As Integer
        Get
            Return _MasterBackend
        End Get
        Set(ByVal value As Integer)
            _MasterBackend = value
        End Set
    End Property
    Public Property UserAccount As String
        Get
            Return _UserAccount
        End Get
        Set(ByVal value As String)
            _UserAccount = value
        End Set
    End Property
    Public Property WebUpdateLink As String
        Get
            Return _WebUpdateLink
        End Get
        Set(ByVal value As String)
            _WebUpdateLink = value
        End Set
    End Property
    Public Property AutoUpdate As Boolean
        Get
            Return _AutoUpdate
        End Get
        Set(ByVal value As Boolean)
            _AutoUpdate = value
        End Set
    End Property
    Public Property UpdateDate As Date
        Get
            Return _UpdateDate
        End Get
        Set(ByVal value As Date)
            _UpdateDate = value
        End Set
    End Property

    ''' <summary>
    ''' Runs each schema change without checking for the column first. If one statement fails, for
    ''' example because the column already exists, the catch skips every statement after it, so the
    ''' UPDATE only runs when all four tblOptionen columns were added.
    ''' </summary>
    Public Sub Update_CashPro7(ByVal strDBPath As String)
        'Update für eine Tabelle in Backend Datei
        Dim cmdUpdate As New OleDbCommand
        Try
            If Not DatDatenCon_Open(strDBPath) Then
                Exit Sub
            End If
            cmdUpdate.Connection = conDatDaten
            With cmdUpdate
                .CommandText = "ALTER TABLE tblOptionen ADD COLUMN FrontEnd INT DEFAULT 0"
                .ExecuteNonQuery()
                .CommandText = "Alter Table tblOptionen Add Column UserAnmeldung Byte DEFAULT 2"
                .ExecuteNonQuery()
                .CommandText = "Alter Table tblOptionen Add Column UserKassKey Byte DEFAULT 0"
                .ExecuteNonQuery()
                .CommandText = "Alter Table tblOptionen Add Column UserAccountName Text(100)"
                .ExecuteNonQuery()
                ' Has no WHERE clause, so every row of tblOptionen gets FrontEnd 1, UserAnmeldung
                ' 2 and UserKassKey 0.
                .CommandText = "UPDATE tblOptionen SET tblOptionen.FrontEnd = 1, tblOptionen.UserAnmeldung = 2, tblOptionen.UserKassKey =0"
                .ExecuteNonQuery()

                .CommandText = "Alter Table tblOptionen_User Add Column RegToken Memo"
                .ExecuteNonQuery()
                .CommandText = "Alter Table tblOptionen_User Add Column ProgVersion Text(250)"
                .ExecuteNonQuery()

            End With

        Catch ex As Exception
            Call Fehlerbehandlung(Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Walks every row and column of tblOptionen, and each match overwrites the earlier one, so
    ''' with several rows the last row's values win. Returns the AutoUpdate flag, or False if the
    ''' connection fails or any exception occurs.
    ''' </summary>
    Public Function AutoUpdateCheck(ByVal strBackendDB_Daten As String, ByRef sUserAccount As String) As Boolean
        ' Datenbankinhalt einlesen und in Datatable ausgeben
        Dim DBDat_Anmeldung As New DataSet
        Dim xxDBStrg As String
        AutoUpdateCheck = False
        ' Cleared before anything is read, so the caller never keeps a stale account name when the
        ' column is missing or the read fails.
        sUserAccount = Nothing
        Try
            ' Verbindung zur uploaddb herstellen
            If Not DatDatenCon_Open(strBackendDB_Daten) Then
                Exit Function
            End If
            xxDBStrg = "SELECT * from tblOptionen;"
            Dim MyCommand1 As New OleDbCommand(xxDBStrg, conDatDaten)
            ' OleDbDataAdapter Objekt erzeugen und Abfrageergebnis liefern
            Dim objDA As New OleDbDataAdapter(MyCommand1)
            objDA.Fill(DBDat_Anmeldung, "tblOptionen")
            'Datatable erzeugen
            Dim dtDBDatenabfrageReader As DataTable
            'Abfrageergebnis in Datatable ausgeben
            For Each dtDBDatenabfrageReader In DBDat_Anmeldung.Tables
                For Each DBDatenZeile As DataRow In dtDBDatenabfrageReader.Rows
                    For Each DBDatenSpalte As DataColumn In dtDBDatenabfrageReader.Columns
                        'Update des Datenbestandes GetUser
                        If DBDatenSpalte.ColumnName = "AutoUpdate" Then
                            AutoUpdateCheck = CBool(DBDatenZeile(DBDatenSpalte))
                        End If
                        'Update des Datenbestandes Update_Date
                        If DBDatenSpalte.ColumnName = "Update_Date" Then
                            ' A null Update_Date is replaced by the current time, so the database
                            ' then looks as if it was just updated.
                            If Not System.DBNull.Value.Equals(DBDatenZeile("Update_Date")) Then
                                UpdateDate = DBDatenZeile(DBDatenSpalte)
                            Else
                                UpdateDate = Date.Now
                            End If
                        End If
                        'Spalten eines Datensatzes
                        If DBDatenSpalte.ColumnName = "Jahr" Then
                            iDBYear = CInt(DBDatenZeile(DBDatenSpalte))
                        End If
                        If DBDatenSpalte.ColumnName = "UserAccountName" Then
                            If Not System.DBNull.Value.Equals(DBDatenZeile("UserAccountName")) Then
                                sUserAccount = CStr(DBDatenZeile(DBDatenSpalte))
                            Else
                                sUserAccount = Nothing
                            End If
                        End If
                    Next
                Next
            Next
            ' A Jahr value one below the current calendar year means a year change happened. The
            ' old year is passed to LogDBNew_Jahreswechsel, and equal or later years skip it.
            If iDBYear < Year(Now) Then
                Call LogDBNew_Jahreswechsel(strBackendDB_Daten, iDBYear)
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Copies VersBuilt, FrontEnd and AutoUpdate from tblOptionen into BackBackend, BackFrontend
    ''' and AutoUpdate, with the last row winning. FFrontendBackend_Zugriff calls it, and
    ''' FFrontendBackend_Vergleich relies on the values it leaves.
    ''' </summary>
    Public Sub FProgDaten_Backend(ByVal strBackendDB_Daten As String)
        'Prüft was der Benutzer in der Startup verwenden will
        Dim DBDat_Anmeldung As New DataSet
        Dim DBDatenabfrageReader As DataTable
        Dim xxDBStrg As String
        Dim MyCommand1 As OleDbCommand
        Dim DBDatenZeile As DataRow
        ' Verbindung zur uploaddb herstellen
        Try
            If Not DatDatenCon_Open(strBackendDB_Daten) Then
                Exit Sub
            End If

            xxDBStrg = "SELECT * from tblOptionen;"
            MyCommand1 = New OleDbCommand(xxDBStrg, conDatDaten)
            ' OleDbDataAdapter Objekt erzeugen und Abfrageergebnis liefern
            Dim objDA As New OleDbDataAdapter(MyCommand1)
            objDA.Fill(DBDat_Anmeldung, "tblOptionen")
            'Datatable erzeugen
            'Abfrageergebnis in Datatable ausgeben
            For Each DBDatenabfrageReader In DBDat_Anmeldung.Tables
                For Each DBDatenZeile In DBDatenabfrageReader.Rows
                    For Each DBDatenSpalte As DataColumn In DBDatenabfrageReader.Columns
                        'Update des Datenbestandes
                        If DBDatenSpalte.ColumnName = "VersBuilt" Then
                            ' CInt on a null field throws InvalidCastException. That lands in the
                            ' general Catch and leaves the later columns unread and ProgVersion
                            ' unset.
                            BackBackend = CInt(DBDatenZeile(DBDatenSpalte))
                        End If
                        If DBDatenSpalte.ColumnName = "FrontEnd" Then
                            BackFrontend = CInt(DBDatenZeile(DBDatenSpalte))
                        End If
                        If DBDatenSpalte.ColumnName = "AutoUpdate" Then
                            AutoUpdate = CBool(DBDatenZeile(DBDatenSpalte))
                        End If
                    Next
                Next
            Next
            ' Set only when the whole read loop finished without an exception.
            ProgVersion = 8
        Catch ex As OleDbException
            ' Database errors are shown to the user in a message box instead of going to
            ' Fehlerbehandlung.
            MsgBox("Keine Verbindung zur Datenbank möglich", MsgBoxStyle.Critical, "Visual-Studio - UpdateCheck")
        Catch ex As Exception
            Call Fehlerbehandlung(Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Loads VersionSetting.xml from GetPath() and copies FrontEnd and Backend from each Settings
    ''' element, so the last element wins. If the file is absent, MasterFrontend and MasterBackend
    ''' keep their earlier values, which is 0 on a new instance.
    ''' </summary>
    Public Sub FProgDatenFrontend()
        'Lesen der aktuell installierten Programmversion
        Try
            If File.Exists(GetPath() & "VersionSetting.xml") Then
                Dim MainXml As XElement = XElement.Load(GetPath() & "VersionSetting.xml")
                Dim dataList = From profiles In MainXml.Elements("Settings")
                With dataList
                    For Each vSetting In dataList
                        ' Value on the element sequence returns the text of the first matching
                        ' child, or Nothing if there is none, which converts implicitly to 0.
                        ' Non-numeric text throws and is logged.
                        MasterFrontend = vSetting.Elements("FrontEnd").Value
                    Next
                    For Each vSetting In dataList
                        MasterBackend = vSetting.Elements("Backend").Value
                    Next
                End With
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Clears UpdateWait, which UpdateWaitingSuccess sets, back to '0' for all rows, but only after
    ''' checking that the column exists. Because the check sits inside the row loop, an empty
    ''' tblOptionen leaves bReset at 0 and nothing is written.
    ''' </summary>
    Public Function ResetUpdateWaiting(ByVal sDatDatenBE As String) As Boolean
        ResetUpdateWaiting = False
        Dim xxDBStrg As String
        Dim DBDat_Anmeldung As New DataSet
        Dim bReset As Byte
        Try
            If Not DatDatenCon_Open(sDatDatenBE) Then
                Exit Function
            End If
            xxDBStrg = "SELECT * from tblOptionen;"
            Dim MyCommand1 As New OleDbCommand(xxDBStrg, conDatDaten)
            ' OleDbDataAdapter Objekt erzeugen und Abfrageergebnis liefern
            Dim objDA As New OleDbDataAdapter(MyCommand1)
            objDA.Fill(DBDat_Anmeldung, "tblOptionen")
            'Datatable erzeugen

            'Abfrageergebnis in Datatable ausgeben
            For Each dtDBDatenabfrageReader In DBDat_Anmeldung.Tables
                For Each DBDatenZeile As DataRow In dtDBDatenabfrageReader.Rows
                    For Each DBDatenSpalte As DataColumn In dtDBDatenabfrageReader.Columns
                        'Suche des UpdateWait index
                        If DBDatenSpalte.ColumnName = "UpdateWait" Then
                            bReset = 1
                        End If
                    Next
                Next
            Next
            If bReset = 1 Then
                ' Reuses MyCommand1 and its open connection, swapping only the command text.
                xxDBStrg = "UPDATE tblOptionen SET tblOptionen.UpdateWait = '0';"
                MyCommand1.CommandText = xxDBStrg
                MyCommand1.ExecuteNonQuery()
            End If
        Catch ex As Exception
            Call Fehlerbehandlung("Fehler In - GetProgFrotend" & vbNewLine & Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Joins three numbers as text and converts the result implicitly to Integer. For example,
    ''' setting 8, MasterFrontend 12 and MasterBackend 5 give "8125", which becomes 8125. An
    ''' exception leaves the result at 0.
    ''' </summary>
    Public Function GetProgFrontend() As Integer
        'Gibt die Programmversion laut Setting und Backend zurück
        GetProgFrontend = Nothing
        Try
            Call FProgDatenFrontend()
            GetProgFrontend = CStr(My.Settings.CashProHauptNo) & CStr(MasterFrontend) & CStr(MasterBackend)
        Catch ex As Exception
            Call Fehlerbehandlung("Fehler In - GetProgFrotend" & vbNewLine & Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Loads the user account, calls spCheckUpdateCashPro, and fills the link, file name, user id,
    ''' server version and server date from the first row. It returns True only when
    ''' Support_Faelligkeit is present and not earlier than now; every other path returns False.
    ''' </summary>
    Public Function FWebUpdate_Allowed() As Boolean
        'Überprüft Lizenzdaten anhand des Useraccounts in CashPro
        FWebUpdate_Allowed = False
        Dim sDBWebCashPro As String = My.Settings.WebConStr
        Dim myConnection As New SqlConnection(sDBWebCashPro)
        Dim cmdWeb As New SqlCommand
        Dim dSupportFaellig As Date
        Dim VersNr As String = Nothing
        Try
            RaiseEvent NachrichtAnAlle("Web-Update wird gestartet!")
            Call UserAccount_Load()
            ' Stops before the web server is contacted when no account name could be read from the
            ' backend.
            If UserAccount = Nothing Then
                Event_Mangagement.EventMeldung("Useraccount konnte nicht verifiziert werden!")
                Exit Function
            End If

            With cmdWeb
                .Parameters.Clear()
                .CommandText = "dbo.spCheckUpdateCashPro"
                .CommandType = CommandType.StoredProcedure
                .Parameters.Add(New SqlParameter("@UserName", UserAccount))

                .Connection = myConnection
                myConnection.Open()
                Dim dtrWebReader As SqlDataReader = cmdWeb.ExecuteReader
                ' Only the first returned row is read. HasRows reports whether the result had any
                ' rows at all, whether or not Read succeeded.
                dtrWebReader.Read()
                If dtrWebReader.HasRows Then
                    'EinzelFelder abrufen
                    If Not System.DBNull.Value.Equals(dtrWebReader("DownloadLink")) Then
                        WebUpdateLink = CStr(dtrWebReader("DownloadLink"))
                    End If
                    If Not System.DBNull.Value.Equals(dtrWebReader("DownloadName")) Then
                        ' Keeps only the file-name part of DownloadName and drops any directory
                        ' part; FDownloadFile prepends UpdateOrdner to it.
                        UpdateFile = Path.GetFileName(CStr(dtrWebReader("DownloadName")))
                    End If
                    If Not System.DBNull.Value.Equals(dtrWebReader("UserId")) Then
                        gUserID = dtrWebReader("UserId")
                    End If
                    If Not System.DBNull.Value.Equals(dtrWebReader("VersNr")) Then
                        VersNr = CStr(dtrWebReader("VersNr"))
                        ' For example "8.12.5" becomes "8125", which is 8125, the same
                        ' concatenated form GetProgFrontend builds, so FWebUpdate can compare the
                        ' two as integers.
                        VersNr = Replace(VersNr, ".", "")
                        ServerDownloadVersStand = CInt(VersNr)
                    End If
                    If Not System.DBNull.Value.Equals(dtrWebReader("VerStand")) Then
                        ' Formatting to yyyy-MM-dd and converting back drops the time, so the
                        ' comparison with FLastPCUpdate is by day.
                        UpdateServerDate = CDate(Format(dtrWebReader("VerStand"), "yyyy-MM-dd"))
                    End If
                    If Not System.DBNull.Value.Equals(dtrWebReader("Support_Faelligkeit")) Then
                        dSupportFaellig = CDate(dtrWebReader("Support_Faelligkeit"))
                        ' Expired support reports the date and leaves the result False. A null
                        ' Support_Faelligkeit also leaves it False, but without any message.
                        If dSupportFaellig < Date.Now Then
                            Event_Mangagement.EventMeldung("Lizenzdaten sind zum: " & dSupportFaellig & " abgelaufen!")
                        Else
                            Event_Mangagement.EventMeldung("Supportdaten gültig bis zum: " & dSupportFaellig)
                            FWebUpdate_Allowed = True
                        End If
                    End If
                Else
                    Event_Mangagement.EventMeldung("Keine gültigen Lizenzdaten gefunden!")
                End If
                dtrWebReader.Close()
            End With
        Catch ex As Exception
            Call Fehlerbehandlung(Now(), ex.Message & vbNewLine & ex.StackTrace)
        Finally
            ' The connection is closed even after an exception; the reader is only closed on the
            ' normal path.
            myConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads UserAccountName from every row of the startup database, with the last row winning. A
    ''' null value resets UserAccount to Nothing. If the connection fails, UserAccount keeps
    ''' whatever it held before.
    ''' </summary>
    Protected Sub UserAccount_Load()
        'In der Backend Datei die Optionsdaten laden
        Dim cmdUserAccount As OleDbCommand
        Try
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) Then
                Exit Sub
            End If
            Dim xxDBStrg As String = "SELECT tblOptionen.UserAccountName FROM tblOptionen"
            cmdUserAccount = New OleDbCommand(xxDBStrg, conDatDaten)
            Dim drUserAccount As OleDbDataReader = cmdUserAccount.ExecuteReader
            While drUserAccount.Read
                If drUserAccount.HasRows Then
                    'UserAccountname laden
                    If Not System.DBNull.Value.Equals(drUserAccount("UserAccountName")) Then
                        UserAccount = CStr(drUserAccount("UserAccountName"))
                        Call Event_Mangagement.EventMeldung("Benutzername erfolgreich geladen...")
                    Else
                        UserAccount = Nothing
                        Call Event_Mangagement.EventMeldung("Benutzername konnte nicht geladen werden. Ausführung wird beendet!")
                    End If
                End If
            End While
            drUserAccount.Close()
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the backend values first and returns True only when VersBuilt is at least 2005; 2004
    ''' or a failed read gives False. As a side effect it also refreshes BackFrontend and
    ''' AutoUpdate.
    ''' </summary>
    Public Function FFrontendBackend_Zugriff() As Boolean
        'Prüft in der CashPro-Datei ob Frontend und Backend auf dem jeweiligen Stand sind
        FFrontendBackend_Zugriff = False
        Try
            Call FProgDaten_Backend(frmProgStart.FirstDBSave)
            If BackBackend >= 2005 Then
                FFrontendBackend_Zugriff = True
            Else
                FFrontendBackend_Zugriff = False
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    Public Function FFrontendBackend_Vergleich() As Boolean
        'Prüft in der User-Datei ob Frontend und Backend auf dem jeweiligen Stand im Backend sind
        FFrontendBackend_Vergleich = False
        Try
            Call FProgDatenFrontend()
            ' Compares sums, not the individual parts. For example, Master 3 + 2005 = 2008 against
            ' Back 2 + 2006 = 2008 gives True, and only a strictly smaller local sum gives False.
            ' The Back values are not reloaded here, so FProgDaten_Backend must have run first.
            If MasterFrontend + MasterBackend < BackFrontend + BackBackend Then
                FFrontendBackend_Vergleich = False
            Else
                FFrontendBackend_Vergleich = True
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' With 0 it stamps today's date. Any other value stamps the date 22 days earlier. The date is
    ''' passed as a "d/MM/yyyy" string on a Date-typed parameter, and with no WHERE clause every row
    ''' is updated.
    ''' </summary>
    Public Sub FUpdateDate_Refresh(ByVal bZeitraum As Byte)
        'Tagesdatum reinschreiben
        'Wird in der Auto_Update Funktion genutzt
        Try
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) Then
                Exit Sub
            End If
            Dim sSql As String = "UPDATE tblOptionen SET tblOptionen.Update_Date = @DateNow"
            Dim cmdUpdateDate As New OleDbCommand(sSql, conDatDaten)
            cmdUpdateDate.Parameters.Add("@DateNow", OleDbType.Date)
            If bZeitraum = 0 Then
                cmdUpdateDate.Parameters("@DateNow").Value = Format(Now(), "d/MM/yyyy")
            Else
                cmdUpdateDate.Parameters("@DateNow").Value = Format(DateAdd(DateInterval.Day, -22, Now()), "d/MM/yyyy")
            End If
            cmdUpdateDate.ExecuteNonQuery()
        Catch ex As Exception
            Call Fehlerbehandlung(Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the given text, which is the downloaded file name when called from FDownloadFile, in
    ''' UpdateWait for all rows; ResetUpdateWaiting later sets it back to '0'.
    ''' </summary>
    Public Sub UpdateWaitingSuccess(ByVal sProgVersion As String)
        'TageDatum reinschreiben
        Try
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) Then
                Exit Sub
            End If
            Dim sSQL As String = "UPDATE tblOptionen SET tblOptionen.UpdateWait = @ProgVersion;"
            Dim updateWaitingCommand As New OleDbCommand(sSQL, conDatDaten)
            updateWaitingCommand.Parameters.Add(New OleDbParameter("@ProgVersion", sProgVersion))
            updateWaitingCommand.ExecuteNonQuery()
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the AutoUpdate flag into every row of tblOptionen in the startup database.
    ''' </summary>
    Public Sub AutoUpdate_Refresh(ByVal bAutoUpdate As Boolean)
        Dim xxDBStrg As String = Nothing
        Try
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) Then
                Exit Sub
            End If
            xxDBStrg = "UPDATE tblOptionen SET tblOptionen.AutoUpdate = @AutoUpdate"
            Dim cmdUpdate As New OleDbCommand(xxDBStrg, conDatDaten)
            cmdUpdate.Parameters.Add(New OleDbParameter("@AutoUpdate", bAutoUpdate))
            cmdUpdate.ExecuteNonQuery()
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the local version number, then lets FWebUpdate_Allowed fill the server fields, which
    ''' is why that call must come before both comparisons. The date check takes precedence over the
    ''' version check, and the result is reported through Event_Mangagement.
    ''' </summary>
    Public Function FWebUpdate(ByVal sDatDatenBackend As String) As Boolean
        'Läd die Programmversion von der WebDatenbank und bietet Abfrage zum Download der Datei
        FWebUpdate = False
        Dim iProgVersion As Integer = 0
        Try
            Call FProgDatenFrontend()
            iProgVersion = CStr(My.Settings.CashProHauptNo) & CStr(MasterFrontend) & CStr(MasterBackend)

            'Aufruf für Lizenzdaten und Abgleich für den Update-Check
            If FWebUpdate_Allowed() = True Then
                'Zuerst wird abgefragt ob eine aktulle Version zum Download bereitsteht
                Dim sUpdatePath As String
                ' If this PC last updated on a day before the server's version date, a download is
                ' offered even when the version numbers match.
                If FLastPCUpdate() < UpdateServerDate Then
                    'Prüfen ob im Backend ein Update Verzeichnis vorhanden ist sonst erstellen
                    sUpdatePath = FCheckUpdateVerzeichnis(sDatDatenBackend)
                    UpdateOrdner = sUpdatePath
                    ' "NotExist" only comes back when FCheckUpdateVerzeichnis hit an exception
                    ' while creating the folder.
                    If sUpdatePath = "NotExist" Then
                        MessageBox.Show("Bitte erstellen Sie zunächst einen Ordner \Update im Verzeichnis:" & vbNewLine & vbNewLine & Path.GetDirectoryName(sDatDatenBackend), "Update-Prüfung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        Call Event_Mangagement().EventMeldung("Ein aktulles Update steht zum Download bereit. Weiter mit [Update]")
                        Call Event_Mangagement().EventButtonEnable(True)
                    End If

                ElseIf iProgVersion < ServerDownloadVersStand Then
                    'Prüfen ob im Backend ein Update Verzeichnis vorhanden ist sonst erstellen
                    sUpdatePath = FCheckUpdateVerzeichnis(sDatDatenBackend)
                    UpdateOrdner = sUpdatePath
                    'Downloadmöglichkeit anbieten
                    Call Event_Mangagement().EventMeldung("Ein aktulles Update steht zum Download bereit. Weiter mit [Update]")
                    Call Event_Mangagement().EventButtonEnable(True)
                Else
                    'CasPro_Start
                    Call Event_Mangagement().EventMeldung("Ihre Programmversion ist auf dem aktuellen Stand!")
                    ' Neither a newer date nor a higher number, so the program start is allowed to
                    ' continue.
                    Call Event_Mangagement().EventCashProFortsetzen(True)
                End If
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Returns the day this PC last updated: the newest tblUpdateHistorie entry for its PCName,
    ''' otherwise tblOptionen.Update_Date. If the history table is missing it returns today, so only
    ''' a server date after today triggers the date branch. A failed connection or exception returns
    ''' 2000-01-01.
    ''' </summary>
    Private Function FLastPCUpdate() As Date
        'Gibt das letzte Updatedatum des PCs zurück
        FLastPCUpdate = #1/1/2000#
        Try
            If Not FUpdateHistorieExists() Then
                FLastPCUpdate = Format(Date.Now, "yyyy-MM-dd")
                Exit Function
            End If

            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) Then
                Exit Function
            End If
            Dim dtUpdate As Date
            Dim sSql_CmdText As String
            Dim updateCommand As New OleDbCommand With {
                .Connection = conDatDaten,
                .CommandText = "SELECT tblOptionen.Update_Date FROM tblOptionen;"
            }
            updateCommand.ExecuteNonQuery()
            Dim updateReader As OleDbDataReader = updateCommand.ExecuteReader()
            ' The last row wins and a null becomes now. If tblOptionen has no rows, dtUpdate keeps
            ' Date's default of year 1, which is older than any server date.
            While updateReader.Read
                If Not System.DBNull.Value.Equals(updateReader("Update_Date")) Then
                    dtUpdate = CDate(updateReader("Update_Date"))
                Else
                    dtUpdate = Date.Now
                End If
            End While
            updateReader.Close()
            ' TOP 1 with descending order gives this PC's newest file time. OleDb binds parameters
            ' by position, so the single @PCName matches the one placeholder.
            sSql_CmdText = "SELECT TOP 1 tblUpdateHistorie.UpdateVersFileDateTime FROM tblUpdateHistorie WHERE (((tblUpdateHistorie.PCID)=@PCName)) ORDER BY tblUpdateHistorie.UpdateVersFileDateTime DESC;"
            updateCommand.CommandText = sSql_CmdText
            updateCommand.Parameters.Add(New OleDbParameter("@PCName", My.Settings.PCName))
            updateCommand.Connection = conDatDaten
            updateCommand.ExecuteNonQuery()
            'Prüfen ob Update-Datum vorhanden ist
            updateReader = updateCommand.ExecuteReader()
            If updateReader.HasRows Then
                While updateReader.Read
                    If Not System.DBNull.Value.Equals(updateReader("UpdateVersFileDateTime")) Then
                        'Prüfen ob Update-Datum leer ist
                        FLastPCUpdate = Format(updateReader("UpdateVersFileDateTime"), "yyyy-MM-dd")
                    End If
                End While
            Else
                'Wenn noch kein Datum vorhanden ist wird das Update-Datum der DB genommen
                FLastPCUpdate = Format(dtUpdate, "yyyy-MM-dd")
            End If
            updateReader.Close()
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' There are three outcomes: a missing file returns False and leaves the flag untouched, a lock
    ''' file returns False and sets the flag True, and a started process returns True. Callers
    ''' should start the flag at False, because this method never writes False to it.
    ''' </summary>
    Public Function FCashProUpdateExe_Execute(ByVal sExePath As String, ByRef bolUPdateSperre As Boolean) As Boolean
        Dim UpdateRun As Object
        FCashProUpdateExe_Execute = False
        Try
            If File.Exists(sExePath) Then

                Dim sUpdateFolder As String = Path.GetDirectoryName(sExePath)
                ' Adds the trailing backslash so the lock path joins correctly, for example
                ' "C:\Upd" becomes "C:\Upd\UpdateLock.txt".
                If Right(sUpdateFolder, 1) <> "\" Then
                    sUpdateFolder = sUpdateFolder & "\"
                End If
                'Hier wird geprüft ob eine UpdateLock.txt existiert ==> wenn ja dann keine Ausführung, darf nicht vom User gelöscht werden
                If File.Exists(sUpdateFolder & "UpdateLock.txt") Then
                    bolUPdateSperre = True
                    Exit Function
                End If

                ' The path is quoted so spaces survive. Wait is False, so Shell returns right away
                ' and does not wait for the installer to finish.
                UpdateRun = Shell("""" & sExePath & """" _
                                                , AppWinStyle.MaximizedFocus, False)
                FCashProUpdateExe_Execute = True
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' For a backend at "D:\Kasse\Daten.mdb" this returns "D:\Kasse\Update\", creating the folder
    ''' if needed. "NotExist" is returned only when an exception occurs, with missing permission
    ''' shown in a message box.
    ''' </summary>
    Public Function FCheckUpdateVerzeichnis(ByVal sBackendDB As String) As String
        'Überprüft ob der Update-Ordner im Verzeichnis der Backend-Datei vorhanden ist
        'Wenn nicht --> Erstellung
        FCheckUpdateVerzeichnis = "NotExist"
        Dim sUpdatePath As String = Nothing
        Try
            sUpdatePath = Path.GetDirectoryName(sBackendDB) & "\Update\"
            If Directory.Exists(sUpdatePath) Then
                FCheckUpdateVerzeichnis = sUpdatePath
            Else
                My.Computer.FileSystem.CreateDirectory(sUpdatePath)
                FCheckUpdateVerzeichnis = sUpdatePath
            End If
        Catch ex As UnauthorizedAccessException
            MessageBox.Show("Sie haben keine Berechtigung dieses Verzeichnis zu erstellen", "Erstellung Update-Verzeichnis", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    Public Function FUpdateHistorieExists() As Boolean
        'Prüfen ob die Tabelle UpdateHistorie vorhanden ist
        FUpdateHistorieExists = False
        Try
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) Then
                Exit Function
            End If
            Dim schemaCommand As New OleDbCommand
            schemaCommand.Connection = conDatDaten
            ' The restriction array is catalog, schema, table name and table type; only the type
            ' is fixed, to "TABLE", so views and system tables are not listed.
            Dim schemaTable As DataTable = conDatDaten.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Row In schemaTable.Rows
                If CStr(Row("Table_Name")) = "tblUpdateHistorie" Then
                    FUpdateHistorieExists = True
                End If
            Next
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Looks only at the newest install row, because Exit While stops after the first row. It
    ''' searches that row's text for MasterFrontend and _MasterBackend joined without the main
    ''' number, for example 12 and 5 give "125". It does not load those values itself.
    ''' </summary>
    Public Function FFrontEndUpdaten() As Boolean
        'Wenn der Update bereits durch die Exe ausgeführt wird dann frage nach ob die neue Version gestartet werden soll
        'Achtung wird nicht verwendet --> sSatt dessen --> wird neuer Start des Updates aktzeptiert.
        FFrontEndUpdaten = False
        Try
            Dim UpdateReader As OleDbDataReader
            If Not DatDatenCon_Open(frmProgStart.FirstDBSave) Then
                Exit Function
            End If
            Dim sSqlCmdTextInstall As String = "SELECT TOP 1 tblUpdateHistorie.UpdateVersInstalled, tblUpdateHistorie.InstallTime FROM tblUpdateHistorie ORDER BY tblUpdateHistorie.InstallTime DESC;"
            Dim updateCommand As New OleDbCommand With {
                    .CommandText = sSqlCmdTextInstall,
                    .Connection = conDatDaten
                }
            UpdateReader = updateCommand.ExecuteReader()
            If UpdateReader.HasRows Then
                While UpdateReader.Read
                    If Not System.DBNull.Value.Equals(UpdateReader("UpdateVersInstalled")) Then
                        Dim sUpdateCheckVersion As String = CStr(UpdateReader("UpdateVersInstalled"))
                        Dim lProgramVersion As Long
                        lProgramVersion = CStr(MasterFrontend) & CStr(_MasterBackend) 'Wir suchen nur das aktuelle Update und nicht ein Programm älterer Versionen
                        If InStr(sUpdateCheckVersion, CStr(lProgramVersion)) = 0 Then
                            'Die Installierte Programmversion im Verzeichnis ist niedriger
                        Else
                            Dim bolSperreUpdate As Boolean
                            ' On a match, the stored UpdateVersInstalled text itself is passed as
                            ' the path of the exe to start.
                            If FCashProUpdateExe_Execute(sUpdateCheckVersion, bolSperreUpdate) Then
                                FFrontEndUpdaten = True
                            End If
                        End If
                    End If
                    Exit While
                End While
            End If
            UpdateReader.Close()
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Needs UpdateOrdner, UpdateFile and WebUpdateLink from FWebUpdate on this same instance. It
    ''' downloads the file, marks UpdateWait, tries to start the installer, then records the
    ''' download on the server and in a local log. It returns True only when the installer was
    ''' started.
    ''' </summary>
    Public Function FDownloadFile(ByVal sKassenID As String) As Boolean
        'Download im eigens erstellten Verzeichnis
        FDownloadFile = False
        Dim sDowloadPath As String = Nothing
        Try
            'Hier kann eine Deaktivierung gelegt werden ==> Verhinderung der Ausführung, wenn die Exe eine Update-Lock hat
            'Falls keine Ausführung, dann Update gar nicht erst downloaden

            sDowloadPath = UpdateOrdner & UpdateFile
            Call Event_Mangagement.EventMeldung("Setup-Datei - " & UpdateFile & " - wird heruntergeladen...")
            ' The arguments mean no user name or password, a progress dialog shown, a 5000 ms
            ' timeout and overwriting an existing file. Cancelling the dialog raises the
            ' OperationCanceledException handled below.
            My.Computer.Network.DownloadFile(
                WebUpdateLink,
                sDowloadPath,
                "",
                "",
                True,
                5000,
                True
            )

            'Download Speichern für Update-Waiting
            If File.Exists(sDowloadPath) Then
                UpdateWaitingSuccess(UpdateFile)
            End If
            ' A separate instance is enough here, because FCashProUpdateExe_Execute and
            ' FUpdateDate_Refresh use only their arguments and the startup database, not this
            ' instance's fields.
            Dim clsCheckVersion As New ClsUpdate
            Dim bolSperreUpdate As Boolean
            If Not clsCheckVersion.FCashProUpdateExe_Execute(sDowloadPath, bolSperreUpdate) Then
                'Nachricht-Keine PErsonen-Ausführung falls Lock vorliegt
                MessageBox.Show("Das Update kann nicht direkt ausgeführt werden, da noch Umsatzdaten ohne Tagesabschluss gespeichert sind." & vbNewLine _
                                & "CashPro hat das Programmupdate für den nächsten Start nach einem Tagesabschluss vorgemerkt!", "Update-Prüfung",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' The message appears on any failed start, including a missing file. Only the lock
                ' case goes on to record the download.
                If Not bolSperreUpdate Then
                    Exit Function
                End If
            End If

            Call FUpdateInfo_Save(UpdateFile, sKassenID)
            Call FUpdateLog_Create(sDowloadPath)
            ' With a lock, Update_Date is stamped with today and the method returns False, leaving
            ' the installer to be run later.
            If bolSperreUpdate Then
                Call clsCheckVersion.FUpdateDate_Refresh(0)
                Exit Function
            End If

            FDownloadFile = True

        Catch ex As OperationCanceledException
            ' Deletes the partly downloaded file after a cancel, so the next attempt starts clean.
            If File.Exists(sDowloadPath) Then
                File.Delete(sDowloadPath)
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Sends the user id from FWebUpdate_Allowed, a version text, the hardware id, the size of the
    ''' sales database and the cash register id to spCashProUpdateInfo_Save.
    ''' </summary>
    Private Sub FUpdateInfo_Save(ByVal strVersNr As String, ByVal sKassenID As String)
        'Sichert die Downloadinformationen in einer Tabelle des Entwicklungsservers.
        Dim sDBWebCashPro As String = My.Settings.WebConStr
        Dim myConnection As New SqlConnection(sDBWebCashPro)
        Dim cmdWeb As New SqlCommand
        Dim oSSP As New ClsSSP
        Dim lBackupDBLength As Integer = 0
        Dim sBackupDBPath As String = Nothing

        Try
            Call FProgDatenFrontend()
            'Frontend,Backend Version ermitteln beim Download
            sBackupDBPath = System.IO.Path.GetDirectoryName(frmProgStart.FirstDBSave) & "\DatUmsatz_be.mdb"
            ' DatUmsatz_be.mdb is looked up next to the startup database; if it is missing, a size
            ' of 0 is sent.
            If File.Exists(sBackupDBPath) Then
                lBackupDBLength = FileLen(sBackupDBPath)
                lBackupDBLength = BytesToMegabytes(lBackupDBLength)
            Else
                lBackupDBLength = 0
            End If

            ' Gives, for example, "Version-Ausführung: 8125" followed directly by the ProgVersion
            ' setting, then the download file name.
            Dim sVers_Build As String = "Version-Ausführung: " & CStr(My.Settings.CashProHauptNo) & CStr(MasterFrontend) & CStr(MasterBackend) & My.Settings.ProgVersion & " - Download-Datei: " & strVersNr

            'Reinschreiben in die Datenbank
            With cmdWeb
                .CommandText = "dbo.spCashProUpdateInfo_Save"
                .CommandType = CommandType.StoredProcedure
                .Parameters.Add("@UserID", SqlDbType.UniqueIdentifier)
                .Parameters("@UserID").Value = gUserID
                .Parameters.Add(New SqlParameter("@VersStand", sVers_Build))
                .Parameters.Add(New SqlParameter("@HardwareID", oSSP.GetHardwareID))
                .Parameters.Add(New SqlParameter("@DBSize", lBackupDBLength))
                .Parameters.Add(New SqlParameter("@KassenID", sKassenID))
                .Connection = myConnection
                myConnection.Open()
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        Finally
            myConnection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the local concatenated number is lower than iDownloadVers, for
    ''' example 8125 against 8130, and the user answers Yes so the installer starts. A No answer or
    ''' an equal or higher local number returns False.
    ''' </summary>
    Public Function FVglDownload_AktProg(ByVal iDownloadVers As Integer, ByVal sUpdatePath As String) As Boolean
        'Vergleich der Downloadversion mit der aktuell genutzten Version
        FVglDownload_AktProg = False
        Try
            Call FProgDatenFrontend()
            If CInt(CStr(My.Settings.CashProHauptNo) & CStr(MasterFrontend) & CStr(MasterBackend)) < iDownloadVers Then
                Select Case MessageBox.Show(("Für Ihre CashPro-Version wurde ein aktuelles Update heruntergeladen." & vbNewLine & "Möchten Sie dieses Update jetzt ausführen?"),
                                            "CashPro-Programmupdate",
                                            MessageBoxButtons.YesNo,
                                            MessageBoxIcon.Question,
                                            MessageBoxDefaultButton.Button1)

                    Case System.Windows.Forms.DialogResult.Yes
                        Dim ProgramRun
                        ' Wait is False, so control returns at once while the installer keeps
                        ' running.
                        ProgramRun = Shell("""" & sUpdatePath & """" _
                                                    , AppWinStyle.MaximizedFocus, False)
                        FVglDownload_AktProg = True

                End Select
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites UpdateInfo.txt in GetPath() with four lines: a caption with the time, the
    ''' installer path, the server date and the installer's last write time. FDownloadFile only
    ''' calls it once the downloaded file exists.
    ''' </summary>
    Private Sub FUpdateLog_Create(ByVal sUpdateFile As String)
        Dim strFileUpdate As String
        Dim sDateFiletime As Date
        Dim sDateFileInfo As String = CStr(Now)
        Try
            'File mit dem Update erstellen

            strFileUpdate = GetPath() & "UpdateInfo.txt"

            Dim swFile As System.IO.StreamWriter
            swFile = My.Computer.FileSystem.OpenTextFileWriter(strFileUpdate, False)
            swFile.WriteLine("Update-Erstellung" & Date.Now)
            swFile.WriteLine(sUpdateFile)
            ' The "u" pattern gives a sortable form ending in Z, and it does not convert the value
            ' to UTC.
            swFile.WriteLine(Format(UpdateServerDate, "u"))
            sDateFiletime = File.GetLastWriteTime(sUpdateFile)
            swFile.WriteLine(Format(sDateFiletime, "u"))
            swFile.Close()
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Adds BackupManuell and BackupManNotiz and then sets BackupManuell to 1 for all rows, but
    ''' only if the column was not found. The check runs inside the row loop, so on an empty table
    ''' the ALTER is still attempted and fails, and the error is logged, if the column already
    ''' exists.
    ''' </summary>
    Public Sub Update_CashPro736(ByVal strDBPath As String)
        'Update für eine Tabelle in Backend Datei
        Dim DBDat_Update As New DataSet
        Dim DBDatenabfrageReader As Object
        Dim xxDBStrg As String
        Dim bExist As Byte
        Try
            If Not DatDatenCon_Open(strDBPath) Then
                Exit Sub
            End If
            xxDBStrg = "SELECT * FROM tblOptionen;"
            Dim MyCommand1 As New OleDbCommand(xxDBStrg, conDatDaten)
            ' OleDbDataAdapter Objekt erzeugen und Abfrageergebnis liefern
            Dim objDA As New OleDbDataAdapter(MyCommand1)
            objDA.Fill(DBDat_Update, "Update")
            'Datatable erzeugen

            'Abfrageergebnis in Datatable ausgeben
            For Each DBDatenabfrageReader In DBDat_Update.Tables
                For Each DBDatenZeile As DataRow In DBDatenabfrageReader.Rows
                    For Each DBDatenSpalte As DataColumn In DBDatenabfrageReader.Columns
                        'Suche des UpdateWait index
                        If DBDatenSpalte.ColumnName = "BackupManuell" Then
                            bExist = 1
                        End If
                    Next
                Next
            Next
            With MyCommand1
                If bExist = 0 Then
                    .CommandText = "ALTER TABLE tblOptionen ADD COLUMN BackupManuell Byte DEFAULT 0"
                    .ExecuteNonQuery()
                    .CommandText = "Alter Table tblOptionen Add COLUMN BackupManNotiz Text(255)"
                    .ExecuteNonQuery()
                    .CommandText = "Update tblOptionen SET BackupManuell = @BackupManuell"
                    ' Only the final UPDATE uses a parameter; it is added to the reused command
                    ' after the two ALTER statements have run.
                    .Parameters.Add(New OleDbParameter("@BackupManuell", 1))
                    .ExecuteNonQuery()
                End If
            End With


        Catch ex As Exception
            Call Fehlerbehandlung(Now(), ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
End Class
