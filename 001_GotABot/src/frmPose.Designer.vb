<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPose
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPose))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.updnLocationY = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.updnOrientation = New System.Windows.Forms.NumericUpDown()
        Me.updnLocationX = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.updnUncertaintyY = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.updnOrientationUncertainty = New System.Windows.Forms.NumericUpDown()
        Me.updnUncertaintyX = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        CType(Me.updnLocationY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnLocationX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnUncertaintyY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOrientationUncertainty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnUncertaintyX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label2.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label2.Location = New System.Drawing.Point(178, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 13)
        Me.Label2.TabIndex = 75
        Me.Label2.Text = " at"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label6.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label6.Location = New System.Drawing.Point(139, 28)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(14, 13)
        Me.Label6.TabIndex = 74
        Me.Label6.Text = "Y"
        '
        'updnLocationY
        '
        Me.updnLocationY.Location = New System.Drawing.Point(130, 55)
        Me.updnLocationY.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.updnLocationY.Name = "updnLocationY"
        Me.updnLocationY.Size = New System.Drawing.Size(42, 20)
        Me.updnLocationY.TabIndex = 73
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label5.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label5.Location = New System.Drawing.Point(11, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 13)
        Me.Label5.TabIndex = 70
        Me.Label5.Text = "Position"
        '
        'updnOrientation
        '
        Me.updnOrientation.Location = New System.Drawing.Point(211, 55)
        Me.updnOrientation.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnOrientation.Name = "updnOrientation"
        Me.updnOrientation.Size = New System.Drawing.Size(45, 20)
        Me.updnOrientation.TabIndex = 72
        '
        'updnLocationX
        '
        Me.updnLocationX.Location = New System.Drawing.Point(88, 55)
        Me.updnLocationX.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.updnLocationX.Name = "updnLocationX"
        Me.updnLocationX.Size = New System.Drawing.Size(46, 20)
        Me.updnLocationX.TabIndex = 71
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label3.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label3.Location = New System.Drawing.Point(178, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(27, 13)
        Me.Label3.TabIndex = 81
        Me.Label3.Text = " +/- "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label4.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label4.Location = New System.Drawing.Point(209, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 80
        Me.Label4.Text = "Degrees"
        '
        'updnUncertaintyY
        '
        Me.updnUncertaintyY.Location = New System.Drawing.Point(130, 81)
        Me.updnUncertaintyY.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnUncertaintyY.Name = "updnUncertaintyY"
        Me.updnUncertaintyY.Size = New System.Drawing.Size(42, 20)
        Me.updnUncertaintyY.TabIndex = 79
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label7.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label7.Location = New System.Drawing.Point(6, 71)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 13)
        Me.Label7.TabIndex = 76
        Me.Label7.Text = "Uncertainty"
        '
        'updnOrientationUncertainty
        '
        Me.updnOrientationUncertainty.Location = New System.Drawing.Point(211, 81)
        Me.updnOrientationUncertainty.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnOrientationUncertainty.Name = "updnOrientationUncertainty"
        Me.updnOrientationUncertainty.Size = New System.Drawing.Size(45, 20)
        Me.updnOrientationUncertainty.TabIndex = 78
        '
        'updnUncertaintyX
        '
        Me.updnUncertaintyX.Location = New System.Drawing.Point(88, 81)
        Me.updnUncertaintyX.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnUncertaintyX.Name = "updnUncertaintyX"
        Me.updnUncertaintyX.Size = New System.Drawing.Size(46, 20)
        Me.updnUncertaintyX.TabIndex = 77
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label1.Location = New System.Drawing.Point(97, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 13)
        Me.Label1.TabIndex = 82
        Me.Label1.Text = "X"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.OK_Button.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.OK_Button.FlatAppearance.BorderSize = 3
        Me.OK_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
        Me.OK_Button.Location = New System.Drawing.Point(205, 170)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 83
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(268, 144)
        Me.GroupBox1.TabIndex = 84
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Bot Pose"
        '
        'frmPose
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 205)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.updnUncertaintyY)
        Me.Controls.Add(Me.updnOrientationUncertainty)
        Me.Controls.Add(Me.updnUncertaintyX)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.updnLocationY)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.updnOrientation)
        Me.Controls.Add(Me.updnLocationX)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPose"
        Me.ShowInTaskbar = False
        Me.Text = "Bot Pose"
        CType(Me.updnLocationY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnLocationX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnUncertaintyY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOrientationUncertainty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnUncertaintyX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents updnLocationY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents updnOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents updnLocationX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents updnUncertaintyY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents updnOrientationUncertainty As System.Windows.Forms.NumericUpDown
    Friend WithEvents updnUncertaintyX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
