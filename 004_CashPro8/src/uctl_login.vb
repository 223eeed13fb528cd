Imports System.Data.OleDb
Public Class uctl_login
    ''' <summary>
    ''' Backing field for UserID, filled by LoginCheck from the matching row and then read in
    ''' btnOK_Click when the rights are saved; it is not reset between attempts, so it keeps the
    ''' last value found.
    ''' </summary>
    Private lUserID As Long
    Private Property UserID() As Long
        Get
            UserID = lUserID
        End Get
        Set(ByVal value As Long)
            lUserID = value
        End Set
    End Property

    Private Sub uctl_login_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Focus auf User-Namen setzen
        txtLogin.Focus()
    End Sub

    'Anmeldeverfahren abbrechen
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancelling closes the start form frmProgStart, not just this control.
        frmProgStart.Close()
    End Sub

    'User-Anmeldung durchführen
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Eingabecheck() = True Then

            ' The OK button stays disabled while the check and program start run, so repeated
            ' clicks are blocked; it is enabled again afterwards whatever the result.
            btnOK.Enabled = False
            If LoginCheck(txtLogin.Text, txtPasswort.Text) = True Then
                Dim clsSave As New cls_LoginSave

                'Rechte in temporärer Datei speichern
                Call clsSave.Userrechte_TmpDatei_speichern(txtLogin.Text, UserID, True)

                'Programm aufrufen
                If _
                    System.IO.File.Exists(GetPath() &
                                          "cashpro8.accdb") = True Then
                    ' The program is started only if cashpro8.accdb exists under GetPath();
                    ' otherwise nothing happens and no message is shown.
                    Dim clsProg As New clsProgStart
                    clsProg.KassensoftwareCashPro_Start()
                End If
            End If
            btnOK.Enabled = True
        End If
    End Sub

    'Eingabecheck durchführen
    Private Function Eingabecheck() As Boolean
        ' The result stays False unless both fields are filled; if an exception occurs, it is
        ' logged through Fehlerbehandlung and False is returned.
        Eingabecheck = False
        Try
            If txtLogin.Text = "" Or txtPasswort.Text = "" Then
                MessageBox.Show("Bitte geben Sie den Benutzernamen und das Passwort ein!", "User-Login",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)

                ' Focus goes to the first empty field, with the user name checked before the
                ' password.
                If txtLogin.Text = "" Then
                    txtLogin.Focus()
                ElseIf txtPasswort.Text = "" Then
                    txtPasswort.Focus()

                End If
            Else
                Eingabecheck = True
            End If
        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & "-" & ex.StackTrace & vbCrLf & vbCrLf)
        End Try
    End Function

    'User-Login check durchführen
    Private Function LoginCheck(fstrUser As String, fstrPasswort As String) As Boolean
        Dim strSql As String
        Dim rsDb As OleDbDataReader
        Dim strUser As String
        Dim strPasswort As String
        ' Both values start as Nothing, so with no matching row a non-empty input such as "abc" is
        ' compared with Nothing (an empty string) and the check fails.
        strUser = Nothing
        strPasswort = Nothing
        LoginCheck = False

        Try
            ' If the connection cannot be opened, the function returns False without showing a
            ' message.
            If DatDatenCon_Open(frmProgStart.FirstDBSave) = True Then
                strSql = "select * from tblUser" & " where User = @User"

                Dim myCommand As OleDbCommand = New OleDbCommand(strSql, conDatDaten)
                myCommand.Parameters.Add(New OleDbParameter("@User", txtLogin.Text))
                rsDb = myCommand.ExecuteReader()

                ' Each row read overwrites the stored values, so if a user name appears more than
                ' once, the last row wins.
                While rsDb.Read()
                    If rsDb.HasRows = True Then
                        ' DBNull columns are skipped, and the previous value (Nothing or an
                        ' earlier row's value) is kept.
                        If Not System.DBNull.Value.Equals(rsDb("User")) Then
                            strUser = rsDb("User")
                        End If
                        If Not System.DBNull.Value.Equals(rsDb("Passwort")) Then
                            strPasswort = rsDb("Passwort")
                        End If
                        If Not System.DBNull.Value.Equals(rsDb("UserID")) Then
                            UserID = rsDb("UserID")
                        End If
                    End If
                End While
                rsDb.Close()
                myCommand.Connection.Close()

                If fstrUser = strUser And fstrPasswort = strPasswort Then
                    LoginCheck = True
                Else
                    LoginCheck = False
                    MessageBox.Show("Benutzername und Passwort stimmen nicht überein. Bitte wiederholen Sie Ihre Eingabe", "User-Login",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)

                    ' The password box is cleared only if it differs from the stored password, and
                    ' focus goes to it first; if the user name also differs, focus moves on to the
                    ' login box, so that box gets focus when both are wrong.
                    If txtPasswort.Text <> strPasswort Then
                        txtPasswort.Text = Nothing
                    End If
                    txtPasswort.Focus()


                    If txtLogin.Text <> strUser Then
                        txtLogin.Focus()
                    End If
                End If
            End If


        Catch ex As Exception
            ' An exception is logged, and the result stays False.
            Call Fehlerbehandlung(Now, ex.Message & "-" & ex.StackTrace & vbCrLf & vbCrLf)
        End Try
    End Function

    Private Sub txtPasswort_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtPasswort.KeyDown
        'Enter
        If e.KeyData = Keys.Enter Then
            ' Enter in the password box moves focus to the OK button rather than running the
            ' login.
            btnOK.Focus()
        End If
    End Sub

    Private Sub txtLogin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtLogin.KeyDown
        'Enter
        If e.KeyData = Keys.Enter Then
            ' Enter in the login box moves focus on to the password box.
            txtPasswort.Focus()
        End If
    End Sub
End Class
