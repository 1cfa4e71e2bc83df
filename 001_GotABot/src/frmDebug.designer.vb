<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebug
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDebug))
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCommand = New System.Windows.Forms.TextBox()
        Me.butSend = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rrtxtDebugLog = New System.Windows.Forms.RichTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.updnUncertaintyY = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.updnOrientationUncertainty = New System.Windows.Forms.NumericUpDown()
        Me.updnUncertaintyX = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.updnLocationY = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.updnOrientation = New System.Windows.Forms.NumericUpDown()
        Me.updnLocationX = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2.SuspendLayout()
        CType(Me.updnUncertaintyY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOrientationUncertainty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnUncertaintyX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnLocationY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnLocationX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(275, 130)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 13)
        Me.Label4.TabIndex = 55
        Me.Label4.Text = "Debug Log"
        '
        'txtCommand
        '
        Me.txtCommand.AcceptsReturn = True
        Me.txtCommand.Location = New System.Drawing.Point(113, 35)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.Size = New System.Drawing.Size(155, 20)
        Me.txtCommand.TabIndex = 57
        Me.txtCommand.Text = "move 3 i"
        '
        'butSend
        '
        Me.butSend.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.butSend.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.butSend.FlatAppearance.BorderSize = 3
        Me.butSend.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
        Me.butSend.Location = New System.Drawing.Point(6, 35)
        Me.butSend.Name = "butSend"
        Me.butSend.Size = New System.Drawing.Size(101, 23)
        Me.butSend.TabIndex = 56
        Me.butSend.Text = "Send Command"
        Me.butSend.UseVisualStyleBackColor = False
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.OK_Button.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.OK_Button.FlatAppearance.BorderSize = 3
        Me.OK_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
        Me.OK_Button.Location = New System.Drawing.Point(557, 560)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 59
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.GroupBox2.Controls.Add(Me.butSend)
        Me.GroupBox2.Controls.Add(Me.txtCommand)
        Me.GroupBox2.Location = New System.Drawing.Point(22, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(282, 114)
        Me.GroupBox2.TabIndex = 68
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Manual Command"
        '
        'rrtxtDebugLog
        '
        Me.rrtxtDebugLog.Location = New System.Drawing.Point(22, 146)
        Me.rrtxtDebugLog.Name = "rrtxtDebugLog"
        Me.rrtxtDebugLog.Size = New System.Drawing.Size(636, 403)
        Me.rrtxtDebugLog.TabIndex = 69
        Me.rrtxtDebugLog.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label1.Location = New System.Drawing.Point(405, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 13)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "X"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label2.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label2.Location = New System.Drawing.Point(486, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 13)
        Me.Label2.TabIndex = 96
        Me.Label2.Text = " +/- "
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label5.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label5.Location = New System.Drawing.Point(517, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 13)
        Me.Label5.TabIndex = 95
        Me.Label5.Text = "Degrees"
        '
        'updnUncertaintyY
        '
        Me.updnUncertaintyY.Location = New System.Drawing.Point(438, 80)
        Me.updnUncertaintyY.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnUncertaintyY.Name = "updnUncertaintyY"
        Me.updnUncertaintyY.Size = New System.Drawing.Size(43, 20)
        Me.updnUncertaintyY.TabIndex = 94
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label7.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label7.Location = New System.Drawing.Point(6, 70)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 13)
        Me.Label7.TabIndex = 91
        Me.Label7.Text = "Uncertainty"
        '
        'updnOrientationUncertainty
        '
        Me.updnOrientationUncertainty.Location = New System.Drawing.Point(519, 80)
        Me.updnOrientationUncertainty.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnOrientationUncertainty.Name = "updnOrientationUncertainty"
        Me.updnOrientationUncertainty.Size = New System.Drawing.Size(46, 20)
        Me.updnOrientationUncertainty.TabIndex = 93
        '
        'updnUncertaintyX
        '
        Me.updnUncertaintyX.Location = New System.Drawing.Point(396, 80)
        Me.updnUncertaintyX.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnUncertaintyX.Name = "updnUncertaintyX"
        Me.updnUncertaintyX.Size = New System.Drawing.Size(47, 20)
        Me.updnUncertaintyX.TabIndex = 92
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label6.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label6.Location = New System.Drawing.Point(486, 57)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 13)
        Me.Label6.TabIndex = 90
        Me.Label6.Text = " at"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label8.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label8.Location = New System.Drawing.Point(447, 27)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(14, 13)
        Me.Label8.TabIndex = 89
        Me.Label8.Text = "Y"
        '
        'updnLocationY
        '
        Me.updnLocationY.Location = New System.Drawing.Point(438, 54)
        Me.updnLocationY.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.updnLocationY.Name = "updnLocationY"
        Me.updnLocationY.Size = New System.Drawing.Size(43, 20)
        Me.updnLocationY.TabIndex = 88
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label9.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label9.Location = New System.Drawing.Point(319, 57)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(44, 13)
        Me.Label9.TabIndex = 85
        Me.Label9.Text = "Position"
        '
        'updnOrientation
        '
        Me.updnOrientation.Location = New System.Drawing.Point(519, 54)
        Me.updnOrientation.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnOrientation.Name = "updnOrientation"
        Me.updnOrientation.Size = New System.Drawing.Size(46, 20)
        Me.updnOrientation.TabIndex = 87
        '
        'updnLocationX
        '
        Me.updnLocationX.Location = New System.Drawing.Point(396, 54)
        Me.updnLocationX.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.updnLocationX.Name = "updnLocationX"
        Me.updnLocationX.Size = New System.Drawing.Size(47, 20)
        Me.updnLocationX.TabIndex = 86
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Location = New System.Drawing.Point(310, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(348, 114)
        Me.GroupBox1.TabIndex = 98
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Bot Pose"
        '
        'frmDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(670, 591)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.updnUncertaintyY)
        Me.Controls.Add(Me.updnOrientationUncertainty)
        Me.Controls.Add(Me.updnUncertaintyX)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.updnLocationY)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.updnOrientation)
        Me.Controls.Add(Me.updnLocationX)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.rrtxtDebugLog)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDebug"
        Me.ShowInTaskbar = False
        Me.Text = "Debug"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.updnUncertaintyY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOrientationUncertainty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnUncertaintyX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnLocationY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnLocationX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCommand As System.Windows.Forms.TextBox
    Friend WithEvents butSend As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rrtxtDebugLog As System.Windows.Forms.RichTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents updnUncertaintyY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents updnOrientationUncertainty As System.Windows.Forms.NumericUpDown
    Friend WithEvents updnUncertaintyX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents updnLocationY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents updnOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents updnLocationX As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
