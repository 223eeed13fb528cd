' Shared helpers: GetPath yields the executable's folder with a trailing backslash, and FileDelete
' removes a file only if present, logging failures.
Imports System.IO
Module modAllgemein
    Public Function GetPath() As String
        Return Path.GetDirectoryName(Application.ExecutablePath) & "\"
    End Function
    Public Sub FileDelete(ByVal sFile As String)
        Try
            If File.Exists(sFile) = True Then My.Computer.FileSystem.DeleteFile(sFile)
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
End Module
