' Stand-in for sevZIP, a commercial zip DLL: the sevZIP_* functions the backup calls, handing the
' zip work on to DotNetZip (WinZip AES-256 encryption). It holds no licence of its own: the key
' given to sevZIP_Init is not checked.
Imports System.Windows.Forms
Imports Ionic.Zip

Public Enum EncryptMode As Int32
    emAES256 = 5
End Enum

Public Module modSevZIP

    Private _Verschluesselung As EncryptMode = EncryptMode.emAES256
    Private _Rate As Int32 = 6
    Private _TempPfad As String = Nothing
    Private _RootDir As String = Nothing

    ' Setzt die Einstellungen zurück (der Lizenzschlüssel wird nicht geprüft).
    Public Function sevZIP_Init(ByVal sKey As String) As Int32
        _Verschluesselung = EncryptMode.emAES256
        _Rate = 6
        _TempPfad = Nothing
        _RootDir = Nothing
        Return 0
    End Function

    ' Der Stand-in gibt keine Meldungen aus: die Sprache bleibt ohne Wirkung.
    Public Function sevZIP_SetLanguage(ByVal iLanguage As Int32) As Int32
        Return 0
    End Function

    ' 1 = schnell ... 9 = beste Kompression
    Public Function sevZIP_SetCompressionRate(ByVal iRate As Int32) As Int32
        _Rate = Math.Max(0, Math.Min(9, iRate))
        Return 0
    End Function

    Public Function sevZIP_SetTempPath(ByVal sPath As String) As Int32
        _TempPfad = sPath
        Return 0
    End Function

    Public Function sevZip_SetEncryption(ByVal eMode As EncryptMode) As Int32
        _Verschluesselung = eMode
        Return 0
    End Function

    ' Die Dateien werden im Zip mit ihrem Pfad relativ zu diesem Ordner abgelegt.
    Public Function sevZIP_SetRootDir(ByVal sPath As String) As Int32
        _RootDir = sPath
        Return 0
    End Function

    ''' <summary>
    ''' Adds a file, or every file matching a wildcard, to the zip (created when missing),
    ''' encrypted with the password. The progress in percent goes as text to the control whose
    ''' window handle is hWnd. Returns the number of files added, or a negative error number.
    ''' </summary>
    Public Function sevZIP_ZipAddFileEx(ByVal sZipFile As String, ByVal sFiles As String, ByVal sPassword As String, ByVal iMode As Int32, ByVal hWnd As Int32) As Int32
        Try
            sZipFile = sZipFile.Replace("\", "/")
            sFiles = sFiles.Replace("\", "/")
            Dim sDir As String = Path.GetDirectoryName(sFiles)
            Dim sDateien As String() = Directory.GetFiles(sDir, Path.GetFileName(sFiles))
            If sDateien.Length = 0 Then Return -2

            Dim sRoot As String = If(_RootDir, sDir).Replace("\", "/").TrimEnd("/"c) & "/"
            Dim ctlStatus As Control = If(hWnd = 0, Nothing, Control.FromHandle(New IntPtr(hWnd)))

            Using zip As ZipFile = If(File.Exists(sZipFile), ZipFile.Read(sZipFile), New ZipFile(sZipFile))
                zip.CompressionLevel = CType(_Rate, Ionic.Zlib.CompressionLevel)
                If _TempPfad <> "" AndAlso Directory.Exists(_TempPfad.Replace("\", "/")) Then zip.TempFileFolder = _TempPfad.Replace("\", "/")
                If sPassword <> "" Then
                    zip.Password = sPassword
                    zip.Encryption = If(_Verschluesselung = EncryptMode.emAES256, EncryptionAlgorithm.WinZipAes256, EncryptionAlgorithm.PkzipWeak)
                End If
                For Each sDatei As String In sDateien
                    Dim sImZip As String = Path.GetDirectoryName(sDatei).Replace("\", "/") & "/"
                    sImZip = If(sImZip.StartsWith(sRoot), sImZip.Substring(sRoot.Length), "")
                    ' Die Datenbank kann offen sein: sie wird über einen geteilten Stream gelesen.
                    Dim sName As String = sImZip & Path.GetFileName(sDatei)
                    If zip.ContainsEntry(sName) Then zip.RemoveEntry(sName)
                    Dim sQuelle As String = sDatei
                    zip.AddEntry(sName, Function(n) New FileStream(sQuelle, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), Sub(n, s) s.Dispose())
                Next
                If ctlStatus IsNot Nothing Then
                    AddHandler zip.SaveProgress,
                        Sub(sender, e)
                            If e.EventType = ZipProgressEventType.Saving_EntryBytesRead AndAlso e.TotalBytesToTransfer > 0 Then
                                ctlStatus.Text = CStr(CInt(e.BytesTransferred * 100 \ e.TotalBytesToTransfer))
                            End If
                        End Sub
                End If
                zip.Save()
            End Using
            Return sDateien.Length
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Reads every entry of the zip with the password and checks its CRC: 0 when the zip is
    ''' sound, 1 when it is missing or unreadable, 2 for a wrong password, 3 for a damaged entry.
    ''' </summary>
    Public Function sevZIP_CheckZipFile(ByVal sZipFile As String, ByVal sPassword As String) As Int32
        sZipFile = sZipFile.Replace("\", "/")
        If Not File.Exists(sZipFile) Then Return 1
        Try
            Using zip As ZipFile = ZipFile.Read(sZipFile)
                For Each eintrag As ZipEntry In zip
                    eintrag.ExtractWithPassword(Stream.Null, sPassword)
                Next
            End Using
            Return 0
        Catch ex As BadPasswordException
            Return 2
        Catch ex As BadCrcException
            Return 3
        Catch ex As Exception
            Return 1
        End Try
    End Function

End Module
