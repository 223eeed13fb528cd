Imports System.IO
Imports System.Data.OleDb

''' <summary>
''' Export Betriebsprüfung: schreibt für den gewählten Zeitraum die Belege (tblUmsatz mit
''' tblUmsatz_Detail) und die Tagesabschlüsse (tblTageabschluss) der DatUmsatz_Tresor.accdb
''' als CSV-Dateien in einen Ordner, den der Anwender wählt.
''' </summary>
Public Class Uctl_exportpruef

  ''' <summary>
  ''' Cancelling the folder dialog exports nothing. The two date pickers give an inclusive range,
  ''' and ZeitraumLesen later drops their time of day.
  ''' </summary>
  Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
    If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
      PruefExport(dtpVon.Value, dtpBis.Value, FolderBrowserDialog1.SelectedPath)
    End If
  End Sub

  '*****************************************************************************************
  'Prozedur:       PruefExport
  'Beschreibung:   Belege, Belegpositionen und Tagesabschlüsse von dVon bis dBis exportieren
  '*****************************************************************************************
  Public Sub PruefExport(ByVal dVon As Date, ByVal dBis As Date, ByVal sZielPfad As String)

    ' The database is looked up in the folder of frmProgStart.FirstDBSave, the same place
    ' TabellenExport in uctl_tableexport uses.
    Dim sDBPfad As String = Path.GetDirectoryName(frmProgStart.FirstDBSave) & "\DatUmsatz_Tresor.accdb"
    Try
      ' Only the date parts are compared, so the same day picked with different times still counts
      ' as a one-day range.
      If dVon.Date > dBis.Date Then
        lblStatus.Text = "Der Zeitraum ist leer: 'Von' liegt nach 'Bis'."
        Exit Sub
      End If
      If Not File.Exists(sDBPfad) Then
        lblStatus.Text = "Die Datenbank " & sDBPfad & " wurde nicht gefunden."
        Exit Sub
      End If

      Dim dtBelege, dtPositionen, dtAbschluesse As DataTable
      ' One connection serves all three reads. It is closed before any file is written, because
      ' the filled DataTables hold their rows on their own.
      Using con As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sDBPfad & ";")
        con.Open()
        ' Receipts are chosen by Rechnungsdatum. The positions query applies the same filter
        ' through the join, so it returns the positions of exactly these receipts.
        dtBelege = ZeitraumLesen(con, "SELECT * FROM tblUmsatz " &
            "WHERE tblUmsatz.Rechnungsdatum >= @Von AND tblUmsatz.Rechnungsdatum < @Bis ORDER BY tblUmsatz.Umsatz_ID", dVon, dBis)
        dtPositionen = ZeitraumLesen(con, "SELECT tblUmsatz_Detail.* FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
            "WHERE tblUmsatz.Rechnungsdatum >= @Von AND tblUmsatz.Rechnungsdatum < @Bis ORDER BY tblUmsatz_Detail.U_ID", dVon, dBis)
        dtAbschluesse = ZeitraumLesen(con, "SELECT * FROM tblTageabschluss " &
            "WHERE tblTageabschluss.Tagesdatum >= @Von AND tblTageabschluss.Tagesdatum < @Bis ORDER BY tblTageabschluss.Tagesdatum", dVon, dBis)
      End Using

      ' Positions come only through the join to receipts, so with no receipts there are none
      ' either. In that case no file is written at all.
      If dtBelege.Rows.Count = 0 And dtAbschluesse.Rows.Count = 0 Then
        lblStatus.Text = "Im Zeitraum " & Format(dVon, "dd.MM.yyyy") & " - " & Format(dBis, "dd.MM.yyyy") & " gibt es keine Belege und keine Tagesabschlüsse."
        Exit Sub
      End If

      ' The range goes into every file name as yyyyMMdd-yyyyMMdd, so exporting the same range
      ' again overwrites the earlier files.
      Dim sZeitraum As String = Format(dVon, "yyyyMMdd") & "-" & Format(dBis, "yyyyMMdd")
      ' The three files are written one after another. If a later one fails, the earlier ones stay
      ' in the folder and the Catch shows the error.
      uctl_tableexport.CsvSchreiben(dtBelege, sZielPfad & "\Belege_" & sZeitraum & ".csv")
      uctl_tableexport.CsvSchreiben(dtPositionen, sZielPfad & "\Belegpositionen_" & sZeitraum & ".csv")
      uctl_tableexport.CsvSchreiben(dtAbschluesse, sZielPfad & "\Tagesabschluesse_" & sZeitraum & ".csv")
      lblStatus.Text = dtBelege.Rows.Count & " Belege (" & dtPositionen.Rows.Count & " Positionen) und " &
          dtAbschluesse.Rows.Count & " Tagesabschlüsse nach " & sZielPfad & " exportiert."

    Catch ex As Exception
      ' Every failure, from opening the database to writing a file, ends here. The message goes to
      ' the label, and the message and stack trace go to Fehlerbehandlung with the current time.
      lblStatus.Text = "Der Export ist nicht möglich: " & ex.Message
      Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
    End Try

  End Sub

  ''' <summary>Zeilen mit dem Datum ab dVon bis einschließlich dBis.</summary>
  Private Function ZeitraumLesen(ByVal con As OleDbConnection, ByVal sSql As String, ByVal dVon As Date, ByVal dBis As Date) As DataTable
    ' Fills a new table from sSql, which must name @Von before @Bis. OleDb binds parameters by
    ' position, not by name, so the Add order below has to match the SQL text.
    Dim dt As New DataTable
    Using da As New OleDbDataAdapter(sSql, con)
      da.SelectCommand.Parameters.Add("@Von", OleDbType.Date).Value = dVon.Date
      ' The upper bound is midnight of the day after dBis and the queries compare with '<', so
      ' every time of day on dBis is included. For Von = Bis = day D, the rows run from D 00:00 to
      ' just before D+1 00:00.
      da.SelectCommand.Parameters.Add("@Bis", OleDbType.Date).Value = dBis.Date.AddDays(1)
      da.Fill(dt)
    End Using
    Return dt
  End Function

End Class
