Imports System.Runtime.InteropServices
Imports System.IO

#Region "Header"

' *************************************************************************
'
' FUNCTION
'     native vB interface
'
' *************************************************************************
#End Region

Namespace TSE
''' <summary>
''' This module holds no fields of its own. Each public wrapper calls one private driver import,
''' copies any driver-allocated buffer into a managed array, releases that buffer with se_free, and
''' returns the driver's SeReturnCode alongside the data.
''' </summary>
Module Native

#Region "Declarations"

    ''' <summary>
    ''' The numeric values must match the codes the driver writes. authenticationOk is 0, which is
    ''' also the value of a field that was never written.
    ''' </summary>
    Public Enum SeAuthenticationResult As Integer
        authenticationOk = 0
        authenticationFailed = 1
        authenticationPinIsBlocked = 2
        authenticationUnknownUserId = 3
        authenticationError = 4
    End Enum

    ''' <summary>
    ''' lcsUnknown is 0. GetLifeCycleState uses it as the placeholder when the query fails.
    ''' </summary>
    Public Enum SeLCS As Integer
        lcsUnknown = 0
        lcsNotInitialized = 1
        lcsNoTime = 2
        lcsActive = 3
        lcsDeactivated = 4
        lcsDisabled = 5
    End Enum

    ''' <summary>
    ''' Values combine bitwise, so test individual bits with And rather than comparing for equality.
    ''' For example, 5 = adminPinTransportState (1) + timeAdminPinTransportState (4). Zero means
    ''' none of the transport bits is set.
    ''' </summary>
    <Flags()> _
    Public Enum SePinStateFlags As Integer
        stateInitialized = 0
        adminPinTransportState = 1
        adminPukTransportState = 2
        timeAdminPinTransportState = 4
        timeAdminPukTransportState = 8
    End Enum

    ''' <summary>
    ''' The values must match the codes the driver returns. They form blocks starting at 4096
    ''' (0x1000), 8192 (0x2000) and 12288 (0x3000). ExecutionOk is 0, and every other value signals
    ''' a failure.
    ''' </summary>
    Public Enum SeReturnCode As Integer
        ExecutionOk = 0
        ErrorMissingParameter = 4096
        ErrorFunctionNotSupported = 4097
        ErrorAllocationfailed = 4098
        ErrorFileNotFound = 4099
        ErrorSECommunicationFailed = 4100
        ErrorTSECommandDataInvalid = 4101
        ErrorTSEResponseDataInvalid = 4102
        ErrorTSEUnknownError = 4103
        ErrorStreamWrite = 4104
        ErrorIO = 4105
        ErrorTSETimeout = 4106
        ErrorBufferTooSmall = 4107
        ErrorCallback = 4108
        ErrorTSEFirmwareVersion = 4109
        ErrorTransport = 4110
        ErrorAuthenticationFailed = 8192
        ErrorUnblockFailed = 8193
        ErrorRetrieveLogMessageFailed = 12288
        ErrorStorageFailure = 12289
        ErrorUpdateTimeFailed = 12290
        ErrorParameterMismatch = 12291
        ErrorIdNotFound = 12292
        ErrorNoSuchKey = 12293
        ErrorERSalreadyMapped = 12294
        ErrorNoERS = 12295
        ErrorNoKey = 12296
        ErrorTransactionNumberNotFound = 12297
        ErrorNoDataAvailable = 12298
        ErrorTooManyRecords = 12299
        ErrorStartTransactionFailed = 12300
        ErrorUpdateTransactionFailed = 12301
        ErrorFinishTransactionFailed = 12302
        ErrorRestoreFailed = 12303
        ErrorStoringInitDataFailed = 12304
        ErrorExportCertFailed = 12305
        ErrorNoLogMessage = 12306
        ErrorReadingLogMessage = 12307
        ErrorNoTransaction = 12308
        ErrorSeApiNotInitialized = 12309
        ErrorSeApiDeactivated = 12310
        ErrorSeApiNotDeactivated = 12311
        ErrorTimeNotSet = 12312
        ErrorCertificateExpired = 12313
        ErrorSecureElementDisabled = 12314
        ErrorUserNotAuthorized = 12315
        ErrorUserNotAuthenticated = 12316
        ErrorDescriptionNotSetByManufacturer = 12317
        ErrorDescriptionSetByManufacturer = 12318
        ErrorExportSerialNumbersFailed = 12319
        ErrorGetMaxNumberOfClientsFailed = 12320
        ErrorGetCurrentNumberOfClientsFailed = 12321
        ErrorGetMaxNumberTransactionsFailed = 12322
        ErrorGetCurrentNumberOfTransactionsFailed = 12323
        ErrorGetSupportedUpdateVariantsFailed = 12324
        ErrorDeleteStoredDataFailed = 12325
        ErrorUnexportedStoredData = 12326
        ErrorSigningSystemOperationDataFailed = 12327
        ErrorUserIdNotManaged = 12328
        ErrorUserIdNotAuthenticated = 12329
        ErrorDisableSecureElementFailed = 12330
    End Enum

    ''' <summary>
    ''' noInput is 0 and doubles as the placeholder that GetTimeSyncVariant returns when the query
    ''' fails.
    ''' </summary>
    Public Enum SeSyncVariants As Integer
        noInput = 0
        utcTime = 1
        generalizedTime = 2
        unixTime = 3
    End Enum

    ''' <summary>
    ''' unblockOk is 0, which is also the value of a field the driver never wrote.
    ''' </summary>
    Public Enum SeUnblockResult As Integer
        unblockOk = 0
        unblockFailed = 1
        unblockPinIsBlocked = 2
        unblockUnknownUserId = 3
        unblockError = 4
    End Enum

    ''' <summary>
    ''' signedUpdate is 0, which is also what an unwritten field reads.
    ''' </summary>
    Public Enum SeUpdateVariants As Integer
        signedUpdate = 0
        unsignedUpdate = 1
        signedAndUnsignedUpdate = 2
    End Enum

#End Region

