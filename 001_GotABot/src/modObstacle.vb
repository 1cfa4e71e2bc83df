Module modObstacle

    Public Function ftnObstacleAvoided(ByRef tbpEstimatedPose As typeBotPose, strTypeOfMove As String, ByRef sngFwdDistance As Single, boolGetNewKinecteadings As Boolean) As Boolean
        'Returns FALSE if an unavoidable obstacle exists in front of the bot. 
        'Otherwise it turns the bot if nessassary so that it can travel the requested distance (sngFwdDistance) and returns TRUE.
        'OR returns TRUE if boolSimulatedMovement is true
        'OR returns TRUE if no obstacle sensor is enabled. 

        On Error Resume Next
        Dim trvObstacleVector As typeRangeVector
        Dim tmcObstacleLocation As typeMapCoordinate
        Dim intTurnCount As Short
        Dim sngForwardDistanceToObstacle As Single
        Dim boolLeftTurn As Boolean

        ftnObstacleAvoided = True

        ' Only forward moves are checked. Turns, simulated moves and bots with no obstacle sensor
        ' always return TRUE unchanged.
        If Not strTypeOfMove = "Fwd" Then Exit Function
        If Not (classGotAKinectClient.Connected Or boolEnableEvolutionIR_ER1 Or boolRangersAreEnabled) Then Exit Function
        If boolSimulatedMovement Then Exit Function

        boolLeftTurn = False
        intTurnCount = 0
        Do

            If intTurnCount = 0 Then
                trvObstacleVector = ftnObstacleVectorTop(tbpEstimatedPose, sngFwdDistance, boolGetNewKinecteadings)
            Else                               'intTurnCount > 0
                ' After a turn the old readings point the wrong way, so fresh readings are always
                ' taken.
                trvObstacleVector = ftnObstacleVectorTop(tbpEstimatedPose, sngFwdDistance, True)
            End If

            sngForwardDistanceToObstacle = ftnObstacleForwardDistance(trvObstacleVector)
            If sngForwardDistanceToObstacle < sngFwdDistance Then

                '*********************************   Need to turn the bot to avoid obstacle

                modIF_BotTop.ftnSendCommand("play phrase 'Oh Oh. Obstacle Detected'")
                frmDebug.subWriteLogs(Color.Green, intDrivingSequenceNumber & ": ")
                frmDebug.subWriteLogs(Color.Green, intDrivingSequenceNumber & ":#########################  Obstacle Detected  ##################################### ")
                frmDebug.subWriteLogs(Color.Green, "               Obstacle Vector =" & trvObstacleVector.sngRange & " @ " & trvObstacleVector.sngAngle & " degrees")

                subDoEventsIfMainThread()

                ' An obstacle more than 18 inches ahead is not turned around. The move is
                ' shortened to stop 12 inches short of it: 30 inches ahead gives an 18 inch move.
                ' On the first pass the return value stays TRUE with this shorter distance.
                If sngForwardDistanceToObstacle > ftnInchesToMapUnits(18) Then
                    tmcObstacleLocation = ftnLocationFromPossibleBotPose(tbpEstimatedPose, trvObstacleVector)
                    subDrawSmallPurpleCircle(tmcObstacleLocation)

                    sngFwdDistance = sngForwardDistanceToObstacle - ftnInchesToMapUnits(12)
                Else
                    'If the obstacle vector does not allow a forward fit to robot diameter pass, then turn
                    ftnObstacleAvoided = False

                    tmcObstacleLocation = ftnLocationFromPossibleBotPose(tbpEstimatedPose, trvObstacleVector)
                    subDrawSmallPurpleCircle(tmcObstacleLocation)

                    tbpEstimatedPose = ftnLocalize_Top(tbpEstimatedPose)
                    ' On the first pass the turn goes away from the obstacle's side. On later
                    ' passes it keeps turning left only if the last turn was left; otherwise it
                    ' turns right.
                    If (ftnConvertTo180(trvObstacleVector.sngAngle) < 0 And intTurnCount = 0) _
                        Or (boolLeftTurn And intTurnCount > 0) Then

                        '*********************************   Obstacle on the right, so turn left
                        boolLeftTurn = True
                        strStatusDriving = intDrivingSequenceNumber & ":  Avoiding Obstacle - Turning Left"
                        GotABotClass.subUpdateStatusLine()
                        frmDebug.subWriteLogs(Color.Green, intDrivingSequenceNumber & ": " & "Avoiding Obstacle - Turning Left")
                        ' Closer obstacles and later attempts give larger turns. A range of 24
                        ' inches on the second pass gives 10*(12/24) + 10 = 15 degrees. A range
                        ' under the bot radius (an IR hit gives 0) counts as the radius.
                        tbpEstimatedPose = ftnBotTurn(tbpEstimatedPose, 10 * (ftnInchesToMapUnits(12) / ftnMaxValue(trvObstacleVector.sngRange, sngBotRadius)) + intTurnCount * 10, False)
                    Else
                        '*********************************   Obstacle on the left or same poitn twice, so turn Right

                        boolLeftTurn = False
                        ' Right turns use a larger base factor than left turns. A range of 24
                        ' inches on the first pass gives -7.5 degrees.
                        tbpEstimatedPose = ftnBotTurn(tbpEstimatedPose, -15 * (ftnInchesToMapUnits(12) / ftnMaxValue(trvObstacleVector.sngRange, sngBotRadius)) - intTurnCount * 10, False)
                        strStatusDriving = intDrivingSequenceNumber & ":  Avoiding Obstacle - Turning Right"
                        GotABotClass.subUpdateStatusLine()
                        frmDebug.subWriteLogs(Color.Green, intDrivingSequenceNumber & ": " & "Avoiding Obstacle - Turning Right")
                    End If

                    ' A collision already flagged is not checked again, but recovery runs on every
                    ' pass while the flag is set.
                    If Not boolCollisionDetected Then boolCollisionDetected = ftnCheckForCollision()
                    If boolCollisionDetected Then
                        tbpEstimatedPose = ftnCollisionRecovery(tbpEstimatedPose)
                    End If

                    ' Each turn halves the requested distance, so the following check looks less
                    ' far ahead.
                    sngFwdDistance = sngFwdDistance / 2
                    tbpEstimatedPose = ftnLocalize_Top(tbpEstimatedPose)
                End If
            Else
                ftnObstacleAvoided = True
            End If

            subDoEventsIfMainThread()
            intTurnCount += 1
        Loop Until ftnObstacleAvoided _
            Or intTurnCount >= 3 _
            Or boolSlam _
            Or boolStop _
            Or boolShutDown

        strTypeOfMove = "Fwd"

        ' Under SLAM this function also makes the forward move and relocalizes. The caller must
        ' not move the bot again.
        If boolSlam And ftnObstacleAvoided Then
            tbpEstimatedPose = ftnBotFwd(tbpEstimatedPose, sngFwdDistance)
            tbpEstimatedPose = ftnLocalize_Top(tbpEstimatedPose)
        End If

    End Function

    Public Function ftnNoObstacles(tbpEstimatedPose As typeBotPose, strTypeOfMove As String, ByRef sngFwdDistance As Single, boolGetNewKinecteadings As Boolean) As Boolean
        'Returns FALSE if an unavoidable obstacle exists in front of the bot. 
        'OR returns TRUE if boolSimulatedMovement is true
        'OR returns TRUE if no obstacle sensor is enabled. 
        On Error Resume Next

        Dim trvObstacleVector As typeRangeVector
        Dim sngForwardDistanceToObstacle As Single

        ftnNoObstacles = True

        If Not strTypeOfMove = "Fwd" Then Exit Function
        If Not (classGotAKinectClient.Connected Or boolEnableEvolutionIR_ER1 Or boolRangersAreEnabled) Then Exit Function
        If boolSimulatedMovement Then Exit Function

        trvObstacleVector = ftnObstacleVectorTop(tbpEstimatedPose, sngFwdDistance, boolGetNewKinecteadings)
        sngForwardDistanceToObstacle = ftnObstacleForwardDistance(trvObstacleVector)

        ' A single check with no turning. An obstacle at exactly the requested distance counts as
        ' blocking.
        ftnNoObstacles = sngForwardDistanceToObstacle > sngFwdDistance

    End Function

    Public Function ftnObstacleVectorTop(tbpEstimatedPose As typeBotPose, sngFwdDistance As Single, boolGetNewReadings As Boolean) As typeRangeVector
        On Error Resume Next
        Dim trvObstacleVector As typeRangeVector
        Dim trvObstacleVectorKinect As typeRangeVector
        Dim trvObstacleVectorMap As typeRangeVector
        Dim trvClosestRangerObstacleVector As typeRangeVector
        Dim strBuffer() As String    'Used to clean up the responses from the sense all command

        trvObstacleVector.sngAngle = 0
        ' No obstacle is shown as a far range straight ahead, so its forward distance never
        ' blocks.
        trvObstacleVector.sngRange = 99999

        ' The ER1 IR sensors and rangers are skipped while the bot moves with the Kinect
        ' connected; only the Kinect and the map are checked then.
        If boolER1Selected And Not (boolBotIsMoving And classGotAKinectClient.Connected) Then

            If boolEnableEvolutionIR_ER1 Then

                strBuffer = ftnER1_Communicate("sense all", vbCrLf, 1500).Split(Chr(13))
                strBuffer = strBuffer(0).Split(Chr(32))
                ' Only the first line of the reply is parsed. It must start with OK and hold at
                ' least ten space-separated fields, or the IR sensors are ignored.
                If strBuffer(0) = "OK" And UBound(strBuffer) >= 9 Then

                    'Forward IR sensor
                    If Val(strBuffer(1)) >= intEvolution_IR_Threshold Then
                        ' An IR hit has range 0, so its forward distance is minus the bot radius
                        ' and it always blocks. When sensors tie, left wins over right and right
                        ' over forward, because the comparisons use >=.
                        trvObstacleVector.sngRange = 0
                        trvObstacleVector.sngAngle = 45
                    End If

                    'Right IR sensor
                    If Val(strBuffer(4)) >= intEvolution_IR_Threshold And Val(strBuffer(4)) >= Val(strBuffer(1)) Then
                        trvObstacleVector.sngRange = 0
                        trvObstacleVector.sngAngle = 0
                    End If

                    'Left IR sensor
                    If Val(strBuffer(7)) >= intEvolution_IR_Threshold And Val(strBuffer(7)) >= Val(strBuffer(4)) And Val(strBuffer(7)) >= Val(strBuffer(1)) Then
                        trvObstacleVector.sngRange = 0
                        trvObstacleVector.sngAngle = -45
                    End If

                End If
            End If              'If boolEnableEvolutionIR_ER1 Then

            trvClosestRangerObstacleVector = ftnRangerObstacleVector(boolGetNewReadings)
            ' Later sources replace earlier ones whenever they block the path, in this order: IR,
            ' then rangers, then Kinect, then map. The result is the last blocking source, not the
            ' nearest one.
            If ftnObstacleForwardDistance(trvClosestRangerObstacleVector) < sngFwdDistance Then
                trvObstacleVector = trvClosestRangerObstacleVector
                If boolDebugObstacle Then frmDebug.subWriteLogs(Color.Black, "      OBSTACLE DETECTED BY RANGERS.  Range = " & trvObstacleVector.sngRange & " at " & trvObstacleVector.sngAngle & " degrees.")
            End If
        End If              'If boolER1Selected Then

        trvObstacleVectorKinect = ftnKinectObstacleVector(boolGetNewReadings)
        If ftnObstacleForwardDistance(trvObstacleVectorKinect) < sngFwdDistance Then
            trvObstacleVector = trvObstacleVectorKinect
            If boolDebugObstacle Then frmDebug.subWriteLogs(Color.Black, "      OBSTACLE DETECTED BY KINECT.  Range = " & trvObstacleVector.sngRange & " at " & trvObstacleVector.sngAngle & " degrees.")
        End If

        trvObstacleVectorMap = ftnMapObstacleVector(tbpEstimatedPose, sngFwdDistance)
        If ftnObstacleForwardDistance(trvObstacleVectorMap) < sngFwdDistance Then
            trvObstacleVector = trvObstacleVectorMap
            If boolDebugObstacle Then frmDebug.subWriteLogs(Color.Black, "      OBSTACLE DETECTED ON MAP.  Range = " & trvObstacleVector.sngRange & " at " & trvObstacleVector.sngAngle & " degrees.")
        End If

        Return trvObstacleVector

    End Function

    Public Function ftnMapObstacleVector(tbpEstimatedPose As typeBotPose, sngFwdDistance As Single) As typeRangeVector
        'Extends the FwdDistance so that it is measured to the front of the bot
        On Error Resume Next
        Dim tmcScanPoint As typeMapCoordinate
        Dim tmcEndOfCheckLine As typeMapCoordinate
        Dim trvMapObstacleVector As New typeRangeVector
        Dim intRange As Short
        Dim intOffsetYStart As Short
        Dim intOffSetY As Short
        Dim intOffsetYEnd As Short

        trvMapObstacleVector.sngRange = 9999
        trvMapObstacleVector.sngAngle = 0

        'Check bot drive path for obstacles on the map
        sngFwdDistance = sngFwdDistance + sngBotRadius
        ' The bot radius is added so the scan reaches the front edge of the bot. Without SLAM the
        ' look-ahead is capped at 24 inches plus the radius. The caller's distance is not changed.
        If Not boolSlam Then
            'This check is not necessary for SLAM because if we are going to scan by translating, we should be able to scan the full length of the bot
            If sngFwdDistance > ftnInchesToMapUnits(24) + sngBotRadius Then sngFwdDistance = (ftnInchesToMapUnits(24) + sngBotRadius)
        End If

        intOffsetYStart = -sngBotRadius
        intOffsetYEnd = sngBotRadius
        ' The bot's width is covered with parallel scan lines. A radius of 10 gives offsets -10,
        ' -8 … 10, which is eleven lines.
        For intOffSetY = intOffsetYStart To intOffsetYEnd Step (sngBotRadius / 5)

            'Set the tmcScanPoint and tmcEndOfCheckLine for the desired range scan vector (offset from center of the bot by intOffsetY)
            If intOffSetY < 0 Then
                tmcScanPoint = ftnLocationFromLocation(tbpEstimatedPose.Location, ftnConvertTo360(tbpEstimatedPose.Orientation + 90), Math.Abs(intOffSetY))
            Else
                tmcScanPoint = ftnLocationFromLocation(tbpEstimatedPose.Location, ftnConvertTo360(tbpEstimatedPose.Orientation - 90), Math.Abs(intOffSetY))
            End If
            tmcEndOfCheckLine = ftnLocationFromLocation(tmcScanPoint, tbpEstimatedPose.Orientation, sngFwdDistance)

            Do
                'Get new range and angle from the latest map point
                If boolSlam Then
                    'Trace along scan line looking for landmarks in the probabilities map
                    If byteSlamRawMapArray(tmcScanPoint.X, tmcScanPoint.Y) > 128 Then
                        'New landmark is present at this coordinate
                        intRange = ftnDistanceBetweenLocations(tbpEstimatedPose.Location, tmcScanPoint)
                        ' Only the nearest hit is kept over all lines. Its angle is relative to
                        ' the bot's heading, in the range -180 to 180.
                        If trvMapObstacleVector.sngRange > intRange Then
                            trvMapObstacleVector.sngRange = intRange
                            trvMapObstacleVector.sngAngle = ftnConvertTo180(ftnP1ToP2Angle(tbpEstimatedPose.Location, tmcScanPoint) - tbpEstimatedPose.Orientation)
                        End If
                    End If
                Else
                    'Trace along scan line looking for occupied cells                
                    If boolOccupiedCell(tmcScanPoint.X, tmcScanPoint.Y) Then
                        intRange = ftnDistanceBetweenLocations(tbpEstimatedPose.Location, tmcScanPoint)
                        If trvMapObstacleVector.sngRange > intRange Then
                            trvMapObstacleVector.sngRange = intRange
                            trvMapObstacleVector.sngAngle = ftnConvertTo180(ftnP1ToP2Angle(tbpEstimatedPose.Location, tmcScanPoint) - tbpEstimatedPose.Orientation)
                        End If
                    End If
                End If
                tmcScanPoint = ftnNextPointOnLine(tmcScanPoint, tmcEndOfCheckLine)

            Loop Until ftnMapLocationsEqual(tmcScanPoint, tmcEndOfCheckLine) _
            Or boolStop _
            Or boolShutDown

        Next intOffSetY

        Return trvMapObstacleVector

    End Function

    Public Function ftnKinectObstacleVector(boolGetNewKinecteadings As Boolean) As typeRangeVector
        On Error Resume Next
        Dim sngVectorYOffsetDistance As Single
        Dim sngVectorXOffsetDistance As Single
        Dim sngFwdDistanceToObstacle As Single
        Dim sngFwdDistanceToObstacleLeast As Single
        Dim intScanVectorNumber As Short
        Dim tmcObstacleLocation As typeMapCoordinate
        Dim trvObstacleVectorFromBot As typeRangeVector

        ' A range of 5000 inches means no obstacle. It is also returned when the Kinect is
        ' disconnected.
        trvObstacleVectorFromBot.sngRange = ftnInchesToMapUnits(5000)
        trvObstacleVectorFromBot.sngAngle = 0

        If classGotAKinectClient.Connected Then
            If boolGetNewKinecteadings Then
                ' No new Kinect data is requested while boolLookAtMe is set; the last scan is
                ' reused.
                If Not boolLookAtMe Then ftnGetKinectRangeData()
            End If

            If boolVerboseLogFile Then
                frmDebug.subWriteLogs(Color.DarkGray, Now & " ************************************ Check for obstacles using Kinect ")
            End If


            sngFwdDistanceToObstacle = ftnInchesToMapUnits(5000)         'Set this to a high number to initialize
            sngFwdDistanceToObstacleLeast = ftnInchesToMapUnits(5000)    'Set this to a high number to initialize
            For intScanVectorNumber = 0 To intNumberOfScanVectors - 1           'Very important to count from zero because original vector is included in first check

                ' A range of 0 means no reading and is skipped. Beams no closer than the best
                ' found so far cannot improve the result.
                If trvScanVectors(intScanVectorNumber).sngRange > 0 And trvScanVectors(intScanVectorNumber).sngRange < sngFwdDistanceToObstacleLeast Then

                    If ftnOrientationPointsRight(trvScanVectors(intScanVectorNumber).sngAngle) Then

                        If trvScanVectors(intScanVectorNumber).sngAngle > 0 Then
                            sngVectorXOffsetDistance = sngBotRadius - tmcScanVectorOffset.Y
                        Else
                            sngVectorXOffsetDistance = sngBotRadius + tmcScanVectorOffset.Y
                        End If

                        'tmcScanVectorOffset is assumed to be perfectly vertical
                        If trvScanVectors(intScanVectorNumber).sngAngle = 0 Then
                            ' A beam straight ahead runs parallel to the bot's sides and never
                            ' crosses them. So the side line is put 5001 inches away, beyond any
                            ' real reading.
                            sngVectorYOffsetDistance = ftnInchesToMapUnits(5001)
                        Else
                            sngVectorYOffsetDistance = sngVectorXOffsetDistance * Math.Tan(ftnDegreeToRadian(90 - Math.Abs(trvScanVectors(intScanVectorNumber).sngAngle)))
                        End If

                        ' If the beam crosses the line of the bot's side before reaching the
                        ' obstacle, the obstacle is outside the bot's path and is ignored.
                        ' Otherwise the forward stopping distance is taken from the beam. With
                        ' angle 30, radius 8 and offset 0, the side line is 16 away; a range of 12
                        ' gives 12*sin(60) - 8 = 2.4.
                        If Math.Sqrt(sngVectorYOffsetDistance ^ 2 + sngVectorXOffsetDistance ^ 2) < trvScanVectors(intScanVectorNumber).sngRange Then
                            'The first range finder offset is pointing in the same direction as the orientation.  Therefore is close then all will detect the obstacle
                            sngFwdDistanceToObstacle = ftnInchesToMapUnits(5000)
                        Else
                            'The first range finder offset is NOT pointing in the same direction as the orientation so it is possible that the rangefinder could detect something that the others cannot.  Then use trigonometry and the botradius to determine how far we need to stop the bot.
                            sngFwdDistanceToObstacle = (trvScanVectors(intScanVectorNumber).sngRange * Math.Sin(ftnDegreeToRadian(90 - Math.Abs(trvScanVectors(intScanVectorNumber).sngAngle))) + tmcScanVectorOffset.X) - sngBotRadius
                        End If
                        If sngFwdDistanceToObstacle < sngFwdDistanceToObstacleLeast Then
                            'This particular vector detects an obstacle
                            Dim tbpThisPoseKinect = ftnLocalizeUsingDeadReckoning(tbpBotPose, 0)
                            tmcObstacleLocation = ftnLocationFromPossibleBotLocation(ftnLocationFromPossibleBotPose(tbpThisPoseKinect, tmcScanVectorOffset), trvScanVectors(intScanVectorNumber))
                            trvObstacleVectorFromBot.sngRange = ftnDistanceBetweenLocations(tbpBotPose.Location, tmcObstacleLocation)
                            trvObstacleVectorFromBot.sngAngle = trvScanVectors(intScanVectorNumber).sngAngle
                            sngFwdDistanceToObstacleLeast = sngFwdDistanceToObstacle 'Set so future checks deal with a shorter obstacle
                        End If
                    End If
                End If
            Next intScanVectorNumber
        End If

        Return trvObstacleVectorFromBot

    End Function

    Public Function ftnRangerObstacleVector(boolGetNewRangeReadings As Boolean) As typeRangeVector
        'Returns the vector from the bot to the nearest obstacle detected by the rangers
        On Error Resume Next
        Dim sngFwdDistanceToObstacleActual As Single
        Dim sngFwdDistanceToObstacleLeast As Single
        Dim sngFwdDistanceFromRangerToObstacle As Single
        Dim sngVectorXOffsetDistance As Single
        Dim sngVectorYOffsetDistance As Single
        Dim intRangerNumber As Short
        Dim tmcObstacleLocation As typeMapCoordinate
        Dim trvThisRangerReading As typeRangeVector
        Dim trvObstacleVectorFromBot As typeRangeVector


        trvObstacleVectorFromBot.sngRange = 99999
        trvObstacleVectorFromBot.sngAngle = 0

        If boolVerboseLogFile Then
            frmDebug.subWriteLogs(Color.DarkGray, Now & " ************************************ Check Rangers for obstacles ")
        End If

        sngFwdDistanceToObstacleActual = 99999 'Set this to a high number to initialize
        sngFwdDistanceToObstacleLeast = 99999 'Set this to a high number to initialize
        sngFwdDistanceFromRangerToObstacle = 99999 'Set this to a high number to initialize

        trvObstacleVectorFromBot.sngRange = 99999
        trvObstacleVectorFromBot.sngAngle = 0

        'Only get borddata if we know we need new range finger data
        If boolGetNewRangeReadings And boolER1Selected Then frmRangeFinder.subGetAllRangerReadingsER1()

        For intRangerNumber = 1 To intHighestEnabledRangerNumber
            'Only check range finders that are enabled
            If trfRangeFinders(intRangerNumber).boolEnable And trfRangeFinders(intRangerNumber).sngRange < ftnCmToMapUnits(70) And trfRangeFinders(intRangerNumber).sngRange <> 0 Then

                trvThisRangerReading.sngRange = trfRangeFinders(intRangerNumber).sngRange
                trvThisRangerReading.sngAngle = trfRangeFinders(intRangerNumber).intOrientation
                sngFwdDistanceFromRangerToObstacle = trfRangeFinders(intRangerNumber).sngRange

                'sngFwdDistanceFromRangerToObstacle = The distance from the rangeFinder to the obstacle if the bot was not moving
                'sngFwdDistanceToObstacleActual = The distance we have to move forward before we stop for the obstacle
                '   This distance to the obstacle is changed when the bot is moving due to the rangeFinder offset from the Bot

                'Only check range finders that are angled to look in front of the bot.
                If ftnOrientationPointsRight(trfRangeFinders(intRangerNumber).intOrientation) Then

                    If trfRangeFinders(intRangerNumber).intOrientation > 0 Then
                        sngVectorXOffsetDistance = sngBotRadius - trfRangeFinders(intRangerNumber).intOffset.Y
                    Else
                        sngVectorXOffsetDistance = sngBotRadius + trfRangeFinders(intRangerNumber).intOffset.Y
                    End If

                    'The ranger offset is assumed to be perfectly vertical
                    If trfRangeFinders(intRangerNumber).intOrientation = 0 Then
                        sngVectorYOffsetDistance = 999999
                    Else
                        sngVectorYOffsetDistance = sngVectorXOffsetDistance * Math.Tan(ftnDegreeToRadian(90 - Math.Abs(trfRangeFinders(intRangerNumber).intOrientation)))
                    End If

                    ' Same corridor test as for the Kinect vectors. With radius 8, a ranger at 30
                    ' degrees and Y offset 0, a reading under 16 lies inside the bot's path.
                    If Math.Sqrt(sngVectorYOffsetDistance ^ 2 + sngVectorXOffsetDistance ^ 2) < sngFwdDistanceFromRangerToObstacle Then
                        'The first range finder offset is pointing in the same direction as the orientation.  Therefore is close than all will detect the obstacle
                        sngFwdDistanceToObstacleActual = 99999
                    Else
                        'The first range finder offset is NOT pointing in the same direction as the orientation so it is possible that the rangefinder could detect something that the others cannot.  Then use trigonometry and the botradius to determine how far we need to stop the bot.
                        sngFwdDistanceToObstacleActual = (sngFwdDistanceFromRangerToObstacle * Math.Sin(ftnDegreeToRadian(90 - Math.Abs(trvThisRangerReading.sngAngle))) + trfRangeFinders(intRangerNumber).intOffset.X) - sngBotRadius

                    End If
                    If sngFwdDistanceToObstacleActual < sngFwdDistanceToObstacleLeast Then
                        'This particular vector detects an obstacle but not all vectors will detect the obstacle

                        tmcObstacleLocation = ftnBotOffsetLocation(trfRangeFinders(intRangerNumber).intOffset)
                        tmcObstacleLocation = ftnLocationFromPossibleBotLocation(tmcObstacleLocation, trvThisRangerReading)

                        trvObstacleVectorFromBot.sngRange = ftnDistanceBetweenLocations(tbpBotPose.Location, tmcObstacleLocation)
                        trvObstacleVectorFromBot.sngAngle = trvThisRangerReading.sngAngle
                        sngFwdDistanceToObstacleLeast = sngFwdDistanceToObstacleActual 'Set so future checks deal with a shorter obstacle
                    End If
                End If
            End If
        Next


        Return trvObstacleVectorFromBot

    End Function

    Public Function ftnObstacleForwardDistance(trvObstacleVector As typeRangeVector) As Single
        On Error Resume Next

        ' The obstacle blocks only if its sideways offset, range times sin(angle), is under the
        ' bot radius. The result is measured from the front of the bot. With range 30, angle 10
        ' and radius 8, the offset is 5.2, so the result is 30*cos(10) - 8 = 21.5. A vector off to
        ' the side gives 9999 however close it is.
        If trvObstacleVector.sngRange * Math.Sin(ftnDegreeToRadian(Math.Abs(trvObstacleVector.sngAngle))) < sngBotRadius Then
            'Obstacle vector is pointing forward.  Calculate the perpendicular distance from the front of the bot's centerline to the obstacle
            ftnObstacleForwardDistance = (trvObstacleVector.sngRange * Math.Cos(ftnDegreeToRadian(Math.Abs(trvObstacleVector.sngAngle))) - sngBotRadius)
        Else
            'Obstacle vector is pointing sideways.  Retun a really big number
            ftnObstacleForwardDistance = 9999
        End If

    End Function

    Public Function ftnRangerBackupObstacleDistance() As Single
        'Searches all enabled rangers on the bot looking for sensors pointing behind the bot.  If found this function returns the distance to the nearest obstacle behind the center of the bot
        Dim intRangerNumber As Integer

        ftnRangerBackupObstacleDistance = 9999

        On Error Resume Next

        If boolVerboseLogFile Then
            frmDebug.subWriteLogs(Color.DarkGray, Now & " **** Check for obstacles")
        End If

        ' The default of 500 inches means no rear obstacle. It replaces the 9999 set above.
        ftnRangerBackupObstacleDistance = ftnInchesToMapUnits(500)

        If boolRangersAreEnabled Then

            For intRangerNumber = 1 To intHighestEnabledRangerNumber
                If trfRangeFinders(intRangerNumber).boolEnable Then
                    'Only check enabled range finders
                    If trfRangeFinders(intRangerNumber).intOrientation = 180 Then
                        'Only check Again ranger that is pointing backwards
                        ftnRangerBackupObstacleDistance = frmRangeFinder.ftnRangeFinderRange(intRangerNumber) + sngBotRadius - (trfRangeFinders(intRangerNumber).intOffset.X) * sngGridSize
                        ' Readings beyond 60 cm are treated as clear.
                        If ftnRangerBackupObstacleDistance > ftnCmToMapUnits(60) Then ftnRangerBackupObstacleDistance = ftnInchesToMapUnits(500)
                        If boolVerboseLogFile Then
                            If ftnRangerBackupObstacleDistance < ftnCmToMapUnits(30) Then
                                'Wait 30 cm rather than just six inches so that the bot can be rotated at least 90 degrees to clear the inches obstacle
                                frmDebug.subWriteLogs(Color.DarkGray, Now & " Potential Rear Obstacle Detect: RangeFinder No " & intRangerNumber & ":  Distance = " & ftnRangerBackupObstacleDistance)
                            End If
                        End If
                        ' Only the first enabled ranger facing exactly 180 degrees is used.
                        Exit Function
                    End If
                End If
            Next intRangerNumber

        End If

        ' Reached only when no rear-facing ranger is enabled.
        subDoEventsIfMainThread()

    End Function

End Module
