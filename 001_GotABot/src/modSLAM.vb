Module modSLAM
    ''' <summary>
    ''' Indexes run 0 to Map_SizeX and 0 to Map_SizeY inclusive, one more than the full-map loops
    ''' below visit, so those loops never set the last row and column. A value of exactly 127 counts
    ''' as unexplored in ftnLocationUnexplored, yet it still thresholds to open in
    ''' byteNavigationMap.
    ''' </summary>
    Public byteSlamRawMapArray(0 To GotABotClass.Map_SizeX, 0 To GotABotClass.Map_SizeY) As Byte               ' Hi-resolution probability array for Map after most recent move. Value <128 = open, >128 = Wall

    ''' <summary>
    ''' Runs the whole exploration. The bot drives and maps until blocked, then picks the nearest
    ''' unexplored reachable spot and drives there. This repeats until boolStop is set, which is the
    ''' only way out of the outer loop.
    ''' </summary>
    Public Sub subSlamTop(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim boolFoundPath As Boolean
        Dim boolMoveCompleted As Boolean
        Dim intOldNumberOfScanVectors As Integer

        ' With this in force a runtime error only skips its own statement, so the loop keeps going
        ' and the restore steps after it still run.
        On Error Resume Next

        ' Restored after the loop; nothing else in this routine puts the old count back.
        intOldNumberOfScanVectors = intNumberOfScanVectors              ' Save for future
        intNumberOfScanVectors = 320                                    ' Longer scans for SLAM

        'Set up starting point
        Call ftnPoseFromOdometry(tbpBotPose, tbpStartingPose)

        ' Refetch so the range data matches the 320-vector count. The same call after the restore
        ' at the end brings it back to the old count.
        If classGotAKinectClient.Connected Then
            Call ftnGetKinectRangeData()
        End If

        intLastCollisionSequenceNumber = -6                               ' No collision for a while (1=since Sequence#, -5=most recent, 5= 5 ago)

        intDrivingSequenceNumber = 0

        boolSlam = True                                                     ' Set flag that we are in SLAM mode for other procedures.

        frmDebug.subWriteLogs(Color.DarkGray, Now & " @@@@@@@@@@@ SLAM:  Start of Map Making   @@@@@@@@@@@")
        Call ftnSendCommand("clear")
        Call subDoEventsIfMainThread()

        ' Major loop.  Repeat moves and Path planning until done
        Do While boolStop = False

            ' ---------------------------------
            ' Search for new path to unexplored area
            ' ---------------------------------

            Call ftnSendCommand("battery")
            Call subThresholdSlamRawMapArrayToMapArray()           ' Copy RawMapArray to MapArray with threshold            
            Do
                Call subDisplaySlamMap()

                ' ---------------------------------
                ' Move forward until something is seen and localization is degraded
                ' ---------------------------------
                frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ SLAM: Move forward until obstacle encountered: ")   ' (forward check makes sure it doesn't hit something)
                Call subCheckForPause()                  ' Pause here if Pause button pushed

                If ftnGoodLocalization() = False Then
                    ' Only look for more landmarks if position uncertainty is unacceptable.
                    Call subScanForLandMarks()           ' Scan and localize	
                End If
                ' Localize before each move, since ftnSlamExecuteMove plans from tbpBotPose.
                tbpBotPose = ftnLocalizeSlam()                      ' Every Localize.  
                boolMoveCompleted = ftnSlamExecuteMove()         ' Drives forward until obstacle or good localization

                ' Counts every move attempt, including ones that only turned.
                intDrivingSequenceNumber = intDrivingSequenceNumber + 1
                Call subPostSlamMove()

                ' The inner loop ends only when a move turned instead of driving and an obstacle
                ' is still within 12 inches ahead. boolStop satisfies both halves of that test.
                Call subDoEventsIfMainThread()

            Loop Until (boolMoveCompleted = False Or boolStop = True) AndAlso (ftnObstacleForwardDistance(ftnObstacleVectorTop(tbpBotPose, ftnInchesToMapUnits(24), False)) < ftnInchesToMapUnits(12) Or boolStop = True)

            ' At this point, either too uncertain of position or finished area being seen clearly
            tbpBotPose = ftnLocalizeSlam()                      ' Every Localize.		

            ' Path search thresholds the map again and adds buffer space, so it sees every update
            ' made by the moves above.
            boolFoundPath = False                                   ' A search that ends in an error finds no path
            boolFoundPath = ftnFindSlamPath()
            If boolFoundPath = True And boolStop = False Then

                ' ---------------------------------
                ' Move to new location to explore
                ' ---------------------------------

                ' Start next major loop
                Call subDriveToDestination_Top(tmcDestination)

            ElseIf boolStop = False Then

                ' ---------------------------------
                ' No place left unexplored.  Turn randomly
                ' ---------------------------------

                frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ SLAM: Searching for new unexplored locations: ")

                ' Didn't find a place to explore.  Turn randomly to try again
                tbpBotPose = ftnBotTurn(tbpBotPose, 60, True)

                ' After the 60-degree turn, localize and check for collisions so the next search
                ' starts from a corrected pose.
                tbpBotPose = ftnLocalizeSlam()                      ' Every Localize.		

                ' Check for collision
                Call subSlamCollisionRecovery()

            End If

        Loop


        Call ftnSendCommand("play phrase 'All done'")
        frmDebug.subWriteLogs(Color.DarkGray, Now & "  @@@@@@@@@@@ SLAM:  Map Making Complete   @@@@@@@@@@@")

        ' Cleared only after the loop, so the redraw and bot drawing below run outside SLAM mode.
        boolSlam = False                                           ' Clear flag that we are in SLAM
        Call subDisplaySlamMap()                                    ' Redraw map
        Call subDrawBot(tbpBotPose)

        intNumberOfScanVectors = intOldNumberOfScanVectors          ' Restore
        If classGotAKinectClient.Connected Then
            Call ftnGetKinectRangeData()
        End If

        strStatusDriving = "  Waiting For Command "
        Call GotABotClass.subUpdateStatusLine()

    End Sub
    Public Function ftnLocalizeSlam() As typeBotPose
        ' ------------------------------
        ' Localize the bot and update current pose beliefs and location.
        ' Used during SLAM operations
        ' ------------------------------


        ' Do the localization and get best estimate of current bot pose
        ftnLocalizeSlam = ftnLocalize_Top(tbpBotPose)

        ' Write back before ftnGoodLocalization, which reads the global tbpBotPose. The map
        ' updates also weight cells by their distance from it.
        tbpBotPose = ftnLocalizeSlam

        ' Update SLAM map knowledge of the new area (If good localization)
        If ftnGoodLocalization() Then
            ' Range marks go first and the footprint second, so cells under the bot end up pushed
            ' toward open after the range pass.
            subUpdateSlamMap_AllRangeMeasurements()
            subUpdateSlamMap_BotFootprint(tbpBotPose.Location)
            subConvertMapToStraightLines()
        End If

    End Function

    Public Function ftnGoodLocalization() As Boolean

        ' An uncertainty factor below 394 counts as good. This one test gates both the map updates
        ' in ftnLocalizeSlam and the landmark scan in subSlamTop.
        ftnGoodLocalization = ftnPoseUncertaintyFactor(tbpBotPose) < 394

    End Function


    Public Function ftnFindSlamPath() As Boolean
        ' ---------------------------------
        ' Find new unexplored location and path to get there.  Return True if successsful
        ' ---------------------------------

        Dim boolFoundPath As Boolean

        ftnFindSlamPath = False


        boolSlamCollision = False                ' Reset this flag
        ' ftnLocationReachable reads byteNavigationMap, so threshold and buffer must run before
        ' the search.
        Call subThresholdSlamRawMapArrayToMapArray()
        Call subAddBufferSpace()                               ' Take place near walls out of bounds for path planning.
        tmcDestination = ftnFindNearestUnexploredLocation()               ' Destination now contains type and tolerance
        ' A destination equal to the bot's own cell means the search never moved off its default,
        ' so no path is planned.
        If ftnMapLocationsEqual(tmcDestination, tbpBotPose.Location) Then
            boolFoundPath = False
        Else
            Call subGeneratePathMatrix()                   ' Must do this before every path find
            boolFoundPath = ftnFindPathToDestination(tmcDestination, tbpBotPose.Location)      ' Find path and also next move vector
        End If

        ' Now try to get an encounter path to new destination.
        If boolFoundPath = True And boolStop = False Then
            Call subDrawDestination(tmcDestination)
            frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ ")
            frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ ")
            frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ ")
            frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ SLAM: New location to explore: " & _
                            tmcDestination.X & ", " & tmcDestination.Y)
            frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ ")
            frmDebug.subWriteLogs(Color.Black, Now & " @@@@@@@@@@@ ")

        ElseIf boolFoundPath = False And Not ftnMapLocationsEqual(tmcDestination, tbpBotPose.Location) Then
            ' Couldn't find path to proposed new location, was point occupied?
            ' Mark grey hoping higher occupancy will let us find alternative
            Call subSlamMarkAsMoreOccupied(tmcDestination)
        End If

        ftnFindSlamPath = boolFoundPath

    End Function

    Public Sub subSlamMarkAsMoreOccupied(ByVal tmcLocation As typeMapCoordinate)
        ' ---------------------------------
        ' Mark a point (+/- one inch)M higher values (more occupied) in array
        ' ---------------------------------

        Dim intX As Integer
        Dim intY As Integer
        Dim tmcLocationTemp As typeMapCoordinate

        ' Covers a box of +/- 1 inch around the point. Off-map coordinates are clamped, so border
        ' cells can be raised more than once per call.
        For intX = tmcLocation.X - ftnInchesToMapUnits(1) To tmcLocation.X + ftnInchesToMapUnits(1)
            For intY = tmcLocation.Y - ftnInchesToMapUnits(1) To tmcLocation.Y + ftnInchesToMapUnits(1)
                tmcLocationTemp = ftnConvertToTMC(intX, intY)
                tmcLocationTemp = ftnCheckMapArrayLimits(tmcLocationTemp)

                ' Only cells below 192 are raised, so the +64 stays within a Byte: 191 becomes
                ' 255. An unexplored 127 becomes 191, which thresholds to wall and is no longer
                ' exactly 127, so the same spot is not picked as unexplored again.
                If byteSlamRawMapArray(tmcLocationTemp.X, tmcLocationTemp.Y) < 192 Then
                    byteSlamRawMapArray(tmcLocationTemp.X, tmcLocationTemp.Y) += 64
                End If

            Next
        Next

    End Sub

    Public Sub subLoadSlamMapArray()
        ' ------------------------------
        ' Load the SLAM map from the current map bitmap
        ' Determine all passable areas in Map
        ' ------------------------------
        Dim intX As Integer
        Dim intY As Integer
        Dim intMapSizeX As Short
        Dim intMapSizeY As Short

        strStatusDriving = "Loading SLAM Map "
        Call GotABotClass.subUpdateStatusLine()

        intMapSizeX = GotABotClass.Map_SizeX
        intMapSizeY = GotABotClass.Map_SizeY

        ' Loops stop at size - 1; the extra last index keeps its previous value.
        For intX = 0 To intMapSizeX - 1
            For intY = 0 To intMapSizeY - 1

                ' Inverts the green channel: white pixels load as 0 (open) and black pixels as 255
                ' (wall).
                byteSlamRawMapArray(intX, intY) = 255 - GotABotClass.bmpMap.GetPixel(intX, intY).G

                'Set Map array.
                If byteSlamRawMapArray(intX, intY) < 128 Then
                    byteNavigationMap(intX, intY) = 0
                Else
                    byteNavigationMap(intX, intY) = 255
                End If

            Next intY
        Next intX

        ' Now display map with visible threshold under slam routines
        Call subDisplaySlamMap()

    End Sub

    Public Function ftnSlamExecuteMove() As Boolean
        ' ---------------------------------
        ' Drives forward a propper distance until there is an obstacle
        ' ---------------------------------

        Dim trvObstacle As typeRangeVector

        On Error Resume Next

        ' True only when a forward step was taken. False means the bot turned instead, and the
        ' caller uses that to end its move loop.
        ftnSlamExecuteMove = False

        strStatusDriving = intDrivingSequenceNumber & ": Moving  "
        Call GotABotClass.subUpdateStatusLine()

        ' The range is replaced by the forward clearance, but the angle is kept to choose the turn
        ' direction below.
        trvObstacle = ftnObstacleVectorTop(tbpBotPose, ftnInchesToMapUnits(24), False)
        trvObstacle.sngRange = ftnObstacleForwardDistance(trvObstacle)

        ' With Kinect, a step is 12 inches and needs more than 24 inches clear. Otherwise a step
        ' is 6 inches and needs more than 12 clear. With less room than that, no step is taken.
        If classGotAKinectClient.Connected And trvObstacle.sngRange > ftnInchesToMapUnits(24) Then
            ' -----------------------
            ' We are using Kinect and no immediate obstacle, drive forward 12"  (Make this fly)
            ' -----------------------
            tbpBotPose = ftnBotFwd(tbpBotPose, ftnInchesToMapUnits(12))
            ftnSlamExecuteMove = True
        ElseIf trvObstacle.sngRange > ftnInchesToMapUnits(12) Then
            ' -----------------------
            ' No immediate obstacle, drive forward 6"  (Use Map locations Until obstacle)
            ' -----------------------
            tbpBotPose = ftnBotFwd(tbpBotPose, ftnInchesToMapUnits(6))
            ftnSlamExecuteMove = True
        End If

        If ftnSlamExecuteMove = False Then

            ' -----------------------
            ' No good range ahead.  Turn instead
            ' -----------------------

            tbpBotPose = ftnLocalizeSlam()                          ' Every Localize.		

            ' A negative obstacle angle turns 20 degrees left. Anything else, including zero,
            ' turns 35 degrees right.
            If trvObstacle.sngAngle < 0 Then

                frmDebug.subWriteLogs(Color.DarkGray, Now & intDrivingSequenceNumber & _
                                      ":  Avoiding Obstacle - Turning Left")
                strStatusDriving = intDrivingSequenceNumber & _
                                      ":  Avoiding Obstacle - Turning Left"
                Call GotABotClass.subUpdateStatusLine()

                tbpBotPose = ftnBotTurn(tbpBotPose, 20, False)

            Else

                ' ---------------------------------
                ' Turn Right 35.  (One forward move covers more so only occassional good movement - and Right bias is less error prone
                ' ---------------------------------
                frmDebug.subWriteLogs(Color.DarkGray, Now & intDrivingSequenceNumber & _
                                        ":  Avoiding Obstacle - Turning Right")
                strStatusDriving = intDrivingSequenceNumber & _
                                       ":  Avoiding Obstacle - Turning Right"
                tbpBotPose = ftnBotTurn(tbpBotPose, -35, False)
                Call GotABotClass.subUpdateStatusLine()

            End If

        End If

        Call subDoEventsIfMainThread()

    End Function
    ''' <summary>
    ''' Waits for fresh range data if that option is set, then checks for and recovers from
    ''' collisions before redrawing the bot.
    ''' </summary>
    Public Sub subPostSlamMove()


        Dim intSecond As Integer

        ' -----------------------
        ' Wait shutter Speed time if option is on
        ' -----------------------


        If frmSlam.radioWaitForScan.Checked = True Then

            ' Counts down in one-second waits; with updnTime at 3 the status shows 3, 2, 1.
            For intSecond = 1 To frmSlam.updnTime.Value
                strStatusDriving = intDrivingSequenceNumber & ":  Waiting For Range Data " & (frmSlam.updnTime.Value - intSecond + 1).ToString
                Call GotABotClass.subUpdateStatusLine()
                Call subWait(1000)
            Next intSecond

        End If

        ' ---------------------------------
        ' Check for collision and start over if collision detected
        ' ---------------------------------

        Call subDoEventsIfMainThread()                                 ' Update position and Debug form to screen		


        Call subSlamCollisionRecovery()

        Call subDrawBot(tbpBotPose)
        Call subDoEventsIfMainThread()

    End Sub

    Public Sub subSlamCollisionRecovery()
        ' ---------------------------------
        ' Check for collision and recover from it if collision detected
        ' ---------------------------------


        ' Try next localization on way back.  Return Here until no collision or stop pressed

        If boolCollisionDetected = False Then
            ' The flag is polled only while it is clear; once set it stays set until something
            ' else clears it.
            boolCollisionDetected = ftnCheckForCollision()
        End If

        ' Exits only when boolCollisionDetected is False or boolStop is set; this routine itself
        ' never clears the flag.
        Do While boolCollisionDetected And boolStop = False
            ' Recover from collision
            ' *******************************************************************************************
            ' This is no longer moving forward.  It is now backing away from causal obstacle and turning parallel.
            ' If collision is in bumper but not detected by spike, Spike should be going off and cause collision, but if not
            ' the unoriented square is doing it, this will interfere and cause failure of mapping
            ' *******************************************************************************************

            frmDebug.subWriteLogs(Color.Green, intDrivingSequenceNumber & ":  Collision Recovery  ##################################### ")

            Call subDoEventsIfMainThread()

            tbpBotPose = ftnCollisionRecovery(tbpBotPose)    ' Back up and turn away from spike
            Call subDisplaySlamMap()
            Call subDoEventsIfMainThread()
            If boolCollisionDetected = False Then
                boolCollisionDetected = ftnCheckForCollision()
            End If

            ' This should both reinitialize and try to localize
            tbpBotPose = ftnLocalizeSlam()

        Loop

    End Sub
    Public Sub subLimitSlamUncertainties()
        ' ------------------------------
        ' We need position accuracy to be +/- 20 inhCollisions will help us unstick and point us in the right direction
        ' Check if we are inside these bounds.  If we found ourself outside bounds, then we are lost
        ' Start and restart the bot until we are in bounds.
        ' A collision might cause an accidental forgiveness but this is not normal procedure
        ' ------------------------------      

        If tbpBotPose.LocationUncertainty.X > ftnInchesToMapUnits(20) / sngGridSize Or _
            tbpBotPose.LocationUncertainty.Y > ftnInchesToMapUnits(20) / sngGridSize Or _
                            tbpBotPose.OrientationUncertainty > 20 Then

            ' Location uncertainty is held in grid cells, hence inches are converted to map units
            ' and divided by sngGridSize. The values are reset to exactly the limit, and
            ' orientation to the compass uncertainty.
            tbpBotPose.LocationUncertainty.X = ftnInchesToMapUnits(20) / sngGridSize
            tbpBotPose.LocationUncertainty.Y = ftnInchesToMapUnits(20) / sngGridSize
            tbpBotPose.OrientationUncertainty = intCompassUncertainty
        End If

    End Sub

    Public Sub subScanForLandMarks()
        ' ------------------------------
        ' See if we need to regain positional confidence and re-localize
        ' ------------------------------

        Dim intMaxNumberOfTurns As Integer
        Dim intNumberOfTurns As Integer

        ' Scanning happens only with at least one named landmark and a landmark-capable option
        ' enabled; otherwise only the clamp below runs.
        If ftnLMCount() > 0 And _
                (boolEnableLocalRCC = True Or _
                 boolEnableLocalRR = True Or _
                 boolER1Selected = True) Then

            ' Spin in place looking for Astra or R2D2 landmark to help locate
            intNumberOfTurns = 0
            ' Each step is 80% of the field of view so that views overlap. Integer assignment
            ' rounds: with a 60-degree view each step is 48 degrees, and 360 / 48 = 7.5 rounds to
            ' 8 turns.
            intMaxNumberOfTurns = 360 / (sngCameraFOV * 0.8)

            strStatusDriving = intDrivingSequenceNumber & ": Position unsure.  Scanning. "
            Call GotABotClass.subUpdateStatusLine()

            ' Turn to try to get it into the camera
            Do While intNumberOfTurns < intMaxNumberOfTurns And boolStop = False And boolShutDown = False And _
                        (tbpBotPose.LocationUncertainty.X > ftnInchesToMapUnits(20) / sngGridSize Or _
                        tbpBotPose.LocationUncertainty.Y > ftnInchesToMapUnits(20) / sngGridSize Or _
                        tbpBotPose.OrientationUncertainty > 20)
                ' A negative angle turns the same way as the -35 right turn in ftnSlamExecuteMove.
                tbpBotPose = ftnBotTurn(tbpBotPose, -sngCameraFOV * 0.8, False)

                tbpBotPose = ftnLocalizeSlam()          ' Every Localize (Let new video and Localize find me)		

                ' Moving now.  Start over if Collision detected while moving
                ' Check for collision
                Call subSlamCollisionRecovery()

                intNumberOfTurns = intNumberOfTurns + 1
            Loop

        End If

        ' Runs even when no scan was made, so location uncertainty never leaves this routine above
        ' the 20-inch limit.
        Call subLimitSlamUncertainties()        ' Restart if outside bounds

    End Sub

    Public Function ftnLMCount() As Integer
        ' ------------------------------
        ' Count number of landmarks
        ' -----------------------------

        Dim intNameSequence As Integer

        ftnLMCount = 0

        ' Only slots 1 to 126 are counted; an empty name marks an unused slot.
        For intNameSequence = 1 To 126
            If tlmLandMarkArray(intNameSequence).LandMarkName <> "" Then
                ftnLMCount = ftnLMCount + 1
            End If
        Next intNameSequence

    End Function

    Public Sub subUpdateSlamMap_AllRangeMeasurements()
        ' ------------------------------
        ' Take all range data and update map to include this new info.
        ' Depends on updated bot Pose and current gyro heading and current ranger measurements
        ' Map provides info on where walls are.
        ' Gyro maps our new bearing from last turn after previous Map was made
        ' Rangers are from current position (gyro data has rotated it which is forward within accuracy of rangers and gyro)
        ' ------------------------------

        Dim intRangerNumber As Integer
        Dim intScanVectorNumber As Integer

        ' ------------------------------
        ' Log all Range Vectors in next SLAM record
        ' ------------------------------

        Call subPushSlamRecords()

        ' ------------------------------
        ' Fill map array with Range Vector data
        ' ------------------------------


        ' --------------------
        ' Active RangeFinders data from slot buffer
        ' --------------------
        For intRangerNumber = 1 To intHighestEnabledRangerNumber

            Call subDoEventsIfMainThread()

            ' Start with oldest data and progressively add in the newer data
            If trfRangeFinders(intRangerNumber).boolEnable = True And trfRangeFinders(intRangerNumber).sngRange > sngBotRadius Then
                Call subUpdateSlamMap_Ranger(intRangerNumber)
            End If

        Next intRangerNumber


        ' --------------------
        ' ScanVectors
        ' --------------------
        For intScanVectorNumber = 0 To intNumberOfScanVectors - 1 Step 1

            Call subDoEventsIfMainThread()

            ' Start with oldest data and progressively add in the newer data

            If trvScanVectors(intScanVectorNumber).sngRange > sngBotRadius Then
                Call subUpdateSlamMap_ScanVector(intScanVectorNumber)
            End If

        Next intScanVectorNumber

        Call subDoEventsIfMainThread()
        Call subDisplaySlamMap()              ' Redraw for user to see map (This may take time)

    End Sub

    Public Sub subUpdateSlamMap_Ranger(ByVal intRangerNumber As Integer)
        ' ------------------------------
        ' Use Range Finder info (range and orientation) to map all locations based on Bot Pose
        ' ------------------------------

        Dim intY As Integer

        Dim sngLastMapSize As Single
        Dim tmcRangerLocationInches As typeMapCoordinate
        Dim trvRawReadings As typeRangeVector

        On Error Resume Next

        strStatusDriving = ":  Mapping Ranger Data "
        Call GotABotClass.subUpdateStatusLine()

        If boolStop = True Then
            Exit Sub
        End If

        ' List all locations up to RF range as open spae
        ' Mark last 1/2 global unit as Range.  Beyond than is unknown and must be unmappable


        trvRawReadings.sngAngle = trfRangeFinders(intRangerNumber).intOrientation ' Always relative to bot orientation
        trvRawReadings.sngRange = trfRangeFinders(intRangerNumber).sngRange

        ' Find part of array the ranger sees.
        tmcRangerLocationInches = ftnBotOffsetLocation(trfRangeFinders(intRangerNumber).intOffset)

        ' mark probability of collision decreasing from Range - GridSize /2 to Range
        ' mark probability of collision increasing from Range to Range + GridSize /2
        ' Mark globavsl unit squares in triangle formed by mimimum of Range or MaxRange

        sngLastMapSize = ftnMinValue(trfRangeFinders(intRangerNumber).sngRange, _
                                      trfRangeFinders(intRangerNumber).sngMaxRange) - sngGridSize

        ' Marks every step from the sensor out to one grid cell short of the reading as open.
        ' Example: range 40 and sngGridSize 4 give steps 0 to 36. A reading shorter than one grid
        ' cell gives a negative bound and marks nothing open.
        For intY = 0 To CInt(sngLastMapSize)
            trvRawReadings.sngRange = intY

            Call subUpdateSlamMap(ftnLocationFromPossibleBotLocation(tmcRangerLocationInches, trvRawReadings), 0)

        Next intY

        ' Do far edge of object at Range unless range is max range which is not an object to illuminate 
        If trfRangeFinders(intRangerNumber).sngRange < trfRangeFinders(intRangerNumber).sngMaxRange Then
            trvRawReadings.sngRange = trfRangeFinders(intRangerNumber).sngRange

            Call subUpdateSlamMap(ftnLocationFromPossibleBotLocation(tmcRangerLocationInches, trvRawReadings), 100)
        End If

    End Sub


    Public Sub subUpdateSlamMap_ScanVector(ByVal intScanVectorNumber As Integer)
        ' ------------------------------
        ' Use ScanVector info (range and orientation) to map all locations based on Bot Pose
        ' ------------------------------

        Dim intY As Integer

        Dim sngLastMapSize As Single
        Dim tmcScanVectorInches As typeMapCoordinate
        Dim trvRawReadings As typeRangeVector

        On Error Resume Next

        strStatusDriving = ":  Mapping ScanVector Data "
        Call GotABotClass.subUpdateStatusLine()

        If boolStop = True Then
            Exit Sub
        End If

        ' List all locations up to RF range as open spae
        ' Mark last 1/2 global unit as Range.  Beyond than is unknown and must be unmappable


        trvRawReadings.sngAngle = trvScanVectors(intScanVectorNumber).sngAngle ' Always relative to bot orientation
        trvRawReadings.sngRange = trvScanVectors(intScanVectorNumber).sngRange


        ' Find part of array the ranger sees.
        tmcScanVectorInches = ftnBotOffsetLocation(tmcScanVectorOffset)

        ' mark probability of collision decreasing from Range - GridSize /2 to Range
        ' mark probability of collision increasing from Range to Range + GridSize /2
        ' Mark globavsl unit squares in triangle formed by mimimum of Range or MaxRange

        sngLastMapSize = ftnMinValue(trvScanVectors(intScanVectorNumber).sngRange, _
                                      ftnInchesToMapUnits(intScanVectorsMaxRange)) - sngGridSize

        ' Same open run as for rangers, but capped at 177 inches regardless of the sensor.
        For intY = 0 To CInt(sngLastMapSize)
            trvRawReadings.sngRange = intY

            Call subUpdateSlamMap(ftnLocationFromPossibleBotLocation(tmcScanVectorInches, trvRawReadings), 0)

        Next intY

        ' Do far edge of object at Range
        trvRawReadings.sngRange = trvScanVectors(intScanVectorNumber).sngRange

        ' Unlike rangers, the end point is always marked occupied. It uses the full reading even
        ' when the open run stopped at the 177-inch cap.
        Call subUpdateSlamMap(ftnLocationFromPossibleBotLocation(tmcScanVectorInches, trvRawReadings), 100)

    End Sub


    Public Sub subUpdateSlamMap(ByVal tmcMapLocation As typeMapCoordinate, ByVal intMeasuredOccupiedPercentage As Integer)
        ' ------------------------------
        ' Set up raw occupancy array and RAWMap for this location.
        '
        ' Range 0 to 255 is for for occupied percentage 0 to 100
        ' ------------------------------

        Dim byteStartMapValue As Byte
        Dim byteNewMapValue As Byte
        Dim sngDistanceWeight As Single
        Dim sngFreshnessWeight As Single

        ' Off-map points are clamped onto the border, so border cells absorb updates meant for
        ' cells beyond the map.
        tmcMapLocation = ftnCheckMapArrayLimits(tmcMapLocation)                     ' Make sure we don't write off end

        byteStartMapValue = byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y)

        ' -----------------------------
        ' Update SmallMap MapArray 
        ' Merge old map values with new ones.  Don;t consider a Value 1 measurement more valid.  The Value 1 measurement is just newer.
        ' Overlapping objects are of equal validity on each side of grid boundiary.
        ' Don't make low probability because 1 reading shows so.  Make "more open" if bot passes to 
        ' keep that wall from trying to regrow.
        ' -----------------------------


        ' Meassure weight.  Take 4 foot vision as reference Weight =1.  
        ' Make close measurement weighted more valid than far measurement
        sngDistanceWeight = ftnInchesToMapUnits(48) / ftnDistanceBetweenLocations(tbpBotPose.Location, tmcMapLocation)
        ' If point measured is closer than 4 ft, cap the weight at 1
        If sngDistanceWeight > 1 Then
            sngDistanceWeight = 1
        End If

        ' Make element older as uncertainty grows such that after 0.05% change after 20 moves with current uncertainties 
        ' but closer points invalidated first. (30 is estimate of 20 moves).  Do sqrt so distance to fresness is compatible
        ' Also don't let age of point matter if the point is more open or more occupied because of age
        sngFreshnessWeight = sngDistanceWeight * ftnInchesToMapUnits(30) / (ftnMapUnitsToInches(tbpBotPose.LocationUncertainty.X + tbpBotPose.LocationUncertainty.Y) * _
            sngGridSize + tbpBotPose.OrientationUncertainty) * Math.Abs(50 - intMeasuredOccupiedPercentage) / 50

        sngFreshnessWeight = Math.Sqrt(sngFreshnessWeight)
        If sngFreshnessWeight > 1 Then sngFreshnessWeight = 1

        ' -----------------------
        ' Temporary work-around for now because Kinect readings should have more weight.
        ' -----------------------
        sngFreshnessWeight = 1

        ' With the weight fixed at 1, an occupied reading raises any cell below 255 by 32, and an
        ' open reading lowers any cell above 0 by 8. An unexplored 127 becomes 159 after one hit,
        ' or 119 after one open pass, so one hit outweighs four open passes.
        If intMeasuredOccupiedPercentage * 2.55 * sngFreshnessWeight > byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) Then

            ' The measurement says that this pixel is more occupied than currently "Believed".  Increase Occupancy
            If byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) < 224 Then
                ' increase by some small amount proportional to the freshness for new data more valid
                byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) += 32 * sngFreshnessWeight
            Else
                ' Reached from 224 up. Below 224 the +32 tops out at 223 + 32 = 255, so the Byte
                ' never overflows.
                byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) = 255
            End If

        ElseIf intMeasuredOccupiedPercentage * 2.55 + 255 * (1 - sngFreshnessWeight) < byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) Then

            ' The measurement says that this pixel is more open than currently "Believed".  Decrease Occupancy
            If byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) > 7 Then
                ' decrease by some small amount proportional to the freshness for new data more valid
                byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) -= 8 * sngFreshnessWeight

            Else
                ' Reached at 7 and below. Above 7 the -8 bottoms out at 8 - 8 = 0.
                byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) = 0
            End If

        End If

        ' -----------------------------
        ' Move appropriate NavigationMap Value
        ' -----------------------------
        If byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) < 128 Then
            byteNavigationMap(tmcMapLocation.X, tmcMapLocation.Y) = 0
        Else
            byteNavigationMap(tmcMapLocation.X, tmcMapLocation.Y) = 255

        End If

        ' -----------------------------
        ' Move onto bmpSlamMap
        ' -----------------------------
        bmpSlamMap.SetPixel(tmcMapLocation.X, tmcMapLocation.Y, _
            ftnGreyToColor(255 - byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y)))

        byteNewMapValue = byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y)
    End Sub

    Public Sub subUpdateSlamMap_BotFootprint(ByVal tmcMapLocation As typeMapCoordinate)
        ' ------------------------------
        ' Set up raw occupancy array and RAWMap Bot Footprint for this location.
        ' ------------------------------

        Dim intCX As Integer
        Dim tmcLocation As typeMapCoordinate

        ' Example: sngBotDiameter 18 gives 6, which clears a 13 by 13 square around the bot.
        ' Footprint cells off the map are clamped by subUpdateSlamMap.
        intCX = sngBotDiameter / 3   ' Much less smaller than true circle for conservative footprint

        For tmcLocation.X = tmcMapLocation.X - intCX To tmcMapLocation.X + intCX
            For tmcLocation.Y = tmcMapLocation.Y - intCX To tmcMapLocation.Y + intCX
                Call subUpdateSlamMap(tmcLocation, 0)
            Next tmcLocation.Y
        Next tmcLocation.X

    End Sub

    Public Sub subThresholdSlamRawMapArrayToMapArray()

        ' Threshold the raw SLAM map array into the navigation map array

        Dim intX As Integer
        Dim intY As Integer

        ' Visits 0 to size - 1 only, and yields to the UI once per column.
        For intX = 0 To GotABotClass.Map_SizeX - 1
            Call subDoEventsIfMainThread()
            For intY = 0 To GotABotClass.Map_SizeY - 1

                If byteSlamRawMapArray(intX, intY) < 128 Then
                    byteNavigationMap(intX, intY) = 0
                Else
                    byteNavigationMap(intX, intY) = 255
                End If

            Next intY
        Next intX

    End Sub

    Public Sub subDisplayThresholdedSlamMap()
        Dim intX As Integer
        Dim intY As Integer

        On Error Resume Next

        Call subThresholdSlamRawMapArrayToMapArray()

        For intX = 0 To GotABotClass.Map_SizeX - 1
            Call subDoEventsIfMainThread()
            For intY = 0 To GotABotClass.Map_SizeY - 1

                ' Open cells draw white and walls black.
                If byteNavigationMap(intX, intY) = 0 Then
                    bmpSlamMap.SetPixel(intX, intY, ftnGreyToColor(255))
                Else
                    bmpSlamMap.SetPixel(intX, intY, ftnGreyToColor(0))
                End If
            Next intY
        Next intX

    End Sub

    Public Sub subDisplaySlamMap()
        ' ------------------------------
        ' Display Threshold Slam Map from Raw Map
        ' Shows how aware the Kinect/Kalman filter is of obstacles.  
        ' Window and Obstacle Avoidance run off the NavigationMap(which is looser for easier clearance calculation for slip when Threshold Map is off).
        ' ------------------------------
        Dim img As Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)
        ' Copied before the display mode is chosen. In smooth and edge modes bmpSlamMap is
        ' replaced by the processed image, so later SetPixel updates and the next pass start from
        ' that image.
        img = New Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)(bmpSlamMap)   ' Copy current Bitmap to image processor

        ' Off the UI thread nothing is redrawn and the status line is not updated.
        If GotABotClass.InvokeRequired = False Then
            ' Must be on same thread to let this happen.  Otherwise future events will just start later

            If frmSlam.mnuMapRaw.Checked Then
                ' -------------
                ' Display raw map
                ' -------------
                strStatusDriving = "SLAM Raw Map"

            ElseIf frmSlam.mnuMapThreshold.Checked Then
                ' -------------
                ' Display thresholded map
                ' -------------

                Call subDisplayThresholdedSlamMap()
                strStatusDriving = "SLAM Thresholded Map"

            ElseIf frmSlam.mnuMapSmooth.Checked Then
                ' -------------
                ' Threshold and smooth map for debug 
                ' -------------     

                Dim img_0 As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
                Dim imggray As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
                Dim imginvert As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)

                imggray = img.Convert(Of Emgu.CV.Structure.Gray, Byte)()
                ' Halving and then restoring the size blurs away detail below about two pixels
                ' before the Gaussian pass.
                img_0 = imggray.PyrDown()
                imggray = img_0.PyrUp
                img_0 = imggray.SmoothGaussian(3)               ' Smooth using 3 x 3 blur
                ' Pixels above 129 become white and the rest black.
                imginvert = img_0.ThresholdBinary(New Emgu.CV.Structure.Gray(129), New Emgu.CV.Structure.Gray(255))

                bmpSlamMap = imginvert.Convert(Of Emgu.CV.Structure.Bgr, Byte)().ToBitmap()

                strStatusDriving = "SLAM Smooth Map"

            ElseIf frmSlam.mnuMapEdge.Checked Then


                ' -------------
                ' Display edge map
                ' -------------     

                Dim img_0 As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
                Dim imggray As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
                Dim imgcanny As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)

                imggray = img.Convert(Of Emgu.CV.Structure.Gray, Byte)()
                img_0 = imggray.PyrDown()
                imggray = img_0.PyrUp
                img_0 = imggray
                ' Edges are found between gradient thresholds 64 and 120; Not flips them to black
                ' lines on white.
                imgcanny = img_0.Canny(New Emgu.CV.Structure.Gray(64), New Emgu.CV.Structure.Gray(120))   ' black on white

                bmpSlamMap = imgcanny.Not.Convert(Of Emgu.CV.Structure.Bgr, Byte)().ToBitmap()
                strStatusDriving = "SLAM Edge Map "

            End If

            Call GotABotClass.subUpdateStatusLine()
            GotABotClass.imgMap = bmpSlamMap
            GotABotClass.subRedraw(tbpBotPose)
        End If
    End Sub

    Public Function ftnFindNearestUnexploredLocation() As typeMapCoordinate
        ' ------------------------------
        ' Find the nearest unexplored location in the current Map
        ' ------------------------------

        Dim tmcMapLocation As typeMapCoordinate 	' Temp location in typeMapLocation
        Dim tmcNearestMapLocation As typeMapCoordinate ' Nearest empty location in typeMapLocation
        Dim boolFoundMap As Boolean               ' True if nearest if found.  To exit loops while still calculating if desired.
        Dim intOrientation As Integer             ' Angle from bot heading
        Dim intDistance As Integer                ' Distance from bot along angle
        Dim intX As Short, intY As Short              ' Subscript counters

        ' --------------------------------------
        ' If point in front of bot within 24" is open, go there instead
        ' --------------------------------------
        tmcNearestMapLocation = tbpBotPose.Location
        boolFoundMap = False

        ' Rays go out at -60, -30, 0, 30 and 60 degrees, stepping from the bot's edge out to 24
        ' inches.
        For intOrientation = -60 To 60 Step 30

            For intDistance = CInt(sngBotRadius) To CInt(ftnInchesToMapUnits(24))
                Call subDoEventsIfMainThread()

                tmcMapLocation = ftnLocationFromBot(intOrientation, intDistance)
                ' 143 is looser than the 128 wall threshold, so cells from 128 to 143 do not stop
                ' a ray.
                If byteSlamRawMapArray(tmcMapLocation.X, tmcMapLocation.Y) > 143 Then
                    ' This vector is blocked by wall.  Stop checking angles here.
                    Exit For
                ElseIf boolFoundMap = False Then
                    ' Find last unknow place between 0 and first wall
                    ' Don't mind different resolutions.  Keep the last open point or first point on maximum radius.
                    If ftnLocationUnexploredAndReachable(tmcMapLocation) = True Then
                        boolFoundMap = True
                    End If
                    tmcNearestMapLocation = tmcMapLocation
                End If

            Next
        Next


        ' --------------------------------------
        ' If no one close in front, search map from center out
        ' --------------------------------------
        For intX = CInt(sngBotRadius) To GotABotClass.Map_SizeX
            Call subDoEventsIfMainThread()
            For intY = CInt(sngBotRadius) To GotABotClass.Map_SizeY

                ' ------------------
                ' Only look for first New Open Place if program not done yet.

                If boolFoundMap = False Then
                    ' ------------------
                    ' See if new Map is available.  Boolean true if yes and added to Map already
                    ' ------------------
                    If boolFoundMap = False Then
                        tmcMapLocation = ftnConvertToTMC(tbpBotPose.Location.X + intX, _
                                                                tbpBotPose.Location.Y + intY)
                        ' The ByRef call clamps tmcMapLocation in place, so an off-map probe
                        ' returns the clamped border cell.
                        boolFoundMap = ftnLocationUnexploredAndReachable(tmcMapLocation)
                    End If
                    If boolFoundMap = False Then
                        tmcMapLocation = ftnConvertToTMC(tbpBotPose.Location.X - intX, _
                                                                tbpBotPose.Location.Y + intY)
                        boolFoundMap = ftnLocationUnexploredAndReachable(tmcMapLocation)
                    End If
                    If boolFoundMap = False Then
                        tmcMapLocation = ftnConvertToTMC(tbpBotPose.Location.X + intX, _
                                                                tbpBotPose.Location.Y - intY)
                        boolFoundMap = ftnLocationUnexploredAndReachable(tmcMapLocation)
                    End If
                    If boolFoundMap = False Then
                        tmcMapLocation = ftnConvertToTMC(tbpBotPose.Location.X - intX, _
                                                                tbpBotPose.Location.Y - intY)
                        boolFoundMap = ftnLocationUnexploredAndReachable(tmcMapLocation)
                    End If

                    If boolFoundMap = True Then
                        tmcNearestMapLocation = tmcMapLocation
                    End If

                End If

            Next
        Next
        ' If both searches fail, this is the bot's own cell or, when the rays passed open cells,
        ' the last of those.
        Return tmcNearestMapLocation

    End Function

    ''' <summary>
    ''' Clamps the caller's coordinate in place before testing.
    ''' </summary>
    Public Function ftnLocationUnexploredAndReachable(ByRef tmcLocation As typeMapCoordinate) As Boolean
        ftnLocationUnexploredAndReachable = False
        tmcLocation = ftnCheckMapArrayLimits(tmcLocation)
        If ftnLocationUnexplored(tmcLocation) = True AndAlso ftnLocationReachable(tmcLocation) = True Then
            ftnLocationUnexploredAndReachable = True
        End If

    End Function
    Public Function ftnLocationUnexplored(ByVal tmcLocation As typeMapCoordinate) As Boolean
        ' ------------------------------
        ' Return true if point isn't known by map to be clear or occupied 
        '
        ' ------------------------------
        Dim intX As Integer
        Dim intY As Integer
        Dim tmcLocationTemp As typeMapCoordinate

        On Error Resume Next

        ftnLocationUnexplored = False

        If ftnInWall(tmcLocation) = False Then

            ' Starts True; any cell in the +/- 1 inch box that is not exactly 127 clears it, so
            ' one update anywhere in the box counts as explored.
            ftnLocationUnexplored = True

            ' --------------------------
            ' Find +/- 1 inch around this point and make sure neither has been mapped including Bitmap mask limits.
            ' --------------------------

            For intX = tmcLocation.X - ftnInchesToMapUnits(1) To tmcLocation.X + ftnInchesToMapUnits(1)
                For intY = tmcLocation.Y - ftnInchesToMapUnits(1) To tmcLocation.Y + ftnInchesToMapUnits(1)
                    tmcLocationTemp = ftnConvertToTMC(intX, intY)
                    tmcLocationTemp = ftnCheckMapArrayLimits(tmcLocationTemp)
                    If byteSlamRawMapArray(tmcLocationTemp.X, tmcLocationTemp.Y) <> 127 Then ftnLocationUnexplored = False

                Next intY
            Next intX

        End If

    End Function

    Public Function ftnLocationReachable(ByVal tmcLocationToCheck As typeMapCoordinate) As Boolean
        ' ------------------------------
        ' Return true if point is currently open region of the map       ' Return True if it is less than 120 (most open).
        ' If there are open squares near it, it is reachable.  Always one move to get to a new square.
        ' Note:  Map array does above distinction but not this one.  This routine is used once only for path planning, not en-route to the final desination
        ' ------------------------------

        Dim intX As Integer
        Dim intY As Integer
        Dim tmcLocationTemp As typeMapCoordinate

        ftnLocationReachable = False

        Call subCheckMapArrayLimits(tmcLocationToCheck.X, tmcLocationToCheck.Y)

        ' At least 1 square around it has to be open in current map array so it isn't a 2 pixel wide crack or slantindented wall
        ' Only check free place.
        If byteNavigationMap(tmcLocationToCheck.X, tmcLocationToCheck.Y) < 120 Then

            For intX = ftnInchesToMapUnits(2) To ftnInchesToMapUnits(3)
                Call subDoEventsIfMainThread()
                For intY = ftnInchesToMapUnits(2) To ftnInchesToMapUnits(3)
                    ' --------------------------
                    ' Bot passes through 1 unit of open space. 
                    ' -------------------------- 
                    tmcLocationTemp = ftnCheckMapArrayLimits(ftnConvertToTMC(tmcLocationToCheck.X + intX, tmcLocationToCheck.Y + intY))
                    If byteSlamRawMapArray(tmcLocationTemp.X, tmcLocationTemp.Y) < 120 Then ftnLocationReachable = True
                    tmcLocationTemp = ftnCheckMapArrayLimits(ftnConvertToTMC(tmcLocationToCheck.X - intX, tmcLocationToCheck.Y + intY))
                    If byteSlamRawMapArray(tmcLocationTemp.X, tmcLocationTemp.Y) < 120 Then ftnLocationReachable = True
                    tmcLocationTemp = ftnCheckMapArrayLimits(ftnConvertToTMC(tmcLocationToCheck.X + intX, tmcLocationToCheck.Y - intY))
                    If byteSlamRawMapArray(tmcLocationTemp.X, tmcLocationTemp.Y) < 120 Then ftnLocationReachable = True
                    tmcLocationTemp = ftnCheckMapArrayLimits(ftnConvertToTMC(tmcLocationToCheck.X - intX, tmcLocationToCheck.Y - intY))
                    If byteSlamRawMapArray(tmcLocationTemp.X, tmcLocationTemp.Y) < 120 Then ftnLocationReachable = True
                Next intY
            Next intX

        End If

    End Function
    Public Sub subPushSlamRecords()

    End Sub
    Public Sub subConvertMapToStraightLines()

    End Sub

End Module
