Imports System.IO
Imports System.Data.OleDb

''' <summary>
''' Export Tresordatenbank: schreibt jede Tabelle der DatUmsatz_Tresor.accdb (im Ordner von
''' FirstDBSave) als CSV-Datei mit Kopfzeile in einen Ordner, den der Anwender wählt.
''' </summary>
Public Class uctl_tableexport

  ''' <summary>
  ''' Cancel exports nothing; otherwise every table of the database goes into the chosen folder.
  ''' </summary>
  Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
    If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
      TabellenExport(FolderBrowserDialog1.SelectedPath)
    End If
  End Sub

  '*****************************************************************************************
  'Prozedur:       TabellenExport
  'Beschreibung:   eine CSV-Datei je Tabelle der Tresordatenbank in den Zielordner schreiben
  '*****************************************************************************************
  Public Sub TabellenExport(ByVal sZielPfad As String)

    ' This is the same database file that Uctl_exportpruef reads, in the folder of
    ' frmProgStart.FirstDBSave.
    Dim sDBPfad As String = Path.GetDirectoryName(frmProgStart.FirstDBSave) & "\DatUmsatz_Tresor.accdb"
    Dim iAnzahl As Integer = 0
    Try
      If Not File.Exists(sDBPfad) Then
        lblStatus.Text = "Die Datenbank " & sDBPfad & " wurde nicht gefunden."
        Exit Sub
      End If

      Using con As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sDBPfad & ";")
        con.Open()
        ' The fourth restriction, TABLE_TYPE = "TABLE", limits the list to user tables and leaves
        ' out views and system tables.
        Dim dtTabellen As DataTable = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        For Each drTabelle As DataRow In dtTabellen.Rows
          Dim sTabelle As String = CStr(drTabelle("TABLE_NAME"))
          Dim dt As New DataTable
          ' The brackets keep table names that contain spaces usable in the SQL.
          Using da As New OleDbDataAdapter("SELECT * FROM [" & sTabelle & "]", con)
            da.Fill(dt)
          End Using
          ' The table name becomes the file name, and an existing file of that name is replaced.
          ' Any failure leaves the loop, and the files already written stay.
          CsvSchreiben(dt, sZielPfad & "\" & sTabelle & ".csv")
          ' Counts only tables whose file was completely written.
          iAnzahl += 1
        Next
      End Using
      ' Reached only when every table was written; after an error the label shows the message
      ' instead of the count.
      lblStatus.Text = iAnzahl & " Tabellen nach " & sZielPfad & " exportiert."

    Catch ex As Exception
      lblStatus.Text = "Der Export ist nicht möglich: " & ex.Message
      Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
    End Try

  End Sub

  '*****************************************************************************************
  'Prozedur:       CsvSchreiben
  'Beschreibung:   Tabelle als CSV (Semikolon, Kopfzeile mit den Spaltennamen) schreiben
  '*****************************************************************************************
  Friend Shared Sub CsvSchreiben(ByVal dt As DataTable, ByVal sDatei As String)

    ' Friend Shared so that Uctl_exportpruef can call it without an instance. False overwrites an
    ' existing file, and Encoding.UTF8 makes the StreamWriter begin the file with a byte-order
    ' mark.
    Using sw As New StreamWriter(sDatei, False, System.Text.Encoding.UTF8)
      For Each dc As DataColumn In dt.Columns
        ' The separator goes before every column except the one at ordinal 0, so no line ends with
        ' a semicolon.
        If dc.Ordinal > 0 Then sw.Write(";")
        sw.Write(CsvFeld(dc.ColumnName))
      Next
      sw.WriteLine()
      For Each dr As DataRow In dt.Rows
        For Each dc As DataColumn In dt.Columns
          If dc.Ordinal > 0 Then sw.Write(";")
          ' Convert.ToString turns DBNull into an empty field. Numbers and dates take the current
          ' culture's format.
          sw.Write(CsvFeld(Convert.ToString(dr(dc))))
        Next
        sw.WriteLine()
      Next
    End Using

  End Sub

  Private Shared Function CsvFeld(ByVal sWert As String) As String
    ' Fields holding a semicolon, a quote, CR or LF are wrapped in quotes with inner quotes
    ' doubled, so Kaffee "gross" becomes "Kaffee ""gross""". Any other value is written as it is.
    If sWert.IndexOfAny(New Char() {";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
      Return """" & sWert.Replace("""", """""") & """"
    End If
    Return sWert
  End Function

End Class
