''' <summary>
''' Eventklasse für MySystemcheck...
''' </summary>
Public Class clsSystemCheckEvent

    ''' <summary>
    ''' Event für die Sysdatecheck-Bude
    ''' </summary>
    Public Event SysDateCheck_Cancel(bolCancel As Boolean)
    ''' <summary>
    ''' Event für Meldungen
    ''' </summary>
    Public Event Event_Meldung(ByVal sText As String)
    ''' <summary>
    ''' Event für das Exit der Anwendung
    ''' </summary>
    Public Event Event_ExitApp(ByVal bolExit As Boolean)
    ''' <summary>
    ''' Event für das De/Aktivieren der BackupReplication-Btn
    ''' </summary>
    Public Event Event_ButtonEnable(ByVal bolEnable As Boolean)
    ''' <summary>
    ''' Event für das Auslösen des Update-Downloads
    ''' </summary>
    Public Event Event_ServerDownload(ByVal sHyperlink As String, ByVal sVersion As String, ByVal sDownloadPath As String, ByVal sGuid As System.Guid, ByVal sVersDate As DateTime)
    ''' <summary>
    ''' Event für das Auslösen des Starts von CashPro
    ''' </summary>
    Public Event Event_CashProFortsetzen(ByVal bolFortsetzen As Boolean)
    ''' <summary>
    ''' Event für den Backup-Pfad bereitstellen
    ''' </summary>
    Public Event Event_NewBackupPath(ByVal sBackupDir As String)

    ''' <summary>
    ''' Methode für das Event Backuppath
    ''' </summary>
    Public Sub EventNewBackupPath(strBackupDir As String)

        ' DoEvents before the event lets pending UI messages run so the form is current when
        ' handlers start. DoEvents afterwards redraws their changes. Handlers run
        ' synchronously on the calling thread. DoEvents can re-enter other UI handlers during
        ' the call.
        Application.DoEvents()
        ' With no subscribed handler, RaiseEvent does nothing.
        RaiseEvent Event_NewBackupPath(strBackupDir)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Event, um den App-Start nach der Systemcheck freigeben zu können
    ''' </summary>
    Public Sub EventCashProFortsetzen(ByVal bFortsetzen As Boolean)

        Application.DoEvents()
        RaiseEvent Event_CashProFortsetzen(bFortsetzen)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Methode für das download Update
    ''' </summary>
    Public Sub EventServerDownload(ByVal strHyperlink As String, ByVal strVersion As String, ByVal strDownloadPath As String, ByVal gGuid As System.Guid, ByVal dVersDate As DateTime)

        Application.DoEvents()
        ' All five values are passed unchanged; the receiving handler starts the download.
        RaiseEvent Event_ServerDownload(strHyperlink, strVersion, strDownloadPath, gGuid, dVersDate)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' (De)Aktivieren der BackupReplication-Button
    ''' </summary>
    Public Sub EventButtonEnable(ByVal bEnable As Boolean)

        Application.DoEvents()
        RaiseEvent Event_ButtonEnable(bEnable)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Exit von CashPro ausgeben
    ''' </summary>
    Public Sub EventExitApp(ByVal bExit As Boolean)

        Application.DoEvents()
        ' Only raises the event; whether the application exits depends on the subscribed
        ' handler.
        RaiseEvent Event_ExitApp(bExit)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Event für das Schließen der Sysdatecheck-Form
    ''' </summary>
    Public Sub FormAbbrechen(ByVal bCancel As Boolean)

        Application.DoEvents()
        RaiseEvent SysDateCheck_Cancel(bCancel)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Event für das Ansteuern von Meldungstexten
    ''' </summary>
    Public Sub EventMeldung(ByVal sMeldung As String)

        Application.DoEvents()
        RaiseEvent Event_Meldung(sMeldung)
        Application.DoEvents()
    End Sub
End Class
