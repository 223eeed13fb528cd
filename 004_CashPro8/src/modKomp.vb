Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Module modKomp

    Public Function CompactDatabase(ByVal CurrentDatabasePath As String, ByVal NewDatabasePath As String) As Boolean
        Dim bOK As Boolean

        bOK = False
        Try
            Dim jetEngine As JRO.JetEngine = New JRO.JetEngine()
            Dim srcConnStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CurrentDatabasePath & ";"
            ' The destination string adds Engine Type 5, so the compacted copy is written in Jet
            ' 4.x format.
            Dim dstConnStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NewDatabasePath & ";Jet OLEDB:Engine Type=5"

            jetEngine.CompactDatabase(srcConnStr, dstConnStr)
            bOK = True
        Catch Ex As Exception
            ' Fehlermeldung
            Fehlerbehandlung(Now, Ex.Message & vbCrLf & Ex.StackTrace)
        End Try

        CompactDatabase = bOK
    End Function

    Public Function CompactDatabase_AccDB(ByVal CurrentDatabasePath As String, ByVal NewDatabasePath As String, ByVal bPwD As Byte) As Boolean
        Dim bOK As Boolean

        bOK = False
        Try
            Dim oAccessDbase As Microsoft.Office.Interop.Access.Dao.DBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine()
            ' When bPwD is 0, the database is compacted without options; any other value passes a
            ' password connect string as the fifth argument, leaving locale and options empty.
            If bPwD = 0 Then
                oAccessDbase.CompactDatabase(CurrentDatabasePath, NewDatabasePath)
            Else
                oAccessDbase.CompactDatabase(CurrentDatabasePath, NewDatabasePath, , , ";pwd=YOUR_DB_PASSWORD")
            End If
            bOK = True
        Catch ex As COMException
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try

        CompactDatabase_AccDB = bOK
    End Function

    Public Function AccDBKomprimierung() As Boolean
        Dim bOK As Boolean
        Dim sDaoAssembly As String

        bOK = False
        ' The load succeeds only if this exact DAO interop build is available; a missing or
        ' unloadable assembly leaves the result False without a log entry, so the result shows
        ' whether CompactDatabase_AccDB can be used.
        sDaoAssembly = "Microsoft.Office.Interop.Access.Dao, Version = 14.0.0.0, Culture = neutral, PublicKeyToken = 71E9BCE111E9429C"
        Try
            Assembly.Load(sDaoAssembly)
            bOK = True
        Catch ex As FileLoadException
            'bis auf Weiteres nichts machen und meckernd ignorieren --> einfach durchlaufen
        Catch ex As FileNotFoundException
            'bis auf Weiteres nichts machen und meckernd ignorieren --> einfach durchlaufen
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try

        AccDBKomprimierung = bOK
    End Function

    Public Function UpdateZugriff(ByVal sFilePath As String, ByVal sPCUserAccount As String) As Boolean
        Dim bOK As Boolean
        Dim sLine As String

        bOK = False
        Try
            ' The lock file name is fixed and only the folder of sFilePath is used, so any file
            ' name in that folder gives the same result.
            Dim sFilePath_LDB As String = Path.GetDirectoryName(sFilePath) & "\" & "DatDaten_be" & ".ldb"
            If File.Exists(sFilePath_LDB) Then
                ' Only a lock file of exactly 64 bytes is searched, read as two 32-byte blocks;
                ' any other size leaves the result False. Each block is decoded as UTF-8 and cut
                ' at its first null character, e.g. "PC01" followed by 28 null bytes becomes
                ' "PC01", which must equal sPCUserAccount exactly to return True.
                If My.Computer.FileSystem.GetFileInfo(sFilePath_LDB).Length = 64 Then
                    Using fs As Stream = New FileStream(sFilePath_LDB, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Dim b(31) As Byte
                        Dim uniEncoding As New System.Text.UTF8Encoding(True)
                        While fs.Read(b, 0, b.Length) > 0
                            sLine = uniEncoding.GetString(b)
                            sLine = TrimNullChar(sLine)
                            If sPCUserAccount = sLine Then
                                bOK = True
                                Exit While
                            End If
                        End While
                        fs.Close()
                    End Using
                End If
            Else 'Wenn Backenddatenbank-Datei DatDaten_be.ldb nicht existiert aber die Linkdatei CPM-Daten_be.accdb schon (Wenn keine Schreibberechtigung vorhanden)
                ' A missing lock file counts as granted access.
                bOK = True
            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try

        UpdateZugriff = bOK
    End Function

    Public Function DatenbankOpen(ByVal sFilePath As String) As Boolean
        Dim bOffen As Boolean

        bOffen = False
        Try
            Dim sFilePath_SRC As String = Path.GetDirectoryName(sFilePath) & "\" & "DatDaten_be" & ".ldb"
            ' Only the existence of the lock file decides whether the database counts as open.
            If File.Exists(sFilePath_SRC) Then
                Dim lFileSize As Long = My.Computer.FileSystem.GetFileInfo(sFilePath_SRC).Length
                bOffen = True
            Else
                bOffen = False
            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try

        DatenbankOpen = bOffen
    End Function

    Public Function TrimNullChar(ByVal sString As String) As String
        Dim iPos As Long

        ' InStr is 1-based, so for "ABC" & vbNullChar & "xx" it returns 4 and Left keeps 3
        ' characters, giving "ABC"; without a null character only trailing spaces are removed.
        iPos = InStr(sString, vbNullChar)
        If iPos > 0 Then
            sString = Left(sString, iPos - 1)
        End If
        TrimNullChar = RTrim(sString)

    End Function

End Module
