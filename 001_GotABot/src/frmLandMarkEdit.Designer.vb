<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLandMarkEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLandMarkEdit))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.UpDnLM = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBoxName = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ValidityBox = New System.Windows.Forms.GroupBox()
        Me.UpDnValidWidth = New System.Windows.Forms.NumericUpDown()
        Me.UpDnValidHeight = New System.Windows.Forms.NumericUpDown()
        Me.UpDnValidY = New System.Windows.Forms.NumericUpDown()
        Me.UpDnValidX = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextBoxRecognized = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TextBoxValid = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.butClearStat = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.UpDnLocX = New System.Windows.Forms.NumericUpDown()
        Me.UpDnLocY = New System.Windows.Forms.NumericUpDown()
        Me.butDeleteLM = New System.Windows.Forms.Button()
        Me.PicSearchButton = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBoxFind = New System.Windows.Forms.TextBox()
        Me.picNext = New System.Windows.Forms.PictureBox()
        Me.picLandMark = New System.Windows.Forms.PictureBox()
        Me.UpDnHeight = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.UpDnLM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.ValidityBox.SuspendLayout()
        CType(Me.UpDnValidWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDnValidHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDnValidY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDnValidX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.UpDnLocX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDnLocY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicSearchButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picNext, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLandMark, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDnHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(104, 511)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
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
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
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
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'UpDnLM
        '
        Me.UpDnLM.Location = New System.Drawing.Point(85, 140)
        Me.UpDnLM.Maximum = New Decimal(New Integer() {127, 0, 0, 0})
        Me.UpDnLM.Name = "UpDnLM"
        Me.UpDnLM.Size = New System.Drawing.Size(51, 20)
        Me.UpDnLM.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(35, 142)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Number"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(164, 203)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(17, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = " Y"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(36, 203)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Location X"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(36, 169)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 13)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Name"
        '
        'TextBoxName
        '
        Me.TextBoxName.Location = New System.Drawing.Point(85, 166)
        Me.TextBoxName.Name = "TextBoxName"
        Me.TextBoxName.Size = New System.Drawing.Size(151, 20)
        Me.TextBoxName.TabIndex = 11
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(78, 19)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(100, 20)
        Me.TextBox2.TabIndex = 12
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        Me.GroupBox1.Location = New System.Drawing.Point(29, 269)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(210, 116)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Validity Region"
        '
        'ValidityBox
        '
        Me.ValidityBox.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ValidityBox.Controls.Add(Me.UpDnValidWidth)
        Me.ValidityBox.Controls.Add(Me.UpDnValidHeight)
        Me.ValidityBox.Controls.Add(Me.UpDnValidY)
        Me.ValidityBox.Controls.Add(Me.UpDnValidX)
        Me.ValidityBox.Controls.Add(Me.Label2)
        Me.ValidityBox.Controls.Add(Me.Label3)
        Me.ValidityBox.Controls.Add(Me.Label9)
        Me.ValidityBox.Controls.Add(Me.Label10)
        Me.ValidityBox.Controls.Add(Me.Label11)
        Me.ValidityBox.Controls.Add(Me.Label12)
        Me.ValidityBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ValidityBox.Location = New System.Drawing.Point(29, 269)
        Me.ValidityBox.Name = "ValidityBox"
        Me.ValidityBox.Size = New System.Drawing.Size(233, 122)
        Me.ValidityBox.TabIndex = 18
        Me.ValidityBox.TabStop = False
        Me.ValidityBox.Text = "VALIDITY REGION"
        '
        'UpDnValidWidth
        '
        Me.UpDnValidWidth.Location = New System.Drawing.Point(58, 72)
        Me.UpDnValidWidth.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnValidWidth.Name = "UpDnValidWidth"
        Me.UpDnValidWidth.Size = New System.Drawing.Size(49, 22)
        Me.UpDnValidWidth.TabIndex = 29
        '
        'UpDnValidHeight
        '
        Me.UpDnValidHeight.Location = New System.Drawing.Point(158, 70)
        Me.UpDnValidHeight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnValidHeight.Name = "UpDnValidHeight"
        Me.UpDnValidHeight.Size = New System.Drawing.Size(49, 22)
        Me.UpDnValidHeight.TabIndex = 28
        '
        'UpDnValidY
        '
        Me.UpDnValidY.Location = New System.Drawing.Point(155, 28)
        Me.UpDnValidY.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnValidY.Name = "UpDnValidY"
        Me.UpDnValidY.Size = New System.Drawing.Size(49, 22)
        Me.UpDnValidY.TabIndex = 27
        '
        'UpDnValidX
        '
        Me.UpDnValidX.Location = New System.Drawing.Point(58, 28)
        Me.UpDnValidX.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnValidX.Name = "UpDnValidX"
        Me.UpDnValidX.Size = New System.Drawing.Size(49, 22)
        Me.UpDnValidX.TabIndex = 27
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(176, -58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 16)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Height"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(176, -31)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 16)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Width"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(113, 74)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(47, 16)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "Height"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(130, 28)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(17, 16)
        Me.Label10.TabIndex = 5
        Me.Label10.Text = "Y"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(36, 28)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(16, 16)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "X"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(17, 74)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(42, 16)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "Width"
        '
        'TextBoxRecognized
        '
        Me.TextBoxRecognized.Location = New System.Drawing.Point(98, 424)
        Me.TextBoxRecognized.Name = "TextBoxRecognized"
        Me.TextBoxRecognized.Size = New System.Drawing.Size(57, 20)
        Me.TextBoxRecognized.TabIndex = 20
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label13.Location = New System.Drawing.Point(34, 427)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(64, 13)
        Me.Label13.TabIndex = 19
        Me.Label13.Text = "Recognized"
        '
        'TextBoxValid
        '
        Me.TextBoxValid.Location = New System.Drawing.Point(98, 454)
        Me.TextBoxValid.Name = "TextBoxValid"
        Me.TextBoxValid.Size = New System.Drawing.Size(57, 20)
        Me.TextBoxValid.TabIndex = 22
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label14.Location = New System.Drawing.Point(58, 457)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(30, 13)
        Me.Label14.TabIndex = 21
        Me.Label14.Text = "Valid"
        '
        'butClearStat
        '
        Me.butClearStat.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.butClearStat.AutoSize = True
        Me.butClearStat.BackColor = System.Drawing.SystemColors.Control
        Me.butClearStat.Location = New System.Drawing.Point(133, 28)
        Me.butClearStat.Name = "butClearStat"
        Me.butClearStat.Size = New System.Drawing.Size(90, 23)
        Me.butClearStat.TabIndex = 23
        Me.butClearStat.Text = "CLEAR STATS"
        Me.butClearStat.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.GroupBox2.Controls.Add(Me.butClearStat)
        Me.GroupBox2.Location = New System.Drawing.Point(29, 409)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(233, 86)
        Me.GroupBox2.TabIndex = 24
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "USAGE STATISTICS"
        '
        'UpDnLocX
        '
        Me.UpDnLocX.Location = New System.Drawing.Point(105, 201)
        Me.UpDnLocX.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnLocX.Name = "UpDnLocX"
        Me.UpDnLocX.Size = New System.Drawing.Size(49, 20)
        Me.UpDnLocX.TabIndex = 25
        '
        'UpDnLocY
        '
        Me.UpDnLocY.Location = New System.Drawing.Point(187, 201)
        Me.UpDnLocY.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnLocY.Name = "UpDnLocY"
        Me.UpDnLocY.Size = New System.Drawing.Size(49, 20)
        Me.UpDnLocY.TabIndex = 26
        '
        'butDeleteLM
        '
        Me.butDeleteLM.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.butDeleteLM.BackColor = System.Drawing.SystemColors.ControlLight
        Me.butDeleteLM.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butDeleteLM.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.butDeleteLM.FlatAppearance.BorderSize = 3
        Me.butDeleteLM.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.butDeleteLM.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.butDeleteLM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butDeleteLM.Location = New System.Drawing.Point(27, 514)
        Me.butDeleteLM.Name = "butDeleteLM"
        Me.butDeleteLM.Size = New System.Drawing.Size(67, 23)
        Me.butDeleteLM.TabIndex = 27
        Me.butDeleteLM.Text = "Delete"
        Me.butDeleteLM.UseVisualStyleBackColor = False
        '
        'PicSearchButton
        '
        Me.PicSearchButton.Image = CType(resources.GetObject("PicSearchButton.Image"), System.Drawing.Image)
        Me.PicSearchButton.Location = New System.Drawing.Point(233, 166)
        Me.PicSearchButton.Name = "PicSearchButton"
        Me.PicSearchButton.Size = New System.Drawing.Size(24, 20)
        Me.PicSearchButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicSearchButton.TabIndex = 28
        Me.PicSearchButton.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(142, 142)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(30, 13)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Find:"
        '
        'txtBoxFind
        '
        Me.txtBoxFind.Location = New System.Drawing.Point(178, 140)
        Me.txtBoxFind.Name = "txtBoxFind"
        Me.txtBoxFind.Size = New System.Drawing.Size(55, 20)
        Me.txtBoxFind.TabIndex = 30
        '
        'picNext
        '
        Me.picNext.Image = CType(resources.GetObject("picNext.Image"), System.Drawing.Image)
        Me.picNext.InitialImage = CType(resources.GetObject("picNext.InitialImage"), System.Drawing.Image)
        Me.picNext.Location = New System.Drawing.Point(233, 140)
        Me.picNext.Name = "picNext"
        Me.picNext.Size = New System.Drawing.Size(24, 20)
        Me.picNext.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picNext.TabIndex = 31
        Me.picNext.TabStop = False
        '
        'picLandMark
        '
        Me.picLandMark.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picLandMark.Location = New System.Drawing.Point(61, 12)
        Me.picLandMark.Name = "picLandMark"
        Me.picLandMark.Size = New System.Drawing.Size(168, 113)
        Me.picLandMark.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picLandMark.TabIndex = 32
        Me.picLandMark.TabStop = False
        Me.picLandMark.Visible = False
        '
        'UpDnHeight
        '
        Me.UpDnHeight.Location = New System.Drawing.Point(184, 234)
        Me.UpDnHeight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.UpDnHeight.Name = "UpDnHeight"
        Me.UpDnHeight.Size = New System.Drawing.Size(49, 20)
        Me.UpDnHeight.TabIndex = 34
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(36, 236)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(111, 13)
        Me.Label8.TabIndex = 33
        Me.Label8.Text = "Height Above Camera"
        '
        'frmLandMarkEdit
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(278, 556)
        Me.Controls.Add(Me.UpDnHeight)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.picNext)
        Me.Controls.Add(Me.txtBoxFind)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.PicSearchButton)
        Me.Controls.Add(Me.butDeleteLM)
        Me.Controls.Add(Me.UpDnLocY)
        Me.Controls.Add(Me.UpDnLocX)
        Me.Controls.Add(Me.TextBoxValid)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TextBoxRecognized)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.UpDnLM)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ValidityBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.picLandMark)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLandMarkEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Land Marks"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.UpDnLM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ValidityBox.ResumeLayout(False)
        Me.ValidityBox.PerformLayout()
        CType(Me.UpDnValidWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDnValidHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDnValidY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDnValidX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.UpDnLocX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDnLocY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicSearchButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picNext, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLandMark, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDnHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents UpDnLM As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ValidityBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxRecognized As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TextBoxValid As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents butClearStat As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents UpDnLocX As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDnValidWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDnValidHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDnValidY As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDnValidX As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDnLocY As System.Windows.Forms.NumericUpDown
    Friend WithEvents butDeleteLM As System.Windows.Forms.Button
    Friend WithEvents PicSearchButton As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents picNext As System.Windows.Forms.PictureBox
    Friend WithEvents picLandMark As System.Windows.Forms.PictureBox
    Friend WithEvents UpDnHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label

End Class
