''' <summary>
''' Drives the bot from its current pose to a map destination. The top routine prepares sensors,
''' counters and collision detection, plans a path (SLAM or path matrix), runs the loop and then
''' announces the outcome. Each loop pass chooses the next turn point, executes one move through
''' ftnControlDriving, post-processes the pose and, in SLAM mode, replans. ftnControlDriving
''' converts a turn point into a turn, a forward move, a turn-and-backup or an obstacle backup.
''' </summary>
Module modDriveToDestination

    ''' <summary>
    ''' Entry point for one drive; boolDrivingToDestination stays True for its whole duration.
    ''' </summary>
    Public Sub subDriveToDestination_Top(ByVal tmcDestination As typeMapCoordinate)
        On Error Resume Next
        frmDebug.subWriteLogs(Color.Black, Now & " Drive to new destination: " & tmcDestination.X & ", " & tmcDestination.Y)
        ftnTransmitGotAKinect("set sensor on ", "OK", 1000)
        GotABotClass.subBotSpeedCalculations()
        ' The sequence counter restarts only outside SLAM, so SLAM keeps counting across drives.
        If Not boolSlam Then intDrivingSequenceNumber = 0
        If boolBotIsMoving Then tbpBotPose = ftnBotStop(tbpBotPose)
        subInitializeDrivingControl()
        ' With the last collision at -6, a first collision at step 0 gives 3 - 3 = 0 in the
        ' multiplier, which is clamped to 1.
        intLastCollisionSequenceNumber = -6
        boolCollisionDetectionEnable = True 'Enable collision interrupt.
        ' This check comes after the sensor has been switched on and detection enabled, so an
        ' early exit leaves both on.
        If boolStop Then
            MsgBox(" Please exit STOP mode first")
            Exit Sub
        End If
        subCheckForPause()
        timeDrivingStarted = Now
        If Not boolSlam Then ftnSendCommand("play phrase 'OK'")
        boolDrivingToDestination = True
        frmDock.subUnDock()
        ' Marks range data stale so the first forward obstacle check re-reads the sensors.
        boolRangeReadingsAreFresh = False
        subDrawDestination(tmcDestination)
        ' SLAM plans its own path; otherwise a path matrix is built and searched from the current
        ' location.
        If boolSlam Then
            Call ftnFindSlamPath()
        Else
            Call subGeneratePathMatrix()
            Call ftnFindPathToDestination(tmcDestination, tbpBotPose.Location)
        End If
        subDriveToDestinationLoop(tmcDestination)
        subSpeakDestinationSuccess(tmcDestination)
        ' Final status is set only when not docking, the dock menu is unchecked and the call is on
        ' the UI thread.
        If Not (GotABotClass.mnuDock.Checked) And Not (GotABotClass.InvokeRequired) And Not boolDock Then
            frmDebug.subWriteFinishedMessage()
            GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Black
            strStatusDriving = intDrivingSequenceNumber & " : Finished Driving "
        End If
        GotABotClass.subRedraw(tbpBotPose)
        boolDrivingToDestination = False
        ' The sensor stays on for SLAM and docking.
        If Not boolSlam And Not boolDock Then ftnTransmitGotAKinect("set sensor off ", "OK", 1000)
    End Sub

    ''' <summary>
    ''' Repeats single moves until the bot is within a third of its diameter of the goal, or a stop,
    ''' shutdown, blocked SLAM path or SLAM collision ends the drive.
    ''' </summary>
    Public Sub subDriveToDestinationLoop(ByVal tmcDestination As typeMapCoordinate)
        On Error Resume Next
        Dim boolNearWall As Boolean = False
        Dim boolPathStillClear As Boolean = True
        ' In SLAM, driving also ends when the destination cell is no longer 127 or a collision has
        ' set boolSlamCollision.
        Do While ftnDistanceBetweenLocations(tbpBotPose.Location, tmcDestination) > sngBotDiameter / 3 And Not boolStop And boolPathStillClear And Not boolShutDown And Not (boolSlam And (byteSlamRawMapArray(tmcDestination.X, tmcDestination.Y) <> 127 Or boolSlamCollision))
            subCheckForPause()
            If Not (GotABotClass.InvokeRequired) Then GotABotClass.StatusDriving.ForeColor = System.Drawing.Color.Black
            ' The pre-move pose is saved so ftnPostMovement can compare it with the result of the
            ' move.
            Dim tbpLastPose As typeBotPose = tbpBotPose
            Dim tmcTurnStep As typeMapCoordinate = ftnFindTurnLocation(tbpBotPose.Location, boolNearWall)
            tbpBotPose = ftnControlDriving(tbpBotPose, tmcTurnStep, strTypeOfMove, boolNearWall)
            tbpBotPose = ftnPostMovement(tbpBotPose, strTypeOfMove, tbpLastPose)
            subDoEventsIfMainThread()
            ' Re-confirms the pose once the uncertainty factor drops below 288, the flag that
            ' collision handling and turn-and-backup clear.
            If ftnPoseUncertaintyFactor(tbpBotPose) < 288 Then boolPoseConfirmedAfterCollision = True
            If boolSlam Then
                If Not ftnGoodLocalization() Then
                    subScanForLandMarks()
                End If
                ' A False result from SLAM replanning ends the loop at its next test.
                boolPathStillClear = ftnFindSlamPath()
            End If
            GotABotClass.subRedraw(tbpBotPose)
            ' Clears the shared move type so a value from this pass never carries into the next
            ' one.
            strTypeOfMove = ""
        Loop
    End Sub

    ''' <summary>
    ''' Says nothing in SLAM mode; while docking, only the lost phrase can be spoken.
    ''' </summary>
    Public Sub subSpeakDestinationSuccess(ByVal tmcDestination As typeMapCoordinate)
        If Not boolSlam Then
            ' With a diameter of 18, ending within 3 units is nailed it and within 6 is close
            ' enough.
            If Not boolDock And ftnDistanceBetweenLocations(tbpBotPose.Location, tmcDestination) <= sngBotDiameter / 6 Then
                ftnSendCommand("play phrase 'nailed it.'")
            ElseIf Not boolDock And ftnDistanceBetweenLocations(tbpBotPose.Location, tmcDestination) <= sngBotDiameter / 3 Then
                ftnSendCommand("play phrase 'close enough'")
            ElseIf Not boolDock And Not (GotABotClass.picStop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D) Then
                ftnSendCommand("play phrase 'By your command.'")
            ElseIf ftnIAmLost(tbpBotPose) And GotABotClass.picStop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D Then
                ftnSendCommand("play phrase 'I am completely lost.'")
            ElseIf Not boolDock Then
                ftnSendCommand("play phrase 'I give up'")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Performs one move toward tmcTurnStep and returns the new pose; strTypeOfMove returns the
    ''' kind of move made, and sngMoveDistanceOrAngle is left set to its length.
    ''' </summary>
    Public Function ftnControlDriving(ByVal tbpEstimatedPose As typeBotPose, ByVal tmcTurnStep As typeMapCoordinate, ByRef strTypeOfMove As String, ByVal boolNearWall As Boolean) As typeBotPose
        On Error Resume Next
        ' This local copy hides the global tbpBotPose, so the global pose changes only through the
        ' caller's assignment.
        Dim tbpBotPose As typeBotPose = tbpEstimatedPose
        Dim boolMovementOK As Boolean = True
        sngMoveDistanceOrAngle = 0
        Dim shortTempAngleOfTurn As Short
        ' shortTempAngleOfTurn is filled in as a side result; sngMoveDistanceOrAngle is always set
        ' to the straight-line distance, even for turns.
        strTypeOfMove = ftnTypeOfMove(tbpEstimatedPose.Location, tmcTurnStep, shortTempAngleOfTurn)
        sngMoveDistanceOrAngle = ftnDistanceBetweenLocations(tbpEstimatedPose.Location, tmcTurnStep)
        If boolStop Then
            strTypeOfMove = "Stop"
        ElseIf strTypeOfMove = "Fwd" Then
            ' A forward move forces a fresh range reading when the readings are stale; if
            ' avoidance fails, the bot backs up 6 inches below.
            If Not (ftnNoObstacles(tbpBotPose, strTypeOfMove, sngMoveDistanceOrAngle, Not boolRangeReadingsAreFresh)) Then
                boolMovementOK = ftnObstacleAvoided(tbpBotPose, strTypeOfMove, sngMoveDistanceOrAngle, True)
            End If
        End If
        If boolMovementOK And Not boolStop And Not boolShutDown Then
            Select Case strTypeOfMove
                Case "Turn"
                    shortTempAngleOfTurn = ftnConvertTo180(shortTempAngleOfTurn)
                    Dim sngRearDistanceIfJustHastilyTurned As Single = 0
                    'Check to see if it may be quicker to turn 180 and backup
                    If Math.Abs(shortTempAngleOfTurn) >= 135 Then
                        Dim boolTurnCounterClockwise As Boolean = False
                        ' The pose is rotated to the intended heading to ask where the next turn
                        ' point would be, then rotated back; that distance is what a reverse would
                        ' cover.
                        tbpBotPose.Orientation = ftnConvertTo360(tbpBotPose.Orientation + shortTempAngleOfTurn)
                        Dim tmcTurnLocation As typeMapCoordinate = ftnFindTurnLocation(tbpEstimatedPose.Location, boolTurnCounterClockwise)
                        tbpBotPose.Orientation = ftnConvertTo360(tbpBotPose.Orientation - shortTempAngleOfTurn)
                        sngRearDistanceIfJustHastilyTurned = ftnDistanceBetweenLocations(tbpEstimatedPose.Location, tmcTurnLocation)
                    End If
                    ' A normal turn is used for angles under 135 or when the reverse would exceed
                    ' 9 inches. Otherwise, a turn of 160 becomes a turn of -20 followed by backing
                    ' up.
                    If Math.Abs(shortTempAngleOfTurn) < 135 Or sngRearDistanceIfJustHastilyTurned > ftnInchesToMapUnits(9) Then
                        tbpBotPose = ftnBotTurn(tbpBotPose, shortTempAngleOfTurn, True)
                    Else
                        ' When docking near a pre-dock point that lies behind the bot, the backup
                        ' aims at that point instead.
                        If boolDock Then
                            Dim shortDockAngleOfTurn As Short = ftnConvertTo180(ftnAngleOfTurn(tbpBotPose.Location, frmDock.ftnPreDockLocation))
                            Dim sngDistanceToPreDockLocation As Single = ftnDistanceBetweenLocations(tbpBotPose.Location, frmDock.ftnPreDockLocation)
                            If sngDistanceToPreDockLocation < ftnInchesToMapUnits(9) And Math.Abs(shortDockAngleOfTurn) >= 135 Then
                                shortTempAngleOfTurn = ftnAngleDifference(tbpBotPose.Orientation, shortDockAngleOfTurn)
                                sngRearDistanceIfJustHastilyTurned = sngDistanceToPreDockLocation
                            End If
                        End If
                        frmDebug.subWriteLogs(Color.Red, Now & " ***** Turn and Backup: . ***************************")
                        ' Subtracting 180 points the rear at the target, so the negative forward
                        ' move reverses toward it.
                        tbpBotPose = ftnBotTurn(tbpBotPose, shortTempAngleOfTurn - 180, False)
                        boolPoseConfirmedAfterCollision = False
                        ' The move type is reported as Fwd so post-movement treats the result as
                        ' travel, not rotation.
                        strTypeOfMove = "Fwd"
                        tbpBotPose = ftnBotFwd(tbpBotPose, -sngRearDistanceIfJustHastilyTurned)
                    End If
                Case "Fwd"
                    ' Near a wall, a forward step is capped at half the maximum travel.
                    If boolNearWall And sngMoveDistanceOrAngle > sngMaxTravel / 2 Then sngMoveDistanceOrAngle = sngMaxTravel / 2
                    tbpBotPose = ftnBotFwd(tbpBotPose, sngMoveDistanceOrAngle)
                Case "Stop"
                    tbpBotPose = ftnBotStop(tbpBotPose)
            End Select
        ElseIf Not boolStop And Not boolShutDown Then
            frmDebug.subWriteLogs(Color.Red, Now & " ***** Obstacle detected.  Backing up. ***************************")
            ' The negative distance is also left in sngMoveDistanceOrAngle for use by the caller's
            ' post-movement step.
            sngMoveDistanceOrAngle = -ftnInchesToMapUnits(6)
            tbpBotPose = ftnBotFwd(tbpBotPose, sngMoveDistanceOrAngle)
        End If
        subDoEventsIfMainThread()
        Return tbpBotPose
    End Function

End Module
