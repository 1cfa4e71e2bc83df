' Handles the main form's Map, View, Tools and Bot menus. Each handler opens a companion form,
' prompts for a value with InputBox, or flips a check mark and copies it into a matching
' class-level flag. Nearly every handler then sets boolSettingsChanged and calls subRedraw with
' the current tbpBotPose, so the map shows the new state. Settings tied to the map grid or the
' bot's size (map image, grid size, units, diameter) also call subConvertMapToArray to rebuild the
' navigation array. subOpenMap sizes Map_SizeX, Map_SizeY, byteNavigationMap and intPathArray from
' the loaded image, so it must run before anything that relies on them.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.Net.Sockets



Partial Public Class GotABotClass
    Inherits System.Windows.Forms.Form
#Region " Map, View, Tools and Bot menu handlers "

    ''' <summary>
    ''' Loads an image file as the map, resizes the picture box and the form to fit it at the
    ''' current zoom, and sizes the grid arrays to the image's pixel size. It rebuilds the
    ''' navigation map unless SLAM mode is on. Example: a 400x300 image at sngZoom 2 gives myMap
    ''' 800x600 and a form of 880x750.
    ''' </summary>
    Sub subOpenMap(ByVal strFileName As String)
        On Error Resume Next
        Dim imgNew As Image = Image.FromFile(strFileName)
        ' A missing file, or one that is not an image, leaves the map shown as it was.
        If imgNew Is Nothing Then Exit Sub
        ' Both old images are disposed only after the new one has loaded, so a failed load never
        ' leaves a disposed image attached to the form.
        imgMap.Dispose()
        bmpMap.Dispose()

        imgMap = imgNew
        ' Width and height are Integer properties, so the zoomed size is rounded here.
        myMap.Height = (imgMap.Height * sngZoom)
        myMap.Width = (imgMap.Width * sngZoom)
        Map_SizeX = imgMap.Width
        Map_SizeY = imgMap.Height
        Me.Width = myMap.Width + 80
        Me.Height = myMap.Height + 150
        ' The zoom is recomputed from the height the control actually got, so later map-to-screen
        ' conversions match what is shown. Example: 301 * 1.5 = 451.5, which rounds to 452, so
        ' sngZoom becomes 452 / 301, about 1.5017.
        sngZoom = myMap.Height / Map_SizeY
        ' In VB, ReDim sets upper bounds, so indices 0 through Map_SizeX and 0 through Map_SizeY
        ' are valid. Any earlier contents of both arrays are discarded.
        ReDim byteNavigationMap(Map_SizeX, Map_SizeY)
        ReDim intPathArray(Map_SizeX, Map_SizeY)
        GC.Collect()
        myMap.Image = imgMap
        ' bmpMap is a separate bitmap drawn from a second read of the file at exactly Map_SizeX by
        ' Map_SizeY. The Using block disposes the temporary image as soon as the copy is made.
        Using imgFile As Image = Image.FromFile(strFileName)
            bmpMap = New Bitmap(imgFile, Map_SizeX, Map_SizeY)
        End Using
        Me.Refresh()
        ' In SLAM mode the navigation array is not rebuilt from the image file here.
        If boolSlam = False Then
            subConvertMapToArray()
        End If
        subRedraw(tbpBotPose)
        ' DoEvents lets pending paint messages run, so the new map appears before the handler
        ' returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Asks for the size of one grid square. Empty or non-numeric input keeps the old value, and
    ''' zero or a negative number becomes 1. Example: "0.5" is kept, while "-2" becomes 1. The
    ''' caption, the navigation array and the redraw are refreshed even when the dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub mnuGridSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGridSize.MouseUp
        On Error Resume Next
        Dim strInput As String
        strInput = InputBox("How big is each grid square ? ", "Grid Size", Str(sngGridSize))
        If strInput <> "" And IsNumeric(strInput) = True Then
            sngGridSize = Convert.ToSingle(strInput)
            If sngGridSize <= 0 Then sngGridSize = 1
        End If
        ' The current value is shown in the menu caption, so the menu always shows the setting in
        ' effect.
        mnuGridSize.Text = "Grid Size            (" & sngGridSize & ")"
        boolSettingsChanged = True
        subConvertMapToArray()
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()


    End Sub

    ''' <summary>
    ''' The units box is handled by three events. On LostFocus the typed text becomes strUnits and
    ''' the navigation array is rebuilt. The SelectedIndexChanged and MouseUp handlers below only
    ''' update the caption and redraw.
    ''' </summary>
    Private Sub mnuMapUnits_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapUnits.LostFocus
        On Error Resume Next
        strUnits = mnuMapUnits.Text
        mnuUnits.Text = "Grid Units           (" & strUnits & ")"
        boolSettingsChanged = True
        subConvertMapToArray()
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Picking a unit from the list updates strUnits and the caption without rebuilding the
    ''' navigation array.
    ''' </summary>
    Private Sub mnuMapUnits_Click2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapUnits.SelectedIndexChanged
        On Error Resume Next
        strUnits = mnuMapUnits.Text
        mnuUnits.Text = "Grid Units           (" & strUnits & ")"
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' This handler has no On Error Resume Next, so an error raised inside subRedraw here is not
    ''' suppressed.
    ''' </summary>
    Private Sub mnuMapUnits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapUnits.MouseUp
        strUnits = mnuMapUnits.Text
        mnuUnits.Text = "Grid Units           (" & strUnits & ")"
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    ''' <summary>
    ''' Toggles the extra debug graphics drawn by subRedraw and keeps the menu check mark in step
    ''' with the flag.
    ''' </summary>
    Private Sub mnuShowMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowDebugGraphics.MouseUp
        boolShowMore = Not boolShowMore
        mnuShowDebugGraphics.Checked = boolShowMore
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    ''' <summary>
    ''' The place-bot and place-destination check marks are kept mutually exclusive. Checking one
    ''' clears the other, and unchecking leaves both cleared.
    ''' </summary>
    Private Sub mnuPlaceBot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPlaceBot.MouseUp
        If mnuPlaceBot.Checked = False Then
            mnuPlaceBot.Checked = True
            mnuPlaceDestination.Checked = False
        Else
            mnuPlaceBot.Checked = False
            mnuPlaceDestination.Checked = False
        End If
        subRedraw(tbpBotPose)
    End Sub

    ''' <summary>
    ''' Entering destination mode also clears boolPause.
    ''' </summary>
    Private Sub mnuPlaceDestination_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPlaceDestination.MouseUp
        If mnuPlaceDestination.Checked = False Then
            mnuPlaceDestination.Checked = True
            mnuPlaceBot.Checked = False
            ' Clearing the pause here means a destination placed next is not held back by an
            ' earlier pause.
            boolPause = False
        Else
            mnuPlaceDestination.Checked = False
            mnuPlaceBot.Checked = False
        End If
        subRedraw(tbpBotPose)

    End Sub

    ''' <summary>
    ''' Only shows the debug form. boolViewDebug is set to True here and never cleared in this
    ''' handler.
    ''' </summary>
    Private Sub mnuViewDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewDebug.MouseUp
        boolViewDebug = True
        frmDebug.Visible = boolViewDebug
        frmDebug.Focus()
    End Sub

    Private Sub mnuViewLM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewLM.MouseUp
        boolViewLM = True
        ' The landmark editor reloads its picture through picLmLoad before it becomes visible.
        frmLandMarkEdit.picLmLoad()
        frmLandMarkEdit.Visible = boolViewLM
        frmLandMarkEdit.Focus()
    End Sub

    ''' <summary>
    ''' Runs each time the Tools options drop-down opens. Video localization items are greyed when
    ''' ftnVisualRecognizerEnabled returns False, and their captions are refreshed with the current
    ''' time and delay values.
    ''' </summary>
    Private Sub mnuToolsOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuToolsOptions.DropDownOpened
        If ftnVisualRecognizerEnabled() Then
            mnuEnableLocalizationWhileMoving.ForeColor = Color.Black
            mnuRecognitionTime.ForeColor = Color.Black
            mnuLocalVideoDelay.ForeColor = Color.Black
        Else
            mnuRecognitionTime.ForeColor = Color.LightGray
            mnuLocalVideoDelay.ForeColor = Color.LightGray
        End If
        mnuRecognitionTime.Text = "Video Localization Time             (" & sngLocalizationTime & ")"
        mnuLocalVideoDelay.Text = "Local Video Delay            (" & sngStartOfMoveDelay & ")"
    End Sub

    ''' <summary>
    ''' Toggles the local recognizer flag, then reloads the landmark editor's picture after the
    ''' change.
    ''' </summary>
    Private Sub mnuEnableLocalRCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableLocalRCC.MouseUp
        mnuEnableLocalRCC.Checked = Not mnuEnableLocalRCC.Checked
        boolEnableLocalRCC = mnuEnableLocalRCC.Checked
        frmLandMarkEdit.picLmLoad()
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    Private Sub mnuEnableLocalRR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableLocalRR.Click
        mnuEnableLocalRR.Checked = Not mnuEnableLocalRR.Checked
        boolEnableLocalRR = mnuEnableLocalRR.Checked
        frmLandMarkEdit.picLmLoad()
        boolSettingsChanged = True
        ' This item handles Click rather than MouseUp, and the Tools menu is closed explicitly
        ' before the redraw.
        mnuTools.HideDropDown()
        subRedraw(tbpBotPose)
    End Sub

    Private Sub mnuEnableBotRCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableBotRCC.MouseUp
        mnuEnableBotRCC.Checked = Not mnuEnableBotRCC.Checked
        boolEnableBotRCC = mnuEnableBotRCC.Checked
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    Private Sub mnuEnableGotAGlyph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableGotAGlyph.MouseUp
        mnuEnableGotAGlyph.Checked = Not mnuEnableGotAGlyph.Checked
        boolEnableGotAGlyph = mnuEnableGotAGlyph.Checked
        boolSettingsChanged = True
        ' The helper program is started from the GotAGlyph subfolder of the current working
        ' directory. This happens only when the option is being enabled and ProcessesRunning finds
        ' no process of that name.
        If boolEnableGotAGlyph = True And ProcessesRunning("GotAGlyph") = 0 Then
            Process.Start(Environment.CurrentDirectory & "\GotAGlyph\GotAGlyph.exe", "")
        End If
        ' The communicate call runs on both enable and disable, after any process start.
        ftnGotAGlyph_Communicate("glyph", ">", 500)
        subRedraw(tbpBotPose)
    End Sub


    ''' <summary>
    ''' Plain toggle of boolEnableAVM. No command is sent and nothing is rebuilt.
    ''' </summary>
    Private Sub mnuEnableAVM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableAVM.Click
        mnuEnableAVM.Checked = Not mnuEnableAVM.Checked
        boolEnableAVM = mnuEnableAVM.Checked
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    ''' <summary>
    ''' Opens the range correction form and gives it focus.
    ''' </summary>
    Private Sub mnuRangeCalibration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRangeCalibration.MouseUp
        frmAvmRangeCorrection.Visible = True
        frmAvmRangeCorrection.Focus()
    End Sub

    ''' <summary>
    ''' Counts the running processes with the given name. GetUpperBound(0) + 1 is the array length,
    ''' so an empty array (upper bound -1) gives 0. Any exception also gives 0.
    ''' </summary>
    Function ProcessesRunning(ByVal ProcessName As String) As Integer
        Try
            ProcessesRunning = Process.GetProcessesByName(ProcessName).GetUpperBound(0) + 1
        Catch

            ProcessesRunning = 0
        End Try
    End Function

    ''' <summary>
    ''' Plain toggle of boolEnableYRotation, with the check mark kept in step.
    ''' </summary>
    Private Sub mnuEnableYRotation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableYRotation.MouseUp
        mnuEnableYRotation.Checked = Not mnuEnableYRotation.Checked
        boolEnableYRotation = mnuEnableYRotation.Checked
        boolSettingsChanged = True
        subRedraw(tbpBotPose)

    End Sub

    ''' <summary>
    ''' Switches simulated movement on or off, keeping the flag and the check mark equal.
    ''' </summary>
    Private Sub mnuSimulatedMovement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSimulatedMovement.MouseUp
        If boolSimulatedMovement = False Then
            boolSimulatedMovement = True
            mnuSimulatedMovement.Checked = True
        Else
            boolSimulatedMovement = False
            mnuSimulatedMovement.Checked = False
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub
    ''' <summary>
    ''' Runs localization on demand. The current orientation is saved as the expected orientation,
    ''' and the sensor-on command is sent to the Kinect helper. tbpBotPose is then replaced by the
    ''' pose that ftnLocalize_Top returns.
    ''' </summary>
    Private Sub mnuLocalize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLocalize.MouseUp
        On Error Resume Next
        ' boolStop is cleared first, so a stop requested earlier does not end this run at once.
        boolStop = False
        sngExpectedOrientationAfterMove = tbpBotPose.Orientation
        ftnTransmitGotAKinect("set sensor on ", "OK", 1000)
        tbpBotPose = ftnLocalize_Top(tbpBotPose)
        subRedraw(tbpBotPose)
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' boolSlam is set before the SLAM form opens its map. When boolSlam is True, subOpenMap skips
    ''' rebuilding the navigation array.
    ''' </summary>
    Private Sub mnuSLAM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSLAM.MouseUp
        boolStop = False
        boolSlam = True
        frmSlam.Visible = True
        frmSlam.mnuOpenSLAMMap_Click(sender, e)
        subRedraw(tbpBotPose)

    End Sub

    ''' <summary>
    ''' Toggles docking. Only the change to checked starts docking through frmDock.subDock;
    ''' unchecking just clears boolDock.
    ''' </summary>
    Private Sub mnuDock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDock.Click
        On Error Resume Next

        mnuDock.Checked = Not mnuDock.Checked
        boolDock = mnuDock.Checked
        If boolDock = True Then
            mnuTools.HideDropDown()
            ' Under Mono the closed menu keeps the mouse captured while this item's Click runs, and
            ' the first click on Stop or Pause during docking would go to the menu.
            mnuTools.DropDown.Capture = False
            frmDock.subDock()
        End If

    End Sub

    ''' <summary>
    ''' Shows the dock configuration form, then redraws the map.
    ''' </summary>
    Private Sub mnuDockConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDockConfigure.MouseUp
        On Error Resume Next
        frmDock.Visible = True
        frmDock.Focus()
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Shows the Kinect configuration form, then redraws the map.
    ''' </summary>
    Private Sub KinectConfigureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KinectConfigureToolStripMenuItem.MouseUp
        On Error Resume Next
        frmKinectConfigure.Visible = True
        frmKinectConfigure.Focus()
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Asks for the localization time in seconds. Any numeric entry is accepted as typed, with no
    ''' range check. Empty or non-numeric input keeps the old value.
    ''' </summary>
    Private Sub RecognitionTimeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecognitionTime.MouseUp
        On Error Resume Next
        Dim strInput As String
        strInput = InputBox("Enter the time (in seconds) the robot will look for Land Marks (Longer gives better accuracy) ", "Localization Time", Str(sngLocalizationTime))
        If strInput <> "" And IsNumeric(strInput) = True Then
            sngLocalizationTime = Convert.ToSingle(strInput)
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Asks for the video delay in milliseconds. Any numeric entry is stored, and empty or
    ''' non-numeric input keeps the old value.
    ''' </summary>
    Private Sub mnuLocalVideoDelay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLocalVideoDelay.MouseUp
        On Error Resume Next
        Dim strInput As String = InputBox("Enter the time (in milliseconds) the robot video is delayed before reaching the image recognizer ", " Video Delay", Str(sngStartOfMoveDelay))
        If strInput <> "" And IsNumeric(strInput) = True Then
            sngStartOfMoveDelay = Convert.ToSingle(strInput)
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub


    ''' <summary>
    ''' AllowRRToControlBot is called only when the option is turned on, after the redraw. Turning
    ''' it off only clears the flag.
    ''' </summary>
    Private Sub mnuAllowRoboRealmToControlBot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAllowRoboRealmToControlBot.MouseUp
        mnuAllowRoboRealmToControlBot.Checked = Not mnuAllowRoboRealmToControlBot.Checked
        boolAllowRoboRealmToControlBot = mnuAllowRoboRealmToControlBot.Checked
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        If boolAllowRoboRealmToControlBot = True Then
            AllowRRToControlBot()
        End If
    End Sub

    ''' <summary>
    ''' Mute sends "clear" first and then "speak off" or "speak on", so both states go through the
    ''' same two-command order.
    ''' </summary>
    Private Sub mnuMute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMute.MouseUp
        boolMute = Not boolMute
        mnuMute.Checked = boolMute
        If boolMute = True Then
            ftnSendCommand("clear")
            ftnSendCommand("speak off")
        Else
            ftnSendCommand("clear")
            ftnSendCommand("speak on")
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub


    Private Sub mnuNewsURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewsURL.Click
        On Error Resume Next
        ' The InputBox result is stored as entered, with no format check.
        strNewsURL = InputBox("Enter the URL of a news feed ", " News URL", strNewsURL)
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' The weather feed address is stored as entered, with no format check.
    ''' </summary>
    Private Sub mnuWeatherURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWeatherURL.Click
        On Error Resume Next
        strWeatherURL = InputBox("Enter the URL of a Yahoo Weather feed.  See http://weather.yahoo.com/ for the URL of your location. ", " Yahoo Weather URL", strWeatherURL)
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Toggles speech on the PC and keeps the check mark in step with boolPCVoice.
    ''' </summary>
    Private Sub mnuPCVoice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPCVoice.Click
        On Error Resume Next
        boolPCVoice = Not boolPCVoice
        mnuPCVoice.Checked = boolPCVoice
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Runs each time the Bot drop-down opens and refreshes the items' colours and captions from
    ''' current settings. The IP and port items are greyed unless boolER1Selected is True, and the
    ''' camera items are greyed when the visual recognizer is off.
    ''' </summary>
    Private Sub BotToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotToolStripMenuItem1.DropDownOpened
        On Error Resume Next

        If boolER1Selected = True Then
            mnuBotIP.ForeColor = Color.Black
            mnuBotPort.ForeColor = Color.Black
        Else
            mnuBotIP.ForeColor = Color.LightGray
            mnuBotPort.ForeColor = Color.LightGray
        End If

        ' If neither bot flag is set, the Bot Select caption keeps whatever text it had before.
        If boolER1Selected = True Then
            mnuBotSelect.Text = "Bot Select                   (ER1)"

        ElseIf boolRoboRealmBotSelected = True Then
            mnuBotSelect.Text = "Bot Select                   (RR Bot)"

        End If
        If ftnVisualRecognizerEnabled() Then
            mnuCameraFOV.ForeColor = Color.Black
            mnuCameraOffset.ForeColor = Color.Black
            mnuCameraResolution.ForeColor = Color.Black
        Else
            mnuCameraFOV.ForeColor = Color.LightGray
            mnuCameraOffset.ForeColor = Color.LightGray
            mnuCameraResolution.ForeColor = Color.LightGray
        End If


        mnuBotIP.Text = "Bot IP Address            (" & ipRobot_IPAddress.ToString() & ")"
        mnuBotPort.Text = "Bot Port                      (" & intRobot_Port & ")"

        ' The caption shows the pose as X, Y and then the orientation, separated by spaces.
        mnuBotPose.Text = "Bot Pose                      (" & tbpBotPose.Location.X & ", " & tbpBotPose.Location.Y & "    " & tbpBotPose.Orientation & ")"
        mnuBotDiameter.Text = "Bot Diameter                (" & CStr(sngBotDiameter) & ")"
        mnuCameraResolution.Text = "Camera Resolution       (" & ticCameraResolution.X & ", " & ticCameraResolution.Y & ")"
        mnuCameraFOV.Text = "Camera FOV                 (" & CStr(sngCameraFOV) & ")"
        mnuCameraOffset.Text = "Camera Offset              (" & CStr(sngCameraOffset) & ")"
        mnuMovementAccuracy.Text = "Movement Accuracy     (" & CStr(sngBotMovementAccuracy) & ")"
        mnuMaxTravel.Text = "Max Travel                    (" & CStr(sngMaxTravel) & ")"
        mnuBotAcceleration.Text = "Acceleration                  (" & CStr(sngBotLinearAcceleration) & ")"
        mnuVelocity.Text = "Velocity                          (" & CStr(sngBotLinearVelocity) & ")"
        mnuAngularVelocity.Text = "Angular Velocity             (" & CStr(sngBotAngularVelocity) & ")"
        mnuAngularAcceleration.Text = "Angular Acceleration      (" & CStr(sngBotAngularAcceleration) & ")"


    End Sub

    ''' <summary>
    ''' The two bot choices are mutually exclusive. Checking this one clears the other bot's check
    ''' mark and flag, and unchecking leaves no bot selected.
    ''' </summary>
    Private Sub mnuER1Selected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuER1Selected.Click
        On Error Resume Next
        mnuER1Selected.Checked = Not mnuER1Selected.Checked
        boolER1Selected = mnuER1Selected.Checked
        If boolER1Selected = True Then
            mnuRoboRealmBotSelected.Checked = False
            boolRoboRealmBotSelected = False
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Toggles the bumper switch flag and keeps the check mark in step with it.
    ''' </summary>
    Private Sub mnuEnableBumperSwitches_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableBumperSwitches.MouseUp
        On Error Resume Next
        mnuEnableBumperSwitches.Checked = Not mnuEnableBumperSwitches.Checked
        boolEnableBumperSwitches_ER1 = mnuEnableBumperSwitches.Checked
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Enabling the IR sensors sends three commands in order: the stored threshold, the flash
    ''' setting, and the sense command. Each one waits for "OK" with an argument of 1000. Disabling
    ''' sends nothing to the bot.
    ''' </summary>
    Private Sub mnuEnableEvolutionIRs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableEvolutionIRs.Click
        On Error Resume Next
        mnuEnableEvolutionIRs.Checked = Not mnuEnableEvolutionIRs.Checked
        boolEnableEvolutionIR_ER1 = mnuEnableEvolutionIRs.Checked
        boolSettingsChanged = True
        If boolEnableEvolutionIR_ER1 = True Then ftnER1_Communicate("ir all threshold " & CStr(intEvolution_IR_Threshold), "OK", 1000)
        If boolEnableEvolutionIR_ER1 = True Then ftnER1_Communicate("ir all flash 7 ", "OK", 1000)

        If boolEnableEvolutionIR_ER1 = True Then ftnER1_Communicate("sense ir", "OK", 1000)

        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Int drops the fraction, so "42.7" becomes 42. Unlike most handlers here, boolSettingsChanged
    ''' is set and the threshold command sent only when the input is numeric.
    ''' </summary>
    Private Sub mnuAdjustIR_Threshold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdjustIR_Threshold.MouseUp
        On Error Resume Next
        Dim strInput As String = InputBox("Enter IR Collision Threshold (1-100) ", "IR Collision Threshold", Str(intEvolution_IR_Threshold))
        If strInput <> "" And IsNumeric(strInput) = True Then
            intEvolution_IR_Threshold = Int(strInput)
            boolSettingsChanged = True
            ftnER1_Communicate("ir all threshold " & CStr(intEvolution_IR_Threshold), "OK", 1000)
        End If
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Toggles ranger averaging and keeps the flag and the check mark equal.
    ''' </summary>
    Private Sub mnuEnableRangerAveraging_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableRangerAveraging.MouseUp
        mnuEnableRangerAveraging.Checked = Not mnuEnableRangerAveraging.Checked
        boolEnableRangerAveraging = mnuEnableRangerAveraging.Checked
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub


    ''' <summary>
    ''' The mirror of mnuER1Selected_Click. Checking this bot clears the other bot's check mark and
    ''' flag.
    ''' </summary>
    Private Sub mnuRoboRealmBotSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRoboRealmBotSelected.MouseUp
        mnuRoboRealmBotSelected.Checked = Not mnuRoboRealmBotSelected.Checked
        boolRoboRealmBotSelected = mnuRoboRealmBotSelected.Checked
        If boolRoboRealmBotSelected = True Then
            mnuER1Selected.Checked = False
            boolER1Selected = False
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Copies the current pose and its uncertainties into the pose form's up-down controls before
    ''' showing it. A value outside a control's range raises an error that On Error Resume Next
    ''' skips, leaving that control's old value.
    ''' </summary>
    Private Sub mnuBotPose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBotPose.MouseUp
        On Error Resume Next

        frmPose.updnLocationX.Value = tbpBotPose.Location.X
        frmPose.updnLocationY.Value = tbpBotPose.Location.Y
        frmPose.updnUncertaintyX.Value = tbpBotPose.LocationUncertainty.X
        frmPose.updnUncertaintyY.Value = tbpBotPose.LocationUncertainty.Y
        frmPose.updnOrientation.Value = tbpBotPose.Orientation
        frmPose.updnOrientationUncertainty.Value = tbpBotPose.OrientationUncertainty


        frmPose.Visible = True
        frmPose.Focus()
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' The entry is trimmed and replaces ipRobot_IPAddress only when ftnIsValidIP accepts it.
    ''' Otherwise the old address stays.
    ''' </summary>
    Private Sub mnuBotIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBotIP.MouseUp
        On Error Resume Next
        Dim strInput As String = InputBox("Enter Bot IP Address in form 111.222.333.444", "IP Address", Convert.ToString(ipRobot_IPAddress)).Trim
        If strInput <> "" Then
            If ftnIsValidIP(strInput) = True Then
                ipRobot_IPAddress = IPAddress.Parse(strInput)
            End If
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Int drops any fraction from the entered port number. Empty or non-numeric input keeps the
    ''' old port.
    ''' </summary>
    Private Sub mnuBotPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBotPort.MouseUp
        On Error Resume Next
        Dim strInput As String = InputBox("Enter Bot Port Address ", "Port Address", Str(intRobot_Port))
        If strInput <> "" And IsNumeric(strInput) = True Then
            intRobot_Port = Int(strInput)
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' The password is stored exactly as returned by the dialog.
    ''' </summary>
    Private Sub mnuPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPassword.MouseUp
        On Error Resume Next
        strPassword = InputBox("Enter password ", "Password", "XXXXXXXX")
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' The radius is kept at half the diameter, for example 18 gives 9. The navigation array is
    ''' rebuilt after the prompt even when the input was rejected.
    ''' </summary>
    Private Sub mnuBotDiameter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBotDiameter.MouseUp
        On Error Resume Next
        Dim strInput As String
        strInput = InputBox("Enter Bot Diameter ", "Bot Diameter", Str(sngBotDiameter))
        If strInput <> "" And IsNumeric(strInput) = True Then
            sngBotDiameter = Convert.ToSingle(strInput)
            sngBotRadius = sngBotDiameter / 2.0
        End If
        subConvertMapToArray()
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Shows the range finder form and gives it focus.
    ''' </summary>
    Private Sub mnuRangers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRangers.MouseUp
        frmRangeFinder.Visible = True
        frmRangeFinder.Focus()
    End Sub

#End Region

End Class
