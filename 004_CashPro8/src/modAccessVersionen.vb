Module modAccessVersionen
    ''' <summary>
    ''' Reads the MSACCESS.EXE path from App Paths and maps the file's major version to a product
    ''' name. Returns the path, or "Fehler" when the key is missing or names no file, in which case the ByRef
    ''' arguments stay unchanged.
    ''' </summary>
    Public Function GetMSAccessInformation(ByRef VersionsNumber As Integer, ByRef VersionsString As String, ByRef MSAccessPath As String) As String
        Dim strMsAccess As String = String.Empty
        Using myKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\MSACCESS.EXE", False)
            If Not myKey Is Nothing AndAlso IO.File.Exists(myKey.GetValue("")) Then
                strMsAccess = myKey.GetValue("")

                VersionsNumber = Diagnostics.FileVersionInfo.GetVersionInfo(strMsAccess).FileMajorPart
                Select Case VersionsNumber
                    Case 8
                        VersionsString = "Microsoft Access 97"
                    Case 9
                        VersionsString = "Microsoft Access 2000"
                    Case 10
                        VersionsString = "Microsoft Access 2002 / XP"
                    Case 11
                        VersionsString = "Microsoft Access 2003"
                    Case 12
                        VersionsString = "Microsoft Access 2007"
                    ' No case exists for 13, so that number falls through to "Unbekannt".
                    Case 14
                        VersionsString = "Microsoft Access 2010"
                    Case 15
                        VersionsString = "Microsoft Access 2013"
                    Case 16
                        VersionsString = "Microsoft Access 2016"
                    Case 17
                        VersionsString = "Microsoft Access 2019"
                    Case Else
                        VersionsString = "Unbekannt"
                End Select

                MSAccessPath = strMsAccess
            Else
                strMsAccess = "Fehler"
            End If
        End Using

        Return strMsAccess
    End Function
End Module