#Region "Constructors"
    ''' <summary>
    ''' This is 2^32 − 1, with all 32 bits set. It is the default for ExportData's transactionNumber
    ''' and endTransactionNumber.
    ''' </summary>
    Public Const MAX_UINT32           As UInteger = 4294967295UI
    ''' <summary>
    ''' The value is declared Long because it exceeds Integer.MaxValue (2,147,483,647).
    ''' </summary>
    Public Const MAX_UPDATE_TIME As Long = 4102441200
    ''' <summary>
    ''' This is the same number as MAX_UINT32 (2^32 − 1), but typed Long to match the 64-bit date
    ''' parameters. It is the default endDate in ExportData.
    ''' </summary>
    Public Const MAX_TIME As Long = 4294967295

#Region "InternalFunctions"

    ''' <summary>
    ''' se_free releases buffers that the driver allocated and handed back through out-pointers.
    ''' Only pointers received from se-api-c.dll may be passed here, and each one exactly once.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_free", CharSet:=CharSet.Ansi)> _
    Private Sub Free(ByVal memBlock As IntPtr)
    End Sub


    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' GET Functions
    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetApiVersionString
    ' Parameters : none
    ' Returns    : String
    '
    '   A short (abbreviated) version of the version specified on object scope
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getApiVersionString", CharSet:=CharSet.Ansi)> _
    Private Function GetApiVersionStringSub() As IntPtr
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetApiVersion
    ' Parameters : versionLength
    ' Returns    : Byte
    '
    '   Gets the API version
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getApiVersion", CharSet:=CharSet.Ansi)> _
    Private Function GetApiVersionSub(ByRef versionLength As Integer) As IntPtr
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetImplementationVersionString
    ' Parameters : none
    ' Returns    : String
    '
    '   A short (abbreviated) version of the version specified on object scope
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getImplementationVersionString", CharSet:=CharSet.Ansi)> _
    Private Function GetImplementationVersionStringSub() As IntPtr
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetImplementationVersion
    ' Parameters : versionLength
    ' Returns    : Byte
    '
    '   Gets the implementation specific version. This contains information about
    '   the CPU, platform and operation system.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getImplementationVersion", CharSet:=CharSet.Ansi)> _
    Private Function GetImplementationVersionSub(ByRef versionLength As Integer) As IntPtr
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetUniqueId
    ' Parameters : 
    '            : idLength -- the length of unique ID
    ' Returns    : Byte
    '
    '   Gets unique ID of the secure element.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getUniqueId", CharSet:=CharSet.Ansi)> _
    Private Function GetUniqueIdSub(ByRef idLength As Integer) As IntPtr
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetCertificationId
    ' Parameters : idLength
    ' Returns    : String
    '
    '   certificationId - the pointer to the certification Id
    '   idLength        - the length of buffer of certification Id char string
    ' Gets certification ID of the secure element.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getCertificationId", CharSet:=CharSet.Ansi)> _
    Private Function GetCertificationIdSub(ByRef certificationId As IntPtr, ByRef certificationIdLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetFirmwareId
    ' Parameters : none
    ' Returns    : String
    '
    '  Gets the firmware version of the secure element.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getFirmwareId", CharSet:=CharSet.Ansi)> _
    Private Function GetFirmwareIdSub() As IntPtr
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetLifeCycleState
    ' Parameters : lcs - the current life cycle state
    ' Returns    : SeReturnCode
    '
    '  Gets the current life cycle state
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getLifeCycleState", CharSet:=CharSet.Ansi)> _
    Private Function GetLifeCycleStateSub(ByRef lcs As SeLCS) As SeReturnCode
    End Function
#End Region

#Region "Connection"
    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : Open
    ' Parameters : (ByVal configFileName As System.String)
    ' Returns    : SeReturnCode
    '
    '  The se_open function establishes a connection to exactly one plugged in TSE.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_open", CharSet:=CharSet.Ansi)> _
    Private Function OpenSub(ByVal configFileName As String, ByVal configFileNameLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : OpenDirect
    ' Parameters : (ByVal devicePath As System.String)
    '            : (ByVal timeout As Int32)
    ' Returns    : SeReturnCode
    '
    '  Opens SE Api C interface directly by given path of device. 
    '  It is possible to specify a timeout after which this function returns.
    '  This function is called only for an implementation leveraging variant 2 of 
    '  SE Api definition.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_openDirect", CharSet:=CharSet.Ansi)> _
    Public Function OpenDirect(ByVal devicePath As String, ByVal timeout As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : Close
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_close function closes the connection from the SE API.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_close")> _
    Public Function Close() As SeReturnCode
    End Function

#End Region

#Region "Initialisation"
    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetPinStatus
    ' Parameters : (ByRef pinState As SePinStateFlags)
    ' Returns    : SeReturnCode
    '
    '  Returns the current PIN state
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getPinStatus", CharSet:=CharSet.Ansi)> _
    Private Function GetPinStatusSub(ByRef pinState As SePinStateFlags) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : InitializePinValues
    ' Parameters : (ByVal AdminPin As Byte(), _
    '            :  ByVal adminPinLength As Int32, _
    '            :  ByVal adminPuk() As Byte, _
    '            :  ByVal adminPukLength As Int32, _
    '            :  ByVal timeAdminPin() As Byte, _
    '            :  ByVal timeAdminPinLength As Int32, _
    '            :  ByVal timeAdminPuk As Byte(), _
    '            :  ByVal timeAdminPukLength As Int32) As SeReturnCode
    ' Returns    : SeReturnCode
    '
    '  Initializes the Admin-PIN, AdminPUK, Time-Admin-PIN and Time-Admin-PUK. The
    '  PIN values are sent to the secure element and are set.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_initializePinValues", CharSet:=CharSet.Ansi)> _
    Private Function InitializePinValuesSub(ByVal adminPin() As Byte, _
                                        ByVal adminPinLength As Integer, _
                                        ByVal adminPuk() As Byte, _
                                        ByVal adminPukLength As Integer, _
                                        ByVal timeAdminPin() As Byte, _
                                        ByVal timeAdminPinLength As Integer, _
                                        ByVal timeAdminPuk() As Byte, _
                                        ByVal timeAdminPukLength As Integer) As SeReturnCode

    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : Initialize
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    ' The se_initialize function instructs the Security Mechanism Implementation to
    ' initialize the Secure Element. A time value provided as an argument is stored
    ' in the Secure Element to determine a starting point in time.
    ' Performs manufacturing initialization of TSE. This sets the randomly generated
    ' PUK values in the TSE.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_initialize")> _
    Public Function Initialize() As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : Initialize
    ' Parameters : (ByVal description As String)
    ' Returns    : SeReturnCode
    '
    ' The se_initialize function instructs the Security Mechanism Implementation to
    ' initialize the Secure Element. A time value provided as an argument is stored in the Secure
    ' Element to determine a starting point in time.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_initialize1", CharSet:=CharSet.Ansi)> _
    Public Function Initialize(ByVal description As String) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : DeactivateTSE
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  Instructs the Secure Element to put itself into a disabled state.
    ' If the secure element is not correctly provisioned completely then the hardware
    '    key is temporarily removed from the secure element.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_deactivateTSE")> _
    Public Function DeactivateTSE() As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : ActivateTSE
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    ' The se_activateTSE function instructs the Secure Element to put itself into a active state.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_activateTSE")> _
    Public Function ActivateTSE() As SeReturnCode
    End Function


    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : MapERStoKey
    ' Parameters : (ByVal clientId As String, byte serialNumberKey[] , int serialNumberLength)
    ' Returns    : SeReturnCode
    '
    '  The se_mapERStoKey function registers a new Electronic Recording System (ERS)
    '  with an unique identifier (clientId) at the TSE. If this function call succeeds
    '  there is also a new key (public/private key pair) generated. This key is mapped
    '  to the ClientId. The access to the private part of the key is possible via the
    '  ClientId. The public part is extracted by the function. It must be noted that
    '  this function is executed without generating a log entry. All other functions
    '  of this API except exportSerialNumbers() require an earlier call of
    '  mapERStoKey() with ClientId as a parameter.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_mapERStoKey", CharSet:=CharSet.Ansi)> _
    Private Function MapERStoKeySub(ByVal clientId As String, ByVal clientIdLength As Integer, _
                                    ByVal serialNumberKey() As Byte, ByVal serialNumberLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : UpdatTime
    ' Parameters : (ByVal unixTime)
    ' Returns    : SeReturnCode
    '
    '  The se_updateTime is used to synchronize the time of the LTS with a trusted time source.
    '  This function implements variant A (absolute update) described in the Security
    '  System Interfaces (Time provision of system services ) [1].
    '  unixTime - number of seconds since 1.1.1970 00:00:00 UTC".
    '  Maximum Tunixtime    = 4,102,441,200,
    '         this value represents 2099-12-31T23:00:00Z in the two notations.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_updateTime")> _
    Public Function UpdateTime(ByVal unixTime As Long) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : DisableSecureElement
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_disableSecureElement function puts the secure element into its final
    '  disabled state and erases all key material within the secure element. No further
    '  operations with the TSE are possible afterwards. 
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_disableSecureElement")> _
    Public Function DisableSecureElement() As SeReturnCode
    End Function

#End Region

#Region "Transaction"
    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : StartTransaction
    ' Parameters : (ByVal clientId As String, _
    '            : processdata() as Byte,processType As String,Byte additionalData())
    ' Returns    : SeReturnCode
    '
    ' '  The se_startTransaction API function extends the ProcessData message string with additional
    '   data such as transaction number, signature counter, start time and serial number. This function
    '   is designed to star the first phase of a two-phase log for the ProcessData. The resulting data structure
    '   is signed by the Secure Element and stored by the TSE.
    '  clientId      - An Identifier for connected Electronic Recording System (ERS).
    '  processdata      The ProcessData to log. Its content and semantic is defined by the application.
    '  processType      A string that describes the structure and interpretation of processdata and
    '                   additionalData as can be seen in Figure 2. If no typing is applied to the
    '                   protocol, this parameter shall be a null string
    '  additionalData   Any byte sequence that contains additional data besides processdata. Its content
    '                   and semantic is defined by the application. If unused, this must be a null
    '                   reference with bufferLength equal 0
    ' clientIdLength         length of clientId
    ' processDataLength      number of bytes in processdata
    ' processTypeLength      number of bytes in processtype
    ' additionalDataLength   number of bytes in additionalData buffer
    ' transactionNumber      Reference to a 32 bit value the value of which is assigned on exit to the
    '                        transaction number of the transaction that has been started.
    ' logTime                Reference to a 64 bit value where on exit the time value of the signature is
    '                        stored in UNIX time format
    ' serialNumber           Reference to a byte pointer, where on exit a pointer to the buffer containing
    '                        a serialization of the signature key is assigned
    ' serialNumberLength     Reference to an int variable, where on exit the number of bytes in the serialNumber
    '                        is assigned
    ' signatureCounter       Reference to a 32 bit value the value of which is assigned on exit to the
    '                        current signature counter value
    ' signatureValue         Reference to a byte pointer, where on exit a pointer to the buffer containing
    '                        the signature value is assigned
    ' signatureValueLength   Reference to an int variable, where on exit the number of bytes in the
    '                        signatureValue is assigned.
    '---------------------------------------------------------------------------
    Private Structure StartTransactionSubResult
        ''' <summary>
        ''' Fields sit in declaration order, because a VB Structure is laid out sequentially by
        ''' default. The driver writes the whole block through the ByRef argument, so the order and
        ''' the width of every field here must match the result record the driver fills. Inserting,
        ''' removing or reordering a field shifts every later field.
        ''' </summary>
        Public logTime As UInt64
        Public serialNumber As IntPtr
        Public serialNumberLength As Integer
        Public signatureCounter As UInteger
        Public signatureValue As IntPtr
        Public signatureValueLength As Integer
        Public transactionNumber As UInteger
    End Structure

    ''' <summary>
    ''' With CharSet.Ansi, each String goes to the driver as single-byte characters, and its length
    ''' is passed separately. transactionResult is passed by reference, so the driver fills the
    ''' structure in place.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_startTransaction", CharSet:=CharSet.Ansi)> _
    Private Function StartTransactionSub(ByVal clientId As String, _
                                        ByVal clientIdLength As Integer, _
                                        ByVal processData() As Byte, _
                                        ByVal processDataLength As Integer, _
                                        ByVal processType As String, _
                                        ByVal processTypeLength As Integer, _
                                        ByVal additionalData() As Byte, _
                                        ByVal additionalDataLength As Integer, _
                                        ByRef transactionResult As StartTransactionSubResult) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : UpdateTransaction
    ' Parameters : (ByVal clientId As String, _
    '            : processdata() as Byte,  processType As String )
    ' Returns    : SeReturnCode
    '
    ' '  The se_updateTransaction API function is designed for the end of the first phase of a two-phase
    '   log for the ProcessData. The resulting data structure of the Secure Element is signed and the resulting
    '   signature value is returned. This function can be called arbitrary often during the processing of
    '   the ProcessData until operation has been completed as designated by the ERS.
    '  clientId      - An Identifier for connected Electronic Recording System (ERS).
    '  processdata      The ProcessData to log. Its content and semantic is defined by the application.
    '  processType      A string that describes the structure and interpretation of processdata and
    '                   additionalData as can be seen in Figure 2. If no typing is applied to the
    '                   protocol, this parameter shall be a null string
    ' clientIdLength         length of clientId
    ' processDataLength      number of bytes in processdata
    ' processTypeLength      number of bytes in processtype
    ' logTime                Reference to a 64 bit value where on exit the time value of the signature is
    '                        stored in UNIX time format
    ' serialNumber           Reference to a byte pointer, where on exit a pointer to the buffer containing
    '                        a serialization of the signature key is assigned
    ' serialNumberLength     Reference to an int variable, where on exit the number of bytes in the serialNumber
    '                        is assigned
    ' signatureCounter       Reference to a 32 bit value the value of which is assigned on exit to the
    '                        current signature counter value
    ' signatureValue         Reference to a byte pointer, where on exit a pointer to the buffer containing
    '                        the signature value is assigned
    ' signatureValueLength   Reference to an int variable, where on exit the number of bytes in the
    '                        signatureValue is assigned.
    '---------------------------------------------------------------------------
    Private Structure UpdateTransactionSubResult
        ''' <summary>
        ''' This has the same layout as StartTransactionSubResult without the trailing
        ''' transactionNumber. The field order and widths must match the record filled by
        ''' se_updateTransaction, for the same reasons.
        ''' </summary>
        Public logTime As UInt64
        Public serialNumber As IntPtr
        Public serialNumberLength As Integer
        Public signatureCounter As UInteger
        Public signatureValue As IntPtr
        Public signatureValueLength As Integer
    End Structure

    ''' <summary>
    ''' transactionNumber is passed by value as an unsigned 32-bit value. transactionResult is
    ''' filled in place by the driver.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_updateTransaction", CharSet:=CharSet.Ansi)> _
    Private Function UpdateTransactionSub(ByVal clientId As String, _
                                     ByVal clientIdLength As Integer, _
                                     ByVal transactionNumber As UInteger, _
                                     ByVal processData() As Byte, _
                                     ByVal processDataLength As Integer, _
                                     ByVal processType As String, _
                                     ByVal processTypeLength As Integer, _
                                     ByRef transactionResult As UpdateTransactionSubResult) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : FinishTransaction
    ' Parameters : (ByVal clientId As String, _
    '            :  transactionId as UInt32  _
    '            :  processdata() as Byte,  _
    '            :  processType As String _
    '            :  additionalData as Byte() )
    ' Returns    : SeReturnCode
    '
    '  The se_finishTransaction API function finishes the second phase of a two-phase log which was
    '   started with se_startTransaction. The resulting data structure is signed be the Secure Element and
    '   stored by the TSE. In the case of a single phase log (without processData update) this function
    '   completes the log of the process data in one step.
    '  clientId        - An Identifier for connected Electronic Recording System (ERS).
    '  processdata      The ProcessData to log. Its content and semantic is defined by the application.
    '  processType      A string that describes the structure and interpretation of processdata and
    '                   additionalData as can be seen in Figure 2. If no typing is applied to the
    '                   protocol, this parameter shall be a null string
    '  additionalData   Any byte sequence that contains additional data besides processdata. Its content
    '                   and semantic is defined by the application. If unused, this must be a null
    '                   reference with bufferLength equal 0
    ' clientIdLength         length of clientId
    ' processDataLength      number of bytes in processdata
    ' processTypeLength      number of bytes in processtype
    ' additionalDataLength   number of bytes in additionalData buffer
    '  The se_finishTransaction API function completes the log of a transaction after se_startTransaction
    '  has been called for this transaction. The resulting data structure of the Secure Element is
    '  signed be the Secure Element and stored by the TSE. The se_finishTransaction function can be used
    '  in following cases:
    '       • Complete the two-phase logging of updated processData after a previous call of
    '         startTransaction() and updateTransaction()
    '       • Complete the one phase logging of processData connected to the transaction. (Note: calling
    '         updateTransaction() before finishTransaction() is not required)
    '  The se_startTransactionData completes the log in the TSE. The ERS needs to store the information
    '  for later export for the export function.
    '---------------------------------------------------------------------------
    Private Structure FinishTransactionSubResult
        ''' <summary>
        ''' This has the same layout as UpdateTransactionSubResult. The field order and widths must
        ''' match the record filled by se_finishTransaction.
        ''' </summary>
        Public logTime As UInt64
        Public serialNumber As IntPtr
        Public serialNumberLength As Integer
        Public signatureCounter As UInteger
        Public signatureValue As IntPtr
        Public signatureValueLength As Integer
    End Structure

    ''' <summary>
    ''' This takes the same argument pattern as StartTransactionSub plus transactionNumber. The
    ''' driver fills transactionResult in place.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_finishTransaction", CharSet:=CharSet.Ansi)> _
    Private Function FinishTransactionSub(ByVal clientId As String, _
                                        ByVal clientIdLength As Integer, _
                                        ByVal transactionNumber As UInteger, _
                                        ByVal processData() As Byte, _
                                        ByVal processDataLength As Integer, _
                                        ByVal processType As String, _
                                        ByVal processTypeLength As Integer, _
                                        ByVal additionalData() As Byte, _
                                        ByVal additionalDataLength As Integer, _
                                        ByRef transactionResult As FinishTransactionSubResult) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetOpenTransactions
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getOpenTransactions API function gets an array of open transaction numbers.
    '  transactionNumbers      - Reference to a byte pointer. On exit, the pointer variable
    '                           is assigned to be a pointer to an array of open
    '                            transaction numbers.
    '  transactionNumbersLength - Reference to a 32 bit value. On exit, the value stored in
    '                           the variable is the number of open transaction numbers
    '                           represented in the array. If no memory could be
    '                           allocated to store any open transactions, the pointer passed as
    '                           an argument to transactionNumbers is not changed.
    ''---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getOpenTransactions", CharSet:=CharSet.Ansi)> _
    Private Function GetOpenTransactionsSub(ByRef transactionNumbers As IntPtr, _
                                           ByRef transactionNumbersLength As Integer) As SeReturnCode
    End Function

#End Region

#Region "Export"

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : ExportData
    ' Parameters : (ByVal clientId As String (Nullable), _
    '            : transactionNumber as UInt32 (Nullable) _
    '            : startTransactionNumber As UInt32 (Nullable)_
    '            : endTransactionNumber As UInt32 (Nullable)_
    '            : startDate as Int64 (Nullable)) _
    '            : endDate as Int64 (Nullable) _
    '            : maximumNumberRecords as Integer (Nullable) _
    '            : streamOrFileName as Object (Nullable)) _
    ' Returns    : SeReturnCode
    '
    '  The se_exportData API function exports log objects that were stored during previous calls for a
    '  specific transaction or a range of transaction numbers. If no selection parameter is given, then
    '  all stored log objects can be exported at once.
    '  Export of all log objects stored in the TSE is allowed at once (user must be logged-in as Admin).
    '  Only Admin users are allowed to export data.
    '  The se_exportData API functions export operation for the data logged during transactions is based
    '  on the corresponding TR [1 Section 3.2.2]. This ensures that all necessary data regarding the security
    '  mechanisms and applied cryptographic keys is available in a most vendor independent representation
    '  for a long term verification of transaction related log data. The data to be exported needs to be
    '  selected with the parameters according to the ranges as listed in the API specification.
    '  Each transaction exported is unique and there are no exceptions from export of additional data
    '  from the transactions. We use the definition of transaction from the TR [1 Section 3.2.2] paragraph
    '  111. A transaction as used within the ERS/TSE Interface must begin with the se_startTransaction
    '  and must end with an se_finishTransaction call. The resulting processdata can be typed with a
    '  processType parameter. Only a transaction including with all update and all additional data can
    '  be exported completely. Log data that does not belong to a transaction (anonymous data) can be
    '  exported individually and independently of the transactions. A transaction is never void - each
    '  exported transaction initiates a se_startTransaction log object. If a se_updateTransaction was
    '  done with no processData then this log object is exported. A se_finishTransaction is the final
    '  step of a transaction and obviously required as los object for export.
    '  The TSE has to provide an export function that allows to list all transaction log objects/events/
    '  entries in a sorted manner (descending in time with the most recent transaction log object/event/
    '  entry first) and provides either a single transaction log object/event/entry and/or an ordered
    '  (descending) list of n (number=x) transactions log objects provided starting with a specific log
    '  object/event/entry (startEvent=xxxx) or time stamp within the list. An application/TSE API implementation
    '  can accordingly implement a 'paging through all log objects' function. This allows to step back
    '  one page (x entries) in order to get again the last n entries if any network or application failure
    '  occurred.
    '  clientId           - An Identifier for connected Electronic Recording System (ERS).
    '  transactionNumber  - The 32 bit transaction number of the single transaction that is to be exported
    '  startTransactionNumber - The 32 bit transaction number of the start transaction of the series of
    '                        transactions that is to be exported
    '  endTransactionNumber - The 32 bit transaction number of the end transaction of the series of
    '                         transactions that is to be exported
    '  startDate          - A 64 bit value that provides the start date of the export range given as
    '                       seconds since the 01/01/1970
    '  endData            - A 64 bit value that defines the end date of the export range given as
    '                       seconds since the 01/01/1970
    '  maximumNumberRecords - the maximum number of log objects that are retrieved in the DER encoded
    '                         buffer. If no maximum number is to be given, then this parameter can
    '                         set to 0
    '  streamOrFileName   - Reference to an object where on exit a pointer to the buffer containing
    '                         the exported data is assigned or the filename for the output of the exported data.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_exportData", CharSet:=CharSet.Ansi)> _
    Private Function ExportDataSub(ByVal clientId As String, _
                                ByVal clientIdLength As Integer, _
                                ByVal transactionNumber As UInteger, _
                                ByVal startTransactionNumber As UInteger, _
                                ByVal endTransactionNumber As UInteger, _
                                ByVal startDate As Long, _
                                ByVal endDate As Long, _
                                ByVal maximumNumberRecords As Integer, _
                                ByRef exportedData As IntPtr, _
                                ByRef exportedDataLength As Integer) As SeReturnCode

    End Function

    ''' <summary>
    ''' This takes the same selection arguments as ExportDataSub, but the output goes to fileName
    ''' instead of a returned buffer, so no se_free is involved.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_exportDataToFile", CharSet:=CharSet.Ansi)> _
    Private Function ExportDataToFileSub(ByVal clientId As String, _
                               ByVal clientIdLength As Integer, _
                               ByVal transactionNumber As UInteger, _
                               ByVal startTransactionNumber As UInteger, _
                               ByVal endTransactionNumber As UInteger, _
                               ByVal startDate As Long, _
                               ByVal endDate As Long, _
                               ByVal maximumNumberRecords As Integer, _
                               ByVal fileName As String) As SeReturnCode
    End Function

    ''' <summary>
    ''' This takes the same selection arguments as ExportDataSub. The output target is passed by
    ''' reference as a raw pointer.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_exportDataToStream", CharSet:=CharSet.Ansi)> _
    Private Function ExportDataToStreamSub(ByVal clientId As String, _
                               ByVal clientIdLength As Integer, _
                               ByVal transactionNumber As UInteger, _
                               ByVal startTransactionNumber As UInteger, _
                               ByVal endTransactionNumber As UInteger, _
                               ByVal startDate As Long, _
                               ByVal endDate As Long, _
                               ByVal maximumNumberRecords As Integer, _
                               ByRef stream As IntPtr) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : ExportMoreData
    ' Parameters : (ByVal serialNumberKey() As Byte, _
    '            : maximumNumberRecords as Integer (Nullable), _
    '            : streamOrFileName as Object (Nullable))
    ' Returns    : SeReturnCode
    '
    '  The se_exportMoreData API function extends the se_exportData API function. It allows to export
    '  transaction log entries that are not covered, because of limited storage size. The next successor
    '  signature after the one which was used within se_exportData or se_exportMoreData is detected
    '  and the following rules are applied:
    '  1. Find transaction with the passed signature counter and serial number
    '  2. Find the next successor of this signature within the same transaction. If is available then
    '  export it.
    '  3. If the first found signature is a signature of a se_startTransaction() (counter value of the
    '  operation would be 1 (ZERO +1)), then check if the signature of an se_finishTransaction function
    '  exists. If so, then export it.
    '  4. If there is no transaction in LTS with the signature counter +1 of the previous transaction
    '  all log entries from next following transaction are exported until next se_startTransaction() signature
    '  with signature counter 1 is found.
    '  5. If there is no transaction in LTS, which starts with a signature counter value +1 of the previously
    '  exported signature counter (but larger than the previous signature counter) then all transactions
    '  are exported with those transactions a n signature counter larger than the signature counter value
    '  of the next following transaction and the next following transaction itself - so on until the
    '  end of the list of log entries
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_exportMoreData", CharSet:=CharSet.Ansi)> _
    Private Function ExportMoreDataSub(ByVal serialNumberKey As Byte(), _
                                ByVal serialNumberLength As Integer, _
                                ByVal previousSignatureCounter As UInteger, _
                                ByVal maximumNumberRecords As Integer, _
                                ByRef exportedData As IntPtr, _
                                ByRef exportedDataLength As Integer) As SeReturnCode

    End Function

    ''' <summary>
    ''' This takes the same arguments as ExportMoreDataSub, but the output goes to fileName, so
    ''' there is no buffer to free.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_exportMoreDataToFile", CharSet:=CharSet.Ansi)> _
    Private Function ExportMoreDataToFileSub(ByVal serialNumberKey As Byte(), _
                                ByVal serialNumberLength As Integer, _
                                ByVal previousSignatureCounter As UInteger, _
                                ByVal maximumNumberRecords As Integer, _
                                ByVal fileName As String) As SeReturnCode
    End Function

    ''' <summary>
    ''' This takes the same arguments as ExportMoreDataSub. The output target is passed by reference
    ''' as a raw pointer.
    ''' </summary>
    <DllImport("se-api-c.dll", EntryPoint:="se_exportMoreDataToStream", CharSet:=CharSet.Ansi)> _
    Private Function ExportMoreDataToStreamSub(ByVal serialNumberKey As Byte(), _
                           ByVal serialNumberLength As Integer, _
                           ByVal previousSignatureCounter As UInteger, _
                           ByVal maximumNumberRecords As Integer, _
                           ByRef stream As IntPtr) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : DeleteStoredDataUpTo
    ' Parameters : (ByVal serialNumberKey() As Byte, _
    '            : serialNumberLength as Integer, _
    '            : signatureCounter As UInt32)
    ' Returns    : SeReturnCode
    '
    '  The se_deleteStoredDataUpTo API function can be used to export data that has been exported with
    '  se_exportData without loosing data. It deletes transaction data up to the given signature counter
    '  for the given signature key if they were successfully exported. The serial number is given as
    '  parameter to the API function.
    '  Only Admin users or Time Admin users are allowed delete data from the TSE
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_deleteStoredDataUpTo", CharSet:=CharSet.Ansi)> _
    Private Function DeleteStoredDataUpToSub(ByVal serialNumberKey As Byte(), _
                                ByVal serialNumberLength As Integer, _
                                ByVal signatureCounter As UInteger) As SeReturnCode
    End Function
    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : ExportCertificates
    ' Parameters : (certificateLength As Integer )
    ' Returns    : SeReturnCode
    '
    '  certificateLength   - The number of bytes written to the buffer, where the pointer on exit is
    '                        assigned to point to. 
    '  The se_exportCertificates API function is used to export the certificate concatenation
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_exportCertificates", CharSet:=CharSet.Ansi)> _
    Private Function ExportCertificatesSub(ByRef certificates As IntPtr, _
                                        ByRef certificatesLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetCertificateExpirationDate
    ' Parameters : (ByVal serialNumberKey() As Byte, _
    '            : serialNumberLength as Integer _
    '            : expirationDate As Int64) _
    ' Returns    : SeReturnCode
    '
    '  The se_getCertificateExpirationDate API function returns the expiration date of the public key
    '  represented by its serialization serialNumberKey. The date is returned as a UNIX time value in
    '  seconds, which is equal to number of seconds from 1970 
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getCertificateExpirationDate", CharSet:=CharSet.Ansi)> _
    Private Function GetCertificateExpirationDateSub(ByVal serialNumberKey() As Byte, _
                                                    ByVal serialNumberLength As Integer, _
                                                    ByRef expirationDate As Long) _
                                        As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetERSMappings
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getERSMappings API function is used to export the cryptographic material this
    '  cryptographic material is necessary for creation of certificates for the signing server.
    '  The ERS/Client Maintenance process is controlled by the ERS / Client which sends the certificate
    '  to the certificate server to obtain certificates for the client identifiers at regular intervals.
    '  Client maintenance includes also mechanisms for updating, renewing and revoking certificates.
    '  The signing server DNP uses information provided in the registration request message it receives
    '  from the TSE Client, to sign X.509 certificates for the ERSs. The signing server implements functionality
    '  to build unique identifiable serial numbers (SN), which are incorporated in the certificates within
    '  the serialNumber field of the X.509 enhanced certificate.
    '  The created certificates are of format type Version 3.
    '  mappingData Reference to a byte pointer. On exit, the pointer variable is assigned
    '  to be a pointer to the buffer containing the data
    '              mappingDataLength Reference to an int variable. On exit, the value stored in the variable is the
    '  number of bytes in the data
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getERSMappings", CharSet:=CharSet.Ansi)> _
    Private Function GetERSMappingsSub(ByRef mappingData As IntPtr, ByRef mappingDataLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : ReadLogMessage
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_readLogMessage API function returns an ASN.1 encoded log message. log messages are
    '  created in case of error situations in the implementation of the se_api. The function removes
    '  log message from the internal buffers.
    '  logMessage          Reference to a byte pointer. On exit, the pointer variable
    '                      is assigned to be a pointer to the buffer containing
    '                      the log message
    '  logMessageLength    Reference to an int variable. On exit, the value stored
    '                      in the variable is the number of bytes in the log message
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_readLogMessage", CharSet:=CharSet.Ansi)> _
    Private Function ReadLogMessageSub(ByRef logMessage As IntPtr, ByRef logMessageLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : exportSerialNumbers
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    ' The se_exportSerialNumbers API function returns a list of all serial numbers whose keys are
    '  stored within the Secure Element in DER-encoded ASN.1 format. The caller is responsible to deallocate
    '  the returned data buffer. The order of the returned list is unspecified.
    ' serialNumberList    Reference to a byte pointer. On exit, the pointer variable is assigned to be a pointer to the buffer containing the data
    ' serialNumberListLength   Reference to an int variable. On exit, the value stored in the variable is the number of bytes in the data
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_exportSerialNumbers", CharSet:=CharSet.Ansi)> _
    Private Function ExportSerialNumbersSub(ByRef serialNumbers As IntPtr, _
                                            ByRef serialNumbersLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : getMaxNumberOfClients
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getMaxNumberOfClients API function returns by modifying the argument passed as pointer
    '  maxNumberClients the value of the maximum number of Electronic Recording System (ERS) clients
    '  that can be managed in the TSE. The function sets the status flag in the key information registry
    '  to GET.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getMaxNumberOfClients", CharSet:=CharSet.Ansi)> _
    Private Function GetMaxNumberOfClientsSub(ByRef maxNumberClients As UInteger) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetCurrentNumberOfClients
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getCurrentNumberOfClients API function returns by modifying the argument passed as pointer
    '  currentNumberOfActiveClients the value of the the current number of Electronic Recording Systems
    '  clients managed in the TSE. 
    '  The number of ERS which are present and managed in the TSE are returned even in
    '  the Deactivated state. In case of counting the number N of clients in the DISABLED state additionally
    '  N PUK access patterns form the maximum number or Maximum number of PUK attempts add to the current
    '  number of ERS.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getCurrentNumberOfClients", CharSet:=CharSet.Ansi)> _
    Private Function GetCurrentNumberOfClientsSub(ByRef currentNumberClients As UInteger) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetMaxNumberOfTransactions
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getMaxNumberOfTransactions API function returns by modifying the argument passed as pointer
    '  maxNumberTransactions the value of the maximum number of transactions that can be managed in the
    '  TSE taking also into consideration the number of Electronic Recording System (ERS) clients. If new
    '  clients are added within the state Deactivated, then the number of transactions will decrease.
    '  If new clients are be added in the state Active, then the number of transactions will not decrease.
    '  In the following table several modes of operation are described. The amount of the free storage
    '  for transaction can be used as storage for transactions or ERS/Client entries. Example of parameters:
    '   a. Storage Size of TSE (Secure Element and LTS): x1
    '   b. Storage capacity of the TSE for transactions and clients: x2
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getMaxNumberOfTransactions", CharSet:=CharSet.Ansi)> _
    Private Function GetMaxNumberOfTransactionsSub(ByRef maxNumberTransactions As UInteger) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetCurrentNumberOfTransactions
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getCurrentNumberOfTransactions API function returns by modifying the argument passed as pointer
    '  currentNumberOfActiveTransactions the value of the the current number of transactions managed in
    '  the TSE. Also here the amount of the free storage for transaction can be used for Electronic Recording
    '  System (ERS) clients or transactions.
    '  In the following table several modes of operation are described. The amount of the free storage
    '  for transaction can be used as storage for transactions or ERS/Client entries. Example of parameters:
    '   a. Storage Size of TSE (Secure Element and LTS): x1
    '   b. Storage capacity of the TSE for transactions and clients: x2
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getCurrentNumberOfTransactions", CharSet:=CharSet.Ansi)> _
    Private Function GetCurrentNumberOfTransactionsSub(ByRef currentNumberTransactions As UInteger) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetTransactionCounter
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getTransactionCounter API function returns by modifying the argument passed as pointer
    '  The se_getTransactionCounter API function returns by modifying the argument passed as
    '  pointersignatureCounter the value of the transaction numbers.
    '  The transaction counter provides an unique 32 bit sequential number which is incremented with
    '  the usage of the se_startTransaction() function. The transaction number can be queried with se_getTransactionCounter
    '  and avoids the open of a circular log module of transaction entries in the LTS while supporting
    '  a dedicated unique identifier device of a transaction entry for the ERS/Client (with the unique
    '  clientId). This simplifies handling of transaction log entries and operation errors. Additionally
    '  even a start of a transaction if it is not completed with a finishTransaction can be identified because
    '  the transaction number on the ERS is not synchronuous with the transaction number value.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getTransactionCounter", CharSet:=CharSet.Ansi)> _
    Private Function GetTransactionCounterSub(ByRef transactionCounter As UInteger) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetTotalLogMemory
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_totalLogMemory API function returns by modifying the argument passed as pointer
    '  sizeOfMemory the value of the total amount of memory available for log information.
    '  If bytes.len^2^64 then 18 446 744 073 709 551 615 bytes are sufficient enough beyond the present
    '  and future technology array size values.
    '  When the free memory size approaches 0 the state changes to Deactivated. New clients are not allowed
    '  to be added after the deactivated state and are rejected with a [error-too many-clients] or possibly
    '  transactions also.
    '  The se_getTotalLogMemory() API function denotes the total storage amount that is available for
    '  free use if an empty LTS (with the exception of certificates of S’c), initialization and disable
    '  operation signatures of S‘c) is completed. If the TSE was debilitated to Health Status Level that
    '  indicates that the LTS should be replaced or highest log level failure, then the Secure Element
    '  has either open fatal errors or serious errors.
    '  If the LTS is full Secure Element should be changed and a new Secure Element has to be initialized.
    '  Attempts to start new transactions must fail with returning the error [error-memory-full] from
    '  startTransaction().
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getTotalLogMemory", CharSet:=CharSet.Ansi)> _
    Private Function GetTotalLogMemorySub(ByRef sizeOfMemory As ULong) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetAvailableLogMemory
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getAvailableLogMemory API function returns by modifying the argument passed as pointer
    '  freeMemory the value of the total amount of memory available for new transaction information entries. Also here If bytes.len^2^64 then 18 446 744 073 709 551 615 bytes are sufficient
    '  enough beyond the present and future technology array size values.
    ' sizeOfMemory Reference to a 64 bit value into which the required free size is written.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getAvailableLogMemory", CharSet:=CharSet.Ansi)> _
    Private Function GetAvailableLogMemorySub(ByRef sizeOfMemory As ULong) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetSignatureCounter
    ' Parameters : (ByVal serialNumberKey() As Byte, _
    '            : serialNumberLength as Integer _
    '            : signatureCounter As UInt32) _
    ' Returns    : SeReturnCode
    '
    '  The se_getSignatureCounter API function returns by modifying the argument passed as pointer
    '  signatureCounter the value of the signature counter value of the signature key serialNumberKey.
    '   serialNumberKey The serialization (DER encoding) of an ASN.1 object identifying the
    '         corresponding signature key.
    '  serialNumberKeyLength length of serialNumberKey parameter
    '  signatureCounter Reference to a 32 bit value where the current signature counter value is written to.
    '  The se_getSignatureCounter API function is made available for testing purposes. The signature counter
    ' can be unsychronuously to the logged signature counter. The logged signatures with an increasing
    ' signature increase the signature counter. The signature counter is increased before the signature
    ' is generated. The current signature counter value can be queried with the se_getSignatureCounter
    ' command. If all possible logged signatures have been created then the function se_getSignatureCounter()
    ' returns the value 0 “ZERO” as pointer to signatureCounter. The se_getSignatureCounter API function
    ' can be used by the Disable or Deactivate managing logic for keeping track of the expected end of
    ' life of the system security elements or for detection of used period to be reported on device returns
    ' / service logistics / service cycles.
    ' This API function returns the value which is not yet used for this signature depending on the last
    ' generated signature counter value by the signing component by the TSE of a signature key S_‘s’L*I_‘c’H*V*
    ' that can be queried with se_getSignatureCounter API function.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getSignatureCounter", CharSet:=CharSet.Ansi)> _
    Private Function GetSignatureCounterSub(ByVal serialNumberKey As Byte(), _
                                            ByVal serialNumberLength As Integer, _
                                            ByRef signatureCounter As UInteger) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetSupportedTransactionUpdateVariants
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getSupportedTransactionUpdateVariants API function returns by modifying the argument passed
    '  as pointer supportedUpdateVariants the value of the supported transaction update variants of the
    '  TSE. This function is designed to detect the support of the accepted variant.
    '  The se_getSupportedTransactionUpdateVariants function must be called to receive a description
    '  of the document support of the update variants processdata and additional data transactions of the
    '  TSE.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getSupportedTransactionUpdateVariants", CharSet:=CharSet.Ansi)> _
    Private Function GetSupportedTransactionUpdateVariantsSub(ByRef supportedUpdateVariants As SeUpdateVariants) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetTimeSyncVariant
    ' Parameters : none
    ' Returns    : SeReturnCode
    ' supportedSyncVariant     - Reference to an enumeration of type SeSyncVariants, where
    '                           on exit the supported synchronization time variant supported
    '                           by the current implementation is assigned. Possible values
    '                           are:
    '                               noInput - no input supportedsyncVariant (supportsTimeUpdate = false): in case or variant 2, operations will follow
    '                               utcTime - time variant (supportsTimeUpdate = true): UTC Coordinated Universal Time format (UTCTime [ISO/IEC 8824-1: 2008]) in the format YYMMDDhhmmssZ
    '                               generalizedTime - time variant (supportsTimeUpdate = true): ISO 8601 generalized time (GeneralizedTime [ISO/IEC 8824-1: 2008]): Must be in the format YYYYMMDDHHmmss.fffZ
    '                               unixTime - time variant (supportsTimeUpdate = true): UNIX time indicating the seconds passed since 1970
    '  The se_getTimeSyncVariant API function provides the query of the time update variant required for
    '  this SE API implementation supports. Because of different certification procedures it is possible
    '  that the sync variant might change if the certification is successfully completed.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getTimeSyncVariant", CharSet:=CharSet.Ansi)> _
    Private Function GetTimeSyncVariantSub(ByRef supportedSyncVariant As SeSyncVariants) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : getSignatureAlgorithm
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  signatureAlgoritham - Reference to a byte pointer. On exit, the pointer variable is assigned to
    '                        be a pointer to the buffer containing the Object Identifier (OID) describing
    '                        the supported signature algorithm.
    '  signatureAlgorithamLength - Reference to an int variable. On exit, the value stored in the variable
    '                              is the number of bytes in the OID.
    '  The se_getSignatureAlgorithm API function provides the access to the DER encoded ASN.1 Object Identifier
    '  (OID) of the signature algorithm supported by the implementation. Possible values are e.g. ecdsaplain-
    '  SHA256 with OID 0.4.0.127.0.7.1.1.4.1.3 or ecdsa-SHA256 with OID 1.2.840.10045.4.3.2.
    '  Additional signature algorithms can be supported, so that a TSE can provide enhanced algorithms
    '  and implementations or new algorithms in a new TSE generation compatible with the SE API without
    '  any API update
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getSignatureAlgorithm", CharSet:=CharSet.Ansi)> _
    Private Function GetSignatureAlgorithmSub(ByRef signatureAlgorithm As IntPtr, ByRef signatureAlgorithmLength As Integer) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetTimeSyncInterval
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getTimeSyncInterval API function provides the information of the Secure Elements entailed
    '  Time synchronization interval. This interval needs to be respected by the ERS/Client.
    '  Time drift is different within different environments and relieing on different Secure Elements.
    '  In order to prevent misuse of this fact the ERS/Client should get the interval. The ERS/Client
    '  shall implement a time synchronization scenario which is agreed with its Trusted Service Centre
    ' (TSC) with an upper time out which is less than the timeSyncInterval to be retrieved from the Secure
    '  Element. In case of uncertainty the ERS/Client will take the minimum value from the Secure Element
    '  and the TSC.
    ' 'interval' Reference to a 32 bit value where the time synchronization interval will be written to
    '  it.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getTimeSyncInterval", CharSet:=CharSet.Ansi)> _
    Private Function GetTimeSyncIntervalSub(ByRef timeSyncInterval As UInteger) As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : DeleteStoredData
    ' Parameters : none
    ' returns    : SeReturnCode
    ' DeleteStoredData API function can be used to export data that has been exported with
    '  se_exportData without loosing data. It deletes transaction data up to the given signature counter
    '  for the given signature key if they were successfully exported. The serial number is given as
    '  parameter to the API function.
    '  The se_deleteStoredData API function can be used to destroy log data (transactions, clients) that
    '  (will be) exported with se_exportData without loosing data. That operation must be denied if not
    '  all data has been exported in order to avoid data loss. A successful delete operation represents
    '  the proof that the LTS is emptied - all data that were already exported. Only admin-users or time
    '  admin users are allowed to delete data from TSE before the Disable status is achieved
    '  Only Admin users or Time Admin users are allowed delete data from the TSE
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_deleteStoredData", CharSet:=CharSet.Ansi)> _
    Public Function DeleteStoredData() As SeReturnCode
    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : AuthenticateUser
    ' Parameters : (
    '            :  Userid As String
    '            :  Pin() as Byte
    '            :  authenticationResult as SeAuthenticationResult
    '            :  remainingRetries as Int16)
    ' Returns    : SeReturnCode
    '
    '  The se_authenticateUser API function authenticates the user by the given pin. This PIN must be
    '  the currently active PIN (either default PIN of User‘s assigned initial PIN). A successful authentication
    '  is necessary for accessing user specific private keys which are associated with the particular User.
    '  Note: Since Version 1.2.4 of the TR the authentication of the user is now also without log entry.
    '  This is required because of the corresponding log entries for the failed authentication attempts.
    '  userId                        - Defines which User is addressed ('Admin', 'Time Admin' or
    '                                  one of the retrieved user IDs using the se_exportUserIDs)
    '  pin                           - The PIN value
    '  pinLength                     - Length of pin
    '  authenticationResult          Reference to an SeAuthenticationResult variable, where
    '                                on exit one the following value is assigned:
    '        authenticationOk             Authentication successful
    '        authenticationFailed         Authentication failed
    '        authenticationPinIsBlocked   PIN has been blocked, authentication not possible
    '        authenticationUnknownUserId  User not known
    '        authenticationError          Error on authentication, e.g. remaining PIN tries exhausted.
    '  remainingRetries              Reference to a 16 bit value, where the remaining number
    '                                of retries is assigned. If the userId is set to 'Admin' or
    '                                'Time Admin', the value represents the remaining number of
    '                                retries for the corresponding PIN of the given user before it
    '                                is blocked. If no value is returned, then the number was not
    '                                read. If the userId is set to any other user, then this value
    '                                is always set to zero and the implementation may not return
    '                                a meaningful value.
    '---------------------------------------------------------------------------

    <DllImport("se-api-c.dll", EntryPoint:="se_authenticateUser", CharSet:=CharSet.Ansi)> _
    Private Function AuthenticateUserSub(ByVal userId As String, _
                                         ByVal userIdLength As Integer, _
                                         ByVal pin() As Byte, _
                                         ByVal pinLength As Integer, _
                                         ByRef authenticationResult As SeAuthenticationResult, _
                                         ByRef remainingRetries As Short) As SeReturnCode

    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : LogOut
    ' Parameters : (
    '            :  userId As String
    '            :  userIdLength As Integer)
    ' Returns    : SeReturnCode
    '
    '  The se_logOut API function logs out the given user.
    '  userId                        - Defines which User is logged out
    '  userIdLength                  - Length of userId
    '---------------------------------------------------------------------------

    <DllImport("se-api-c.dll", EntryPoint:="se_logOut", CharSet:=CharSet.Ansi)> _
    Private Function LogOutSub(ByVal userId As String, _
                               ByVal userIdLength As Integer) As SeReturnCode

    End Function


    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : UnblockUser
    ' Parameters : (
    '            :  Userid As String
    '            :  puk() as Byte
    '            :  pukLength as Integer
    '            :  newPin as Byte()
    '            :  newPinLength as Integer
    '            :  unblockResult as SeUnblockResult
    ' Returns    : SeReturnCode
    '
    '    The se_unblockUser API function unblocks the user‘s initial PIN by the given PUK. After successful
    '    unblocking of the user‘s initial PIN, the user can authenticate to the TSE with this PIN.
    '  userId            - Defines which User‘s usage PIN is being unblocked (either ‘Admin’, ‘Time-
    '                      Admin’ or one of the retrieved user IDs using the se_exportUserIDs)
    '  puk               - Contains the PUK value and is used to overwrite the current user‘s initial PIN
    '                      in the Secure Element.
    '  pukLength         Length of puk parameter
    '  newPin            - the value of the new PIN
    '  newPinLength      Length of newPin parameter
    '  unblockResul      Reference to an SeUnblockResult variable, where on exit one the
    '                    following value is assigned:
    '   unblockOk             Unblocking successful
    '   unblockFailed         Unblocking failed
    '   unblockPinIsBlocked   PUK has been blocked, unblocking not possible.
    '   unblockUnknownUserId  User not known
    '   unblockError          Error on unblocking, e.g. remaining PUK tries exhausted.
    '---------------------------------------------------------------------------

    <DllImport("se-api-c.dll", EntryPoint:="se_unblockUser", CharSet:=CharSet.Ansi)> _
    Private Function UnblockUserSub(ByVal userId As String, _
                                   ByVal userIdLength As Integer, _
                                   ByVal puk() As Byte, _
                                   ByVal pukLength As Integer, _
                                   ByVal newPin() As Byte, _
                                   ByVal newPinLength As Integer, _
                                   ByRef unblockResult As SeUnblockResult) As SeReturnCode

    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : GetWearIndicator
    ' Parameters : none
    ' Returns    : SeReturnCode
    '
    '  The se_getWearIndicator API function provides access to an indicator that gives the device manufacturer 
    '  hints on how to do the “end-of-life” device maintenance.The se_getWearIndicator API function gives 
    '  the indicator as a 32 Bit Value - This value is stored within the TSE in the Secure Element and 
    '  cannot be overwritten. Therefore it can be used for justification of warranty issues by end users. 
    '  However the precise value is determined during production and therefore not read by the SE API. 
    '  The relation between the individual wear indicator of a Secure Element (returned by getWearIndicator())
    '  and the production process providing means to estimate the remaining lifetime of the Secure Element
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_getWearIndicator", CharSet:=CharSet.Ansi)> _
    Private Function GetWearIndicatorSub(ByRef wearIndicator As UInteger) As SeReturnCode

    End Function

    ' ----- [Public Method] ---------------------------------------------------------
    '
    ' Function   : exportPublicKey
    ' Parameters : (
    '            : serialNumberKey () Byte
    '            : serialNumberKeyLength Integer
    '            : publicKey as Byte())
    ' Returns    : SeReturnCode
    '
    '  The se_exportPublicKey API function exports public key and the corresponding removes the corresponding
    '  private key in the Secure Element. It is used for testing purposes only. The TSE is a a Cryptographic
    '  Smart-Card Token (CSCT) which means that cannot export any private key material. The Certification
    '  process for TSEs shall check that the TSE Private Keys for the creation of the signatures for S‘c
    '  is not exportable from the TSE.
    '  serialNumberKey - The serialization of the signature key, whose public key information will be exported.
    '  serialNumberKeyLength - Length of serialNumberKey parameter
    '  exportedPublicKey         - Reference to a byte pointer. On exit, the pointer variable is assigned
    '                              to be a pointer to the buffer containing DER-encoded ASN.1
    '                              SubjectPublicKeyInfo object [IETF RFC 3280 2002] of the public
    '                              key associated with the serialization. If a public key is exported,
    '                              then the following requirement must be fullfiled.
    '                              “There shall be no generation of the outputs or the results that
    ' Contain or reveal anything on the algorithm input like random, counter or authentication investigation
    ' data. 
    '  exportedPublicKeyLength   - Reference to an int variable. On exit, the value stored in the variable
    '                              is the number of bytes in the public key.
    '---------------------------------------------------------------------------
    <DllImport("se-api-c.dll", EntryPoint:="se_exportPublicKey", CharSet:=CharSet.Ansi)> _
    Private Function ExportPublicKeySub(ByVal serialNumberKey() As Byte, _
                                        ByVal serialNumberLength As Integer, _
                                        ByRef exportedPublicKey As IntPtr, _
                                        ByRef exportedPublicKeyLength As Integer) As SeReturnCode

    End Function
#End Region

#Region "Marshalling"
    Private Function PtrToIntegerArray(ByVal srcPtr As IntPtr, ByVal srcLength As Integer, Optional ByVal srcOffset As Integer = 0) As Integer()
        ' For srcLength = 0 this declares result(-1), which is an empty array. Callers get a
        ' zero-length array, never Nothing.
        Dim result(srcLength - 1) As Integer
        ' Copying is skipped when srcLength is 0. A null pointer paired with a zero length
        ' therefore produces an empty array instead of a Marshal.Copy failure.
        If srcLength > 0 Then Marshal.Copy(srcPtr, result, srcOffset, srcLength)
        Return result
    End Function

    Private Function PtrToIntegerArrayAndFree(ByVal srcPtr As IntPtr, ByVal srcLength As Integer, Optional ByVal srcOffset As Integer = 0) As Integer()
        Dim result = PtrToIntegerArray(srcPtr, srcLength, srcOffset)
        ' The copy must finish before Free. After se_free the pointer must not be read again, and
        ' each driver buffer must pass through exactly one *AndFree call, or it is either leaked
        ' or released twice.
        Free(srcPtr)
        Return result
    End Function

    Private Function PtrToByteArray(ByVal srcPtr As IntPtr, ByVal srcLength As Integer, Optional ByVal srcOffset As Integer = 0) As Byte()
        ' For srcLength = 0 this declares result(-1), an empty array. Together with the guarded
        ' copy below, a zero-length result never touches srcPtr.
        Dim result(srcLength - 1) As Byte
        ' Marshal.Copy into a Byte array copies srcLength bytes, one per element.
        If srcLength > 0 Then Marshal.Copy(srcPtr, result, srcOffset, srcLength)
        Return result
    End Function

    Private Function PtrToByteArrayAndFree(ByVal srcPtr As IntPtr, ByVal srcLength As Integer, Optional ByVal srcOffset As Integer = 0) As Byte()
        Dim result = PtrToByteArray(srcPtr, srcLength, srcOffset)
        ' This follows the same order as PtrToIntegerArrayAndFree: copy into a managed array
        ' first, then release the driver buffer exactly once.
        Free(srcPtr)
        Return result
    End Function

    Private Function PtrToStringAnsiAndFree(ByVal srcPtr As IntPtr, ByVal srcLength As Integer) As String
        ' This reads exactly srcLength bytes instead of stopping at a null byte. The driver's
        ' reported length, not a terminator, bounds the string.
        Dim result = Marshal.PtrToStringAnsi(srcPtr, srcLength)
        ' The string is fully built in managed memory before the driver buffer is released, so the
        ' result stays valid after Free.
        Free(srcPtr)
        Return result
    End Function
#End Region

#Region "Get Functions(TSE Information)"
    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetApiVersionString()
        ' Marshal.PtrToStringAnsi returns Nothing for a null pointer, so unlike GetFirmwareId this
        ' can return Nothing. There is no As clause, so the result is typed Object.
        Return Marshal.PtrToStringAnsi(GetApiVersionStringSub())
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetApiVersion() As Byte()
        Dim length As Integer
        ' length is filled by the driver through ByRef. If the driver leaves it untouched it stays
        ' 0, and the result is an empty array.
        Dim srcPtr = GetApiVersionSub(length)
        Return PtrToByteArray(srcPtr, length)
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetImplementationVersionString()
        Return Marshal.PtrToStringAnsi(GetImplementationVersionStringSub())
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetImplementationVersion() As Byte()
        Dim length As Integer
        ' length is written by the driver, and a value of 0 yields an empty array with no read
        ' from srcPtr.
        Dim srcPtr = GetImplementationVersionSub(length)
        Return PtrToByteArray(srcPtr, length)
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetUniqueId() As Byte()
        Dim length As Integer
        ' length is written by the driver, and a value of 0 yields an empty array with no read
        ' from srcPtr.
        Dim srcPtr = GetUniqueIdSub(length)
        Return PtrToByteArray(srcPtr, length)
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetCertificationIdReturn
        ''' <summary>
        ''' certificationId is String.Empty on failure, never Nothing.
        ''' </summary>
        Dim ReturnCode As SeReturnCode
        Dim certificationId As String
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetCertificationId()
        ' There is no As clause, so the structure is returned boxed as Object, and callers must
        ' cast it to GetCertificationIdReturn.
        Dim result As GetCertificationIdReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        result.ReturnCode = GetCertificationIdSub(srcPtr, length)

        ' srcPtr is read and freed only on ExecutionOk. On any other code, certificationId is
        ' String.Empty, never Nothing.
        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.certificationId = PtrToStringAnsiAndFree(srcPtr, length)
        Else
            result.certificationId = String.Empty
        End If

        Return result
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetFirmwareId()
        Dim result As IntPtr = GetFirmwareIdSub()
        ' Marshal.PtrToStringAnsi returns Nothing for a null pointer. This check turns a null
        ' pointer into String.Empty instead.
        If IntPtr.Zero = result Then
            Return String.Empty
        Else
            Return Marshal.PtrToStringAnsi(result)
        End If
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetLifeCycleStateReturn
        ''' <summary>
        ''' lcs is lcsUnknown whenever ReturnCode is not ExecutionOk.
        ''' </summary>
        Dim ReturnCode As SeReturnCode
        Dim lcs As SeLCS
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetLifeCycleState() As GetLifeCycleStateReturn
        Dim result As GetLifeCycleStateReturn

        ' The driver writes lcs directly into the result field through ByRef.
        result.ReturnCode = GetLifeCycleStateSub(result.lcs)

        If result.ReturnCode <> SeReturnCode.ExecutionOk Then
            ' lcsUnknown is forced on failure so that a partly written value does not escape.
            ' lcsUnknown is also 0, so callers must still check ReturnCode to tell a failed read
            ' from a device that reports lcsUnknown.
            result.lcs = SeLCS.lcsUnknown
        End If

        Return result
    End Function
#End Region

#Region "Intialization"
    ' ----- [Function] ---------------------------------------------------------
    '
    Function Open(Optional ByVal configFileName As String = Nothing) As SeReturnCode
        ' Nothing is turned into "" so that configFileName.Length cannot throw. An omitted name is
        ' passed as an empty string with length 0.
        configFileName = If(configFileName, "")
        ' The length passed is the .NET character count. With CharSet.Ansi it equals the number of
        ' marshalled bytes only while every character maps to a single ANSI byte. The same holds
        ' for every string and length pair passed to the driver in this module.
        Return OpenSub(configFileName, configFileName.Length)
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetPinStatusReturn
        ''' <summary>
        ''' pinState is stateInitialized (0) whenever ReturnCode is not ExecutionOk.
        ''' </summary>
        Dim ReturnCode As SeReturnCode
        Dim pinState As SePinStateFlags
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetPinStatus() As GetPinStatusReturn
        Dim result As GetPinStatusReturn

        result.ReturnCode = GetPinStatusSub(result.pinState)

        If result.ReturnCode <> SeReturnCode.ExecutionOk Then
            ' stateInitialized is 0, meaning no transport-state bit is set. On failure pinState
            ' therefore reads as "no PIN or PUK still in transport state", and it cannot be told
            ' apart from a real result without checking ReturnCode.
            result.pinState = SePinStateFlags.stateInitialized
        End If

        Return result
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function InitializePinValues(ByVal adminPin() As Byte, ByVal adminPuk() As Byte, ByVal timeAdminPin() As Byte, ByVal timeAdminPuk() As Byte) As SeReturnCode
        ' All four arrays are required. Nothing in any of them throws at its Length before the
        ' driver is called. Each length sent is that array's own byte count.
        Return InitializePinValuesSub(adminPin, adminPin.Length, adminPuk, adminPuk.Length, timeAdminPin, timeAdminPin.Length, timeAdminPuk, timeAdminPuk.Length)
    End Function

#End Region

#Region "Registration"
    ' ----- [Function] ---------------------------------------------------------
    '
    Function MapERStoKey(ByVal clientId As String, ByVal serialNumberKey() As Byte) As SeReturnCode
        ' Neither argument may be Nothing, because both Length values are read before the call.
        Return MapERStoKeySub(clientId, clientId.Length, serialNumberKey, serialNumberKey.Length)
    End Function

    ' ----- [Class]---------------------------------------------------------
    '
    Structure StartTransactionReturn
        ''' <summary>
        ''' serialNumber and signatureValue are managed copies owned by the caller. The driver
        ''' buffers they came from are already freed when this is returned.
        ''' </summary>
        Dim ReturnCode As SeReturnCode
        Dim logTime As UInt64
        Dim serialNumber As Byte()
        Dim signatureCounter As UInteger
        Dim signatureValue As Byte()
        Dim transactionNumber As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function StartTransaction(ByVal clientId As String, _
                         Optional ByVal processData() As Byte = Nothing, _
                         Optional ByVal processType As String = Nothing, _
                         Optional ByVal additionalData() As Byte = Nothing) As StartTransactionReturn
        ' The optional inputs become an empty array or "" so that each Length below reads 0
        ' instead of throwing. clientId has no default and must not be Nothing.
        processData = If(processData, New Byte() {})
        processType = If(processType, "")
        additionalData = If(additionalData, New Byte() {})

        Dim transactionResult As StartTransactionSubResult
        Dim result As StartTransactionReturn
        result.ReturnCode = StartTransactionSub(clientId, clientId.Length, processData, processData.Length, processType, processType.Length, additionalData, additionalData.Length, transactionResult)
        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.logTime = transactionResult.logTime
            ' serialNumber and signatureValue are two separate driver buffers. Each is copied and
            ' freed once here. The scalar fields are plain copies from the result record and need
            ' no release.
            result.serialNumber = PtrToByteArrayAndFree(transactionResult.serialNumber, transactionResult.serialNumberLength)
            result.signatureCounter = transactionResult.signatureCounter
            result.signatureValue = PtrToByteArrayAndFree(transactionResult.signatureValue, transactionResult.signatureValueLength)
            result.transactionNumber = transactionResult.transactionNumber
        Else
            ' On failure, Nothing assigned to a numeric field is 0, so logTime, signatureCounter
            ' and transactionNumber all read 0. serialNumber and signatureValue become empty
            ' arrays, so callers never receive Nothing for them. Test ReturnCode, not the 0
            ' values, to detect failure.
            result.logTime = Nothing
            result.serialNumber = New Byte() {}
            result.signatureCounter = Nothing
            result.signatureValue = New Byte() {}
            result.transactionNumber = Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' The byte arrays are managed copies, empty on failure. The driver buffers have already been
    ''' released.
    ''' </summary>
    Structure UpdateTransactionReturn
        Dim ReturnCode As SeReturnCode
        Dim logTime As UInt64
        Dim serialNumber As Byte()
        Dim signatureCounter As UInteger
        Dim signatureValue As Byte()
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function UpdateTransaction(ByVal clientId As String, _
                                ByVal transactionNumber As UInteger, _
                                ByVal processData() As Byte, _
                                Optional ByVal processType As String = Nothing) As UpdateTransactionReturn

        ' Only processType is defaulted. processData and clientId must not be Nothing, because
        ' their Length is read when building the call.
        processType = If(processType, "")
        Dim transactionResult As UpdateTransactionSubResult
        Dim result As UpdateTransactionReturn
        result.ReturnCode = UpdateTransactionSub(clientId, clientId.Length, transactionNumber, processData, processData.Length, processType, processType.Length, transactionResult)
        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.logTime = transactionResult.logTime
            ' serialNumber and signatureValue are freed independently. Each is read with its own
            ' length field from the same result record.
            result.serialNumber = PtrToByteArrayAndFree(transactionResult.serialNumber, transactionResult.serialNumberLength)
            result.signatureCounter = transactionResult.signatureCounter
            result.signatureValue = PtrToByteArrayAndFree(transactionResult.signatureValue, transactionResult.signatureValueLength)
        Else
            ' On failure, logTime and signatureCounter read 0 and both byte arrays are empty,
            ' never Nothing.
            result.logTime = Nothing
            result.serialNumber = New Byte() {}
            result.signatureCounter = Nothing
            result.signatureValue = New Byte() {}
        End If

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure FinishTransactionReturn
        ''' <summary>
        ''' The byte arrays are managed copies, empty on failure. The driver buffers have already
        ''' been released.
        ''' </summary>
        Dim ReturnCode As SeReturnCode
        Dim logTime As UInt64
        Dim serialNumber As Byte()
        Dim signatureCounter As UInteger
        Dim signatureValue As Byte()
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function FinishTransaction(ByVal clientId As String, _
                                ByVal transactionNumber As UInteger, _
                                ByVal processData() As Byte, _
                                Optional ByVal processType As String = Nothing, _
                                Optional ByVal additionalData() As Byte = Nothing) As FinishTransactionReturn


        ' Only processType and additionalData get defaults here. processData is required, and a
        ' Nothing value throws NullReferenceException at processData.Length before the driver is
        ' called.
        processType = If(processType, "")
        additionalData = If(additionalData, New Byte() {})

        Dim transactionResult As FinishTransactionSubResult
        Dim result As FinishTransactionReturn
        result.ReturnCode = FinishTransactionSub(clientId, clientId.Length, transactionNumber, processData, processData.Length, processType, processType.Length, additionalData, additionalData.Length, transactionResult)
        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.logTime = transactionResult.logTime
            ' This uses the same two-buffer copy-and-free as StartTransaction. Skipping either
            ' call leaves that driver buffer allocated.
            result.serialNumber = PtrToByteArrayAndFree(transactionResult.serialNumber, transactionResult.serialNumberLength)
            result.signatureCounter = transactionResult.signatureCounter
            result.signatureValue = PtrToByteArrayAndFree(transactionResult.signatureValue, transactionResult.signatureValueLength)
        Else
            result.logTime = Nothing
            result.serialNumber = New Byte() {}
            ' For a UInteger, 0 and Nothing are the same value, so this matches the failure
            ' branches of the other transaction wrappers.
            result.signatureCounter = 0
            result.signatureValue = New Byte() {}
        End If
        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetOpenTransactionsReturn
        ''' <summary>
        ''' The numbers are held as signed Integer, so values of 2^31 or more appear negative.
        ''' </summary>
        Dim ReturnCode As SeReturnCode
        Dim transactionNumbers() As Integer
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetOpenTransactions() As GetOpenTransactionsReturn
        Dim result As GetOpenTransactionsReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        result.ReturnCode = GetOpenTransactionsSub(srcPtr, length)

        ' length is a count of transaction numbers, not bytes. PtrToIntegerArray copies that many
        ' 32-bit values, so three open transactions read 12 bytes.
        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            ' The driver's 32-bit transaction numbers are copied bit for bit into an Integer
            ' array. Any number of 2^31 or more comes out negative; for example 4294967295 appears
            ' as -1. CUInt on a negative Integer throws OverflowException, so comparing these with
            ' the UInteger transaction numbers elsewhere needs a bit-level reinterpretation rather
            ' than a checked conversion.
            result.transactionNumbers = PtrToIntegerArrayAndFree(srcPtr, length)
        Else
            result.transactionNumbers = New Integer() {}
        End If

        Return result
    End Function

#End Region

#Region "Export"
    ' ----- [Class] ---------------------------------------------------------
    '
    Structure ExportDataReturn
        ''' <summary>
        ''' This is returned only on the in-memory export path. exportedData is empty on failure.
        ''' </summary>
        Dim ReturnCode As SeReturnCode
        Dim exportedData() As Byte
    End Structure

    ''' <summary>
    ''' There is no As clause, so the result is Object, and what comes back depends on
    ''' streamOrFileName. Nothing returns a boxed ExportDataReturn. A String returns a bare
    ''' SeReturnCode from the file export. Any other object returns
    ''' SeReturnCode.ErrorMissingParameter. Callers must test the runtime type before casting.
    ''' </summary>
    Function ExportData(Optional ByVal clientId As String = "", _
                            Optional ByVal transactionNumber As UInteger = MAX_UINT32, _
                            Optional ByVal startTransactionNumber As UInteger = 0, _
                            Optional ByVal endTransactionNumber As UInteger = MAX_UINT32, _
                            Optional ByVal startDate As Long = 0, _
                            Optional ByVal endDate As Long = MAX_TIME, _
                            Optional ByVal maximumNumberRecords As Integer = 0, _
                            Optional ByVal streamOrFileName As Object = Nothing)

        If streamOrFileName Is Nothing Then
            Dim result As ExportDataReturn
            Dim srcPtr As IntPtr
            Dim length As Integer

            ' The default "" for clientId passes length 0. An explicit Nothing throws
            ' NullReferenceException at clientId.Length before the driver is reached.
            result.ReturnCode = ExportDataSub(clientId, clientId.Length, _
                                                            transactionNumber, startTransactionNumber, endTransactionNumber, _
                                                            startDate, endDate, _
                                                            maximumNumberRecords, _
                                                            srcPtr, length)

            If result.ReturnCode = SeReturnCode.ExecutionOk Then
                ' The exported records are copied out of the driver buffer, which is then freed.
                ' On failure exportedData is empty, never Nothing.
                result.exportedData = PtrToByteArrayAndFree(srcPtr, length)
            Else
                result.exportedData = New Byte() {}
            End If

            Return result
        ElseIf TypeOf streamOrFileName Is String Then
            ' The driver writes the export file itself and no buffer crosses into managed code, so
            ' nothing needs freeing. Only the return code comes back, with no exported bytes.
            Return ExportDataToFileSub(clientId, clientId.Length, _
                                                     transactionNumber, startTransactionNumber, endTransactionNumber, _
                                                     startDate, endDate, maximumNumberRecords, CStr(streamOrFileName))
        Else
            ' Any non-Nothing object other than a String, including a Stream, ends here. The
            ' driver is not called and nothing is exported.
            Return SeReturnCode.ErrorMissingParameter
        End If

    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function ExportMoreData(ByVal serialNumberKey() As Byte, _
                            ByVal previousSignatureCounter As UInteger, _
                            Optional ByVal maximumNumberRecords As Integer = 0, _
                            Optional ByVal streamOrFileName As Object = Nothing)

        If streamOrFileName Is Nothing Then
            Dim result As ExportDataReturn
            Dim srcPtr As IntPtr
            Dim length As Integer

            ' On success the driver has allocated srcPtr and set length. The buffer is copied and
            ' released below, and is never freed when the call fails.
            result.ReturnCode = ExportMoreDataSub(serialNumberKey, serialNumberKey.Length, _
                                                    previousSignatureCounter, _
                                                    maximumNumberRecords, _
                                                    srcPtr, length)

            If result.ReturnCode = SeReturnCode.ExecutionOk Then
                ' On success the driver buffer is copied and released. Otherwise exportedData is
                ' an empty array.
                result.exportedData = PtrToByteArrayAndFree(srcPtr, length)
            Else
                result.exportedData = New Byte() {}
            End If

            Return result
        ElseIf TypeOf streamOrFileName Is String Then
            ' The file variant returns only the SeReturnCode, and the exported records go to the
            ' named file. serialNumberKey must not be Nothing, since its Length is read first.
            Return ExportMoreDataToFileSub(serialNumberKey, serialNumberKey.Length, _
                                                    previousSignatureCounter, _
                                                    maximumNumberRecords, _
                                                    CStr(streamOrFileName))
        Else
            ' As in ExportData, a non-Nothing object other than a String returns
            ' ErrorMissingParameter without calling the driver.
            Return SeReturnCode.ErrorMissingParameter
        End If
    End Function

    Function DeleteStoredDataUpTo(ByVal serialNumberKey() As Byte, _
                                  ByVal signatureCounter As UInteger) As SeReturnCode

        ' serialNumberKey must not be Nothing. Its byte count is passed as the serial number
        ' length.
        Return DeleteStoredDataUpToSub(serialNumberKey, serialNumberKey.Length, signatureCounter)

    End Function
    ' ----- [Class] ---------------------------------------------------------
    '
    Structure ExportCertificatesReturn
        Dim ReturnCode As SeReturnCode
        Dim certificates() As Byte
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function ExportCertificates()
        ' There is no As clause, so callers receive Object and must cast it to
        ' ExportCertificatesReturn. On failure, certificates is an empty array.
        Dim result As ExportCertificatesReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        result.ReturnCode = ExportCertificatesSub(srcPtr, length)

        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.certificates = PtrToByteArrayAndFree(srcPtr, length)
        Else
            result.certificates = New Byte() {}
        End If

        Return result

    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetCertificateExpirationDateReturn
        Dim ReturnCode As SeReturnCode
        Dim expirationDate As Long
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetCertificateExpirationDate(ByVal serialNumberKey() As Byte) As GetCertificateExpirationDateReturn
        Dim result As GetCertificateExpirationDateReturn

        ' There is no failure branch. On a non-OK code, expirationDate keeps whatever the driver
        ' left, or 0 if it wrote nothing, so check ReturnCode before using it. On success it holds
        ' UNIX seconds in a 64-bit Long.
        result.ReturnCode = GetCertificateExpirationDateSub(serialNumberKey, serialNumberKey.Length, result.expirationDate)

        Return result

    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetERSMappingsReturn
        Dim ReturnCode As SeReturnCode
        Dim mappingData() As Byte
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetERSMappings() As GetERSMappingsReturn
        Dim result As GetERSMappingsReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        result.ReturnCode = GetERSMappingsSub(srcPtr, length)

        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            ' The mapping buffer is copied and freed on success. On failure mappingData is an
            ' empty array.
            result.mappingData = PtrToByteArrayAndFree(srcPtr, length)
        Else
            result.mappingData = New Byte() {}
        End If

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure ReadLogMessageReturn
        Dim ReturnCode As SeReturnCode
        Dim logMessage() As Byte
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function ReadLogMessage()
        ' There is no As clause, so the result is Object holding a ReadLogMessageReturn.
        ' logMessage is empty, never Nothing, on failure.
        Dim result As ReadLogMessageReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        result.ReturnCode = ReadLogMessageSub(srcPtr, length)

        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.logMessage = PtrToByteArrayAndFree(srcPtr, length)
        Else
            result.logMessage = New Byte() {}
        End If

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure ExportSerialNumbersReturn
        Dim ReturnCode As SeReturnCode
        Dim serialNumbers() As Byte
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function ExportSerialNumbers()
        ' There is no As clause, so the result is Object holding an ExportSerialNumbersReturn.
        ' serialNumbers is empty on failure.
        Dim result As ExportSerialNumbersReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        result.ReturnCode = ExportSerialNumbersSub(srcPtr, length)

        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.serialNumbers = PtrToByteArrayAndFree(srcPtr, length)
        Else
            result.serialNumbers = New Byte() {}
        End If

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetMaxNumberOfClientsReturn
        Dim ReturnCode As SeReturnCode
        Dim maxNumberClients As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetMaxNumberOfClients() As GetMaxNumberOfClientsReturn
        Dim result As GetMaxNumberOfClientsReturn

        ' maxNumberClients is written by reference and not reset on failure. It reads 0 if the
        ' driver wrote nothing, so check ReturnCode first.
        result.ReturnCode = GetMaxNumberOfClientsSub(result.maxNumberClients)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetCurrentNumberOfClientsReturn
        Dim ReturnCode As SeReturnCode
        Dim currentNumberClients As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetCurrentNumberOfClients() As GetCurrentNumberOfClientsReturn
        Dim result As GetCurrentNumberOfClientsReturn

        ' currentNumberClients is written by reference and left as is on failure. Check ReturnCode
        ' before using it.
        result.ReturnCode = GetCurrentNumberOfClientsSub(result.currentNumberClients)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetMaxNumberOfTransactionsReturn
        Dim ReturnCode As SeReturnCode
        Dim maxNumberTransactions As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetMaxNumberOfTransactions() As GetMaxNumberOfTransactionsReturn
        Dim result As GetMaxNumberOfTransactionsReturn

        ' maxNumberTransactions is written by reference and is not cleared on a non-OK code.
        result.ReturnCode = GetMaxNumberOfTransactionsSub(result.maxNumberTransactions)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetCurrentNumberOfTransactionsReturn
        Dim ReturnCode As SeReturnCode
        Dim currentNumberTransactions As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetCurrentNumberOfTransactions() As GetCurrentNumberOfTransactionsReturn
        Dim result As GetCurrentNumberOfTransactionsReturn

        ' currentNumberTransactions is written by reference and is not cleared on a non-OK code.
        result.ReturnCode = GetCurrentNumberOfTransactionsSub(result.currentNumberTransactions)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetTransactionCounterReturn
        Dim ReturnCode As SeReturnCode
        Dim transactionCounter As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetTransactionCounter() As GetTransactionCounterReturn
        Dim result As GetTransactionCounterReturn

        ' transactionCounter is a 32-bit unsigned value written by reference. It is not reset on
        ' failure, so read it only with ExecutionOk.
        result.ReturnCode = GetTransactionCounterSub(result.transactionCounter)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetLogMemoryReturn
        Dim ReturnCode As SeReturnCode
        Dim sizeOfMemory As ULong
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetTotalLogMemory() As GetLogMemoryReturn
        Dim result As GetLogMemoryReturn

        ' sizeOfMemory is an unsigned 64-bit value written by reference and is not cleared on
        ' failure.
        result.ReturnCode = GetTotalLogMemorySub(result.sizeOfMemory)

        Return result
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetAvailableLogMemory() As GetLogMemoryReturn
        Dim result As GetLogMemoryReturn

        ' This shares GetLogMemoryReturn with GetTotalLogMemory. The value is not cleared on
        ' failure, so check ReturnCode before using it.
        result.ReturnCode = GetAvailableLogMemorySub(result.sizeOfMemory)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetSignatureCounterReturn
        Dim ReturnCode As SeReturnCode
        ''' <summary>
        ''' This is declared Long so that the full unsigned 32-bit range fits without a sign change.
        ''' </summary>
        Dim signatureCounter As Long
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetSignatureCounter(ByVal serialNumberKey() As Byte) As GetSignatureCounterReturn
        ' The Long field holds every unsigned 32-bit counter value, 0 to 4294967295, without a
        ' sign change. serialNumberKey must not be Nothing, since its Length is read first.
        Return New GetSignatureCounterReturn With {.ReturnCode = GetSignatureCounterSub(serialNumberKey, serialNumberKey.Length, .signatureCounter)}
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetSupportedTransactionUpdateVariantsReturn
        Dim ReturnCode As SeReturnCode
        Dim supportedUpdateVariants As SeUpdateVariants
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetSupportedTransactionUpdateVariants() As GetSupportedTransactionUpdateVariantsReturn
        Dim result As GetSupportedTransactionUpdateVariantsReturn

        ' The driver writes supportedUpdateVariants by reference. Its default of 0 is
        ' signedUpdate, so an unwritten field reads as a valid variant.
        result.ReturnCode = GetSupportedTransactionUpdateVariantsSub(result.supportedUpdateVariants)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetTimeSyncVariantReturn
        Dim ReturnCode As SeReturnCode
        Dim supportedSyncVariant As SeSyncVariants
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetTimeSyncVariant() As GetTimeSyncVariantReturn
        Dim result As GetTimeSyncVariantReturn

        result.ReturnCode = GetTimeSyncVariantSub(result.supportedSyncVariant)

        If result.ReturnCode <> SeReturnCode.ExecutionOk Then
            ' noInput is value 0 and is also a valid reported variant. After this assignment, only
            ' ReturnCode distinguishes a failed query from a device that reports noInput.
            result.supportedSyncVariant = SeSyncVariants.noInput
        End If

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetSignatureAlgorithmReturn
        Dim ReturnCode As SeReturnCode
        Dim signatureAlgorithm() As Byte
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetSignatureAlgorithm() As GetSignatureAlgorithmReturn
        Dim result As GetSignatureAlgorithmReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        result.ReturnCode = GetSignatureAlgorithmSub(srcPtr, length)

        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            ' The DER-encoded OID bytes are copied and the driver buffer freed. On failure the
            ' array is empty, never Nothing.
            result.signatureAlgorithm = PtrToByteArrayAndFree(srcPtr, length)
        Else
            result.signatureAlgorithm = New Byte() {}
        End If

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetTimeSyncIntervalReturn
        Dim ReturnCode As SeReturnCode
        Dim timeSyncInterval As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetTimeSyncInterval() As GetTimeSyncIntervalReturn
        Dim result As GetTimeSyncIntervalReturn

        ' timeSyncInterval is written by reference and is not reset on failure.
        result.ReturnCode = GetTimeSyncIntervalSub(result.timeSyncInterval)

        Return result
    End Function

#End Region

#Region "Authentication"
    ' ----- [Class] ---------------------------------------------------------
    '
    Structure AuthenticateUserReturn
        Dim ReturnCode As SeReturnCode
        Dim authenticationResult As SeAuthenticationResult
        ''' <summary>
        ''' This is a 16-bit value matching the driver's retry count. It is not cleared by
        ''' AuthenticateUser.
        ''' </summary>
        Dim remainingRetries As Short
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function AuthenticateUser(ByVal userId As String, ByVal pin() As Byte) As AuthenticateUserReturn
        ' userId and pin must not be Nothing. The pin length sent is the array's byte count, and
        ' the userId length is its character count.
        Dim result As AuthenticateUserReturn
        ' The driver writes authenticationResult and remainingRetries straight into the result
        ' through ByRef, and neither is reset afterwards. If the driver writes nothing, both stay
        ' 0, and 0 is SeAuthenticationResult.authenticationOk. An untouched field therefore reads
        ' as a successful login, so check ReturnCode before trusting authenticationResult.
        result.ReturnCode = AuthenticateUserSub(userId, _
                                                userId.Length, _
                                                pin, pin.Length, _
                                                result.authenticationResult, _
                                                result.remainingRetries)
        Return result
    End Function

    ' ----- [Function] ---------------------------------------------------------
    '
    Function LogOut(ByVal userId As String) As SeReturnCode
        Dim result As SeReturnCode
        ' userId must not be Nothing, because its Length is read for the call.
        result = LogOutSub(userId, _
                           userId.Length)
        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure UnblockUserReturn
        Dim ReturnCode As SeReturnCode
        Dim unblockResult As SeUnblockResult
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function UnblockUser(ByVal userId As String, _
                        ByVal puk() As Byte, _
                        ByVal newPin() As Byte) As UnblockUserReturn
        Dim result As UnblockUserReturn

        ' The driver writes unblockResult into the result by reference, and it is not reset on
        ' failure. Its default of 0 is SeUnblockResult.unblockOk, so an unwritten field reads as
        ' success. Check ReturnCode first.
        result.ReturnCode = UnblockUserSub(userId, userId.Length, puk, puk.Length, newPin, newPin.Length, result.unblockResult)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure GetWearIndicatorReturn
        Dim ReturnCode As SeReturnCode
        Dim wearIndicator As UInteger
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function GetWearIndicator() As GetWearIndicatorReturn
        Dim result As GetWearIndicatorReturn

        ' wearIndicator is written by reference and is not reset on failure. Check ReturnCode
        ' first.
        result.ReturnCode = GetWearIndicatorSub(result.wearIndicator)

        Return result
    End Function

    ' ----- [Class] ---------------------------------------------------------
    '
    Structure ExportPublicKeyReturn
        Dim ReturnCode As SeReturnCode
        Dim exportedPublicKey() As Byte
    End Structure

    ' ----- [Function] ---------------------------------------------------------
    '
    Function ExportPublicKey(ByVal serialNumberKey() As Byte)
        Dim result As ExportPublicKeyReturn
        Dim srcPtr As IntPtr
        Dim length As Integer

        ' There is no As clause, so this returns a boxed ExportPublicKeyReturn. The key bytes are
        ' copied and freed only on success, and the array is empty otherwise.
        result.ReturnCode = ExportPublicKeySub(serialNumberKey, serialNumberKey.Length, srcPtr, length)

        If result.ReturnCode = SeReturnCode.ExecutionOk Then
            result.exportedPublicKey = PtrToByteArrayAndFree(srcPtr, length)
        Else
            result.exportedPublicKey = New Byte() {}
        End If

        Return result
    End Function

#End Region

#End Region

End Module
End Namespace
