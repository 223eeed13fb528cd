' The registration and licence screens of CashPro8's start, each run from the program's start (see
' CashProLauf) on databases set up for the job, behind the licence checks: the server is never
' reached, no key is made; registrations are set up by the program's own offline path.
Imports System.Drawing
Imports System.Windows.Forms
Imports CashPro8

''' <summary>
''' Each Fact either starts CashPro8 in a process of its own through CashProLauf and checks its
''' windows and SQLite backend, or builds the program's controls in this process and sets its
''' My.Settings, which it must put back afterwards.
''' </summary>
Public Class LicenceTests

    ''' <summary>
    ''' Read once, when the class is first used; every expected date and remaining-day count below
    ''' is measured from it.
    ''' </summary>
    Private Shared ReadOnly Heute As Date = Date.Today
    ''' <summary>
    ''' Fenster wraps a title in ^ and $ as an xdotool regex, so the trailing .* lets this match any
    ''' message title that begins with the server sentence.
    ''' </summary>
    Private Const KeinServer As String = "Verbindung zum ZalveLio-Server konnte nicht hergestellt werden.*"

    ''' <summary>Saves this PC's registration as the offline activation does, installed on dInstall, with sRegKey appended when given.</summary>
    Private Shared Sub Registrierung(lauf As CashProLauf, dInstall As Date, Optional sRegKey As String = "")
        conDatDaten.Close()
        ' The last argument is True only when no key is given, so a call with "12345" also flips
        ' that flag; Assert.True fails the test at once if the save reports False.
        Assert.True(New ClsSSP().RegWerteInAccessDB_Save(lauf.BackendDB, "Voll", dInstall, 1, sRegKey, sRegKey = ""))
        conDatDaten.Close()
    End Sub

    ''' <summary>Clicks a point of a window given in its designer's size (for controls without text).</summary>
    Private Shared Sub KlickenBei(lauf As CashProLauf, x As Integer, y As Integer, Optional sTitel As String = "CashPro 8 - Programmstart", Optional iBreite As Integer = 540, Optional iHoehe As Integer = 280)
        Dim sId = lauf.Fenster(sTitel)
        Dim sGeo = lauf.Xdotool("getwindowgeometry --shell " & sId).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' getwindowgeometry --shell prints lines such as WIDTH=540; Substring(6) and Substring(7)
        ' cut the "WIDTH=" and "HEIGHT=" prefixes, and First throws when no such line comes back,
        ' as when no window was found.
        Dim w = CInt(sGeo.First(Function(s) s.StartsWith("WIDTH=")).Substring(6))
        Dim h = CInt(sGeo.First(Function(s) s.StartsWith("HEIGHT=")).Substring(7))
        ' Designer coordinates are scaled to the real window size with integer division: x 500 on
        ' a window 1080 wide, with iBreite 540, becomes 500*1080\540 = 1000.
        lauf.Xdotool("mousemove --window " & sId & " " & (x * w \ iBreite) & " " & (y * h \ iHoehe) & " click 1")
    End Sub

    ' --- Unregistered PC -----------------------------------------------------------------------

    <Fact>
    Public Sub NichtRegistriert_DemoOhneServer_ZurueckZurRegistrierung()
        Using lauf As New CashProLauf
            lauf.Starten()
            lauf.Klicken("Demoversion starten")
            lauf.Klicken("Anmelden")
            Assert.NotNull(lauf.Fenster(KeinServer))
            ' A point near the top right of the 540×280 design of the start window; after it the
            ' Registrierung screen must be back.
            KlickenBei(lauf, 500, 20)
            Assert.NotNull(lauf.Fenster("Registrierung"))
            ' The expected value is 0L, not 0, because SQLite's COUNT(*) comes back from
            ' ExecuteScalar as a boxed Long, and a boxed Integer 0 would not equal it.
            Assert.Equal(0L, lauf.Sql(lauf.BackendDB, "SELECT COUNT(*) FROM tblOptionen_User"))
        End Using
    End Sub

    <Fact>
    Public Sub NichtRegistriert_Vollversion_OfflineAktivierungSpeichertDieseKasse()
        Using lauf As New CashProLauf
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 1")
            lauf.Starten()
            lauf.Klicken("Vollversion Aktivieren")
            lauf.Klicken("Online-Anmeldung")
            ' UserAccountName is not preset here, unlike in the next test, so the Benutzeraccount
            ' message is answered and kunde1 is typed at 300,115 of the start window's design
            ' before Online-Anmeldung is pressed again.
            lauf.Bestaetigen("Benutzeraccount")
            KlickenBei(lauf, 300, 115)
            lauf.Xdotool("type --delay 20 kunde1")
            lauf.Klicken("Online-Anmeldung")
            lauf.Bestaetigen("CashPro-Sicherheitsprogrammierung")
            Assert.NotNull(lauf.Fenster("CashPro - Login"))
            ' The || operator joins the values into one string, so "1|1|1" means one row, with
            ' PCID 1 and KassenNr 1.
            Assert.Equal("1|1|1", lauf.Sql(lauf.BackendDB, "SELECT COUNT(*) || '|' || PCID || '|' || KassenNr FROM tblOptionen_User"))
            ' The KassenID must end in the till number and today's date as ddMMyy, day first.
            Assert.EndsWith("-1-" & Heute.ToString("ddMMyy"), CStr(lauf.Sql(lauf.BackendDB, "SELECT KassenID FROM tblOptionen_User")))
            Assert.Contains("in Betrieb genommen", CStr(lauf.Sql(lauf.BackendDB, "SELECT KassWechselHistorie FROM tblOptionen_User")))
            Assert.False(IsDBNull(lauf.Sql(lauf.BackendDB, "SELECT RegToken FROM tblOptionen_User")))
        End Using
    End Sub

    <Fact>
    Public Sub Registrierung_UndDemosperre_bleibenNachDemBeendenErhalten()
        Using lauf As New CashProLauf
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 1, UserAccountName = 'kunde1'")
            lauf.Starten()
            lauf.Klicken("Vollversion Aktivieren")
            lauf.Klicken("Online-Anmeldung")
            lauf.Bestaetigen("CashPro-Sicherheitsprogrammierung")
            lauf.Klicken("Abbrechen")
            Assert.True(lauf.Beendet())
            ' Deleted after each exit so that the next start finds no StartLocked.txt, the lock
            ' file that StartLock in CashProLauf writes as another user's launcher would.
            File.Delete(lauf.DB & "StartLocked.txt")
            lauf.Starten()
            ' Fenster matches the whole title, so the second start must show exactly "15 Tagen
            ' ab!".
            Assert.NotNull(lauf.Fenster("15 Tagen ab!"))
            lauf.Klicken("Registrieren")
            lauf.Klicken("Online-Anmeldung")
            lauf.Bestaetigen("CashPro-Sicherheitsprogrammierung")
            lauf.Klicken("Abbrechen")
            Assert.True(lauf.Beendet())
            File.Delete(lauf.DB & "StartLocked.txt")
            lauf.Sql(lauf.BackendDB, "DELETE FROM tblOptionen_User")
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("Registrierung"))
            lauf.Klicken("Demoversion starten")
            ' Fenster with 3 seconds gives Nothing when no such window shows up in that time, so
            ' the demo must stay barred even after the till rows are gone.
            Assert.Null(lauf.Fenster("Demoversion - Start", 3))
        End Using
    End Sub

    <Fact>
    Public Sub NichtRegistriert_ManuelleEingabe_LeerOderFalscherSchluesselWirdAbgelehnt()
        Using lauf As New CashProLauf
            lauf.Starten()
            lauf.Klicken("Vollversion Aktivieren")
            lauf.Klicken("Manuelle Eingabe")
            ' The .* in place of the ü of Schlüssel keeps the umlaut out of the xdotool command
            ' line.
            Assert.NotNull(lauf.Fenster("Manuelle Eingabe - Registrierungsschl.*ssel"))
            ' Entering nothing leaves the same input window open; only "12345" leads to the
            ' Registrierungsinformationen message and back to Vollversion - Registry, with no till
            ' row saved.
            lauf.Eingeben("")
            lauf.Klicken("Manuelle Eingabe")
            Assert.NotNull(lauf.Fenster("Manuelle Eingabe - Registrierungsschl.*ssel"))
            lauf.Eingeben("12345")
            lauf.Bestaetigen("Registrierungsinformationen")
            Assert.NotNull(lauf.Fenster("Vollversion - Registry"))
            Assert.Equal(0L, lauf.Sql(lauf.BackendDB, "SELECT COUNT(*) FROM tblOptionen_User"))
        End Using
    End Sub

    <Fact>
    Public Sub Registrierung_DemoGesperrt_VollversionBeiTE_ManuellBeiMiete()
        ' Runs inside this process against the referenced CashPro8 assembly; changing its shared
        ' settings works only because CashProLauf's assembly attribute turns off parallel test
        ' runs.
        Dim cSettings = CashPro8.My.MySettings.Default
        Try
            cSettings.DemoStop = 1
            cSettings.ProgVersion = "TE"
            cSettings.ProgArt = "M"
            Using w As New DialogWatcher(), f As New Form, uReg As New uctl_Reg, uVoll As New uctl_RegVoll
                f.Controls.Add(uReg)
                f.Controls.Add(uVoll)
                f.Show()
                ' DoEvents lets the pending window messages of the shown form run before the
                ' buttons' Enabled states are read.
                Application.DoEvents()
                Assert.False(uReg.btnDemo.Enabled)
                Assert.False(uReg.btnVollversion.Enabled)
                Assert.False(uVoll.btnManuell.Enabled)
            End Using
            Application.DoEvents()
        Finally
            ' The Finally closes conDatDaten and puts DemoStop, ProgVersion and ProgArt back to 0,
            ' "0" and "0", so later tests in this process start from those values.
            conDatDaten.Close()
            cSettings.DemoStop = 0
            cSettings.ProgVersion = "0"
            cSettings.ProgArt = "0"
        End Try
    End Sub

    ' --- A second PC where another till is registered ------------------------------------------

    Private Shared Sub ZweiteKasseRegistrieren(lauf As CashProLauf, sKnopf As String, Optional oHistorie As Object = "Kasse 1 in Betrieb genommen." & vbCrLf)
        lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 1, UserAccountName = 'kunde1'")
        ' The history goes in through Sql's @p0 parameter, so DBNull.Value is stored as SQL NULL,
        ' not as text; this till belongs to PCID KASSE1 and carries the token 'alt' for the later
        ' check.
        lauf.Sql(lauf.BackendDB, "INSERT INTO tblOptionen_User (Opt_Id, PCID, KassenNr, KassenID, RegToken, KassWechselHistorie) VALUES (1, 'KASSE1', 1, 'ALTKASSE-1-011126', 'alt', @p0)", oHistorie)
        lauf.Starten()
        lauf.Klicken("Vollversion Aktivieren")
        lauf.Klicken("Online-Anmeldung")
        lauf.Bestaetigen("CashPro-Sicherheitsprogrammierung")
        ' Clicks a point of the Kassenwechsel window in its 484×311 design; then sKnopf decides
        ' whether the old till is taken over or a new one is added.
        KlickenBei(lauf, 60, 118, "Kassenwechsel", 484, 311)
        lauf.Klicken(sKnopf)
        Assert.NotNull(lauf.Fenster("CashPro - Login"))
    End Sub

    <Fact>
    Public Sub ZweiterPC_AlteKasseUebernehmen_ZiehtIhreZeileAufDiesenPC()
        ' The history line is appended to the old text, and to a Null history (a till registered before that column) as well.
        For Each oHistorie As Object In {"Kasse 1 in Betrieb genommen." & vbCrLf, DBNull.Value}
            Using lauf As New CashProLauf
                ZweiteKasseRegistrieren(lauf, "Kasse .*bernehmen", oHistorie)
                ' The one row keeps KassenID ALTKASSE-1-011126, but its PCID is now 1, the value
                ' this PC gets in the offline activation test above.
                Assert.Equal("1|1|ALTKASSE-1-011126", lauf.Sql(lauf.BackendDB, "SELECT COUNT(*) || '|' || PCID || '|' || KassenID FROM tblOptionen_User"))
                ' For the Null history the pattern starts straight at any text before
                ' "PC-Kennung"; otherwise the old line with its CR LF (\r\n) must still open the
                ' text.
                Assert.Matches("^" & If(IsDBNull(oHistorie), "", "Kasse 1 in Betrieb genommen\.\r\n") & ".*PC-Kennung: KASSE1 wurde am", CStr(lauf.Sql(lauf.BackendDB, "SELECT KassWechselHistorie FROM tblOptionen_User")))
                Assert.NotEqual("alt", lauf.Sql(lauf.BackendDB, "SELECT RegToken FROM tblOptionen_User"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ZweiterPC_NeueKasse_FuegtDieNaechsteKassenNrHinzu()
        Using lauf As New CashProLauf
            ZweiteKasseRegistrieren(lauf, "Neue Kasse")
            ' group_concat over the rows ordered by KassenNr gives "KASSE1|1,1|2": the old till
            ' unchanged, and this PC added as PCID 1 with the next number, 2.
            Assert.Equal("KASSE1|1,1|2", lauf.Sql(lauf.BackendDB, "SELECT group_concat(PCID || '|' || KassenNr, ',') FROM (SELECT * FROM tblOptionen_User ORDER BY KassenNr)"))
        End Using
    End Sub

    ' --- Registered without key, in its activation period --------------------------------------

    <Fact>
    Public Sub Aktivierungszeitraum_RestTage_OKGehtZumLogin()
        Using lauf As New CashProLauf
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 1")
            ' An install 10 days ago leaves 15 − 10 = 5 days ("5 Tagen ab!"); the next test goes
            ' back 20 days, past the 15, to the expired screen.
            Registrierung(lauf, Heute.AddDays(-10))
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("5 Tagen ab!"))
            lauf.Klicken("OK")
            Assert.NotNull(lauf.Fenster("CashPro - Login"))
        End Using
    End Sub

    <Fact>
    Public Sub Aktivierungszeitraum_abgelaufen_OKGesperrtUndSystemsperreImToken()
        Using lauf As New CashProLauf
            lauf.Sql(lauf.BackendDB, "UPDATE tblOptionen SET UserAnmeldung = 1")
            Registrierung(lauf, Heute.AddDays(-20))
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("ist abgelaufen!"))
            Dim cSSP As New ClsSSP
            Try
                ' Warten polls every 250 ms for up to 60 s and swallows exceptions thrown while
                ' the program is still writing; the Finally then closes conDatDaten after the
                ' reads.
                Assert.True(lauf.Warten(Function() cSSP.BackendDB_TokenRead(lauf.BackendDB).Contains("Zugriff:Verweigert")))
            Finally
                conDatDaten.Close()
            End Try
            lauf.Klicken("OK")
            ' No login window may appear within 3 seconds of OK; Registrieren is the only way on.
            Assert.Null(lauf.Fenster("CashPro - Login", 3))
            lauf.Klicken("Registrieren")
            Assert.NotNull(lauf.Fenster("Vollversion - Registry"))
        End Using
    End Sub

    <Fact>
    Public Sub Aktivierungszeitraum_FarbenUnter15Und8Tagen_RegistrierenSperrtDemo()
        Dim cSettings = CashPro8.My.MySettings.Default
        Try
            ' Each tuple holds the days left, the expected label text and the expected colour: 20
            ' keeps ButtonFace, 10 gives Orange, and 1 gives IndianRed with the singular "Tag".
            For Each t In {(20, "20 Tagen ab!", SystemColors.ButtonFace), (10, "10 Tagen ab!", Color.Orange), (1, "1 Tag ab!", Color.IndianRed)}
                cSettings.RegAblaufdatum = Heute.AddDays(t.Item1)
                Using f As New Form, u As New uctl_RegAblauf
                    f.Controls.Add(u)
                    f.Show()
                    Application.DoEvents()
                    Assert.Equal(t.Item2, u.lblRestTage.Text)
                    Assert.Equal(t.Item3, u.lblRestTage.ForeColor)
                    Assert.True(u.btnOK.Enabled)
                    ' Each pass clicks Registrieren; after the loop DemoStop must be 1, and
                    ' frmProgStart's Panel1 must show uctl_RegVoll first.
                    u.btnRegistrieren.PerformClick()
                End Using
                Application.DoEvents()
            Next
            Assert.Equal(CByte(1), cSettings.DemoStop)
            Assert.IsType(Of uctl_RegVoll)(CashPro8.My.MyProject.Forms.frmProgStart.Panel1.Controls(0))
        Finally
            cSettings.DemoStop = 0
        End Try
    End Sub

    ' --- Key not this PC's ---------------------------------------------------------------------

    <Fact>
    Public Sub FremderSchluessel_Lizenzpruefung_OhneServerManuell_FalscherSchluesselAbgelehnt_AbbruchEndet()
        Using lauf As New CashProLauf
            ' With a key given, Registrierung passes False as the last flag, and this start opens
            ' Lizenzprüfung instead of the login.
            Registrierung(lauf, Heute, "12345")
            lauf.Starten()
            Assert.NotNull(lauf.Fenster("Lizenzpr.*fung"))
            lauf.Klicken("Online")
            Assert.NotNull(lauf.Fenster(KeinServer))
            lauf.Klicken("Manuell")
            ' The manual path must show a window titled with this machine's name and today's date
            ' as dd.MM.yyyy.
            Assert.NotNull(lauf.Fenster(Environment.MachineName & " - " & Heute.ToString("dd.MM.yyyy")))
            lauf.Klicken("OK")
            lauf.Bestaetigen("Manuelle Registrierung")
            ' Clicks 300,160 of the start window's design and types the wrong key 99999, which
            ' must be refused with Registrierungsinformationen before Abbruch ends the process
            ' within Beendet's 60 seconds.
            KlickenBei(lauf, 300, 160)
            lauf.Xdotool("type --delay 20 99999")
            lauf.Klicken("OK")
            lauf.Bestaetigen("Registrierungsinformationen")
            lauf.Klicken("Abbruch")
            Assert.True(lauf.Beendet())
        End Using
    End Sub

End Class
