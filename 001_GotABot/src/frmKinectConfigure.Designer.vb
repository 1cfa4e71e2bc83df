' frmKinectConfigure designer part: the controls of the Kinect settings window.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKinectConfigure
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
        Me.txtKinectAddress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtKinectCalibrate = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtKinectCurveAdjust = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.updnScanOffsetX = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.updnScanOffsetY = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.updnNumberOfScanVectors = New System.Windows.Forms.NumericUpDown()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        CType(Me.updnScanOffsetX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnScanOffsetY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnNumberOfScanVectors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kinect Address"
        '
        'txtKinectAddress
        '
        Me.txtKinectAddress.Location = New System.Drawing.Point(150, 20)
        Me.txtKinectAddress.Name = "txtKinectAddress"
        Me.txtKinectAddress.Size = New System.Drawing.Size(131, 20)
        Me.txtKinectAddress.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(32, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Range Calibrate"
        '
        'txtKinectCalibrate
        '
        Me.txtKinectCalibrate.Location = New System.Drawing.Point(150, 58)
        Me.txtKinectCalibrate.Name = "txtKinectCalibrate"
        Me.txtKinectCalibrate.Size = New System.Drawing.Size(49, 20)
        Me.txtKinectCalibrate.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(32, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Curve Adjust"
        '
        'txtKinectCurveAdjust
        '
        Me.txtKinectCurveAdjust.Location = New System.Drawing.Point(150, 96)
        Me.txtKinectCurveAdjust.Name = "txtKinectCurveAdjust"
        Me.txtKinectCurveAdjust.Size = New System.Drawing.Size(49, 20)
        Me.txtKinectCurveAdjust.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(32, 137)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Kinect Offset         X"
        '
        'updnScanOffsetX
        '
        Me.updnScanOffsetX.Location = New System.Drawing.Point(150, 135)
        Me.updnScanOffsetX.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.updnScanOffsetX.Name = "updnScanOffsetX"
        Me.updnScanOffsetX.Size = New System.Drawing.Size(49, 20)
        Me.updnScanOffsetX.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(209, 137)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(17, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = " Y"
        '
        'updnScanOffsetY
        '
        Me.updnScanOffsetY.Location = New System.Drawing.Point(232, 135)
        Me.updnScanOffsetY.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.updnScanOffsetY.Name = "updnScanOffsetY"
        Me.updnScanOffsetY.Size = New System.Drawing.Size(49, 20)
        Me.updnScanOffsetY.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(32, 155)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 9)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "  (map units: X ahead, Y to the left)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(32, 177)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(112, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Number of Scan Vectors"
        '
        'updnNumberOfScanVectors
        '
        Me.updnNumberOfScanVectors.BackColor = System.Drawing.Color.LightYellow
        Me.updnNumberOfScanVectors.Location = New System.Drawing.Point(150, 175)
        Me.updnNumberOfScanVectors.Maximum = New Decimal(New Integer() {320, 0, 0, 0})
        Me.updnNumberOfScanVectors.Minimum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.updnNumberOfScanVectors.Name = "updnNumberOfScanVectors"
        Me.updnNumberOfScanVectors.Size = New System.Drawing.Size(49, 20)
        Me.updnNumberOfScanVectors.TabIndex = 12
        Me.updnNumberOfScanVectors.Value = New Decimal(New Integer() {320, 0, 0, 0})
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
        Me.OK_Button.Location = New System.Drawing.Point(131, 220)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 13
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
        Me.Cancel_Button.Location = New System.Drawing.Point(214, 220)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 14
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'frmKinectConfigure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 258)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.updnNumberOfScanVectors)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.updnScanOffsetY)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.updnScanOffsetX)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtKinectCurveAdjust)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtKinectCalibrate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtKinectAddress)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmKinectConfigure"
        Me.ShowInTaskbar = False
        Me.Text = "Kinect Configure"
        CType(Me.updnScanOffsetX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnScanOffsetY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnNumberOfScanVectors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKinectAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtKinectCalibrate As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtKinectCurveAdjust As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents updnScanOffsetX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents updnScanOffsetY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents updnNumberOfScanVectors As System.Windows.Forms.NumericUpDown
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
