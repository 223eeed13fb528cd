' Compacts the program's Access databases when the control loads, takes a dated backup of most of
' them first and prunes old backups afterwards. Datenbanken_Compare writes a lock file next to the
' data databases. For each database it clears any leftover komp_ copy, compacts into that copy and
' swaps it in by deleting the original and renaming the copy. It then reopens conDatDaten on the
' new DatDaten_be.mdb, stamps the maintenance date and calls BackupCompare_Delete.
' CompareLock_Delete runs in Finally, so the lock file is removed however the Try is left.
Imports System.IO

Public Class uctl_comparedb

  '*****************************************************************************************
  'Prozedur:       uctl_comparedb_Load
  'Datum:          16.11.2017
  '*****************************************************************************************
  Private Sub uctl_comparedb_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

    ' The whole run happens synchronously inside Load, so the UI thread stays busy until every
    ' database is done. The explicit Refresh calls below are what make the status text visible in
    ' the meantime.
    Datenbanken_Compare()

  End Sub

  '*****************************************************************************************
  'Prozedur:       Datenbanken_Compare
  'Datum:          16.11.2017
  'Beschreibung:   Datenbanken komprimieren und warten
  '*****************************************************************************************
  Private Sub Datenbanken_Compare()

    Dim DatPath As String = Nothing
    Dim CompareFileName As String = Nothing
    Dim sDatumtext As String = Nothing
    Dim sBackupPath As String = Nothing
    Try

      ' Gives day, month and four-digit year with no separators, so day 07 of month 02 gives
      ' "0702" followed by the year. Appended to each backup name, it allows one backup per
      ' database per day.
      sDatumtext = Format(Now, "dd") & Format(Now, "MM") & Format(Now, "yyyy")
      ' The data databases are looked up in the folder of frmProgStart.FirstDBSave, while
      ' cashpro8.accdb and DatTemp_be.mdb are looked up under GetPath().
      DatPath = Path.GetDirectoryName(frmProgStart.FirstDBSave)
      ' Every path below is built by plain concatenation, so the folder must end in a backslash.
      If Microsoft.VisualBasic.Right(DatPath, 1) <> "\" Then
        DatPath &= "\"
      End If

      'Datenbankpfad für Backup vor dem Komprimieren
      sBackupPath = DatPath & "Backup\Compare"
      If Not Directory.Exists(sBackupPath) Then
        My.Computer.FileSystem.CreateDirectory(sBackupPath)
      End If
      ' The separator is added only after the existence check and the creation, which both get the
      ' path without it.
      sBackupPath &= "\"

      '******************************************************
      'Datei anlegen, das die Komprimierung beginnt
      CompareFileName = DatPath & "CompareLock.txt"
      ' The lock file holds the machine name and the start time and exists only while the run
      ' lasts.
      Using objWriter As New IO.StreamWriter(CompareFileName)
        objWriter.WriteLine(Environment.MachineName & " - " & Now)
        objWriter.Close()
      End Using

      ' Repaints the control before the long, blocking file work starts.
      Me.Refresh()
      '******************************************************

      'Komprimiert die Datenbank cashpro8.accdb
      If File.Exists(GetPath() & "komp_cashpro8.accdb") Then
        My.Computer.FileSystem.DeleteFile(GetPath() & "komp_cashpro8.accdb")
      End If
      ' AccDBKomprimierung is asked again before each .accdb database. When it returns False, that
      ' database is skipped entirely, including its backup.
      If AccDBKomprimierung() = True Then
        lblStatus.Text = "Datenbank cashpro8.accdb wird komprimiert. Bitte warten..."
        lblStatus.Refresh()

        ' The database is compacted into the komp_ copy first, and only on success is the original
        ' deleted and the copy renamed to the original name. A failed compaction therefore leaves
        ' the original in place. cashpro8.accdb gets no backup copy.
        If CompactDatabase_AccDB(GetPath() & "cashpro8.accdb", GetPath() & "komp_cashpro8.accdb", 0) = True Then
          My.Computer.FileSystem.DeleteFile(GetPath() & "cashpro8.accdb")
          My.Computer.FileSystem.RenameFile(GetPath() & "komp_cashpro8.accdb", "cashpro8.accdb")
        End If
      End If

      '*********************************************************************************
      'Komprimiert die Datenbank DatUmsatz_Tresor.accdb
      If File.Exists(DatPath & "komp_DatUmsatz_Tresor.accdb") Then
        My.Computer.FileSystem.DeleteFile(DatPath & "komp_DatUmsatz_Tresor.accdb")
      End If
      If AccDBKomprimierung() = True Then
        lblStatus.Text = "Datenbank DatUmsatz_Tresor.accdb wird komprimiert. Bitte warten..."
        lblStatus.Refresh()

        'Test ob die Datei schon gesichert wurde
        If Not File.Exists(sBackupPath & "DatUmsatz_Tresor" & sDatumtext & ".accdb") Then
          FileCopy(DatPath & "DatUmsatz_Tresor.accdb", sBackupPath & "DatUmsatz_Tresor" & sDatumtext & ".accdb")
          File.SetLastWriteTime(sBackupPath & "DatUmsatz_Tresor" & sDatumtext & ".accdb", Now) ' the copy's own date, which the pruning below goes by
        End If

        If CompactDatabase_AccDB(DatPath & "DatUmsatz_Tresor.accdb", DatPath & "komp_DatUmsatz_Tresor.accdb", 1) = True Then
          My.Computer.FileSystem.DeleteFile(DatPath & "DatUmsatz_Tresor.accdb")
          My.Computer.FileSystem.RenameFile(DatPath & "komp_DatUmsatz_Tresor.accdb", "DatUmsatz_Tresor.accdb")
        End If
      End If
      '*********************************************************************************

      '*********************************************************************************
      'Komprimiert die Datenbank DatLog.accdb
      If File.Exists(DatPath & "komp_DatLog.accdb") Then
        My.Computer.FileSystem.DeleteFile(DatPath & "komp_DatLog.accdb")
      End If
      If AccDBKomprimierung() = True Then
        lblStatus.Text = "Datenbank DatLog.accdb wird komprimiert. Bitte warten..."
        lblStatus.Refresh()

        'Test ob die Datei schon gesichert wurde
        If Not File.Exists(sBackupPath & "DatLog" & sDatumtext & ".accdb") Then
          FileCopy(DatPath & "DatLog.accdb", sBackupPath & "DatLog" & sDatumtext & ".accdb")
          File.SetLastWriteTime(sBackupPath & "DatLog" & sDatumtext & ".accdb", Now)
        End If

        If CompactDatabase_AccDB(DatPath & "DatLog.accdb", DatPath & "komp_DatLog.accdb", 1) = True Then
          My.Computer.FileSystem.DeleteFile(DatPath & "DatLog.accdb")
          My.Computer.FileSystem.RenameFile(DatPath & "komp_DatLog.accdb", "DatLog.accdb")
        End If
      End If
      '*********************************************************************************

      'Komprimiert die Datenbank DatTemp_be.mdb
      lblStatus.Text = "Datenbank DatTemp_be.mdb wird komprimiert. Bitte warten..."
      lblStatus.Refresh()
      ' DatTemp_be.mdb may sit directly under GetPath() or in its Datenbanken subfolder. Each copy
      ' found is compacted in place, and neither is backed up.
      If File.Exists(GetPath() & "Datenbanken\komp_DatTemp_be.mdb") Then
        My.Computer.FileSystem.DeleteFile(GetPath() & "Datenbanken\komp_DatTemp_be.mdb")
      End If
      If File.Exists(GetPath() & "komp_DatTemp_be.mdb") Then
        My.Computer.FileSystem.DeleteFile(GetPath() & "komp_DatTemp_be.mdb")
      End If

      If File.Exists(GetPath() & "DatTemp_be.mdb") Then
        If CompactDatabase(GetPath() & "DatTemp_be.mdb", GetPath() & "komp_DatTemp_be.mdb") = True Then
          My.Computer.FileSystem.DeleteFile(GetPath() & "DatTemp_be.mdb")
          My.Computer.FileSystem.RenameFile(GetPath() & "komp_DatTemp_be.mdb", "DatTemp_be.mdb")
        End If
      End If
      If File.Exists(GetPath() & "Datenbanken\DatTemp_be.mdb") Then
        If CompactDatabase(GetPath() & "Datenbanken\DatTemp_be.mdb", GetPath() & "Datenbanken\komp_DatTemp_be.mdb") = True Then
          My.Computer.FileSystem.DeleteFile(GetPath() & "Datenbanken\DatTemp_be.mdb")
          My.Computer.FileSystem.RenameFile(GetPath() & "Datenbanken\komp_DatTemp_be.mdb", "DatTemp_be.mdb")
        End If
      End If

      'Komprimiert die Datenbank DatDaten_be.mdb
      lblStatus.Text = "Datenbank DatDaten_be.mdb wird komprimiert. Bitte warten..."
      lblStatus.Refresh()
      If File.Exists(DatPath & "komp_DatDaten_be.mdb") Then
        My.Computer.FileSystem.DeleteFile(DatPath & "komp_DatDaten_be.mdb")
      End If
      'Test ob die Datei schon gesichert wurde
      If Not File.Exists(sBackupPath & "DatDaten_be" & sDatumtext & ".mdb") Then
        FileCopy(DatPath & "DatDaten_be.mdb", sBackupPath & "DatDaten_be" & sDatumtext & ".mdb")
        File.SetLastWriteTime(sBackupPath & "DatDaten_be" & sDatumtext & ".mdb", Now)
      End If

      If CompactDatabase(DatPath & "DatDaten_be.mdb", DatPath & "komp_DatDaten_be.mdb") = True Then
        My.Computer.FileSystem.DeleteFile(DatPath & "DatDaten_be.mdb")
        My.Computer.FileSystem.RenameFile(DatPath & "komp_DatDaten_be.mdb", "DatDaten_be.mdb")
      End If

      'Komprimiert die Datenbank DatUmsatz_be.mdb
      lblStatus.Text = "Datenbank DatUmsatz_be.mdb wird komprimiert. Bitte warten..."
      lblStatus.Refresh()
      If File.Exists(DatPath & "komp_DatUmsatz_be.mdb") Then
        My.Computer.FileSystem.DeleteFile(DatPath & "komp_DatUmsatz_be.mdb")
      End If
      'Test ob die Datei schon gesichert wurde
      If Not File.Exists(sBackupPath & "DatUmsatz_be" & sDatumtext & ".mdb") Then
        FileCopy(DatPath & "DatUmsatz_be.mdb", sBackupPath & "DatUmsatz_be" & sDatumtext & ".mdb")
        File.SetLastWriteTime(sBackupPath & "DatUmsatz_be" & sDatumtext & ".mdb", Now)
      End If

      If CompactDatabase(DatPath & "DatUmsatz_be.mdb", DatPath & "komp_DatUmsatz_be.mdb") = True Then
        My.Computer.FileSystem.DeleteFile(DatPath & "DatUmsatz_be.mdb")
        My.Computer.FileSystem.RenameFile(DatPath & "komp_DatUmsatz_be.mdb", "DatUmsatz_be.mdb")
      End If

      'Komprimiert die Datenbank DatInventur_be.mdb
      lblStatus.Text = "Datenbank DatInventur_be.mdb wird komprimiert. Bitte warten..."
      lblStatus.Refresh()
      If File.Exists(DatPath & "komp_DatInventur_be.mdb") Then
        My.Computer.FileSystem.DeleteFile(DatPath & "komp_DatInventur_be.mdb")
      End If
      'Test ob die Datei schon gesichert wurde
      If Not File.Exists(sBackupPath & "DatInventur_be" & sDatumtext & ".mdb") Then
        FileCopy(DatPath & "DatInventur_be.mdb", sBackupPath & "DatInventur_be" & sDatumtext & ".mdb")
        File.SetLastWriteTime(sBackupPath & "DatInventur_be" & sDatumtext & ".mdb", Now)
      End If

      If CompactDatabase(DatPath & "DatInventur_be.mdb", DatPath & "komp_DatInventur_be.mdb") = True Then
        My.Computer.FileSystem.DeleteFile(DatPath & "DatInventur_be.mdb")
        My.Computer.FileSystem.RenameFile(DatPath & "komp_DatInventur_be.mdb", "DatInventur_be.mdb")
      End If

      'Die geänderten Datenbanken müssen mit den neu komprimierten neu verbunden werden!
      If DatDatenCon_Open(DatPath & "DatDaten_be.mdb") = False Then
        Exit Sub
      End If

      ' There is no WHERE clause, so WartDate is set in every row of tblOptionen.
      Dim DCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand( _
            "Update tblOptionen SET WartDate = @NewDatum", _
             conDatDaten)

      DCmd.Parameters.Add("@NewDatum", OleDb.OleDbType.Date)
      ' Now.Date drops the time of day, so the stored value is midnight of the run day.
      DCmd.Parameters("@NewDatum").Value = Now.Date
      DCmd.ExecuteNonQuery()

      ' Old backups are pruned only after all compactions and the date update have finished
      ' without an exception.
      BackupCompare_Delete(sBackupPath)

    Catch inEx As System.IO.IOException
      'Fehler beim Zugriff auf die Datenbank

    Catch ex As Exception

      ' The log text carries the message, the stack trace and the full exception text.
      Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace & vbNewLine & ex.ToString)

    Finally
      'Compare gelaufen, Datei wieder löschen
      CompareLock_Delete(CompareFileName)
    End Try

  End Sub

  '******************************************************************************
  'Procedure:        CompareLock_Delete
  'Datum:            16.11.2017
  'Beschreibung:     Wartung gelaufen, Wartungsdatei löschen
  '*******************************************************************************
  Private Sub CompareLock_Delete(ByVal sCompareFile As String)

    ' CompareFileName is still Nothing if the Try failed before the lock file name was set.
    ' File.Exists returns False for Nothing, so nothing is deleted in that case.
    If File.Exists(sCompareFile) Then
      File.Delete(sCompareFile)
    End If

  End Sub

  '******************************************************************************
  'Procedure:        BackupCompare_Delete
  'Datum:            16.11.2017
  'Beschreibung:     alte Compare Backups löschen
  '*******************************************************************************
  Private Sub BackupCompare_Delete(ComparePath As String)

    Try

      ' Strips the trailing backslash added by the caller, except on a three-character root such
      ' as "C:\".
      If ComparePath.EndsWith("\") And ComparePath.Length > 3 Then
        ComparePath = ComparePath.Substring(0, ComparePath.Length - 1)
      End If
      Dim di As DirectoryInfo = New DirectoryInfo(ComparePath)
      ' Every backup name starts with "Dat", so this pattern picks up all of them. Any other file
      ' in the folder starting with "Dat" falls under the same age rule.
      Dim fiArr As FileInfo() = di.GetFiles("Dat*.*")
      Dim fri As FileInfo

      Dim Tagediff As Date

      For Each fri In fiArr
        ' Formatting the write time as a short date string and converting it back to Date drops
        ' the time of day; both conversions use the current culture.
        Tagediff = Format(fri.LastWriteTime, "d")
        Tagediff = Tagediff.AddDays(10)
        ' The comparison is strictly less than. A copy written on day D at 14:22 becomes D at
        ' midnight, plus 10 days, so it is kept on day D+10 and deleted from day D+11 on.
        If Tagediff < Now.Date Then
          File.Delete(fri.FullName)
        End If

      Next

    Catch ex As Exception
      Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace & vbNewLine & ex.ToString)
    End Try


  End Sub

End Class
