Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Mono.Data.Sqlite
Imports Cashpro8_DBKomp

''' <summary>
''' The tool as started from its program folder: the tests' output folder, which holds
''' Cashpro8DBKomp.exe, FastClient.exe and the databases (Datenbanken.targets).
''' </summary>
Public Class FrmKompTests
    Implements IDisposable

    ' GetPath() is the folder of the program the process was started with (argv[0]); under the
    ' test host it is made the tool's exe here.
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(argc As Integer, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPStr)> argv As String()) As Integer
    End Function

    ''' <summary>
    ''' Registry key the tool reads; its BackendDBPath is set for each test and put back in Dispose.
    ''' </summary>
    Private Const CashProKey As String = "HKEY_CURRENT_USER\Software\ZalveLio\CashPro\8.0"
    ''' <summary>
    ''' The test output folder, which holds the tool's exe, the support client and the databases.
    ''' </summary>
    Private Shared ReadOnly Ordner As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Daten As String = Path.Combine(Ordner, "Datenbanken")
    Private Shared ReadOnly Tresor As String = Path.Combine(Daten, "DatUmsatz_Tresor.accdb")
    ''' <summary>
    ''' A fresh export folder per test instance, deleted in Dispose.
    ''' </summary>
    Private ReadOnly Ziel As String = Path.Combine(Path.GetTempPath(), "dbkomp_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The value before the test, or Nothing if it was absent; Dispose restores it or deletes the
    ''' value.
    ''' </summary>
    Private ReadOnly sBackendAlt As Object = Registry.GetValue(CashProKey, "BackendDBPath", Nothing)
    Private ReadOnly w As DialogWatcher
    Private f As frmKomp

    Shared Sub New()
        ' Runs once before any instance, so the program path is in place before any frmKomp is
        ' built.
        mono_runtime_set_main_args(1, {Path.Combine(Ordner, "Cashpro8DBKomp.exe")})
    End Sub

    Public Sub New()
        ' German culture, so exported dates come out as dd.MM.yyyy, as the CSV checks expect.
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Directory.CreateDirectory(Ziel)
        ' FirstDBSave: the backend in the tool's own folder
        Registry.SetValue(CashProKey, "BackendDBPath", Path.Combine(Daten, "DatDaten_be.mdb"))
        ' Every dialog is answered No through this callback, so modal boxes do not block the test
        ' thread.
        w = New DialogWatcher(Function(frm, t) DialogResult.No)
    End Sub

    ''' <summary>The tool's start: frmKomp shown, with DB-Wartung running in it.</summary>
    Private Sub Starten()
        f = New frmKomp()
        f.Show()
        ' The pump lets the form finish loading and start its maintenance control before any
        ' assertion.
        Pump()
    End Sub

    Private Shared Sub Pump()
        ' About 20 rounds of 10 ms let queued window messages run without waiting on a condition.
        For i = 1 To 20
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>
    ''' Parameters are unnamed and bound in order to the ? markers; ExecuteScalar returns the first
    ''' column of the first row.
    ''' </summary>
    Private Shared Function Sql(sDB As String, sSql As String, ParamArray werte As Object()) As Object
        Using con As New SqliteConnection("Data Source=" & sDB)
            con.Open()
            Using cmd As New SqliteCommand(sSql, con)
                For Each v In werte
                    ' Dates are stored as OLE Automation doubles, the same form the maintenance
                    ' test reads WartDate back in.
                    cmd.Parameters.Add(New SqliteParameter With {.Value = If(TypeOf v Is Date, CDate(v).ToOADate(), v)})
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Function Zeilen(sDatei As String) As String()
        Return File.ReadAllLines(Path.Combine(Ziel, sDatei))
    End Function

    <Fact>
    Public Sub Start_ZeigtVersion_PrueftDBEngine_ZeigtWartung()
        Starten()
        Assert.Equal("Version (" & GetType(frmKomp).Assembly.GetName().Version.ToString() & ")", f.lblInfo.Text)
        Dim sEngine = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Classes\DAO.DBEngine.120", "", Nothing)
        ' The warning must appear exactly when no default value is registered for DBEngine120.
        Assert.Equal(String.IsNullOrEmpty(sEngine), w.AllText.Contains("DBEngine120 ist nicht installiert"))
        Assert.False(f.IsDisposed)
        ' On start the maintenance control must be the first control in pMaster.
        Assert.IsType(Of CashPro8.uctl_comparedb)(f.pMaster.Controls(0))
    End Sub

    <Fact>
    Public Sub Wartung_KomprimiertDatenbanken_SchreibtWartDate()
        Dim sUmsatz = Path.Combine(Daten, "DatUmsatz_be.mdb"), sLog = Path.Combine(Daten, "DatLog.accdb"), sFrontend = Path.Combine(Ordner, "cashpro8.accdb")
        ' Dated names as the maintenance writes them: today's ddMMyyyy is placed before the dot of
        ' each file name.
        Dim sSicherungen = {"DatUmsatz_be.mdb", "DatLog.accdb", "DatUmsatz_Tresor.accdb"}.Select(Function(s) Path.Combine(Daten, "Backup", "Compare", s.Replace(".", Format(Now, "ddMMyyyy") & "."))).ToArray()
        Starten()
        ' A NULL WartDate makes maintenance due, and today's copies are deleted first so their
        ' presence afterwards proves this run wrote them.
        Sql(Path.Combine(Daten, "DatDaten_be.mdb"), "UPDATE tblOptionen SET WartDate = NULL")
        Array.ForEach(sSicherungen, AddressOf File.Delete)
        ' free pages that only a compaction gives back; the Tresor database is held open by another connection
        For Each sDB In {sUmsatz, sLog, sFrontend, Tresor}
            Sql(sDB, "CREATE TABLE tmpLuecke AS SELECT randomblob(200000) AS b") : Sql(sDB, "DROP TABLE tmpLuecke")
        Next
        Dim sEintrag = Guid.NewGuid().ToString()
        Sql(sLog, "INSERT INTO tblLogProtokoll (PCKennung, LogInfo) VALUES ('KASSE1', ?)", sEintrag)
        Dim lVorher = New FileInfo(sUmsatz).Length, lTresor = New FileInfo(Tresor).Length
        ' A foreign holder in the vault's lock file, so the vault must be copied but not
        ' compacted.
        File.WriteAllBytes(Path.ChangeExtension(Tresor, ".laccdb"), Text.Encoding.ASCII.GetBytes("KASSE2".PadRight(32, ChrW(0)) & "kasse".PadRight(32, ChrW(0))))
        Try
            f.btnWartung.PerformClick()
            Pump()
        Finally
            ' Removed even if the click throws, so later tests can open the vault normally.
            File.Delete(Path.ChangeExtension(Tresor, ".laccdb"))
        End Try

        ' The file must have shrunk by more than 100000 bytes of the 200000-byte gap.
        Assert.True(New FileInfo(sUmsatz).Length < lVorher - 100000)
        Assert.True(New FileInfo(sLog).Length < 100000 AndAlso New FileInfo(sFrontend).Length < 100000)
        Assert.Equal(1L, Sql(sLog, "SELECT COUNT(*) FROM tblLogProtokoll WHERE LogInfo = ?", sEintrag))
        Assert.Equal(lTresor, New FileInfo(Tresor).Length)
        Assert.All(sSicherungen, Sub(s) Assert.True(File.Exists(s), s))
        ' WartDate must equal today's OADate exactly, with no time part.
        Assert.Equal(Today.ToOADate(), CDbl(Sql(Path.Combine(Daten, "DatDaten_be.mdb"), "SELECT CAST(WartDate AS REAL) FROM tblOptionen")))
        Assert.False(File.Exists(Path.Combine(Daten, "CompareLock.txt")))
    End Sub

    <Fact>
    Public Sub ExportTresor_EineCsvJeTabelle_ZeilenWieInDerDatenbank()
        Sql(Tresor, "DELETE FROM tblUmsatz")
        ' The second row has a semicolon inside a field, which the export has to quote.
        Sql(Tresor, "INSERT INTO tblUmsatz (Umsatz_ID, Bon_ReNr, Rechnungsdatum) VALUES ('U1', '58-25-1', ?), ('U2', 'mit; Semikolon', ?)", #3/10/2025#, #3/11/2025#)
        Starten()
        Dim wartung = f.pMaster.Controls(0)
        f.btnExport.PerformClick()
        Dim ctl = DirectCast(f.pMaster.Controls(0), uctl_tableexport)
        ' Switching to the export disposes the maintenance control it replaces.
        Assert.True(wartung.IsDisposed)

        ctl.TabellenExport(Ziel)

        Dim tabellen As New List(Of String)
        Using con As New SqliteConnection("Data Source=" & Tresor)
            con.Open()
            ' The user tables of the vault, named as their CSV files and sorted ordinally, give
            ' the expected file list.
            Using rd = New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%' ORDER BY name", con).ExecuteReader()
                While rd.Read() : tabellen.Add(rd.GetString(0) & ".csv") : End While
            End Using
        End Using
        ' Exactly one CSV per table, with no extra files.
        Assert.Equal(tabellen, Directory.GetFiles(Ziel).Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s, StringComparer.Ordinal))
        Dim umsatz = Zeilen("tblUmsatz.csv")
        Assert.StartsWith("Umsatz_ID;Bon_ReNr;Kunden_ID;Rechnungsdatum;", umsatz(0))
        Assert.Equal(3, umsatz.Length)
        Assert.StartsWith("U1;58-25-1;0;10.03.2025", umsatz(1))
        ' The field holding the separator is quoted, and Kunden_ID, which was not inserted, comes
        ' out as 0.
        Assert.StartsWith("U2;""mit; Semikolon"";0;11.03.2025", umsatz(2))
        Assert.Contains(tabellen.Count & " Tabellen", ctl.lblStatus.Text)

        ' Renaming the vault away makes the export report a missing database; Finally puts it back
        ' for the other tests.
        File.Move(Tresor, Tresor & ".weg")
        Try
            ctl.TabellenExport(Ziel)
            Assert.Contains("wurde nicht gefunden", ctl.lblStatus.Text)
        Finally
            File.Move(Tresor & ".weg", Tresor)
        End Try
    End Sub

    <Fact>
    Public Sub ExportPruef_NurBelegeUndAbschluesseImZeitraum_LeerSagtEsSo()
        Sql(Tresor, "DELETE FROM tblUmsatz") : Sql(Tresor, "DELETE FROM tblUmsatz_Detail") : Sql(Tresor, "DELETE FROM tblTageabschluss")
        ' One row late on the day before the period, one on its first day, one in the evening of
        ' its last day, and one on the day after.
        Sql(Tresor, "INSERT INTO tblUmsatz (Umsatz_ID, Rechnungsdatum) VALUES ('U0', ?), ('U1', ?), ('U2', ?), ('U3', ?)",
            #2/28/2025 11:00:00 PM#, #3/1/2025#, #3/31/2025 6:30:00 PM#, #4/1/2025#)
        Sql(Tresor, "INSERT INTO tblUmsatz_Detail (U_ID, Artikelbezeichnung) VALUES ('U0', 'a'), ('U1', 'b'), ('U1', 'c'), ('U2', 'd'), ('U3', 'e')")
        Sql(Tresor, "INSERT INTO tblTageabschluss (TID, Tagesdatum) VALUES ('T0', ?), ('T1', ?), ('T2', ?)", #2/28/2025#, #3/31/2025#, #4/1/2025#)
        Starten()
        f.btnExportPruef.PerformClick()
        Dim ctl = DirectCast(f.pMaster.Controls(0), Uctl_exportpruef)

        ctl.PruefExport(#3/1/2025#, #3/31/2025#, Ziel)

        ' Only U1 and U2 lie inside the period; the evening row counts, so the last day is taken
        ' in full.
        Assert.Equal({"U1", "U2"}, Zeilen("Belege_20250301-20250331.csv").Skip(1).Select(Function(s) s.Split(";"c)(0)))
        ' First and third columns: receipt id and item text; U0 and U3 items must be left out.
        Assert.Equal({"U1;b", "U1;c", "U2;d"}, Zeilen("Belegpositionen_20250301-20250331.csv").Skip(1).Select(Function(s) s.Split(";"c)(0) & ";" & s.Split(";"c)(2)))
        ' A header plus T1 only, since the other two closings lie outside the period.
        Assert.Equal(2, Zeilen("Tagesabschluesse_20250301-20250331.csv").Length)
        Assert.Contains("T1", Zeilen("Tagesabschluesse_20250301-20250331.csv")(1))
        Assert.Contains("2 Belege (3 Positionen) und 1 Tagesabschlüsse", ctl.lblStatus.Text)

        Directory.Delete(Ziel, True) : Directory.CreateDirectory(Ziel)
        ' A start after the end gives an empty period; a year without data must then write no
        ' files at all.
        ctl.PruefExport(#3/31/2025#, #3/1/2025#, Ziel)
        Assert.Contains("Zeitraum ist leer", ctl.lblStatus.Text)
        ctl.PruefExport(#1/1/2020#, #12/31/2020#, Ziel)
        Assert.Contains("keine Belege und keine Tagesabschlüsse", ctl.lblStatus.Text)
        Assert.Empty(Directory.GetFiles(Ziel))
    End Sub

    <Fact>
    Public Sub Fernwartung_StartetFastClient_ToolEndet_OhneFastClientNichts()
        Dim sExe = Path.Combine(Ordner, "FastClient.exe"), sLog = Path.Combine(Ordner, "FastClient.log")
        File.Delete(sLog)
        Starten()
        ' With the support client exe moved away, the click must leave the tool open.
        File.Move(sExe, sExe & ".weg")
        Try
            f.BtnOnlineSupport.PerformClick()
            Assert.False(f.IsDisposed)
        Finally
            File.Move(sExe & ".weg", sExe)
        End Try

        f.BtnOnlineSupport.PerformClick()
        Pump()

        ' With the exe present, the tool closes after starting it.
        Assert.True(f.IsDisposed)
        Dim t = Now.AddSeconds(60)
        ' The client writes its log on its own, so the check waits up to 60 seconds for the file.
        Do Until File.Exists(sLog) OrElse Now > t : Thread.Sleep(100) : Loop
        Assert.True(File.Exists(sLog))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed before the watcher and folder go, and the registry value is restored
        ' last.
        If f IsNot Nothing AndAlso Not f.IsDisposed Then f.Close()
        w.Dispose()
        Directory.Delete(Ziel, True)
        If sBackendAlt IsNot Nothing Then
            Registry.SetValue(CashProKey, "BackendDBPath", sBackendAlt)
        Else
            Registry.CurrentUser.OpenSubKey("Software\ZalveLio\CashPro\8.0", True).DeleteValue("BackendDBPath", False)
        End If
    End Sub
End Class
