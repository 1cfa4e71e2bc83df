<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGotAKinect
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
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend3 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGotAKinect))
        Me.timerWatchDog = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.timerUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.proX = New System.Windows.Forms.ProgressBar()
        Me.proZ = New System.Windows.Forms.ProgressBar()
        Me.proY = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ScanData2D = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.DelegateevntAPIBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.chkShowData = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkVoiceRecognition = New System.Windows.Forms.CheckBox()
        Me.picKinectColorStream = New System.Windows.Forms.PictureBox()
        Me.proSndDirection = New System.Windows.Forms.ProgressBar()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CStringItemBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.StatusStrip1.SuspendLayout()
        CType(Me.ScanData2D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DelegateevntAPIBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picKinectColorStream, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CStringItemBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'timerWatchDog
        '
        Me.timerWatchDog.Interval = 5000
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 541)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(541, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(122, 17)
        Me.ToolStripStatusLabel2.Text = "API: Not Connected."
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(122, 17)
        Me.ToolStripStatusLabel1.Text = "GotAKinnect"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(27, 17)
        Me.ToolStripStatusLabel3.Text = "----"
        '
        'timerUpdate
        '
        Me.timerUpdate.Enabled = True
        Me.timerUpdate.Interval = 500
        '
        'proX
        '
        Me.proX.Location = New System.Drawing.Point(50, 369)
        Me.proX.Maximum = 200
        Me.proX.Name = "proX"
        Me.proX.Size = New System.Drawing.Size(100, 23)
        Me.proX.TabIndex = 3
        '
        'proZ
        '
        Me.proZ.Location = New System.Drawing.Point(50, 427)
        Me.proZ.Maximum = 200
        Me.proZ.Name = "proZ"
        Me.proZ.Size = New System.Drawing.Size(100, 23)
        Me.proZ.TabIndex = 4
        '
        'proY
        '
        Me.proY.Location = New System.Drawing.Point(50, 398)
        Me.proY.Maximum = 200
        Me.proY.Name = "proY"
        Me.proY.Size = New System.Drawing.Size(100, 23)
        Me.proY.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 380)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "X"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(30, 408)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Y"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(30, 437)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = " Z"
        '
        'ScanData2D
        '
        ChartArea3.Name = "ChartArea2"
        Me.ScanData2D.ChartAreas.Add(ChartArea3)
        Me.ScanData2D.Cursor = System.Windows.Forms.Cursors.No
        Me.ScanData2D.DataSource = Me.CStringItemBindingSource
        Legend3.Name = "Legend1"
        Me.ScanData2D.Legends.Add(Legend3)
        Me.ScanData2D.Location = New System.Drawing.Point(29, 18)
        Me.ScanData2D.Name = "ScanData2D"
        Series3.ChartArea = "ChartArea2"
        Series3.IsXValueIndexed = True
        Series3.Legend = "Legend1"
        Series3.Name = "KinectRangeData"
        Series3.YValuesPerPoint = 2
        Me.ScanData2D.Series.Add(Series3)
        Me.ScanData2D.Size = New System.Drawing.Size(482, 305)
        Me.ScanData2D.SuppressExceptions = True
        Me.ScanData2D.TabIndex = 9
        Me.ScanData2D.Text = "Chart1"
        '
        'chkShowData
        '
        Me.chkShowData.AutoSize = True
        Me.chkShowData.Location = New System.Drawing.Point(308, 377)
        Me.chkShowData.Name = "chkShowData"
        Me.chkShowData.Size = New System.Drawing.Size(79, 17)
        Me.chkShowData.TabIndex = 10
        Me.chkShowData.Text = "Show Data"
        Me.chkShowData.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(58, 353)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Accelerometers"
        '
        'chkVoiceRecognition
        '
        Me.chkVoiceRecognition.AutoSize = True
        Me.chkVoiceRecognition.Checked = True
        Me.chkVoiceRecognition.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVoiceRecognition.Location = New System.Drawing.Point(308, 408)
        Me.chkVoiceRecognition.Name = "chkVoiceRecognition"
        Me.chkVoiceRecognition.Size = New System.Drawing.Size(149, 17)
        Me.chkVoiceRecognition.TabIndex = 12
        Me.chkVoiceRecognition.Text = "Enable Voice Recognition"
        Me.chkVoiceRecognition.UseVisualStyleBackColor = True
        '
        'picKinectColorStream
        '
        Me.picKinectColorStream.Location = New System.Drawing.Point(29, 18)
        Me.picKinectColorStream.Name = "picKinectColorStream"
        Me.picKinectColorStream.Size = New System.Drawing.Size(482, 305)
        Me.picKinectColorStream.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picKinectColorStream.TabIndex = 13
        Me.picKinectColorStream.TabStop = False
        '
        'proSndDirection
        '
        Me.proSndDirection.Location = New System.Drawing.Point(50, 497)
        Me.proSndDirection.Name = "proSndDirection"
        Me.proSndDirection.Size = New System.Drawing.Size(100, 23)
        Me.proSndDirection.TabIndex = 14
        Me.proSndDirection.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(58, 481)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(83, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Sound Direction"
        Me.Label5.Visible = False
        '
        'CStringItemBindingSource
        '
        Me.CStringItemBindingSource.DataSource = GetType(GotAKinect.CStringItem)
        '
        'frmGotAKinect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 563)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.proSndDirection)
        Me.Controls.Add(Me.chkVoiceRecognition)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkShowData)
        Me.Controls.Add(Me.ScanData2D)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.proY)
        Me.Controls.Add(Me.proZ)
        Me.Controls.Add(Me.proX)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.picKinectColorStream)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmGotAKinect"
        Me.Text = "GotAKinect"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.ScanData2D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DelegateevntAPIBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picKinectColorStream, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CStringItemBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents timerWatchDog As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents timerUpdate As System.Windows.Forms.Timer
    Friend WithEvents proX As System.Windows.Forms.ProgressBar
    Friend WithEvents proZ As System.Windows.Forms.ProgressBar
    Friend WithEvents proY As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ScanData2D As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents CStringItemBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents DelegateevntAPIBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents chkShowData As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents chkVoiceRecognition As System.Windows.Forms.CheckBox
    Friend WithEvents picKinectColorStream As System.Windows.Forms.PictureBox
    Friend WithEvents proSndDirection As System.Windows.Forms.ProgressBar
    Friend WithEvents Label5 As System.Windows.Forms.Label


End Class
