<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKassenwechsel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.header = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label = New System.Windows.Forms.Label()
        Me.lvKassen = New System.Windows.Forms.ListView()
        Me.colKassenNr = New System.Windows.Forms.ColumnHeader()
        Me.colPCID = New System.Windows.Forms.ColumnHeader()
        Me.colKassenID = New System.Windows.Forms.ColumnHeader()
        Me.Footer = New System.Windows.Forms.Panel()
        Me.btnNeueKasse = New System.Windows.Forms.Button()
        Me.btnUebernehmen = New System.Windows.Forms.Button()
        Me.header.SuspendLayout()
        Me.Footer.SuspendLayout()
        Me.SuspendLayout()
        '
        'header
        '
        Me.header.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.header.Controls.Add(Me.Label1)
        Me.header.Controls.Add(Me.Label)
        Me.header.Dock = System.Windows.Forms.DockStyle.Top
        Me.header.Location = New System.Drawing.Point(0, 0)
        Me.header.Name = "header"
        Me.header.Size = New System.Drawing.Size(484, 72)
        Me.header.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(14, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(460, 28)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Bisherige Kasse wählen oder eine neue Kasse einrichten."
        '
        'Label
        '
        Me.Label.AutoSize = True
        Me.Label.Font = New System.Drawing.Font("Calibri", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Label.Location = New System.Drawing.Point(12, 8)
        Me.Label.Name = "Label"
        Me.Label.Size = New System.Drawing.Size(272, 33)
        Me.Label.TabIndex = 0
        Me.Label.Text = "CashPro - Kassenwechsel"
        '
        'lvKassen
        '
        Me.lvKassen.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colKassenNr, Me.colPCID, Me.colKassenID})
        Me.lvKassen.FullRowSelect = True
        Me.lvKassen.HideSelection = False
        Me.lvKassen.Location = New System.Drawing.Point(12, 84)
        Me.lvKassen.MultiSelect = False
        Me.lvKassen.Name = "lvKassen"
        Me.lvKassen.Size = New System.Drawing.Size(460, 175)
        Me.lvKassen.TabIndex = 1
        Me.lvKassen.UseCompatibleStateImageBehavior = False
        Me.lvKassen.View = System.Windows.Forms.View.Details
        '
        'colKassenNr
        '
        Me.colKassenNr.Text = "Kassen-Nr"
        Me.colKassenNr.Width = 80
        '
        'colPCID
        '
        Me.colPCID.Text = "PC-Kennung"
        Me.colPCID.Width = 170
        '
        'colKassenID
        '
        Me.colKassenID.Text = "Kassen-ID"
        Me.colKassenID.Width = 180
        '
        'Footer
        '
        Me.Footer.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Footer.Controls.Add(Me.btnNeueKasse)
        Me.Footer.Controls.Add(Me.btnUebernehmen)
        Me.Footer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Footer.Location = New System.Drawing.Point(0, 271)
        Me.Footer.Name = "Footer"
        Me.Footer.Size = New System.Drawing.Size(484, 40)
        Me.Footer.TabIndex = 2
        '
        'btnNeueKasse
        '
        Me.btnNeueKasse.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnNeueKasse.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnNeueKasse.FlatAppearance.BorderSize = 0
        Me.btnNeueKasse.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(183, Byte), Integer), CType(CType(71, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.btnNeueKasse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNeueKasse.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNeueKasse.ForeColor = System.Drawing.SystemColors.Control
        Me.btnNeueKasse.Location = New System.Drawing.Point(12, 5)
        Me.btnNeueKasse.Margin = New System.Windows.Forms.Padding(0)
        Me.btnNeueKasse.Name = "btnNeueKasse"
        Me.btnNeueKasse.Size = New System.Drawing.Size(140, 30)
        Me.btnNeueKasse.TabIndex = 4
        Me.btnNeueKasse.Text = "Neue Kasse"
        Me.btnNeueKasse.UseVisualStyleBackColor = False
        '
        'btnUebernehmen
        '
        Me.btnUebernehmen.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnUebernehmen.Enabled = False
        Me.btnUebernehmen.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnUebernehmen.FlatAppearance.BorderSize = 0
        Me.btnUebernehmen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(183, Byte), Integer), CType(CType(71, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.btnUebernehmen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUebernehmen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUebernehmen.ForeColor = System.Drawing.SystemColors.Control
        Me.btnUebernehmen.Location = New System.Drawing.Point(332, 5)
        Me.btnUebernehmen.Margin = New System.Windows.Forms.Padding(0)
        Me.btnUebernehmen.Name = "btnUebernehmen"
        Me.btnUebernehmen.Size = New System.Drawing.Size(140, 30)
        Me.btnUebernehmen.TabIndex = 3
        Me.btnUebernehmen.Text = "Kasse übernehmen"
        Me.btnUebernehmen.UseVisualStyleBackColor = False
        '
        'frmKassenwechsel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DimGray
        Me.ClientSize = New System.Drawing.Size(484, 311)
        Me.ControlBox = False
        Me.Controls.Add(Me.lvKassen)
        Me.Controls.Add(Me.Footer)
        Me.Controls.Add(Me.header)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKassenwechsel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Kassenwechsel"
        Me.TopMost = True
        Me.header.ResumeLayout(False)
        Me.header.PerformLayout()
        Me.Footer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents header As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label As System.Windows.Forms.Label
    Friend WithEvents lvKassen As System.Windows.Forms.ListView
    Friend WithEvents colKassenNr As System.Windows.Forms.ColumnHeader
    Friend WithEvents colPCID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colKassenID As System.Windows.Forms.ColumnHeader
    Friend WithEvents Footer As System.Windows.Forms.Panel
    Friend WithEvents btnNeueKasse As System.Windows.Forms.Button
    Friend WithEvents btnUebernehmen As System.Windows.Forms.Button
End Class
