Module modAllgemein

    Public Function GetPath() As String
        ' Executable's folder with trailing separator, so file names can be appended.
        Return IO.Path.GetDirectoryName(Application.ExecutablePath) & IO.Path.DirectorySeparatorChar
    End Function

End Module
