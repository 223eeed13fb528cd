' Wraps a fiscal signature device, reached through the Native module, in a COM-visible class. A
' host application uses it to open the device, set its PINs, read its identity and status, sign
' transaction start and finish records, and export its log data as TAR files. The usual order is
' TSE_Open first, then CheckTSEInitialize or TSE_CashLoad, then the transaction and export
' methods. Instance state links these calls: LogPath sets where every step is logged,
' NextSynchTime and TimeSynchIntervall let TSE_UpdateTime skip needless clock updates, and
' Get_OpenTransactionNo fills the open-transaction collection that ColOpenTransaction_Read reads
' back. Most device methods catch their own exceptions, show them in a message box and report
' failure through their result; general hex, time, file, registry and password helpers follow.
#Region "Imports"
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text
Imports System.Timers
Imports Zimpler.TAR
Imports System.Xml
Imports FenlaVex.TSE

#End Region

''' <summary>
''' ComClass exposes the public members to COM clients under the three GUIDs below. COM needs a
''' public parameterless constructor to create the class, which the implicit default constructor
''' provides.
''' </summary>
<Microsoft.VisualBasic.ComClass(TSEFunction.ClassId, TSEFunction.InterfaceId, TSEFunction.EventsId)> _
Public Class TSEFunction
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "5E9F405A-13F0-4ED4-BA69-F973D08731FA"
    Public Const InterfaceId As String = "C6243E4C-9C3F-4D31-AF4E-FD1BF144DEC7"
    Public Const EventsId As String = "2C2E29E7-5E1E-423E-AA77-96CDEC148EB8"

#End Region
#Region "TPM-Class"

    ''' <summary>
    ''' Access rights passed to CreateFile; the values match the Win32 GENERIC_READ, GENERIC_WRITE,
    ''' GENERIC_EXECUTE and GENERIC_ALL flags.
    ''' </summary>
    Public Enum DesiredAccess As Integer
        ''' <summary>
        ''' &amp;H80000000 does not fit a positive Integer, so VB stores it as -2147483648; Win32
        ''' still receives the same bit pattern with only the top bit set.
        ''' </summary>
        Read = &H80000000
        Write = &H40000000
        Execute = &H20000000
        All = &H10000000
    End Enum

    ''' <summary>
    ''' Share flags for CreateFile; they can be combined with Or, for example Read Or Write gives 3,
    ''' so other handles may read and write while this one is open.
    ''' </summary>
    Public Enum ShareMode As Integer
        None = &H0
        Read = &H1
        Write = &H2
        Delete = &H4
    End Enum

    ''' <summary>
    ''' Creation dispositions for CreateFile, numbered 1 to 5 as Win32 defines them; OpenExisting
    ''' fails when the path does not exist.
    ''' </summary>
    Public Enum CreateMode As Integer
        CreateNew = 1
        CreateAlways = 2
        OpenExisting = 3
        OpenAlways = 4
        TruncateExisting = 5
    End Enum

    ''' <summary>
    ''' Raw Win32 values kept as Integer; the two with the top bit set become negative numbers for
    ''' the same reason as DesiredAccess.Read.
    ''' </summary>
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const FILE_SHARE_READ As Integer = &H1
    Private Const OPEN_EXISTING As Integer = 3
    Private Const OPEN_ALWAYS As Integer = 4
    Private Const FILE_FLAG_NO_BUFFERING As Integer = &H20000000
    Private Const FILE_FLAG_WRITE_THROUGH As Integer = &H80000000

    ''' <summary>
    ''' Declare Auto lets the runtime choose the Unicode or ANSI export for the string argument. The
    ''' returned handle has to be released through CloseHandle.
    ''' </summary>
    Public Declare Auto Function CreateFile Lib "kernel32" ( _
    ByVal lpFileName As String, _
    ByVal dwDesiredAccess As DesiredAccess, _
    ByVal dwShareMode As ShareMode, _
    ByVal lpSecurityAttributes As IntPtr, _
    ByVal dwCreationDisposition As CreateMode, _
    ByVal dwFlagsAndAttributes As Integer, _
    ByVal hTemplateFile As IntPtr _
    ) As IntPtr

    ''' <summary>
    ''' Fills lpBuffer with up to nNumberOfBytesToRead bytes and returns the real count through
    ''' lpNumberOfBytesRead; a nonzero result means success. Passing IntPtr.Zero for lpOverLapped
    ''' makes the read synchronous.
    ''' </summary>
    Public Declare Auto Function ReadFile Lib "kernel32" ( _
    ByVal hFile As IntPtr, _
    ByVal lpBuffer As Byte(), _
    ByVal nNumberOfBytesToRead As Integer, _
    ByRef lpNumberOfBytesRead As Integer, _
    ByVal lpOverLapped As IntPtr _
    ) As Integer

    Public Declare Function CloseHandle Lib "kernel32" Alias "CloseHandle" (ByVal hObject As IntPtr) As Boolean

#End Region

#Region "Membervariables"

    ''' <summary>
    ''' Start of Unix time in UTC, used by UnixTimeStampToLocalTime to turn device log times,
    ''' counted in seconds, into DateTime values.
    ''' </summary>
    Private Shared ReadOnly UnixEpoch As New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)

    ''' <summary>
    ''' Holds one InitOpenTransactionNoClass per open device transaction, keyed "1", "2", … in the
    ''' order GetOpenTransactions returned them; Get_OpenTransactionNo rebuilds it on each call.
    ''' </summary>
    Public colOpenTransaction As New Collection
    ''' <summary>
    ''' Keys already handed out by GetNewKassenID on this instance, so the same instance never
    ''' returns a key twice.
    ''' </summary>
    Private allocated As New List(Of String)

#End Region
#Region "TSEProperty-Decrleration"
    ''' <summary>
    ''' Set to True only at the end of a full TSE_Open; TSE_Close leaves it as it is.
    ''' </summary>
    Private TSEOpenCheck_ As Boolean
    ''' <summary>
    ''' Base directory for logs and certificate files; TSELogWritetoFile writes nothing until
    ''' TSE_Open or TSE_Close has set it.
    ''' </summary>
    Private LogPath_ As String
    ''' <summary>
    ''' Interval in seconds read from the device in TSE_Open; TSE_UpdateTime adds it to the current
    ''' UTC time to schedule the next clock update.
    ''' </summary>
    Private iTimeSynchIntervall_ As Int16
    ''' <summary>
    ''' UTC time after which TSE_UpdateTime must push the clock to the device again;
    ''' DateTime.MinValue until TSE_Open sets it.
    ''' </summary>
    Private NextSynchTime_ As DateTime
    ''' <summary>
    ''' Last transaction number read out of colOpenTransaction by ColOpenTransaction_Read.
    ''' </summary>
    Private iOpenTransactNo_ As Integer

    Private Property TSEOpenCheck() As Boolean
        Get
            Return TSEOpenCheck_
        End Get
        Set(ByVal value As Boolean)
            TSEOpenCheck_ = value
        End Set
    End Property

    Private Property LogPath() As String
        Get
            Return LogPath_
        End Get
        Set(ByVal value As String)
            LogPath_ = value
        End Set
    End Property

    Private Property TimeSynchIntervall() As Int16
        Get
            Return iTimeSynchIntervall_
        End Get
        Set(ByVal value As Int16)
            iTimeSynchIntervall_ = value
        End Set
    End Property

    Private Property NextSynchTime() As DateTime
        Get
            Return NextSynchTime_
        End Get
        Set(ByVal value As DateTime)
            NextSynchTime_ = value
        End Set
    End Property

    Public Property OpenTransactNo() As Integer
        Get
            Return iOpenTransactNo_
        End Get
        Set(ByVal value As Integer)
            iOpenTransactNo_ = value
        End Set
    End Property

    ''' <summary>
    ''' Boxes a single open transaction number so it can be stored as an object in the VB
    ''' Collection.
    ''' </summary>
    Private Class InitOpenTransactionNoClass
        Public iTransactNo As Integer = 0
    End Class

#End Region

#Region "Publics"

    ''' <summary>
    ''' Used as the PUK when TSE_Initialisieren sets PINs and when the PIN reset methods unblock a
    ''' user; TSE_CheckInitialisiert hands it back to the caller.
    ''' </summary>
    Private Const sAdminPUK As String = "<ADMIN_PUK>"    'PUK: bei uns wird durchgängig die Standard-PUK (Pin-Rücksetz-Key) gesetzt
    Private Const sTimeAdminPUK As String = "<TIME_ADMIN_PUK>" 'PUK: bei uns wird durchgängig die Standard-PUK (Pin-Rücksetz-Key) gesetzt

#End Region

#Region "Smartcard saving"

    ''' <summary>
    ''' File name appended directly to My.Settings.TSEPath, so that path has to end with a
    ''' separator.
    ''' </summary>
    Const conSmartReaderFile As String = "SmartLog.txt"

#End Region

