' Colors the refund screen's three amount boxes to blend into the payment panel and draws a silver
' rule across that panel on each repaint; both handlers show the exception's stack trace in a
' message box instead of letting it escape.
Imports System.Windows

Public Class Refund_QRURL
    Private Sub Form_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MdiChildActivate

        MessageBox.Show("You are in the Form.MdiChildActivate event.")

    End Sub
    Public Sub Refund_QRURL_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Transparenter Hintergrund
            TxtTotal.BackColor = Color.FromArgb(PanelPayment.BackColor.A, PanelPayment.BackColor.R, PanelPayment.BackColor.G, PanelPayment.BackColor.B)
            TxtTotal.ForeColor = Color.WhiteSmoke
            TxtGet.BackColor = Color.FromArgb(PanelPayment.BackColor.A, PanelPayment.BackColor.R, PanelPayment.BackColor.G, PanelPayment.BackColor.B)
            TxtGet.ForeColor = Color.WhiteSmoke
            TxtRefund.BackColor = Color.FromArgb(PanelPayment.BackColor.A, PanelPayment.BackColor.R, PanelPayment.BackColor.G, PanelPayment.BackColor.B)
            TxtRefund.ForeColor = Color.WhiteSmoke

            ActiveControl = Label1

        Catch ex As Exception

            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    Private Sub PanelPayment_Paint(sender As Object, e As PaintEventArgs) Handles PanelPayment.Paint
        Try
            Using linePen = New Pen(Brushes.Silver)
                linePen.Width = 2
                ' The line is 2 pixels wide and runs at y 135 from x 45 to x 470, in panel
                ' coordinates.
                e.Graphics.DrawLine(linePen, 45, 135, 470, 135)
            End Using

        Catch ex As Exception

            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub


End Class
