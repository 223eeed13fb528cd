' Backs up the application's Access databases into one password-protected, AES-encrypted zip
' archive as soon as this control loads, and writes every step to a BackupLog.txt in the backup
' folder. Zip_Files adds the main database first and gives up if that fails; each later database
' is added only when it exists, and any failure there marks the whole run as failed. If a temp
' folder is used, the archive is built there and then copied to the backup folder. The copy is
' checked with the password, and the temp file is deleted only if that check passes.
Imports System.Environment
Imports System.IO

Public Class uctl_backup
  Private Sub Zip_Files()
    Dim sDBPath, sZipFile, sBackupPath, sDeleteFile As String
    Dim sPassWord As String
    Dim iEncrypt As Int32
    Dim lResult As Int32
    ' Set to 1 only when the archive is built in the temp folder; later it decides whether the
    ' archive must be copied into the backup folder.
    Dim boolTmpCreate As Byte = 0
    Dim TmpZipFile As String = Nothing
    Dim oWriter As System.IO.StreamWriter
    Dim sTmpPath As String = Nothing
    Dim filesize As Integer = 0
    Dim BackupSize As Integer = 0
    Dim sDecSep As String = Nothing
    Dim sLockFile As String = Nothing

    Try
      'Encoding
      sevZIP_SetLanguage(1)
      '1 .. 9
      ' 1 = fast (less compression)
      ' 9 = slow (best compression)
      sevZIP_SetCompressionRate(6)

      'Temp-Path
      sTmpPath = Application.StartupPath & "\tmp\"
      sevZIP_SetTempPath(sTmpPath)

      'DB-Path
      sDBPath = System.IO.Path.GetDirectoryName(frmProgStart.FirstDBSave) & "\"
      sBackupPath = frmProgStart.BackupPath
      'Backup-Log schreiben
      oWriter = My.Computer.FileSystem.OpenTextFileWriter(sBackupPath & "BackupLog.txt", True)
      'Append to the end of the file...
      oWriter.BaseStream.Seek(0, SeekOrigin.End)
      'Zip-File
      sZipFile = sDBPath & "DatDaten_be.mdb"
      'temp Path = Backup dir
      If sTmpPath <> sBackupPath Then
        ' The temp folder is used only when it differs from the backup folder and already exists;
        ' otherwise the archive is written straight to the backup folder.
        If Directory.Exists(sTmpPath) Then
          'wenn die Datensicherung im TMP und dann kopieren ins Backup Verzeichnis
          sBackupPath = sTmpPath
          boolTmpCreate = 1
        End If
      End If
      'Zip-Filename
      TmpZipFile = sBackupPath & "Sicherung_" & Format(Now, "dd") & ".zip"
      oWriter.WriteLine("Backup-Datei (ZIP-Erstellen): " & TmpZipFile)

      '------------------------------------------------------------------------
      ' Using Encryption Mode 5 is more secure than Mode 2 (LM/NTLM Passwords)
      ' but it could lead problems under Unix Systems, because PKWare Decompress
      ' or Decompress32 does not expand zip-files with AES Encryption.
      ' Encryption Mode 2 would be compatible with PKZIP/PKUNZIP-Utilities.
      '------------------------------------------------------------------------

      sevZip_SetEncryption(EncryptMode.emAES256)
      oWriter.WriteLine("Verschlüsselung: emAES256")
      oWriter.WriteLine("Passwortgeschützt!")
      'Backup wird mit welchem User und auf welchem PC durchgeführt
      oWriter.WriteLine("Backup wird durchgeführt durch den Windows-User: " & UserName & " auf PC: " & MachineName)
      ' PadLeft on a one-character string gives a separator line of 110 '=' characters in the log.
      oWriter.WriteLine("=".PadLeft(110, "="c))

      ' Cuts the file name off at the last backslash, so C:\Daten\DatDaten_be.mdb becomes C:\Daten
      ' without a trailing backslash; this folder is then given as the root directory.
      sDBPath = sZipFile.Substring(0, sZipFile.LastIndexOf("\"))
      sevZIP_SetRootDir(sDBPath)
      sPassWord = My.Settings.ZipPasswort
      iEncrypt = 2
      lblStatus.Text = "DatDaten_be.mdb wird gesichert..."
      ' Refresh repaints the label right away, because the zip calls that follow block the UI
      ' thread until they return.
      Me.lblStatus.Refresh()

      ' The handle of txtStatus goes to every zip call; txtStatus_TextChanged turns any numeric
      ' text in that box into the progress bar value.
      lResult = sevZIP_ZipAddFileEx(TmpZipFile, sZipFile, sPassWord, iEncrypt, txtStatus.Handle.ToInt32)
      oWriter.WriteLine(lblStatus.Text & " (" & TmpZipFile & ")")
      ' Only this first result decides whether the other files are added. A later file that
      ' cannot be added is logged as a failure, and the archive then counts as damaged.
      If lResult < 0 Then
        MsgBox("Fehler beim Erstellen des Zip-Files!", MsgBoxStyle.Critical)
        oWriter.WriteLine("Fehler beim Erstellen des Zip-Files!" & vbNewLine)
      Else
        '----------------------------------------------------------
        ' add all databases in backup
        sDBPath = System.IO.Path.GetDirectoryName(frmProgStart.FirstDBSave) & "\"
        sZipFile = sDBPath & "DatUmsatz_be.mdb"

        lblStatus.Text = "DatUmsatz_be.mdb wird gesichert..."
        Me.lblStatus.Refresh()
        ' The bar is reset before each file, so progress starts again from zero for every
        ' database.
        Me.ProgressBar1.Value = 0
        ' On failure the status text becomes the error message, and the next line logs that
        ' message; setting lResult to -1 skips the archive check later, so the run is reported as
        ' defective while the remaining files are still added.
        If sevZIP_ZipAddFileEx(TmpZipFile, sZipFile, sPassWord, iEncrypt, txtStatus.Handle.ToInt32) < 0 Then lblStatus.Text = "Fehler beim Sichern von " & sZipFile & "!" : lResult = -1
        oWriter.WriteLine(lblStatus.Text & " (" & TmpZipFile & ")")
        sZipFile = sDBPath & "DatInventur_be.mdb"
        lblStatus.Text = "DatInventur_be.mdb wird gesichert..."
        Me.lblStatus.Refresh()
        Me.ProgressBar1.Value = 0
        If sevZIP_ZipAddFileEx(TmpZipFile, sZipFile, sPassWord, iEncrypt, txtStatus.Handle.ToInt32) < 0 Then lblStatus.Text = "Fehler beim Sichern von " & sZipFile & "!" : lResult = -1
        oWriter.WriteLine(lblStatus.Text & " (" & TmpZipFile & ")")
        'Tresor_Umsatz Backup
        sZipFile = sDBPath & "DatUmsatz_Tresor.accdb"
        If File.Exists(sZipFile) Then
          lblStatus.Text = "DatUmsatz_Tresor.accdb wird gesichert..."
          Me.lblStatus.Refresh()
          Me.ProgressBar1.Value = 0
          If sevZIP_ZipAddFileEx(TmpZipFile, sZipFile, sPassWord, iEncrypt, txtStatus.Handle.ToInt32) < 0 Then lblStatus.Text = "Fehler beim Sichern von " & sZipFile & "!" : lResult = -1
          oWriter.WriteLine(lblStatus.Text & " (" & TmpZipFile & ")")
        End If
        'Wenn eine Log-Database exisitiert immer sichern
        sZipFile = sDBPath & "DatLog.accdb"
        If File.Exists(sZipFile) Then
          lblStatus.Text = "Log-DBs wird gesichert..."
          Me.lblStatus.Refresh()
          Me.ProgressBar1.Value = 0
          ' Only DatLog.accdb is checked for existence, but the wildcard adds every file in the
          ' folder whose name starts with DatLog.
          sZipFile = sDBPath & "DatLog*"
          If sevZIP_ZipAddFileEx(TmpZipFile, sZipFile, sPassWord, iEncrypt, txtStatus.Handle.ToInt32) < 0 Then lblStatus.Text = "Fehler beim Sichern von " & sZipFile & "!" : lResult = -1
          oWriter.WriteLine(lblStatus.Text & " (" & TmpZipFile & ")")
        End If
        'DatUmsatz_Archiv
        sZipFile = sDBPath & "DatUmsatz_Archiv.accdb"
        If File.Exists(sZipFile) Then
          lblStatus.Text = "DatUmsatz_Archiv.accdb wird gesichert..."
          Me.lblStatus.Refresh()
          Me.ProgressBar1.Value = 0
          If sevZIP_ZipAddFileEx(TmpZipFile, sZipFile, sPassWord, iEncrypt, txtStatus.Handle.ToInt32) < 0 Then lblStatus.Text = "Fehler beim Sichern von " & sZipFile & "!" : lResult = -1
          oWriter.WriteLine(lblStatus.Text & " (" & TmpZipFile & ")")
        End If
        '-------------------------------------
        'Wenn das Backup im Temp-Pfad gemacht wird, muß es
        'ins Backupverzeichnis kopiert werden
        If boolTmpCreate = 1 Then
          sDeleteFile = TmpZipFile
          'Kopieren in BackupPath
          FileIO.FileSystem.CopyFile(TmpZipFile, frmProgStart.BackupPath & Path.GetFileName(TmpZipFile), True)
          ' From here on TmpZipFile points to the copy in the backup folder, so the check below
          ' tests the copy and not the temp file.
          TmpZipFile = frmProgStart.BackupPath & Path.GetFileName(TmpZipFile)
          oWriter.WriteLine("Zip-File wird aus dem erstellten Temp-Verzeichnis: " & sTmpPath)
          oWriter.WriteLine("in das Backup-Verzeichnis: " & frmProgStart.BackupPath & " kopiert.")
        End If
        '-------------------------------------
        'Zipfile checken!
        If lResult >= 0 Then lResult = sevZIP_CheckZipFile(TmpZipFile, My.Settings.ZipPasswort)
        If lResult <> 0 Then
          MsgBox("ZIP-File ist Defekt!!!", MsgBoxStyle.Critical, "Datensicherung")
          oWriter.WriteLine("ZIP-File ist Defekt!!!" & vbNewLine)
        Else
          'Dateigröße ermitteln
          filesize = CInt(FileLen(TmpZipFile))
          BackupSize = CInt(BytesToMegabytes(filesize))
          lblStatus.Text = "ZIP-File erstellt und in Ordnung..."
          sDecSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
          ' The format "##,##0" groups digits with the current culture's separator, for example
          ' 1234567 becomes 1,234,567 under en-US.
          oWriter.WriteLine(lblStatus.Text & " / Dateigröße: " & BackupSize & " MB (" & Format(filesize, "##,##0") & " Bytes) ---> " & Now)
          Me.lblStatus.Refresh()
          'Delete temp file
          If File.Exists(sDeleteFile) Then
            ' The temp archive is removed only after the copy in the backup folder has passed the
            ' check.
            FileIO.FileSystem.DeleteFile(sDeleteFile)
          End If
        End If
      End If
      lblStatus.Text = Nothing
      Me.ProgressBar1.Value = 0
      oWriter.WriteLine("=".PadLeft(110, "="c) & vbNewLine)
      oWriter.Close()

    Catch ex As Exception
      Fehlerbehandlung(Now, ex.Message & "-" & ex.StackTrace & vbNewLine & vbNewLine)
    Finally
      ' Runs on both the normal path and the error path, so the log is closed even after an
      ' exception.
      If oWriter IsNot Nothing Then oWriter.Close()
      BackupLock_Delete(sLockFile)
    End Try
  End Sub

  ''' <summary>
  ''' The backup starts as soon as the control loads and blocks the UI until it finishes.
  ''' </summary>
  Private Sub uctl_backup_Load(sender As Object, e As EventArgs) Handles Me.Load
    Zip_Files()
  End Sub

  Private Sub txtStatus_TextChanged_1(sender As Object, e As EventArgs) Handles txtStatus.TextChanged
    ' Val gives 0 for text that does not begin with a number, so such text resets the bar.
    ProgressBar1.Value = CInt(Val(txtStatus.Text))
  End Sub

  ''' <summary>
  ''' Deletes the lock file only if it exists.
  ''' </summary>
  Private Sub BackupLock_Delete(sLockFile As String)
    If File.Exists(sLockFile) Then
      File.Delete(sLockFile)
    End If
  End Sub

  Private Sub ProgressBar1_Click(sender As Object, e As EventArgs) Handles ProgressBar1.Click

  End Sub
End Class
