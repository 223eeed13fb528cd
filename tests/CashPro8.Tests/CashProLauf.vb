' Test helper: starts CashPro8 as the README does (LANG=de_DE.UTF-8 MONO_IOMAP=all mono CashPro8.exe) in a
' fresh copy of its program folder as built, with a Mono registry of its own (HOME for HKCU, MONO_REGISTRY_PATH
' for HKLM) holding the backend path and the MSACCESS.EXE stand-in, and works its windows with xdotool on an
' X display of its own (Xvfb), where no window of another test process covers them or takes the focus.
' The program's folder is where it starts, so it is run in its own process.
Imports System.Diagnostics
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CashProLauf
    Implements IDisposable

    Public ReadOnly Basis As String
    ''' <summary>The program folder, ending in "/".</summary>
    Public ReadOnly Ordner As String
    ''' <summary>The backend folder (Datenbanken), ending in "/".</summary>
    Public ReadOnly DB As String
    Public ReadOnly BackendDB As String
    Private _Prozess As Process
    Private ReadOnly _Xvfb As Process
    Private ReadOnly _Display As String

    Public Sub New()
        Dim sRepo = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
        Basis = Path.Combine(Path.GetTempPath(), "cp8_" & Guid.NewGuid().ToString("N"))
        Ordner = Path.Combine(Basis, "CashPro8") & "/"
        DB = Ordner & "Datenbanken/"
        BackendDB = DB & "DatDaten_be.mdb"
        Dim sQuelle = Path.Combine(sRepo, "004_CashPro8/src/bin/Debug") & "/"
        For Each sMuster In {"*.exe", "*.dll", "*.config", "*.accdb", "Datenbanken/*.mdb", "Datenbanken/*.accdb", "tmp/*.accdb"}
            Dim sUnter = Path.GetDirectoryName(sMuster)
            Directory.CreateDirectory(Ordner & sUnter)
            For Each f In Directory.GetFiles(sQuelle & sUnter, Path.GetFileName(sMuster))
                File.Copy(f, Path.Combine(Ordner & sUnter, Path.GetFileName(f)))
            Next
        Next
        File.Copy(Path.Combine(sRepo, "stubs/msaccess/bin/Debug/MSACCESS.exe"), Path.Combine(Basis, "MSACCESS.exe"))
        Registrieren(Path.Combine(Basis, "home/.mono/registry/CurrentUser/software/zalvelio/cashpro/8.0"), "BackendDBPath", BackendDB)
        Registrieren(Path.Combine(Basis, "registry/LocalMachine/software/microsoft/windows/currentversion/app paths/msaccess.exe"), "", Path.Combine(Basis, "MSACCESS.exe"))
        _Xvfb = Process.Start(New ProcessStartInfo("sh", "-c ""exec Xvfb -displayfd 1 -screen 0 1024x768x24 -nolisten tcp 2>/dev/null""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        _Display = ":" & _Xvfb.StandardOutput.ReadLine().Trim()
    End Sub

    Private Shared Sub Registrieren(sSchluessel As String, sName As String, sWert As String)
        Directory.CreateDirectory(sSchluessel)
        File.WriteAllText(Path.Combine(sSchluessel, "values.xml"), "<values>" & vbLf & "<value name=""" & sName & """" & vbLf & "type=""string"">" & sWert & "</value>" & vbLf & "</values>" & vbLf)
    End Sub

    ''' <summary>Runs SQL on a database file of the program (its values as parameters @p0, @p1, ...); returns the first value.</summary>
    Public Function Sql(sDatei As String, sSql As String, ParamArray werte As Object()) As Object
        Using con As New SqliteConnection("Data Source=" & sDatei), cmd As New SqliteCommand(sSql, con)
            con.Open()
            For i = 0 To werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(TypeOf werte(i) Is Date, CDate(werte(i)).ToOADate(), werte(i)))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A date column of tblOptionen as the Access stand-in keeps it (a day number).</summary>
    Public Function Datum(sSpalte As String) As Date
        Dim v = Sql(BackendDB, "SELECT CAST(" & sSpalte & " AS REAL) FROM tblOptionen")
        Return If(IsDBNull(v), Date.MinValue, Date.FromOADate(CDbl(v)))
    End Function

    ''' <summary>A lock file as the launcher of another user writes it (StartLocked.txt).</summary>
    Public Sub StartLock(sUser As String, dZeit As Date)
        File.WriteAllText(DB & "StartLocked.txt", sUser.PadRight(40) & dZeit.ToString("dd.MM.yyyy HH:mm:ss").PadRight(40) & vbCrLf, New UTF8Encoding(True))
    End Sub

    Public Sub Starten(Optional sLang As String = "de_DE.UTF-8")
        Dim psi As New ProcessStartInfo("mono", """" & Ordner & "CashPro8.exe""") With {.UseShellExecute = False, .WorkingDirectory = Ordner}
        psi.EnvironmentVariables("LANG") = sLang
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("HOME") = Path.Combine(Basis, "home")
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Basis, "registry")
        psi.EnvironmentVariables("DISPLAY") = _Display
        _Prozess = Process.Start(psi)
    End Sub

    Public Function Warten(bedingung As Func(Of Boolean), Optional iSek As Integer = 60) As Boolean
        Dim t = DateTime.Now.AddSeconds(iSek)
        Do
            Try
                If bedingung() Then Return True
            Catch ex As Exception
                ' Datei oder Datenbank gerade in Arbeit
            End Try
            If DateTime.Now > t Then Return False
            Thread.Sleep(250)
        Loop
    End Function

    Public Function Xdotool(sArgs As String) As String
        Dim psi As New ProcessStartInfo("xdotool", sArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("DISPLAY") = _Display
        Using p = Process.Start(psi)
            Dim s = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s
        End Using
    End Function

    ''' <summary>The id of the newest visible window (a form, message box or control) with this exact title, or Nothing.</summary>
    Public Function Fenster(sTitel As String, Optional iSek As Integer = 60) As String
        Dim sId As String = Nothing
        Warten(Function()
                   sId = Xdotool("search --onlyvisible --name ""^" & sTitel & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).LastOrDefault()
                   Return sId IsNot Nothing
               End Function, iSek)
        Return sId
    End Function

    ''' <summary>Clicks the visible button (or window) with this text.</summary>
    Public Sub Klicken(sText As String)
        Dim sId = Fenster(sText)
        Assert.True(sId IsNot Nothing, "kein Fenster " & sText)
        Xdotool("mousemove --window " & sId & " 5 5 click 1")
    End Sub

    ''' <summary>Answers the message box with this title with the Enter key.</summary>
    Public Sub Bestaetigen(sTitel As String)
        Dim sId = Fenster(sTitel)
        Assert.True(sId IsNot Nothing, "keine Meldung " & sTitel)
        Xdotool("windowfocus " & sId & " key Return")
        Warten(Function() Fenster(sTitel, 0) <> sId, 10)
    End Sub

    ''' <summary>Types text into the focused field, then the Enter key.</summary>
    Public Sub Eingeben(sText As String)
        Xdotool("type --delay 20 """ & sText & """")
        Xdotool("key Return")
    End Sub

    Public Function Beendet(Optional iSek As Integer = 60) As Boolean
        Return _Prozess.WaitForExit(iSek * 1000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Prozess IsNot Nothing AndAlso Not _Prozess.HasExited Then
            _Prozess.Kill()
            _Prozess.WaitForExit(5000)
        End If
        _Xvfb.Kill()
        _Xvfb.WaitForExit(5000)
        Try
            Directory.Delete(Basis, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
