Imports System.Text
Imports FenlaVex
Imports Zimpler.TAR

''' <summary>
''' The TSE jobs of TSEFunction as the front end calls them, on the device stand-in (a folder as
''' the TSE drive). The device library keeps one open TSE per process, so these tests stay in one
''' class (run one after another); each opens its own fresh TSE and closes it.
''' </summary>
Public Class TseTests

    Const AdminPIN As String = "12345"
    Const TimeAdminPIN As String = "54321"

    ''' <summary>
    ''' Each Till gets its own folder under the temp path, named with a new GUID, so no test reads
    ''' device files another test left behind; the TSE drive and the program path both live under
    ''' it.
    ''' </summary>
    Private Class Till
        Public Tse As New TSEFunction
        Public Dir As String = Path.Combine(Path.GetTempPath(), "FenlaVexTse_" & Guid.NewGuid().ToString("N"))
        Public KassenID As String = "KASSE001"
        Public ReadOnly Property Drive As String
            Get
                ' The trailing slash lets callers append a file name straight onto Drive, as the
                ' pin-state test does with "se-state.txt".
                Return Path.Combine(Dir, "TSE") & "/"
            End Get
        End Property
        Public ReadOnly Property ProgPath As String
            Get
                Return Path.Combine(Dir, "Prog")
            End Get
        End Property
    End Class

    ''' <summary>A fresh TSE, opened as the front end does; with init, also initialised and the till mapped.</summary>
    Private Function OpenTill(Optional init As Boolean = True) As Till
        Dim t As New Till
        ' These folders must exist before TSE_Open; TseOpen_NeedsTheDriveAndTheLogFolder shows
        ' that TSE_Open returns False without the DatLogs folder.
        Directory.CreateDirectory(t.Drive)
        Directory.CreateDirectory(Path.Combine(t.ProgPath, "DatLogs"))
        Directory.CreateDirectory(Path.Combine(t.ProgPath, "TSE"))
        Close(t)   ' a TSE left open by another test would be taken as already open
        Assert.True(t.Tse.TSE_Open(t.Drive, t.ProgPath, Nothing))
        ' A literal 0 for the ByRef messageID passes a temporary, so the message number is dropped
        ' and only the Boolean result is checked.
        If init Then Assert.True(CheckInit(t, 0))
        Return t
    End Function

    ''' <summary>
    ''' Passes the till's KassenID, the fixed TimeAdmin PIN and the given Admin PIN, and hands the
    ''' serial, certificate, public key and expiry back through ByRef; the outputs passed as Nothing
    ''' are not read by these tests.
    ''' </summary>
    Private Function CheckInit(t As Till, ByRef messageID As Int16, Optional ByRef serial As String = Nothing,
                               Optional ByRef cert As String = Nothing, Optional ByRef pubKey64 As String = Nothing,
                               Optional ByRef expiry As DateTime = Nothing, Optional admin As String = AdminPIN) As Boolean
        Return t.Tse.CheckTSEInitialize(t.KassenID, TimeAdminPIN, admin, messageID, Nothing, Nothing, Nothing, Nothing, Nothing,
                                        serial, Nothing, pubKey64, Nothing, Nothing, cert, expiry)
    End Function

    ''' <summary>
    ''' Starts a "Verkauf" transaction, returning the new transaction number, signature counter and
    ''' signature through ByRef; pin lets a test try a PIN other than TimeAdminPIN.
    ''' </summary>
    Private Function Start(t As Till, ByRef transNo As Integer, Optional ByRef sigCounter As Integer = 0,
                           Optional ByRef signatur As String = Nothing, Optional pin As String = TimeAdminPIN) As Boolean
        Return t.Tse.TSE_StartTransaction(t.KassenID, pin, "Verkauf", Nothing, Nothing, sigCounter, signatur, transNo, Nothing)
    End Function

    ''' <summary>
    ''' Finishes transNo with a fixed receipt string and type; msg receives the device's result
    ''' text, such as "ErrorNoTransaction" when the transaction is no longer open.
    ''' </summary>
    Private Function Finish(t As Till, transNo As Integer, ByRef sigCounter As Integer, ByRef signatur As String, ByRef msg As String) As Boolean
        Return t.Tse.TSE_FinishTransaction(t.KassenID, transNo, "Beleg^10,00_0,00_0,00_0,00_0,00^10,00:Bar", "Kassenbeleg-V1",
                                           Nothing, Nothing, sigCounter, signatur, msg)
    End Function

    ''' <summary>
    ''' Closing also writes "***TSE_Close***" to a log in the DatLogs folder, which the last open
    ''' test checks.
    ''' </summary>
    Private Sub Close(t As Till)
        t.Tse.TSE_Close(t.ProgPath)
    End Sub

    <Fact>
    Public Sub CheckTSEInitialize_InitialisesAFreshTseThenFindsItReady()
        ' The watcher records the text of every modal box shown meanwhile, so Assert.Empty at the
        ' end proves that no message box appeared.
        Using w As New DialogWatcher()
            Dim t = OpenTill(init:=False)
            Dim messageID As Int16, serial As String = Nothing, cert As String = Nothing, pubKey64 As String = Nothing, expiry As DateTime
            Assert.True(CheckInit(t, messageID, serial, cert, pubKey64, expiry))
            Assert.Equal(33S, messageID)
            Assert.Equal(64, serial.Length)
            ' The certificate is Base64; once decoded as ASCII, its text must contain the
            ' 64-character serial.
            Assert.Contains(serial, Encoding.ASCII.GetString(Convert.FromBase64String(cert)))
            Assert.Equal(65, Convert.FromBase64String(pubKey64).Length)
            Assert.True(expiry > Now)

            Assert.True(CheckInit(t, messageID))
            Assert.Equal(26S, messageID)
            Close(t)
            Assert.Empty(w.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub CheckTSEInitialize_FailsWhenTheDeviceRefusesMappingOrInitialize()
        Using w As New DialogWatcher()
            ' a second till on an initialised TSE, with a wrong Admin PIN: the device refuses the mapping
            Dim t = OpenTill()
            ' A new KassenID on the TSE that OpenTill already initialised makes this a second
            ' till, which needs a new mapping.
            t.KassenID = "KASSE002"
            Dim messageID As Int16
            Assert.False(CheckInit(t, messageID, admin:="99999"))
            Assert.Equal(35S, messageID)
            Close(t)

            ' pin state 5 (PINs still in transport state) with the Admin login blocked: Initialize is refused
            t = OpenTill(init:=False)
            ' The TSE is closed first so that the state file is written while the device is shut,
            ' and the following TSE_Open reads it.
            Close(t)
            File.WriteAllText(t.Drive & "se-state.txt", "pinState=5" & vbLf & "adminRetries=0" & vbLf)
            Assert.True(t.Tse.TSE_Open(t.Drive, t.ProgPath, Nothing))
            Assert.False(CheckInit(t, messageID))
            Close(t)
            Assert.Empty(w.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub StartAndFinishTransaction_SignEachStepAndCount()
        Using w As New DialogWatcher()
            Dim t = OpenTill()
            Dim no1, no2, c1, c2, c3 As Integer, s1 As String = Nothing, s2 As String = Nothing, s3 As String = Nothing, msg As String = Nothing
            Assert.True(Start(t, no1, c1, s1))
            Assert.True(Finish(t, no1, c2, s2, msg))
            Assert.True(Start(t, no2, c3, s3))
            ' Each transaction number is one higher than the last, and each signed step raises the
            ' counter by one: if c1 is 7, then c2 is 8 and c3 is 9.
            Assert.Equal({no1 + 1, c1 + 1, c2 + 1}, {no2, c2, c3})
            Assert.Equal(3, {s1, s2, s3}.Distinct().Count())
            ' The Finish signature decodes from Base64 to 64 bytes.
            Assert.Equal(64, Convert.FromBase64String(s2).Length)

            ' a transaction that is no longer open cannot be finished again
            Assert.False(Finish(t, no1, c2, s2, msg))
            Assert.Equal("ErrorNoTransaction", msg)
            Close(t)
            Assert.Empty(w.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub OpenTransactions_AreListedAndTheCounterIsTheLastNumber()
        Using w As New DialogWatcher()
            Dim t = OpenTill()
            Dim no1, no2, maxNo As Integer, count As Int16
            Assert.True(Start(t, no1))
            Assert.True(Start(t, no2))
            ' 0 and Nothing go to ByRef parameters as temporaries, so the counter, signature and
            ' message are dropped.
            Assert.True(Finish(t, no1, 0, Nothing, Nothing))
            ' Of the two started transactions only no2 is still open, so the count is 1.
            Assert.True(t.Tse.Get_OpenTransactionNo(count))
            Assert.Equal(1S, count)
            ' With one open transaction, index 1 loads it into OpenTransactNo.
            t.Tse.ColOpenTransaction_Read(1)
            Assert.Equal(no2, t.Tse.OpenTransactNo)
            ' The maximum is no2 even though no2 is still open, so the counter follows the last
            ' started number, not the last finished one.
            Assert.True(t.Tse.Get_GetMaxTransactionNo(maxNo))
            Assert.Equal(no2, maxNo)
            Close(t)
            Assert.Empty(w.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub CashLoad_ReadsTheDeviceOfAnInitialisedTseOnly()
        Using w As New DialogWatcher()
            Dim fresh = OpenTill(init:=False)
            ' On a TSE that was opened but not initialised, TSE_CashLoad returns False.
            Assert.False(fresh.Tse.TSE_CashLoad(TimeAdminPIN, fresh.KassenID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, False))
            Close(fresh)

            Dim t = OpenTill()
            Dim no As Integer, uniqueID As String = Nothing, lifeCycle As String = Nothing, total As Double, open As Int16, openOK As Boolean
            Assert.True(Start(t, no))
            ' Besides the Boolean, only the unique ID, life cycle, total, open count and open flag
            ' are checked; the other outputs are passed as Nothing or 0.
            Assert.True(t.Tse.TSE_CashLoad(TimeAdminPIN, t.KassenID, uniqueID, Nothing, Nothing, Nothing, Nothing, Nothing, lifeCycle,
                                           0, total, 0, open, openOK))
            Assert.Equal(64, uniqueID.Length)
            Assert.Equal("lcsActive", lifeCycle)
            Assert.Equal(512.0, total)
            Assert.True(openOK)
            Assert.Equal(1S, open)
            Close(t)
            Assert.Empty(w.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ExportData_WritesATarOfTheTransactionsInTheRange()
        Using w As New DialogWatcher()
            Dim t = OpenTill()
            Dim no1, no2 As Integer
            Assert.True(Start(t, no1))
            Assert.True(Finish(t, no1, 0, Nothing, Nothing))
            Assert.True(Start(t, no2))
            Dim exportDir = Path.Combine(t.Dir, "Export") & "/"
            Directory.CreateDirectory(exportDir)
            Dim msg As String = Nothing, fileName As String = Nothing

            ' With transaction number 0, variant 0 and the same date for both bounds, the file is
            ' named with "_ALL_" and today's date in ddMMyy form.
            Assert.True(t.Tse.TSE_ExportData(exportDir, t.KassenID, 0, 0, 0, #12/30/1899#, #12/30/1899#, 0, msg, fileName))
            Assert.Equal("ExecutionOk", msg)
            Assert.Equal("TSE_Export_KASSE001__ALL_" & Format(Now, "ddMMyy") & ".tar", fileName)
            Assert.Equal(3, EntryNames(exportDir & fileName).Count)

            ' variant 1: one transaction only
            Assert.True(t.Tse.TSE_ExportData(exportDir, t.KassenID, no2, 0, 0, #12/30/1899#, #12/30/1899#, 1, msg, fileName))
            Assert.All(EntryNames(exportDir & fileName), Sub(n) Assert.Contains("_No-" & no2 & "_", n))
            Close(t)
            Assert.Empty(w.Texts)
        End Using
    End Sub

    ''' <summary>
    ''' ToList runs inside the Using block because Select is lazy; without it the names would be
    ''' read after the TAR had been disposed.
    ''' </summary>
    Private Function EntryNames(tarFile As String) As List(Of String)
        Using tar As New TAR(tarFile)
            Return tar.ItemInfos.Select(Function(i) i.Name).ToList()
        End Using
    End Function

    <Fact>
    Public Sub PinResets_SetNewPinsWithThePuk()
        Using w As New DialogWatcher()
            Dim fresh = OpenTill(init:=False)
            Assert.True(fresh.Tse.AdminPinReset("99999"))   ' PINs not set yet: nothing to reset
            Close(fresh)

            Dim t = OpenTill()
            ' After CheckInit has set the PINs, both resets succeed and change the stored PINs.
            Assert.True(t.Tse.AdminPinReset("11111"))
            Assert.True(t.Tse.TimeAdminPinReset("22222"))
            ' a new session must sync the clock as TimeAdmin: the old PIN fails, the new one works
            t.Tse = New TSEFunction
            Assert.False(Start(t, 0, pin:=TimeAdminPIN))
            Assert.True(Start(t, 0, pin:="22222"))
            Close(t)
            Assert.Empty(w.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub TseOpen_NeedsTheDriveAndTheLogFolder()
        Using w As New DialogWatcher()
            ' A Till made without OpenTill has no folders yet, so the checks below start from
            ' nothing on disk.
            Dim t As New Till
            Close(t)
            ' Both calls must fail on a drive path that is not there.
            Assert.False(t.Tse.TSEDeviceCheck("Z:\"))
            Assert.False(t.Tse.TSE_Open("Z:\", t.ProgPath, Nothing))
            Directory.CreateDirectory(t.Drive)
            Assert.False(t.Tse.TSE_Open(t.Drive, t.ProgPath, Nothing))   ' no DatLogs folder: a message, not opened
            Assert.Contains("DatLogs", w.AllText)
            ' After a failed open, GetTSE_OpenCheck reports the TSE as not open.
            Assert.False(t.Tse.GetTSE_OpenCheck())

            Directory.CreateDirectory(Path.Combine(t.ProgPath, "DatLogs"))
            Dim msg As String = Nothing
            Assert.True(t.Tse.TSE_Open(t.Drive, t.ProgPath, msg))
            Assert.Equal("ExecutionOk", msg)
            Assert.True(t.Tse.GetTSE_OpenCheck())
            Assert.True(New TSEFunction().TSE_Open(t.Drive, t.ProgPath, Nothing))   ' already open
            Close(t)
            ' Only the first file in DatLogs is read; it must hold the close marker that TSE_Close
            ' writes.
            Assert.True(File.ReadAllText(Directory.GetFiles(Path.Combine(t.ProgPath, "DatLogs"))(0)).Contains("***TSE_Close***"))
        End Using
    End Sub

    <Fact>
    Public Sub Utilities_ConvertAndGenerate()
        Dim tse As New TSEFunction
        ' The local time is converted back to UTC and printed in sortable form with milliseconds
        ' and a Z, so the 7 ms appear as ".007" after the seconds.
        Assert.Equal(New DateTime(2026, 12, 15, 10, 30, 0, 7, DateTimeKind.Utc).ToString("s") & ".007Z",
                     tse.GetQRUTCDateTime(New DateTime(2026, 12, 15, 10, 30, 0, 7, DateTimeKind.Utc).ToLocalTime()))
        Assert.Equal("S0E=", tse.VBA_Encode64("4B41"))
        ' 86400 seconds is one day, so the result is one day past the Unix epoch, given in local
        ' time.
        Assert.Equal(New DateTime(1970, 1, 2, 0, 0, 0, DateTimeKind.Utc).ToLocalTime(), tse.UnixTimeStampToLocalTime(86400))
        ' With only the first character-class flag set, the regex below shows that the password
        ' holds digits only.
        Dim pw = tse.GeneratePassword(10, True, False, False, False)
        Assert.Matches("^[0-9]{10}$", pw)
        ' Ten choices in each of ten places give 10^10 combinations for this ten-digit password.
        Assert.Equal(10000000000UL, TSEFunction.GetPassordCombinations(pw))
        ' A new KassenID is eight upper-case letters or digits.
        Assert.Matches("^[A-Z0-9]{8}$", tse.GetNewKassenID())
    End Sub

    <Fact>
    Public Sub FileUtilities_CompressAndFormat()
        Using w As New DialogWatcher()
            Dim tse As New TSEFunction
            Dim dir = Path.Combine(Path.GetTempPath(), "FenlaVexUtil_" & Guid.NewGuid().ToString("N")) & "/"
            Directory.CreateDirectory(dir)
            File.WriteAllText(dir & "daten.txt", "Kassendaten")
            ' GZCompress writes "daten.txt.gz" and deletes the source file, and the round trip
            ' below must give back the same text.
            Assert.True(tse.GZCompress(dir, "daten.txt"))
            Assert.False(File.Exists(dir & "daten.txt"))
            Using gz As New IO.Compression.GZipStream(File.OpenRead(dir & "daten.txt.gz"), IO.Compression.CompressionMode.Decompress),
                  r As New StreamReader(gz)
                Assert.Equal("Kassendaten", r.ReadToEnd())
            End Using
            ' A file that does not exist makes GZCompress return False.
            Assert.False(tse.GZCompress(dir, "fehlt.txt"))

            Assert.True(tse.GetXMLFormat("<Beleg><Summe>10,00</Summe></Beleg>", dir & "beleg.xml"))
            Assert.Equal("10,00", Xml.Linq.XDocument.Load(dir & "beleg.xml").Root.Element("Summe").Value)
            ' Unclosed XML makes GetXMLFormat return False.
            Assert.False(tse.GetXMLFormat("<Beleg>", dir & "kaputt.xml"))
            ' Exactly one message box is expected during this test.
            Assert.Single(w.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub UsbRegistry_SetsNoDrivesOnceAndDeletesIt()
        Using w As New DialogWatcher()
            Dim tse As New TSEFunction
            Const key As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
            ' The policy key is created first so that the calls below have somewhere to write.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key).Close()
            Assert.True(tse.SetRegistry_USBUnVisible(16))
            Assert.True(tse.SetRegistry_USBUnVisible(32))   ' an existing mask is kept
            ' After both calls the stored NoDrives mask is still 16.
            Assert.Equal(16, CInt(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\" & key, "NoDrives", Nothing)))
            Assert.True(tse.USBRegKey_Delete())
            ' Once USBRegKey_Delete has run, the NoDrives value is gone, so GetValue returns its
            ' default of Nothing.
            Assert.Null(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\" & key, "NoDrives", Nothing))
            Assert.Empty(w.Texts)
        End Using
    End Sub

End Class
