Imports System.Data
Imports System.Data.OleDb
Imports FenlaVex

' TresorDB_Update: the queues with Update_UserIDKorrektur, CopyDBTable and each Tresor_UpdateNNNN
' step from the state before it (built here, only the tables the step touches) to the state after it.
Public Class TresorDBUpdateTests
    Implements IDisposable

    ''' <summary>
    ''' The tests pass each Tresor_UpdateNNNN only the path of one of these files (mostly B). As the
    ''' tests show, the update reaches the other databases by these names in the same folder, so
    ''' every test creates them under P.
    ''' </summary>
    Private Const B = "DatUmsatz_Tresor.accdb", D = "DatDaten_be.mdb", U = "DatUmsatz_be.mdb", L = "DatLog.accdb"
    ''' <summary>
    ''' Each test gets its own folder, and Dispose removes it, so database files never carry over
    ''' from one test to the next.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "dbu_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' A new updater for each test means its queues (colUpdate, colKassenID, colTaxCheck) begin
    ''' empty unless the test fills them.
    ''' </summary>
    Private ReadOnly upd As New TresorDB_Update
    ''' <summary>
    ''' The watcher exists for the whole test, so it records every dialog the updater raises. Tests
    ''' assert on w.Texts to tell a silent success from a reported error.
    ''' </summary>
    Private ReadOnly w As New DialogWatcher()

    ' Columns of the daily closing as Tresor_Update2031 copies them (state after 2017).
    Private Shared ReadOnly TA As String = "TANr Integer, PCID Text(50), KBestandAlt Currency, KBestandNeu Currency, Tagesdatum Date, Erledigt Byte, " &
        String.Join(", ", {"Barverkauf", "BezahlteRechnung", "SonstBareinnahmen", "Barentnahme", "Kassenentnahme", "Sollbestand", "IstBestand", "Kassendifferenz", "EntnahmeBank"}.Select(Function(c) c & " Currency")) &
        ", UserID Integer, " & String.Join(", ", Enumerable.Range(1, 8).Select(Function(i) "Muenze" & i & " Integer").Concat(Enumerable.Range(1, 7).Select(Function(i) "Schein" & i & " Integer"))) &
        ", Kartenzahlungen Currency, TAHash Text(255), TID Text(25), Verified Text(150), ErstellArt Byte"

    Public Sub New()
        ' The folder must exist before Db writes the first file into it.
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The watcher is disposed before the folder is deleted. A failed delete, for example of a
        ' file that is still open, is ignored so that it cannot fail the test.
        w.Dispose()
        Try : Directory.Delete(dir, True) : Catch : End Try
    End Sub

    Private Function P(db As String) As String
        Return Path.Combine(dir, db)
    End Function

    ' Makes the database file if it is missing and runs the statements (separated by ";") on it; wert binds
    ' to a placeholder in them.
    Private Function Db(f As String, Optional sql As String = "", Optional wert As Object = Nothing) As String
        ' A missing file is created with zero bytes and then opened as it is. The step under test
        ' then creates its own tables in it. Db(L) with no SQL does only this.
        If Not File.Exists(P(f)) Then File.WriteAllBytes(P(f), New Byte() {})
        Using c As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & P(f))
            c.Open()
            ' Statements are split on every ";", so a literal in them must not contain one. Empty
            ' pieces are skipped, which lets setup strings such as B2034 end with ";".
            For Each s In sql.Split(";"c).Where(Function(x) x.Trim() <> "")
                Using cmd As New OleDbCommand(s, c)
                    ' When wert is given, the parameter is added to every statement. OleDb binds
                    ' parameters by position, not by name, which is why @Heute in Update2035
                    ' receives Date.Today.
                    If wert IsNot Nothing Then cmd.Parameters.Add(New OleDbParameter("@Wert", wert))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return P(f)
    End Function

    Private Function Tab(db As String, sql As String) As DataTable
        Dim t As New DataTable
        Using c As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & P(db)), da As New OleDbDataAdapter(sql, c)
            ' Fill opens and closes the connection on its own, so no file stays open after Tab
            ' returns.
            da.Fill(t)
        End Using
        Return t
    End Function

    ' The rows of a query as "a|b;c|d" (Null as "").
    Private Function Q(db As String, sql As String) As String
        ' Q formats dates as yyyy-MM-dd HH:mm:ss and numbers in invariant culture, so 10.7 never
        ' becomes 10,7. Rows U1/4 and U2/0 give "U1|4;U2|0", and no rows give "".
        Return String.Join(";", Tab(db, sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(IsDBNull(v), "", If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd HH:mm:ss"), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))))))
    End Function

    Private Function Cols(db As String, table As String) As String()
        ' WHERE 1=0 returns no rows but keeps the column schema. This lets tests compare column
        ' names and counts even on empty tables.
        Return Tab(db, "SELECT * FROM " & table & " WHERE 1=0").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
    End Function

    Private Function Tables(db As String) As String()
        Using c As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & P(db))
            c.Open()
            ' The fourth restriction, "TABLE", limits the list to user tables, so system tables do
            ' not count when a test expects an exact or empty list.
            Return c.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"}).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("TABLE_NAME"))).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub UserIDKorrektur_SchreibtDieGereihtenUserIDs()
        Db(B, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), UserID Integer); INSERT INTO tblUmsatz VALUES ('U1', 0); INSERT INTO tblUmsatz VALUES ('U2', 0); INSERT INTO tblUmsatz VALUES ('U3', 0)")
        ' Empties the queue before it is filled, so only the two pairs queued below are applied.
        upd.ColUpdate_New()
        ' Each Fill queues the current UmsatzID and UserID under the given key. U2 is never
        ' queued, so it must keep its 0.
        upd.UmsatzID = "U1" : upd.UserID = 4 : upd.ColUpdate_Fill("1")
        upd.UmsatzID = "U3" : upd.UserID = 6 : upd.ColUpdate_Fill("2")
        upd.Update_UserIDKorrektur(P(B))
        Assert.Equal("U1|4;U2|0;U3|6", Q(B, "SELECT Umsatz_ID, UserID FROM tblUmsatz ORDER BY Umsatz_ID"))
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub Warteschlangen_DoppelterSchluesselWirdGemeldetUndNichtAufgenommen()
        ' Each second Fill with the same key "1" raises one dialog and adds nothing. Across the
        ' three queues this gives 3 dialogs and one entry in each queue.
        upd.UmsatzID = "U1" : upd.UserID = 4 : upd.ColUpdate_Fill("1") : upd.ColUpdate_Fill("1")
        upd.PCIndex = "PC1" : upd.KassenID = "K1" : upd.ColKassenID_Fill("1") : upd.ColKassenID_Fill("1")
        upd.TaxTresorID = 3 : upd.ColTaxCheck_Fill("1") : upd.ColTaxCheck_Fill("1")
        Assert.Equal({1, 1, 1}, {upd.colUpdate.Count, upd.colKassenID.Count, upd.colTaxCheck.Count})
        Assert.Equal(3, w.Texts.Count)
        upd.ColUpdate_New()
        ' Only colUpdate is checked after ColUpdate_New.
        Assert.Equal(0, upd.colUpdate.Count)
    End Sub

    <Fact>
    Public Sub UserIDKorrektur_FehlendeDatenbankWirdGemeldet()
        ' A database that does not exist is reported in one dialog and is not created.
        upd.Update_UserIDKorrektur(P(B))
        Assert.Single(w.Texts)
        Assert.False(File.Exists(P(B)))
    End Sub

    <Fact>
    Public Sub CopyDBTable_KopiertTabelleUndMeldetVorhandenesZiel()
        Db(D, "CREATE TABLE tblDtsProtokoll (Bezeichner Text(50), DTSID Long); INSERT INTO tblDtsProtokoll VALUES ('A-1', 7)")
        Db(L)
        Assert.True(upd.CopyDBTable(P(D), "tblDtsProtokoll", P(L), "tblDtsKopie"))
        Assert.Equal("A-1|7", Q(L, "SELECT Bezeichner, DTSID FROM tblDtsKopie"))
        ' The second copy finds tblDtsKopie already in the target and returns False. Its single
        ' dialog is the only one in this test.
        Assert.False(upd.CopyDBTable(P(D), "tblDtsProtokoll", P(L), "tblDtsKopie"))
        Assert.Single(w.Texts)
    End Sub

    <Fact>
    Public Sub Update2013_LegtBelegNrAnUndUebernimmtDieZaehler()
        Db(D, "CREATE TABLE tblOptionen_User (KassenID Text(50), AktBonNr Long, KassenNr Integer); INSERT INTO tblOptionen_User VALUES ('K1', 120, 1); INSERT INTO tblOptionen_User VALUES ('K2', 0, 2);" &
              "CREATE TABLE tblOptionen (AktReNr Long); INSERT INTO tblOptionen VALUES (55)")
        Db(B)
        Assert.True(upd.Tresor_Update2013(P(B)))
        ' K1's AktBonNr 120 becomes a row with BelegSelect 0. K2, whose counter is 0, gets no row.
        ' The invoice counter 55 becomes the row with KassenID "0", KassenNr 0 and BelegSelect 1.
        Assert.Equal("120|K1|1|0;55|0|0|1", Q(B, "SELECT BelegID, KassenID, KassenNr, BelegSelect FROM tblBelegNr ORDER BY LfdID"))
        Assert.StartsWith("Datenübernahme zum ", Q(B, "SELECT Status FROM tblBelegNr WHERE BelegSelect = 1"))
        Assert.Equal(5, Cols(B, "tblUmsatzErrorLog").Length)
    End Sub

    <Fact>
    Public Sub Update2014_FuegtAutoRoundBuAn()
        Db(B, "CREATE TABLE tblUmsatz_Detail (U_ID Text(50), Tresor_LfdDtsNr Counter CONSTRAINT PrimaryKey PRIMARY KEY); INSERT INTO tblUmsatz_Detail (U_ID) VALUES ('U1')")
        Assert.True(upd.Tresor_Update2014(P(B)))
        Assert.Contains("AutoRoundBu", Cols(B, "tblUmsatz_Detail"))
    End Sub

    <Fact>
    Public Sub Updates_ZweiterLaufMeldetDenFehlerUndGibtFalse()
        Db(B, "CREATE TABLE tblUmsatz_Detail (U_ID Text(50))")
        ' Each step succeeds once. The repeat at 266 and 267 fails because the column or table is
        ' already there, giving False and one dialog per step. Callers must therefore not rerun a
        ' step on the same file.
        Assert.True(upd.Tresor_Update2014(P(B)))
        Assert.True(upd.Tresor_Update2030(P(B)))
        Assert.False(upd.Tresor_Update2014(P(B)))
        Assert.False(upd.Tresor_Update2030(P(B)))
        Assert.Equal(2, w.Texts.Count)
    End Sub

    <Fact>
    Public Sub Update2016_KopiertDtsProtokollUndLegtTageabschlussAn()
        Db(D, "CREATE TABLE tblDtsProtokoll (AenderungsDate Date, Bezeichner Text(50), Aenderungen Memo, Typ Byte, Benutzer Text(50), DTSID Long, LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);" &
              "INSERT INTO tblDtsProtokoll (AenderungsDate, Bezeichner, Aenderungen, Typ, Benutzer, DTSID) VALUES (#2019-05-02#, 'A-1', 'Preis', 1, 'PC1', 7)")
        Db(L) : Db(B)
        Assert.True(upd.Tresor_Update2016(P(B)))
        ' The protocol row read from D is written into L, keeping its date, Bezeichner and DTSID.
        Assert.Equal("2019-05-02 00:00:00|A-1|7", Q(L, "SELECT AenderungsDate, Bezeichner, DTSID FROM tblDtsProtokoll"))
        Assert.Equal(35, Cols(B, "tblTageabschluss").Length)
        Db(B, "INSERT INTO tblTageabschluss (PCID) VALUES ('PC1')")
        ' Only PCID was inserted, so the result shows the new table's defaults: 0 for TANr and
        ' KBestandAlt, and Null (printed as "") for TID.
        Assert.Equal("0|0|", Q(B, "SELECT TANr, KBestandAlt, TID FROM tblTageabschluss"))
    End Sub

    <Fact>
    Public Sub Update2017_StempeltBelegNrUndErweitertTageabschluss()
        Db(B, "CREATE TABLE tblBelegNr (BelegID Integer, LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY); INSERT INTO tblBelegNr (BelegID) VALUES (1);" &
              "CREATE TABLE tblTageabschluss (TID Text(25), TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY)")
        Assert.True(upd.Tresor_Update2017(P(B)))
        ' The row that existed before the step gets an UmsatzID starting with "Belegt ab ".
        Assert.StartsWith("Belegt ab ", Q(B, "SELECT UmsatzID FROM tblBelegNr"))
        Db(B, "INSERT INTO tblBelegNr (BelegID) VALUES (2); INSERT INTO tblTageabschluss (TID, Verified, ErstellArt) VALUES ('T1', 'ok', 2)")
        ' A row inserted after the step gets "Fehler", so the step leaves that value as the column
        ' default.
        Assert.Equal("Fehler", Q(B, "SELECT UmsatzID FROM tblBelegNr WHERE BelegID = 2"))
        ' Verified and ErstellArt were added by the step, or this insert would fail.
        Assert.Equal("ok|2", Q(B, "SELECT Verified, ErstellArt FROM tblTageabschluss"))
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub Update2019_MarkiertRetourenUndArchiviertAltdaten()
        Db(B, "CREATE TABLE tblUmsatz_Detail (U_ID Text(50), Artikelbezeichnung Text(100)); INSERT INTO tblUmsatz_Detail VALUES ('U1', 'Umtausch - Hose'); INSERT INTO tblUmsatz_Detail VALUES ('U1', 'Hose');" &
              "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Rechnungsdatum Date); INSERT INTO tblUmsatz VALUES ('T1', #2020-02-01#)")
        Db(U, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Rechnungsdatum Date); INSERT INTO tblUmsatz VALUES ('U0', #2009-05-01#); INSERT INTO tblUmsatz VALUES ('U1', #2019-06-01#); INSERT INTO tblUmsatz VALUES ('U2', #2020-03-01#);" &
              "CREATE TABLE tblUmsatz_Detail (U_ID Text(50), Artikelbezeichnung Text(100)); INSERT INTO tblUmsatz_Detail VALUES ('U1', 'Hemd'); INSERT INTO tblUmsatz_Detail VALUES ('U2', 'Hut');" &
              "CREATE TABLE tblUmsatz_ReDetails (U_ID Text(50)); INSERT INTO tblUmsatz_ReDetails VALUES ('U2'); CREATE TABLE tblDummie_UmVerknüpfung (X Integer); CREATE TABLE tblTagesumsatz (Umsatz_ID Text(50)); CREATE TABLE tblReNrnNew (X Integer);" &
              "CREATE TABLE tblOffeneRechnungen (Offene_ID Text(50)); CREATE TABLE tblOffeneReArtikel (Off_ID Text(50)); CREATE TABLE tblBezahlteRechnungen (ID_Offen Text(50))")
        Db(D, "CREATE TABLE tblTagesabschluss (TID Text(25), Tagesdatum Date); INSERT INTO tblTagesabschluss VALUES ('A1', #2019-07-01#); INSERT INTO tblTagesabschluss VALUES ('A2', #2021-01-01#)")
        Db("DatUmsatz_Archiv.accdb")
        Assert.True(upd.Tresor_Update2019(P(B)))
        ' Only the detail text beginning "Umtausch - " gets Retour = True. The plain "Hose" row of
        ' the same sale does not.
        Assert.Equal("Umtausch - Hose", Q(B, "SELECT Artikelbezeichnung FROM tblUmsatz_Detail WHERE Retour = True"))
        Assert.Equal(7, Cols(B, "tblBelegReNr_Error").Length)
        Assert.Empty(w.Texts)
        Dim a = "DatUmsatz_Archiv.accdb"
        ' Only U1 (2019-06-01) reaches the archive. U0 (2009) and U2 (2020-03-01) do not.
        Assert.Equal("U1", Q(a, "SELECT Umsatz_ID FROM tblUmsatz"))
        ' The details hold U1 and the ReDetails are empty, because the only ReDetails row belongs
        ' to U2, which is not archived.
        Assert.Equal("U1", Q(a, "SELECT U_ID FROM tblUmsatz_Detail") & Q(a, "SELECT U_ID FROM tblUmsatz_ReDetails"))
        Assert.Equal("A1", Q(a, "SELECT TID FROM tblTagesabschluss"))
        ' tblTagesumsatz exists in U, but the step does not create it in the archive.
        Assert.DoesNotContain("tblTagesumsatz", Tables(a))
    End Sub

    <Fact>
    Public Sub Update2019_FehlendesArchivAendertDasErgebnisNicht()
        Db(B, "CREATE TABLE tblUmsatz_Detail (U_ID Text(50), Artikelbezeichnung Text(100))")
        ' With no archive file, the step still returns True and reports the problem in one dialog.
        Assert.True(upd.Tresor_Update2019(P(B)))
        Assert.Single(w.Texts)
    End Sub

    <Fact>
    Public Sub Update2022_SetztDBSaveErrNachDetailanzahl()
        Db(U, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Rechnungsdatum Date); INSERT INTO tblUmsatz VALUES ('U1', #2020-01-10#); INSERT INTO tblUmsatz VALUES ('U2', #2020-01-11#); INSERT INTO tblUmsatz VALUES ('U4', #2014-01-01#);" &
              "CREATE TABLE tblUmsatz_Detail (U_ID Text(50)); INSERT INTO tblUmsatz_Detail VALUES ('U1'); INSERT INTO tblUmsatz_Detail VALUES ('U1'); INSERT INTO tblUmsatz_Detail VALUES ('U2'); INSERT INTO tblUmsatz_Detail VALUES ('U2'); INSERT INTO tblUmsatz_Detail VALUES ('U4')")
        Db(B, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50)); INSERT INTO tblUmsatz VALUES ('U1'); INSERT INTO tblUmsatz VALUES ('U2'); INSERT INTO tblUmsatz VALUES ('U3'); INSERT INTO tblUmsatz VALUES ('U4');" &
              "CREATE TABLE tblUmsatz_Detail (U_ID Text(50), ID_DetailGuid Text(50)); INSERT INTO tblUmsatz_Detail VALUES ('U1', 'g1'); INSERT INTO tblUmsatz_Detail VALUES ('U1', 'g2'); INSERT INTO tblUmsatz_Detail VALUES ('U2', 'g3'); INSERT INTO tblUmsatz_Detail VALUES ('U4', 'g4')")
        Assert.True(upd.Tresor_Update2022(P(B)))
        ' U2 (1 detail against 2) and U3 (none in U) are flagged. U4 is flagged as well, although
        ' both files hold one detail for it, so equal counts alone do not clear a sale whose U
        ' date is 2014-01-01.
        Assert.Equal("U2;U3;U4", Q(B, "SELECT Umsatz_ID FROM tblUmsatz WHERE DBSaveErr = True ORDER BY Umsatz_ID"))
        ' U1, with 2 details on each side, is the only row set to False rather than left Null.
        Assert.Equal("U1", Q(B, "SELECT Umsatz_ID FROM tblUmsatz WHERE DBSaveErr = False"))
    End Sub

    <Fact>
    Public Sub Update2023_UebernimmtMwStSummen()
        Dim mw = "UmBruttoVollMwSt Currency, UmBruttoRedMwSt Currency, UmNettoVollMwSt Currency, UmNettoRedMwSt Currency, UmsatzNullMwSt Currency"
        Db(U, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Rechnungsdatum Date, " & mw & "); INSERT INTO tblUmsatz VALUES ('U1', #2019-01-05#, 119, 10.7, 100, 10, 3);" &
              "CREATE TABLE tblTagesumsatz (Umsatz_ID Text(50), Rechnungsdatum Date, " & mw & "); INSERT INTO tblTagesumsatz VALUES ('U2', #2019-02-05#, 238, 0, 200, 0, 0);" &
              "INSERT INTO tblTagesumsatz VALUES ('U3', #2017-02-05#, 1, 1, 1, 1, 1)")
        Db(B, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50) CONSTRAINT PrimaryKey PRIMARY KEY, " & mw & "); INSERT INTO tblUmsatz VALUES ('U1', 0, 0, 0, 0, 0); INSERT INTO tblUmsatz VALUES ('U2', 0, 0, 0, 0, 0); INSERT INTO tblUmsatz VALUES ('U3', 0, 0, 0, 0, 0)")
        Assert.True(upd.Tresor_Update2023(P(B)))
        ' U1 takes its sums from U's tblUmsatz and U2 from tblTagesumsatz. U3 keeps zeros: its row
        ' dated 2017-02-05 is not taken over.
        Assert.Equal("U1|119|10.7|100|10|3;U2|238|0|200|0|0;U3|0|0|0|0|0", Q(B, "SELECT * FROM tblUmsatz ORDER BY Umsatz_ID"))
    End Sub

    <Fact>
    Public Sub Update2024_SchreibtRechnungsNrZurueck()
        Db(B, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Rechnungsdatum Date, Bon_ReNr Text(30)); INSERT INTO tblUmsatz VALUES ('U1', #2019-03-01#, 'R-101'); INSERT INTO tblUmsatz VALUES ('U2', #2019-03-02#, 'R-102')")
        Db(U, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50) CONSTRAINT PrimaryKey PRIMARY KEY, RechnungsNr Text(30), Rechnungsdatum Date); INSERT INTO tblUmsatz VALUES ('U1', 'Unverarbeitet', #2019-03-01#); INSERT INTO tblUmsatz VALUES ('U2', 'R-9', #2019-03-02#);" &
              "CREATE TABLE tblTagesumsatz (Umsatz_ID Text(50), RechnungsNr Text(30), Rechnungsdatum Date); INSERT INTO tblTagesumsatz VALUES ('U2', 'Unverarbeitet', #2019-03-02#)")
        Assert.True(upd.Tresor_Update2024(P(B)))
        ' Only "Unverarbeitet" is replaced with B's Bon_ReNr. U1 becomes R-101, while U2 keeps the
        ' R-9 it already had.
        Assert.Equal("U1|R-101;U2|R-9", Q(U, "SELECT Umsatz_ID, RechnungsNr FROM tblUmsatz ORDER BY Umsatz_ID"))
        ' The same rule applies in tblTagesumsatz, where U2's "Unverarbeitet" becomes R-102.
        Assert.Equal("R-102", Q(U, "SELECT RechnungsNr FROM tblTagesumsatz"))
    End Sub

    <Fact>
    Public Sub Update2027_LegtKdnProtokollUndKonsistenzCheckAn()
        Db(L) : Db(B, "CREATE TABLE tblUmsatzZaehler (X Integer)")
        ' The step is given L, yet it also works on B, found by name next to it.
        Assert.True(upd.Tresor_Update2027(P(L)))
        Assert.Equal(7, Cols(L, "tblKdnProtokoll").Length)
        ' Afterwards B holds exactly one table, so tblUmsatzZaehler is gone and
        ' tblDBKonsistenz_Check is there.
        Assert.Equal({"tblDBKonsistenz_Check"}, Tables(B))
    End Sub

    <Fact>
    Public Sub Update2027_OhneZaehlertabelleKeinKonsistenzCheck()
        Db(L) : Db(B)
        ' Without tblUmsatzZaehler, the step returns False with one dialog. B is left with no
        ' tables.
        Assert.False(upd.Tresor_Update2027(P(L)))
        Assert.Single(w.Texts)
        Assert.Empty(Tables(B))
    End Sub

    <Fact>
    Public Sub Update2030_LegtSystemDatumChangeAn()
        Db(B)
        Assert.True(upd.Tresor_Update2030(P(B)))
        Assert.Equal(6, Cols(B, "tblSystemDatumChange").Length)
    End Sub

    <Fact>
    Public Sub Update2031_VerschiebtAlteTagesabschluesse()
        Db(D, "CREATE TABLE tblTagesabschluss (" & TA & "); INSERT INTO tblTagesabschluss (TID, Tagesdatum) VALUES ('D1', #2020-03-01#)")
        Db(B, "CREATE TABLE tblTageabschluss (" & TA & ", TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY); INSERT INTO tblTageabschluss (TID, Tagesdatum, Verified, ErstellArt) VALUES ('B1', #2019-12-01#, 'ok', 2);" &
              "INSERT INTO tblTageabschluss (TID, Tagesdatum) VALUES ('B2', #2020-05-01#)")
        Db("DatUmsatz_Archiv.accdb", "CREATE TABLE tblTagesabschluss (" & TA & "); INSERT INTO tblTagesabschluss (TID, Tagesdatum) VALUES ('A1', #2018-06-01#); INSERT INTO tblTagesabschluss (TID, Tagesdatum) VALUES ('A2', #2020-04-01#)")
        Assert.True(upd.Tresor_Update2031(P(B)))
        ' The older closings from the archive (A1, 2018) and from B (B1, 2019, with its Verified
        ' value) now appear in D next to D1. A2 (2020-04-01) and B2 (2020-05-01) do not.
        Assert.Equal("A1|;B1|ok;D1|", Q(D, "SELECT TID, Verified FROM tblTagesabschluss ORDER BY TID"))
    End Sub

    <Fact>
    Public Sub Update2032_TraegtKassenIDUndUserIDEin()
        Db(B, "CREATE TABLE tblTageabschluss (PCID Text(50), UserID Integer, TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY); INSERT INTO tblTageabschluss (PCID, UserID) VALUES ('PC1', 0); INSERT INTO tblTageabschluss (PCID, UserID) VALUES ('PC2', 5)")
        ' Queues PC1 → K-1 under key "1". PC2 has no entry.
        upd.PCIndex = "PC1" : upd.KassenID = "K-1" : upd.ColKassenID_Fill("1")
        Assert.True(upd.Tresor_Update2032(P(B)))
        ' The queued PC1 row gets KassenID K-1 and its UserID 0 becomes 1. PC2 keeps UserID 5 and
        ' gets no KassenID.
        Assert.Equal("PC1|1|K-1;PC2|5|", Q(B, "SELECT PCID, UserID, KassenID FROM tblTageabschluss ORDER BY PCID"))
    End Sub

    ' Columns as "a Text(50), b Text(50), ..." for the names given.
    Private Shared Function Def(names As String) As String
        ' "A B" gives "A Text(50), B Text(50)". Names are split on single spaces only.
        Return String.Join(", ", names.Split(" "c).Select(Function(n) n & " Text(50)"))
    End Function

    ' The sales tables before Tresor_Update2033 (backend) and in DatUmsatz_be.mdb, with the columns it copies.
    Private Shared ReadOnly UmsatzSp As String = "Umsatz_ID Text(50), Rechnungsdatum Date, Umsatzzeit Date, KassenID Text(50), DemoDaten YesNo, " &
        Def("Kunden_ID PCID Storno FaelligDatum A4 UserID ReJahr MwSt_Kennung UmsatzSignatur UmBruttoVollMwSt UmBruttoRedMwSt UmNettoVollMwSt UmNettoRedMwSt UmsatzNullMwSt UmsatzArt SignArt")
    ''' <summary>
    ''' These column lists are shared by both files, so the step can copy them by name. Each file
    ''' then adds its own columns on top.
    ''' </summary>
    Private Shared ReadOnly DetailSp As String = "U_ID Text(50), GesamtBrutto Currency, " & Def("Artikelbezeichnung Menge EPBrutto Artikel_ID GesamtNetto Sonderpreis Sonderposten Warengruppe Sonderpreis_Diff Memo_Text " &
        "Zahlungsart Einheit Lieferschein_Nr UZA KontoNr Gegenkonto Rabatt_Satz Info_Zusatz AGroesse AZusatz EK BestellNr Erlaeuterungen ID_DetailGuid EPNetto VMPAddOn VMPArtikel DatevBuSchluessel DatevKostStell1 AutoRoundBu Retour")
    Private Shared ReadOnly ReDetailSp As String = Def("U_ID ReAdresse AufbewahrHinweis KdnUIDNummer Skonto Skonto_Tage_A Skonto_Tage_B Zahlungsinfo KdnInfoText BetragErhalten EKRechnung KdnNr VATReversed LiefDatum Projektnummer Bestelltdurch")

    <Fact>
    Public Sub Update2033_UebernimmtFehlendeUmsaetzeUndNummeriertNachDatum()
        Db(B, "CREATE TABLE tblUmsatz (" & UmsatzSp & ", Bon_ReNr Text(30), BruttoNetto Byte, SaveTime Date, DBSaveErr YesNo, LfdID Long, UmZaehlerSignatur Text(50), Tresor_LfdDtsNr Counter CONSTRAINT PrimaryKey PRIMARY KEY);" &
              "CREATE UNIQUE INDEX Umsatz_ID ON tblUmsatz (Umsatz_ID); CREATE UNIQUE INDEX LfdID ON tblUmsatz (LfdID);" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, KassenID, SaveTime, LfdID) VALUES ('S2', #2020-01-02#, 'K1', #2020-01-02#, 1);" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, LfdID) VALUES ('S1', #2020-01-01#, 2);" &
              "CREATE TABLE tblUmsatz_Detail (" & DetailSp & ", ArtikelNr Text(50), MwSt_ID Integer, RabattBetrag Currency, Tresor_LfdDtsNr Counter CONSTRAINT PrimaryKey PRIMARY KEY," &
              " CONSTRAINT RS_tblUmsatztblUmsatz_Detail FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON DELETE CASCADE); CREATE UNIQUE INDEX LfdDtsNr ON tblUmsatz_Detail (Tresor_LfdDtsNr);" &
              "INSERT INTO tblUmsatz_Detail (U_ID, ArtikelNr) VALUES ('S2', 'A'); INSERT INTO tblUmsatz_Detail (U_ID, ArtikelNr) VALUES ('S2', 'B');" &
              "CREATE TABLE tblUmsatz_ReDetails (" & ReDetailSp & "); INSERT INTO tblUmsatz_ReDetails (U_ID) VALUES ('S2');" &
              "CREATE TABLE tblBelegNr (UmsatzID Text(50)); INSERT INTO tblBelegNr VALUES ('S2'); INSERT INTO tblBelegNr VALUES ('X9'); INSERT INTO tblBelegNr VALUES ('Belegt ab 1');" &
              "CREATE TABLE tblTageabschluss (TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY)")
        Db(U, "CREATE TABLE tblUmsatz (" & UmsatzSp & ", RechnungsNr Text(30), ReStatus Byte, TresorSaveTime Date);" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum) VALUES ('S0', #2019-12-01#); INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum) VALUES ('S1', #2020-01-01#);" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum) VALUES ('S2', #2020-01-02#); INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, RechnungsNr, KassenID) VALUES ('S3', #2020-01-05#, 'R-3', 'K1');" &
              "CREATE TABLE tblUmsatz_Detail (" & DetailSp & ", BarCode Text(50), MwSt_Satz Integer, Rabatt_DM Currency); INSERT INTO tblUmsatz_Detail (U_ID, BarCode) VALUES ('S3', 'C');" &
              "CREATE TABLE tblUmsatz_ReDetails (" & ReDetailSp & "); INSERT INTO tblUmsatz_ReDetails (U_ID, KdnNr) VALUES ('S3', 'KD-5')")
        Db("DatTemp_be.mdb")
        ' On failure, the dialog texts are shown as the assertion message.
        Assert.True(upd.Tresor_Update2033(P(B), P("DatTemp_be.mdb")), w.AllText)
        ' Sales are numbered by date: S1 = 1, S2 = 2, and S3 from U = 3. S3's RechnungsNr R-3
        ' becomes its Bon_ReNr. S0 is not taken.
        Assert.Equal("1|S1|;2|S2|;3|S3|R-3", Q(B, "SELECT Tresor_LfdDtsNr, Umsatz_ID, Bon_ReNr FROM tblUmsatz ORDER BY Tresor_LfdDtsNr"))
        ' S3's BarCode C lands in ArtikelNr, and the existing details keep their order.
        Assert.Equal("S2|A;S2|B;S3|C", Q(B, "SELECT U_ID, ArtikelNr FROM tblUmsatz_Detail ORDER BY Tresor_LfdDtsNr"))
        ' ReDetails get LfdID 1 and 2 in sale order. KdnNr KD-5 comes with S3.
        Assert.Equal("1|S2|;2|S3|KD-5", Q(B, "SELECT LfdID, U_ID, KdnNr FROM tblUmsatz_ReDetails ORDER BY LfdID"))
        ' X9, which has no sale, becomes "Fehler". The other two rows keep their values.
        Assert.Equal("Belegt ab 1;Fehler;S2", Q(B, "SELECT UmsatzID FROM tblBelegNr ORDER BY UmsatzID"))
        ' Back in U, S2 gets its KassenID K1 and its SaveTime as TresorSaveTime. S1 had no
        ' SaveTime, so it stays empty. S3 keeps its own K1.
        Assert.Equal("S1||;S2|K1|2020-01-02 00:00:00;S3|K1|", Q(U, "SELECT Umsatz_ID, KassenID, TresorSaveTime FROM tblUmsatz WHERE Umsatz_ID > 'S0' ORDER BY Umsatz_ID"))
        Assert.Contains("ProgVersion", Cols(B, "tblUmsatz"))
        ' LfdID and its unique index are dropped, and ProgVersion is added.
        Assert.DoesNotContain("LfdID", Cols(B, "tblUmsatz"))
        Assert.Empty(w.Texts)
    End Sub

    ' The sales tables Tresor_Update2034 works on, in the backend and in DatUmsatz_be.mdb.
    Private Shared ReadOnly B2034 As String = "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Rechnungsdatum Date, Umsatzzeit Date, DemoDaten YesNo, KassenID Text(50), SaveTime Date, DBSaveErr YesNo, " &
        "Tresor_LfdDtsNr Counter CONSTRAINT PrimaryKey PRIMARY KEY); CREATE UNIQUE INDEX Umsatz_ID ON tblUmsatz (Umsatz_ID);" &
        "CREATE TABLE tblUmsatz_Detail (" & DetailSp & ", ArtikelNr Text(50), MwSt_ID Integer, RabattBetrag Currency, Tresor_LfdDtsNr Counter CONSTRAINT PrimaryKey PRIMARY KEY," &
        " CONSTRAINT RS_tblUmsatztblUmsatz_Detail FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON DELETE CASCADE);"
    Private Shared ReadOnly U2034 As String = "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Rechnungsdatum Date, KassenID Text(50), TresorSaveTime Date);" &
        "CREATE TABLE tblUmsatz_Detail (" & DetailSp & ", BarCode Text(50), MwSt_Satz Integer, Rabatt_DM Currency);"

    <Fact>
    Public Sub Update2034_BautDetailsNeuAufUndEntferntUmsaetzeOhneKassenID()
        Db(B, B2034 & "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, DemoDaten, KassenID, SaveTime) VALUES ('D1', #2020-01-01#, True, 'K1', #2020-01-01#);" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, Umsatzzeit, DemoDaten, KassenID) VALUES ('S1', #2020-01-02#, #1899-12-30 10:15:00#, False, 'K1');" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, DemoDaten, KassenID, SaveTime) VALUES ('S4', #2020-01-06#, False, 'K1', #2020-01-06#);" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, DemoDaten, KassenID, SaveTime) VALUES ('S2', #2020-01-03#, False, 'K1', #2020-01-03#);" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, DemoDaten, SaveTime) VALUES ('S3', #2020-01-04#, False, #2020-01-04#);" &
              "INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('D1', 1); INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S1', 10);" &
              "INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S2', 20); INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S3', 7);" &
              "INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S4', 9);" &
              "CREATE TABLE tblUmsatz_ReDetails (U_ID Text(50), LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY, CONSTRAINT RS FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON DELETE CASCADE);" &
              "INSERT INTO tblUmsatz_ReDetails (U_ID) VALUES ('S4'); INSERT INTO tblUmsatz_ReDetails (U_ID) VALUES ('S2')")
        ' S2 has details 20 and 5 in U but only 20 in B. S5 exists only in U, without a KassenID.
        Db(U, U2034 & "INSERT INTO tblUmsatz VALUES ('S1', #2020-01-02#, 'K1', Null); INSERT INTO tblUmsatz VALUES ('S2', #2020-01-03#, 'K1', Null); INSERT INTO tblUmsatz VALUES ('S5', #2020-01-05#, Null, #2020-01-05#);" &
              "INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S1', 10); INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S2', 20); INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S2', 5)")
        Db("DatTemp_be.mdb")
        Assert.True(upd.Tresor_Update2034(P(B), P("DatTemp_be.mdb")), w.AllText)
        ' S3, which has no KassenID, is removed. The rest are numbered 1 to 4 by date, and the
        ' demo sale D1 keeps its place.
        Assert.Equal("1|D1;2|S1;3|S2;4|S4", Q(B, "SELECT Tresor_LfdDtsNr, Umsatz_ID FROM tblUmsatz ORDER BY Tresor_LfdDtsNr"))
        ' S2's details are rebuilt from U, so both 5 and 20 appear. S3's detail (7) is gone with
        ' its sale.
        Assert.Equal("D1|1;S1|10;S2|5;S2|20;S4|9", Q(B, "SELECT U_ID, GesamtBrutto FROM tblUmsatz_Detail ORDER BY U_ID, GesamtBrutto"))
        ' ReDetails are numbered in sale order, so S2 gets 1 and S4 gets 2, although S4 was
        ' inserted first.
        Assert.Equal("1|S2;2|S4", Q(B, "SELECT LfdID, U_ID FROM tblUmsatz_ReDetails ORDER BY LfdID"))
        ' S1's SaveTime is the Rechnungsdatum plus the Umsatzzeit plus two seconds: 2020-01-02 +
        ' 10:15:00 gives 10:15:02. No row is left with DBSaveErr True.
        Assert.Equal("S1|2020-01-02 10:15:02", Q(B, "SELECT Umsatz_ID, SaveTime FROM tblUmsatz WHERE Umsatz_ID = 'S1' OR DBSaveErr = True"))
        ' U gets the same times back. S5, which has no KassenID, loses its TresorSaveTime of
        ' 2020-01-05.
        Assert.Equal("S1|2020-01-02 10:15:02;S2|2020-01-03 00:00:00;S5|", Q(U, "SELECT Umsatz_ID, TresorSaveTime FROM tblUmsatz ORDER BY Umsatz_ID"))
    End Sub

    <Fact>
    Public Sub Update2034_BleibenDieSummenVerschiedenFalseOhneMeldung()
        Db(B, B2034 & "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, DemoDaten, KassenID) VALUES ('S1', #2020-01-02#, False, 'K1');" &
              "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum, DemoDaten, KassenID) VALUES ('S2', #2020-01-03#, False, 'K1'); INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S2', 20)")
        ' S9 and S10 exist only in U, and S9 carries detail sum 5. S1 in B has no details.
        Db(U, U2034 & "INSERT INTO tblUmsatz VALUES ('S2', #2020-01-03#, 'K1', Null); INSERT INTO tblUmsatz VALUES ('S9', #2020-01-04#, 'K1', Null); INSERT INTO tblUmsatz VALUES ('S10', #2020-01-06#, 'K1', Null);" &
              "INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S2', 20); INSERT INTO tblUmsatz_Detail (U_ID, GesamtBrutto) VALUES ('S9', 5)")
        Db("DatTemp_be.mdb")
        ' The step returns False without raising any dialog. B's details stay exactly as they
        ' were.
        Assert.False(upd.Tresor_Update2034(P(B), P("DatTemp_be.mdb")))
        Assert.Empty(w.Texts)
        Assert.Equal("S2|20", Q(B, "SELECT U_ID, GesamtBrutto FROM tblUmsatz_Detail"))
    End Sub

    <Fact>
    Public Sub Update2035_SetztUserIDNurImZeitfenster()
        Db(B, "CREATE TABLE tblTageabschluss (TID Text(25), Tagesdatum Date, UserID Integer); INSERT INTO tblTageabschluss VALUES ('a', #2019-01-01#, 0); INSERT INTO tblTageabschluss VALUES ('b', #2020-01-01#, 0);" &
              "INSERT INTO tblTageabschluss VALUES ('c', #2020-02-01#, 3); INSERT INTO tblTageabschluss VALUES ('d', @Heute, 0)", Date.Today)
        Assert.True(upd.Tresor_Update2035(P(B), 7))
        ' UserID 7 is written only to b. a (2019) and d (today) are left at 0, and c keeps its
        ' non-zero 3.
        Assert.Equal("a|0;b|7;c|3;d|0", Q(B, "SELECT TID, UserID FROM tblTageabschluss ORDER BY TID"))
    End Sub

    <Fact>
    Public Sub Update2037_FuegtTaxIDsAnUndSetztDBSaveErrZurueck()
        Db(B, "CREATE TABLE tblBelegReNr_Error (FehlerGrund Text(250), LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY); CREATE TABLE tblUmsatz (Umsatz_ID Text(50), DBSaveErr YesNo); INSERT INTO tblUmsatz VALUES ('U1', True);" &
              "CREATE TABLE tblUmsatz_Detail (U_ID Text(50)); INSERT INTO tblUmsatz_Detail VALUES ('U1'); CREATE TABLE tblBelegNr (BelegSelect Byte, ErstellDatum Date)")
        Assert.True(upd.Tresor_Update2037(P(B)))
        ' The new TaxBelegID is 0 for the existing sale, and DBSaveErr is reset from True to
        ' False.
        Assert.Equal("U1|0|False", Q(B, "SELECT Umsatz_ID, TaxBelegID, DBSaveErr FROM tblUmsatz"))
        ' tblUmsatz_Detail gains exactly one column, filled with 0 for the existing row.
        Assert.Equal("U1|0", Q(B, "SELECT * FROM tblUmsatz_Detail"))
    End Sub

    <Fact>
    Public Sub Update2038_UebernimmtTaxIDsUndStorno()
        Db(B, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), TaxBelegID Integer, Storno Byte, Rechnungsdatum Date); INSERT INTO tblUmsatz VALUES ('U1', 9, 1, #2020-01-05#); INSERT INTO tblUmsatz VALUES ('U2', 4, 0, #2020-01-06#);" &
              "CREATE TABLE tblUmsatz_Detail (ID_DetailGuid Text(50), TaxDetailID Integer); INSERT INTO tblUmsatz_Detail VALUES ('g1', 3); INSERT INTO tblUmsatz_Detail VALUES ('g2', 8);" &
              "CREATE TABLE tblTageabschluss (TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY)")
        Db(U, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), TaxBelegID Integer, Storno Byte); INSERT INTO tblUmsatz VALUES ('U1', 11, 0); INSERT INTO tblUmsatz VALUES ('U2', 0, 0);" &
              "CREATE TABLE tblUmsatz_Detail (ID_DetailGuid Text(50), TaxDetailID Integer); INSERT INTO tblUmsatz_Detail VALUES ('g1', 21); INSERT INTO tblUmsatz_Detail VALUES ('g2', 0)")
        Assert.True(upd.Tresor_Update2038(P(B)))
        ' B's tax IDs are overwritten with U's, zeros included: U2's 4 becomes 0 and g2's 8
        ' becomes 0.
        Assert.Equal("U1|11;U2|0", Q(B, "SELECT Umsatz_ID, TaxBelegID FROM tblUmsatz ORDER BY Umsatz_ID"))
        Assert.Equal("g1|21;g2|0", Q(B, "SELECT * FROM tblUmsatz_Detail ORDER BY ID_DetailGuid"))
        ' tblTageabschluss gets PCModell and PCSeriennr appended, in that order.
        Assert.Equal({"TAIndex", "PCModell", "PCSeriennr"}, Cols(B, "tblTageabschluss"))
        ' Storno flows the other way: B's 1 for U1 is written into U.
        Assert.Equal("U1|1;U2|0", Q(U, "SELECT Umsatz_ID, Storno FROM tblUmsatz ORDER BY Umsatz_ID"))
    End Sub

    <Fact>
    Public Sub Update2040_FuegtTSESpaltenUndLogTabellenAn()
        Db(B, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Storno Byte, Rechnungsdatum Date, UmNettoVollMwSt Currency, UmNettoRedMwSt Currency); INSERT INTO tblUmsatz VALUES ('U1', 1, #2020-01-05#, 1, 1);" &
              "CREATE TABLE tblTageabschluss (TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY); INSERT INTO tblTageabschluss (TAIndex) VALUES (1); CREATE TABLE tblUmsatz_Detail (U_ID Text(50))")
        Db(U, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Storno Byte); INSERT INTO tblUmsatz VALUES ('U1', 0)")
        Db(L, "CREATE TABLE tblKassSicherheit (LogTime Date, PCID Text(50), UserName Text(50), Bemerkung Memo, LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY)")
        Assert.True(upd.Tresor_Update2040(P(B)))
        ' As in Update2038, U takes B's Storno value.
        Assert.Equal("1", Q(U, "SELECT Storno FROM tblUmsatz"))
        ' The existing closing row gets TSE_ID 0.
        Assert.Equal("1|0", Q(B, "SELECT TAIndex, TSE_ID FROM tblTageabschluss"))
        ' UmNettoVollMwSt and UmNettoRedMwSt are dropped, and the ten TSE and transaction columns
        ' are appended after the remaining three.
        Assert.Equal("Umsatz_ID Storno Rechnungsdatum TSE_ID TSE_StartTrans TSE_FinishTrans TSE_Signatur TSE_SignaturCounter TSE_TransaktionsNr TSE_Error TSE_ProcessTypeID TransaktionstypID TSE_SerialNo", String.Join(" ", Cols(B, "tblUmsatz")))
        Assert.Contains("ProcessID", Cols(B, "tblUmsatz_Detail"))
        ' tblKassSicherheit grows from 5 columns to 15.
        Assert.Equal(15, Cols(L, "tblKassSicherheit").Length)
        Assert.Equal({18, 10}, {Cols(L, "tblLogTSE").Length, Cols(L, "tblLogTSEOut").Length})
    End Sub

    <Fact>
    Public Sub Update2041_FuehrtStammIDEinUndErweitertTSEOut()
        Db(L, "CREATE TABLE tblLogTSEOut (KassenID Text(50), LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY)")
        Db(B, "CREATE TABLE tblTageabschluss (KassenID Text(40), ProgVersion Text(20), PCModell Text(50), PCSeriennr Text(50), StammID Integer, TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY);" &
              "INSERT INTO tblTageabschluss (KassenID, ProgVersion, StammID) VALUES ('K1', '8.1', 0); INSERT INTO tblTageabschluss (KassenID, ProgVersion, StammID) VALUES ('K2', '8.1', 0);" &
              "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), KassenID Text(40), ProgVersion Text(20)); INSERT INTO tblUmsatz VALUES ('U1', 'K1', '8.1')")
        Db(D, "CREATE TABLE tblStammHistorie_Detail (cashserialno Text(50), softwareversion Text(20), StammID Long); INSERT INTO tblStammHistorie_Detail VALUES ('K1', '8.1', 42)")
        Assert.True(upd.Tresor_Update2041(P(B)))
        ' K1 with version 8.1 matches cashserialno and softwareversion and gets StammID 42. K2
        ' finds no match and keeps 0.
        Assert.Equal("K1|42;K2|0", Q(B, "SELECT KassenID, StammID FROM tblTageabschluss ORDER BY KassenID"))
        ' In tblUmsatz, ProgVersion is replaced by the StammID, so SELECT * returns three values.
        Assert.Equal("U1|K1|42", Q(B, "SELECT * FROM tblUmsatz"))
        ' Of the 6 columns, ProgVersion is dropped and 8 are added: 6 − 1 + 8 = 13.
        Assert.Equal(13, Cols(B, "tblTageabschluss").Length)
        Assert.DoesNotContain("ProgVersion", Cols(B, "tblTageabschluss"))
        Assert.Contains("TSEOnTime", Cols(L, "tblLogTSEOut"))
    End Sub

    <Fact>
    Public Sub Update2044_LeitetZeitstempelAusTIDAb()
        Db(B, "CREATE TABLE tblTageabschluss (TID Text(25), TSE_StartTrans Date, TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY);" &
              "INSERT INTO tblTageabschluss (TID, TSE_StartTrans) VALUES ('24122020153045', #2020-12-24#); INSERT INTO tblTageabschluss (TID) VALUES ('01012021100000')")
        Assert.True(upd.Tresor_Update2044(P(B)))
        ' The TID is read as day, month, year, hour, minute, second, so 24122020153045 gives
        ' 2020-12-24 15:30:45. The row without TSE_StartTrans gets no Zeitstempel.
        Assert.Equal("24122020153045|2020-12-24 15:30:45;01012021100000|", Q(B, "SELECT TID, Zeitstempel FROM tblTageabschluss ORDER BY TAIndex"))
        Assert.Contains("TSE_ProcessData", Cols(B, "tblTageabschluss"))
    End Sub

    <Fact>
    Public Sub Update3002_UebernimmtKundendatenInReDetails()
        Db(B, "CREATE TABLE tblUmsatz (Umsatz_ID Text(50), Kunden_ID Long, Rechnungsdatum Date, UmsatzArt Integer); INSERT INTO tblUmsatz VALUES ('U1', 5, #2020-08-01#, 1);" &
              "INSERT INTO tblUmsatz VALUES ('U2', 5, #2020-08-02#, 3); INSERT INTO tblUmsatz VALUES ('U3', 5, #2020-06-01#, 1);" &
              "CREATE TABLE tblUmsatz_ReDetails (U_ID Text(50), KdnNr Text(30), LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY); INSERT INTO tblUmsatz_ReDetails (U_ID, KdnNr) VALUES ('U2', 'KD-5')")
        Db(D, "CREATE TABLE tblKundendaten (Kunden_ID Long, KundenNr Text(20), Kunden_Name Text(60), Kunden_Vorname Text(60), Firma Text(60), Straße Text(150), PLZ Text(15), Ort Text(150), KundenTyp Integer, Land Text(100), AdressZusatz Text(100), Anrede Integer);" &
              "INSERT INTO tblKundendaten VALUES (5, 'KD-5', 'Muster', 'Max', 'Muster GmbH', 'Hauptstr. 1', '12345', 'Berlin', 2, 'DE', 'Hof', 1);" &
              "CREATE TABLE tblAnrede (Anrede_ID Long, Anrede_Text Text(50)); INSERT INTO tblAnrede VALUES (1, 'Herr')")
        Assert.True(upd.Tresor_Update3002(P(B)))
        ' U1 gets a new ReDetails row, and U2's existing row is filled in. U3 (2020-06-01) gets
        ' none. Anrede 1 is turned into "Herr" through tblAnrede.
        Assert.Equal("U1|KD-5|Muster GmbH|Hof|Herr|Muster|Max|Hauptstr. 1|12345|Berlin|DE|2;U2|KD-5|Muster GmbH|Hof|Herr|Muster|Max|Hauptstr. 1|12345|Berlin|DE|2",
                     Q(B, "SELECT U_ID, KdnNr, KdnFirma, KdnAdressZusatz, KdnAnrede, KdnName, KdnVorname, KdnStrasse, KdnPLZ, KdnOrt, KdnCountry, KundenTyp FROM tblUmsatz_ReDetails ORDER BY U_ID"))
    End Sub
End Class
