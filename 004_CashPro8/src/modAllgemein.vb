' Collects general helpers used across the program: path and file-name handling, an internet
' reachability check, size conversion, the year-change swap of the log database, the backend
' connection, digit filtering, calendar weeks and reconnecting unavailable network drives.
' conDatDaten is the module-wide backend connection that DatDatenCon_Open opens and other modules
' then reuse. VerbindeNetzlaufwerke parses net use output and passes a matching drive to Map. Most
' failures are routed to Fehlerbehandlung.
Imports System.Security.Permissions
Imports System.IO
Imports System.IO.File
Imports System.Globalization
Imports System.Data.OleDb
Module modAllgemein

    ''' <summary>
    ''' One connection shared by every caller of DatDatenCon_Open. Once opened it stays open for all
    ''' later users.
    ''' </summary>
    Public conDatDaten As New OleDbConnection
    Public conCashProAccDB As New OleDbConnection

    ''' <summary>
    ''' Ends with a backslash so callers can append a file name directly.
    ''' </summary>
    Public Function GetPath() As String

        GetPath = Path.GetDirectoryName(Application.ExecutablePath) & "\"

    End Function

    ''' <summary>
    ''' Splits at the last backslash: C:\Daten\Kasse.mdb gives Pfad C:\Daten and Name Kasse.mdb.
    ''' Without a backslash, Name gets the whole string and Pfad stays unchanged. A trailing
    ''' backslash gives an empty Name.
    ''' </summary>
    Public Sub DateinameZerlegen(ByVal PfadName As String, ByRef Pfad As String, ByRef Name As String)

        Dim i As Integer, iTreffer As Integer

        iTreffer = -1

        For i = Len(PfadName) To 1 Step -1
            If Mid(PfadName, i, 1) = "\" Then
                iTreffer = i
                Exit For
            End If
        Next i

        If iTreffer <> -1 Then
            Pfad = Left(PfadName, iTreffer - 1)
            Name = Right(PfadName, Len(PfadName) - iTreffer)
        Else
            Name = PfadName
        End If

    End Sub

    ''' <summary>
    ''' Returns 1 only when the site answers 200 OK; otherwise the result keeps whatever was set
    ''' before. Error number 5 is ignored silently and any other error is logged. In both cases
    ''' execution resumes at ResumeHere.
    ''' </summary>
    Public Function testconnection() As Byte
        On Error GoTo ErrorHandler

        testconnection = 0

        Dim sUrl As String = "https://www.vendor-site.example/"
        Dim objRequest As System.Net.HttpWebRequest
        Dim objResponse As System.Net.HttpWebResponse

        objRequest = System.Net.HttpWebRequest.Create(sUrl)

        objResponse = objRequest.GetResponse()
        If objResponse.StatusCode = Net.HttpStatusCode.OK Then
            testconnection = 1
            objResponse.GetResponseStream.Close()
        ElseIf objResponse.StatusCode = Net.HttpStatusCode.InternalServerError Then
            testconnection = 0
        End If
        objResponse.Close()

ResumeHere:
        Err.Clear()
        Exit Function

ErrorHandler:

        Select Case Err.Number

            Case 5

            Case Else
                Fehlerbehandlung(Now, Err.Description & vbCrLf)

        End Select

        Resume ResumeHere

    End Function

    ''' <summary>
    ''' Divides by 1024 twice and rounds to two decimals through Format and CDbl, so 1,500,000 bytes
    ''' give 1.43. Both use the current culture, so the grouped text parses back to a number.
    ''' </summary>
    Public Function BytesToMegabytes(ByVal Bytes As Double) As Double
        'Teilt die Bytes durch 1024 = Kilobytes
        'Teilt die Kilobytes nochmal durch 1024 = Megabytes
        BytesToMegabytes = CDbl(Format((Bytes / 1024 / 1024), "###,###,##0.00"))
    End Function

    ''' <summary>
    ''' Archives DatLog.accdb next to the backend as DatLog_ plus iYearOld, or under a timestamp
    ''' name if that file already exists. It then copies the empty template from tmp in its place.
    ''' Nothing happens unless both the log and the template exist.
    ''' </summary>
    Public Sub LogDBNew_Jahreswechsel(ByVal sBackEndDB As String, ByVal iYearOld As Integer)

        Try

            Dim sPath As Object
            Dim strZeitstempel As Object

            ' The timestamp is the current date-time text with dots, spaces and colons removed.
            ' This gives a digits-only name in cultures that use only those separators.
            strZeitstempel = Strings.Replace(CStr(Now), ".", "")
            strZeitstempel = Strings.Replace(strZeitstempel, " ", "")
            strZeitstempel = Strings.Replace(strZeitstempel, ":", "")

            sPath = System.IO.Path.GetDirectoryName(sBackEndDB) & "\"

            If System.IO.File.Exists(sPath & "DatLog.accdb") AndAlso System.IO.File.Exists(Application.StartupPath & "\tmp\DatLog_leer.accdb") Then
                If System.IO.File.Exists(sPath & "DatLog_" & iYearOld & ".accdb") = False Then
                    Rename(sPath & "DatLog.accdb", sPath & "DatLog_" & iYearOld & ".accdb")
                Else
                    Rename(sPath & "DatLog.accdb", sPath & "DatLog_" & strZeitstempel & ".accdb")
                End If

                FileSystem.FileCopy(Application.StartupPath & "\tmp\DatLog_leer.accdb", sPath & "DatLog.accdb")

            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub


    Public Function DatDatenCon_Open(sBackendPath As String) As Boolean

        DatDatenCon_Open = False

        Try
            ' An already open connection is reused as is, whatever path is passed; only a closed
            ' one gets the new ACE connection string. On failure a message box is shown and False
            ' is returned.
            If conDatDaten.State <> ConnectionState.Open Then
                conDatDaten.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";"
                conDatDaten.Open()
            End If

            DatDatenCon_Open = True

            Return DatDatenCon_Open

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - LogConnectionOpen")
        End Try

    End Function


    ' Entfernt Buchstaben
    Public Function GetNumeric(S As String) As String

        ' Keeps only characters Char.IsDigit accepts, so a1-b2 gives 12.
        Return New String(S.Where(Function(x) Char.IsDigit(x)).ToArray)

    End Function

    ' Gibt die KW zurück
    Public Function Kalenderwoche(ByVal Datum As Date) As Integer
        'berechnet die Kalenderwoche nach ISO8601:2000
        Dim myCulture As New CultureInfo(CultureInfo.CurrentCulture.Name)

        ' Pruefen, ob Datum in der 1. Woches des neuem Jahres liegt
        '(d.h., Donnerstag der gleichen Kalenderwoche liegt schon im neuem Jahr)
        If 2 = myCulture.Calendar.GetWeekOfYear(Datum.AddDays(7), myCulture.DateTimeFormat.CalendarWeekRule,
                                                myCulture.DateTimeFormat.FirstDayOfWeek) Then
            Kalenderwoche = 1
        Else
            'Kalenderwoche-Nr zurückgeben:
            Kalenderwoche = myCulture.Calendar.GetWeekOfYear(Datum, myCulture.DateTimeFormat.CalendarWeekRule, myCulture.DateTimeFormat.FirstDayOfWeek)
        End If
    End Function

    Public Sub VerbindeNetzlaufwerke(ByVal sDrive As String)

        Dim sResult As String

        Dim myProcess As New Process
        Dim myProcessStartInfo As New ProcessStartInfo("net", "use")

        myProcessStartInfo.UseShellExecute = False
        myProcessStartInfo.RedirectStandardOutput = True
        myProcess.StartInfo = myProcessStartInfo
        myProcess.Start()

        Dim myStreamReader As System.IO.StreamReader = myProcess.StandardOutput
        ' All output is read before WaitForExit so the process cannot block on a full output pipe.
        sResult = myStreamReader.ReadToEnd()
        myProcess.WaitForExit()
        myProcess.Close()


        Try

            Dim sZeile() As String
            Dim iWert As Integer

            sZeile = sResult.Split(New String() {vbCr, vbLf}, System.StringSplitOptions.RemoveEmptyEntries)

            ' Zeilenweise bearbeten
            For Each z As String In sZeile

                ' Only lines that contain both a UNC path and a colon and lack OK are taken, that
                ' is, mapped drives whose status is not OK.
                If InStr(z, "\\") <> 0 And InStr(z, ":") <> 0 And InStr(z, "OK") = 0 Then
                    Dim sLaufwerk As String
                    Dim sFreigabe As String
                    Dim wert() As String

                    ' In Array splitten
                    wert = z.Split(New String() {" "}, System.StringSplitOptions.RemoveEmptyEntries)

                    sLaufwerk = ""
                    sFreigabe = ""
                    ' The last token with a colon becomes the drive, and the last with \\ becomes
                    ' the share. sDrive must equal the drive text exactly, such as Z:.
                    For iWert = 0 To wert.Count - 1
                        If InStr(wert(iWert), ":") <> 0 Then
                            sLaufwerk = wert(iWert)
                        End If

                        If InStr(wert(iWert), "\\") <> 0 Then
                            sFreigabe = wert(iWert)

                        End If
                    Next
                    ' Mit der passenden Selektion vergleichen
                    If sDrive = sLaufwerk Then
                        Map(sLaufwerk)
                    End If

                End If
            Next

        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub


    ''' <summary>
    ''' Handles only short drive names such as Z: or Z:\. If the drive is not ready, Explorer is
    ''' opened on its root. After 500 ms, every Explorer process whose main window title ends with
    ''' the drive in brackets is killed. All errors here are ignored.
    ''' </summary>
    Private Sub Map(drive As String)

        If Len(drive) <= 4 Then

            Dim dInfo As DriveInfo = New DriveInfo(drive)

            If (Not dInfo.IsReady) Then

                Try

                    Dim startInfo As ProcessStartInfo = New ProcessStartInfo()

                    startInfo.WindowStyle = ProcessWindowStyle.Minimized
                    startInfo.FileName = "explorer"
                    startInfo.Arguments = drive & "\"

                    Process.Start(startInfo)

                    ' Kurz warten, bis das Laufwerk verbunden ist
                    System.Threading.Thread.Sleep(500)

                    For Each p As Process In Process.GetProcessesByName("explorer")

                        If (p.MainWindowTitle.EndsWith("(" + drive + ")", StringComparison.CurrentCultureIgnoreCase)) Then p.Kill() 'End explorer task of drive (X:)

                    Next

                Catch

                End Try

            End If

        End If

    End Sub

End Module
