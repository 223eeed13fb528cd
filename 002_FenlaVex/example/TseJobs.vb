Imports FenlaVex
Imports Zimpler.TAR

''' <summary>
''' The TSE jobs as the front end calls them: open the TSE, initialise it and map the till,
''' sign a sale (start and finish), open transactions, device data, export, PIN resets, close,
''' and the utilities. The TSE is the stand-in stubs/se-api-c, whose "drive" is a folder.
''' </summary>
Module TseJobs

    ''' <summary>
    ''' Both PINs go to initialisation and to each transaction start, and the resets at the end
    ''' reuse the same values.
    ''' </summary>
    Const AdminPIN As String = "12345"
    Const TimeAdminPIN As String = "54321"

    Public Sub Run(baseDir As String)
        ' The TSE drive and the export folder end in "/" because later paths are joined by plain
        ' concatenation, as when the TAR is opened.
        Dim tseDrive As String = Path.Combine(baseDir, "TSE-Laufwerk") & "/"
        Dim progPath As String = Path.Combine(baseDir, "CashPro")
        Dim exportPath As String = Path.Combine(baseDir, "Export") & "/"
        Directory.CreateDirectory(tseDrive)
        ' DatLogs must exist under progPath; the log files counted after TSE_Close are searched
        ' for there.
        Directory.CreateDirectory(Path.Combine(progPath, "DatLogs"))
        Directory.CreateDirectory(Path.Combine(progPath, "TSE"))
        Directory.CreateDirectory(exportPath)

        Dim tse As New TSEFunction
        Dim msg As String = Nothing
        Console.WriteLine("== TSE")
        ' The device check gets a drive letter that has nothing to do with the folder opened next;
        ' only its result is printed.
        Console.WriteLine("TSEDeviceCheck(Z:\) = " & tse.TSEDeviceCheck("Z:\"))
        ' msg is ByRef and carries the open message back. GetTSE_OpenCheck runs after TSE_Open
        ' within the same expression.
        Console.WriteLine("TSE_Open = " & tse.TSE_Open(tseDrive, progPath, msg) & ", Meldung " & msg &
                          ", GetTSE_OpenCheck = " & tse.GetTSE_OpenCheck())

        ' This till ID is used by every later TSE call.
        Dim kassenID As String = tse.GetNewKassenID()
        Console.WriteLine("GetNewKassenID = " & kassenID)
        ' Called twice, first on the new TSE and then on the one just prepared, so both outcomes
        ' are printed.
        CheckInitialize(tse, kassenID, "neue TSE")
        CheckInitialize(tse, kassenID, "bereite TSE")

        ' Ein Verkauf: Start und Abschluss, zweimal
        For i As Integer = 1 To 2
            Dim startTime As DateTime, serialNo As String = Nothing, sigCounter As Integer, signatur As String = Nothing
            Dim transNo As Integer
            ' transNo comes back from the start and must go unchanged into the finish below; the
            ' finish overwrites serialNo, sigCounter and signatur.
            Dim ok = tse.TSE_StartTransaction(kassenID, TimeAdminPIN, "Verkauf", startTime, serialNo, sigCounter, signatur, transNo, msg)
            Console.WriteLine($"TSE_StartTransaction = {ok}: Nr {transNo}, Zähler {sigCounter}, Zeit {startTime}, Signatur {signatur}")
            Dim finishTime As DateTime
            ' The process data grows with the loop: for i = 2 both amounts read 20,00.
            ok = tse.TSE_FinishTransaction(kassenID, transNo, $"Beleg^{i * 10},00_0,00_0,00_0,00_0,00^{i * 10},00:Bar", "Kassenbeleg-V1",
                                           finishTime, serialNo, sigCounter, signatur, msg)
            Console.WriteLine($"TSE_FinishTransaction = {ok} ({msg}): Zähler {sigCounter}, Zeit {finishTime}, Signatur {signatur}")
        Next

        ' Eine offene Transaktion
        Dim openNo As Integer
        ' Nothing is passed for the outputs that are not printed. Only openNo is kept, and because
        ' this transaction is never finished it stays open for the next calls.
        tse.TSE_StartTransaction(kassenID, TimeAdminPIN, "Bestellung", Nothing, Nothing, Nothing, Nothing, openNo, msg)
        Dim openCount As Int16
        ' openCount is a ByRef output, printed after the result.
        Console.WriteLine("Get_OpenTransactionNo = " & tse.Get_OpenTransactionNo(openCount) & ", offen: " & openCount)
        tse.ColOpenTransaction_Read(1)
        ' Prints the first open entry next to the number started above, so the two can be
        ' compared.
        Console.WriteLine("ColOpenTransaction_Read(1): OpenTransactNo = " & tse.OpenTransactNo & " (gestartet: " & openNo & ")")
        Dim maxNo As Integer
        Console.WriteLine("Get_GetMaxTransactionNo = " & tse.Get_GetMaxTransactionNo(maxNo) & ": " & maxNo)

        ' Daten der TSE beim Kassenstart
        Dim uniqueID As String = Nothing, firmware As String = Nothing, bsiCert As String = Nothing, apiVersion As String = Nothing
        Dim apiString As String = Nothing, implString As String = Nothing, lifeCycle As String = Nothing
        Dim availMem, totalMem As Double, wear, openNo2 As Int16, openOK As Boolean
        ' Every argument after kassenID is a ByRef output; the next two lines print them.
        Console.WriteLine("TSE_CashLoad = " & tse.TSE_CashLoad(TimeAdminPIN, kassenID, uniqueID, firmware, bsiCert, apiVersion, apiString,
                                                               implString, lifeCycle, availMem, totalMem, wear, openNo2, openOK))
        Console.WriteLine($"  UniqueID {uniqueID}, Firmware {firmware}, Zertifizierung {bsiCert}, API {apiVersion} / {apiString}")
        Console.WriteLine($"  Implementierung {implString}, Lebenszyklus {lifeCycle}, Speicher {availMem} von {totalMem} MB, Verschleiß {wear}, offen {openNo2} ({openOK})")

        ' Export aller Transaktionen
        Dim fileName As String = Nothing
        ' fileName comes back ByRef and names the archive inside exportPath.
        Console.WriteLine("TSE_ExportData = " & tse.TSE_ExportData(exportPath, kassenID, 0, 0, 0, #12/30/1899#, #12/30/1899#, 0, msg, fileName) &
                          " (" & msg & "): " & fileName)
        ' The TAR reader lists the archive's items and is disposed at End Using.
        Using tar As New TAR(exportPath & fileName)
            For Each item As TARItemInfo In tar.ItemInfos
                Console.WriteLine("  " & item.Name)
            Next
        End Using

        ' The resets use the same PIN values as the earlier calls.
        Console.WriteLine("AdminPinReset = " & tse.AdminPinReset(AdminPIN))
        Console.WriteLine("TimeAdminPinReset = " & tse.TimeAdminPinReset(TimeAdminPIN))
        tse.TSE_Close(progPath)
        ' Counts the files matching TSEFunctionLog_*.txt in DatLogs under progPath after closing.
        Console.WriteLine("TSE_Close: Log " & Directory.GetFiles(Path.Combine(progPath, "DatLogs"), "TSEFunctionLog_*.txt").Length & " Datei(en)")

        ' The utilities run after TSE_Close.
        Utilities(tse, baseDir)
    End Sub

    ''' <summary>
    ''' Every argument after the PINs is ByRef and filled by CheckTSEInitialize. cert may come back
    ''' Nothing, hence the If(cert, "") guards when printing.
    ''' </summary>
    Private Sub CheckInitialize(tse As TSEFunction, kassenID As String, title As String)
        Dim messageID As Int16
        Dim uniqueID As String = Nothing, firmware As String = Nothing, certID As String = Nothing, timeFormat As String = Nothing
        Dim sigAlgo As String = Nothing, serial As String = Nothing, pubKey As String = Nothing, pubKey64 As String = Nothing
        Dim timePUK As String = Nothing, adminPUK As String = Nothing, cert As String = Nothing, expiry As DateTime
        Dim ok = tse.CheckTSEInitialize(kassenID, TimeAdminPIN, AdminPIN, messageID, uniqueID, firmware, certID, timeFormat, sigAlgo,
                                        serial, pubKey, pubKey64, timePUK, adminPUK, cert, expiry)
        Console.WriteLine($"CheckTSEInitialize ({title}) = {ok}, Meldung {messageID}")
        Console.WriteLine($"  UniqueID {uniqueID}, Firmware {firmware}, Zertifizierung {certID}, Zeitformat {timeFormat}, Algorithmus {sigAlgo}")
        Console.WriteLine($"  Seriennummer {serial}, Public Key (Base64) {pubKey64}")
        ' Prints the certificate's length and only its first 40 characters.
        Console.WriteLine($"  Zertifikat (Base64, {If(cert, "").Length} Zeichen) {Left(If(cert, ""), 40)}..., gültig bis {expiry}")
    End Sub

    Private Sub Utilities(tse As TSEFunction, baseDir As String)
        ' The input carries 7 ms and DateTimeKind.Local, so the output shows how both are handled.
        Console.WriteLine("GetQRUTCDateTime(15.12.2026 10:30:00,007) = " & tse.GetQRUTCDateTime(New DateTime(2026, 12, 15, 10, 30, 0, 7, DateTimeKind.Local)))
        Console.WriteLine("VBA_Encode64(4B41) = " & tse.VBA_Encode64("4B41"))
        ' 86400 seconds is one day after the Unix epoch.
        Console.WriteLine("UnixTimeStampToLocalTime(86400) = " & tse.UnixTimeStampToLocalTime(86400))
        Dim pw = tse.GeneratePassword(8, True, True, True, False)
        ' GetPassordCombinations is Shared and is called on the class, with the password just
        ' generated.
        Console.WriteLine("GeneratePassword(8) = " & pw & ", GetPassordCombinations = " & TSEFunction.GetPassordCombinations(pw))
        Dim xmlFile = Path.Combine(baseDir, "beleg.xml")
        ' Line feeds in the written file are replaced by spaces so that it prints on one line.
        Console.WriteLine("GetXMLFormat = " & tse.GetXMLFormat("<Beleg><Summe>10,00</Summe></Beleg>", xmlFile) & ": " & File.ReadAllText(xmlFile).Replace(vbLf, " "))
        File.WriteAllText(Path.Combine(baseDir, "daten.txt"), "Kassendaten")
        ' The folder is passed with a trailing "/". Success shows as daten.txt.gz next to the
        ' source file.
        Console.WriteLine("GZCompress = " & tse.GZCompress(baseDir & "/", "daten.txt") & ": " & File.Exists(Path.Combine(baseDir, "daten.txt.gz")))
        ' Unter Windows besteht der Schlüssel Policies\Explorer immer; in Monos Registry wird er hier angelegt
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer").Close()
        ' Runs after the registry key has been made sure to exist. Within the expression, the
        ' delete runs after the set.
        Console.WriteLine("SetRegistry_USBUnVisible(16) = " & tse.SetRegistry_USBUnVisible(16) & ", USBRegKey_Delete = " & tse.USBRegKey_Delete())
    End Sub

End Module
