' Hosts one of three views in the panel pMaster, starting with uctl_comparedb on load, and swaps
' them on button clicks by clearing the panel and adding a fresh instance. On load the form also
' shows its version and checks a registry key for the Access database engine, offering a download
' page and exit when it is absent. Each handler passes exceptions with message and stack trace to
' Fehlerbehandlung.
Imports System.IO
Public Class frmKomp
    Inherits System.Windows.Forms.Form

#Region "New Methods"
    ''' <summary>
    ''' Fills the area behind pMaster with a vertical white-to-light-gray gradient, using the
    ''' panel's position and client size, then disposes the brush.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim rect As New Rectangle(Me.pMaster.Left, Me.pMaster.Top, Me.pMaster.ClientRectangle.Width, Me.pMaster.ClientRectangle.Height)
        Dim brush As New System.Drawing.Drawing2D.LinearGradientBrush(rect, Color.White, Color.LightGray, Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(brush, rect)
        brush.Dispose()
    End Sub
#End Region

    ''' <summary>A view taken out of pMaster is not shown again, so it is disposed.</summary>
    Private Sub PMaster_ControlRemoved(sender As Object, e As ControlEventArgs) Handles pMaster.ControlRemoved
        ' Controls.Clear in the view handlers removes the children one by one, so this runs for
        ' each outgoing view.
        e.Control.Dispose()
    End Sub

    ''' <summary>Startet als Default die UserControl-Wartung</summary>
    Private Sub FrmKomp_LoadWartung(sender As Object, e As EventArgs) Handles Me.Load
        ' Handles Load alongside FrmKomp_Load, so both run when the form opens.
        Try
            pMaster.Controls.Clear()
            pMaster.Controls.Add(New uctl_comparedb())
            pMaster.Visible = True
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub BtnWartung_Click(sender As Object, e As EventArgs) Handles btnWartung.Click
        Try
            pMaster.Controls.Clear()
            pMaster.Controls.Add(New uctl_comparedb())
            pMaster.Visible = True
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Try
            pMaster.Controls.Clear()
            pMaster.Controls.Add(New uctl_tableexport())
            pMaster.Visible = True
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub BtnExportPruef_Click(sender As Object, e As EventArgs) Handles btnExportPruef.Click
        Try
            pMaster.Controls.Clear()
            pMaster.Controls.Add(New Uctl_exportpruef())
            pMaster.Visible = True
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub FrmKomp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lblInfo.Text = "Version (" & My.Application.Info.Version.ToString & ")"

            ' If the user answers No, the form stays open and loads normally without the engine.
            If FDBEngine120Install_Check() = False Then
                If MessageBox.Show("Die Access DBEngine120 ist nicht installiert. Dieses Paket wird benötigt, um die entsprechende Datenbankwartung durchführen zu können. " & vbNewLine &
                               "Möchten Sie die Datei jetzt laden und installieren?", "Cashpro-Systemprüfung", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' Opens the download page in the default browser and ends the application; the
                    ' check runs again on the next start.
                    Diagnostics.Process.Start("https://www.microsoft.com/de-de/download/confirmation.aspx?id=13255")
                    Application.Exit()
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Function FDBEngine120Install_Check() As Boolean
        Dim bInstalliert As Boolean = False
        Dim sPath As String = Nothing
        Dim sDBEngine As String = Nothing

        Try
            sPath = "HKEY_LOCAL_MACHINE\Software\Classes\DAO.DBEngine.120"
            ' GetValue returns the default "Nothing" when the key has no default value, and
            ' Nothing when the key is missing; Len of Nothing is 0, so both count as not
            ' installed.
            sDBEngine = CStr(Microsoft.Win32.Registry.GetValue(sPath, "", "Nothing"))

            If sDBEngine = "Nothing" Or Len(sDBEngine) = 0 Then
            Else
                bInstalliert = True
            End If
        Catch ex As Exception
            ' A failed read is logged and False is returned, so the user is prompted as if the
            ' engine were missing.
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try

        Return bInstalliert
    End Function

    Private Sub BtnOnlineSupport_Click(sender As Object, e As EventArgs) Handles BtnOnlineSupport.Click
        Try
            ' GetPath ends in a backslash, so the executable is looked up in the program's own
            ' folder.
            Dim filepath As String = GetPath() & "FastClient.exe"

            ' When the file is absent the click does nothing and shows no message.
            If File.Exists(filepath) Then
                Dim proc As New Process
                proc.StartInfo.FileName = filepath
                proc.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
                proc.Start()
                ' Blocks the UI thread for one second after the launch, then closes this form and
                ' exits.
                Threading.Thread.Sleep(1000)
                Me.Close()
                Application.Exit()
            End If
        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

End Class
