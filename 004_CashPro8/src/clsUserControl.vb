''' <summary>
''' Swaps the content of frmProgStart.Panel1 for a newly created registration control picked by
''' name. An unmatched name leaves the panel untouched, and any exception goes to Fehlerbehandlung.
''' </summary>
Public Class clsUserControl

    Public Sub ControlEinblenden(ByVal strControlName As String)

        Try

            Select Case strControlName

                Case "uctl_Reg"

                    ' Clearing first leaves the panel holding only the new control. DoEvents then
                    ' processes pending messages so the control can paint before the method
                    ' returns.
                    frmProgStart.Panel1.Controls.Clear()
                    frmProgStart.Panel1.Controls.Add(New uctl_Reg())
                    Application.DoEvents()

                Case "uctl_RegVoll"

                    frmProgStart.Panel1.Controls.Clear()
                    frmProgStart.Panel1.Controls.Add(New uctl_RegVoll())
                    Application.DoEvents()

                Case "uctl_RegAblauf"

                    frmProgStart.Panel1.Controls.Clear()
                    frmProgStart.Panel1.Controls.Add(New uctl_RegAblauf())
                    Application.DoEvents()

            End Select

        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try


    End Sub

End Class
