Partial Class GotABotClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuPlaceDestination As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMaxTravel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCameraOffset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewLM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picDestination As System.Windows.Forms.PictureBox
    Friend WithEvents picBot As System.Windows.Forms.PictureBox
    Friend WithEvents mnuPassword As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBotPort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents API_Thread As System.ComponentModel.BackgroundWorker
    Friend WithEvents mnuCameraFOV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuBotAcceleration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVelocity As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAngularVelocity As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMovementAccuracy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuVerboseLogFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAngularAcceleration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBotSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuER1Selected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRoboRealmBotSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuLoadSettingsFileSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveSettingsFileSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents picPause As System.Windows.Forms.PictureBox
    Friend WithEvents mnuEnableBumperSwitches As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRangers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableRangerAveraging As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCameraResolution As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableEvolutionIRs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAdjustIR_Threshold As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents timerWatchDog As System.Windows.Forms.Timer
    Friend WithEvents timerGetVoiceCommand As System.Windows.Forms.Timer
    Public WithEvents updnOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents myMap As System.Windows.Forms.PictureBox
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableRecognizerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableBotRCC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableLocalRCC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableLocalRR As System.Windows.Forms.ToolStripMenuItem

End Class
