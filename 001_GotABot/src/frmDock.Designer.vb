Imports System.Math
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDock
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDock))
        Me.UpDnLocY = New System.Windows.Forms.NumericUpDown()
        Me.UpDnLocX = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.updnOrientation = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkBackIn = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.UpDownPCTrigger = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtBotBatteryTrigger = New System.Windows.Forms.TextBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        CType(Me.UpDnLocY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDnLocX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDownPCTrigger, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UpDnLocY
        '
        Me.UpDnLocY.Location = New System.Drawing.Point(232, 31)
        Me.UpDnLocY.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnLocY.Name = "UpDnLocY"
        Me.UpDnLocY.Size = New System.Drawing.Size(49, 20)
        Me.UpDnLocY.TabIndex = 30
        '
        'UpDnLocX
        '
        Me.UpDnLocX.Location = New System.Drawing.Point(150, 31)
        Me.UpDnLocX.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnLocX.Name = "UpDnLocX"
        Me.UpDnLocX.Size = New System.Drawing.Size(49, 20)
        Me.UpDnLocX.TabIndex = 29
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(209, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(17, 13)
        Me.Label5.TabIndex = 27
        Me.Label5.Text = " Y"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(32, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(108, 13)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "Dock Location        X"
        '
        'updnOrientation
        '
        Me.updnOrientation.BackColor = System.Drawing.Color.LightYellow
        Me.updnOrientation.InterceptArrowKeys = False
        Me.updnOrientation.Location = New System.Drawing.Point(150, 71)
        Me.updnOrientation.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.updnOrientation.Maximum = New Decimal(New Integer() {361, 0, 0, 0})
        Me.updnOrientation.Minimum = New Decimal(New Integer() {5, 0, 0, -2147483648})
        Me.updnOrientation.Name = "updnOrientation"
        Me.updnOrientation.Size = New System.Drawing.Size(48, 20)
        Me.updnOrientation.TabIndex = 65
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 73)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 13)
        Me.Label1.TabIndex = 66
        Me.Label1.Text = "Docked Orientation"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(209, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 67
        Me.Label2.Text = "Degrees"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(32, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 68
        Me.Label3.Text = "Back In"
        '
        'chkBackIn
        '
        Me.chkBackIn.AutoSize = True
        Me.chkBackIn.Location = New System.Drawing.Point(150, 110)
        Me.chkBackIn.Name = "chkBackIn"
        Me.chkBackIn.Size = New System.Drawing.Size(15, 14)
        Me.chkBackIn.TabIndex = 69
        Me.chkBackIn.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(32, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 13)
        Me.Label4.TabIndex = 70
        Me.Label4.Text = "Laptop Battery Trigger"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(32, 186)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(95, 13)
        Me.Label7.TabIndex = 71
        Me.Label7.Text = "Bot Battery Trigger"
        '
        'UpDownPCTrigger
        '
        Me.UpDownPCTrigger.BackColor = System.Drawing.Color.LightYellow
        Me.UpDownPCTrigger.InterceptArrowKeys = False
        Me.UpDownPCTrigger.Location = New System.Drawing.Point(150, 146)
        Me.UpDownPCTrigger.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.UpDownPCTrigger.Name = "UpDownPCTrigger"
        Me.UpDownPCTrigger.Size = New System.Drawing.Size(48, 20)
        Me.UpDownPCTrigger.TabIndex = 72
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(209, 148)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(15, 13)
        Me.Label8.TabIndex = 73
        Me.Label8.Text = "%"
        '
        'txtBotBatteryTrigger
        '
        Me.txtBotBatteryTrigger.Location = New System.Drawing.Point(150, 183)
        Me.txtBotBatteryTrigger.Name = "txtBotBatteryTrigger"
        Me.txtBotBatteryTrigger.Size = New System.Drawing.Size(49, 20)
        Me.txtBotBatteryTrigger.TabIndex = 74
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
        Me.OK_Button.Location = New System.Drawing.Point(131, 238)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 75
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
        Me.Cancel_Button.Location = New System.Drawing.Point(214, 238)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 76
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(32, 46)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 9)
        Me.Label9.TabIndex = 77
        Me.Label9.Text = "  (Bot location when docked)"
        '
        'frmDock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.txtBotBatteryTrigger)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.UpDownPCTrigger)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkBackIn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.updnOrientation)
        Me.Controls.Add(Me.UpDnLocY)
        Me.Controls.Add(Me.UpDnLocX)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDock"
        Me.ShowInTaskbar = False
        Me.Text = "Dock"
        CType(Me.UpDnLocY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDnLocX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDownPCTrigger, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UpDnLocY As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDnLocX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents updnOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkBackIn As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents UpDownPCTrigger As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtBotBatteryTrigger As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label

End Class
