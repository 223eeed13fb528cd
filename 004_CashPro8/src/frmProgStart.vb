Imports System.Data.OleDb
Imports Microsoft.Win32

''' <summary>
''' Start form of the launcher: runs the start checks once it is shown, then hands on to the
''' licence step and the login. Panel1 holds the step controls.
''' </summary>
Public Class frmProgStart

    Private WithEvents cSystemEvent As clsSystemCheckEvent = Event_Mangagement()
    Private ReadOnly cProgStart As New clsProgStart
    Private WithEvents tmrEnde As New Timer With {.Interval = 100}

    Public Property BackupPath As String

    ''' <summary>
    ''' The backend DatDaten_be.mdb: the registry value BackendDBPath where that file exists,
    ''' else Datenbanken\DatDaten_be.mdb in the program folder.
    ''' </summary>
    Public Shared ReadOnly Property FirstDBSave As String
        Get
            Dim sPfad As String = Registry.GetValue("HKEY_CURRENT_USER\Software\ZalveLio\CashPro\8.0", "BackendDBPath", Nothing)
            If sPfad = Nothing OrElse Not IO.File.Exists(sPfad) Then sPfad = GetPath() & "Datenbanken\DatDaten_be.mdb"
            Return sPfad
        End Get
    End Property

    Private Sub frmProgStart_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Dim iVersion As Integer, sVersion As String = Nothing, sAccessPfad As String = Nothing
            My.Settings.AccessPath = GetMSAccessInformation(iVersion, sVersion, sAccessPfad)

            If Not IO.File.Exists(FirstDBSave) Then
                MessageBox.Show("Die Datenbank " & FirstDBSave & " konnte nicht gefunden werden. Ein Programmstart ist nicht möglich!", "Programmstart-CashPro 8", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Exit Sub
            End If
            If cProgStart.StartLocked_Check() = False Then
                Me.Close()
                Exit Sub
            End If
            cProgStart.StartLocked(FirstDBSave)

            Dim cUpdate As New ClsUpdate
            cUpdate.Update_CashPro736(FirstDBSave)

            Dim rOpt As DataRow = Optionen()
            BackupPath = If(IsDBNull(rOpt("BackupPfad")), "", CStr(rOpt("BackupPfad")))
            If BackupPath <> "" AndAlso Not BackupPath.EndsWith("\") Then BackupPath &= "\"
            cProgStart.ProgDB_Compare(FirstDBSave, If(IsDBNull(rOpt("WartDate")), Nothing, rOpt("WartDate")), If(IsDBNull(rOpt("WartIntervall")), 0, rOpt("WartIntervall")))
            cProgStart.AutoBackup(If(IsDBNull(rOpt("AutoBackup")), 0, rOpt("AutoBackup")), If(IsDBNull(rOpt("BackupDate")), Nothing, rOpt("BackupDate")), BackupPath, FirstDBSave)

            Dim sUserAccount As String = Nothing
            If cUpdate.AutoUpdateCheck(FirstDBSave, sUserAccount) AndAlso cUpdate.UpdateDate < Now.Date.AddDays(-21) Then
                Using frmUpd As New frmUpdate
                    frmUpd.ShowDialog(Me)
                End Using
            End If

            'Lizenzprüfung
            Dim cSSP As New ClsSSP
            Select Case cSSP.SSPZugriff_Check(FirstDBSave)
                Case 0
                    LoginSystem_Starten()
                Case 1 'PC noch nicht registriert
                    My.Settings.UFBack = "uctl_Reg"
                    Call New clsUserControl().ControlEinblenden(My.Settings.UFBack)
                    Panel1.Visible = True
                Case 2 'Registrierungsschlüssel gehört nicht zu diesem PC
                    Panel1.Controls.Clear()
                    Panel1.Controls.Add(New uctl_progcheck)
                    Panel1.Visible = True
                Case 3 'Demo- oder Vollversion im Aktivierungszeitraum
                    My.Settings.UFBack = "uctl_RegAblauf"
                    Call New clsUserControl().ControlEinblenden(My.Settings.UFBack)
                    Panel1.Visible = True
            End Select
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Public Sub LoginSystem_Starten()
        cProgStart.LoginSystem(FLoginStarten())
    End Sub

    ''' <summary>
    ''' tblOptionen.UserAnmeldung: 0 nothing, 1 login screen, 2 start at once.
    ''' </summary>
    Public Function FLoginStarten() As Byte
        Dim rOpt As DataRow = Optionen()
        If rOpt Is Nothing OrElse IsDBNull(rOpt("UserAnmeldung")) Then Return 0
        Return CByte(rOpt("UserAnmeldung"))
    End Function

    Private Function Optionen() As DataRow
        Optionen = Nothing
        If DatDatenCon_Open(FirstDBSave) = False Then Exit Function
        Dim dtOpt As New DataTable
        Using daOpt As New OleDbDataAdapter("SELECT * FROM tblOptionen", conDatDaten)
            daOpt.Fill(dtOpt)
        End Using
        If dtOpt.Rows.Count > 0 Then Optionen = dtOpt.Rows(0)
    End Function

    Private Sub cSystemEvent_Event_ExitApp(bolExit As Boolean) Handles cSystemEvent.Event_ExitApp
        cProgStart.StartLocked_Delete(FirstDBSave)
        conDatDaten.Close()
        ' EventExitApp pumps the messages once more after raising the event: the form is closed
        ' from the message loop, so that the end of the application is not taken by that pump.
        tmrEnde.Start()
    End Sub

    Private Sub tmrEnde_Tick(sender As Object, e As EventArgs) Handles tmrEnde.Tick
        tmrEnde.Stop()
        Me.Close()
    End Sub

End Class
