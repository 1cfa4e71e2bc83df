' Drives the robot one move at a time and updates its pose estimate after each move, on real
' hardware or in simulation. ftnBotFwd and ftnBotTurn clamp the request, store it in shared
' globals and hand a command string to ftnExecuteMove. ftnExecuteMove sends the command, or steps
' the simulation, and rebuilds the pose from dead reckoning, odometry and any communication error.
' The caller then runs ftnPostMovement, which decides whether to relocalize, applies the compass,
' checks for a stuck turn and replans the path. The module fields count moves and turns between
' localizations, so call order matters.
Option Explicit On
Imports System.Math
Imports System.Diagnostics

Module modBotMovementControl

    ''' <summary>
    ''' Where the last localization placed the bot; ftnLocalizationNeeded relocalizes once the
    ''' estimate drifts more than sngBotDiameter * sngBotMovementAccuracy from this point.
    ''' </summary>
    Private tmcLastLocalizedPosition As typeMapCoordinate
    ''' <summary>
    ''' Changed only by ftnLocalizationNeeded: reset to 0 when it returns True, otherwise
    ''' incremented, so it counts calls rather than physical moves.
    ''' </summary>
    Private intMovementsSinceLocalization As Int16 = 0
    ''' <summary>
    ''' Raised by each ftnBotTurn and cleared by each ftnBotFwd, so it holds the length of the
    ''' current run of turns.
    ''' </summary>
    Private intConsecutiveTurnCounter As Int16 = 0

    ''' <summary>
    ''' Resets collision and localization bookkeeping, but only when no drive to a destination is in
    ''' progress, so a drive already under way keeps its counters.
    ''' </summary>
    Public Sub subInitializeDrivingControl()
        If Not boolDrivingToDestination Then
            intCollisions = 0
            boolPoseConfirmedAfterCollision = True
            tmcLastLocalizedPosition = tbpBotPose.Location
            intMovementsSinceLocalization = 0
            ftnPoseFromOdometry(tbpBotPose, tbpStartingPose)
            intConsecutiveTurnCounter = 0
        End If

    End Sub

    Public Function ftnBotStop(ByVal tbpEstimatedPose As typeBotPose) As typeBotPose
        strStatusDriving = intDrivingSequenceNumber & " : Stop: "
        GotABotClass.subUpdateStatusLine()

        ' A stop is sent to the hardware only while a move is in progress; otherwise the global
        ' tbpBotPose, not the argument, is advanced by zero-time dead reckoning.
        If boolBotIsMoving Then
            Return ftnExecuteMove(tbpEstimatedPose, "stop")
        Else
            Return ftnLocalizeUsingDeadReckoning(tbpBotPose, 0)
        End If
    End Function

    ''' <summary>
    ''' sngFwdDistance is ByRef, so the caller sees the corrected distance: 0 becomes 2 inches and
    ''' anything above sngMaxTravel is cut to it. Negative distances back up and are not capped.
    ''' </summary>
    Public Function ftnBotFwd(ByVal tbpEstimatedPose As typeBotPose, ByRef sngFwdDistance As Single) As typeBotPose
        On Error Resume Next
        strTypeOfMove = "Fwd"
        If sngFwdDistance = 0 Then
            sngFwdDistance = ftnInchesToMapUnits(2)
            frmDebug.subWriteLogs(Color.Red, Now & " ***** Path Failure:  Fwd 0 commanded ***************************")
        ElseIf sngFwdDistance > sngMaxTravel Then
            sngFwdDistance = sngMaxTravel
        End If

        ' A straight move keeps the heading, so ftnPostMovement's stuck check sees no commanded
        ' turn.
        sngExpectedOrientationAfterMove = tbpEstimatedPose.Orientation
        sngMoveDistanceOrAngle = sngFwdDistance 'Save global variable to reset after odometry check
        frmDebug.subWriteMoveStartLogFile(strTypeOfMove, sngMoveDistanceOrAngle)

        strStatusDriving = intDrivingSequenceNumber & " : Driving: Forward " & Int(sngMoveDistanceOrAngle)
        GotABotClass.subUpdateStatusLine()

        ' The distance goes into the command text as is, with an "i" or "cm" suffix chosen by
        ' strUnits.
        If strUnits = "inch" Then
            ftnBotFwd = ftnExecuteMove(tbpEstimatedPose, "move " & sngFwdDistance & " i")
        Else
            ftnBotFwd = ftnExecuteMove(tbpEstimatedPose, "move " & sngFwdDistance & " cm")
        End If

        ' A forward move ends any run of turns, which re-enables turning when
        ' boolRestrictConsecutiveTurns is set.
        intConsecutiveTurnCounter = 0
    End Function

    ''' <summary>
    ''' sngTurnAngle is ByRef and comes back normalized, truncated and possibly reversed. When
    ''' restricted turns have reached constMaxTurnsWithLocalization in a row, a 2-inch forward move
    ''' is made instead.
    ''' </summary>
    Public Function ftnBotTurn(ByVal tbpEstimatedPose As typeBotPose, ByRef sngTurnAngle As Single, ByVal boolRestrictConsecutiveTurns As Boolean) As typeBotPose
        On Error Resume Next

        strTypeOfMove = "Turn"
        sngMoveDistanceOrAngle = 0.0!

        If boolRestrictConsecutiveTurns And intConsecutiveTurnCounter >= constMaxTurnsWithLocalization Then
            strTypeOfMove = "Fwd"
            frmDebug.subWriteLogs(Color.Red, Now & " *********** Too many consecutive Turns - Moving forward instead ***************************")
            Return ftnBotFwd(tbpEstimatedPose, ftnInchesToMapUnits(2))
        End If


        ' Int floors instead of rounding toward zero, so a normalized -169.3 becomes -170.
        sngTurnAngle = Int(ftnConvertTo180(sngTurnAngle))
        ' Only turns wider than 135 degrees are checked for obstacles beside the body, which may
        ' make the bot go the other way round.
        If Abs(sngTurnAngle) > 135 Then
            sngTurnAngle = ftnTurnWithoutHittingTail(tbpEstimatedPose, sngTurnAngle)
        End If

        sngMoveDistanceOrAngle = sngTurnAngle 'Save global variable to check in odometry
        frmDebug.subWriteMoveStartLogFile(strTypeOfMove, sngTurnAngle)

        strStatusDriving = intDrivingSequenceNumber & " : Driving: Turn " & sngTurnAngle
        GotABotClass.subUpdateStatusLine()
        ' Stored for ftnPostMovement, which measures the commanded turn from this heading after
        ' ftnExecuteMove has cleared sngMoveDistanceOrAngle.
        sngExpectedOrientationAfterMove = ftnConvertTo360(tbpEstimatedPose.Orientation + sngTurnAngle)
        ftnBotTurn = ftnExecuteMove(tbpEstimatedPose, "move " & sngTurnAngle & " degrees")

        intConsecutiveTurnCounter += 1

    End Function

    ''' <summary>
    ''' Probes cells on both sides of the bot, on the +90 and -90 directions, from sngBotRadius out
    ''' to one diameter plus 2 inches in 2-inch steps. Each probe also checks the point sngBotRadius
    ''' behind it. The scan stops at the first distance where either side is occupied.
    ''' </summary>
    Public Function ftnTurnWithoutHittingTail(ByVal tbpEstimatedPose As typeBotPose, ByVal sngTurnAngle As Single) As Single
        Dim boolCornerMarked As Boolean = False
        Dim boolCornerMarkedMinus As Boolean = False
        Dim tmcTurnCorner As typeMapCoordinate
        For position As Integer = sngBotRadius To sngBotDiameter + ftnInchesToMapUnits(2) Step ftnInchesToMapUnits(2)
            tmcTurnCorner = ftnLocationFromPossibleBotPose(tbpEstimatedPose, 90, position)
            boolCornerMarked = boolOccupiedCell(tmcTurnCorner.X, tmcTurnCorner.Y)
            If Not boolCornerMarked Then
                tmcTurnCorner = ftnLocationFromLocation(tmcTurnCorner, ftnConvertTo360(tbpEstimatedPose.Orientation - 180), sngBotRadius)
                boolCornerMarked = boolOccupiedCell(tmcTurnCorner.X, tmcTurnCorner.Y)
            End If
            tmcTurnCorner = ftnLocationFromPossibleBotPose(tbpEstimatedPose, -90, position)
            boolCornerMarkedMinus = boolOccupiedCell(tmcTurnCorner.X, tmcTurnCorner.Y)
            If Not boolCornerMarkedMinus Then
                tmcTurnCorner = ftnLocationFromLocation(tmcTurnCorner, ftnConvertTo360(tbpEstimatedPose.Orientation - 180), sngBotRadius)
                boolCornerMarkedMinus = boolOccupiedCell(tmcTurnCorner.X, tmcTurnCorner.Y)
            End If
            If boolCornerMarked Or boolCornerMarkedMinus Then Exit For
        Next
        ' If only the +90 side is blocked, a negative turn becomes the same heading change in the
        ' positive direction, e.g. -150 becomes 210. If only the -90 side is blocked, 150 becomes
        ' -210. If both or neither are blocked, the angle is unchanged.
        If boolCornerMarked And Not boolCornerMarkedMinus And sngTurnAngle < 0 Then
            Return 360 + sngTurnAngle
        ElseIf boolCornerMarkedMinus And Not boolCornerMarked And sngTurnAngle > 0 Then
            Return -(360 - sngTurnAngle)
        Else
            Return sngTurnAngle
        End If
    End Function

    Public Function ftnExecuteMove(ByVal tbpEstimatedPose As typeBotPose, ByVal strCommand As String) As typeBotPose
        On Error Resume Next

        ' The input pose is returned unchanged on shutdown or when neither branch applies.
        ftnExecuteMove = tbpEstimatedPose
        subDoEventsIfMainThread()

        If boolSimulatedMovement Then
            ' In simulation the starting pose must be set before ftnSimulatedExecuteMove, whose
            ' loop measures progress from it.
            tbpStartingPose = tbpEstimatedPose
            If strCommand <> "stop" Then intDrivingSequenceNumber = intDrivingSequenceNumber + 1
            Return ftnSimulatedExecuteMove(tbpEstimatedPose, strCommand)
        End If

        If Not boolShutDown Then

            ' A pending boolStop interrupts a running move even when the command is not "stop".
            If (boolStop Or strCommand = "stop") And boolBotIsMoving Then
                Dim strResponse As String = ftnSendCommand("stop")
                boolBotIsMoving = False

                ftnExecuteMove = ftnLocalizeUsingDeadReckoning(tbpEstimatedPose, 0)
                '================Update position and uncertainty sources in Debug window====================
                frmDebug.WritePose("       Pose Derived From Dead Reckoning", ftnExecuteMove)
                ' Dead reckoning comes first, then odometry measured from tbpStartingPose, then
                ' the com-error check. That check reads tbpStartingPose and
                ' sngMoveDistanceOrAngle, so both must still hold the move's values here.
                ftnExecuteMove = ftnPoseFromOdometry(ftnExecuteMove, tbpStartingPose)
                ftnExecuteMove = ftnCheckForMoveComError(ftnExecuteMove, strResponse)
                ' An interrupted move is less certain: location uncertainty grows by 5 inches per
                ' axis, in grid cells, and heading uncertainty grows by 3 degrees.
                ftnExecuteMove.LocationUncertainty.X = ftnExecuteMove.LocationUncertainty.X + ftnInchesToMapUnits(5) / sngGridSize
                ftnExecuteMove.LocationUncertainty.Y = ftnExecuteMove.LocationUncertainty.Y + ftnInchesToMapUnits(5) / sngGridSize
                ftnExecuteMove.OrientationUncertainty = ftnExecuteMove.OrientationUncertainty + 3


                sngMoveDistanceOrAngle = 0.0!
                ' The next move's odometry is measured from the pose where the bot stopped.
                tbpStartingPose = ftnExecuteMove
                boolLookAtMe = False
                subWait(50)
                frmDebug.subWriteLogs(Color.Red, Now & " ************************ STOP commanded  ********************************")
                ' Clearing boolPoseConfirmedAfterCollision makes the next ftnLocalizationNeeded
                ' call return True.
                If boolCollisionPredicted Then
                    frmDebug.subWriteLogs(Color.Red, Now & "                (Collision was predicted)")
                    ftnSendCommand("play phrase 'Emergency Stop.  '")
                    boolPoseConfirmedAfterCollision = False
                    subWait(50)
                End If
                subWait(50)
                boolCollisionPredicted = False

            ElseIf (strTypeOfMove = "Fwd" Or strTypeOfMove = "Turn") And Not boolStop And Not boolShutDown Then

                ' Set before sending so that odometry and the com-error check measure from the
                ' pose at the start of this move.
                tbpStartingPose = tbpEstimatedPose
                ' boolBotIsMoving is True only for the duration of ftnSendCommand, which lets a
                ' stop issued during the call reach the branch above.
                boolBotIsMoving = True
                Dim strResponse As String = ftnSendCommand(strCommand)
                boolBotIsMoving = False

                '================Update position and uncertainty sources in Debug window====================
                ftnExecuteMove = ftnLocalizeUsingDeadReckoning(ftnExecuteMove, 0)
                frmDebug.WritePose("       Pose Derived From Dead Reckoning", ftnExecuteMove)
                ftnExecuteMove = ftnPoseFromOdometry(ftnExecuteMove, tbpStartingPose)
                ftnExecuteMove = ftnCheckForMoveComError(ftnExecuteMove, strResponse)

                ' Cleared only after ftnCheckForMoveComError has used it to size the uncertainty
                ' increase.
                sngMoveDistanceOrAngle = 0.0!
                tbpStartingPose = ftnExecuteMove

                subWait(50)
                intDrivingSequenceNumber = intDrivingSequenceNumber + 1

                subDoEventsIfMainThread()
                frmDebug.subWriteLogs(Color.Green, Now & " ----------------------  Movement Complete  ---------------------------------------")


            End If

            ' Runs after either branch, so range readings are marked stale after every real move
            ' or stop.
            If boolEnableLocalizationWhileMoving Then subEndImageRecognition()
            boolRangeReadingsAreFresh = False
            subDoEventsIfMainThread()


        End If

    End Function

    ''' <summary>
    ''' Call after each move with the pose from before it. In simulation, uncertainty is reset to
    ''' the starting values, so simulated runs do not accumulate error.
    ''' </summary>
    Public Function ftnPostMovement(ByVal tbpEstimatedPose As typeBotPose, ByVal strTypeOfMove As String, ByVal tbpStartingBotpose As typeBotPose) As typeBotPose
        On Error Resume Next

        ftnPostMovement = tbpEstimatedPose

        If boolSimulatedMovement Then
            If boolCollisionDetected Then
                ftnPostMovement = ftnCollisionRecovery(tbpEstimatedPose)
            Else
                ftnPostMovement.LocationUncertainty = tbpStartingBotpose.LocationUncertainty
                ftnPostMovement.OrientationUncertainty = tbpStartingBotpose.OrientationUncertainty

                ' Replanning happens only when the path cost at the new cell is below
                ' constDestinationCost.
                If intPathArray(tbpEstimatedPose.Location.X, tbpEstimatedPose.Location.Y) < constDestinationCost Then
                    If boolSlam Then
                        ftnFindSlamPath()
                    Else
                        subGeneratePathMatrix()
                        ftnFindPathToDestination(tmcDestination, tbpEstimatedPose.Location)
                    End If
                End If
            End If
        ElseIf Not boolShutDown Then
            If boolCollisionDetected Then
                ftnPostMovement = ftnCollisionRecovery(tbpEstimatedPose)
                boolRangeReadingsAreFresh = False
            ElseIf ftnLocalizationNeeded(tbpEstimatedPose, tbpStartingBotpose) Then
                ftnPostMovement = ftnLocalize_Top(tbpEstimatedPose)

                ' Updates the reference point for the distance test in ftnLocalizationNeeded.
                tmcLastLocalizedPosition = ftnPostMovement.Location
                boolRangeReadingsAreFresh = True
            Else
                boolRangeReadingsAreFresh = False
            End If

            ' Compass, then orientation check, then stuck test, then lost recovery, each taking
            ' the previous result, so later steps see the corrected heading.
            ftnPostMovement = ftnCompassUpdate(ftnPostMovement)
            ftnPostMovement = ftnOrientationCheck(ftnPostMovement, tbpEstimatedPose)
            ' Afterwards the compass uncertainty is set far above any normal pose uncertainty, so
            ' ftnCompassUpdate will not reuse this reading until intCompassUncertainty is set
            ' again.
            intCompassUncertainty = 5555

            ' ftnExecuteMove has cleared sngMoveDistanceOrAngle, so the commanded turn is taken from
            ' the heading ftnBotTurn expected.
            If ftnAmIStuck(ftnPostMovement, strTypeOfMove, ftnAngleDifference(sngExpectedOrientationAfterMove, tbpStartingBotpose.Orientation), tbpStartingBotpose) Then
                ftnPostMovement = ftnGetUnStuck(ftnPostMovement, strTypeOfMove)
            End If

            ftnPostMovement = ftnLostRecoveryTop(ftnPostMovement)


            If intPathArray(ftnPostMovement.Location.X, ftnPostMovement.Location.Y) < constDestinationCost Then
                subGeneratePathMatrix()
            End If
            ftnFindPathToDestination(tmcDestination, ftnPostMovement.Location)

        End If

        ' Sent on every call, including simulation and shutdown.
        ftnSendCommand("battery")

    End Function

    Public Function ftnCompassUpdate(ByVal tbpEstimatedPose As typeBotPose) As typeBotPose
        On Error Resume Next

        ftnCompassUpdate = tbpEstimatedPose
        ' The compass heading replaces the estimate only when it is at least as certain and the
        ' bot is not lost.
        If intCompassUncertainty <= tbpEstimatedPose.OrientationUncertainty And Not ftnIAmLost(tbpEstimatedPose) Then
            ftnCompassUpdate.OrientationUncertainty = intCompassUncertainty
            ftnCompassUpdate.Orientation = intCompassOrientation
            frmDebug.WritePose("       Pose Derived From Compass       ", ftnCompassUpdate)
            subDoEventsIfMainThread()
        End If
    End Function

    Public Function ftnCheckForMoveComError(ByVal tbpEstimatedPose As typeBotPose, ByVal strResponse As String) As typeBotPose
        On Error Resume Next

        ftnCheckForMoveComError = tbpEstimatedPose


        ' InStr returns the match position, and any nonzero position counts as True.
        If InStr(strResponse, "com error") Then
            ' On error the move is treated as half done from the starting pose: each axis gains
            ' half the commanded amount in grid cells. For example, 20 units on a 5-unit grid adds
            ' 2 cells per axis.
            tbpStartingPose.LocationUncertainty.X = tbpStartingPose.LocationUncertainty.X + sngMoveDistanceOrAngle / 2 / sngGridSize
            tbpStartingPose.LocationUncertainty.Y = tbpStartingPose.LocationUncertainty.Y + sngMoveDistanceOrAngle / 2 / sngGridSize
            If strTypeOfMove = "Turn" Then tbpStartingPose.OrientationUncertainty = tbpStartingPose.OrientationUncertainty + (sngMoveDistanceOrAngle / 2)
            ' Returns the pre-move pose with the inflated uncertainty, discarding the pose
            ' computed from the move.
            ftnCheckForMoveComError = tbpStartingPose
            ftnSendCommand("play phrase 'Communication error.  '")
            frmDebug.subWriteLogs(Color.Red, "  ")
            frmDebug.subWriteLogs(Color.Red, Now & " **************  Communication Error during movement.  ' *****************************")
            frmDebug.subWriteLogs(Color.Red, "  ")
        End If

    End Function


    Public Function ftnSimulatedExecuteMove(ByVal tbpEstimatedPose As typeBotPose, ByVal strCommand As String) As typeBotPose
        On Error Resume Next
        ftnSimulatedExecuteMove = tbpEstimatedPose

        frmDebug.subDebugLog(Color.Black, ">: " & strCommand)
        ' The start-of-move delay is zeroed during simulation and restored at the end.
        Dim sngSavedStartOfMoveDelay As Single = sngStartOfMoveDelay
        sngStartOfMoveDelay = 0.0!

        subDoEventsIfMainThread()
        timeMoveCommandSent = Now

        If strCommand = "stop" Then
            sngMoveDistanceOrAngle = 0.0!
            strTypeOfMove = ""
        Else
            ' Steps the pose by dead reckoning until the turn is within 0.5 degrees of the
            ' commanded angle, or the forward move is within one grid cell of the commanded
            ' distance. It also ends on stop or shutdown. For example, Fwd 30 on a 5-unit grid
            ' stops once more than 25 units are covered.
            Do While (strTypeOfMove = "Turn" And Abs(ftnConvertTo180(sngMoveDistanceOrAngle)) - 0.5 >= Abs(ftnAngleDifference(tbpStartingPose.Orientation, ftnSimulatedExecuteMove.Orientation)) Or strTypeOfMove = "Fwd" And Abs(sngMoveDistanceOrAngle) - sngGridSize >= ftnDistanceBetweenLocations(tbpStartingPose.Location, ftnSimulatedExecuteMove.Location)) And Not boolStop And Not boolShutDown
                boolBotIsMoving = True
                subDoEventsIfMainThread()
                If strTypeOfMove = "Fwd" Then subEraseOldBotLocation(tbpEstimatedPose.Location)

                ftnSimulatedExecuteMove = ftnLocalizeUsingDeadReckoning(ftnSimulatedExecuteMove, 0)

                subDrawBot(ftnSimulatedExecuteMove)

            Loop
        End If
        sngMoveDistanceOrAngle = 0.0!
        boolBotIsMoving = False
        boolCollisionPredicted = False
        sngStartOfMoveDelay = sngSavedStartOfMoveDelay
        subDoEventsIfMainThread()


    End Function

    ''' <summary>
    ''' Each call updates intMovementsSinceLocalization, so call it exactly once per move.
    ''' Simulation and shutdown never localize, and SLAM always does.
    ''' </summary>
    Public Function ftnLocalizationNeeded(ByVal tbpEstimatedPose As typeBotPose, ByVal tbpStartingBotpose As typeBotPose) As Boolean
        Dim boolLocalizationNeeded As Boolean = False
        If boolSimulatedMovement Or boolShutDown Then
            boolLocalizationNeeded = False
        ElseIf boolSlam Then
            boolLocalizationNeeded = True
        Else
            ' After more than constMaxTurnsWithLocalization turns in a row, it returns False and
            ' the move is still counted.
            If intConsecutiveTurnCounter > constMaxTurnsWithLocalization Then GoTo Terminate
            ' Tests run in order, and the first match wins. More than two moves since
            ' localization, or an unconfirmed pose after a collision, forces localization. So do
            ' two moves with heading uncertainty above 15 degrees or location uncertainty above 15
            ' inches, a turn of 45 degrees or more, or drift from the last fix.
            If intMovementsSinceLocalization > 2 Then
                boolLocalizationNeeded = True
            ElseIf Not boolPoseConfirmedAfterCollision Then
                boolLocalizationNeeded = True
            ElseIf intMovementsSinceLocalization >= 2 And (tbpEstimatedPose.OrientationUncertainty > 15 Or tbpEstimatedPose.LocationUncertainty.X > ftnInchesToMapUnits(15) / sngGridSize Or tbpEstimatedPose.LocationUncertainty.Y > ftnInchesToMapUnits(15) / sngGridSize) Then
                boolLocalizationNeeded = True
            ElseIf Abs(ftnAngleDifference(tbpStartingBotpose.Orientation, tbpEstimatedPose.Orientation)) >= 45 Then
                boolLocalizationNeeded = True
            ElseIf ftnDistanceBetweenLocations(tmcLastLocalizedPosition, tbpEstimatedPose.Location) > sngBotDiameter * sngBotMovementAccuracy Then
                boolLocalizationNeeded = True
            ElseIf ftnNearWallFront(tbpEstimatedPose.Location) And (tbpEstimatedPose.LocationUncertainty.X > ftnInchesToMapUnits(13) / sngGridSize Or tbpEstimatedPose.LocationUncertainty.Y > ftnInchesToMapUnits(13) / sngGridSize Or tbpEstimatedPose.OrientationUncertainty > 18) Then
                boolLocalizationNeeded = True
            ElseIf tbpEstimatedPose.LocationUncertainty.X > ftnInchesToMapUnits(16) / sngGridSize Or tbpEstimatedPose.LocationUncertainty.Y > ftnInchesToMapUnits(16) / sngGridSize Or tbpEstimatedPose.OrientationUncertainty > 22 Then
                boolLocalizationNeeded = True
            End If
        End If
