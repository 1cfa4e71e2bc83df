<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSlam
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSlam))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenSLAMMap = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveSLAMMap = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExitSLAM = New System.Windows.Forms.ToolStripMenuItem
        Me.MapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMapRaw = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMapThreshold = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMapSmooth = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMapEdge = New System.Windows.Forms.ToolStripMenuItem
        Me.butOK = New System.Windows.Forms.Button
        Me.butMakeMap = New System.Windows.Forms.Button
        Me.radioWaitForScan = New System.Windows.Forms.RadioButton
        Me.updnTime = New System.Windows.Forms.NumericUpDown
        Me.lblWaitTime = New System.Windows.Forms.Label
        Me.radioNoDelay = New System.Windows.Forms.RadioButton
        Me.OpenFD = New System.Windows.Forms.OpenFileDialog
        Me.chkShowBuffer = New System.Windows.Forms.CheckBox
        Me.MenuStrip1.SuspendLayout()
        CType(Me.updnTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.MenuStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem1, Me.MapToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(238, 24)
        Me.MenuStrip1.TabIndex = 32
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem1
        '
        Me.FileToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenSLAMMap, Me.mnuSaveSLAMMap, Me.mnuExitSLAM})
        Me.FileToolStripMenuItem1.Name = "FileToolStripMenuItem1"
        Me.FileToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem1.Text = "&File"
        '
        'mnuOpenSLAMMap
        '
        Me.mnuOpenSLAMMap.Name = "mnuOpenSLAMMap"
        Me.mnuOpenSLAMMap.Size = New System.Drawing.Size(173, 22)
        Me.mnuOpenSLAMMap.Text = "Open SLAM Map..."
        '
        'mnuSaveSLAMMap
        '
        Me.mnuSaveSLAMMap.Name = "mnuSaveSLAMMap"
        Me.mnuSaveSLAMMap.Size = New System.Drawing.Size(173, 22)
        Me.mnuSaveSLAMMap.Text = "Save SLAM Map ..."
        '
        'mnuExitSLAM
        '
        Me.mnuExitSLAM.Name = "mnuExitSLAM"
        Me.mnuExitSLAM.Size = New System.Drawing.Size(173, 22)
        Me.mnuExitSLAM.Text = "Exit"
        '
        'MapToolStripMenuItem
        '
        Me.MapToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMapRaw, Me.mnuMapThreshold, Me.mnuMapSmooth, Me.mnuMapEdge})
        Me.MapToolStripMenuItem.Name = "MapToolStripMenuItem"
        Me.MapToolStripMenuItem.Size = New System.Drawing.Size(83, 20)
        Me.MapToolStripMenuItem.Text = "&Map Option"
        '
        'mnuMapRaw
        '
        Me.mnuMapRaw.Checked = True
        Me.mnuMapRaw.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuMapRaw.Name = "mnuMapRaw"
        Me.mnuMapRaw.Size = New System.Drawing.Size(127, 22)
        Me.mnuMapRaw.Text = "Raw Data"
        '
        'mnuMapThreshold
        '
        Me.mnuMapThreshold.Name = "mnuMapThreshold"
        Me.mnuMapThreshold.Size = New System.Drawing.Size(127, 22)
        Me.mnuMapThreshold.Text = "Threshold"
        '
        'mnuMapSmooth
        '
        Me.mnuMapSmooth.Name = "mnuMapSmooth"
        Me.mnuMapSmooth.Size = New System.Drawing.Size(127, 22)
        Me.mnuMapSmooth.Text = "Smooth"
        '
        'mnuMapEdge
        '
        Me.mnuMapEdge.Name = "mnuMapEdge"
        Me.mnuMapEdge.Size = New System.Drawing.Size(127, 22)
        Me.mnuMapEdge.Text = "Edge"
        '
        'butOK
        '
        Me.butOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOK.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.butOK.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.butOK.FlatAppearance.BorderSize = 3
        Me.butOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
        Me.butOK.Location = New System.Drawing.Point(135, 125)
        Me.butOK.Name = "butOK"
        Me.butOK.Size = New System.Drawing.Size(67, 23)
        Me.butOK.TabIndex = 84
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = False
        '
        'butMakeMap
        '
        Me.butMakeMap.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butMakeMap.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.butMakeMap.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.butMakeMap.FlatAppearance.BorderSize = 3
        Me.butMakeMap.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
        Me.butMakeMap.Location = New System.Drawing.Point(62, 125)
        Me.butMakeMap.Name = "butMakeMap"
        Me.butMakeMap.Size = New System.Drawing.Size(67, 23)
        Me.butMakeMap.TabIndex = 85
        Me.butMakeMap.Text = "Make Map"
        Me.butMakeMap.UseVisualStyleBackColor = False
        '
        'radioWaitForScan
        '
        Me.radioWaitForScan.AutoSize = True
        Me.radioWaitForScan.Location = New System.Drawing.Point(13, 45)
        Me.radioWaitForScan.Name = "radioWaitForScan"
        Me.radioWaitForScan.Size = New System.Drawing.Size(93, 17)
        Me.radioWaitForScan.TabIndex = 86
        Me.radioWaitForScan.Text = "Wait For Scan"
        Me.radioWaitForScan.UseVisualStyleBackColor = True
        '
        'updnTime
        '
        Me.updnTime.Location = New System.Drawing.Point(105, 42)
        Me.updnTime.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.updnTime.Name = "updnTime"
        Me.updnTime.Size = New System.Drawing.Size(42, 20)
        Me.updnTime.TabIndex = 87
        Me.updnTime.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'lblWaitTime
        '
        Me.lblWaitTime.AutoSize = True
        Me.lblWaitTime.Location = New System.Drawing.Point(153, 44)
        Me.lblWaitTime.Name = "lblWaitTime"
        Me.lblWaitTime.Size = New System.Drawing.Size(49, 13)
        Me.lblWaitTime.TabIndex = 89
        Me.lblWaitTime.Text = "Seconds"
        '
        'radioNoDelay
        '
        Me.radioNoDelay.AutoSize = True
        Me.radioNoDelay.Checked = True
        Me.radioNoDelay.Location = New System.Drawing.Point(13, 68)
        Me.radioNoDelay.Name = "radioNoDelay"
        Me.radioNoDelay.Size = New System.Drawing.Size(69, 17)
        Me.radioNoDelay.TabIndex = 90
        Me.radioNoDelay.TabStop = True
        Me.radioNoDelay.Text = "No Delay"
        Me.radioNoDelay.UseVisualStyleBackColor = True
        Me.radioNoDelay.Visible = False
        '
        'OpenFD
        '
        Me.OpenFD.FileName = "OpenFileDialog1"
        '
        'chkShowBuffer
        '
        Me.chkShowBuffer.AutoSize = True
        Me.chkShowBuffer.Location = New System.Drawing.Point(13, 163)
        Me.chkShowBuffer.Name = "chkShowBuffer"
        Me.chkShowBuffer.Size = New System.Drawing.Size(118, 17)
        Me.chkShowBuffer.TabIndex = 91
        Me.chkShowBuffer.Text = "Show Buffer Space"
        Me.chkShowBuffer.UseVisualStyleBackColor = True
        '
        'frmSlam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(238, 182)
        Me.Controls.Add(Me.chkShowBuffer)
        Me.Controls.Add(Me.radioNoDelay)
        Me.Controls.Add(Me.lblWaitTime)
        Me.Controls.Add(Me.updnTime)
        Me.Controls.Add(Me.radioWaitForScan)
        Me.Controls.Add(Me.butMakeMap)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSlam"
        Me.ShowIcon = False
        Me.Text = "SLAM"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.updnTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMapRaw As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenSLAMMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveSLAMMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExitSLAM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMapThreshold As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMapSmooth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents butOK As System.Windows.Forms.Button
    Friend WithEvents butMakeMap As System.Windows.Forms.Button
    Friend WithEvents mnuMapEdge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents radioWaitForScan As System.Windows.Forms.RadioButton
    Friend WithEvents updnTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblWaitTime As System.Windows.Forms.Label
    Friend WithEvents radioNoDelay As System.Windows.Forms.RadioButton
    Friend WithEvents OpenFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkShowBuffer As System.Windows.Forms.CheckBox
End Class
