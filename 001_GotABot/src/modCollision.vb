''' <summary>
''' Detects robot collisions and recovers from them, using a shared collision code in which 7 means
''' no collision. ftnCheckForCollision picks up a pending code from the API, the bumper switches or
''' the IR keywords in strMoveResponse, stops the bot and reports the side that was hit.
''' ftnCollisionRecovery then turns collision detection off, corrects the pose through
''' ftnPoseAfterCollision, backs away, turns and localizes. It then resets the code to 7 and turns
''' detection back on. ftnFrequentCollisionMultiplier widens the recovery turn when collisions come
''' close together in the driving sequence.
''' </summary>
Module modCollision
    ''' <summary>
    ''' Set only in SLAM mode by ftnPoseAfterCollision; the drive loop tests it and stops driving
    ''' once it is True.
    ''' </summary>
    Public boolSlamCollision As Boolean = False

    ''' <summary>
    ''' Returns True while a collision is pending, and always returns False when collision detection
    ''' is disabled. When a collision is found it stops the bot, replaces tbpBotPose with a dead
    ''' reckoning estimate and updates the status text and debug log.
    ''' </summary>
    Public Function ftnCheckForCollision() As Boolean
        ' Any runtime error skips to the next statement, so the result stays at the last value
        ' assigned to it.
        On Error Resume Next
        ftnCheckForCollision = False
        If boolCollisionDetectionEnable Then
            ' A collision that is already latched wins over every source, so repeated calls keep
            ' returning True until recovery resets the flags.
            If boolCollisionDetected Or byteCollisionCode <> 7 Then
                ftnCheckForCollision = True
            ElseIf boolSimulatedMovement Or Not boolBotConnected Then
                ftnCheckForCollision = False
                byteCollisionCode = 7
            ElseIf byteCollisionCode_API <> 7 Then
                byteCollisionCode = byteCollisionCode_API
                byteCollisionCode_API = 7
            ElseIf boolEnableBumperSwitches_ER1 Then
                ' Val turns the bumper reply into a number; a reply that does not start with
                ' digits gives 0, which falls into Case Else below.
                byteCollisionCode = Val(ftnSendCommand("bumper"))
                If byteCollisionCode = 7 Then ftnSendCommand("events")
            End If
            ' The IR keywords run after the other sources and override them: ir 1 gives 5 (left
            ' front), ir 2 gives 4 (front) and ir 3 gives 6 (right front).
            If boolEnableEvolutionIR_ER1 Then
                If InStr(strMoveResponse, "ir 1") Then
                    byteCollisionCode = 5
                ElseIf InStr(strMoveResponse, "ir 2") Then
                    byteCollisionCode = 4
                ElseIf InStr(strMoveResponse, "ir 3") Then
                    byteCollisionCode = 6
                End If
            End If
            If byteCollisionCode <> 7 Then
                ' Runs before the Select so the bot is stopped from the best pose estimate
                ' available at the moment of impact.
                tbpBotPose = ftnLocalizeUsingDeadReckoning(tbpBotPose, 0.2)
                frmDebug.WritePose(Now & ":   Collision - Pose Derived From Dead Reckoning:", tbpBotPose)
                ' The drive loop sets this back to True only once pose uncertainty falls below its
                ' threshold.
                boolPoseConfirmedAfterCollision = False
                ' Codes map to the bumper drawing angle: 4 front at 0, 5 left front at 45, 6 right
                ' front at -45, 3 rear at 180.
                Select Case byteCollisionCode
                    Case 4
                        boolCollisionDetected = True
                        tbpBotPose = ftnBotStop(tbpBotPose)
                        ftnCheckForCollision = True
                        ' Form controls are only touched when running on the UI thread; the status
                        ' string and the log are still written from other threads.
                        If Not (GotABotClass.InvokeRequired) Then
                            GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Red
                            subDrawBumperSwitch(0)
                        End If
                        strStatusDriving = intDrivingSequenceNumber & ": COLLISION DETECTED -  Front"
                        frmDebug.subWriteLogs(System.Drawing.Color.Purple, " }}}}}}}}}}  WARNING: Collision Detected -  Front")
                    Case 6
                        boolCollisionDetected = True
                        tbpBotPose = ftnBotStop(tbpBotPose)
                        ftnCheckForCollision = True
                        If Not (GotABotClass.InvokeRequired) Then
                            GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Red
                            subDrawBumperSwitch(-1 * 45)
                        End If
                        strStatusDriving = intDrivingSequenceNumber & ": COLLISION DETECTED - Right Front"
                        frmDebug.subWriteLogs(System.Drawing.Color.Purple, " }}}}}}}}}}  WARNING: Collision Detected - Right Front")
                    Case 5
                        boolCollisionDetected = True
                        tbpBotPose = ftnBotStop(tbpBotPose)
                        ftnCheckForCollision = True
                        If Not (GotABotClass.InvokeRequired) Then
                            GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Red
                            subDrawBumperSwitch(45)
                        End If
                        strStatusDriving = intDrivingSequenceNumber & ": COLLISION DETECTED - Left Front"
                        frmDebug.subWriteLogs(System.Drawing.Color.Purple, " }}}}}}}}}}  WARNING: Collision Detected - Left Front")
                    Case 3
                        boolCollisionDetected = True
                        tbpBotPose = ftnBotStop(tbpBotPose)
                        ftnCheckForCollision = True
                        If Not (GotABotClass.InvokeRequired) Then
                            GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Red
                            subDrawBumperSwitch(180)
                        End If
                        strStatusDriving = intDrivingSequenceNumber & ": COLLISION DETECTED - Rear"
                        frmDebug.subWriteLogs(System.Drawing.Color.Purple, " }}}}}}}}}}  WARNING: Collision Detected - Rear")
                    ' Any other code, such as 0 from an unreadable bumper reply, is treated as a
                    ' collision with unknown side and draws all four bumpers.
                    Case Else
                        boolCollisionDetected = True
                        tbpBotPose = ftnBotStop(tbpBotPose)
                        ftnCheckForCollision = True
                        If Not (GotABotClass.InvokeRequired) Then
                            GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Red
                            subDrawBumperSwitch(180)
                            subDrawBumperSwitch(45)
                            subDrawBumperSwitch(-1 * 45)
                            subDrawBumperSwitch(0)
                        End If
                        strStatusDriving = intDrivingSequenceNumber & ": COLLISION DETECTED "
                        frmDebug.subWriteLogs(System.Drawing.Color.Purple, " }}}}}}}}}}  WARNING: Collision Detected ")
                End Select
            End If
        End If
        ' Runs on every call, including when detection is disabled, so the status line always
        ' reflects strStatusDriving.
        GotABotClass.subUpdateStatusLine()
        subDoEventsIfMainThread()
    End Function

    ''' <summary>
    ''' Returns the recovered pose. If boolStop is set, the backup steps are skipped and only the
    ''' final localization, compass update, redraw and battery query run.
    ''' </summary>
    Public Function ftnCollisionRecovery(ByVal tbpEstimatedPose As typeBotPose) As typeBotPose
        On Error Resume Next
        ftnCollisionRecovery = tbpEstimatedPose
        If Not boolStop Then
            subDoEventsIfMainThread()
            ' Detection and the bumper switch stay off during the recovery moves so that backing
            ' up cannot trigger a new collision; both are restored at the end.
            boolCollisionDetectionEnable = False
            frmDebug.subWriteLogs(System.Drawing.Color.Purple, " }}}}}}}}}}  WARNING: Collision Recovery Initiated")
            subWait(250)
            Dim boolEnableBumperSwitches_ER1_Save As Boolean
            Dim tbpLastKnownPose As typeBotPose = tbpEstimatedPose
            boolEnableBumperSwitches_ER1_Save = boolEnableBumperSwitches_ER1
            boolEnableBumperSwitches_ER1 = False
            boolCollisionDetected = False
            ftnSendCommand("play phrase dough")
            ' Must run before this collision updates the sequence history; it returns a value from
            ' 1 to 3.
            Dim intFrequentCollisionMultiplier As Integer = ftnFrequentCollisionMultiplier()
            intCollisions += 1
            Select Case byteCollisionCode

                Case 6  'Right Front
                    strStatusDriving = intDrivingSequenceNumber & ": COLLISION Recovery - Right Front"
                    GotABotClass.subUpdateStatusLine()
                    ' Right front hit: the pose is corrected toward -90, then the bot backs up by
                    ' at most 6 inches, stopping 1 inch short of the rear obstacle distance.
                    ftnCollisionRecovery = ftnPoseAfterCollision(-90)
                    ftnCollisionRecovery = ftnBotFwd(ftnCollisionRecovery, -ftnMinValue(ftnInchesToMapUnits(6), ftnRangerBackupObstacleDistance - ftnInchesToMapUnits(1)))
                    ftnSendCommand("play phrase 'it jumped in front of me!'")
                    ftnCollisionRecovery = ftnLocalize_Top(ftnCollisionRecovery)
                    ' The turn restores the pre-collision heading plus an extra swing. Example:
                    ' last 90, current 72, multiplier 3, accuracy 2 gives 90-72+30 = 48 degrees.
                    ftnCollisionRecovery = ftnBotTurn(ftnCollisionRecovery, ftnConvertTo360((tbpLastKnownPose.Orientation - ftnCollisionRecovery.Orientation + intFrequentCollisionMultiplier * 20 / sngBotMovementAccuracy)), False)
                    ftnCollisionRecovery = ftnLocalize_Top(ftnCollisionRecovery)
                    ftnCollisionRecovery = ftnBotFwd(ftnCollisionRecovery, ftnInchesToMapUnits(6))

                Case 5  'Left Front
                    strStatusDriving = intDrivingSequenceNumber & ": COLLISION Recovery - Left Front"
                    GotABotClass.subUpdateStatusLine()
                    ftnCollisionRecovery = ftnPoseAfterCollision(90)
                    ftnCollisionRecovery = ftnBotFwd(ftnCollisionRecovery, -ftnMinValue(ftnInchesToMapUnits(6), ftnRangerBackupObstacleDistance - ftnInchesToMapUnits(1)))
                    ftnSendCommand("play phrase 'pardon me!'")
                    ftnCollisionRecovery = ftnLocalize_Top(ftnCollisionRecovery)
                    ' Mirror of the right front case: the extra swing is subtracted, so the bot
                    ' turns the other way.
                    ftnCollisionRecovery = ftnBotTurn(ftnCollisionRecovery, ftnConvertTo360((tbpLastKnownPose.Orientation - ftnCollisionRecovery.Orientation - intFrequentCollisionMultiplier * 20 / sngBotMovementAccuracy)), False)
                    ftnCollisionRecovery = ftnLocalize_Top(ftnCollisionRecovery)
                    ftnCollisionRecovery = ftnBotFwd(ftnCollisionRecovery, ftnInchesToMapUnits(6))

                Case 4  'Front
                    strStatusDriving = intDrivingSequenceNumber & ": COLLISION Recovery -  Front"
                    GotABotClass.subUpdateStatusLine()
                    ftnCollisionRecovery = ftnPoseAfterCollision(0)
                    ' A front hit backs up further, by up to 9 inches, and does not turn, leaving
                    ' the path planner to choose the new heading.
                    ftnCollisionRecovery = ftnBotFwd(ftnCollisionRecovery, -ftnMinValue(ftnInchesToMapUnits(9), ftnRangerBackupObstacleDistance - ftnInchesToMapUnits(1)))
                    ftnSendCommand("play phrase 'get out of my way!'")
                    ftnCollisionRecovery = ftnLocalize_Top(ftnCollisionRecovery)

                Case 3  'Rear
                    strStatusDriving = intDrivingSequenceNumber & ": COLLISION Recovery - Rear"
                    GotABotClass.subUpdateStatusLine()
                    ftnCollisionRecovery = ftnPoseAfterCollision(180)
                    ' A rear hit drives forward by up to 9 inches, but stops 1 inch short of any
                    ' obstacle found ahead within that range.
                    ftnCollisionRecovery = ftnBotFwd(ftnCollisionRecovery, ftnMinValue(ftnInchesToMapUnits(9), ftnObstacleForwardDistance(ftnObstacleVectorTop(ftnCollisionRecovery, ftnInchesToMapUnits(9), False)) - ftnInchesToMapUnits(1)))
                    ftnSendCommand("play phrase 'it snuck up on me!'")
                    ftnCollisionRecovery = ftnLocalize_Top(ftnCollisionRecovery)

                Case Else
                    frmDebug.subWriteLogs(System.Drawing.Color.Purple, " }}}}}}}}}}  No Action taken:  Bumper switch no longer registers a collision")

            End Select
            If Not (GotABotClass.InvokeRequired) Then
                GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Black
            End If
            ' Keeps the location inside the map array before it is drawn or tested against walls.
            ftnCollisionRecovery.Location = ftnCheckMapArrayLimits(ftnCollisionRecovery.Location)
            subDrawBot(ftnCollisionRecovery)
            ' A pose that ended up inside a wall falls back to the location held before recovery;
            ' the orientation is kept.
            If ftnInWall(ftnCollisionRecovery.Location) Then ftnCollisionRecovery.Location = tbpLastKnownPose.Location
            boolCollisionDetected = False
            ' Clearing the code to 7 here is what lets ftnCheckForCollision return False again.
            byteCollisionCode = 7
            boolCollisionDetectionEnable = True
            boolEnableBumperSwitches_ER1 = boolEnableBumperSwitches_ER1_Save
        End If
        ' Runs even when stopped, so the returned pose is always re-localized and compass
        ' corrected.
        subDoEventsIfMainThread()
        ftnCollisionRecovery = ftnLocalize_Top(ftnCollisionRecovery)
        ftnCollisionRecovery = ftnCompassUpdate(ftnCollisionRecovery)
        subDrawBot(ftnCollisionRecovery)
        ftnSendCommand("battery")
        Exit Function
    End Function

    ''' <summary>
    ''' Builds a corrected pose from a fresh localization. It also overwrites the shared tbpBotPose
    ''' with that localization and, in SLAM mode, marks the obstacle on the map.
    ''' </summary>
    Private Function ftnPoseAfterCollision(ByVal sngCollisionAngle As Single) As typeBotPose
        frmDebug.subWritePoseIfVerbose("Pose at start of Pose correction after collision", tbpBotPose)
        Dim tbpDeadReckoningPose As typeBotPose
        tbpDeadReckoningPose = ftnLocalize_Top(tbpBotPose)
        ' The global pose is refreshed first because the offset location and the orientation below
        ' are both derived from it.
        tbpBotPose = tbpDeadReckoningPose
        Dim boolValidLocation As Boolean = False
        If Not boolSlam Then tbpDeadReckoningPose.Location = ftnLocationFromBot(sngCollisionAngle, sngBotDiameter / 4) 'Step away from obstacle that caused likely collision.
        ' boolValidLocation is passed to ftnValidatePose, which checks the shifted pose against
        ' the just-localized pose.
        tbpDeadReckoningPose = ftnValidatePose(tbpDeadReckoningPose, tbpBotPose, boolValidLocation)
        If sngCollisionAngle <> 180 Then
            ' Only a fifth of the collision angle is applied. For example, -90 becomes -18, 90
            ' becomes +18 and 0 leaves the heading unchanged; a rear hit is left unchanged.
            tbpDeadReckoningPose.Orientation = ftnConvertTo360(tbpBotPose.Orientation + sngCollisionAngle / 5)  'reduce turn error due to collision
        End If
        ' Uncertainty grows by 6 inches expressed in grid cells on each axis, and by 8 in
        ' orientation.
        tbpDeadReckoningPose.LocationUncertainty.X += ftnInchesToMapUnits(6) / sngGridSize
        tbpDeadReckoningPose.LocationUncertainty.Y += ftnInchesToMapUnits(6) / sngGridSize
        tbpDeadReckoningPose.OrientationUncertainty += 8
        If boolSlam Then
            ' SLAM raises occupancy at the impact point instead of moving the pose, and it flags
            ' the collision so the drive loop ends.
            subSlamMarkAsMoreOccupied(ftnLocationFromBot(sngCollisionAngle, sngBotDiameter / 4)) 'This is to nudge outside of the wall
            boolSlamCollision = True
        End If
        frmDebug.WritePose("Pose corrected due to collision ", tbpDeadReckoningPose)
        subWait(500)
        ' After the 500 ms settle, the global pose is localized again, but the function returns
        ' the corrected pose built above.
        tbpBotPose = ftnLocalize_Top(tbpBotPose)
        ftnPoseAfterCollision = tbpDeadReckoningPose
    End Function

    ''' <summary>
    ''' Returns 3 for a collision in the same sequence step, falling to 1 as steps pass, and records
    ''' the current step for the next call.
    ''' </summary>
    Function ftnFrequentCollisionMultiplier() As Integer
        ' Handles a sequence counter that was reset to 0 while an older collision step is still
        ' stored.
        If intLastCollisionSequenceNumber > intDrivingSequenceNumber Then intLastCollisionSequenceNumber = intDrivingSequenceNumber
        ' The division gives a Double that is rounded to an Integer. A gap of 0 gives 3, a gap of
        ' 1 gives 2.5, which rounds to 2, a gap of 4 gives 1, and larger gaps are clamped to 1.
        Dim intFrequency As Integer = 3 - (intDrivingSequenceNumber - intLastCollisionSequenceNumber) / 2
        If intFrequency < 1 Then intFrequency = 1
        intLastCollisionSequenceNumber = intDrivingSequenceNumber
        Return intFrequency
    End Function

End Module
