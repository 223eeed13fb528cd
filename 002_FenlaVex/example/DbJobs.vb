Imports FenlaVex

''' <summary>
''' The sales jobs as the front end calls them through TresorUmsatz: a sale with two lines and
''' invoice details, a cancellation, numbers of the other receipt types, the marks and corrections
''' after a save, the error logs, the daily closing and its checks, and the relationship repair.
''' The databases are copies of those the build made from the shipped schema scripts
''' (Datenbanken\ next to this program); the text log goes to DatLogs\ in the working folder.
''' </summary>
Module DbJobs

    ''' <summary>The folder Datenbanken\ in the working folder, with copies of the databases the build made.</summary>
    Public Function Datenbanken(baseDir As String) As String
        Dim dbDir As String = Path.Combine(baseDir, "Datenbanken")
        Directory.CreateDirectory(dbDir)
        For Each f In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Datenbanken"))
            If Not File.Exists(Path.Combine(dbDir, Path.GetFileName(f))) Then File.Copy(f, Path.Combine(dbDir, Path.GetFileName(f)))
        Next
        Return dbDir
    End Function

    Public Sub Run(baseDir As String)
        Dim dbDir As String = Datenbanken(baseDir)
        Directory.CreateDirectory(Path.Combine(baseDir, "DatLogs"))
        Dim tresor = Path.Combine(dbDir, "DatUmsatz_Tresor.accdb")

        Console.WriteLine("== TresorUmsatz")
        Dim t As New TresorUmsatz
        Console.WriteLine("AccTresorCon_Open = " & t.AccTresorCon_Open(tresor, baseDir))
        Console.WriteLine("TresorDB_StatusOK = " & t.TresorDB_StatusOK(102))

        ' A receipt of register 3 with two lines and invoice details.
        Dim id1 = Verkauf(t, "U-1", 11.9, 5.35)
        Dim lfd, fast As Integer
        Dim nr = t.TresorUmsatzSave(0, "K1", 3, 0, False, "", 102, 0, lfd, fast)
        Console.WriteLine($"TresorUmsatzSave(Beleg) = {nr}, tblBelegNr.LfdID {lfd}, FastSelect {fast}, Signatur {t.UmsatzSignatur}, gespeichert {t.DBTresorSaveDateTime:dd.MM.yyyy HH:mm:ss}")
        Dim outZahlung As String = Nothing
        Console.WriteLine("TSE_KassenBeleg = " & t.TSE_KassenBeleg(outZahlung) & ": " & outZahlung)

        ' The cancellation of that receipt.
        Verkauf(t, "U-2", -11.9, -5.35)
        Console.WriteLine("TresorUmsatzSave(Storno von U-1) = " & t.TresorUmsatzSave(0, "K1", 3, 0, True, id1, 102, fast))
        ' Invoice numbers (BelegArt 1, then with the returned FastSelect) and a number of type 2.
        Verkauf(t, "U-3", 100, 0)
        Dim r1 = t.TresorUmsatzSave(1, "K1", 3, 0, False, "", 102, 0, lfd, fast)
        Verkauf(t, "U-4", 50, 0)
        Dim r2 = t.TresorUmsatzSave(1, "K1", 3, 0, False, "", 102, fast, lfd)
        Verkauf(t, "U-5", 20, 0)
        Console.WriteLine($"TresorUmsatzSave(BelegArt 1) = {r1}, {r2}; (BelegArt 2) = {t.TresorUmsatzSave(2, "K1", 3, 0, False, "", 102)}")
        Console.WriteLine("Textlog: " & File.ReadAllLines(Path.Combine(baseDir, "DatLogs", "UmsatzLog" & Format(Now, "ddMMyyyy") & ".txt")).Count(Function(l) l.StartsWith("Umsatzdaten erfolgreich")) & " erfolgreiche Speicherungen")

        ' Closing: the sales of today per payment type.
        Console.WriteLine("TAHashCheck(heute) = " & t.TAHashCheck(Today) & ", TAHashCheck_KassenID(K1) = " & t.TAHashCheck_KassenID(0, Today, 1, "K1"))
        t.ColTACheck_Read(1)
        Console.WriteLine($"ColTACheck_Read(1): {t.TAUmsatzID} {t.TAGesamtBetrag:0.00} Zahlungsart {t.TAZahlungsart}, {t.TACountAritkel} Artikel")

        ' Marks and corrections after a save.
        t.ColUmsatzAVCheck_Anlegen()
        t.UmsatzID = "U-3" : t.UmsatzSignatur = "Abbruch TSE" : t.ColUmsatzAVCheck_Fill("1")
        t.UmsatzAVCheck_Execute()
        t.UmsatzDBErr_Mark("U-4", "Speicherfehler", lfd)
        t.DBTresor_KartenArt("U-5", 2)
        t.UmsatzID = "U-1" : t.ReAdresse = "Muster GmbH, Hauptstr. 1, 12345 Berlin" : t.KdnFirma = "Muster GmbH" : t.KdnOrt = "Berlin"
        t.DBTresor_ReAdresseChange()
        t.DBTresor_UmsatzErrorLog(nr, "Beispielfehler", "tblUmsatz")
        t.DBTresor_BelegReErrorLog("Anna", "Beispiel", "0", 5, 4)
        Console.WriteLine("UmsatzAVCheck_Execute, UmsatzDBErr_Mark, DBTresor_KartenArt, DBTresor_ReAdresseChange, Fehlerlogs: ausgeführt")
        Console.WriteLine("TAHashCheck(heute) nach den Markierungen = " & t.TAHashCheck(Today))

        ' The daily closing with its TSE data.
        t.ColTagesabschluss_Anlegen() : t.ColTSE_Anlegen()
        t.TID = "TA-" & Format(Today, "yyyyMMdd") : t.PCID = "PC1" : t.UserID = 1 : t.TagesDatum = Today : t.KassenID = "K1"
        t.Barverkauf = 127.25 : t.KassenBestandAlt = 100 : t.KassenBestandNeu = 227.25 : t.TAHash = "HASH-1" : t.TANr = 1 : t.ErstellArt = 1
        t.TATimeStamp = Now : t.ColTagesabschluss_Fill("1")
        t.TSEID = 3 : t.TSESignatur = "SIG-TA" : t.TSETransactionNo = 20 : t.TSEProcessTypeID = 2 : t.ColTSE_Fill("1")
        t.Tresor_TagesabschlussDatenAdd(102)
        Console.WriteLine("Tresor_TagesabschlussDatenAdd: ausgeführt; TAHashWert_InTable = " & t.TAHashWert_InTable("TA-" & Format(Today, "yyyyMMdd")) &
                          ", unbekannt = " & t.TAHashWert_InTable("TA-0"))
        Console.WriteLine("SaveLogTSE_ProcessData = " & t.SaveLogTSE_ProcessData(tresor, "TA-" & Format(Today, "yyyyMMdd"), "Kassenabschluss^127.25"))
        Console.WriteLine("DBUmsatz_KonsistCheck(PC1) = " & t.DBUmsatz_KonsistCheck("PC1") & ", noch einmal = " & t.DBUmsatz_KonsistCheck("PC1"))
        Console.WriteLine("Relationships_TresorReNew(vorhanden) = " &
                          t.Relationships_TresorReNew(dbDir & "\", 0, "DatUmsatz_Tresor.accdb", "RS_tblUmsatztblUmsatz_Detail", "tblUmsatz", "tblUmsatz_Detail", "Umsatz_ID", "U_ID"))
        t.DBTresor_DemoVermerk()
        Console.WriteLine("DBTresor_DemoVermerk: ausgeführt; nächste Belegnummer = " & Verkauf(t, "U-6", 1, 0) & " -> " & t.TresorUmsatzSave(0, "K1", 3, 0, False, "", 102))
        t.AccTresorCon_Close()
    End Sub

    ''' <summary>Fills one header (cash payment) with its TSE data, two lines and invoice details.</summary>
    Private Function Verkauf(t As TresorUmsatz, id As String, voll As Double, ermaessigt As Double) As String
        t.ColUmsatzStamm_Anlegen() : t.ColUmsatzDetail_Anlegen() : t.ColUmsatzReDetail_Anlegen() : t.ColTSE_Anlegen()
        t.UmsatzID = id : t.ReDatum = Today : t.Umsatzzeit = Now : t.PCID = "PC1" : t.UserID = 1 : t.ReJahr = Today.Year
        t.KassenID = "K1" : t.UmBruttoVollMwSt = voll : t.UmBruttoRedMwSt = ermaessigt : t.BarUnbar = 1 : t.StammID = 1
        t.ColUmsatzStamm_Fill("1")
        t.TSEID = 3 : t.TSESignatur = "SIG-" & id : t.TSETransactionNo = 10 : t.TSESerialNo = "SN-1" : t.TSEStartTrans = Now : t.TSEFinishTrans = Now
        t.ColTSE_Fill("1")
        t.UmDetailID = id : t.UmDetailGuid = id & "-1" : t.ArtikelNr = "A-100" : t.Artikelbezeichnung = "Kaffee" : t.Menge = 1
        t.GesamtBrutto = voll : t.MwStID = 1 : t.Zahlungsart = 1 : t.ColUmsatzDetail_Fill("1")
        t.UmDetailGuid = id & "-2" : t.ArtikelNr = "A-200" : t.Artikelbezeichnung = "Brötchen" : t.Menge = 2
        t.GesamtBrutto = ermaessigt : t.MwStID = 2 : t.ColUmsatzDetail_Fill("2")
        t.ReAdresse = "Kunde" : t.KdnNr = "KD-5" : t.Zahlungsinfo = "bar" : t.LiefDatum = Today : t.ColUmsatzReDetail_Fill("1")
        Return id
    End Function

End Module
