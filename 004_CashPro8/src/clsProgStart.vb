' Coordinates program start-up: a database maintenance check, an automatic backup, the login or
' direct launch of the till software, and a pair of lock files that keep users from starting the
' program while another user is starting it or while the database is being compacted. Each public
' step swaps a user control into frmProgStart.Panel1 and then makes the panel visible. StartLocked
' writes StartLocked.txt next to a given file path, StartLocked_Check reads it (and
' CompareLock.txt) to decide whether a start may proceed, and StartLocked_Delete removes it.
Imports System.IO
Imports Microsoft.Win32

Public Class clsProgStart
    Private Const userRoot As String = "HKEY_CURRENT_USER"
    Private Const subkey As String = "Software"
    ''' <summary>
    ''' Full registry path including the hive name, the form Registry.GetValue expects;
    ''' StartLocked_Check reads BackendDBPath from it.
    ''' </summary>
    Private Const keyName As String = userRoot & "\" & subkey & "\ZalveLio\" & "CashPro" & "\" & "8.0"

    'Compare
    Public Sub ProgDB_Compare(ByVal sDatDatenPath As String, ByVal dWartDate As Date, ByVal bIntervall As Byte)
        Try
            ' A zero interval compares equal to Nothing, so maintenance is off when bIntervall is
            ' 0. Example: last maintenance 10 days ago with interval 7 gives a date before today
            ' minus 7, so the check runs.
            If dWartDate < Now.Date.AddDays(-bIntervall) And bIntervall <> Nothing Then
                ' The shared connection is closed before DatenbankOpen is tried with the given
                ' path, and the compare control is shown only if that open reports False.
                conDatDaten.Close()
                Application.DoEvents()
                If DatenbankOpen(sDatDatenPath) = False Then
                    frmProgStart.Panel1.Controls.Clear()
                    frmProgStart.Panel1.Controls.Add(New uctl_comparedb)
                    Application.DoEvents()
                    frmProgStart.Panel1.Visible = True
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.StackTrace)
        End Try
    End Sub

    Public Sub AutoBackup(ByVal bAutobackup As Byte, ByVal dBackupDate As Date, ByVal strBackupPath As String, ByVal strFirstDBPath As String)
        Try
            ' Runs at most once per day, because the stored date must be before today and
            ' AutoBackupDate_Write then stamps today. It also needs the flag to be exactly 1 and a
            ' non-empty backup path.
            If bAutobackup = 1 And dBackupDate < Now.Date() And strBackupPath > "" Then

                Dim sevenZalz As String = "YOUR-7ZIP-LICENSE-KEY"

                sevZIP_Init(sevenZalz)
                frmProgStart.Panel1.Controls.Clear()
                frmProgStart.Panel1.Controls.Add(New uctl_backup)
                Application.DoEvents()
                frmProgStart.Panel1.Visible = True

                'Datum updaten
                AutoBackupDate_Write(strFirstDBPath)
                frmProgStart.Panel1.Controls.Clear()

            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    Private Sub AutoBackupDate_Write(strdbpath)
        Try
            If DatDatenCon_Open(strdbpath) = False Then Exit Sub
            ' The statement has no WHERE clause, so every row of tblOptionen gets today's date.
            Dim cmd As New OleDb.OleDbCommand("Update tblOptionen SET BackupDate = @NewDatum", conDatDaten)
            cmd.Parameters.Add("@NewDatum", OleDb.OleDbType.Date)
            cmd.Parameters("@NewDatum").Value = Now.Date
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Any value other than 1 or 2 only stores the program version.
    ''' </summary>
    Public Sub LoginSystem(ByVal bLoginStarten As Byte) 'Form Login öffnen "0 = Nichts 1 = Login 2 = Proggy Starten"
        Try
            'DB-Version in Registry speichern (Datenbankpfad wird gespeichert nachdem der Login erfolgt ist)
            Dim ssp As New ClsSSP
            ssp.ProgVers_Save(frmProgStart.FirstDBSave)

            If bLoginStarten = 1 Then
                frmProgStart.Panel1.Controls.Clear()
                frmProgStart.Panel1.Controls.Add(New uctl_login)
                Application.DoEvents()
                frmProgStart.Panel1.Visible = True
            ElseIf bLoginStarten = 2 Then


                'Ist die Datenbankdatei vorhanden?
                If Not IO.File.Exists(GetPath() + "cashpro8.accdb") Then
                    MessageBox.Show("Die Datei cashpro8.accdb konnte nicht im angegebenen Verzeichnis gefunden werden. Ein Programmstart ist nicht möglich!", "Programmstart-CashPro 8", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Event_Mangagement.EventExitApp(True)
                    Exit Sub
                End If

                Dim cls_LogSave As New cls_LoginSave
                ' Direct start (mode 2) skips the login, so user rights for admin are written here
                ' before launching.
                cls_LogSave.Userrechte_TmpDatei_speichern("admin", 1, False)

                'Programmstart--Schauen ob die Kassensoftware bereits ausgeführt wird
                Dim clsALU As New clsAnwendungLaeuft
                ' If a window with this title already exists, it is brought to the front and this
                ' instance exits, so only one till instance runs.
                If clsALU.AnwendunginTaskManager("ZalveLio - Kassensoftware") = False Then
                    frmProgStart.TopMost = True
                    KassensoftwareCashPro_Start()
                Else
                    frmProgStart.TopMost = True
                    AppActivate("ZalveLio - Kassensoftware")
                    Event_Mangagement.EventExitApp(True)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one record to StartLocked.txt in the folder of sPath: the Windows user name padded
    ''' to 40 characters, then the current date and time padded to 40 characters, then a line break.
    ''' </summary>
    Public Sub StartLocked(sPath As String)
        Dim sStartLockText As String
        Dim sPCKennung As String = System.Environment.UserName
        sPCKennung = sPCKennung.PadRight(40, " ")


        Dim dDate As Date = Now

        ' sPath is a file path, and only its directory is used.
        sPath = IO.Path.GetDirectoryName(sPath)
        sStartLockText = sPath + "\StartLocked.txt"

        Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sStartLockText, True)
        objWriter.Write(sPCKennung)
        objWriter.WriteLine(CStr(dDate).PadRight(40, " "))
        objWriter.Close()

    End Sub

    Public Function StartLocked_Check() As Boolean
        Dim isOK As Boolean = False

        Try

            ' The lock folder is the program folder when StartLocked.txt exists there. Otherwise
            ' it is the folder of the BackendDBPath file from the registry, if that file exists.
            Dim sPath As String = modAllgemein.GetPath() + "StartLocked.txt"

            If File.Exists(sPath) = False Then
                Dim strdbpath As String = Registry.GetValue(keyName, "BackendDBPath", "Nothing")
                If strdbpath <> "Nothing" And File.Exists(strdbpath) Then
                    sPath = strdbpath
                End If
            End If

            sPath = IO.Path.GetDirectoryName(sPath) + "\"

            If File.Exists(sPath + "CompareLock.txt") Then
                Dim cLock As Date
                Dim slock As String = Nothing

                Using sr As StreamReader = New StreamReader(sPath + "CompareLock.txt")
                    slock = sr.ReadLine
                    sr.Close()
                End Using

                ' The last 19 characters of the first line are taken as the lock time.
                If IsDate(Strings.Right(slock, 19)) Then
                    cLock = CDate(Strings.Right(slock, 19))

                    'Wenn Datei älter als 15 Minuten ist, dann muss irgendwas schiefgelaufen sein (zb. ist das Programm beim Datenbankkomprimieren aufgrund mangelnder Rechte des Accounts abgestürzt) 
                    'und daher löschen wir die Datei. Ein normales Compare-Lock kann nicht länger als 15 Minuten dauern, egal wie groß die Datenbank ist.
                    If cLock.AddMinutes(15) < Now AndAlso File.Exists(sPath + "CompareLock.txt") Then

                        File.Delete(sPath + "CompareLock.txt")
                        isOK = True

                        ' Exit Try skips the StartLocked check and returns True immediately.
                        Exit Try

                    End If
                End If

                ' A fresh compare lock blocks the start, and isOK stays False.
                MessageBox.Show("CashPro führt aktuell eine Datenbankwartung durch:" + vbNewLine + vbNewLine + slock + vbNewLine + vbNewLine + "Während dieses Vorgangs ist ein Programmstart nicht möglich." + vbNewLine + "Bitte versuchen Sie es später noch einmal.", "CashPro-Datenbankwartung", MessageBoxButtons.OK, MessageBoxIcon.Information)
                slock = Nothing

                Exit Try

            End If

            sPath = sPath + "StartLocked.txt"

            If File.Exists(sPath) Then

                Dim sLockText As String = Nothing
                Dim sStartLockText As String
                Dim dStartLockText As Date

                Using fs As Stream = New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    ' The array bound is 40, so each read takes 41 bytes. Chunks are decoded,
                    ' stripped of null characters and concatenated into sLockText until a chunk
                    ' parses as a date.
                    Dim buffer(40) As Byte
                    Dim uniEncoding As New System.Text.UTF8Encoding(True)

                    Do While (fs.Read(buffer, 0, buffer.Length) > 0)
                        sStartLockText = uniEncoding.GetString(buffer)
                        sStartLockText = modKomp.TrimNullChar(sStartLockText)
                        sLockText = sLockText + sStartLockText

                        If IsDate(sStartLockText) Then
                            dStartLockText = CDate(sStartLockText)
                            Exit Do
                        End If
                    Loop
                    fs.Close()
                End Using

                ' A start lock is honoured for 3 minutes after its recorded time. If no chunk
                ' parsed as a date, the default date plus 3 minutes is long past, so the file is
                ' deleted and the start is allowed.
                dStartLockText = dStartLockText.AddMinutes(3)

                Dim dZeit0 As String = Now.TimeOfDay.ToString
                Dim dZeit1 As String = dStartLockText.TimeOfDay.ToString

                Dim d0 As TimeSpan = TimeSpan.Parse(dZeit0)
                Dim d1 As TimeSpan = TimeSpan.Parse(dZeit1)
                Dim ts As TimeSpan = d1.Subtract(d0)
                Dim iTimediff As Integer = 0
                ' Whole minutes remaining, rounded up by the +1 below. Example: lock at 10:00:00
                ' expires at 10:03:00; at 10:01:30 the difference is 1:30, giving 1 + 1 = 2
                ' minutes in the message.
                iTimediff = ts.Hours * 60 + ts.Minutes
                iTimediff = iTimediff + 1

                If dStartLockText > Now Then
                    MessageBox.Show("Die CashPro-Anwendung wird von einem User gestartet:" + vbNewLine + vbNewLine + sLockText + vbNewLine + vbNewLine + "Bitte warten Sie diesen Vorgang ab und versuchen Sie die Anwendung in ca. " + CStr(iTimediff) + " Minute(n) neu zu starten!", "CashPro-Start", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    If File.Exists(sPath) Then
                        File.Delete(sPath)
                    End If
                    isOK = True
                End If
                dZeit0 = Nothing
                dZeit1 = Nothing

            Else
                'Erstmalig zukünftig vorgesehen wenn zb. der PC abstürzt währens der Datenbank Komprimier-Vorgang
                isOK = True
            End If

        Catch ex0 As FileNotFoundException
            ' A lock file that vanishes between the existence check and the read counts as no
            ' lock.
            isOK = True
        Catch ex1 As FileLoadException
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message + vbCrLf + ex.StackTrace)
        End Try

        Return isOK
    End Function

    ''' <summary>
    ''' Takes a file path like StartLocked does and removes StartLocked.txt from that file's folder.
    ''' </summary>
    Public Sub StartLocked_Delete(sPath As String)
        sPath = IO.Path.GetDirectoryName(sPath) + "\"

        Dim sStartLockText As String
        sStartLockText = sPath + "\StartLocked.txt"

        If IO.File.Exists(sStartLockText) Then
            IO.File.Delete(sStartLockText)
        End If
    End Sub

    Public Sub KassensoftwareCashPro_Start()
        Try
            'a_2000 Start
            Dim sAccessPfad As String = My.Settings.AccessPath
            Dim sProgPfad As String = GetPath()

            'Proggy starten
            Dim prog = New Process()
            ' Launches the executable named in the AccessPath setting with the quoted
            ' cashpro8.accdb path and the /Runtime switch, so paths containing spaces stay one
            ' argument.
            prog.StartInfo = New ProcessStartInfo(sAccessPfad, Chr(34) + sProgPfad + "cashpro8.accdb" + Chr(34) + " /Runtime")
            prog.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            prog.Start()

            ' Waits two seconds after starting the process, then shuts this launcher down.
            System.Threading.Thread.Sleep(2000)
            Event_Mangagement.EventExitApp(True)

        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub
End Class
