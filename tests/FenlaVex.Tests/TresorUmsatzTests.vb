Imports FenlaVex

' TresorUmsatz: the sales jobs on a DatUmsatz_Tresor.accdb made from the shipped script.
Public Class TresorUmsatzTests
    Implements IDisposable

    ''' <summary>
    ''' A unique folder per instance holds the database, the DatLogs folder and DBError.txt, and
    ''' Dispose deletes it.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "umsatz_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly db As String
    Private ReadOnly t As New TresorUmsatz
    Private ReadOnly w As New DialogWatcher()
    ''' <summary>
    ''' The two-digit current year appears in every expected receipt number, such as "1-" &amp; jj
    ''' &amp; "-3".
    ''' </summary>
    Private ReadOnly jj As String = Format(Now, "yy")

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        ' DatLogs is created beside the database because saving writes a daily text log there; one
        ' test deletes it to check the message.
        Directory.CreateDirectory(Path.Combine(dir, "DatLogs"))
        db = Path.Combine(dir, "DatUmsatz_Tresor.accdb")
        TestDatenbanken.Anlegen(db)
        ' The folder passed with the database is where the tests expect DatLogs and DBError.txt.
        Assert.True(t.AccTresorCon_Open(db, dir))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        t.AccTresorCon_Close()
        w.Dispose()
        Try : Directory.Delete(dir, True) : Catch : End Try
    End Sub

    Private Function Q(sql As String) As String
        ' From the assertions, the result joins columns with "|" and rows with ";", and an empty
        ' table gives "".
        Return TestDatenbanken.Abfrage(db, sql)
    End Function

    ' One cash sale: header with TSE data, two lines, and invoice details.
    Private Sub Verkauf(id As String, voll As Double, ermaessigt As Double, Optional tag As Date = Nothing)
        ' Fresh collections keep rows queued by an earlier sale out of this one.
        t.ColUmsatzStamm_Anlegen() : t.ColUmsatzDetail_Anlegen() : t.ColUmsatzReDetail_Anlegen() : t.ColTSE_Anlegen()
        ' An omitted tag is Date's default, so the invoice date falls back to today.
        t.UmsatzID = id : t.ReDatum = If(tag = Nothing, Today, tag) : t.Umsatzzeit = #10:15:00# : t.PCID = "PC1" : t.UserID = 1
        t.KassenID = "K1" : t.UmBruttoVollMwSt = voll : t.UmBruttoRedMwSt = ermaessigt : t.BarUnbar = 1
        t.ColUmsatzStamm_Fill("1")
        t.TSEID = 3 : t.TSESignatur = "SIG" : t.TSETransactionNo = 10 : t.ColTSE_Fill("1")
        t.UmDetailID = id : t.ArtikelNr = "A-100" : t.GesamtBrutto = voll : t.Zahlungsart = 1 : t.ColUmsatzDetail_Fill("1")
        ' Zahlungsart and UmDetailID are not reset, so the second line shares both with the first.
        t.ArtikelNr = "A-200" : t.GesamtBrutto = ermaessigt : t.ColUmsatzDetail_Fill("2")
        t.ReAdresse = "Kunde" : t.KdnNr = "KD-5" : t.ColUmsatzReDetail_Fill("1")
    End Sub

    Private Function Speichern(id As String, Optional belegArt As Byte = 0, Optional kasse As String = "K1") As String
        Verkauf(id, 11.9, 5.35)
        Return t.TresorUmsatzSave(belegArt, kasse, 3, 0, False, "", 102)
    End Function

    <Fact>
    Public Sub AccTresorCon_Open_FehlendeDateiOhneMeldung()
        Dim t2 As New TresorUmsatz
        Assert.False(t2.AccTresorCon_Open(Path.Combine(dir, "fehlt.accdb"), dir))
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub TresorUmsatzSave_VerkaufMitZweiPositionenUndRechnungsdaten()
        Verkauf("U-1", 11.9, 5.35)
        Dim lfd, fast As Integer
        ' The first type 0 receipt gets number 1. The ByRef arguments come back with the new
        ' tblBelegNr LfdID 1 and the value 10.
        Assert.Equal("1-" & jj & "-3", t.TresorUmsatzSave(0, "K1", 3, 0, False, "", 102, 0, lfd, fast))
        Assert.Equal({1, 10}, {lfd, fast})
        Assert.Equal("1|1-" & jj & "-3|0|K1|False|U-1", Q("SELECT LfdID, BelegNr, BelegSelect, KassenID, Demo, UmsatzID FROM tblBelegNr"))
        Assert.StartsWith("Umsatz vom: ", Q("SELECT Status FROM tblBelegNr"))
        ' UmsatzSignatur is read from the object after the save, so the save sets the signature it
        ' stores.
        Assert.Equal("1-" & jj & "-3|" & Today.ToString("yyyy-MM-dd") & " 00:00:00|11.9|5.35|K1|3|" & t.UmsatzSignatur,
                     Q("SELECT Bon_ReNr, Rechnungsdatum, UmBruttoVollMwSt, UmBruttoRedMwSt, KassenID, TSE_ID, UmsatzSignatur FROM tblUmsatz"))
        Assert.Equal("U-1|A-100|11.9|1;U-1|A-200|5.35|2", Q("SELECT U_ID, ArtikelNr, GesamtBrutto, TaxDetailID FROM tblUmsatz_Detail"))
        Assert.Equal("U-1|Kunde|KD-5", Q("SELECT U_ID, ReAdresse, KdnNr FROM tblUmsatz_ReDetails"))
        ' The sales log is one text file per day, named with the current date as ddMMyyyy.
        Dim logText = File.ReadAllText(Path.Combine(dir, "DatLogs", "UmsatzLog" & Format(Now, "ddMMyyyy") & ".txt"))
        Assert.Contains("UmsatzID:  U-1", logText)
        Assert.Contains("Umsatzdaten erfolgreich verarbeitet", logText)
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub TresorUmsatzSave_StornoVermerktBeideBelege()
        Speichern("U-1")
        Verkauf("U-2", -11.9, -5.35)
        ' A storno sale with the reference "U-1" takes the next number, 2, and sets Storno on both
        ' rows.
        Assert.Equal("2-" & jj & "-3", t.TresorUmsatzSave(0, "K1", 3, 0, True, "U-1", 102))
        Assert.Equal("U-1|1;U-2|1", Q("SELECT Umsatz_ID, Storno FROM tblUmsatz ORDER BY Umsatz_ID"))
    End Sub

    ' Type 0 counts per register, types 1 and 2 across registers, each on its own; the fed-back
    ' FastSelect keeps the count of its own type.
    <Fact>
    Public Sub TresorUmsatzSave_NummernkreiseDerBelegArten()
        Assert.Equal("1-" & jj & "-3", Speichern("U-1", 0, "K1"))
        Assert.Equal("1-" & jj & "-3", Speichern("U-2", 0, "K2"))
        Verkauf("U-3", 1, 0)
        Dim lfd, fast As Integer
        ' Two type 0 saves came first, yet type 1 starts at 1, and 11 comes back as the value fed
        ' into the next call.
        Assert.Equal("1-" & jj & "R", t.TresorUmsatzSave(1, "K1", 3, 0, False, "", 102, 0, lfd, fast))
        Assert.Equal(11, fast)
        Verkauf("U-4", 1, 0)
        ' Fed 11 and run on register K2, type 1 still continues at 2 because it does not count per
        ' register.
        Assert.Equal("2-" & jj & "R", t.TresorUmsatzSave(1, "K2", 3, 0, False, "", 102, fast))
        Assert.Equal("1-" & jj & "AVR", Speichern("U-5", 2))
        ' Types 1 and 2 in between leave K1's type 0 count at 2.
        Assert.Equal("2-" & jj & "-3", Speichern("U-6", 0, "K1"))
    End Sub

    ' A number from last year restarts the count at lNrnKreis + 1; numbers flagged as demo data no longer count.
    <Fact>
    Public Sub TresorUmsatzSave_JahreswechselUndDemoNummern()
        Speichern("U-1")
        ' Moving every creation date back 366 days makes the stored number look like last year's.
        TestDatenbanken.Ausfuehren(db, "UPDATE tblBelegNr SET ErstellDatum = ErstellDatum - 366")
        Verkauf("U-2", 1, 0)
        ' With 100 as the fifth argument the count restarts at 101.
        Assert.Equal("101-" & jj & "-3", t.TresorUmsatzSave(0, "K1", 3, 100, False, "", 102))
        t.DBTresor_DemoVermerk()
        ' After the demo mark the earlier numbers no longer count and numbering starts at 1 again.
        Assert.Equal("1-" & jj & "-3", Speichern("U-3"))
        ' The sale saved after the mark has an empty DemoDaten, while the two before read True.
        Assert.Equal("True;True;", Q("SELECT DemoDaten FROM tblUmsatz ORDER BY Umsatz_ID"))
    End Sub

    <Fact>
    Public Sub TresorUmsatzSave_DefekteDatenbankNimmtKeineNummer()
        ' Without this index the integrity check fails before a number is taken.
        TestDatenbanken.Ausfuehren(db, "DROP INDEX [tblBelegNr_ErstellDatum]")
        Verkauf("U-1", 1, 0)
        Assert.Equal("Error", t.TresorUmsatzSave(0, "K1", 3, 0, False, "", 102))
        ' No tblBelegNr row is written when the save returns "Error".
        Assert.Equal("", Q("SELECT LfdID FROM tblBelegNr"))
        Assert.Contains("Datenbankintegrität", w.AllText)
        Assert.Contains("Fehler in Tabellen-Indizies", File.ReadAllText(Path.Combine(dir, "DBError.txt")))
    End Sub

    ' A lost relationship fails the structure check; Relationships_TresorReNew lays it anew.
    <Fact>
    Public Sub Relationships_TresorReNew_StelltBeziehungWiederHer()
        Assert.True(t.TresorDB_StatusOK(102))
        ' The table is rebuilt with the same name but no relationship to tblUmsatz, so only the
        ' relationship part of the check can fail.
        TestDatenbanken.Ausfuehren(db, "ALTER TABLE tblUmsatz_ReDetails RENAME TO alt; CREATE TABLE tblUmsatz_ReDetails (U_ID TEXT(50), ReAdresse LONGTEXT, LfdID INTEGER PRIMARY KEY AUTOINCREMENT);" &
                                   "INSERT INTO tblUmsatz_ReDetails SELECT U_ID, ReAdresse, LfdID FROM alt; DROP TABLE alt;" &
                                   "CREATE INDEX a1 ON tblUmsatz_ReDetails (U_ID); CREATE INDEX a2 ON tblUmsatz_ReDetails (ReAdresse); CREATE INDEX a3 ON tblUmsatz_ReDetails (LfdID)")
        Assert.False(t.TresorDB_StatusOK(102))
        Assert.Contains("Fehler in Tabellen-Beziehungen", File.ReadAllText(Path.Combine(dir, "DBError.txt")))
        ' The folder is passed with a trailing backslash because the file name is passed on its
        ' own.
        Assert.True(t.Relationships_TresorReNew(dir & "\", 0, "DatUmsatz_Tresor.accdb", "tblUmsatz_tblUmsatzReDetails", "tblUmsatz", "tblUmsatz_ReDetails", "Umsatz_ID", "U_ID"))
        Assert.True(t.TresorDB_StatusOK(102))
        ' A second call also returns True once the relationship exists.
        Assert.True(t.Relationships_TresorReNew(dir & "\", 0, "DatUmsatz_Tresor.accdb", "tblUmsatz_tblUmsatzReDetails", "tblUmsatz", "tblUmsatz_ReDetails", "Umsatz_ID", "U_ID"))
    End Sub

    <Fact>
    Public Sub TresorUmsatzSave_OhneDatLogsMeldetUndSpeichert()
        Directory.Delete(Path.Combine(dir, "DatLogs"), True)
        Assert.Equal("1-" & jj & "-3", Speichern("U-1"))
        ' The missing folder raises a message, but the sale is stored all the same.
        Assert.Contains("\DatLogs existiert nicht", w.AllText)
        Assert.Equal("U-1", Q("SELECT Umsatz_ID FROM tblUmsatz"))
    End Sub

    <Fact>
    Public Sub TSE_KassenBeleg_BelegString()
        Dim s As String = "leer"
        ' Without a queued header the call returns False and leaves the string untouched.
        Assert.False(t.TSE_KassenBeleg(s))
        Assert.Equal("leer", s)
        Verkauf("U-1", 10, 5.5)
        Assert.True(t.TSE_KassenBeleg(s))
        ' The amounts use a point and two decimals despite the German culture: 10.00 plus 5.50
        ' gives 15.50, and BarUnbar 1 gives "Bar".
        Assert.Equal("Beleg^10.00_5.50_0.00_0.00_0.00^15.50:Bar", s)
        ' a second header: the string holds the amounts of one header, as it holds its payment
        t.UmBruttoVollMwSt = 4 : t.UmBruttoRedMwSt = 0 : t.BarUnbar = 0 : t.ColUmsatzStamm_Fill("2")
        Assert.True(t.TSE_KassenBeleg(s))
        ' Only header "2" shows: 4.00 rather than 19.50 in total, and BarUnbar 0 gives "Unbar".
        Assert.Equal("Beleg^4.00_0.00_0.00_0.00_0.00^4.00:Unbar", s)
    End Sub

    <Fact>
    Public Sub UmsatzAVCheck_Execute_MarkiertAbgebrochenenBeleg()
        Speichern("U-1")
        t.ColUmsatzAVCheck_Anlegen()
        t.UmsatzID = "U-1" : t.UmsatzSignatur = "Abbruch" : t.UmsatzArt = 5 : t.ColUmsatzAVCheck_Fill("1")
        ' The marked sale's number becomes its count with "-Err", the queued signature replaces
        ' the stored one, and the detail rows' Zahlungsart is set to 0.
        t.UmsatzAVCheck_Execute()
        Assert.Equal("1-Err|Abbruch|0|True", Q("SELECT Bon_ReNr, UmsatzSignatur, UmsatzArt, DBSaveErr FROM tblUmsatz"))
        Assert.Equal("0;0", Q("SELECT Zahlungsart FROM tblUmsatz_Detail"))
    End Sub

    <Fact>
    Public Sub UmsatzDBErr_Mark_MarkiertBelegUndNummer()
        Dim lfd As Integer
        Verkauf("U-1", 1, 0)
        t.TresorUmsatzSave(0, "K1", 3, 0, False, "", 102, 0, lfd)
        ' The LfdID returned by the save ties the reason to the matching tblBelegNr row, whose
        ' Status then starts with it.
        t.UmsatzDBErr_Mark("U-1", "TSE-Ausfall", lfd)
        Assert.Equal("1-Err|TSE-Ausfall|TSE-Ausfall|True", Q("SELECT Bon_ReNr, UmsatzSignatur, TSE_Error, DBSaveErr FROM tblUmsatz"))
        Assert.Equal("0;0", Q("SELECT Zahlungsart FROM tblUmsatz_Detail"))
        Assert.StartsWith("TSE-Ausfall - ", Q("SELECT Status FROM tblBelegNr"))
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub DBTresor_KartenArt_UndReAdresseChange()
        Speichern("U-1")
        t.DBTresor_KartenArt("U-1", 2)
        ' Both detail rows of U-1 get the card type 2.
        Assert.Equal("2;2", Q("SELECT UZA FROM tblUmsatz_Detail"))
        t.UmsatzID = "U-1" : t.ReAdresse = "Muster GmbH" : t.KdnFirma = "Muster GmbH" : t.KdnName = "Muster" : t.KdnOrt = "Berlin"
        t.DBTresor_ReAdresseChange()
        ' KdnNr was not set on the object and keeps its stored value KD-5.
        Assert.Equal("Muster GmbH|Muster GmbH|Muster|Berlin|KD-5", Q("SELECT ReAdresse, KdnFirma, KdnName, KdnOrt, KdnNr FROM tblUmsatz_ReDetails"))
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub DBTresor_DemoVermerk_LaesstDatenuebernahmeStehen()
        Speichern("U-1")
        TestDatenbanken.Ausfuehren(db, "INSERT INTO tblBelegNr (BelegNr, Status) VALUES ('7', 'Datenübernahme')")
        t.DBTresor_DemoVermerk()
        Assert.Equal("True", Q("SELECT DemoDaten FROM tblUmsatz"))
        ' The inserted "Datenübernahme" row keeps Demo False, while the sale's number row is
        ' flagged.
        Assert.Equal("True;False", Q("SELECT Demo FROM tblBelegNr ORDER BY LfdID"))
    End Sub

    <Fact>
    Public Sub Fehlerlogs_SchreibenZeilen()
        t.DBTresor_UmsatzErrorLog("1-26-3", "Fehlertext", "tblUmsatz")
        t.DBTresor_BelegReErrorLog("Anna", "Grund", "0", 5, 4)
        Assert.Equal("1-26-3|Fehlertext|tblUmsatz|" & Today.ToString("yyyy-MM-dd"), Q("SELECT BelegNr, ErrorDescription, ErrorTable, Format(ErrorTime, 'yyyy-MM-dd') FROM tblUmsatzErrorLog"))
        Assert.Equal("Anna|Grund|0|5|4", Q("SELECT UserName, FehlerGrund, BelegArt, BelegRe_Tresor, BelegRe_DB FROM tblBelegReNr_Error"))
    End Sub

    <Fact>
    Public Sub Tagesabschluss_MitTSEDatenUndProcessData()
        t.ColTagesabschluss_Anlegen() : t.ColTSE_Anlegen()
        t.TID = "TA-1" : t.PCID = "PC1" : t.UserID = 1 : t.TagesDatum = #3/2/2026# : t.KassenID = "K1" : t.Barverkauf = 127.25
        t.TAHash = "HASH-1" : t.TANr = 4 : t.ErstellArt = 1 : t.TATimeStamp = #3/2/2026 18:00:00# : t.ColTagesabschluss_Fill("1")
        t.TSEID = 3 : t.TSESignatur = "SIG-TA" : t.TSEProcessData = "vorher" : t.ColTSE_Fill("1")
        t.Tresor_TagesabschlussDatenAdd(102)
        ' The process data given here replaces the "vorher" value added with the day's closing.
        Assert.True(t.SaveLogTSE_ProcessData(db, "TA-1", "Kassenabschluss^127.25"))
        Assert.Equal("TA-1|2026-03-02 00:00:00|127.25|HASH-1|4|1|K1|3|SIG-TA|Kassenabschluss^127.25|2026-03-02 18:00:00",
                     Q("SELECT TID, Tagesdatum, Barverkauf, TAHash, TANr, ErstellArt, KassenID, TSE_ID, TSE_Signatur, TSE_ProcessData, Zeitstempel FROM tblTageabschluss"))
        Assert.Equal("HASH-1", t.TAHashWert_InTable("TA-1"))
        ' An unknown TID returns "Error" instead of a hash.
        Assert.Equal("Error", t.TAHashWert_InTable("TA-2"))
        Assert.Empty(w.Texts)
    End Sub

    ' Sums per sale and payment type of one day; TAHashCheck_KassenID narrows to a register (and user).
    <Fact>
    Public Sub TAHashCheck_SummenJeBelegDesTages()
        Speichern("U-1")
        Speichern("U-2", 0, "K2")
        Verkauf("U-3", 7, 0, Today.AddDays(-1))
        t.TresorUmsatzSave(0, "K1", 3, 0, False, "", 102)
        ' U-3 is dated yesterday, so two of the three sales count for today.
        Assert.Equal(2, t.TAHashCheck(Today))
        t.ColTACheck_Read(2)
        Assert.Equal({"U-2", "PC1"}, {t.TAUmsatzID, t.TAPCID})
        ' U-2's total is 11.9 plus 5.35, 17.25, from its two lines.
        Assert.Equal({17.25, 1, 2}, {t.TAGesamtBetrag, t.TAZahlungsart, t.TACountAritkel})
        ' Verkauf always stores K1 in the header, so U-2 is moved to K2 here for the register
        ' filter.
        TestDatenbanken.Ausfuehren(db, "UPDATE tblUmsatz SET KassenID = 'K2' WHERE Umsatz_ID = 'U-2'")
        Assert.Equal(1, t.TAHashCheck_KassenID(0, Today, 1, "K2"))
        ' With 1 as the first argument and user 9, nothing matches on K2.
        Assert.Equal(0, t.TAHashCheck_KassenID(1, Today, 9, "K2"))
        Assert.Equal(1, t.TAHashCheck_KassenID(0, Today.AddDays(-1), 1, "K1"))
    End Sub

    <Fact>
    Public Sub DBUmsatz_KonsistCheck_LegtAnUndAktualisiert()
        Assert.True(t.DBUmsatz_KonsistCheck("PC1"))
        Dim erst = Q("SELECT PCID, LfdID FROM tblDBKonsistenz_Check")
        ' Moving the stored time stamp far back lets the second call show an update to today.
        TestDatenbanken.Ausfuehren(db, "UPDATE tblDBKonsistenz_Check SET dTimeStamp = 1")
        Assert.True(t.DBUmsatz_KonsistCheck("PC1"))
        ' The first call created a single row for PC1 with LfdID 1, and the second updates that
        ' row rather than adding one.
        Assert.Equal("PC1|1", erst)
        Assert.Equal("PC1|1|" & Today.ToString("yyyy-MM-dd"), Q("SELECT PCID, LfdID, Format(dTimeStamp, 'yyyy-MM-dd') FROM tblDBKonsistenz_Check"))
    End Sub

End Class
