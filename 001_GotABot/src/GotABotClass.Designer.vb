Partial Class GotABotClass
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GotABotClass))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoadSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoadSettingsFileSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveSettingsFileSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNewLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVerboseLogFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuGridSize = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUnits = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMapUnits = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPlaceBot = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPlaceDestination = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewDebug = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewLM = New System.Windows.Forms.ToolStripMenuItem()
        Me.BotToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBotSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuER1Selected = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableBumperSwitches = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableEvolutionIRs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdjustIR_Threshold = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableRangerAveraging = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRoboRealmBotSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBotIP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBotPort = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPassword = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBotPose = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRangers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBotDiameter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCameraResolution = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCameraFOV = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCameraOffset = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMovementAccuracy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMaxTravel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBotAcceleration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVelocity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAngularVelocity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAngularAcceleration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnableRecognizerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableBotRCC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableLocalRCC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableLocalRR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableYRotation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableGotAGlyph = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableAVM = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRangeCalibration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowDebugGraphics = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSimulatedMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecognitionTime = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnableLocalizationWhileMoving = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLocalVideoDelay = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAllowRoboRealmToControlBot = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMute = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewsURL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWeatherURL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPCVoice = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLocalize = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSLAM = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDock = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDockConfigure = New System.Windows.Forms.ToolStripMenuItem()
        Me.KinectConfigureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.StatusStrip2 = New System.Windows.Forms.StatusStrip()
        Me.StatusDriving = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OpenFD = New System.Windows.Forms.OpenFileDialog()
        Me.toolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.updnOrientation = New System.Windows.Forms.NumericUpDown()
        Me.lblupdnOrientation = New System.Windows.Forms.Label()
        Me.MapContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPlaceBotContext = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPlaceDestinationContext = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLocalizeContext = New System.Windows.Forms.ToolStripMenuItem()
        Me.API_Thread = New System.ComponentModel.BackgroundWorker()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.picDestination = New System.Windows.Forms.PictureBox()
        Me.picBot = New System.Windows.Forms.PictureBox()
        Me.picPause = New System.Windows.Forms.PictureBox()
        Me.picStop = New System.Windows.Forms.PictureBox()
        Me.myMap = New System.Windows.Forms.PictureBox()
        Me.timerWatchDog = New System.Windows.Forms.Timer(Me.components)
        Me.timerGetVoiceCommand = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MapContextMenu.SuspendLayout()
        CType(Me.picDestination, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPause, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picStop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.myMap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.MenuStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem1, Me.mnuMap, Me.ViewToolStripMenuItem, Me.BotToolStripMenuItem1, Me.mnuTools, Me.HelpToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.ShowItemToolTips = True
        Me.MenuStrip1.Size = New System.Drawing.Size(901, 24)
        Me.MenuStrip1.TabIndex = 31
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem1
        '
        Me.FileToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLoadSettings, Me.mnuLoadSettingsFileSelect, Me.mnuSaveSettings, Me.mnuSaveSettingsFileSelect, Me.ToolStripSeparator1, Me.mnuNewLog, Me.mnuOpenLog, Me.mnuVerboseLogFile, Me.ToolStripSeparator10, Me.mnuExit})
        Me.FileToolStripMenuItem1.Name = "FileToolStripMenuItem1"
        Me.FileToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem1.Text = "&File"
        '
        'mnuLoadSettings
        '
        Me.mnuLoadSettings.Image = CType(resources.GetObject("mnuLoadSettings.Image"), System.Drawing.Image)
        Me.mnuLoadSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuLoadSettings.Name = "mnuLoadSettings"
        Me.mnuLoadSettings.ShortcutKeys = System.Windows.Forms.Keys.None
        Me.mnuLoadSettings.ShowShortcutKeys = False
        Me.mnuLoadSettings.Size = New System.Drawing.Size(175, 22)
        Me.mnuLoadSettings.Text = "Load Settings"
        '
        'mnuLoadSettingsFileSelect
        '
        Me.mnuLoadSettingsFileSelect.Name = "mnuLoadSettingsFileSelect"
        Me.mnuLoadSettingsFileSelect.Size = New System.Drawing.Size(175, 22)
        Me.mnuLoadSettingsFileSelect.Text = "Load Settings File..."
        '
        'mnuSaveSettings
        '
        Me.mnuSaveSettings.Name = "mnuSaveSettings"
        Me.mnuSaveSettings.Size = New System.Drawing.Size(175, 22)
        Me.mnuSaveSettings.Text = "Save Settings"
        '
        'mnuSaveSettingsFileSelect
        '
        Me.mnuSaveSettingsFileSelect.Name = "mnuSaveSettingsFileSelect"
        Me.mnuSaveSettingsFileSelect.Size = New System.Drawing.Size(175, 22)
        Me.mnuSaveSettingsFileSelect.Text = "Save Settings File..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(172, 6)
        '
        'mnuNewLog
        '
        Me.mnuNewLog.Name = "mnuNewLog"
        Me.mnuNewLog.Size = New System.Drawing.Size(175, 22)
        Me.mnuNewLog.Text = "New Log File"
        '
        'mnuOpenLog
        '
        Me.mnuOpenLog.Name = "mnuOpenLog"
        Me.mnuOpenLog.Size = New System.Drawing.Size(175, 22)
        Me.mnuOpenLog.Text = "Open Log File"
        '
        'mnuVerboseLogFile
        '
        Me.mnuVerboseLogFile.Name = "mnuVerboseLogFile"
        Me.mnuVerboseLogFile.Size = New System.Drawing.Size(175, 22)
        Me.mnuVerboseLogFile.Text = "Verbose Log File"
        Me.mnuVerboseLogFile.Visible = False
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(172, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(175, 22)
        Me.mnuExit.Text = "E&xit"
        '
        'mnuMap
        '
        Me.mnuMap.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.mnuEditMap, Me.ToolStripSeparator12, Me.SaveToolStripMenuItem, Me.ToolStripSeparator13, Me.toolStripSeparator3, Me.mnuGridSize, Me.mnuUnits, Me.ToolStripSeparator4, Me.mnuPlaceBot, Me.mnuPlaceDestination, Me.ToolStripSeparator2})
        Me.mnuMap.Name = "mnuMap"
        Me.mnuMap.Size = New System.Drawing.Size(43, 20)
        Me.mnuMap.Text = "Map"
        '
        'mnuOpen
        '
        Me.mnuOpen.Image = CType(resources.GetObject("mnuOpen.Image"), System.Drawing.Image)
        Me.mnuOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuOpen.Size = New System.Drawing.Size(173, 22)
        Me.mnuOpen.Text = "&Open Map"
        '
        'mnuEditMap
        '
        Me.mnuEditMap.Name = "mnuEditMap"
        Me.mnuEditMap.Size = New System.Drawing.Size(173, 22)
        Me.mnuEditMap.Text = "Edit Map"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(170, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.SaveToolStripMenuItem.Text = "&Save Map"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(170, 6)
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(170, 6)
        '
        'mnuGridSize
        '
        Me.mnuGridSize.Name = "mnuGridSize"
        Me.mnuGridSize.Size = New System.Drawing.Size(173, 22)
        Me.mnuGridSize.Text = "Grid Size"
        '
        'mnuUnits
        '
        Me.mnuUnits.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMapUnits})
        Me.mnuUnits.Name = "mnuUnits"
        Me.mnuUnits.Size = New System.Drawing.Size(173, 22)
        Me.mnuUnits.Text = "Grid Units"
        '
        'mnuMapUnits
        '
        Me.mnuMapUnits.Name = "mnuMapUnits"
        Me.mnuMapUnits.Size = New System.Drawing.Size(121, 23)
        Me.mnuMapUnits.Text = "inch"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(170, 6)
        '
        'mnuPlaceBot
        '
        Me.mnuPlaceBot.Name = "mnuPlaceBot"
        Me.mnuPlaceBot.Size = New System.Drawing.Size(173, 22)
        Me.mnuPlaceBot.Text = "Place Bot"
        '
        'mnuPlaceDestination
        '
        Me.mnuPlaceDestination.Name = "mnuPlaceDestination"
        Me.mnuPlaceDestination.Size = New System.Drawing.Size(173, 22)
        Me.mnuPlaceDestination.Text = "Place Destination"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(170, 6)
        Me.ToolStripSeparator2.Visible = False
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewDebug, Me.mnuViewLM})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ViewToolStripMenuItem.Text = "View"
        '
        'mnuViewDebug
        '
        Me.mnuViewDebug.Name = "mnuViewDebug"
        Me.mnuViewDebug.Size = New System.Drawing.Size(179, 22)
        Me.mnuViewDebug.Text = "View Debug Info"
        '
        'mnuViewLM
        '
        Me.mnuViewLM.Name = "mnuViewLM"
        Me.mnuViewLM.Size = New System.Drawing.Size(179, 22)
        Me.mnuViewLM.Text = "View Landmark Info"
        '
        'BotToolStripMenuItem1
        '
        Me.BotToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBotSelect, Me.ToolStripSeparator8, Me.mnuBotIP, Me.mnuBotPort, Me.mnuPassword, Me.ToolStripSeparator11, Me.mnuBotPose, Me.ToolStripSeparator16, Me.mnuRangers, Me.mnuBotDiameter, Me.mnuCameraResolution, Me.mnuCameraFOV, Me.mnuCameraOffset, Me.ToolStripSeparator9, Me.mnuMovementAccuracy, Me.ToolStripSeparator15, Me.mnuMaxTravel, Me.ToolStripSeparator14, Me.mnuBotAcceleration, Me.mnuVelocity, Me.mnuAngularVelocity, Me.mnuAngularAcceleration})
        Me.BotToolStripMenuItem1.Name = "BotToolStripMenuItem1"
        Me.BotToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
        Me.BotToolStripMenuItem1.Text = "Bot"
        '
        'mnuBotSelect
        '
        Me.mnuBotSelect.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuER1Selected, Me.mnuRoboRealmBotSelected})
        Me.mnuBotSelect.Name = "mnuBotSelect"
        Me.mnuBotSelect.Size = New System.Drawing.Size(185, 22)
        Me.mnuBotSelect.Text = "Bot Select"
        '
        'mnuER1Selected
        '
        Me.mnuER1Selected.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEnableBumperSwitches, Me.mnuEnableEvolutionIRs, Me.mnuEnableRangerAveraging})
        Me.mnuER1Selected.Name = "mnuER1Selected"
        Me.mnuER1Selected.Size = New System.Drawing.Size(156, 22)
        Me.mnuER1Selected.Text = "ER1"
        '
        'mnuEnableBumperSwitches
        '
        Me.mnuEnableBumperSwitches.Name = "mnuEnableBumperSwitches"
        Me.mnuEnableBumperSwitches.Size = New System.Drawing.Size(206, 22)
        Me.mnuEnableBumperSwitches.Text = "Enable Bumper Switches"
        '
        'mnuEnableEvolutionIRs
        '
        Me.mnuEnableEvolutionIRs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAdjustIR_Threshold})
        Me.mnuEnableEvolutionIRs.Name = "mnuEnableEvolutionIRs"
        Me.mnuEnableEvolutionIRs.Size = New System.Drawing.Size(206, 22)
        Me.mnuEnableEvolutionIRs.Text = "Enable Evolution IRs"
        '
        'mnuAdjustIR_Threshold
        '
        Me.mnuAdjustIR_Threshold.Name = "mnuAdjustIR_Threshold"
        Me.mnuAdjustIR_Threshold.Size = New System.Drawing.Size(177, 22)
        Me.mnuAdjustIR_Threshold.Text = "Adjust IR Threshold"
        '
        'mnuEnableRangerAveraging
        '
        Me.mnuEnableRangerAveraging.Name = "mnuEnableRangerAveraging"
        Me.mnuEnableRangerAveraging.Size = New System.Drawing.Size(206, 22)
        Me.mnuEnableRangerAveraging.Text = "Enable Ranger Averaging"
        Me.mnuEnableRangerAveraging.Visible = False
        '
        'mnuRoboRealmBotSelected
        '
        Me.mnuRoboRealmBotSelected.Name = "mnuRoboRealmBotSelected"
        Me.mnuRoboRealmBotSelected.Size = New System.Drawing.Size(156, 22)
        Me.mnuRoboRealmBotSelected.Text = "RoboRealm Bot"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(182, 6)
        '
        'mnuBotIP
        '
        Me.mnuBotIP.Name = "mnuBotIP"
        Me.mnuBotIP.Size = New System.Drawing.Size(185, 22)
        Me.mnuBotIP.Text = "Bot IP Address"
        '
        'mnuBotPort
        '
        Me.mnuBotPort.Name = "mnuBotPort"
        Me.mnuBotPort.Size = New System.Drawing.Size(185, 22)
        Me.mnuBotPort.Text = "Port"
        '
        'mnuPassword
        '
        Me.mnuPassword.Name = "mnuPassword"
        Me.mnuPassword.Size = New System.Drawing.Size(185, 22)
        Me.mnuPassword.Text = "Password"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(182, 6)
        '
        'mnuBotPose
        '
        Me.mnuBotPose.Name = "mnuBotPose"
        Me.mnuBotPose.Size = New System.Drawing.Size(185, 22)
        Me.mnuBotPose.Text = "Bot Pose"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(182, 6)
        '
        'mnuRangers
        '
        Me.mnuRangers.Name = "mnuRangers"
        Me.mnuRangers.Size = New System.Drawing.Size(185, 22)
        Me.mnuRangers.Text = "Range Finders"
        '
        'mnuBotDiameter
        '
        Me.mnuBotDiameter.Name = "mnuBotDiameter"
        Me.mnuBotDiameter.Size = New System.Drawing.Size(185, 22)
        Me.mnuBotDiameter.Text = "Bot Diameter"
        '
        'mnuCameraResolution
        '
        Me.mnuCameraResolution.Name = "mnuCameraResolution"
        Me.mnuCameraResolution.Size = New System.Drawing.Size(185, 22)
        Me.mnuCameraResolution.Text = "Camera Resolution"
        '
        'mnuCameraFOV
        '
        Me.mnuCameraFOV.Name = "mnuCameraFOV"
        Me.mnuCameraFOV.Size = New System.Drawing.Size(185, 22)
        Me.mnuCameraFOV.Text = "Camera FOV"
        '
        'mnuCameraOffset
        '
        Me.mnuCameraOffset.Name = "mnuCameraOffset"
        Me.mnuCameraOffset.Size = New System.Drawing.Size(185, 22)
        Me.mnuCameraOffset.Text = "Camera Offset"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(182, 6)
        '
        'mnuMovementAccuracy
        '
        Me.mnuMovementAccuracy.Name = "mnuMovementAccuracy"
        Me.mnuMovementAccuracy.Size = New System.Drawing.Size(185, 22)
        Me.mnuMovementAccuracy.Text = "Movement Accuracy"
        Me.mnuMovementAccuracy.Visible = False
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(182, 6)
        Me.ToolStripSeparator15.Visible = False
        '
        'mnuMaxTravel
        '
        Me.mnuMaxTravel.Name = "mnuMaxTravel"
        Me.mnuMaxTravel.Size = New System.Drawing.Size(185, 22)
        Me.mnuMaxTravel.Text = "Max Travel"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(182, 6)
        '
        'mnuBotAcceleration
        '
        Me.mnuBotAcceleration.Name = "mnuBotAcceleration"
        Me.mnuBotAcceleration.Size = New System.Drawing.Size(185, 22)
        Me.mnuBotAcceleration.Text = "Acceleration"
        '
        'mnuVelocity
        '
        Me.mnuVelocity.Name = "mnuVelocity"
        Me.mnuVelocity.Size = New System.Drawing.Size(185, 22)
        Me.mnuVelocity.Text = "Velocity"
        '
        'mnuAngularVelocity
        '
        Me.mnuAngularVelocity.Name = "mnuAngularVelocity"
        Me.mnuAngularVelocity.Size = New System.Drawing.Size(185, 22)
        Me.mnuAngularVelocity.Text = "Angular Velocity"
        '
        'mnuAngularAcceleration
        '
        Me.mnuAngularAcceleration.Name = "mnuAngularAcceleration"
        Me.mnuAngularAcceleration.Size = New System.Drawing.Size(185, 22)
        Me.mnuAngularAcceleration.Text = "Angular Acceleration"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnableRecognizerToolStripMenuItem, Me.mnuToolsOptions, Me.mnuLocalize, Me.mnuSLAM, Me.mnuDock, Me.KinectConfigureToolStripMenuItem})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(48, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'EnableRecognizerToolStripMenuItem
        '
        Me.EnableRecognizerToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEnableBotRCC, Me.mnuEnableLocalRCC, Me.mnuEnableLocalRR, Me.mnuEnableGotAGlyph, Me.mnuEnableAVM})
        Me.EnableRecognizerToolStripMenuItem.Name = "EnableRecognizerToolStripMenuItem"
        Me.EnableRecognizerToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.EnableRecognizerToolStripMenuItem.Text = "Enable Recognizer"
        '
        'mnuEnableBotRCC
        '
        Me.mnuEnableBotRCC.Name = "mnuEnableBotRCC"
        Me.mnuEnableBotRCC.Size = New System.Drawing.Size(204, 22)
        Me.mnuEnableBotRCC.Text = "Enable Bot RCC"
        '
        'mnuEnableLocalRCC
        '
        Me.mnuEnableLocalRCC.Name = "mnuEnableLocalRCC"
        Me.mnuEnableLocalRCC.Size = New System.Drawing.Size(204, 22)
        Me.mnuEnableLocalRCC.Text = "Enable Local RCC"
        '
        'mnuEnableLocalRR
        '
        Me.mnuEnableLocalRR.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEnableYRotation})
        Me.mnuEnableLocalRR.Name = "mnuEnableLocalRR"
        Me.mnuEnableLocalRR.Size = New System.Drawing.Size(204, 22)
        Me.mnuEnableLocalRR.Text = "Enable Local RoboRealm"
        '
        'mnuEnableYRotation
        '
        Me.mnuEnableYRotation.Name = "mnuEnableYRotation"
        Me.mnuEnableYRotation.Size = New System.Drawing.Size(167, 22)
        Me.mnuEnableYRotation.Text = "Enable Y Rotation"
        '
        'mnuEnableGotAGlyph
        '
        Me.mnuEnableGotAGlyph.Name = "mnuEnableGotAGlyph"
        Me.mnuEnableGotAGlyph.Size = New System.Drawing.Size(204, 22)
        Me.mnuEnableGotAGlyph.Text = "Enable GotAGlyph"
        '
        'mnuEnableAVM
        '
        Me.mnuEnableAVM.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRangeCalibration})
        Me.mnuEnableAVM.Name = "mnuEnableAVM"
        Me.mnuEnableAVM.Size = New System.Drawing.Size(204, 22)
        Me.mnuEnableAVM.Text = "Enable AVM"
        '
        'mnuRangeCalibration
        '
        Me.mnuRangeCalibration.Name = "mnuRangeCalibration"
        Me.mnuRangeCalibration.Size = New System.Drawing.Size(168, 22)
        Me.mnuRangeCalibration.Text = "Range Calibration"
        '
        'mnuToolsOptions
        '
        Me.mnuToolsOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShowDebugGraphics, Me.mnuSimulatedMovement, Me.mnuRecognitionTime, Me.mnuEnableLocalizationWhileMoving, Me.mnuLocalVideoDelay, Me.mnuAllowRoboRealmToControlBot, Me.mnuMute, Me.mnuNewsURL, Me.mnuWeatherURL, Me.mnuPCVoice})
        Me.mnuToolsOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuToolsOptions.Name = "mnuToolsOptions"
        Me.mnuToolsOptions.Size = New System.Drawing.Size(170, 22)
        Me.mnuToolsOptions.Text = "&Options"
        '
        'mnuShowDebugGraphics
        '
        Me.mnuShowDebugGraphics.Name = "mnuShowDebugGraphics"
        Me.mnuShowDebugGraphics.Size = New System.Drawing.Size(252, 22)
        Me.mnuShowDebugGraphics.Text = "Show Debug Graphics"
        '
        'mnuSimulatedMovement
        '
        Me.mnuSimulatedMovement.Name = "mnuSimulatedMovement"
        Me.mnuSimulatedMovement.Size = New System.Drawing.Size(252, 22)
        Me.mnuSimulatedMovement.Text = "Simulated Movement"
        '
        'mnuRecognitionTime
        '
        Me.mnuRecognitionTime.AutoToolTip = True
        Me.mnuRecognitionTime.Name = "mnuRecognitionTime"
        Me.mnuRecognitionTime.Size = New System.Drawing.Size(252, 22)
        Me.mnuRecognitionTime.Text = "Visual Localization Time"
        Me.mnuRecognitionTime.ToolTipText = "Sets maximum time for visual localization"
        '
        'mnuEnableLocalizationWhileMoving
        '
        Me.mnuEnableLocalizationWhileMoving.Name = "mnuEnableLocalizationWhileMoving"
        Me.mnuEnableLocalizationWhileMoving.Size = New System.Drawing.Size(252, 22)
        Me.mnuEnableLocalizationWhileMoving.Text = "Enable Localization While Moving"
        '
        'mnuLocalVideoDelay
        '
        Me.mnuLocalVideoDelay.Name = "mnuLocalVideoDelay"
        Me.mnuLocalVideoDelay.Size = New System.Drawing.Size(252, 22)
        Me.mnuLocalVideoDelay.Text = "Local Video Delay"
        Me.mnuLocalVideoDelay.Visible = False
        '
        'mnuAllowRoboRealmToControlBot
        '
        Me.mnuAllowRoboRealmToControlBot.Name = "mnuAllowRoboRealmToControlBot"
        Me.mnuAllowRoboRealmToControlBot.Size = New System.Drawing.Size(252, 22)
        Me.mnuAllowRoboRealmToControlBot.Text = "Allow RoboRealm To Control Bot"
        '
        'mnuMute
        '
        Me.mnuMute.Name = "mnuMute"
        Me.mnuMute.Size = New System.Drawing.Size(252, 22)
        Me.mnuMute.Text = "Mute"
        '
        'mnuNewsURL
        '
        Me.mnuNewsURL.Name = "mnuNewsURL"
        Me.mnuNewsURL.Size = New System.Drawing.Size(252, 22)
        Me.mnuNewsURL.Text = "News URL"
        '
        'mnuWeatherURL
        '
        Me.mnuWeatherURL.Name = "mnuWeatherURL"
        Me.mnuWeatherURL.Size = New System.Drawing.Size(252, 22)
        Me.mnuWeatherURL.Text = "Weather URL"
        '
        'mnuPCVoice
        '
        Me.mnuPCVoice.AutoToolTip = True
        Me.mnuPCVoice.Name = "mnuPCVoice"
        Me.mnuPCVoice.Size = New System.Drawing.Size(252, 22)
        Me.mnuPCVoice.Text = "PC Voice"
        Me.mnuPCVoice.ToolTipText = "Speak directly from the PC, rather than through the robot hardware."
        '
        'mnuLocalize
        '
        Me.mnuLocalize.Name = "mnuLocalize"
        Me.mnuLocalize.Size = New System.Drawing.Size(170, 22)
        Me.mnuLocalize.Text = "Localize"
        '
        'mnuSLAM
        '
        Me.mnuSLAM.Name = "mnuSLAM"
        Me.mnuSLAM.Size = New System.Drawing.Size(170, 22)
        Me.mnuSLAM.Text = "SLAM"
        '
        'mnuDock
        '
        Me.mnuDock.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDockConfigure})
        Me.mnuDock.Name = "mnuDock"
        Me.mnuDock.Size = New System.Drawing.Size(170, 22)
        Me.mnuDock.Text = "Dock"
        '
        'mnuDockConfigure
        '
        Me.mnuDockConfigure.Name = "mnuDockConfigure"
        Me.mnuDockConfigure.Size = New System.Drawing.Size(127, 22)
        Me.mnuDockConfigure.Text = "Configure"
        '
        'KinectConfigureToolStripMenuItem
        '
        Me.KinectConfigureToolStripMenuItem.Name = "KinectConfigureToolStripMenuItem"
        Me.KinectConfigureToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.KinectConfigureToolStripMenuItem.Text = "Kinect Configure"
        '
        'HelpToolStripMenuItem1
        '
        Me.HelpToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpContents, Me.toolStripSeparator5, Me.mnuAbout})
        Me.HelpToolStripMenuItem1.Name = "HelpToolStripMenuItem1"
        Me.HelpToolStripMenuItem1.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem1.Text = "&Help"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuHelpContents.Name = "mnuHelpContents"
        Me.mnuHelpContents.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpContents.Text = "&Contents"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(119, 6)
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(122, 22)
        Me.mnuAbout.Text = "&About..."
        '
        'StatusStrip2
        '
        Me.StatusStrip2.AllowMerge = False
        Me.StatusStrip2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StatusStrip2.AutoSize = False
        Me.StatusStrip2.BackColor = System.Drawing.Color.LightGray
        Me.StatusStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.StatusStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusDriving})
        Me.StatusStrip2.Location = New System.Drawing.Point(0, 631)
        Me.StatusStrip2.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.StatusStrip2.Name = "StatusStrip2"
        Me.StatusStrip2.ShowItemToolTips = True
        Me.StatusStrip2.Size = New System.Drawing.Size(901, 22)
        Me.StatusStrip2.TabIndex = 36
        Me.StatusStrip2.Text = "StatusStrip2"
        '
        'StatusDriving
        '
        Me.StatusDriving.AutoToolTip = True
        Me.StatusDriving.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.StatusDriving.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StatusDriving.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusDriving.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.StatusDriving.Margin = New System.Windows.Forms.Padding(0, 3, 5, 2)
        Me.StatusDriving.Name = "StatusDriving"
        Me.StatusDriving.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.StatusDriving.Size = New System.Drawing.Size(881, 17)
        Me.StatusDriving.Spring = True
        Me.StatusDriving.Text = "STATUS:"
        Me.StatusDriving.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusDriving.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.StatusDriving.ToolTipText = "GotABot Status"
        '
        'OpenFD
        '
        Me.OpenFD.FileName = "OpenFileDialog1"
        '
        'toolStripSeparator6
        '
        Me.toolStripSeparator6.Name = "toolStripSeparator6"
        Me.toolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'toolStripSeparator7
        '
        Me.toolStripSeparator7.Name = "toolStripSeparator7"
        Me.toolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripButton, Me.SaveToolStripButton, Me.toolStripSeparator6, Me.toolStripSeparator7, Me.HelpToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(901, 25)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 32
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OpenToolStripButton.Text = "&Open"
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveToolStripButton.Text = "&Save"
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.HelpToolStripButton.Text = "He&lp"
        '
        'updnOrientation
        '
        Me.updnOrientation.BackColor = System.Drawing.Color.LightYellow
        Me.updnOrientation.CausesValidation = False
        Me.updnOrientation.InterceptArrowKeys = False
        Me.updnOrientation.Location = New System.Drawing.Point(234, 28)
        Me.updnOrientation.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.updnOrientation.Maximum = New Decimal(New Integer() {361, 0, 0, 0})
        Me.updnOrientation.Minimum = New Decimal(New Integer() {5, 0, 0, -2147483648})
        Me.updnOrientation.Name = "updnOrientation"
        Me.updnOrientation.Size = New System.Drawing.Size(48, 21)
        Me.updnOrientation.TabIndex = 64
        '
        'lblupdnOrientation
        '
        Me.lblupdnOrientation.AutoSize = True
        Me.lblupdnOrientation.BackColor = System.Drawing.Color.Green
        Me.lblupdnOrientation.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblupdnOrientation.ForeColor = System.Drawing.Color.Yellow
        Me.lblupdnOrientation.Location = New System.Drawing.Point(148, 30)
        Me.lblupdnOrientation.Name = "lblupdnOrientation"
        Me.lblupdnOrientation.Size = New System.Drawing.Size(89, 17)
        Me.lblupdnOrientation.TabIndex = 66
        Me.lblupdnOrientation.Text = "Orientation"
        '
        'MapContextMenu
        '
        Me.MapContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPlaceBotContext, Me.mnuPlaceDestinationContext, Me.mnuLocalizeContext})
        Me.MapContextMenu.Name = "MapContextMenu"
        Me.MapContextMenu.Size = New System.Drawing.Size(166, 70)
        '
        'mnuPlaceBotContext
        '
        Me.mnuPlaceBotContext.Name = "mnuPlaceBotContext"
        Me.mnuPlaceBotContext.Size = New System.Drawing.Size(165, 22)
        Me.mnuPlaceBotContext.Text = "Place Bot"
        '
        'mnuPlaceDestinationContext
        '
        Me.mnuPlaceDestinationContext.Name = "mnuPlaceDestinationContext"
        Me.mnuPlaceDestinationContext.Size = New System.Drawing.Size(165, 22)
        Me.mnuPlaceDestinationContext.Text = "Place Destination"
        '
        'mnuLocalizeContext
        '
        Me.mnuLocalizeContext.Name = "mnuLocalizeContext"
        Me.mnuLocalizeContext.Size = New System.Drawing.Size(165, 22)
        Me.mnuLocalizeContext.Text = "Localize"
        '
        'picDestination
        '
        Me.picDestination.BackColor = System.Drawing.Color.LightSteelBlue
        Me.picDestination.Image = CType(resources.GetObject("picDestination.Image"), System.Drawing.Image)
        Me.picDestination.Location = New System.Drawing.Point(295, 24)
        Me.picDestination.Margin = New System.Windows.Forms.Padding(0)
        Me.picDestination.Name = "picDestination"
        Me.picDestination.Size = New System.Drawing.Size(24, 23)
        Me.picDestination.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picDestination.TabIndex = 67
        Me.picDestination.TabStop = False
        Me.picDestination.Tag = "Set Destination"
        '
        'picBot
        '
        Me.picBot.BackColor = System.Drawing.Color.LightSteelBlue
        Me.picBot.Image = CType(resources.GetObject("picBot.Image"), System.Drawing.Image)
        Me.picBot.Location = New System.Drawing.Point(109, 24)
        Me.picBot.Margin = New System.Windows.Forms.Padding(0)
        Me.picBot.Name = "picBot"
        Me.picBot.Size = New System.Drawing.Size(24, 23)
        Me.picBot.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picBot.TabIndex = 68
        Me.picBot.TabStop = False
        '
        'picPause
        '
        Me.picPause.BackColor = System.Drawing.Color.LightSteelBlue
        Me.picPause.Image = CType(resources.GetObject("picPause.Image"), System.Drawing.Image)
        Me.picPause.InitialImage = CType(resources.GetObject("picPause.InitialImage"), System.Drawing.Image)
        Me.picPause.Location = New System.Drawing.Point(334, 24)
        Me.picPause.Margin = New System.Windows.Forms.Padding(0)
        Me.picPause.Name = "picPause"
        Me.picPause.Size = New System.Drawing.Size(26, 23)
        Me.picPause.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPause.TabIndex = 69
        Me.picPause.TabStop = False
        '
        'picStop
        '
        Me.picStop.BackColor = System.Drawing.Color.LightSteelBlue
        Me.picStop.Image = CType(resources.GetObject("picStop.Image"), System.Drawing.Image)
        Me.picStop.InitialImage = CType(resources.GetObject("picStop.InitialImage"), System.Drawing.Image)
        Me.picStop.Location = New System.Drawing.Point(375, 24)
        Me.picStop.Margin = New System.Windows.Forms.Padding(0)
        Me.picStop.Name = "picStop"
        Me.picStop.Size = New System.Drawing.Size(26, 23)
        Me.picStop.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picStop.TabIndex = 52
        Me.picStop.TabStop = False
        '
        'myMap
        '
        Me.myMap.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.myMap.Cursor = System.Windows.Forms.Cursors.Hand
        Me.myMap.Image = CType(resources.GetObject("myMap.Image"), System.Drawing.Image)
        Me.myMap.InitialImage = CType(resources.GetObject("myMap.InitialImage"), System.Drawing.Image)
        Me.myMap.Location = New System.Drawing.Point(32, 64)
        Me.myMap.Name = "myMap"
        Me.myMap.Size = New System.Drawing.Size(400, 400)
        Me.myMap.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.myMap.TabIndex = 0
        Me.myMap.TabStop = False
        '
        'timerWatchDog
        '
        Me.timerWatchDog.Interval = 60000
        '
        'timerGetVoiceCommand
        '
        Me.timerGetVoiceCommand.Enabled = True
        Me.timerGetVoiceCommand.Interval = 1000
        '
        'GotABotClass
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(901, 653)
        Me.Controls.Add(Me.StatusStrip2)
        Me.Controls.Add(Me.picDestination)
        Me.Controls.Add(Me.picBot)
        Me.Controls.Add(Me.picPause)
        Me.Controls.Add(Me.picStop)
        Me.Controls.Add(Me.updnOrientation)
        Me.Controls.Add(Me.lblupdnOrientation)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.myMap)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(2000, 2000)
        Me.Name = "GotABotClass"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "GotABot"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip2.ResumeLayout(False)
        Me.StatusStrip2.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.updnOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MapContextMenu.ResumeLayout(False)
        CType(Me.picDestination, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPause, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picStop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.myMap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