Terminate:
        If boolLocalizationNeeded Then
            intMovementsSinceLocalization = 0
        Else
            intMovementsSinceLocalization += 1
        End If
        Return boolLocalizationNeeded
    End Function

    ''' <summary>
    ''' Only turns are judged. A turn counts as stuck when the measured heading change falls short
    ''' of the commanded angle minus both orientation uncertainties. For example, commanded 90 with
    ''' uncertainties 5 and 10 gives a threshold of 75, so a measured 60 means stuck.
    ''' </summary>
    Public Function ftnAmIStuck(ByVal tbpEstimatedPose As typeBotPose, ByVal strTypeOfMove As String, ByVal sngMoveDistance As Single, ByVal tbpStartingBotpose As typeBotPose) As Boolean
        On Error Resume Next
        Dim boolStuck As Boolean = False

        If strTypeOfMove = "Turn" Then
            If Abs(ftnAngleDifference(tbpStartingBotpose.Orientation, tbpEstimatedPose.Orientation)) < Abs(ftnConvertTo180(sngMoveDistance)) - tbpStartingBotpose.OrientationUncertainty - tbpEstimatedPose.OrientationUncertainty Then
                boolStuck = True
                ftnSendCommand("play phrase 'I am stuck'")
                frmDebug.subWriteLogs(Color.Black, Now & "    |||||||||||  I'm stuck  |||||||||||")
            End If
        End If


        Return boolStuck
    End Function

    ''' <summary>
    ''' Backs away from the failed motion and then partly returns: after a turn, 6 inches forward
    ''' then 2 back; after a forward move, 6 back then 2 forward. These ftnBotFwd calls also clear
    ''' the consecutive-turn counter.
    ''' </summary>
    Public Function ftnGetUnStuck(ByVal tbpEstimatedPose As typeBotPose, ByVal strTypeOfMove As String) As typeBotPose
        On Error Resume Next
        ftnGetUnStuck = tbpEstimatedPose

        If Not boolStop And Not boolShutDown Then

            subDoEventsIfMainThread()

            If strTypeOfMove = "Turn" Then
                ftnGetUnStuck = ftnBotFwd(tbpEstimatedPose, ftnInchesToMapUnits(6))
                ftnGetUnStuck = ftnBotFwd(ftnGetUnStuck, -ftnInchesToMapUnits(2))
            ElseIf strTypeOfMove = "Fwd" Then
                ftnGetUnStuck = ftnBotFwd(tbpEstimatedPose, -ftnInchesToMapUnits(6))
                ftnGetUnStuck = ftnBotFwd(ftnGetUnStuck, ftnInchesToMapUnits(2))
            End If

            subDoEventsIfMainThread()

        End If

    End Function


End Module
