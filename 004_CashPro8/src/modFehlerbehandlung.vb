' Appends the time and message to Errorlog.txt beside the executable, then shows both in
' frmFehlermeldung.
Imports System.IO

Public Module modFehlerbehandlung

    Public Sub Fehlerbehandlung(ByVal strDateandTime As String, ByVal strErrorMessage As String)

        'Datei anlegen, falls sie noch nicht existiert.
        Dim objWriter As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(GetPath() & "Errorlog.txt", True)
        ' Seeking to the end keeps earlier entries intact.
        objWriter.BaseStream.Seek(0, SeekOrigin.End)
        objWriter.WriteLine(strDateandTime & ":" & strErrorMessage & vbCrLf)
        objWriter.Close()

        frmFehlermeldung.Show()
        frmFehlermeldung.lblDateTime.Text = strDateandTime
        frmFehlermeldung.txtMessage.Text = strErrorMessage
        frmFehlermeldung.Focus()
    End Sub

End Module