#Region "Test hochfahren und TSE-Initialisierung suchen"
    'TSE-Speicherinitalisierung -
    Public Function GetTSE_OpenCheck() As Boolean
        ' Returns the flag set by a full TSE_Open. It stays False when TSE_Open returned early
        ' because the device already answered the PIN status query.
        GetTSE_OpenCheck = False
        Try
            GetTSE_OpenCheck = TSEOpenCheck
        Catch ex As Exception
            MsgBox(Err.Description,
               MsgBoxStyle.Critical,
              "Fehler in - GetTSE_OpenCheck")
        End Try
    End Function

    ''' <summary>
    ''' Gives the caller the current UTC time and the local offset from UTC in whole hours, both
    ''' from the machine clock and time zone.
    ''' </summary>
    Public Sub GET_UTCTimeInfo(ByRef UTCTime As DateTime, ByRef OuTUTCOffset As Int16)
        Try

            UTCTime = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            ' TotalHours is a Double and is rounded on assignment to Int16, so UTC+2 gives 2 and a
            ' zone at +5.5 hours gives 6 (round half to even).
            OuTUTCOffset = TimeZone.CurrentTimeZone.GetUtcOffset(Now()).TotalHours

        Catch ex As Exception
            MsgBox(Err.Description,
               MsgBoxStyle.Critical,
              "Fehler in - TSE_GETUTC_Info")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the device at sTSEPath and prepares the state later calls depend on: the log path, the
    ''' sync interval and the first sync time. Returns True at once when the device already answers
    ''' a PIN status query; otherwise it opens the device directly and closes it again if that
    ''' fails.
    ''' </summary>
    Public Function TSE_Open(ByVal sTSEPath As String, ByVal sProgPath As String, ByRef OutMessage As String) As Boolean
        TSE_Open = False
        Try
            ' The path is kept in application settings so TimerElapsed can build its file path
            ' from it later; the sleep gives the device a short pause before the drive check.
            My.Settings.TSEPath = sTSEPath
            Threading.Thread.Sleep(100)

            If Not TSEDeviceCheck(My.Settings.TSEPath) Then
                Exit Function
            End If

            ' LogPath must be set before the first TSELogWritetoFile call, because the logger
            ' looks for the DatLogs folder under this path and writes nothing without it.
            LogPath = sProgPath
            TSELogWritetoFile("Function:", "***TSE_Open***")

            ' Überprüfen ob der Pin bereits gesetzt wurde
            Dim CheckPin As Object = Native.GetPinStatus()
            ' CheckPin is typed Object, so members are late bound and resolved without regard to
            ' case; pinstate and pinState name the same member.
            TSELogWritetoFile("PinStatus", CheckPin.pinstate)

            ' A successful PIN status read means the device is already reachable, so no second
            ' OpenDirect is made and TSEOpenCheck and NextSynchTime keep their old values.
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                TSELogWritetoFile("Function:", "***TSE Bereits geöffnet***")
                TSELogWritetoFile(CheckPin.pinState.ToString, CheckPin.pinstate)
                TSELogWritetoFile("EndFunction:", "")
                Return True
            End If
            ' Without the DatLogs folder no log lines could be written, so opening stops here with
            ' False before the device is touched.
            If System.IO.Directory.Exists(LogPath & "\DatLogs") = False Then
                MsgBox(
                "Das Windows-Verzeichnis \DatLogs existiert nicht im Installationspfad von CashPro." &
                vbNewLine & "Bitte legen Sie dieses Verzeichnis an, ansonsten können die Logdateien nicht gespeichert werden!",
                MsgBoxStyle.Critical,
               "Speicherung von UmsatzLogDaten in Textdatei")

                Exit Function
            End If

            ' Das TSE Physikalisch öffnen
            Dim OpenTSE = Native.OpenDirect(sTSEPath, 5000)
            ' The device's return code text goes back to the caller in both outcomes, so the host
            ' can show why opening failed.
            OutMessage = OpenTSE.ToString
            TSELogWritetoFile("OpenTSE:", OpenTSE.ToString)

            ' On failure TSE_Close is still called so the library does not keep a half-open
            ' connection before returning False.
            If (OpenTSE <> Native.SeReturnCode.ExecutionOk) Then
                TSE_Close(LogPath)
                Exit Function
            End If
            'Aktive TSEOpenCheck
            Dim TimeSynchInt As Object = Native.GetTimeSyncInterval()

            ' A failed interval read is only logged; TimeSynchIntervall then keeps its previous
            ' value, which is 0 on a new instance and makes TSE_UpdateTime sync on every call.
            If TimeSynchInt.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                ' A device value above 32767 overflows the Int16 property and ends TSE_Open
                ' through its exception handler.
                TimeSynchIntervall = TimeSynchInt.timeSyncInterval
                TSELogWritetoFile("GetTimeSyncInterval:", TimeSynchIntervall)
            Else
                TSELogWritetoFile("GetTimeSyncInterval:", TimeSynchInt.ReturnCode.ToString)
            End If

            TSELogWritetoFile("EndFunction:", "")
            ' Setting the next sync ten minutes in the past makes the first TSE_UpdateTime after
            ' opening push the clock to the device immediately instead of waiting one interval.
            NextSynchTime = TimeZone.CurrentTimeZone.ToUniversalTime(Now()).AddMinutes(-10)
            TSEOpenCheck = True
            TSE_Open = True
        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
               "Fehler in - TSE_Open")
        End Try
    End Function

    ''' <summary>
    ''' Has the signature of a System.Timers.Timer Elapsed handler and creates, or empties, the
    ''' SmartLog.txt file in the device path each time it fires.
    ''' </summary>
    Public Sub TimerElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        Try
            ' File.CreateText truncates an existing file, and the empty Using block closes it at
            ' once, so the file is left with zero length.
            Using w As System.IO.StreamWriter = File.CreateText(My.Settings.TSEPath & conSmartReaderFile)
            End Using
        Catch ex As Exception
            MsgBox(Err.Description,
              MsgBoxStyle.Critical,
             "Fehler in - TimerElapsed")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the library connection to the device and logs the result under sProgPath, which also
    ''' becomes the new LogPath.
    ''' </summary>
    Public Sub TSE_Close(ByVal sProgPath As String)
        Try
            '-----------------------------------
            LogPath = sProgPath
            ' The close result is only logged; this method reports nothing back to the caller.
            Dim CloseTSE = Native.Close()
            TSELogWritetoFile("Function:", "***TSE_Close***")
            TSELogWritetoFile("Close TSE:", CloseTSE.ToString)
            TSELogWritetoFile("EndFunction:", "")
        Catch ex As Exception
            MsgBox(Err.Description,
                 MsgBoxStyle.Critical,
                  "Fehler in - TSE_Close")
        End Try
    End Sub


    '----------------------------------------------------------------
    'Funktion: CheckTSEInitialize
    'Parameter: TimeAdmin-PIN, TimeAdmin_PUK- 
    'Rückgabewert:boolean
    '----------------------------------------------------------------
    Public Function CheckTSEInitialize(
        ByVal sKassenID As String,
        ByVal sTimeAdmin As String,
        ByVal sAdmin As String,
        ByRef RefMessageID As Int16,
        ByRef sUniqueID As String,
        ByRef sFirmwareID As String,
        ByRef sCertificationID As String,
        ByRef sTimeformat As String,
        ByRef sSigAlgorithm As String,
        ByRef sSerialNumber As String,
        ByRef sPublicKey As String,
        ByRef sPublicKeyBase64 As String,
        ByRef sTimeAdminPUK As String,
        ByRef sAdminPUK As String,
        ByRef sCertificate As String,
        ByRef dCertExpirationDate As DateTime
        ) As Boolean

        ' Chooses the setup path from the device's PIN state: state 0 only reads data and checks
        ' the client mapping, state 15 first sets PINs and PUKs and initializes the device, state
        ' 5 sets PINs with empty PUKs and initializes, and any other state returns False.
        CheckTSEInitialize = False
        Dim iPinState As Byte = 0
        ' Declared without a type, so it is Object and every member access on it is late bound.
        Dim CheckPin
        Dim iCertificateMessage As Int16 = 0

        Try
            TSELogWritetoFile("Function:", "***CheckTSEInitialize***")

            ' Überprüfen ob der Pin bereits gesetzt wurde

            CheckPin = Native.GetPinStatus() ' Error der anzeigt das der Pin bereits gesetzt ist
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                iPinState = CheckPin.pinstate
                TSELogWritetoFile("PinStatus", iPinState)
            Else
                TSELogWritetoFile("PinStatus", CheckPin.returncode.ToString)
                Exit Function
            End If

            ' Inside this method the parameters sTimeAdminPUK and sAdminPUK hide the class
            ' constants of the same names; TSE_CheckInitialisiert fills them with the constant
            ' values through ByRef.
            If iPinState = 0 Then ' Wurden die Objekte noch nicht angelegt, dann Anlegen und dann Initialisieren
                If Not TSE_CheckInitialisiert(
                    sTimeAdmin,
                    sAdmin,
                    sKassenID,
                    RefMessageID,
                    sUniqueID,
                    sFirmwareID,
                    sCertificationID,
                    sTimeformat,
                    sSigAlgorithm,
                    sSerialNumber,
                    sPublicKey,
                    sPublicKeyBase64,
                    sTimeAdminPUK,
                    sAdminPUK,
                    dCertExpirationDate) Then
                    ' Overwrites any message code TSE_CheckInitialisiert set (32 or 34), so on
                    ' this failure the caller always sees 35.
                    RefMessageID = 35
                    Exit Function
                End If
                ' The certificate method's own message code goes into a local that is discarded;
                ' only the Base64 text, or Nothing on failure, reaches the caller.
                sCertificate = TSE_CertificattoBase64(iCertificateMessage)
            ElseIf iPinState = 15 Then
                ' Initialization must finish before TSE_CheckInitialisiert, which reads device
                ' data and maps the client ID on the now initialized device.
                If Not TSE_Initialisieren(sAdmin, sTimeAdmin) Then Exit Function

                If Not TSE_CheckInitialisiert(
                   sTimeAdmin,
                   sAdmin,
                   sKassenID,
                   RefMessageID,
                   sUniqueID,
                   sFirmwareID,
                   sCertificationID,
                   sTimeformat,
                   sSigAlgorithm,
                   sSerialNumber,
                   sPublicKey,
                   sPublicKeyBase64,
                   sTimeAdminPUK,
                   sAdminPUK,
                   dCertExpirationDate) Then
                    RefMessageID = 35
                    Exit Function
                End If
                sCertificate = TSE_CertificattoBase64(iCertificateMessage)
            ElseIf iPinState = 5 Then
                ' In state 5 only the PINs are set and the device initialized; no identity data,
                ' mapping or certificate is read, so those ByRef outputs keep the caller's values.
                If Not TSE_InitialonlyPIN(sAdmin, sTimeAdmin) Then Exit Function

            Else
                Exit Function
            End If

            TSELogWritetoFile("EndFunction:", "")
            CheckTSEInitialize = True
        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
              "Fehler in - CheckTSEInitialize")
            Exit Function
        End Try
    End Function
    '----------------------------------------------------------------
    'Funktion: AdminPinReset
    'Parameter: Admin-PIN
    'Rückgabewert:boolean
    '----------------------------------------------------------------
    Public Function AdminPinReset(ByVal sAdminPIN As String) As Boolean
        ' Unblocks the Admin user with the class PUK and sets sAdminPIN as its new PIN when the
        ' PIN state is 0. State 15 returns True without touching the device, and any other state
        ' returns False.
        AdminPinReset = False
        Dim CheckPin
        Dim iPinState As Byte
        Try
            TSELogWritetoFile("Function:", "***AdminPinReset***")
            ' Überprüfen ob der Pin bereits gesetzt wurde

            CheckPin = Native.GetPinStatus() ' Error der anzeigt das der Pin bereits gesetzt ist
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                iPinState = CheckPin.pinstate
                TSELogWritetoFile("PinStatus", iPinState)
            Else
                TSELogWritetoFile("PinStatus", CheckPin.returncode.ToString)
                Exit Function
            End If

            ' The same state numbers drive CheckTSEInitialize, where 15 leads to full
            ' initialization; here 15 simply counts as nothing to reset.
            If iPinState = 15 Then
                AdminPinReset = True
            ElseIf iPinState = 0 Then
                ' Both PUK and new PIN are sent as UTF-8 bytes; the reused CheckPin variable now
                ' holds the unblock result, not the PIN status.
                CheckPin = Native.UnblockUser("Admin", Encoding.UTF8.GetBytes(sAdminPUK), Encoding.UTF8.GetBytes(sAdminPIN))
                TSELogWritetoFile("UnblockUser:", CheckPin.unblockresult.ToString)

                ' Only the unblock result is checked; a failure returns False after logging the
                ' code.
                If (CheckPin.unblockresult <> Native.SeReturnCode.ExecutionOk) Then
                    Exit Function
                End If
                TSELogWritetoFile("EndFunction:", "")
                AdminPinReset = True
            End If

        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
              "Fehler in - AdminPinReset")
            Exit Function
        End Try
    End Function

    Public Function TimeAdminPinReset(ByVal sTimeAdminPIN As String) As Boolean
        ' Same flow as AdminPinReset, applied to the TimeAdmin user with the TimeAdmin PUK
        ' constant.
        TimeAdminPinReset = False
        Dim CheckPin
        Dim iPinState As Byte
        Try
            TSELogWritetoFile("Function:", "**TimeAdminPinReset***")
            ' Überprüfen ob der Pin bereits gesetzt wurde

            CheckPin = Native.GetPinStatus() ' Error der anzeigt das der Pin bereits gesetzt ist
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                iPinState = CheckPin.pinstate
                TSELogWritetoFile("PinStatus", iPinState)
            Else
                TSELogWritetoFile("PinStatus", CheckPin.returncode.ToString)
                Exit Function
            End If

            If iPinState = 15 Then
                TimeAdminPinReset = True
            ElseIf iPinState = 0 Then
                CheckPin = Native.UnblockUser("TimeAdmin", Encoding.UTF8.GetBytes(sTimeAdminPUK), Encoding.UTF8.GetBytes(sTimeAdminPIN))
                TSELogWritetoFile("UnblockUser:", CheckPin.unblockresult.ToString)

                If (CheckPin.unblockresult <> Native.SeReturnCode.ExecutionOk) Then
                    Exit Function
                End If
                TSELogWritetoFile("EndFunction:", "")
                TimeAdminPinReset = True
            End If

        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
               "Fehler in - TimeAdminPinReset")
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when a drive can be built from sDrive and reports itself ready. A path
    ''' that DriveInfo rejects, such as a relative one, ends in the handler and gives False without
    ''' a message box.
    ''' </summary>
    Public Function TSEDeviceCheck(ByVal sDrive As String) As Boolean
        Dim diCurrent As DriveInfo
        Try
            diCurrent = New DriveInfo(sDrive)
            TSEDeviceCheck = diCurrent.IsReady
        Catch ex As Exception
            TSEDeviceCheck = False
        End Try

    End Function

    ''' <summary>
    ''' Collects identity, version, memory and certificate data from an initialized device and
    ''' refreshes its clock. It needs PIN state 0, and stops with False at the first failed
    ''' certificate, serial, expiry, public key or time step. The open-transaction count is filled
    ''' last, and its success flag is returned separately without changing the result.
    ''' </summary>
    Public Function TSE_CashLoad(
    ByVal sTimeAdminPIN As String,
    ByVal sKassenID As String,
    ByRef sUniqueID As String,
    ByRef sFirmwareID As String,
    ByRef sTSEBSICertificate As String,
    ByRef sAPIVersion As String,
    ByRef sAPIVersString As String,
    ByRef sImplVersString As String,
    ByRef sGetLifeCycle As String,
    ByRef dblAvailableMemory As Double,
    ByRef dblTotalLogMemory As Double,
    ByRef iWearIndicator As Int16,
    ByRef iOpenTransactionNo As Int16,
    ByRef bolOpenTransactionOK As Boolean) As Boolean

        TSE_CashLoad = False

        Try
            '_____________________________________________________________________________________
            'Aufruf vom Library nicht as function ansprechen nur Prozeduren oder Methoden ansprechen 
            '_____________________________________________________________________________________
            Dim iPinState As Byte
            Dim bolRetTSE_UpdateTime As Boolean

            '-----------------------------------
            TSELogWritetoFile("Function:", "**TSE_CashLoad***")

            Dim CheckPin As Object = Native.GetPinStatus()
            ' The label is the PIN state text and the message its numeric value; both are logged
            ' before the return code is checked.
            TSELogWritetoFile(CheckPin.pinState.ToString, CheckPin.pinstate)

            If CheckPin.ReturnCode <> Native.SeReturnCode.ExecutionOk Then
                ' Error der anzeigt das der Pin bereits gesetzt ist
                Exit Function
            End If

            iPinState = CheckPin.pinstate
            ' Only PIN state 0 counts as ready here; any other state returns False before any data
            ' is read.
            If iPinState <> 0 Then
                Exit Function
            End If

            '-----------------------------------
            sUniqueID = WriteHexBytes("GetUniqueId:", Native.GetUniqueId())
            TSELogWritetoFile("GetUniqueId:", sUniqueID)
            '-----------------------------------
            sFirmwareID = Native.GetFirmwareId
            TSELogWritetoFile("GetFirmwareId:", sFirmwareID)
            '-----------------------------------
            CheckPin = Native.GetCertificationId()
            TSELogWritetoFile("GetCertificationId:", CheckPin.ReturnCode.ToString)

            If CheckPin.ReturnCode <> Native.SeReturnCode.ExecutionOk Then
                Exit Function
            End If
            sTSEBSICertificate = CheckPin.certificationid
            '-----------------------------------
            sAPIVersion = WriteHexBytes("", Native.GetApiVersion())
            TSELogWritetoFile("GetApiVersion:", sAPIVersion)
            '-----------------------------------
            sAPIVersString = Native.GetApiVersionString
            TSELogWritetoFile("GetApiVersion-String:", sAPIVersString)
            '-----------------------------------
            sImplVersString = Native.GetImplementationVersionString()
            TSELogWritetoFile("GetImplementationVersionString:", sImplVersString)
            '-----------------------------------
            bolRetTSE_UpdateTime = TSE_UpdateTime(sTimeAdminPIN)

            ' Clock sync comes before the status reads, and a failed sync aborts the load so the
            ' caller does not work with a device whose time could not be set.
            If bolRetTSE_UpdateTime = False Then Exit Function

            '-----------------------------------
            CheckPin = Native.GetLifeCycleState()
            ' Life cycle, memory and wear reads are not checked for a return code; whatever the
            ' result object holds is passed on.
            sGetLifeCycle = CheckPin.lcs.ToString
            TSELogWritetoFile("GetLifeCycleState:", sGetLifeCycle)
            '-----------------------------------
            CheckPin = Native.GetAvailableLogMemory()
            TSELogWritetoFile("GetAvailableLogMemory:", CheckPin.sizeofmemory)

            ' Device memory sizes arrive in bytes and are turned into megabytes with two decimals;
            ' for example 1,572,864 bytes gives 1.5.
            Dim lngMemoryBytes As Long = CheckPin.sizeofmemory()
            dblAvailableMemory = BytesToMegabytes(lngMemoryBytes)
            TSELogWritetoFile("Log-Size:", dblAvailableMemory)

            '-----------------------------------
            CheckPin = Native.GetWearIndicator()
            ' Assigning to an Int16 output overflows if the device reports more than 32767, which
            ' ends the method through the exception handler.
            iWearIndicator = CheckPin.wearIndicator
            TSELogWritetoFile("GetWear-Wert:", CheckPin.wearIndicator)
            '-----------------------------------

            CheckPin = Native.GetTotalLogMemory()
            TSELogWritetoFile("GetTotalLogMemory:", CheckPin.sizeofmemory)

            lngMemoryBytes = CheckPin.sizeofmemory()
            dblTotalLogMemory = BytesToMegabytes(lngMemoryBytes)
            TSELogWritetoFile("Log-Size:", dblTotalLogMemory)

            '-----------------------------------
            CheckPin = Native.ExportSerialNumbers()

            Dim sHexSerialNumber As String
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                ' The SerialNumbers label makes WriteHexBytes keep only 64 hex characters from
                ' position 13. The log line below uses another label and so logs the full
                ' untrimmed hex.
                sHexSerialNumber = WriteHexBytes("SerialNumbers:", CheckPin.serialNumbers).ToString
                TSELogWritetoFile("SerialNumber_Hex:", WriteHexBytes("SoNumbers:", CheckPin.serialNumbers).ToString)
            Else
                TSELogWritetoFile("SerialNumbers:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------
            CheckPin = Native.GetCertificateExpirationDate(HexToBytes(sHexSerialNumber))

            ' The expiry date and public key are only logged here; their failure still ends the
            ' load with False.
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                TSELogWritetoFile("Ablaufdatum:", CheckPin.expirationDate.ToString)
            Else
                TSELogWritetoFile("Ablaufdatum:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------

            CheckPin = Native.ExportPublicKey(HexToBytes(sHexSerialNumber))
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                TSELogWritetoFile("Public-Key:", WriteHexBytes("ExportPublicKey:", CheckPin.exportedPublicKey).ToString)
            Else
                TSELogWritetoFile("ExportPublicKey:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----Open TransactionNo-----------
            bolOpenTransactionOK = Get_OpenTransactionNo(iOpenTransactionNo)

            TSELogWritetoFile("EndFunction:", "")
            ' Reached only when all checked steps succeeded; bolOpenTransactionOK may still be
            ' False at this point.
            TSE_CashLoad = True
        Catch ex As Exception
            MsgBox(Err.Description,
                    MsgBoxStyle.Critical,
                  "Fehler in - TSE_CashLoad")
            Exit Function
        End Try
    End Function
    '-----21 --Open Transaction-------------------------------------------------------------------
    Public Function TSE_StartTransaction(ByVal InKassenID As String, ByVal InTimeAdminPIN As String, ByVal sProgFunction As String,
        ByRef OutStartTime As DateTime,
        ByRef OutSerialNo As String,
        ByRef OutSigCounter As Integer,
        ByRef OutSignatur As String,
        ByRef OutTransactionNo As Integer,
        ByRef OutMessage As String) As Boolean

        ' Starts a signed transaction for InKassenID after refreshing the device clock when due.
        ' On success it returns the device log time in local time, the serial number as full hex,
        ' the signature counter, the signature as Base64 and the new transaction number.
        ' OutMessage is written only on failure.
        TSE_StartTransaction = False
        Try
            ' The clock update runs before logging the function header, so its log lines appear
            ' above the StartTransaction block in the log file.
            Dim bolRetTSE_UpdateTime As Boolean = TSE_UpdateTime(InTimeAdminPIN)
            If bolRetTSE_UpdateTime = False Then
                Exit Function
            End If

            TSELogWritetoFile("Function:", "**TSE_StartTransaction***")

            Dim tseStartRec
            ' Starts with no process data, an empty process type and no extra argument; the device
            ' assigns the transaction number returned below.
            tseStartRec = Native.StartTransaction(InKassenID, Nothing, "", Nothing)
            If tseStartRec.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                ' Device log times are Unix seconds; they are shown in the machine's local zone,
                ' so the same transaction reads differently on machines in different zones.
                OutStartTime = UnixTimeStampToLocalTime(tseStartRec.logtime)
                ' An empty label keeps the full serial hex, unlike the trimmed form built with the
                ' SerialNumbers label.
                OutSerialNo = WriteHexBytes("", tseStartRec.serialNumber)
                OutSigCounter = tseStartRec.signatureCounter
                ' Base64 of the raw signature bytes, so the text length is 4 × ceil(n / 3); a
                ' 64-byte signature gives 88 characters.
                OutSignatur = Convert.ToBase64String(tseStartRec.signaturevalue).ToString
                TSELogWritetoFile("Start-Function:", sProgFunction)
                TSELogWritetoFile("Signatur:", OutSignatur)
                OutTransactionNo = tseStartRec.transactionNumber
                TSELogWritetoFile("TransactionNumber:", OutTransactionNo)
                TSELogWritetoFile("LogTime-LocalTime:", OutStartTime)

            Else
                OutMessage = tseStartRec.ReturnCode.ToString
                TSELogWritetoFile("StartTransaction:", tseStartRec.ReturnCode.ToString)
                Exit Function
            End If

            TSELogWritetoFile("EndFunction:", "")

            TSE_StartTransaction = True

        Catch ex As Exception
            MsgBox(Err.Description,
                              MsgBoxStyle.Critical,
                              "Fehler in - TSE_StartTransaction")
            Exit Function
        End Try
    End Function
    '-----22 FinanzDatenübertragung---------------------------------------------------------------
    Public Function TSE_FinishTransaction(
        ByVal sKassenID As String,
        ByVal iTransactionNo As Integer,
        ByVal sProcessData As String,
        ByVal sProcessType As String,
        ByRef OutFinishTrans As DateTime,
        ByRef OutSerialNo As String,
        ByRef OutSigCounter As Integer,
        ByRef OutSignatur As String,
        ByRef OutMessage As String) As Boolean

        ' Finishes transaction iTransactionNo for sKassenID, signing sProcessData as UTF-8 bytes
        ' together with sProcessType. Unlike the start it does not refresh the clock, and
        ' OutMessage is written in both outcomes.
        TSE_FinishTransaction = False
        Try
            TSELogWritetoFile("Function:", "**TSE_FinishTransaction***")
            TSELogWritetoFile("KassenID: ", sKassenID)
            TSELogWritetoFile("TransactionNo: ", iTransactionNo)
            TSELogWritetoFile("ProcessData: ", sProcessData)
            TSELogWritetoFile("sProcessType: ", sProcessType)
            Dim tseFinishRec
            ' Process data is logged in full above and sent as UTF-8, so characters outside ASCII
            ' take more than one byte in the signed data.
            tseFinishRec = Native.FinishTransaction(sKassenID, iTransactionNo, Encoding.UTF8.GetBytes(sProcessData), sProcessType, Nothing)
            If (tseFinishRec.ReturnCode = Native.SeReturnCode.ExecutionOk) Then
                ' Converted the same way as the start time, so start and finish times can be
                ' compared directly in local time.
                OutFinishTrans = UnixTimeStampToLocalTime(tseFinishRec.logTime)
                OutSerialNo = WriteHexBytes("", tseFinishRec.serialNumber)
                OutSigCounter = tseFinishRec.signatureCounter
                OutSignatur = Convert.ToBase64String(tseFinishRec.signaturevalue).ToString
                ' On success this holds the name of the OK return code, so callers can show
                ' OutMessage whatever the outcome.
                OutMessage = tseFinishRec.ReturnCode.ToString


                TSELogWritetoFile("LogTime:", OutFinishTrans)
                TSELogWritetoFile("SignatureCounter:", OutSigCounter)
                TSELogWritetoFile("SignatureValue (Encoding UTF-8 to Base64):", OutSignatur)
                TSELogWritetoFile("SignatureValue:", WriteHexBytes("", tseFinishRec.signaturevalue))
            Else
                TSELogWritetoFile("Finish-Transaction:", tseFinishRec.ReturnCode.ToString)
                OutMessage = tseFinishRec.ReturnCode.ToString

                Exit Function
            End If

            TSELogWritetoFile("EndFunction:", "")
            TSE_FinishTransaction = True

        Catch ex As Exception
            MsgBox(Err.Description,
                           MsgBoxStyle.Critical,
                           "Fehler in - TSE_FinishTransaction")
            Exit Function
        End Try
    End Function
    '-----6- --Logdaten übertragung--------------------------------------------------------------------------
    Public Function TSE_ExportData(ByVal sExportPath As String, ByVal sClientID As String,
    ByVal lTransactNo As Integer,
    ByVal lBeginTransactNo As Integer,
    ByVal lEndTransactNo As Integer,
    ByVal dStartDate As DateTime,
    ByVal dEndDate As DateTime,
    ByVal bExportVariant As Byte,
    ByRef sOutMessage As String, ByRef sOutFileName As String) As Boolean

        ' Exports device log data into a TAR file named from the variant and returns the file name
        ' through sOutFileName. It returns True once ExportData has been called with PIN state 0,
        ' whatever the export reported; the device result text is in sOutMessage and has to be
        ' checked separately.
        Dim udTransactNo As UInt32
        Dim udEndTransactNo As UInt32
        Dim lUnixStartDate As Long
        Dim lUnixEndDate As Long

        Dim sVariantName As String = Nothing
        TSE_ExportData = False

        Try
            Dim tseExportData As Native.SeReturnCode
            Dim CheckPin
            Dim iPinState As Byte
            TSELogWritetoFile("Function:", "***TSE_ExportData***")

            If tseExportData <> Native.SeReturnCode.ExecutionOk Then
                Exit Function
            End If

            CheckPin = Native.GetPinStatus() ' Error der anzeigt das der Pin bereits gesetzt ist
            TSELogWritetoFile(CheckPin.pinState.ToString, CheckPin.pinstate)

            If CheckPin.ReturnCode <> Native.SeReturnCode.ExecutionOk Then
            Else
                iPinState = CheckPin.pinstate
                If iPinState <> 0 Then
                Else
                    ' Variants 0 to 3 only set the name part; variants 4 to 6 leave it empty and
                    ' replace the whole file name below.
                    Select Case bExportVariant
                        Case 0
                            sVariantName = "_ALL_"
                        Case 1
                            sVariantName = "_TANo_"
                        Case 2
                            sVariantName = "_TAFromTo_"
                        Case 3
                            sVariantName = "_DateTimeFromTo_"
                    End Select

                    ' sVariantName already starts and ends with an underscore, so client K1 with
                    ' variant 1 gives TSE_Export_K1__TANo_ followed by today's ddMMyy and .tar.
                    sOutFileName = "TSE_Export_" & sClientID & "_" & sVariantName & Format(Now, "ddMMyy") & ".tar"
                    ' Variant 4 drops the variant part and uses a TSEBackup_ prefix without an
                    ' underscore before Backup.
                    If bExportVariant = 4 Then
                        sOutFileName = "TSEBackup_" & sClientID & "_" & Format(Now, "ddMMyy") & ".tar"
                    End If

                    ' The block number only appears in the name; lTransactNo is then reset to 0,
                    ' so the export itself is not limited to one transaction.
                    If bExportVariant = 5 Then
                        sOutFileName = "TSE_Backup_" & sClientID & "_Block_" & lTransactNo & "_" & Format(Now, "ddMMyy") & ".tar"
                        lTransactNo = 0
                    End If
                    ' The name shows the end number minus one, for example 100 to 200 gives
                    ' TAFrom-100To-199, while the device still receives the end value 200
                    ' unchanged.
                    If bExportVariant = 6 Then
                        sOutFileName = "TSE_Backup_" & sClientID & "_TAFrom-" & lBeginTransactNo & "To-" & lEndTransactNo - 1 & ".tar"
                    End If

                    ' The folder and file name are joined with no separator added, so sExportPath
                    ' has to end with one.
                    sExportPath = sExportPath & sOutFileName

                    ' Transaction 0 is sent as the all-ones 32-bit value &HFFFFFFFF; any other
                    ' value is sent unchanged.
                    If lTransactNo = 0 Then
                        udTransactNo = &HFFFFFFFFUI
                    Else
                        udTransactNo = lTransactNo
                    End If

                    ' An end transaction of 0 is sent the same way as the all-ones value.
                    If lEndTransactNo = 0 Then
                        udEndTransactNo = &HFFFFFFFFUI
                    Else
                        udEndTransactNo = lEndTransactNo
                    End If

                    ' #12/30/1899# is the zero date of VB and OLE dates, the value of an empty
                    ' date passed by a COM caller; such a start is sent as Unix time 0.
                    If dStartDate = #12/30/1899# Then
                        lUnixStartDate = 0
                    Else
                        lUnixStartDate = TimeToUnix(dStartDate)
                    End If

                    ' An empty end date becomes &HFFFFFFFF seconds, the largest unsigned 32-bit
                    ' Unix time.
                    If dEndDate = #12/30/1899# Then
                        lUnixEndDate = &HFFFFFFFFL
                    Else
                        lUnixEndDate = TimeToUnix(dEndDate)
                    End If

                    ' The begin transaction is passed as given, with no zero replacement; the 0
                    ' before the path is a fixed argument.
                    tseExportData = Native.ExportData(sClientID, udTransactNo, lBeginTransactNo, udEndTransactNo, lUnixStartDate, lUnixEndDate, 0, sExportPath)

                    TSELogWritetoFile("ExportDataToFile:", tseExportData.ToString)
                    sOutMessage = tseExportData.ToString


                    TSELogWritetoFile("EndFunction:", "")
                    ' Set even when the device reported an error, so success of the export itself
                    ' has to be read from sOutMessage.
                    TSE_ExportData = True
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
              "Fehler in - TSE_CashLoad")
            Exit Function
        End Try
    End Function

    '----------------------------------------------------------------
    'Funktion: TSE_CertificattoBase64
    'Parameter:
    'Rückgabewert:String - Certifikat als Base64String
    '----------------------------------------------------------------
    Public Function TSE_CertificattoBase64(ByRef iMessage As Int16) As String
        ' Exports the device certificates as a TAR into LogPath\TSE, extracts every entry there
        ' and returns the Base64 of the entry whose name starts with the device serial hex.
        ' Returns Nothing on failure. iMessage is 40 while running and 41 once the end is reached,
        ' even when certificate export failed and the result is Nothing.
        TSE_CertificattoBase64 = Nothing
        Dim certResult As Native.SeReturnCode
        Dim CheckPin
        Dim iPinState As Byte
        Dim sHexSerialNumber As String
        Dim tarResult As String = Nothing

        Dim sExportFile As String = Nothing
        Dim fileString As String = Nothing
        Try

            ' Set first so a caller that sees 40 knows the method stopped before reaching its end.
            iMessage = 40
            TSELogWritetoFile("Function:", "***TSE_CertificattoBase64***")

            'Serial-Number des TSE-Systems
            If certResult <> Native.SeReturnCode.ExecutionOk Then
                Exit Function
            Else
                CheckPin = Native.GetPinStatus() ' Error der anzeigt das der Pin bereits gesetzt ist
                TSELogWritetoFile(CheckPin.pinState.ToString, CheckPin.pinstate)
            End If

            '-------
            If CheckPin.ReturnCode <> Native.SeReturnCode.ExecutionOk Then
                ' Error der anzeigt das der Pin bereits gesetzt ist
                Exit Function
            Else
                iPinState = CheckPin.pinstate
                ' Certificates are only read from a device in PIN state 0; other states return
                ' Nothing with iMessage still 40.
                If iPinState <> 0 Then
                    Exit Function
                End If
                '-------
                CheckPin = Native.ExportSerialNumbers()
                If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                    ' Uses the 64-character trimmed serial hex, the form compared below with the
                    ' TAR entry names.
                    sHexSerialNumber = WriteHexBytes("SerialNumbers:", CheckPin.serialNumbers).ToString
                    TSELogWritetoFile("SerialNumbers:", sHexSerialNumber)
                Else
                    TSELogWritetoFile("SerialNumbers:", CheckPin.ReturnCode.ToString)
                    Exit Function
                End If

                '-------------------------------------------
                'Datei wird im Verzeichnis \TSE unter dem Log-Pfad gespeichert
                '-------------------------------------------
                CheckPin = Native.ExportCertificates()
                If (CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk) Then
                    ' The TSE folder under LogPath has to exist already; FileStream does not
                    ' create folders, and FileMode.Create overwrites an older archive.
                    Dim fstream As FileStream = New FileStream(LogPath & "\TSE\tseCertifcates.tar", FileMode.Create, FileAccess.ReadWrite)
                    fstream.Write(Native.ExportCertificates().certificates, 0, Native.ExportCertificates().certificates.Length)
                    fstream.Close()

                    ' The archive is reopened from disk after the stream above is closed, so the
                    ' TAR reader sees the complete file.
                    Using tarArchive As TAR = New TAR(LogPath & "\TSE\tseCertifcates.tar")
                        tarArchive.ExportAll(LogPath & "\TSE\") 'Extracts all entries into the TSE folder.

                        'Start-Suche in TAR-Archiv 
                        For Each tarItem As TARItemInfo In tarArchive.ItemInfos
                            ' An entry matches when its name up to the first underscore, in upper
                            ' case, equals the serial hex, which WriteHexBytes already builds in
                            ' upper case.
                            If sHexSerialNumber = Split(tarItem.Name, "_", -1, CompareMethod.Binary)(0).ToUpper Then
                                sExportFile = tarItem.Name
                                Exit For
                            End If
                        Next tarItem
                        'Ende-Suche in TAR-Archiv 
                    End Using

                    ' With no matching entry sExportFile stays Nothing, the read targets the
                    ' folder itself and fails, and the handler shows a message and returns
                    ' Nothing.
                    Dim certificateBytes = My.Computer.FileSystem.ReadAllBytes(LogPath & "\TSE\" & sExportFile)
                    fileString = Convert.ToBase64String(certificateBytes)
                    TSELogWritetoFile("Certificates - Base64:", fileString)
                    tarResult = fileString

                Else
                    TSELogWritetoFile("ExportCertificates:", CheckPin.ReturnCode.ToString)
                End If
                '-------------------------------------------
            End If

            ' Reached whether or not the certificate export succeeded; tarResult stays Nothing
            ' when it failed.
            iMessage = 41


            '-------------------------------------------
            TSELogWritetoFile("End TSE_CertificattoBase64:", "")
            TSE_CertificattoBase64 = tarResult

        Catch ex As Exception
            MsgBox(Err.Description,
               MsgBoxStyle.Critical,
              "Fehler in - TSE_CertificattoBase64")
            Exit Function
        End Try
    End Function

    '----------------------------------------------------------------
    'Funktion: TSE_CheckInitialisiert 
    'Parameter: TimeAdmin-PIN, Admin-PIN und KassenID(KassenID muss anschliessend gemapped werden = wird beim Import aus der Bit-datei zugeordnet)    
    'Rückgabewert: boolean
    '----------------------------------------------------------------
    Private Function TSE_CheckInitialisiert(ByVal sTimeAdminPIN As String,
                                    ByVal sAdminPIN As String,
                                    ByVal sKassenID As String,
                                    ByRef iMessageID As Int16,
                                    ByRef sUniqueID As String,
                                    ByRef sFirmwareID As String,
                                    ByRef sCertificationID As String,
                                    ByRef sTimeformat As String,
                                    ByRef sSigAlgorithm As String,
                                    ByRef sSerialNumber As String,
                                    ByRef sPublicKey As String,
                                    ByRef sPublicKeyBase64 As String,
                                    ByRef sRefTimeAdminPUK As String,
                                    ByRef sRefAdminPUK As String,
                                    ByRef dCertExpirationDate As DateTime) As Boolean
        ' Reads identity and key data from an initialized device, refreshes its clock and makes
        ' sure sKassenID is mapped to the device key. iMessageID ends as 26 when the ID was
        ' already mapped, 33 when it was mapped now, 34 when mapping failed and 32 when the time
        ' update failed. Any failed read returns False with no code change.
        TSE_CheckInitialisiert = False

        Try
            TSELogWritetoFile("Function:", "***TSE_CheckInitialisiert***")
            ' Unlike in CheckTSEInitialize, the names here refer to the class constants, so the
            ' caller receives the fixed PUK values.
            sRefAdminPUK = sAdminPUK
            sRefTimeAdminPUK = sTimeAdminPUK

            ' Each read below runs in a fixed order, and any failed return code stops the method
            ' so later outputs keep their previous values.
            sUniqueID = WriteHexBytes("GetUniqueId:", Native.GetUniqueId())
            TSELogWritetoFile("GetUniqueId:", sUniqueID)
            '-----------------------------------
            sFirmwareID = Native.GetFirmwareId
            TSELogWritetoFile("GetFirmwareId:", sFirmwareID)
            '-----------------------------------
            Dim CheckPin As Object
            CheckPin = Native.GetCertificationId()
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                sCertificationID = CheckPin.certificationid
                TSELogWritetoFile("GetCertificationId:", sCertificationID)
            Else
                TSELogWritetoFile("GetCertificationId:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------

            CheckPin = Native.GetTimeSyncVariant
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                sTimeformat = CheckPin.supportedSyncVariant.ToString
                TSELogWritetoFile("GetTimeSynchVariant:", sTimeformat)
            Else
                TSELogWritetoFile("GetTimeSynchVariant:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------
            CheckPin = Native.GetSignatureAlgorithm()
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                ' This label makes WriteHexBytes drop the first four hex characters, that is the
                ' first two bytes, of the algorithm data.
                sSigAlgorithm = WriteHexBytes("GetSignatureAlgorithm:", CheckPin.signatureAlgorithm).ToString
                TSELogWritetoFile("GetSignatureAlgorithm:", sSigAlgorithm)
            Else
                TSELogWritetoFile("GetSignatureAlgorithm:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------
            If Not TSE_UpdateTime(sTimeAdminPIN) Then
                ' The clock update must succeed before the serial, certificate and key reads; 32
                ' tells the caller that this step failed.
                iMessageID = 32
                Exit Function
            End If
            '-----------------------------------
            CheckPin = Native.ExportSerialNumbers()
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                ' The trimmed 64-character serial hex is turned back into bytes as the key that
                ' the expiry date, public key and mapping calls need.
                sSerialNumber = WriteHexBytes("SerialNumbers:", CheckPin.serialNumbers).ToString
                TSELogWritetoFile("SerialNumbers:", sSerialNumber)
            Else
                TSELogWritetoFile("SerialNumbers:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------
            CheckPin = Native.GetCertificateExpirationDate(HexToBytes(sSerialNumber))
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                ' The expiry value goes through its string form and is converted back to a number
                ' for the Long parameter, then shown in local time.
                dCertExpirationDate = UnixTimeStampToLocalTime(CheckPin.expirationDate.ToString)
                TSELogWritetoFile("Ablaufdatum:", dCertExpirationDate)
            Else
                TSELogWritetoFile("Ablaufdatum:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------

            CheckPin = Native.ExportPublicKey(HexToBytes(sSerialNumber))
            If CheckPin.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                sPublicKey = WriteHexBytes("ExportPublicKey:", CheckPin.exportedPublicKey).ToString
                ' The public key is returned both as hex and as Base64 of the same bytes; for
                ' example hex 0A0B gives Base64 CgsA... no padding issues aside, two bytes always
                ' give four Base64 characters.
                sPublicKeyBase64 = Convert.ToBase64String(HexToBytes(sPublicKey))
                TSELogWritetoFile("ExportPublicKey:", sPublicKeyBase64)
            Else
                TSELogWritetoFile("ExportPublicKey:", CheckPin.ReturnCode.ToString)
                Exit Function
            End If
            '-----------------------------------
            Dim sHexMapping As String = Nothing
            Dim bolctsMapping As Boolean
            Dim ersMappings As Native.GetERSMappingsReturn
            ' Mapping data arrives as bytes; it is turned into hex and then into text so the
            ' client ID can be searched as a substring.
            ersMappings = Native.GetERSMappings()

            TSELogWritetoFile("GetERSMappings:", ersMappings.ReturnCode.ToString)
            If ersMappings.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                sHexMapping = WriteHexBytes("GetERSMappings", ersMappings.mappingData)
                ' And evaluates both sides. An empty ID is contained in any text, so the length
                ' check keeps an empty ID from counting as already mapped and sends it to
                ' TSEMapping instead.
                If HexToString(sHexMapping).Contains(sKassenID) And Len(sKassenID) > 0 Then
                    iMessageID = 26
                Else
                    ' Admin login is needed for mapping; TSEMapping logs in and out itself, so no
                    ' session stays open after this call.
                    bolctsMapping = TSEMapping(sAdminPIN, sKassenID, sSerialNumber)
                    If bolctsMapping Then
                        iMessageID = 33
                    Else
                        iMessageID = 34
                        Exit Function
                    End If
                End If
            Else
                Exit Function
            End If

            TSELogWritetoFile("End CheckInitialisiert:", "")

            TSE_CheckInitialisiert = True

        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
                "Fehler in - TSE_Initialisieren")
            Exit Function
        End Try
    End Function

    '----------------------------------------------------------------
    'Funktion: TSE_Initialisieren 
    'Parameter: TimeAdmin-PIN, TimeAdmin_PUK-PIN-Reset-Key für User "Admin" und "Time Admin"
    'Rückgabewert:boolean
    '----------------------------------------------------------------
    Private Function TSE_Initialisieren(ByVal sAdmin As String, ByVal sTimeAdmin As String) As Boolean

        ' Sets the Admin and TimeAdmin PINs with the class PUKs, then initializes the device as
        ' Admin and logs out. Returns False when setting PINs or initializing fails.
        TSE_Initialisieren = False
        Try
            TSELogWritetoFile("Function:", "***TSE_Initialisieren***")

            ' All four values are sent as UTF-8 bytes, so a PIN with characters outside ASCII is
            ' longer in bytes than in characters.
            Dim tseInitPinValuesSave = Native.InitializePinValues(Encoding.UTF8.GetBytes(sAdmin), Encoding.UTF8.GetBytes(sAdminPUK), Encoding.UTF8.GetBytes(sTimeAdmin), Encoding.UTF8.GetBytes(sTimeAdminPUK))
            TSELogWritetoFile("InitializePinValues:", tseInitPinValuesSave.ToString)
            If tseInitPinValuesSave <> Native.SeReturnCode.ExecutionOk Then
                Exit Function
            End If

            ' The login result is only logged; a failed login shows up as a failed Initialize on
            ' the next step.
            Dim lRetAu = Native.AuthenticateUser("Admin", Encoding.UTF8.GetBytes(sAdmin))
            TSELogWritetoFile("Admin-LogIn:", lRetAu.authenticationResult.ToString)

            '------------
            Dim ltseInit = Native.Initialize()
            ' Only the initialize result decides success here; the logout result below is logged
            ' and not checked.
            TSELogWritetoFile("Initialize:", ltseInit.ToString)

            If ltseInit <> Native.SeReturnCode.ExecutionOk Then
                Exit Function
            End If

            Dim lRetLO = Native.LogOut("Admin")
            TSELogWritetoFile("Admin-LogOut:", lRetLO.ToString)

            '-------------------------------------------
            TSELogWritetoFile("End TSE_Initialisieren:", "")
            TSE_Initialisieren = True

        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
                 "Fehler in - TSE_Initialisieren")
            Exit Function
        End Try
    End Function

    '----------------------------------------------------------------
    'Funktion: TSE_InitialonlyPIN 
    'Parameter: TimeAdmin-PIN, TimeAdmin_PUK-PIN-Reset-Key für User "Admin" und "Time Admin"
    'Rückgabewert:boolean
    '----------------------------------------------------------------
    Private Function TSE_InitialonlyPIN(ByVal sAdmin As String, ByVal sTimeAdmin As String) As Boolean

        ' Same sequence as TSE_Initialisieren, but the PINs are set with empty PUK arrays; used by
        ' CheckTSEInitialize for PIN state 5.
        Dim tseResult As Object

        ' Zero-length arrays, not Nothing, so the library receives valid empty buffers for both
        ' PUKs.
        Dim sOnlyAdminPUK() As Byte = {}
        Dim sOnlyTimeAdminPUK() As Byte = {}

        TSE_InitialonlyPIN = False
        Try
            TSELogWritetoFile("Function:", "***TSE_InitialonlyPIN***")

            ' The PIN setting result is logged only when it failed; a success leaves no
            ' InitializePinValues line in the log.
            tseResult = Native.InitializePinValues(Encoding.UTF8.GetBytes(sAdmin), sOnlyAdminPUK, Encoding.UTF8.GetBytes(sTimeAdmin), sOnlyTimeAdminPUK)
            If tseResult <> Native.SeReturnCode.ExecutionOk Then
                TSELogWritetoFile("InitializePinValues:", tseResult.ToString)
                Exit Function
            End If

            ' tseResult is reused for values of different types; late binding lets it hold the
            ' login result here and return codes elsewhere.
            tseResult = Native.AuthenticateUser("Admin", Encoding.UTF8.GetBytes(sAdmin))
            TSELogWritetoFile("Admin-LogIn:", tseResult.authenticationResult.ToString)

            '------------
            tseResult = Native.Initialize()
            TSELogWritetoFile("Initialize:", tseResult.ToString)

            If tseResult <> Native.SeReturnCode.ExecutionOk Then
                Exit Function
            End If

            tseResult = Native.LogOut("Admin")
            TSELogWritetoFile("Admin-LogOut:", tseResult.ToString)
            '-------------------------------------------

            TSELogWritetoFile("End InitialonlyPIN:", "")
            TSE_InitialonlyPIN = True

        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
                 "Fehler in - TSE_InitialonlyPIN")
            Exit Function
        End Try
    End Function

    '----------------------------------------------------------------
    'Funktion: UpdateTime 
    'Parameter: TimeAdminPIN
    'Rückgabewert:boolean
    '----------------------------------------------------------------
    Private Function TSE_UpdateTime(ByVal sTimeAdminPIN As String) As Boolean

        ' Sends the current Unix time to the device as TimeAdmin when NextSynchTime has passed,
        ' then schedules the next sync one interval later. Returns True without touching the
        ' device while the interval has not run out.
        TSE_UpdateTime = False
        Try
            TSELogWritetoFile("Function:", "***UpdateTime***")

            ' Before TSE_Open sets it, NextSynchTime is DateTime.MinValue, so every call updates
            ' the clock; after that, calls within the interval do nothing.
            If NextSynchTime.ToUniversalTime < TimeZone.CurrentTimeZone.ToUniversalTime(Now()) Then
                ' The login result is only logged; the device time update below decides success.
                Dim lRetAu = Native.AuthenticateUser("TimeAdmin", Encoding.UTF8.GetBytes(sTimeAdminPIN))
                TSELogWritetoFile("TimeAdmin-LogIn:", lRetAu.authenticationResult.ToString)

                '------------------
                Threading.Thread.Sleep(100)
                ' The Unix time is taken after the pause so it matches the moment of the update as
                ' closely as possible.
                Dim unixNow As Long = GetCurrentUnixtime()

                Dim ltseUpdateTime = Native.UpdateTime(unixNow)
                If ltseUpdateTime = Native.SeReturnCode.ExecutionOk Then
                    TSELogWritetoFile("CurrentUnixtime:", unixNow)
                Else
                    TSELogWritetoFile("UpdateTime:", ltseUpdateTime.ToString)
                    Exit Function
                End If

                Dim lRetLO = Native.LogOut("TimeAdmin")
                TSELogWritetoFile("TimeAdmin-LogOut:", lRetLO.ToString)
                ' The next sync is set only after a successful update; with an interval of 300 the
                ' next 5 minutes of calls skip the device, and an interval of 0 makes every call
                ' sync.
                NextSynchTime = TimeZone.CurrentTimeZone.ToUniversalTime(Now()).AddSeconds(TimeSynchIntervall)
            End If

            TSELogWritetoFile("End UpdateTime:", "")
            TSE_UpdateTime = True
        Catch ex As Exception
            MsgBox(Err.Description,
                MsgBoxStyle.Critical,
                 "Fehler in - TSE_UpdateTime")
            Exit Function
        End Try
    End Function

    '----------------------------------------------------------------
    'Funktion: TSEMapping 
    'Parameter: Admin-PIN, KassenID
    'Rückgabewert:boolean
    '----------------------------------------------------------------
    Private Function TSEMapping(ByVal sAdminPIN As String, ByVal sKassenID As String, ByVal sHexSerialNumber As String) As Boolean

        ' Logs in as Admin, maps sKassenID to the key given by the serial hex, and logs out
        ' whatever the mapping result. Returns True only when MapERStoKey succeeded.
        TSEMapping = False
        Dim returnMapping

        Try
            TSELogWritetoFile("Function:", "***TSEMapping***")

            '--------------------------------------------------------
            '-------------------
            Dim lRetAu = Native.AuthenticateUser("Admin", Encoding.UTF8.GetBytes(sAdminPIN))
            TSELogWritetoFile("Admin-LogIn:", lRetAu.authenticationResult.ToString)

            '-------------------
            'Kassen-Kennung für spez. Kasse via Admin mappen
            'The kernel module has to be logged in as Admin to execute this function.
            returnMapping = Native.MapERStoKey(sKassenID, HexToBytes(sHexSerialNumber))
            ' HexToBytes throws on characters outside uppercase hex, which ends this method
            ' through its handler with False.
            TSELogWritetoFile("MapERStoKey:", returnMapping.ToString)

            ' The logout below runs in both outcomes, so a failed mapping does not leave the Admin
            ' session open.
            If returnMapping = Native.SeReturnCode.ExecutionOk Then
                TSEMapping = True
            End If

            ' Logout result is logged only and does not affect the return value.
            Dim lRetLO = Native.LogOut("Admin")
            TSELogWritetoFile("Admin-LogOut:", lRetLO.ToString)

            TSELogWritetoFile("End Mapping:", "")
        Catch ex As Exception
            MsgBox(Err.Description,
                  MsgBoxStyle.Critical,
                  "Fehler in - TSEMapping")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Turns bytes into uppercase hex with two characters per byte, then trims the text for two
    ''' labels. Nothing as input leaves the result Nothing for other labels.
    ''' </summary>
    Private Function WriteHexBytes(ByVal sName As String, ByVal Bytes() As Byte) As String
        WriteHexBytes = Nothing

        Dim lCount As Integer = 0
        Dim sDecString As String = Nothing

        If Bytes IsNot Nothing Then
            For Each bByte As Byte In Bytes
                ' The high nibble picks the first character and the low nibble the second; byte
                ' 171 gives 171 \ 16 = 10 → A and 171 Mod 16 = 11 → B, so AB.
                WriteHexBytes &= ("0123456789ABCDEF".Chars(bByte \ 16)).ToString & ("0123456789ABCDEF".Chars(bByte Mod 16)).ToString
                sDecString &= bByte
            Next
        End If

        ' Skips the first 12 hex characters (6 bytes) and keeps at most the next 64 (32 bytes);
        ' shorter input keeps whatever follows position 13.
        If sName = "SerialNumbers:" Then
            WriteHexBytes = Mid(WriteHexBytes, 13, 64)
        End If

        ' Drops the first 4 hex characters (2 bytes). The input needs at least two bytes, because
        ' fewer make the Mid length negative and Mid throws.
        If sName = "GetSignatureAlgorithm:" Then
            WriteHexBytes = Mid(WriteHexBytes, 5, Len(WriteHexBytes) - 4)
        End If


    End Function
    ''' <summary>
    ''' Reads the hex string two characters at a time and turns each pair into one character; 4B41
    ''' gives KA.
    ''' </summary>
    Private Function HexToString(ByVal sHex As String) As String

        Dim sb As StringBuilder = New StringBuilder(sHex.Length \ 2)
        ' Stepping to Length - 2 means an odd trailing character is ignored, and an empty string
        ' gives an empty result.
        For I As Integer = 0 To sHex.Length - 2 Step 2
            ' Chr maps values above 127 through the current ANSI code page, so the same bytes can
            ' give different characters on differently set up machines.
            sb.Append(Chr(Convert.ToByte(sHex.Substring(I, 2), 16)))
        Next

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Appends one line to a daily log file under LogPath\DatLogs, with the label padded to 30
    ''' characters. Does nothing if the folder is missing.
    ''' </summary>
    Private Sub TSELogWritetoFile(ByVal sLogFunction As String, ByVal sLogMessage As String)
        Try

            ' Missing folder is not an error here; TSE_Open already warns the user about it, and
            ' every later call then skips logging silently.
            If System.IO.Directory.Exists(LogPath & "\DatLogs") = False Then
                Exit Sub
            End If

            Dim strLogFile As String
            Dim lFileWriter As System.IO.StreamWriter
            Dim strLogDay As String = Nothing

            'Speicherung täglicher Logeinträge 
            strLogDay = Format(Now.Date, "ddMMyy")
            ' One file per day, named from ddMMyy, so all calls on the same day share one file.
            strLogFile = LogPath & "\DatLogs\TSEFunctionLog_" & strLogDay & ".txt"

            ' Opened in append mode and closed after each line, so the file is not held open
            ' between calls.
            lFileWriter = My.Computer.FileSystem.OpenTextFileWriter(strLogFile, True)
            lFileWriter.BaseStream.Seek(0, System.IO.SeekOrigin.End)
            ' PadRight(30) aligns messages in a column; a label longer than 30 characters is kept
            ' in full and pushes the message right.
            lFileWriter.WriteLine(sLogFunction.PadRight(30, " ") & sLogMessage)
            ' An EndFunction line closes a block with the current time and a blank line followed
            ' by 70 dashes.
            If sLogFunction = "EndFunction:" Then
                lFileWriter.WriteLine(Now)
                lFileWriter.WriteLine(vbNewLine & "-".PadRight(70, "-"))
            End If

            lFileWriter.Close()

        Catch ex As Exception
            MsgBox(Err.Description,
                  MsgBoxStyle.Critical,
                  "Fehler in - TSELogWritetoFile")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Seconds from the Unix epoch to the current UTC time.
    ''' </summary>
    Private Function GetCurrentUnixtime() As Long
        Dim dblSeconds As Double = (DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds
        ' Converting Double to Long rounds to the nearest whole second, with ties to even, instead
        ' of cutting off the fraction.
        Return CType(dblSeconds, Long)
    End Function

    ''' <summary>
    ''' Turns Unix seconds into local date and time; 0 gives the epoch in the machine's local zone.
    ''' </summary>
    Public Function UnixTimeStampToLocalTime(ByVal unixTimeStamp As Long) As Date
        Dim dtDateTime As DateTime = UnixEpoch
        dtDateTime = dtDateTime.AddSeconds(unixTimeStamp)
        ' ToLocalTime applies the machine's time zone, including daylight saving rules, for that
        ' instant.
        dtDateTime = dtDateTime.ToLocalTime()
        Return dtDateTime.ToString()
    End Function
    ''' <summary>
    ''' Formats a local time as UTC in sortable form with milliseconds and a Z suffix, for example 2
    ''' PM local at UTC+2 gives ...T12:00:00.000Z.
    ''' </summary>
    Public Function GetQRUTCDateTime(ByVal dLokaltime As DateTime) As String
        Dim dUTCTime As DateTime = dLokaltime.ToUniversalTime
        ' The s format gives yyyy-MM-ddTHH:mm:ss; D3 pads the milliseconds to three digits, so 7
        ' ms becomes 007.
        Return String.Format($"{dUTCTime:s}.{dUTCTime.Millisecond:D3}Z")
    End Function

    ''' <summary>
    ''' Counts whole seconds from the start of 1970 to dteDate, using the values as given with no
    ''' time zone conversion, and returns the count as a string.
    ''' </summary>
    Private Function TimeToUnix(ByVal dteDate As DateTime) As String
        Dim dteDateDiff As DateTime
        dteDateDiff = New DateTime(1970, 1, 1)

        Dim lngSecond
        ' DateDiff counts seconds between the two values; a date exactly one day after the start
        ' gives 86400, and earlier dates give negative counts.
        lngSecond = DateDiff(DateInterval.Second, dteDateDiff, dteDate)
        TimeToUnix = lngSecond
    End Function

    ''' <summary>
    ''' Turns a hex string into bytes after normalizing it with FormatHex; ABC gives 0ABC and so the
    ''' bytes 10 and 188.
    ''' </summary>
    Private Function HexToBytes(ByVal Hex As String) As Byte()
        Dim oList As New List(Of Byte)

        ' Input containing anything other than 0-9 and uppercase A-F, including lowercase letters,
        ' throws instead of returning partial bytes.
        If Not HexIsValid(FormatHex(Hex)) Then
            Throw New Exception("Invalid hexidecimal number cannot be converted!")
        Else
            ' FormatHex runs again on each pass, so the normalized text used here is always the
            ' one that was validated.
            For X As Integer = 0 To FormatHex(Hex).Length - 1 Step 2
                oList.Add(Convert.ToByte(FormatHex(Hex).Substring(X, 2), 16))
            Next

            Return oList.ToArray()
        End If
    End Function

    ''' <summary>
    ''' Writes each byte as &amp;H followed by two hex digits with no separator; bytes 1 and 2 give
    ''' &amp;H01&amp;H02. An empty array gives just &amp;H.
    ''' </summary>
    Private Function BytesToHexString(ByVal Bytes() As Byte) As String
        Return ("&H" & Replace(BitConverter.ToString(Bytes, 0), "-", "&H"))
    End Function

    ''' <summary>
    ''' Returns True only when every character is a digit or an uppercase A-F; an empty string
    ''' counts as valid.
    ''' </summary>
    Private Function HexIsValid(ByVal Hex As String) As Boolean
        For Each chrH As String In Hex
            ' Each character is searched in the allowed set; -1 means it is not there.
            If "0123456789ABCDEF".IndexOf(chrH, 0) = -1 Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Removes every &amp;h and &amp;H marker and pads an odd-length result with a leading zero so
    ''' it splits into whole bytes.
    ''' </summary>
    Private Function FormatHex(ByVal Hex As String) As String
        Hex = Replace(Hex, "&h", "")
        Hex = Replace(Hex, "&H", "")

        ' &HABC becomes ABC and then 0ABC, keeping the value while making the length even.
        If Len(Hex) Mod 2 = 1 Then
            Hex = "0" + Hex
        End If

        Return Hex
    End Function

    ''' <summary>
    ''' Divides by 1024 twice and rounds to two decimals through a formatted string; 5,242,880 bytes
    ''' gives 5.
    ''' </summary>
    Private Function BytesToMegabytes(ByVal Bytes As Double) As Double
        Dim NewValue As Double = (Bytes / 1024) / 1024
        ' Format uses the current culture's group and decimal signs, and the implicit conversion
        ' back to Double reads them with the same culture.
        BytesToMegabytes = Format(NewValue, "###,###,##0.00")
    End Function

    ''' <summary>
    ''' Converts a hex string into Base64 of its bytes, returning Nothing for empty input or for
    ''' text that HexToBytes rejects.
    ''' </summary>
    Public Function VBA_Encode64(ByVal sString As String) As String
        VBA_Encode64 = Nothing
        'Schritt 2 Hex-String in Byte-Array konvertiern
        'Schritt 3 Byte-Array in Base64-String konvertieren

        Dim bValue As Byte()
        Dim sBase64String As String

        Try
            ' Empty input returns Nothing before HexToBytes, which would otherwise give an empty
            ' array and an empty string.
            If Len(sString) = 0 Then Exit Function

            ' Lowercase hex is rejected by HexToBytes, and the resulting exception ends here with
            ' a message box and Nothing.
            bValue = HexToBytes(sString)
            sBase64String = Convert.ToBase64String(bValue)
            VBA_Encode64 = sBase64String

        Catch ex As Exception
            MsgBox(Err.Description,
             MsgBoxStyle.Critical,
             "Fehler in - VBA_Encode64")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns only the fraction of V with V's sign; 3.75 gives 0.75 and -3.75 gives -0.75.
    ''' </summary>
    Public Function GetDecimals(ByVal V As Double) As Double
        Return V - System.Math.Truncate(V)
    End Function

    ''' <summary>
    ''' Parses sStream as XML and saves the document to sFile, replacing an existing file. Returns
    ''' False with a message box when the text is not well-formed or the file cannot be written.
    ''' </summary>
    Public Function GetXMLFormat(ByVal sStream As String, ByVal sFile As String) As Boolean
        GetXMLFormat = False
        Try
            'Load the XmlDocument with the XML.
            Dim doc As New XmlDocument()
            ' With no resolver, external resources such as DTDs are not fetched while loading.
            doc.XmlResolver = Nothing
            Dim memStream As New MemoryStream()

            Dim writer As New XmlTextWriter(memStream, Encoding.UTF8)

            ' LoadXml throws on malformed text, which ends the method before any file is written.
            doc.LoadXml(sStream)
            writer.Indentation = 2
            writer.Formatting = Formatting.Indented

            doc.WriteTo(writer)
            writer.Flush()

            memStream.Position = 0

            'Save the document to a file.
            doc.Save(sFile)
            GetXMLFormat = True
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - GetXMLFormat")

        End Try

    End Function

    ''' <summary>
    ''' Replaces the collection with a new empty one so a new read starts without entries from an
    ''' earlier call.
    ''' </summary>
    Private Sub ColOpenTransactionNo()
        colOpenTransaction = New Collection()
    End Sub

    ''' <summary>
    ''' Reads the device's open transactions into colOpenTransaction and returns their count.
    ''' Entries are keyed "1" to n so ColOpenTransaction_Read can fetch them by position.
    ''' </summary>
    Public Function Get_OpenTransactionNo(ByRef iOpenTransactCount As Int16) As Boolean
        Dim openTransactions
        Dim iColcount As Integer = 0
        Get_OpenTransactionNo = False

        Try
            ' Cleared before the device call, so a failed read leaves the collection empty and the
            ' count unchanged.
            ColOpenTransactionNo()

            Dim transNo As Long = 0

            openTransactions = Native.GetOpenTransactions()
            If openTransactions.ReturnCode = Native.SeReturnCode.ExecutionOk Then
                ' Each number is boxed in its own object; the running counter gives the keys 1, 2,
                ' 3 in the order the device listed the transactions.
                For Each b In openTransactions.transactionNumbers
                    transNo = b
                    Dim openTransaction As New InitOpenTransactionNoClass()
                    openTransaction.iTransactNo = transNo
                    iColcount += 1
                    ' Collection keys are strings, so the integer counter is stored as "1", "2"
                    ' and so on, the form ColOpenTransaction_Read builds with CStr.
                    colOpenTransaction.Add(openTransaction, iColcount)
                Next
            Else
                TSELogWritetoFile("GetOpenTransactions:", openTransactions.ReturnCode.ToString)
                Exit Function
            End If

            ' The count is an Int16, so more than 32767 open transactions would overflow and end
            ' in the exception handler.
            iOpenTransactCount = colOpenTransaction.Count
            TSELogWritetoFile("Anzahl Offene Transaktionen:", iOpenTransactCount)

            Get_OpenTransactionNo = True
        Catch ex As Exception
            MsgBox(Err.Description,
                   MsgBoxStyle.Critical,
                  "Fehler in - TSE_OpenTransactionNo")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns the device's transaction counter through lRefTransactionNo; the return code of the
    ''' read is not checked, so True means only that no exception occurred.
    ''' </summary>
    Public Function Get_GetMaxTransactionNo(ByRef lRefTransactionNo As Integer) As Boolean
        Dim counterResult As Object
        Dim lngTransactNo As Integer
        Get_GetMaxTransactionNo = False

        Try
            counterResult = Native.GetTransactionCounter()
            ' A counter above Integer.MaxValue overflows on this assignment and ends in the
            ' handler with False.
            lngTransactNo = counterResult.transactionCounter
            lRefTransactionNo = lngTransactNo

            Get_GetMaxTransactionNo = True
        Catch ex As Exception
            MsgBox(ex.Message,
                   MsgBoxStyle.Critical,
                  "Fehler in - TSE_OpenTransactionNo")
            Exit Function
        End Try
    End Function

    '****************************************************************Start New Collection***************************************************
    Public Sub ColOpenTransaction_Read(ByVal iColIndex As Integer)
        Try
            ' Looks up the entry by the same string key Get_OpenTransactionNo used; an index
            ' outside 1 to Count makes the lookup throw, which is shown as a message and leaves
            ' OpenTransactNo unchanged.
            Dim openTransaction As InitOpenTransactionNoClass = CType(colOpenTransaction(CStr(iColIndex)), InitOpenTransactionNoClass)
            iOpenTransactNo_ = openTransaction.iTransactNo
        Catch ex As Exception
            MsgBox(Err.Description,
               MsgBoxStyle.Critical,
              "Fehler in - ColOpenTransaction_Read")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Compresses directoryPath &amp; sFileName into a .gz file next to it and deletes the
    ''' original. Returns False when the source is missing or any step throws.
    ''' </summary>
    Public Function GZCompress(ByVal directoryPath As String, ByVal sFileName As String) As Boolean
        GZCompress = False

        Dim dirInfo As New DirectoryInfo(directoryPath)

        Try
            ' The path parts are joined directly, so directoryPath must end with a separator;
            ' C:\Export\ and a.tar give C:\Export\a.tar.gz.
            Dim currentFile As String = directoryPath & sFileName

            If Not File.Exists(currentFile) Then
                Exit Function
            End If

            Using sourceFile As FileStream = File.OpenRead(currentFile)

                ' File.Create overwrites an existing .gz of the same name without warning.
                Using destinationFile As FileStream = File.Create(currentFile & ".gz")
                    Using output As New GZipStream(destinationFile,
                     CompressionMode.Compress)

                        ' Disposing the GZip stream at the end of its Using block writes the last
                        ' compressed data; the target file is complete only after that.
                        sourceFile.CopyTo(output)

                    End Using

                End Using
            End Using


            ' Deletion comes after all streams are closed, because the source is still open inside
            ' the Using blocks and could not be deleted there.
            If File.Exists(currentFile) Then
                File.Delete(currentFile)
            End If
            GZCompress = True

        Catch ex As Exception
            MsgBox(Err.Description,
                   MsgBoxStyle.Critical,
                  "Fehler in - GZCompress")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Copies with the Windows shell dialogs for progress and conflicts. A user cancel does not
    ''' throw, because of DoNothing, so this still returns True.
    ''' </summary>
    Public Function VBFileCopy(ByVal sSource As String, ByVal sDestination As String) As Boolean
        VBFileCopy = False

        Try
            ' Conflicts with an existing destination are asked in a dialog rather than overwritten
            ' silently.
            My.Computer.FileSystem.CopyFile(sSource, sDestination, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            VBFileCopy = True
        Catch ex As Exception
            MsgBox(ex.Message,
                   MsgBoxStyle.Critical,
                  "Fehler in - VBFileCopy")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns the root of sPath through sRefPathRoot; C:\Data\x.txt gives C:\, and a relative path
    ''' gives an empty root.
    ''' </summary>
    Public Function FGetPathRoot(ByVal sPath As String, ByRef sRefPathRoot As String) As Boolean
        FGetPathRoot = False

        Try
            ' GetPathRoot throws for paths with invalid characters on older .NET versions, which
            ' ends in the handler with False.
            sRefPathRoot = System.IO.Path.GetPathRoot(sPath)
            FGetPathRoot = True
        Catch ex As Exception
            MsgBox(Err.Description,
                  MsgBoxStyle.Critical,
                  "Fehler in - GetPathRoot")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Builds an 8-character key from A-Z and 0-9, giving 36^8 = 2,821,109,907,456 possible keys,
    ''' and retries until it finds one this instance has not returned before.
    ''' </summary>
    Public Function GetNewKassenID() As String
        Dim chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        ' A new Random is seeded from the clock on each call, so the loop below is what keeps
        ' repeats out, not the generator.
        Dim rndGen As New Random()
        Dim result As New StringBuilder()
        ' Runs at least once and repeats only while the new key is already in the allocated list.
        Do
            result.Clear()
            For i As Integer = 1 To 8
                Dim index As Integer = rndGen.Next(0, chars.Length)
                result.Append(chars.Substring(index, 1))
            Next
        Loop While allocated.Contains(result.ToString())
        ' Recording the key here makes every later call on this instance skip it.
        allocated.Add(result.ToString())
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Writes the NoDrives Explorer policy for the current user, a bitmask where bit 0 hides A:, so
    ''' 8 hides D:. Returns False when the policy key does not exist. An existing NoDrives value is
    ''' kept unchanged and still counts as success.
    ''' </summary>
    Public Function SetRegistry_USBUnVisible(ByVal lUnisibleID As Integer) As Boolean
        Dim bValueExists As Byte
        SetRegistry_USBUnVisible = False

        Try
            Dim lstrPolicyKey As String
            lstrPolicyKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"

            Dim lregKeyUSB As Microsoft.Win32.RegistryKey
            ' Opened read-only, only to look for the value; writing goes through Registry.SetValue
            ' below.
            lregKeyUSB = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(lstrPolicyKey)

            If lregKeyUSB Is Nothing Then
                Return False
            Else
                ' Value names are compared trimmed and in upper case, so any spelling of NoDrives
                ' counts as present.
                For Each strKeyname As String In lregKeyUSB.GetValueNames
                    If strKeyname.Trim.ToUpper = "NODRIVES" Then
                        bValueExists = 1
                        Exit For
                    End If
                Next

                lregKeyUSB.Close()
            End If

            ' The value is written only when missing, so a mask set earlier is never replaced by
            ' this call.
            If bValueExists = 0 Then
                lstrPolicyKey = "HKEY_CURRENT_USER\" & lstrPolicyKey
                ' Registry.SetValue needs the full hive name in the path; the mask is stored as a
                ' DWord.
                Microsoft.Win32.Registry.SetValue(lstrPolicyKey, "NoDrives", lUnisibleID, Microsoft.Win32.RegistryValueKind.DWord)
            End If

            SetRegistry_USBUnVisible = True
        Catch ex As Exception
            MsgBox(Err.Description,
                   MsgBoxStyle.Critical,
                  "Fehler in - SetRegistry_USBUnVisible")
        End Try
    End Function

    ''' <summary>
    ''' Removes the NoDrives value from the current user's Explorer policy key. Returns False with a
    ''' message when the key or the value is missing.
    ''' </summary>
    Public Function USBRegKey_Delete() As Boolean
        USBRegKey_Delete = False

        Try
            Dim lstrPolicyKey As String
            lstrPolicyKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"

            Dim lregKeyUSB As Microsoft.Win32.RegistryKey
            ' Opened writable because DeleteValue needs write access; a missing key returns
            ' Nothing and the next line then throws into the handler.
            lregKeyUSB = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(lstrPolicyKey, True)
            ' The True argument makes a missing value throw instead of being ignored.
            lregKeyUSB.DeleteValue("NoDrives", True)
            lregKeyUSB.Close()
            USBRegKey_Delete = True
        Catch ex As Exception
            MsgBox(ex.Message(),
                   MsgBoxStyle.Critical,
                  "Fehler in - USBRegKey_Delete")
        End Try
    End Function

    ''' <summary>
    ''' Builds a password of the given length from the chosen character classes plus include, minus
    ''' exclude, with each position drawn from a cryptographic generator. Returns an empty string
    ''' when the length is 0 or no class and no extra characters are chosen.
    ''' </summary>
    Public Function GeneratePassword(
            ByVal length As Byte,
            ByVal numbers As Boolean,
            ByVal lowerCases As Boolean,
            ByVal upperCases As Boolean,
            ByVal specials As Boolean,
            Optional ByVal include As String = "",
            Optional ByVal exclude As String = "") As String

        ' AndAlso binds tighter than OrElse, so the check reads: length 0, or all four classes off
        ' together with an empty include.
        If length = 0 OrElse Not numbers AndAlso Not lowerCases AndAlso Not upperCases AndAlso Not specials AndAlso include = "" Then
            Return ""
        End If

        '---Zufallsgenerator starten
        Dim rd As New RNGCryptoServiceProvider
        Dim sPWChars As String = ""
        Dim sRetPassword As String = ""
        ' Characters in the pool more than once, for example through include, are drawn more often
        ' in proportion to their count.
        If numbers Then sPWChars += "0123456789"
        If lowerCases Then sPWChars += "abcdefghijklmnopqrstuvwxyz"
        If upperCases Then sPWChars += "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        ' The special set holds the minus sign twice, so minus is drawn twice as often as each
        ' other special.
        If specials Then sPWChars += "+-/#,;.:-_!()[]{}=?<>"

        '---Zusätzliche Zeichen hinzufügen
        If include <> "" Then sPWChars += include

        '---Unzulässige Zeichen entfernen
        If exclude <> "" Then
            ' Replace removes every copy of each excluded character. If the pool ends up empty,
            ' indexing it below throws, and this method has no handler.
            For Each chrExclude As Char In exclude
                sPWChars = sPWChars.Replace(chrExclude, "")
            Next
        End If

        '---Zufallszeichen aus dem Pool der erlaubten Zeichen entnehmen
        For i As Byte = 1 To length : sRetPassword &= sPWChars(NextSecureIndex(rd, sPWChars.Length)) : Next
        ' The generator is disposed here, after the loop, because every position reads from it.
        rd.Dispose()

        Return sRetPassword
    End Function

    ''' <summary>
    ''' Returns a uniform random index from 0 to maxExclusive - 1 by drawing 32-bit values and
    ''' throwing away the top part that would make some remainders more likely.
    ''' </summary>
    Private Shared Function NextSecureIndex(ByVal rng As RandomNumberGenerator, ByVal maxExclusive As Integer) As Integer
        ' With zero or one choice there is only index 0, so no random bytes are read.
        If maxExclusive <= 1 Then Return 0
        Dim buffer(3) As Byte
        ' For 62 characters, 4294967295 Mod 62 = 3, so limit is 4294967292, which is exactly 62 ×
        ' 69273666 usable values.
        Dim limit As UInteger = UInteger.MaxValue - (UInteger.MaxValue Mod CUInt(maxExclusive))
        Dim value As UInteger
        Do
            rng.GetBytes(buffer)
            value = BitConverter.ToUInt32(buffer, 0)
        Loop While value >= limit
        ' Every value below limit belongs to a complete block of maxExclusive values, so each
        ' remainder is equally likely.
        Return CInt(value Mod CUInt(maxExclusive))
    End Function

    ''' <summary>
    ''' Estimates the search space of a password as pool size to the power of its length. The pool
    ''' is 10 for any digit, 26 for any lowercase letter, 26 for any uppercase letter and 32 for any
    ''' listed symbol, so ab1 gives 36^3 = 46656.
    ''' </summary>
    Public Shared Function GetPassordCombinations(ByVal password As String) As ULong

        Dim digits As Boolean = False
        Dim lowercaseAlpha As Boolean = False
        Dim uppercaseAlpha As Boolean = False
        Dim symbols As Boolean = False
        Dim allCharacters As ULong = 0

        Dim availableDigits As String = "0123456789"
        ' Each class counts once as soon as one of its characters appears; the Exit For stops
        ' further checks in that class.
        For Each availableDigit As Char In availableDigits
            If password.Contains(availableDigit) Then
                allCharacters += 10
                digits = True
                Exit For
            End If
        Next

        Dim availableLowercaseAlpha As String = "abcdefghijklmnopqrstuvwxyz"
        For Each availableLowercaseAlpha_ As Char In availableLowercaseAlpha
            If password.Contains(availableLowercaseAlpha_) Then
                allCharacters += 26
                lowercaseAlpha = True
                Exit For
            End If
        Next

        Dim availableUppercaseAlpha As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        For Each availableUppercaseAlpha_ As Char In availableUppercaseAlpha
            If password.Contains(availableUppercaseAlpha_) Then
                allCharacters += 26
                uppercaseAlpha = True
                Exit For
            End If
        Next

        ' The symbol list includes German letters such as ß and umlauts, so they add the symbol
        ' class; characters in no list, such as a space, add nothing.
        Dim availableSymbols As String = "+-/*#,;.:-_^!()[]{}=?ß'äÄöÖüÜ<>@"
        For Each availableSymbol As Char In availableSymbols
            If password.Contains(availableSymbol) Then
                allCharacters += 32
                symbols = True
                Exit For
            End If
        Next

        ' Math.Pow works in Double, so large results lose precision. All four classes give 94, and
        ' 94^10 ≈ 5.4e19 exceeds ULong and throws. An empty password gives 1, and one with no
        ' counted characters gives 0.
        Return CType(Math.Pow(allCharacters, password.Length), ULong)
    End Function

End Class
