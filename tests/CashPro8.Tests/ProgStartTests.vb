' The jobs of CashPro8's start, each run from the program's start as the README starts it
' (see CashProLauf), on databases set up for the job.
Imports Ionic.Zip

''' <summary>
''' Each case opens its own CashProLauf in a Using block and prepares files and database rows before
''' Starten, because the behaviour under test happens during the start itself.
''' </summary>
Public Class ProgStartTests

    ''' <summary>
    ''' Read once when the class is first used, so every case compares against the same day even if
    ''' a run crosses midnight.
    ''' </summary>
    Private Shared ReadOnly Heute As Date = Date.Today

    ' --- Start locks ---------------------------------------------------------------------------

    <Fact>
    Public Sub Startsperre_einesAnderenUsers_haeltDenStartAn()
        Using lauf As New CashProLauf
            ' A start lock from another user stamped now counts as current, so the start must stop
            ' at the confirmation box and end.
            lauf.StartLock("kasse2", Now)
            lauf.Starten()
            lauf.Bestaetigen("CashPro-Start")
            Assert.True(lauf.Beendet())
            ' The file may begin with a byte order mark, which is trimmed before checking that the
            ' other user's entry is still first.
            Assert.StartsWith("kasse2", File.ReadAllText(lauf.DB & "StartLocked.txt").TrimStart(ChrW(&HFEFF)))
        End Using
    End Sub

    <Fact>
    Public Sub Startsperren_alteWerdenEntfernt_laufendeWartungHaeltAn()
        Using lauf As New CashProLauf
            ' Four minutes old, this lock is expected to count as stale: the start replaces it
            ' with the current user's entry instead of stopping.
            lauf.StartLock("kasse2", Now.AddMinutes(-4))
            lauf.Starten()
            ' The running program rewrites the lock file, so the check polls until the current
            ' user's name shows up.
            Assert.True(lauf.Warten(Function() File.ReadAllText(lauf.DB & "StartLocked.txt").Contains(Environment.UserName)))
            Assert.DoesNotContain("kasse2", File.ReadAllText(lauf.DB & "StartLocked.txt"))
        End Using
        Using lauf As New CashProLauf
            ' A maintenance lock from another machine stamped now must hold the start at the
            ' maintenance message, leaving that lock in place and writing no start lock.
            File.WriteAllText(lauf.DB & "CompareLock.txt", "KASSE2 - " & Now.ToString("dd.MM.yyyy HH:mm:ss") & vbCrLf)
            lauf.Starten()
            lauf.Bestaetigen("CashPro-Datenbankwartung")
            Assert.True(lauf.Beendet())
            Assert.True(File.Exists(lauf.DB & "CompareLock.txt"))
            Assert.False(File.Exists(lauf.DB & "StartLocked.txt"))
        End Using
        Using lauf As New CashProLauf
            ' Twenty minutes old, the maintenance lock is expected to be treated as stale: it is
            ' removed and the start goes on to write its own start lock.
            File.WriteAllText(lauf.DB & "CompareLock.txt", "KASSE2 - " & Now.AddMinutes(-20).ToString("dd.MM.yyyy HH:mm:ss") & vbCrLf)
            lauf.Starten()
            Assert.True(lauf.Warten(Function() File.Exists(lauf.DB & "StartLocked.txt")))
            Assert.False(File.Exists(lauf.DB & "CompareLock.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub OhneBackendDatenbank_MeldungUndEnde()
        Using lauf As New CashProLauf
            ' Without the backend database the start must show its message and end.
            File.Delete(lauf.BackendDB)
            lauf.Starten()
            lauf.Bestaetigen("Programmstart-CashPro 8")
            Assert.True(lauf.Beendet())
        End Using
    End Sub

    ' --- Maintenance ---------------------------------------------------------------------------

    ''' <summary>A lock file entry of another connection (machine and user, 32 bytes each).</summary>
    Private Shared Function FremderHalter() As Byte()
        ' ASCII keeps one byte per character, so each NUL-padded field is exactly 32 bytes and the
        ' whole entry is 64.
        Return Text.Encoding.ASCII.GetBytes("KASSE2".PadRight(32, ChrW(0)) & "kasse".PadRight(32, ChrW(0)))
    End Function

    <Fact>
    Public Sub Wartung_faellig_komprimiertMitDatiertenKopien()
        Using lauf As New CashProLauf
            ' Last maintenance 10 days back with a 7-day interval puts it 3 days overdue, so this
            ' start has to run it.
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET WartDate = @p0, WartIntervall = 7", Heute.AddDays(-10))
            Dim sCompare = lauf.DB & "Backup/Compare/"
            Directory.CreateDirectory(sCompare)
            File.WriteAllText(sCompare & "DatDaten_be01112026.mdb", "alt")
            ' The old dated copy, written 12 days back, must be pruned by the maintenance; the new
            ' copies carry today's day string in their names.
            File.SetLastWriteTime(sCompare & "DatDaten_be01112026.mdb", Heute.AddDays(-12))
            ' free pages that only a compaction gives back; DatUmsatz_Tresor.accdb is held open by another connection
            For Each sDB In {lauf.DB & "DatLog.accdb", lauf.DB & "DatUmsatz_Tresor.accdb", lauf.Ordner & "cashpro8.accdb"}
                ' The 200000-byte blob is created and dropped so each file carries a gap of that
                ' size for the compaction to reclaim.
                lauf.Sql(sDB, "CREATE TABLE tmpLuecke AS SELECT randomblob(200000) AS b") : lauf.Sql(sDB, "DROP TABLE tmpLuecke")
            Next
            ' A row written after the gap must survive the compaction, which is checked once
            ' maintenance is done.
            lauf.Sql(lauf.DB & "DatLog.accdb", "INSERT INTO tblLogProtokoll (PCKennung, LogInfo) VALUES ('KASSE1', 'Eintrag')")
            ' Size taken before the start so the end of the case can show the held-open database
            ' was not compacted.
            Dim lTresor = New FileInfo(lauf.DB & "DatUmsatz_Tresor.accdb").Length
            ' This lock file names another machine, so the vault database counts as open
            ' elsewhere: it is copied but must keep its size.
            File.WriteAllBytes(lauf.DB & "DatUmsatz_Tresor.laccdb", FremderHalter())
            File.SetLastWriteTime(lauf.DB & "DatInventur_be.mdb", Heute.AddDays(-20)) ' today's copy is kept all the same
            lauf.Starten()
            ' WartDate set to today marks the end of the maintenance run.
            Assert.True(lauf.Warten(Function() lauf.Datum("WartDate") = Heute))
            ' The day string goes in before the dot, so DatLog.accdb becomes DatLog plus ddMMyyyy
            ' plus .accdb.
            Dim sTag = Heute.ToString("ddMMyyyy")
            For Each sKopie In {"DatDaten_be.mdb", "DatUmsatz_be.mdb", "DatInventur_be.mdb", "DatUmsatz_Tresor.accdb", "DatLog.accdb"}
                Assert.True(File.Exists(sCompare & sKopie.Replace(".", sTag & ".")), sKopie)
            Next
            ' The dated backend copy must be a working database holding the single options row.
            Assert.Equal(1L, lauf.Sql(sCompare & "DatDaten_be" & sTag & ".mdb", "SELECT COUNT(*) FROM tblOptionen"))
            ' Below 100000 bytes shows the 200000-byte gap was given back in the log and the front
            ' end.
            Assert.True(New FileInfo(lauf.DB & "DatLog.accdb").Length < 100000 AndAlso New FileInfo(lauf.Ordner & "cashpro8.accdb").Length < 100000)
            Assert.Equal(1L, lauf.Sql(lauf.DB & "DatLog.accdb", "SELECT COUNT(*) FROM tblLogProtokoll WHERE LogInfo = 'Eintrag'"))
            Assert.Equal(lTresor, New FileInfo(lauf.DB & "DatUmsatz_Tresor.accdb").Length)
            Assert.False(File.Exists(sCompare & "DatDaten_be01112026.mdb"))
            ' The maintenance lock must be gone once the run is finished.
            Assert.False(File.Exists(lauf.DB & "CompareLock.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub Wartung_nichtFaelligOderBackendOffen_wirdUebersprungen()
        Using lauf As New CashProLauf
            ' Default data leaves maintenance not due, so the start goes straight on to the
            ' activation window and no Backup folder is made.
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("Vollversion Aktivieren"))
            Assert.False(Directory.Exists(lauf.DB & "Backup"))
        End Using
        Using lauf As New CashProLauf
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET WartDate = @p0, WartIntervall = 7", Heute.AddDays(-10))
            ' Maintenance is due as in the previous case, but a foreign holder in the backend's
            ' lock file must make the start skip it and leave WartDate unchanged.
            File.WriteAllBytes(lauf.DB & "DatDaten_be.ldb", FremderHalter())
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("Vollversion Aktivieren"))
            Assert.False(Directory.Exists(lauf.DB & "Backup"))
            Assert.Equal(Heute.AddDays(-10), lauf.Datum("WartDate"))
        End Using
    End Sub

    ' --- Auto backup ---------------------------------------------------------------------------

    ''' <summary>Makes the auto backup due, into this folder.</summary>
    Private Shared Sub SicherungFaellig(lauf As CashProLauf, sPfad As String)
        ' BackupDate one day back is what makes today's start run the backup, into sPfad.
        lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET AutoBackup = 1, BackupDate = @p0, BackupPfad = @p1", Heute.AddDays(-1), sPfad)
    End Sub

    <Fact>
    Public Sub Datensicherung_faellig_schreibtVerschluesseltesZip()
        Using lauf As New CashProLauf
            Dim sSicherung = lauf.Basis & "/Sicherung"
            Directory.CreateDirectory(sSicherung)
            SicherungFaellig(lauf, sSicherung)
            lauf.Starten()
            ' BackupDate set to today marks the backup as finished.
            Assert.True(lauf.Warten(Function() lauf.Datum("BackupDate") = Heute))
            ' The archive name carries only the day of the month, so a name like Sicherung_07.zip
            ' is reused each month.
            Using zip = ZipFile.Read(sSicherung & "/Sicherung_" & Heute.ToString("dd") & ".zip")
                ' Six databases are expected; with the ordinal sort, DatUmsatz_Tresor comes before
                ' DatUmsatz_be because uppercase T sorts before lowercase b.
                Assert.Equal({"DatDaten_be.mdb", "DatInventur_be.mdb", "DatLog.accdb", "DatUmsatz_Archiv.accdb", "DatUmsatz_Tresor.accdb", "DatUmsatz_be.mdb"},
                             zip.EntryFileNames.OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
                Dim eintrag = zip("DatDaten_be.mdb")
                Assert.Equal(EncryptionAlgorithm.WinZipAes256, eintrag.Encryption)
                ' Extracting into Stream.Null proves the stored password decrypts the entry
                ' without writing anything.
                eintrag.ExtractWithPassword(Stream.Null, CashPro8.My.MySettings.Default.ZipPasswort)
            End Using
            Assert.Contains("ZIP-File erstellt und in Ordnung", File.ReadAllText(sSicherung & "/BackupLog.txt"))
            ' The archive is built in the tmp folder and must not be left there after the copy.
            Assert.False(File.Exists(lauf.Ordner & "tmp/Sicherung_" & Heute.ToString("dd") & ".zip"))
        End Using
    End Sub

    <Fact>
    Public Sub Datensicherung_FehlendeDatenbankOderKopierfehler_stehenImLog()
        Using lauf As New CashProLauf
            Dim sSicherung = lauf.Basis & "/Sicherung"
            Directory.CreateDirectory(sSicherung)
            SicherungFaellig(lauf, sSicherung)
            ' With one database missing, the log must report an error for it and never claim the
            ' archive is in order.
            File.Delete(lauf.DB & "DatInventur_be.mdb")
            ' A culture that puts the month first must still end with BackupDate stored as today.
            lauf.Starten("en_US.UTF-8") ' month first
            lauf.Bestaetigen("Datensicherung")
            Assert.True(lauf.Warten(Function() lauf.Datum("BackupDate") = Heute))
            Dim sLog = File.ReadAllText(sSicherung & "/BackupLog.txt")
            Assert.Contains("Fehler beim Sichern von", sLog)
            Assert.DoesNotContain("in Ordnung", sLog)
        End Using
        Using lauf As New CashProLauf
            Dim sSicherung = lauf.Basis & "/Sicherung"
            ' A directory at the zip's target name makes the final copy fail after all databases
            ' have been packed.
            Directory.CreateDirectory(sSicherung & "/Sicherung_" & Heute.ToString("dd") & ".zip") ' the copy out of tmp fails
            SicherungFaellig(lauf, sSicherung)
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("CashPro - Fehlermeldung"))
            ' The log must show that the last database was still reached before the error.
            Assert.Contains("DatUmsatz_Archiv.accdb wird gesichert", File.ReadAllText(sSicherung & "/BackupLog.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub Fehler_landenImErrorlogUndInFrmFehlermeldung()
        Using lauf As New CashProLauf
            ' A backup folder that does not exist must end in the error window and an Errorlog
            ' entry naming the folder.
            SicherungFaellig(lauf, lauf.Basis & "/fehlt")
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("CashPro - Fehlermeldung"))
            Assert.Contains("fehlt", File.ReadAllText(lauf.Ordner & "Errorlog.txt"))
            lauf.Klicken("Schlie.*en") ' Schließen (the ß does not pass xdotool's command line)
            ' After Schließen the error window must disappear.
            Assert.True(lauf.Warten(Function() lauf.Fenster("CashPro - Fehlermeldung", 0) Is Nothing))
        End Using
    End Sub

    ' --- Update check --------------------------------------------------------------------------

    <Fact>
    Public Sub Updatepruefung_faellig_ServerLehntAb_AbbrechenFragtBeimNaechstenStart()
        Using lauf As New CashProLauf
            ' The last update check 30 days back makes it due; the server cannot be reached, and
            ' the error is logged under Snix_Connect.
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET AutoUpdate = -1, Update_Date = @p0, UserAccountName = 'kunde1'", Heute.AddDays(-30))
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("Programmaktualisierungen suchen"))
            Assert.NotNull(lauf.Fenster("CashPro - Fehlermeldung"))
            Assert.Contains("Snix_Connect", File.ReadAllText(lauf.Ordner & "Errorlog.txt"))
            lauf.Klicken("Abbrechen")
            ' Cancel must set Update_Date to 22 days back rather than to today.
            Assert.True(lauf.Warten(Function() lauf.Datum("Update_Date") = Heute.AddDays(-22)))
        End Using
    End Sub

    ' --- Login ---------------------------------------------------------------------------------

    ''' <summary>Registers this PC as the program does offline (Vollversion, no server), which then goes on to the login.</summary>
    Private Shared Sub OfflineRegistrieren(lauf As CashProLauf)
        ' Through the activation and the offline sign-up to the programming confirmation, after
        ' which the login opens.
        lauf.Klicken("Vollversion Aktivieren")
        lauf.Klicken("Online-Anmeldung")
        lauf.Bestaetigen("CashPro-Sicherheitsprogrammierung")
    End Sub

    <Fact>
    Public Sub Anmeldung_mitLogin_startetAccessUndEndet()
        Using lauf As New CashProLauf
            ' UserAnmeldung = 1 asks for a login; user 5 is the only account with a password.
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 1, UserAccountName = 'kunde1'")
            lauf.Sql(lauf.BackendDB, "INSERT INTO tblUser (UserID, User, Passwort) VALUES (5, 'kassierer', 'geheim')")
            lauf.Starten()
            OfflineRegistrieren(lauf)
            lauf.Klicken("Anmelden")
            ' Clicking Anmelden with empty fields must be refused with a message.
            lauf.Bestaetigen("User-Login")
            lauf.Eingeben("kassierer")
            lauf.Eingeben("falsch")
            lauf.Klicken("Anmelden")
            lauf.Bestaetigen("User-Login")
            ' After the wrong password no session row may exist yet.
            Assert.Equal(0L, lauf.Sql(lauf.DB & "DatTemp_be.mdb", "SELECT COUNT(*) FROM tblNetzwerk_tmp"))
            lauf.Eingeben("geheim")
            lauf.Klicken("Anmelden")
            Assert.True(lauf.Beendet())
            ' The session row is joined as name|id|LogStart: user 5 with LogStart -1 after a
            ' correct login.
            Assert.Equal("kassierer|5|-1", lauf.Sql(lauf.DB & "DatTemp_be.mdb", "SELECT UserName || '|' || UserID || '|' || LogStart FROM tblNetzwerk_tmp"))
            ' The last launch recorded must open the front end with /Runtime.
            Assert.EndsWith("cashpro8.accdb /Runtime", File.ReadAllText(lauf.Basis & "/MSACCESS_Aufrufe.txt").Trim())
            ' The start lock must be released once the front end has been launched.
            Assert.False(File.Exists(lauf.DB & "StartLocked.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub Anmeldung_sofort_alsAdmin_ohneFrontendMeldungUndEnde()
        Using lauf As New CashProLauf
            ' UserAnmeldung = 2 skips the login dialog, and the session is written for admin.
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 2, UserAccountName = 'kunde1'")
            lauf.Starten()
            OfflineRegistrieren(lauf)
            Assert.True(lauf.Beendet())
            ' admin with ID 1 and LogStart 0, unlike the -1 of an interactive login.
            Assert.Equal("admin|1|0", lauf.Sql(lauf.DB & "DatTemp_be.mdb", "SELECT UserName || '|' || UserID || '|' || LogStart FROM tblNetzwerk_tmp"))
            Assert.True(File.Exists(lauf.Basis & "/MSACCESS_Aufrufe.txt"))
        End Using
        Using lauf As New CashProLauf
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 2, UserAccountName = 'kunde1'")
            ' Without the front end file, the same start must show the start message and launch
            ' nothing.
            File.Delete(lauf.Ordner & "cashpro8.accdb")
            lauf.Starten()
            OfflineRegistrieren(lauf)
            lauf.Bestaetigen("Programmstart-CashPro 8")
            Assert.True(lauf.Beendet())
            Assert.False(File.Exists(lauf.Basis & "/MSACCESS_Aufrufe.txt"))
        End Using
    End Sub

    ' --- Year change ---------------------------------------------------------------------------

    <Fact>
    Public Sub Jahreswechsel_legtDasLogDesVorjahresAbUndBeginntLeer()
        Using lauf As New CashProLauf
            Dim iVorjahr = Heute.Year - 1
            ' Setting the stored year to last year makes this start the first one of a new year.
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET Jahr = @p0", iVorjahr)
            lauf.Sql(lauf.DB & "DatLog.accdb", "INSERT INTO tblLogProtokoll (PCKennung, LogInfo) VALUES ('KASSE1', 'Eintrag')")
            lauf.Starten()
            ' The empty template is read before the start, so its bytes can be compared with the
            ' new log.
            Dim bLeer = File.ReadAllBytes(lauf.Ordner & "tmp/DatLog_leer.accdb")
            ' The old log must be renamed with last year's number and replaced byte for byte by
            ' the empty template.
            Assert.True(lauf.Warten(Function() File.Exists(lauf.DB & "DatLog_" & iVorjahr & ".accdb") AndAlso File.ReadAllBytes(lauf.DB & "DatLog.accdb").SequenceEqual(bLeer)))
            ' The archived log keeps the one row inserted before the start.
            Assert.Equal(1L, lauf.Sql(lauf.DB & "DatLog_" & iVorjahr & ".accdb", "SELECT COUNT(*) FROM tblLogProtokoll"))
        End Using
    End Sub

End Class
