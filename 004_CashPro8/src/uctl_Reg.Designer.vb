<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctl_Reg
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uctl_Reg))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnDemo = New System.Windows.Forms.Button()
        Me.btnVollversion = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label1.Location = New System.Drawing.Point(81, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(379, 32)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Registrierung"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(540, 280)
        Me.ShapeContainer1.TabIndex = 15
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 17
        Me.LineShape1.X2 = 520
        Me.LineShape1.Y1 = 72
        Me.LineShape1.Y2 = 72
        '
        'btnExit
        '
        Me.btnExit.FlatAppearance.BorderSize = 0
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.ForeColor = System.Drawing.Color.DimGray
        Me.btnExit.Image = My.Resources.Resources.Shutdown_WF
        Me.btnExit.Location = New System.Drawing.Point(478, 3)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(43, 35)
        Me.btnExit.TabIndex = 24
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'btnDemo
        '
        Me.btnDemo.AutoEllipsis = True
        Me.btnDemo.BackColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnDemo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnDemo.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnDemo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDemo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDemo.ForeColor = System.Drawing.SystemColors.ButtonFace
        Me.btnDemo.Image = My.Resources.Resources.OK
        Me.btnDemo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDemo.Location = New System.Drawing.Point(319, 178)
        Me.btnDemo.Name = "btnDemo"
        Me.btnDemo.Size = New System.Drawing.Size(165, 53)
        Me.btnDemo.TabIndex = 23
        Me.btnDemo.Text = "Demoversion starten"
        Me.btnDemo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDemo.UseVisualStyleBackColor = False
        '
        'btnVollversion
        '
        Me.btnVollversion.AutoEllipsis = True
        Me.btnVollversion.BackColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnVollversion.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnVollversion.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnVollversion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVollversion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVollversion.ForeColor = System.Drawing.SystemColors.ButtonFace
        Me.btnVollversion.Image = My.Resources.Resources.Start
        Me.btnVollversion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnVollversion.Location = New System.Drawing.Point(57, 178)
        Me.btnVollversion.Name = "btnVollversion"
        Me.btnVollversion.Size = New System.Drawing.Size(152, 53)
        Me.btnVollversion.TabIndex = 22
        Me.btnVollversion.Text = "Vollversion Aktivieren"
        Me.btnVollversion.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnVollversion.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(18, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(57, 50)
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'uctl_Reg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnDemo)
        Me.Controls.Add(Me.btnVollversion)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Name = "uctl_Reg"
        Me.Size = New System.Drawing.Size(540, 280)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnVollversion As System.Windows.Forms.Button
    Friend WithEvents btnDemo As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button

End Class
