' Menu, toolbar, keyboard and timer handlers for the main form that edit robot settings, drive the
' robot by hand and run background checks. Each settings handler prompts with an InputBox
' prefilled with the current value, stores a parsed answer in a form-level field, sets
' boolSettingsChanged and redraws from tbpBotPose. The speed and acceleration handlers also call
' subBotSpeedCalculations, and the two velocity handlers send the new value to the robot with
' ftnSendCommand. KeyDown starts one manual move and KeyUp stops it, with boolManualControl gating
' between them. The watchdog and voice timers disable themselves while they work and re-enable
' afterwards, and subAPI_Redraw moves redraw requests onto the UI thread.
Partial Public Class GotABotClass
    Inherits System.Windows.Forms.Form

    Private Sub mnuCameraResolution_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCameraResolution.MouseUp
        ' With Resume Next, a failed conversion skips only its own assignment. A bad width can
        ' leave X unchanged while a good height still updates Y, and a number outside the Int16
        ' range (-32768 to 32767) is skipped the same way.
        On Error Resume Next

        Dim strResolution As String = InputBox("Enter Camera Resolution in the form 640, 480", _
                                      "Camera Resolution", Str(ticCameraResolution.X) & ", " & Str(ticCameraResolution.Y))

        ' Padding guarantees the split yields at least two fields, so reading index 1 never goes
        ' out of range. For example, "800, 600" becomes "800, 600 , 640, 480", and only the first
        ' two fields, 800 and 600, are read. An empty answer (Cancel) is not padded, so both reads
        ' fail and the resolution stays as it was.
        If strResolution <> "" Then strResolution = strResolution & " , 640, 480"

        ' Str() puts a leading space before positive numbers, so the default text reads " 640,
        ' 480". Convert.ToInt16 accepts the surrounding spaces in each field.
        Dim strResolutionArray() As String = strResolution.Split(","c)
        ticCameraResolution.X = Convert.ToInt16(strResolutionArray(0))
        ticCameraResolution.Y = Convert.ToInt16(strResolutionArray(1))

        ' The flag and redraw run even when Cancel or bad input left both values unchanged.
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    Private Sub CameraFOVToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCameraFOV.MouseUp
        Dim strFov As String = InputBox("Enter Camera Field Of View ", _
                                        "Camera FOV", Str(sngCameraFOV))

        ' IsNumeric rejects text, so a non-numeric answer or Cancel keeps the old FOV. The setting
        ' is still flagged as changed.
        If strFov <> "" And IsNumeric(strFov) Then
            sngCameraFOV = Convert.ToSingle(strFov)
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    Private Sub mnuCameraOffset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCameraOffset.MouseUp
        Dim strOffset As String = InputBox("Enter Camera Offset from center of Bot ", _
                                        "Camera Offset", Str(sngCameraOffset))

        ' The same rule applies here: only a numeric answer replaces the offset.
        If strOffset <> "" And IsNumeric(strOffset) Then
            sngCameraOffset = Convert.ToSingle(strOffset)
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub
    Private Sub mnuMaxTravel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMaxTravel.MouseUp
        Dim strTravel As String = InputBox("Enter Maximum Distance the Bot should travel before Localizing ", _
                                        "Max Travel", Str(sngMaxTravel))

        If strTravel <> "" And IsNumeric(strTravel) Then
            sngMaxTravel = Convert.ToSingle(strTravel)
        End If
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub
    Private Sub mnuAcceleration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBotAcceleration.MouseUp
        Dim strAcceleration As String = InputBox("Enter the Bot Acceleration in centimeters per second /second ", _
                                        "Acceleration", Str(sngBotLinearAcceleration))

        If strAcceleration <> "" And IsNumeric(strAcceleration) Then
            sngBotLinearAcceleration = Convert.ToSingle(strAcceleration)
            ' A zero or negative acceleration is replaced by 1, so the speed calculations that
            ' follow always see a positive acceleration.
            If sngBotLinearAcceleration <= 0 Then
                sngBotLinearAcceleration = 1
            End If
        End If
        'OK.  Now use kinematic equations to duplicate this using discrete intervals
        subBotSpeedCalculations()
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub

    Private Sub mnuVelocity_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVelocity.MouseUp
        Dim strVelocity As String = InputBox("Enter the Bot Linear Velocity in centimeters per second  ", _
                                        "Velocity", Str(sngBotLinearVelocity))

        If strVelocity <> "" And IsNumeric(strVelocity) Then
            ' Unlike acceleration, velocity has no lower bound here, so zero or a negative number
            ' is stored as entered.
            sngBotLinearVelocity = Convert.ToSingle(strVelocity)
        End If
        'OK.  Now use kinematic equations to duplicate this using discrete intervals
        subBotSpeedCalculations()
        boolSettingsChanged = True
        'Program the speed into the Bot

        ftnSendCommand("set linear velocity " & Int(sngBotLinearVelocity).ToString)

        subRedraw(tbpBotPose)
    End Sub
    Private Sub mnuEnableLocalizationWhileMovingToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEnableLocalizationWhileMoving.MouseUp
        ' Each click flips the flag, and the menu check mark is set from the flag so the two
        ' cannot disagree.
        boolEnableLocalizationWhileMoving = Not (boolEnableLocalizationWhileMoving)

        mnuEnableLocalizationWhileMoving.Checked = boolEnableLocalizationWhileMoving
        boolSettingsChanged = True


        subRedraw(tbpBotPose)
    End Sub
    Private Sub mnuAngularVelocity_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAngularVelocity.MouseUp
        Dim strAngularVelocity As String = InputBox("Enter the Bot Angular Velocity in degrees per second  ", _
                                        "AngularVelocity", Str(sngBotAngularVelocity))

        If strAngularVelocity <> "" And IsNumeric(strAngularVelocity) Then
            sngBotAngularVelocity = Convert.ToSingle(strAngularVelocity)
        End If
        'OK.  Now use kinematic equations to duplicate this using discrete intervals
        subBotSpeedCalculations()
        boolSettingsChanged = True
        'Program the speed into the Bot
        ftnSendCommand("set angular velocity  " & Int(sngBotAngularVelocity).ToString)

        subRedraw(tbpBotPose)
    End Sub
    Private Sub mnuAngularAcceleration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAngularAcceleration.MouseUp
        Dim strAngularAcceleration As String = InputBox("Enter the Bot Angular Acceleration in degrees per second per second ", _
                                        "AngularAcceleration", Str(sngBotAngularAcceleration))

        If strAngularAcceleration <> "" And IsNumeric(strAngularAcceleration) Then
            ' Angular acceleration is kept above zero in the same way as linear acceleration. Only
            ' the local calculations use it, since no command is sent to the robot.
            sngBotAngularAcceleration = Convert.ToSingle(strAngularAcceleration)
            If sngBotAngularAcceleration <= 0 Then
                sngBotAngularAcceleration = 1
            End If
        End If
        'OK.  Now use kinematic equations to duplicate this using discrete intervals
        subBotSpeedCalculations()
        boolSettingsChanged = True

        subRedraw(tbpBotPose)
    End Sub

    Private Sub mnuMovementAccuracy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMovementAccuracy.MouseUp
        Dim strMovementAccuracy As String = InputBox("Enter the Bot Movement Accuracy Coefficient" & vbCrLf _
                   & "        Range = (0 - 1) where:" & vbCrLf _
                   & " '1' = the Bot moves exactly as commanded" & vbCrLf _
                   & " '0' = the Bot moves wildly inaccurately", _
                                        "MovementAccuracy", Str(sngBotMovementAccuracy))

        If strMovementAccuracy <> "" And IsNumeric(strMovementAccuracy) Then
            sngBotMovementAccuracy = Convert.ToSingle(strMovementAccuracy)
        End If
        ' Clamping runs on every call, even after Cancel, so any stored value ends up between 0.01
        ' and 1. For example, 0 becomes 0.01 and 1.5 becomes 1.
        If sngBotMovementAccuracy < 0.01 Then sngBotMovementAccuracy = 0.01
        If sngBotMovementAccuracy > 1 Then sngBotMovementAccuracy = 1
        boolSettingsChanged = True
        subRedraw(tbpBotPose)
    End Sub
    Private Sub OpenToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.MouseUp
        ' The toolbar button reuses the menu handler, so the two paths cannot drift apart.
        mnuOpenMap_Click(sender, e) 'Use the same as the Map>Open menu
    End Sub
    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MapContextMenu.Opening
        MapContextMenu.Visible = True
    End Sub
    Private Sub mnuPlaceBotContext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPlaceBotContext.MouseUp
        ' The shared placement handler runs first, and then the map context menu is hidden.
        mnuPlaceBot_Click(sender, e)
        MapContextMenu.Visible = False
    End Sub
    Private Sub mnuPlaceDestinationContext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPlaceDestinationContext.MouseUp
        mnuPlaceDestination_Click(sender, e)
        MapContextMenu.Visible = False
        MapContextMenu.Visible = False
    End Sub
    Private Sub mnuLocalizeContext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLocalizeContext.MouseUp
        mnuLocalize_Click(sender, e)
    End Sub
    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbout.MouseUp
        ' Setting Visible shows the About box without blocking the main form.
        AboutBox1.Visible = True
    End Sub
    
    ''' <summary>
    ''' A move starts only when the previous send has completed and no manual move is active.
    ''' Setting boolManualControl at once means key auto-repeat starts no further moves until KeyUp
    ''' clears it. Up and Down travel sngMaxTravel forward or back, and Left and Right turn 135
    ''' degrees, positive to the left.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        On Error Resume Next
        boolStop = False
        If boolSend_Complete = True And boolManualControl = False Then
            If Not Me.InvokeRequired Then
                ' DoEvents is called only when this code is already on the UI thread.
                Application.DoEvents()
            End If
            boolManualControl = True
            boolDocked = False
            ' Pressing a drive key cancels any docking that is in progress.
            If boolDock = True Then 'Then we are already trying to dock...so stop trying                
                boolDock = False
            End If

            If e.KeyCode = Keys.Down Then 'Bot back
                frmDebug.subWriteLogs(Color.Purple, "))))))  Manual Control:  BACK")
                tbpBotPose = ftnBotFwd(tbpBotPose, -sngMaxTravel)
            End If
            If e.KeyCode = Keys.Up Then
                frmDebug.subWriteLogs(Color.Purple, "))))))  Manual Control:  FWD")
                tbpBotPose = ftnBotFwd(tbpBotPose, sngMaxTravel)
            End If
            If e.KeyCode = Keys.Right Then 'Right turn
                frmDebug.subWriteLogs(Color.Purple, "))))))  Manual Control:  TURN RIGHT")
                tbpBotPose = ftnBotTurn(tbpBotPose, -135, False)
            End If
            If e.KeyCode = Keys.Left Then
                frmDebug.subWriteLogs(Color.Purple, "))))))  Manual Control:  TURN LEFT")
                tbpBotPose = ftnBotTurn(tbpBotPose, 135, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The robot is stopped if it is connected or a simulated "Turn" or "Fwd" move is under way.
    ''' The 1.5 s wait and the flag resets run on every key release, so no new manual move is
    ''' accepted until boolManualControl is cleared after the wait.
    ''' </summary>
    Private Sub Form_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        On Error Resume Next
        If boolManualControl = True And (boolBotConnected = True Or strTypeOfMove = "Turn" Or strTypeOfMove = "Fwd") Then
            tbpBotPose = ftnBotStop(tbpBotPose)
            subRedraw(tbpBotPose)
            strTypeOfMove = ""
        End If
        subWait(1500)

        ' The collision flag is cleared here, so a collision reported during the manual move does
        ' not block the docking check in the watchdog later.
        boolCollisionDetected = False
        boolManualControl = False
    End Sub

    Private Sub picBot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBot.MouseUp
        mnuPlaceBot_Click(sender, e)
    End Sub

    Private Sub picDestination_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picDestination.MouseUp
        mnuPlaceDestination_Click(sender, e)
    End Sub

    Private Sub SaveToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.MouseUp
        mnuSaveSettings_Click(sender, e)
    End Sub

    Private Sub ViewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewToolStripMenuItem.MouseUp

    End Sub


    Private Sub StatusDriving_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusDriving.Click
        On Error Resume Next

        'This is only used to debug bumper switches
        ftnSendCommand("battery")
        ' Val turns a non-numeric reply into 0, which draws the straight-ahead switch. A reply
        ' above 255 fails the Byte conversion, which is skipped, and intSwitch stays 0. Values
        ' from 4 to 255 match no case and draw nothing.
        Dim intSwitch As Byte = Val(ftnSendCommand("bumper"))
        Select Case intSwitch
            ' The reply maps to switch angles as follows: 1 draws -45, 2 draws 45 and 3 draws 180.
            Case 0
                subDrawBumperSwitch(0)
            Case 1
                subDrawBumperSwitch(-45)
            Case 2
                subDrawBumperSwitch(45)
            Case 3
                subDrawBumperSwitch(180)
        End Select

    End Sub

    Private Sub mnuHelpContents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelpContents.MouseUp
        ' The path is relative, so the manual must be in the current working directory. Mono hands
        ' a document to the desktop's opener only when it is named (xdg-open).
        Process.Start("xdg-open", """GotABot User Manual.pdf""")
    End Sub


    Private Sub HelpToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpToolStripButton.MouseUp
        ' The toolbar Help button opens the same manual as the Help menu item.
        Process.Start("xdg-open", """GotABot User Manual.pdf""")
    End Sub
    ''' <summary>
    ''' The watchdog acts only while the robot is idle, not localizing and not shutting down. Both
    ''' timers are disabled for the length of the check so that the blocking battery queries below
    ''' cannot overlap another tick.
    ''' </summary>
    Private Sub timerWatchDog_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerWatchDog.Tick
        On Error Resume Next
        If boolBotIsMoving = False And boolLocalizationInProgress = False And boolShutDown = False Then

            timerGetVoiceCommand.Enabled = False
            timerWatchDog.Enabled = False
            subCheckForAPITimeout()

            ' An unknown or dashed voltage is set to exactly the trigger value. The "below
            ' trigger" tests are then false, and so is the 1.05x test, so an unreadable voltage
            ' neither starts nor ends docking.
            If strStatusBotVoltage = "   ??   " Or InStr(strStatusBotVoltage, "--") Then
                sngBotBatteryVoltage = sngDockTriggerBot
            End If
            ftnSendCommand("battery")
            ' Docking stops only once both readings are clearly above their triggers. With a 12 V
            ' trigger the robot must exceed 12.6 V, and with a 20% laptop trigger the laptop must
            ' exceed 22%. Docking starts as soon as either reading falls below its trigger, and
            ' this gap keeps the mode from flipping back and forth.
            If boolDock = True And sngBotBatteryVoltage > sngDockTriggerBot * 1.05 And sngLaptopBatteryPercent > intDockTriggerPC * 1.1 Then
                boolDock = False 'No! Go back to work :) :  sngBotBatteryVoltage need to exceed 1.05X the trigger point to stop dancing when it hits the charger and just trickle charges
            ElseIf boolDock = False And (sngBotBatteryVoltage < sngDockTriggerBot Or sngLaptopBatteryPercent < intDockTriggerPC) Then
                'OK...so we are below the BotBatteryVoltage threshold while going walkies.  Can we still get an accurate measurement from the BOT?
                If strStatusBotVoltage = "   ??   " Then sngBotBatteryVoltage = sngDockTriggerBot
                'Do we need to dock?
                If boolBotIsMoving = False And (sngBotBatteryVoltage < sngDockTriggerBot Or sngLaptopBatteryPercent < intDockTriggerPC) Then

                    If boolBotIsMoving = False And (sngBotBatteryVoltage < sngDockTriggerBot Or sngLaptopBatteryPercent < intDockTriggerPC) Then
                        ' The check is repeated after a 1 s pause and a fresh battery request.
                        ' Docking begins only if the low reading persists, no collision is flagged
                        ' and docking has not already started.
                        subWait(1000)
                        ftnSendCommand("battery")
                        If strStatusBotVoltage = "   ??   " Then sngBotBatteryVoltage = sngDockTriggerBot 'to prevent runaway recursion. 
                        If boolDock = False And boolCollisionDetected = False And (sngBotBatteryVoltage < sngDockTriggerBot Or sngLaptopBatteryPercent < intDockTriggerPC) Then
                            mnuDock.Checked = True
                            ' Stop and pause are cleared before docking so that the dock routine
                            ' is not halted straight away.
                            boolStop = False
                            boolPause = False
                            frmDock.subDock()
                        End If
                    End If
                End If
            End If
            ' Under Resume Next an error inside the check still falls through to these lines, so
            ' both timers always resume after an idle-state tick.
            timerGetVoiceCommand.Enabled = True
            timerWatchDog.Enabled = True
        End If
    End Sub

    Private Sub subGetVoice(sender As System.Object, e As System.EventArgs) Handles timerGetVoiceCommand.Tick
        On Error Resume Next
        ' The timer is disabled for the duration of the requests, so a slow GotAKinect reply
        ' cannot let ticks pile up.
        timerGetVoiceCommand.Enabled = False
        If boolLocalizationInProgress = False And boolShutDown = False Then
            timerGetVoiceCommand.Enabled = False
            ' With boolLookAtMe set, the face position is also polled and the interval drops to
            ' 700 ms. Otherwise the interval is 1000 ms.
            If boolLookAtMe = True Then
                ftnTransmitGotAKinect("get face position", "OK", 2000)
                timerGetVoiceCommand.Interval = 700
            Else
                timerGetVoiceCommand.Interval = 1000 'Every 1 seconds is fast enough
            End If
            ftnTransmitGotAKinect("get voice command", "OK", 2000)
        End If
        ' The timer is re-enabled even when localization or shutdown skipped the requests, so
        ' polling resumes on a later tick.
        timerGetVoiceCommand.Enabled = True
    End Sub
    Public Sub subAPI_Redraw()
        On Error Resume Next
        ' Callers may be on another thread. Invoke re-enters this method on myMap's UI thread and
        ' waits for it to finish.
        If myMap.InvokeRequired Then
            Dim d As New DelegateevntAPI(AddressOf subAPI_Redraw)
            Invoke(d)
        Else
            ' The redraw is skipped while any top-level menu is highlighted or open, while the
            ' orientation up-down has focus, and while the robot is moving, simulating or driving
            ' to a destination.
            If FileToolStripMenuItem1.Selected = False And FileToolStripMenuItem1.Pressed = False And _
                mnuMap.Selected = False And mnuMap.Pressed = False And _
                 ViewToolStripMenuItem.Selected = False And ViewToolStripMenuItem.Pressed = False And _
                 BotToolStripMenuItem1.Selected = False And BotToolStripMenuItem1.Pressed = False And _
                 mnuTools.Selected = False And mnuTools.Pressed = False And _
                 HelpToolStripMenuItem1.Selected = False And HelpToolStripMenuItem1.Pressed = False And _
                 updnOrientation.Focused = False And _
                 boolSimulatedMovement = False And boolBotIsMoving = False And boolDrivingToDestination = False Then subRedraw(tbpBotPose)
            ' DoEvents runs whether or not the redraw happened, so pending UI messages are still
            ' processed.
            Application.DoEvents()


        End If

    End Sub

End Class
