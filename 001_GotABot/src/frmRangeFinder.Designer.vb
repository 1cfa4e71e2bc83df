' frmRangeFinder designer part: the controls of the range finder window.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRangeFinder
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.updnFinderNumber = New System.Windows.Forms.NumericUpDown()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.updnOffsetX = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.updnOffsetY = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.updnOrientation = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.updnMaxRange = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.updnCalibrate = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblRange = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        CType(Me.updnFinderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOffsetX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOffsetY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnMaxRange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnCalibrate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Range Finder Number"
        '
        'updnFinderNumber
        '
        Me.updnFinderNumber.BackColor = System.Drawing.Color.LightYellow
        Me.updnFinderNumber.Location = New System.Drawing.Point(150, 18)
        Me.updnFinderNumber.Maximum = New Decimal(New Integer() {14, 0, 0, 0})
        Me.updnFinderNumber.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.updnFinderNumber.Name = "updnFinderNumber"
        Me.updnFinderNumber.Size = New System.Drawing.Size(48, 20)
        Me.updnFinderNumber.TabIndex = 1
        Me.updnFinderNumber.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkEnable
        '
        Me.chkEnable.AutoSize = True
        Me.chkEnable.Location = New System.Drawing.Point(212, 19)
        Me.chkEnable.Name = "chkEnable"
        Me.chkEnable.Size = New System.Drawing.Size(65, 17)
        Me.chkEnable.TabIndex = 2
        Me.chkEnable.Text = "Enabled"
        Me.chkEnable.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(32, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Offset from Center   X"
        '
        'updnOffsetX
        '
        Me.updnOffsetX.Location = New System.Drawing.Point(150, 56)
        Me.updnOffsetX.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.updnOffsetX.Name = "updnOffsetX"
        Me.updnOffsetX.Size = New System.Drawing.Size(49, 20)
        Me.updnOffsetX.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(209, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = " Y"
        '
        'updnOffsetY
        '
        Me.updnOffsetY.Location = New System.Drawing.Point(232, 56)
        Me.updnOffsetY.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.updnOffsetY.Name = "updnOffsetY"
        Me.updnOffsetY.Size = New System.Drawing.Size(49, 20)
        Me.updnOffsetY.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(32, 76)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 9)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "  (map units: X ahead, Y to the left)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(32, 98)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Orientation"
        '
        'updnOrientation
        '
        Me.updnOrientation.BackColor = System.Drawing.Color.LightYellow
        Me.updnOrientation.Location = New System.Drawing.Point(150, 96)
        Me.updnOrientation.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.updnOrientation.Minimum = New Decimal(New Integer() {180, 0, 0, -2147483648})
        Me.updnOrientation.Name = "updnOrientation"
        Me.updnOrientation.Size = New System.Drawing.Size(48, 20)
        Me.updnOrientation.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(209, 98)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Degrees (90 left)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(32, 136)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(31, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Type"
        '
        'cmbType
        '
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.FormattingEnabled = True
        Me.cmbType.Items.AddRange(New Object() {"IR (mm = Calibrate / volts)", "Linear (mm = Calibrate * volts)"})
        Me.cmbType.Location = New System.Drawing.Point(150, 133)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Size = New System.Drawing.Size(170, 21)
        Me.cmbType.TabIndex = 12
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(32, 174)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Max Range"
        '
        'updnMaxRange
        '
        Me.updnMaxRange.DecimalPlaces = 1
        Me.updnMaxRange.Location = New System.Drawing.Point(150, 172)
        Me.updnMaxRange.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.updnMaxRange.Name = "updnMaxRange"
        Me.updnMaxRange.Size = New System.Drawing.Size(56, 20)
        Me.updnMaxRange.TabIndex = 14
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(212, 174)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(21, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "cm"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(32, 212)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Calibrate"
        '
        'updnCalibrate
        '
        Me.updnCalibrate.Location = New System.Drawing.Point(150, 210)
        Me.updnCalibrate.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.updnCalibrate.Name = "updnCalibrate"
        Me.updnCalibrate.Size = New System.Drawing.Size(56, 20)
        Me.updnCalibrate.TabIndex = 17
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(32, 228)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(230, 9)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "  (0 = default: IR 270 V*mm, Linear 2590 mm per volt)"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(32, 250)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(70, 13)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "Last Reading"
        '
        'lblRange
        '
        Me.lblRange.AutoSize = True
        Me.lblRange.Location = New System.Drawing.Point(150, 250)
        Me.lblRange.Name = "lblRange"
        Me.lblRange.Size = New System.Drawing.Size(13, 13)
        Me.lblRange.TabIndex = 20
        Me.lblRange.Text = "--"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.BackColor = System.Drawing.SystemColors.ControlLight
        Me.OK_Button.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.OK_Button.FlatAppearance.BorderSize = 3
        Me.OK_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OK_Button.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OK_Button.Location = New System.Drawing.Point(171, 285)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 21
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.Cancel_Button.FlatAppearance.BorderSize = 3
        Me.Cancel_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cancel_Button.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Cancel_Button.Location = New System.Drawing.Point(254, 285)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 22
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'frmRangeFinder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 320)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.lblRange)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.updnCalibrate)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.updnMaxRange)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.updnOrientation)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.updnOffsetY)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.updnOffsetX)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkEnable)
        Me.Controls.Add(Me.updnFinderNumber)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmRangeFinder"
        Me.ShowInTaskbar = False
        Me.Text = "Range Finders"
        CType(Me.updnFinderNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOffsetX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOffsetY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnMaxRange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnCalibrate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents updnFinderNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents updnOffsetX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents updnOffsetY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents updnOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents updnMaxRange As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents updnCalibrate As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblRange As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
