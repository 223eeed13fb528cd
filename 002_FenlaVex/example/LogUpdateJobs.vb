Imports FenlaVex

''' <summary>
''' The log and database-update jobs as the front end calls them: TresorLog writes each kind of log
''' entry and reads them back; TresorDB_Update queues user-ID corrections and runs the update steps
''' that apply to databases already at the newest state, and CopyDBTable. The databases are copies of
''' those the build made from the shipped schema scripts (Datenbanken\ next to this program).
''' </summary>
Module LogUpdateJobs

    ''' <summary>
    ''' Datenbanken copies only files that are missing, so both jobs see the databases as DbJobs.Run
    ''' left them earlier in the same run.
    ''' </summary>
    Public Sub Run(baseDir As String)
        Dim dbDir As String = DbJobs.Datenbanken(baseDir)
        LogJobs(Path.Combine(dbDir, "DatLog.accdb"))
        UpdateJobs(dbDir)
    End Sub

    Private Sub LogJobs(datLog As String)
        Console.WriteLine("== TresorLog")
        Dim log As New TresorLog
        ' The connection opened here serves every log call below and is closed at the end of
        ' LogJobs.
        Console.WriteLine("AccLogCon_Open = " & log.AccLogCon_Open(datLog))

        ' One entry is prepared by setting every property and then calling
        ' ColLogDatenSave_Fill("1"). The write calls printed below all work on this same entry.
        log.ColLogDatenSave_Anlegen()
        log.LogTime = Now : log.PCKennung = "PC1" : log.LogUserName = "Anna" : log.ProgFunktion = "Beispiel" : log.LogInfo = "Kassenstart"
        log.ArtikelNr = "A-100" : log.ArtikelID = 7 : log.KundenNr = "KD-5" : log.KundenID = 5 : log.ChangeTyp = 1
        log.TSEKassenID = "K1" : log.TSEID = 3 : log.TSESerialNo = "SN-1" : log.ProcessTypeID = 1 : log.TransaktionsTypID = 2
        log.TSETransactNo = 11 : log.ProcessData = "Beleg^10,00_0,00_0,00_0,00_0,00^10,00:Bar" : log.TSEStartTrans = Now : log.TSEFinishTrans = Now
        ' OutTime is the value the listing below prints for types 5 and 6.
        log.OutTime = Now
        log.ColLogDatenSave_Fill("1")
        ' The write calls run left to right, in the order of the concatenation.
        Console.WriteLine("UserLogWrite = " & log.UserLogWrite() & ", TSELogWrite = " & log.TSELogWrite() &
                          ", KassenLogWrite = " & log.KassenLogWrite() & ", ArtikelStammLogWrite = " & log.ArtikelStammLogWrite() &
                          ", KundenStammLogWrite = " & log.KundenStammLogWrite() & ", TSEOutGrund_Fill = " & log.TSEOutGrund_Fill())
        ' Called twice with identical arguments so that the result of a repeated call prints next
        ' to the first.
        Console.WriteLine("TSELogInfo = " & log.TSELogInfo("K1", 3, "SN-1", "UID-1", "PUBKEY", "Anna") &
                          ", noch einmal = " & log.TSELogInfo("K1", 3, "SN-1", "UID-1", "PUBKEY", "Anna"))

        ' Index 0 is a filler, so typ 1 to 6 picks its label directly; the names are only printed.
        Dim tabellen = {"", "tblLogProtokoll", "tblDtsProtokoll", "tblKassSicherheit", "tblKdnProtokoll", "tblLogTSE", "tblLogTSEOut"}
        For typ As Byte = 1 To 6
            log.ColLogDaten_Anlegen()
            ' ColLogDaten_Anlegen runs before each fill. The count n returned here is passed to
            ' ColLogRead, whose values the output labels as the last entry.
            Dim n = log.ColLogDaten_Fill(typ, Today, Today)
            log.ColLogRead(n)
            Console.WriteLine($"ColLogDaten_Fill({typ}) {tabellen(typ)} = {n}; letzter: {log.LogUserName} / {log.LogInfo} / {If(typ >= 5, log.OutTime, log.LogTime):dd.MM.yyyy HH:mm}")
        Next
        log.ColLogDaten_Anlegen()
        Console.WriteLine("GetTSELogDaten = " & log.GetTSELogDaten(datLog, Today, Today))
        ' Cleared so that the LogInfo printed next can only have been set by GetOpenTransaktionNo.
        log.LogInfo = Nothing
        ' 11 is the TSETransactNo of the entry written above.
        Console.WriteLine("GetOpenTransaktionNo(11) = " & log.GetOpenTransaktionNo(11) & ": " & log.ProgFunktion & " / " & log.LogInfo)
        Console.WriteLine("GetTSEAusfallDate(heute) = " & log.GetTSEAusfallDate(Today))
        Console.WriteLine("GetTSEInstallDate = " & log.GetTSEInstallDate(datLog, 3))
        ' K1 is the till written above and K9 one with no entries, so both kinds of result are
        ' shown.
        Console.WriteLine("GetMaxTransactNo(K1) = " & log.GetMaxTransactNo(datLog, "K1") & ", (K9) = " & log.GetMaxTransactNo(datLog, "K9"))
        ' Till K1 and transaction 11 match the TSE entry written at the start of LogJobs.
        Console.WriteLine("GetTSE_ProcessData(K1, 11) = " & log.GetTSE_ProcessData(datLog, "K1", 11))
        log.AccLogCon_Close()
    End Sub

    Private Sub UpdateJobs(dbDir As String)
        Console.WriteLine("== TresorDB_Update")
        Dim upd As New TresorDB_Update
        Dim backend = Path.Combine(dbDir, "DatUmsatz_Tresor.accdb")

        upd.ColUpdate_New()
        upd.UmsatzID = "U-1" : upd.UserID = 4 : upd.ColUpdate_Fill("1")
        upd.PCIndex = "PC1" : upd.KassenID = "K1" : upd.ColKassenID_Fill("1")
        upd.TaxTresorID = 1 : upd.ColTaxCheck_Fill("1")
        Console.WriteLine($"Warteschlangen: colUpdate {upd.colUpdate.Count}, colKassenID {upd.colKassenID.Count}, colTaxCheck {upd.colTaxCheck.Count}")
        ' Runs with the queues filled just before it: receipt U-1 with UserID 4.
        upd.Update_UserIDKorrektur(backend)
        Console.WriteLine("Update_UserIDKorrektur(U-1 -> UserID 4): ausgeführt")

        ' Copies a table from the .mdb back end into a new table name in DatLog.accdb.
        Console.WriteLine("CopyDBTable(DatDaten_be.tblTagesabschluss -> DatLog.tblTagesabschluss_Kopie) = " &
                          upd.CopyDBTable(Path.Combine(dbDir, "DatDaten_be.mdb"), "tblTagesabschluss", Path.Combine(dbDir, "DatLog.accdb"), "tblTagesabschluss_Kopie"))
        ' The steps that also run on a database already at the newest state.
        Console.WriteLine("Tresor_Update2024 = " & upd.Tresor_Update2024(backend))
        Console.WriteLine("Tresor_Update2031 = " & upd.Tresor_Update2031(backend))
        Console.WriteLine("Tresor_Update2035 = " & upd.Tresor_Update2035(backend, 1))
        Console.WriteLine("Tresor_Update2034 = " & upd.Tresor_Update2034(backend, Path.Combine(dbDir, "DatTemp_be.mdb")))
    End Sub

End Module
