<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Customer_Display
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblSum = New System.Windows.Forms.Label()
        Me.FileSystemWatcher = New System.IO.FileSystemWatcher()
        Me.DGView = New System.Windows.Forms.DataGridView()
        Me.Menge = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Bezeichnung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Sum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtTotal = New System.Windows.Forms.TextBox()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PicLogo = New System.Windows.Forms.PictureBox()
        Me.PanelFoot = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PanelHead = New System.Windows.Forms.Panel()
        Me.LblGreeting = New System.Windows.Forms.Label()
        Me.PicScreenBack = New System.Windows.Forms.PictureBox()
        CType(Me.FileSystemWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMain.SuspendLayout()
        CType(Me.PicLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelFoot.SuspendLayout()
        Me.PanelHead.SuspendLayout()
        CType(Me.PicScreenBack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblSum
        '
        Me.LblSum.AutoSize = True
        Me.LblSum.Font = New System.Drawing.Font("Segoe UI", 16.30189!, System.Drawing.FontStyle.Bold)
        Me.LblSum.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.LblSum.Location = New System.Drawing.Point(659, 21)
        Me.LblSum.Name = "LblSum"
        Me.LblSum.Size = New System.Drawing.Size(104, 35)
        Me.LblSum.TabIndex = 1
        Me.LblSum.Text = "Summe"
        '
        'FileSystemWatcher
        '
        Me.FileSystemWatcher.EnableRaisingEvents = True
        Me.FileSystemWatcher.SynchronizingObject = Me
        '
        'DGView
        '
        Me.DGView.AllowUserToAddRows = False
        Me.DGView.AllowUserToDeleteRows = False
        Me.DGView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Menge, Me.Bezeichnung, Me.EP, Me.Sum})
        Me.DGView.Location = New System.Drawing.Point(3, 13)
        Me.DGView.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DGView.Name = "DGView"
        Me.DGView.ReadOnly = True
        Me.DGView.RowHeadersWidth = 45
        Me.DGView.RowTemplate.Height = 27
        Me.DGView.Size = New System.Drawing.Size(933, 342)
        Me.DGView.TabIndex = 4
        '
        'Menge
        '
        Me.Menge.HeaderText = "Menge"
        Me.Menge.MinimumWidth = 6
        Me.Menge.Name = "Menge"
        Me.Menge.ReadOnly = True
        Me.Menge.Width = 110
        '
        'Bezeichnung
        '
        Me.Bezeichnung.HeaderText = "Bezeichnung"
        Me.Bezeichnung.MinimumWidth = 6
        Me.Bezeichnung.Name = "Bezeichnung"
        Me.Bezeichnung.ReadOnly = True
        Me.Bezeichnung.Width = 110
        '
        'EP
        '
        Me.EP.HeaderText = "EP"
        Me.EP.MinimumWidth = 6
        Me.EP.Name = "EP"
        Me.EP.ReadOnly = True
        Me.EP.Width = 110
        '
        'Sum
        '
        Me.Sum.HeaderText = "Sum"
        Me.Sum.MinimumWidth = 6
        Me.Sum.Name = "Sum"
        Me.Sum.ReadOnly = True
        Me.Sum.Width = 110
        '
        'TxtTotal
        '
        Me.TxtTotal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtTotal.Font = New System.Drawing.Font("Segoe UI", 19.69811!, System.Drawing.FontStyle.Bold)
        Me.TxtTotal.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.TxtTotal.Location = New System.Drawing.Point(790, 17)
        Me.TxtTotal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtTotal.Name = "TxtTotal"
        Me.TxtTotal.Size = New System.Drawing.Size(149, 39)
        Me.TxtTotal.TabIndex = 6
        Me.TxtTotal.Text = "0"
        Me.TxtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PanelMain
        '
        Me.PanelMain.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.PanelMain.Controls.Add(Me.DGView)
        Me.PanelMain.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.PanelMain.Location = New System.Drawing.Point(29, 158)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(945, 464)
        Me.PanelMain.TabIndex = 7
        '
        'PicLogo
        '
        Me.PicLogo.Location = New System.Drawing.Point(429, 3)
        Me.PicLogo.Name = "PicLogo"
        Me.PicLogo.Size = New System.Drawing.Size(536, 123)
        Me.PicLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicLogo.TabIndex = 1
        Me.PicLogo.TabStop = False
        '
        'PanelFoot
        '
        Me.PanelFoot.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PanelFoot.Controls.Add(Me.Button1)
        Me.PanelFoot.Controls.Add(Me.TxtTotal)
        Me.PanelFoot.Controls.Add(Me.LblSum)
        Me.PanelFoot.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelFoot.Location = New System.Drawing.Point(0, 646)
        Me.PanelFoot.Name = "PanelFoot"
        Me.PanelFoot.Size = New System.Drawing.Size(1008, 81)
        Me.PanelFoot.TabIndex = 8
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(74, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(174, 54)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'PanelHead
        '
        Me.PanelHead.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PanelHead.Controls.Add(Me.LblGreeting)
        Me.PanelHead.Controls.Add(Me.PicLogo)
        Me.PanelHead.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHead.Location = New System.Drawing.Point(0, 0)
        Me.PanelHead.Name = "PanelHead"
        Me.PanelHead.Size = New System.Drawing.Size(1008, 133)
        Me.PanelHead.TabIndex = 10
        '
        'LblGreeting
        '
        Me.LblGreeting.Font = New System.Drawing.Font("Segoe Print", 19.69811!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblGreeting.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.LblGreeting.Location = New System.Drawing.Point(44, 9)
        Me.LblGreeting.Name = "LblGreeting"
        Me.LblGreeting.Size = New System.Drawing.Size(316, 107)
        Me.LblGreeting.TabIndex = 0
        Me.LblGreeting.Text = "Herzlich Willkommen"
        Me.LblGreeting.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PicScreenBack
        '
        Me.PicScreenBack.Location = New System.Drawing.Point(0, 35)
        Me.PicScreenBack.Name = "PicScreenBack"
        Me.PicScreenBack.Size = New System.Drawing.Size(88, 58)
        Me.PicScreenBack.TabIndex = 2
        Me.PicScreenBack.TabStop = False
        '
        'Customer_Display
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(1008, 727)
        Me.Controls.Add(Me.PicScreenBack)
        Me.Controls.Add(Me.PanelHead)
        Me.Controls.Add(Me.PanelFoot)
        Me.Controls.Add(Me.PanelMain)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.IsMdiContainer = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "Customer_Display"
        Me.ShowInTaskbar = False
        Me.Text = "Kunden - Warenkorb"
        CType(Me.FileSystemWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMain.ResumeLayout(False)
        CType(Me.PicLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelFoot.ResumeLayout(False)
        Me.PanelFoot.PerformLayout()
        Me.PanelHead.ResumeLayout(False)
        CType(Me.PicScreenBack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblSum As System.Windows.Forms.Label
    Friend WithEvents FileSystemWatcher As System.IO.FileSystemWatcher
    Friend WithEvents DGView As System.Windows.Forms.DataGridView
    Friend WithEvents Menge As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Bezeichnung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Sum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TxtTotal As System.Windows.Forms.TextBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents PanelFoot As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PanelHead As System.Windows.Forms.Panel
    Friend WithEvents LblGreeting As System.Windows.Forms.Label
    Friend WithEvents PicLogo As System.Windows.Forms.PictureBox
    Friend WithEvents PicScreenBack As System.Windows.Forms.PictureBox
End Class
