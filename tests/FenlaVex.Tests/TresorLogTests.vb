Imports FenlaVex

' TresorLog: the writers after ColLogDatenSave_Fill and the readers, on a DatLog.accdb made from the shipped script.
Public Class TresorLogTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, so tests running in parallel
    ''' never share a database; Dispose removes the folder again.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "log_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly db As String
    Private ReadOnly log As New TresorLog
    ''' <summary>
    ''' The tests read w.Texts to count the messages the code under test raised, so Assert.Empty
    ''' there means the calls finished without any message.
    ''' </summary>
    Private ReadOnly w As New DialogWatcher()

    Public Sub New()
        ' A fixed German culture keeps date and number handling independent of the machine running
        ' the tests, for example the "Preis 2,50" text below.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Directory.CreateDirectory(dir)
        db = Path.Combine(dir, "DatLog.accdb")
        ' The database must exist and the connection must be open before any writer or reader
        ' runs, and both collections are created here because every test fills or reads them.
        TestDatenbanken.Anlegen(db)
        Assert.True(log.AccLogCon_Open(db))
        log.ColLogDatenSave_Anlegen()
        log.ColLogDaten_Anlegen()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        log.AccLogCon_Close()
        w.Dispose()
        ' Failure to delete is ignored, for example when a file is still locked, so a failing
        ' cleanup never hides the test result.
        Try : Directory.Delete(dir, True) : Catch : End Try
    End Sub

    ' Queues one entry with the properties all writers share.
    Private Sub Eintrag(id As String, zeit As Date, info As String)
        ' Writers use whatever type-specific properties are set at the moment of the fill call, so
        ' callers set those before calling Eintrag.
        log.LogTime = zeit : log.PCKennung = "PC1" : log.LogUserName = "Anna" : log.ProgFunktion = "Kasse" : log.LogInfo = info
        ' The id is the key of the queued entry; a second entry under the same key is not added,
        ' as Puffer_FehlerWerdenGemeldet shows with a count of 1.
        log.ColLogDatenSave_Fill(id)
    End Sub

    ' Two TSE entries of register K1: transaction 11 with process data, then 12 without.
    Private Sub ZweiTSEEintraege()
        ' These values stay on the object for both entries, yet entry 11 later reads back
        ' "Beleg^1" while entry 12 was queued with "", so each fill captures the values current at
        ' its call.
        log.TSEKassenID = "K1" : log.TSEID = 3 : log.TSESerialNo = "SN-1" : log.ProcessTypeID = 1 : log.TransaktionsTypID = 2
        log.TSETransactNo = 11 : log.ProcessData = "Beleg^1" : log.TSEStartTrans = #3/2/2026 10:00:00# : Eintrag("1", #3/2/2026 10:00:05#, "Start")
        log.TSETransactNo = 12 : log.ProcessData = "" : log.TSEStartTrans = #3/2/2026 11:00:00# : Eintrag("2", #3/2/2026 11:00:05#, "Ende")
        Assert.True(log.TSELogWrite())
    End Sub

    <Fact>
    Public Sub UserLogWrite_UndLesenTyp1()
        Eintrag("1", #3/2/2026 10:15:00#, "Anmeldung")
        Eintrag("2", #3/3/2026 11:59:00 PM#, "Abmeldung")
        Assert.True(log.UserLogWrite())
        ' The end date 3/3 still includes the entry at 11:59 PM of that day, so type 1 returns
        ' both user entries.
        Assert.Equal(2, log.ColLogDaten_Fill(1, #3/2/2026#, #3/3/2026#))
        ' ColLogRead loads the row at the given 1-based position into the same properties the
        ' writers use.
        log.ColLogRead(2)
        Assert.Equal({"PC1", "Anna", "Kasse", "Abmeldung"}, {log.PCKennung, log.LogUserName, log.ProgFunktion, log.LogInfo})
        Assert.Equal(#3/3/2026 11:59:00 PM#, log.LogTime)
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub ColLogDaten_Fill_GrenzenSindGanzeTage()
        Eintrag("1", #3/1/2026 11:59:00 PM#, "a") : Eintrag("2", #3/3/2026 11:59:00 PM#, "b") : Eintrag("3", #3/4/2026#, "c")
        Assert.True(log.UserLogWrite())
        ' Entry a lies on the day before and c at midnight of 3/4, so only b qualifies. The
        ' start's 10 PM is later than the end's midnight, yet a row is found, so only the dates
        ' are compared.
        Assert.Equal(1, log.ColLogDaten_Fill(1, #3/3/2026 10:00:00 PM#, #3/3/2026#))
        log.ColLogRead(1)
        Assert.Equal("b", log.LogInfo)
    End Sub

    <Fact>
    Public Sub TSELogWrite_UndLesenTyp5()
        ZweiTSEEintraege()
        Assert.Equal(2, log.ColLogDaten_Fill(5, #3/2/2026#, #3/2/2026#))
        log.ColLogRead(1)
        Assert.Equal({"K1", "Beleg^1", "Start", "Kasse"}, {log.TSEKassenID, log.ProcessData, log.LogInfo, log.ProgFunktion})
        Assert.Equal({11, 1}, {log.TSETransactNo, CInt(log.ProcessTypeID)})
        ' In type 5 the entry's LogTime comes back as OutTime, and TSEFinishTrans, never set,
        ' reads as Date.MinValue.
        Assert.Equal({#3/2/2026 10:00:05#, #3/2/2026 10:00:00#, Date.MinValue}, {log.OutTime, log.TSEStartTrans, log.TSEFinishTrans})
    End Sub

    <Fact>
    Public Sub GetTSELogDaten_NurMitProcessData()
        ZweiTSEEintraege()
        ' Only transaction 11 carries process data, so 12 with an empty ProcessData is left out
        ' and the count is 1.
        Assert.Equal(1, log.GetTSELogDaten(db, #3/2/2026#, #3/2/2026#))
        log.ColLogRead(1)
        Assert.Equal({"Kasse", "Anna"}, {log.ProgFunktion, log.LogUserName})
        ' Unlike ColLogDaten_Fill type 5, this reader returns the entry time in LogTime.
        Assert.Equal(#3/2/2026 10:00:05#, log.LogTime)
        Assert.Equal({11, 3, 2}, {log.TSETransactNo, log.TSEID, CInt(log.TransaktionsTypID)})
    End Sub

    <Fact>
    Public Sub GetOpenTransaktionNo_LaedtDieTransaktion()
        ZweiTSEEintraege()
        ' The "x" values prove that the following assertions read stored data and not leftovers
        ' from the writers.
        log.ProgFunktion = "x" : log.LogInfo = "x"
        Assert.True(log.GetOpenTransaktionNo(12))
        Assert.Equal({"Kasse", "Ende"}, {log.ProgFunktion, log.LogInfo})
        Assert.Equal(#3/2/2026 11:00:00#, log.TSEStartTrans)
        ' a transaction written without ProgFunktion and LogInfo
        log.ColLogDatenSave_Anlegen() : log.TSETransactNo = 13 : log.ProgFunktion = Nothing : log.LogInfo = Nothing
        ' Only the number and the two texts were reset, so the other TSE properties from
        ' ZweiTSEEintraege go into this entry as well.
        log.ColLogDatenSave_Fill("3")
        Assert.True(log.TSELogWrite())
        Assert.True(log.GetOpenTransaktionNo(13))
        ' Fields written as Nothing read back as Nothing and raise no message.
        Assert.Equal({Nothing, Nothing}, {log.ProgFunktion, log.LogInfo})
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub GetMaxTransactNo_UndGetTSE_ProcessData()
        ZweiTSEEintraege()
        ' 12 is the highest transaction number stored for K1.
        Assert.Equal(12, log.GetMaxTransactNo(db, "K1"))
        ' An empty path with a register that has no entries yields 10.
        Assert.Equal(10, log.GetMaxTransactNo("", "K9"))
        Assert.Equal("Beleg^1", log.GetTSE_ProcessData(db, "K1", 11))
        ' Transaction 12 was written with an empty ProcessData and reads back as Nothing.
        Assert.Null(log.GetTSE_ProcessData(db, "K1", 12))
    End Sub

    <Fact>
    Public Sub KassenLogWrite_UndLesenTyp3()
        log.TSEID = 3 : log.ProcessData = "Kasse^Z" : Eintrag("1", #3/2/2026 9:00:00 AM#, "Kassensturz")
        Assert.True(log.KassenLogWrite())
        Assert.Equal(1, log.ColLogDaten_Fill(3, #3/2/2026#, #3/2/2026#))
        log.ColLogRead(1)
        Assert.Equal({"PC1", "Anna", "Kassensturz"}, {log.PCKennung, log.LogUserName, log.LogInfo})
    End Sub

    <Fact>
    Public Sub ArtikelStammLogWrite_UndLesenTyp2()
        log.ArtikelNr = "A-100" : log.ArtikelID = 7 : log.ChangeTyp = 2 : Eintrag("1", #3/2/2026 9:00:00 AM#, "Preis 2,50")
        Assert.True(log.ArtikelStammLogWrite())
        Assert.Equal(1, log.ColLogDaten_Fill(2, #3/2/2026#, #3/2/2026#))
        log.ColLogRead(1)
        Assert.Equal({"A-100", "PC1", "Preis 2,50"}, {log.ArtikelNr, log.LogUserName, log.LogInfo})
        Assert.Equal(2, CInt(log.ChangeTyp))
    End Sub

    <Fact>
    Public Sub KundenStammLogWrite_UndLesenTyp4()
        log.KundenNr = "KD-5" : log.KundenID = 5 : log.ChangeTyp = 1 : Eintrag("1", #3/2/2026 9:00:00 AM#, "Ort")
        Assert.True(log.KundenStammLogWrite())
        Assert.Equal(1, log.ColLogDaten_Fill(4, #3/2/2026#, #3/2/2026#))
        log.ColLogRead(1)
        Assert.Equal({"KD-5", "PC1", "Ort"}, {log.KundenNr, log.LogUserName, log.LogInfo})
    End Sub

    <Fact>
    Public Sub TSEOutGrund_Fill_UndLesenTyp6UndAusfalltag()
        ' OutTime is set apart from the entry's LogTime, which is midnight here, and the read
        ' returns it unchanged.
        log.TSEID = 3 : log.TSESerialNo = "SN-1" : log.TSEKassenID = "K1" : log.OutTime = #3/2/2026 5:45:00 PM#
        Eintrag("1", #3/2/2026#, "TSE defekt")
        Assert.True(log.TSEOutGrund_Fill())
        Assert.Equal(1, log.ColLogDaten_Fill(6, #3/2/2026#, #3/2/2026#))
        log.ColLogRead(1)
        Assert.Equal({"TSE defekt", "K1", "SN-1"}, {log.LogInfo, log.TSEKassenID, log.TSESerialNo})
        Assert.Equal(#3/2/2026 5:45:00 PM#, log.OutTime)
        ' This failure entry reads RowColor 0, while the "TSE Aktiv" entry of TSELogInfo reads 1.
        Assert.Equal(0, CInt(log.RowColor))
        ' The failure is matched by day: 8 AM on 3/2 is before the 5:45 PM OutTime and still
        ' counts, while 3/3 does not.
        Assert.True(log.GetTSEAusfallDate(#3/2/2026 8:00:00 AM#))
        Assert.False(log.GetTSEAusfallDate(#3/3/2026#))
    End Sub

    <Fact>
    Public Sub TSELogInfo_UndGetTSEInstallDate()
        Assert.True(log.TSELogInfo("K1", 3, "SN-1", "UID", "PK", "Anna"))
        ' An identical second call returns False.
        Assert.False(log.TSELogInfo("K1", 3, "SN-1", "UID", "PK", "Anna"))
        Dim an = log.GetTSEInstallDate("", 3)
        ' With an empty path the install date comes from the entry just written, so it lies within
        ' two minutes of now.
        Assert.True(Math.Abs((an - Date.Now).TotalMinutes) < 2)
        Assert.Equal(1, log.ColLogDaten_Fill(6, Date.Today, Date.Today))
        log.ColLogRead(1)
        Assert.Equal({"TSE Aktiv", "K1"}, {log.LogInfo, log.TSEKassenID})
        Assert.Equal(1, CInt(log.RowColor))
    End Sub

    <Fact>
    Public Sub GetTSEInstallDate_OhneAktivEintragAusTSELog()
        ZweiTSEEintraege()
        ' Without an active entry the date comes from the TSE log: TSE 3 has starts at 10:00 and
        ' 11:00 and the earlier one is returned, and TSE 9 has none and gives Date.MinValue.
        Assert.Equal(#3/2/2026 10:00:00#, log.GetTSEInstallDate(db, 3))
        Assert.Equal(Date.MinValue, log.GetTSEInstallDate(db, 9))
    End Sub

    <Fact>
    Public Sub Puffer_FehlerWerdenGemeldet()
        Eintrag("1", #3/2/2026#, "a") : Eintrag("1", #3/2/2026#, "b")
        Assert.Equal(1, log.colLogDatenSave.Count)
        Assert.True(log.UserLogWrite())
        ' Type 7 yields no rows.
        Assert.Equal(0, log.ColLogDaten_Fill(7, #3/2/2026#, #3/2/2026#))
        Assert.Equal(1, log.ColLogDaten_Fill(1, #3/2/2026#, #3/2/2026#))
        ' Repeating the same query returns 0.
        Assert.Equal(0, log.ColLogDaten_Fill(1, #3/2/2026#, #3/2/2026#))
        log.ColLogRead(5)
        ' Four messages are expected across the duplicate key, type 7, the repeated query and
        ' reading row 5 when only one row is loaded.
        Assert.Equal(4, w.Texts.Count)
    End Sub

    <Fact>
    Public Sub AccLogCon_Open_FehlendeDateiBehaeltDenPfad()
        log.AccLogCon_Close()
        Assert.False(log.AccLogCon_Open(Path.Combine(dir, "fehlt.accdb")))
        Assert.Single(w.Texts)
        ' Writing and reading still reach the database opened in the constructor, so the failed
        ' open leaves the stored path as it was.
        Eintrag("1", #3/2/2026#, "a")
        Assert.True(log.UserLogWrite())
        Assert.Equal(1, log.ColLogDaten_Fill(1, #3/2/2026#, #3/2/2026#))
    End Sub
End Class
