<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAvmRangeCorrection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAvmRangeCorrection))
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.UpDnAVMNumber = New System.Windows.Forms.NumericUpDown()
        Me.updnCorrectionFactor = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.UpDnAVMNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnCorrectionFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.OK_Button.Location = New System.Drawing.Point(127, 238)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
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
        Me.Cancel_Button.Location = New System.Drawing.Point(200, 238)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 90)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 38)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "AVM Number"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UpDnAVMNumber
        '
        Me.UpDnAVMNumber.Location = New System.Drawing.Point(67, 98)
        Me.UpDnAVMNumber.Maximum = New Decimal(New Integer() {127, 0, 0, 0})
        Me.UpDnAVMNumber.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UpDnAVMNumber.Name = "UpDnAVMNumber"
        Me.UpDnAVMNumber.Size = New System.Drawing.Size(51, 20)
        Me.UpDnAVMNumber.TabIndex = 4
        Me.UpDnAVMNumber.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'updnCorrectionFactor
        '
        Me.updnCorrectionFactor.Location = New System.Drawing.Point(199, 101)
        Me.updnCorrectionFactor.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.updnCorrectionFactor.Name = "updnCorrectionFactor"
        Me.updnCorrectionFactor.Size = New System.Drawing.Size(68, 20)
        Me.updnCorrectionFactor.TabIndex = 6
        Me.updnCorrectionFactor.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(134, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 38)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Correction Factor"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmAvmRangeCorrection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.updnCorrectionFactor)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.UpDnAVMNumber)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAvmRangeCorrection"
        Me.Text = "AVM Range Correction"
        CType(Me.UpDnAVMNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnCorrectionFactor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents UpDnAVMNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents updnCorrectionFactor As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
