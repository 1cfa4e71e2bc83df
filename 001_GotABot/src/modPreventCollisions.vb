' Runs as a background polling loop that watches forward moves and raises evntCollisionPredicted
' when an obstacle lies within a speed-scaled stopping range of the rest of the move.
' subPreventCollisions returns only after boolShutDown is set. It reads shared state set
' elsewhere: boolBotIsMoving, strTypeOfMove, tbpStartingPose and sngMoveDistanceOrAngle. For
' forward moves it calls modObstacle.ftnObstacleVectorTop with fresh readings on each pass. During
' turns it only refreshes Kinect range data.
Imports System.Threading

Module modPreventCollisions

    Public Class classObstacleMoving

        Public Event evntCollisionPredicted()

        Public Sub subPreventCollisions()

            On Error Resume Next

            Dim intReadingCount As Short
            Dim sngRangeAhead As Single
            Dim trvObstacleVector As typeRangeVector
            Dim tbpPose As typeBotPose
            Dim sngStopRange As Single
            Dim sngStopRangeFudgeFactor As Single
            Dim boolReportCollision As Boolean
            Dim sngRemainingMoveDistance As Single

            ' Both ranges are computed once and scale linearly with velocity. At 50 the stop range
            ' is 40 inches and the margin is 6 inches; at 25 they are 20 and 3 inches.
            sngStopRange = ftnInchesToMapUnits(40) * sngBotLinearVelocity / 50
            sngStopRangeFudgeFactor = ftnInchesToMapUnits(6) * sngBotLinearVelocity / 50

            intReadingCount = 0
            tbpPose = tbpBotPose                                    'Initialize for first reading
            sngRangeAhead = 0                                    'Initialize for first reading
            boolReportCollision = False

            Do While Not boolShutDown

                Do While boolBotIsMoving And Not boolSimulatedMovement And Not boolStop And Not boolShutDown

                    intReadingCount += 1

                    If strTypeOfMove = "Fwd" Then

                        'Get position and time together as close as possible
                        tbpPose = ftnLocalizeUsingDeadReckoning(tbpPose, 0)

                        ' The remaining distance is the commanded distance minus progress from the
                        ' starting pose. Once it falls to the margin or below, no scan is made, so
                        ' the last few inches go unchecked.
                        sngRemainingMoveDistance = sngMoveDistanceOrAngle - ftnDistanceBetweenLocations(tbpStartingPose.Location, tbpPose.Location)
                        If sngRemainingMoveDistance > sngStopRangeFudgeFactor Then

                            'Look ahead along the rest of the move.  If anything close is there, raise the collision event and wait for the motors to stop.
                            trvObstacleVector = modObstacle.ftnObstacleVectorTop(tbpPose, sngRemainingMoveDistance, True)
                            sngRangeAhead = modObstacle.ftnObstacleForwardDistance(trvObstacleVector)

                            ' Fires only when the obstacle is both inside the remaining move and
                            ' inside the stop range.
                            If sngRangeAhead < sngRemainingMoveDistance And sngRangeAhead < sngStopRange And sngRemainingMoveDistance > sngStopRangeFudgeFactor And boolBotIsMoving Then
                                RaiseEvent evntCollisionPredicted()
                                subWait(100)
                                ' Waits here until the motors report stopped, so one obstacle
                                ' raises the event once per move rather than every 100 ms.
                                Do While boolBotIsMoving And Not boolStop And Not boolShutDown : Thread.Sleep(100) : Loop
                                Thread.Sleep(100)
                            End If

                        End If

                    ElseIf strTypeOfMove = "Turn" Then

                        ftnGetKinectRangeData()
                        Thread.Sleep(100)

                    End If

                    Thread.Sleep(100)

                Loop

                If intReadingCount > 0 Then
                    If strTypeOfMove = "Fwd" And boolDebugObstacle Then frmDebug.subWriteLogs(Color.Black, "        (Checked for Obstacles " & intReadingCount & " times)")
                End If
                intReadingCount = 0

                Thread.Sleep(250)

            Loop

        End Sub

    End Class

End Module
