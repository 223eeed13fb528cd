Module modAllgemein

    Public Function GetPath() As String
        ' Executable's folder with trailing backslash, so file names can be appended.
        Return IO.Path.GetDirectoryName(Application.ExecutablePath) & "\"
    End Function

End Module
