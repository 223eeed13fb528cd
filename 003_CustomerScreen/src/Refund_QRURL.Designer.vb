<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Refund_QRURL
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PanelPayment = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtRefund = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtGet = New System.Windows.Forms.TextBox()
        Me.LblZahlungsart = New System.Windows.Forms.Label()
        Me.TxtTotal = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelEKaBS = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.QRURL = New System.Windows.Forms.PictureBox()
        Me.PanelPayment.SuspendLayout()
        Me.PanelEKaBS.SuspendLayout()
        CType(Me.QRURL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelPayment
        '
        Me.PanelPayment.BackColor = System.Drawing.Color.Gray
        Me.PanelPayment.Controls.Add(Me.Label5)
        Me.PanelPayment.Controls.Add(Me.TxtRefund)
        Me.PanelPayment.Controls.Add(Me.Label2)
        Me.PanelPayment.Controls.Add(Me.TxtGet)
        Me.PanelPayment.Controls.Add(Me.LblZahlungsart)
        Me.PanelPayment.Controls.Add(Me.TxtTotal)
        Me.PanelPayment.Controls.Add(Me.Label1)
        Me.PanelPayment.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelPayment.Location = New System.Drawing.Point(0, 0)
        Me.PanelPayment.Name = "PanelPayment"
        Me.PanelPayment.Size = New System.Drawing.Size(517, 464)
        Me.PanelPayment.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 16.30189!, System.Drawing.FontStyle.Bold)
        Me.Label5.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Label5.Location = New System.Drawing.Point(44, 322)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(123, 35)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Rückgeld"
        '
        'TxtRefund
        '
        Me.TxtRefund.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtRefund.Font = New System.Drawing.Font("Segoe UI", 19.69811!, System.Drawing.FontStyle.Bold)
        Me.TxtRefund.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.TxtRefund.Location = New System.Drawing.Point(301, 316)
        Me.TxtRefund.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtRefund.Name = "TxtRefund"
        Me.TxtRefund.Size = New System.Drawing.Size(159, 39)
        Me.TxtRefund.TabIndex = 13
        Me.TxtRefund.Text = "0"
        Me.TxtRefund.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 16.30189!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Label2.Location = New System.Drawing.Point(44, 265)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(121, 35)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Gegeben"
        '
        'TxtGet
        '
        Me.TxtGet.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtGet.Font = New System.Drawing.Font("Segoe UI", 19.69811!, System.Drawing.FontStyle.Bold)
        Me.TxtGet.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.TxtGet.Location = New System.Drawing.Point(301, 259)
        Me.TxtGet.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtGet.Name = "TxtGet"
        Me.TxtGet.Size = New System.Drawing.Size(159, 39)
        Me.TxtGet.TabIndex = 11
        Me.TxtGet.Text = "0"
        Me.TxtGet.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblZahlungsart
        '
        Me.LblZahlungsart.AutoSize = True
        Me.LblZahlungsart.Font = New System.Drawing.Font("Segoe UI", 14.26415!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblZahlungsart.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.LblZahlungsart.Location = New System.Drawing.Point(44, 141)
        Me.LblZahlungsart.Name = "LblZahlungsart"
        Me.LblZahlungsart.Size = New System.Drawing.Size(132, 30)
        Me.LblZahlungsart.TabIndex = 9
        Me.LblZahlungsart.Text = "Zahlungsart"
        '
        'TxtTotal
        '
        Me.TxtTotal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtTotal.Font = New System.Drawing.Font("Segoe UI", 21.73585!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTotal.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.TxtTotal.Location = New System.Drawing.Point(301, 79)
        Me.TxtTotal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtTotal.Name = "TxtTotal"
        Me.TxtTotal.Size = New System.Drawing.Size(159, 43)
        Me.TxtTotal.TabIndex = 8
        Me.TxtTotal.Text = "0"
        Me.TxtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 19.69811!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Label1.Location = New System.Drawing.Point(44, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(234, 40)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Zahlungsbetrag"
        '
        'PanelEKaBS
        '
        Me.PanelEKaBS.Controls.Add(Me.Label4)
        Me.PanelEKaBS.Controls.Add(Me.Label3)
        Me.PanelEKaBS.Controls.Add(Me.QRURL)
        Me.PanelEKaBS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEKaBS.Location = New System.Drawing.Point(0, 0)
        Me.PanelEKaBS.Name = "PanelEKaBS"
        Me.PanelEKaBS.Size = New System.Drawing.Size(945, 464)
        Me.PanelEKaBS.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 12.22642!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.DarkOliveGreen
        Me.Label4.Location = New System.Drawing.Point(623, 400)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(228, 25)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Wir schonen die Umwelt"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 16.30189!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.DarkOliveGreen
        Me.Label3.Location = New System.Drawing.Point(567, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(335, 35)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Elektronischer Kassenbeleg"
        '
        'QRURL
        '
        Me.QRURL.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.QRURL.Location = New System.Drawing.Point(573, 100)
        Me.QRURL.Margin = New System.Windows.Forms.Padding(2)
        Me.QRURL.Name = "QRURL"
        Me.QRURL.Size = New System.Drawing.Size(309, 279)
        Me.QRURL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.QRURL.TabIndex = 5
        Me.QRURL.TabStop = False
        Me.QRURL.WaitOnLoad = True
        '
        'Refund_QRURL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(945, 464)
        Me.ControlBox = False
        Me.Controls.Add(Me.PanelPayment)
        Me.Controls.Add(Me.PanelEKaBS)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.Name = "Refund_QRURL"
        Me.Text = "Refund_QRURL"
        Me.PanelPayment.ResumeLayout(False)
        Me.PanelPayment.PerformLayout()
        Me.PanelEKaBS.ResumeLayout(False)
        Me.PanelEKaBS.PerformLayout()
        CType(Me.QRURL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelPayment As System.Windows.Forms.Panel
    Friend WithEvents PanelEKaBS As System.Windows.Forms.Panel
    Friend WithEvents QRURL As System.Windows.Forms.PictureBox
    Friend WithEvents TxtTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtGet As System.Windows.Forms.TextBox
    Friend WithEvents LblZahlungsart As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtRefund As System.Windows.Forms.TextBox
End Class
