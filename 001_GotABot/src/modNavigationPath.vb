' Plans a route over the cost grid. subGeneratePathMatrix turns byteNavigationMap into base costs
' in intPathArray. ftnFindPathToDestination then floods routing codes out from the destination,
' starting at 4097, until the start cell holds one, so a cell's code grows with steps and base
' costs from the destination. The other functions walk that field downhill from the start: one
' step, then a straight run, then runs merged while ftnClearPath finds the straight line open. The
' flood overwrites intPathArray, so subGeneratePathMatrix must run before each search.
Imports System.Double
Imports System.Math
Imports System.Threading.Thread
Module modNavigationPath

    ''' <summary>
    ''' Used three ways: as the path cost of near-wall cells, as the expansion limit in
    ''' subUpdateCell, and as the largest gap of empty codes the flood skips before it gives up.
    ''' </summary>
    Const constNearWall As Integer = 512
    Const constTimeOut As Integer = 1000   ' milliseconds, used only while SLAM runs

    Dim sngTurnAngle As Single
    ''' <summary>
    ''' Cells whose value is not below this never receive a routing code.
    ''' </summary>
    Dim intMaxThreshold As Integer
    ''' <summary>
    ''' Indexed by routing code; True once any cell holds that code, so the flood can skip codes no
    ''' cell has.
    ''' </summary>
    Dim boolLocationDefined(64096) As Boolean

    Public Sub subGeneratePathMatrix()

        Dim shortX As Short
        Dim shortY As Short
        Dim shortMapSizeX As Short
        Dim bytePixel As Byte
        Dim byteCeilingThreshold As Byte

        strStatusDriving = intDrivingSequenceNumber & " : Generating Path Matrix "
        Call GotABotClass.subUpdateStatusLine()

        shortMapSizeX = GotABotClass.Map_SizeX
        ' Buffer cost is constMaxBufferSpaceCost minus inches from an obstacle, so a cost above
        ' this lies within about one bot radius of an occupied cell.
        byteNoGoNearWallSpaceThreshold = constMaxBufferSpaceCost - ftnMapUnitsToInches(sngBotRadius) - 0.5
        byteCeilingThreshold = constMaxBufferSpaceCost - intBufferSpaceMaxSize
        If byteCeilingThreshold < constMinimumBufferSpaceCost Then
            byteCeilingThreshold = constMinimumBufferSpaceCost
        End If

        For shortX = 0 To GotABotClass.Map_SizeX - 0
            For shortY = 0 To GotABotClass.Map_SizeY - 0
                bytePixel = byteNavigationMap(shortX, shortY)
                ' The order matters. 255 becomes an impassable 65535. The near-wall band becomes
                ' 512, which subUpdateCell blocks unless intMaxThreshold is 513. Other buffer
                ' cells of value v become v + 4, and free cells keep their raw cost.
                If bytePixel = 255 Then
                    intPathArray(shortX, shortY) = 65535
                ElseIf bytePixel > byteNoGoNearWallSpaceThreshold And bytePixel < constMaxBufferSpaceCost Then
                    intPathArray(shortX, shortY) = constNearWall
                ElseIf bytePixel >= byteCeilingThreshold Then
                    intPathArray(shortX, shortY) = 4 + bytePixel
                Else
                    intPathArray(shortX, shortY) = bytePixel
                End If
            Next
        Next

    End Sub

    Public Function ftnFindPathToDestination(ByVal tmcDestination As typeMapCoordinate, ByVal tmcStartLocation As typeMapCoordinate) As Boolean

        Const constEncodMaxLimit As Integer = 60000

        Dim intRoutingCodeLoop As Integer
        Dim intRoutingCodeHighestCalculated As Integer
        Dim shortX As Short
        Dim shortY As Short
        Dim shortMapSizeX As Short
        Dim shortMapSizeY As Short
        Dim intTestValue As Integer
        Dim boolSuccess As Boolean = True
        Dim datetimeTimeOut As DateTime

        strStatusDriving = intDrivingSequenceNumber & " : Finding Path to Destination "
        Call GotABotClass.subUpdateStatusLine()

        ' Subtracting 1 keeps the last row and column out of the scan; subUpdateCellNeighbors
        ' never writes index UBound either.
        shortMapSizeX = UBound(intPathArray) - 1
        shortMapSizeY = UBound(intPathArray, 2) - 1
        intRoutingCodeLoop = 4097
        ' When ftnInWall is True for the pose, the threshold is 513, so constNearWall cells (512)
        ' pass the < test in subUpdateCell and can be coded.
        If ftnInWall(tbpBotPose.Location) = True Then
            intMaxThreshold = 513
        Else
            intMaxThreshold = constNearWall
        End If

        ' Only flags from constDestinationCost upward are cleared.
        For intTestValue = constDestinationCost To UBound(boolLocationDefined)
            boolLocationDefined(intTestValue) = False
        Next

        intPathArray(tmcDestination.X, tmcDestination.Y) = intRoutingCodeLoop
        Call subDoEventsIfMainThread()

        datetimeTimeOut = Now.AddMilliseconds(constTimeOut)
        intRoutingCodeHighestCalculated = constDestinationCost
        ' Each pass expands every cell holding the current code. It stops when the start is coded,
        ' at 60000, on shutdown or stop, on the SLAM timeout, or when the code runs more than 512
        ' past the last code that had cells.
        Do While (intPathArray(tmcStartLocation.X, tmcStartLocation.Y) < constDestinationCost) And (intRoutingCodeLoop < constEncodMaxLimit) And (boolShutDown = False) And (boolStop = False) And ((boolSlam = False) Or (Now < datetimeTimeOut)) And (intRoutingCodeLoop - intRoutingCodeHighestCalculated <= constNearWall)
            For shortX = 0 To shortMapSizeX
                For shortY = 0 To shortMapSizeY
                    If intPathArray(shortX, shortY) = intRoutingCodeLoop Then
                        Call subUpdateCellNeighbors(shortX, shortY, intRoutingCodeLoop + 1)
                        intRoutingCodeHighestCalculated = intRoutingCodeLoop + 1
                    End If
                Next
                Call subDoEventsIfMainThread()
            Next
            intRoutingCodeLoop = intRoutingCodeLoop + 1
            ' Jumps to the next code some cell actually holds, so gaps left by base costs need no
            ' full-map scans.
            Do Until boolShutDown = True Or (boolStop = True) Or (boolLocationDefined(intRoutingCodeLoop) = True) Or (intRoutingCodeLoop >= constEncodMaxLimit)
                intRoutingCodeLoop = intRoutingCodeLoop + 1
            Loop
        Loop

        ' Repeats the loop's failure exits. Reaching the start, or a shutdown or stop, leaves
        ' success True.
        If (intRoutingCodeLoop >= constEncodMaxLimit) Or ((boolSlam = True) And (Now > datetimeTimeOut)) Or (intRoutingCodeLoop - intRoutingCodeHighestCalculated > constNearWall) Then
            boolSuccess = False
            If boolSlam = False Then
                strStatusDriving = intDrivingSequenceNumber & " : Invalid Destination. -"
                Call GotABotClass.subUpdateAllText(tbpBotPose)
                ftnSendCommand("play phrase 'Error - Invalid Destination'")
            End If
        End If

        Call subShowPath(tmcDestination)

        Return boolSuccess

    End Function

    ''' <summary>
    ''' Offers the eight neighbors a code: orthogonal ones get intNextLocationCost + 1 and diagonal
    ''' ones + 2, added onto their base cost. From code 4097 (called with 4098), a free orthogonal
    ''' cell gets 4099, a diagonal one 4100, and an orthogonal cell of base 10 gets 4109.
    ''' </summary>
    Public Sub subUpdateCellNeighbors(ByVal intX As Short, ByVal intY As Short, ByVal intNextLocationCost As Integer)

        Dim shortMapSizeX As Short
        Dim shortMapSizeY As Short
        Dim shortNeighborX As Short
        Dim shortNeighborY As Short

        shortMapSizeX = UBound(intPathArray)
        shortMapSizeY = UBound(intPathArray, 2)

        intNextLocationCost = intNextLocationCost + 1
        shortNeighborX = intX
        For shortNeighborY = intY - 1 To intY + 1 Step 2
            If (shortNeighborX <> -1) And (shortNeighborY <> -1) And (shortNeighborY <> shortMapSizeY) Then
                Call subUpdateCell(shortNeighborX, shortNeighborY, intNextLocationCost)
            End If
        Next
        shortNeighborY = intY
        For shortNeighborX = intX - 1 To intX + 1 Step 2
            If (shortNeighborX <> -1) And (shortNeighborX <> UBound(intPathArray)) And (shortNeighborY <> -1) Then
                Call subUpdateCell(shortNeighborX, shortNeighborY, intNextLocationCost)
            End If
        Next

        intNextLocationCost = intNextLocationCost + 1
        For shortNeighborX = intX - 1 To intX + 1 Step 2
            For shortNeighborY = intY - 1 To intY + 1 Step 2
                If (shortNeighborX <> -1) And (shortNeighborX <> shortMapSizeX) And (shortNeighborY <> -1) And (shortNeighborY <> shortMapSizeY) Then
                    Call subUpdateCell(shortNeighborX, shortNeighborY, intNextLocationCost)
                End If
            Next
        Next

        Call subDoEventsIfMainThread()

    End Sub

    ''' <summary>
    ''' Writes only while the cell still holds a base value below intMaxThreshold. Every code is at
    ''' least 4097, so the first code a cell receives stands.
    ''' </summary>
    Private Sub subUpdateCell(ByVal intCellX As Short, ByVal intCellY As Short, ByVal intNextLocationCost As Integer)

        ' An indexing error here is passed over so the flood carries on.
        On Error Resume Next

        If intPathArray(intCellX, intCellY) < intMaxThreshold Then
            intPathArray(intCellX, intCellY) += intNextLocationCost
            boolLocationDefined(intPathArray(intCellX, intCellY)) = True
        End If

    End Sub

    ''' <summary>
    ''' Looks for a better cell in the 3x3 window: one whose routing code is lower than the best
    ''' found so far, or the shared tmcDestination whenever it is in the window. If none qualifies,
    ''' the current cell is returned. boolNearWall is set when the code drops by more than 3, which
    ''' is more than a plain orthogonal (2) or diagonal (3) step over free cells adds.
    ''' </summary>
    Public Function ftnFindLowestCostNeighbor(ByVal tmcCurrentLocation As typeMapCoordinate, ByRef boolNearWall As Boolean) As typeMapCoordinate

        Dim tmcMapCell As typeMapCoordinate
        Dim tmcTestCell As typeMapCoordinate
        Dim intPathArrayCell As Integer
        Dim shortX As Short
        Dim shortY As Short
        Dim shortMapSizeX As Short
        Dim shortMapSizeY As Short

        shortMapSizeX = UBound(intPathArray)
        shortMapSizeY = UBound(intPathArray, 2)

        tmcMapCell = tmcCurrentLocation
        boolNearWall = False

        For shortX = tmcCurrentLocation.X - 1 To tmcCurrentLocation.X + 1
            For shortY = tmcCurrentLocation.Y - 1 To tmcCurrentLocation.Y + 1
                If (shortX <> -1) And (shortX < shortMapSizeX) And (shortY <> -1) And (shortY < shortMapSizeY) Then
                    With tmcTestCell
                        .X = shortX
                        .Y = shortY
                    End With
                    intPathArrayCell = intPathArray(shortX, shortY)
                    ' Values below constDestinationCost are base costs, not routing codes, and are
                    ' never chosen.
                    If ((intPathArrayCell >= constDestinationCost) And (intPathArrayCell < intPathArray(tmcMapCell.X, tmcMapCell.Y))) Or (tmcTestCell.X = tmcDestination.X And tmcTestCell.Y = tmcDestination.Y) Then
                        tmcMapCell.X = shortX
                        tmcMapCell.Y = shortY
                    End If
                End If
            Next
        Next

        If intPathArray(tmcCurrentLocation.X, tmcCurrentLocation.Y) - intPathArray(tmcMapCell.X, tmcMapCell.Y) > 3 Then
            boolNearWall = True
        End If

        Return tmcMapCell

    End Function

    ''' <summary>
    ''' Picks the next waypoint: the farthest turn point on the downhill path that a straight line
    ''' from the start still clears, then adjusted by ftnTurnLocationSafer.
    ''' </summary>
    Public Function ftnFindTurnLocation(ByVal tmcStartLocation As typeMapCoordinate, ByVal boolNearWall As Boolean) As typeMapCoordinate

        On Error Resume Next

        Dim boolClearPath As Boolean
        Dim tmcNextLocationRequiringTurn As typeMapCoordinate
        Dim tmcLowestCostNeighbor As typeMapCoordinate
        Dim tmcCurrentLocation As typeMapCoordinate
        Dim tmcNextLocation As typeMapCoordinate
        Dim shortTurnAngle As Short
        Dim sngOrientation As Single
        Dim datetimeTimeOut As DateTime

        sngOrientation = tbpBotPose.Orientation
        tmcNextLocationRequiringTurn = ftnNextLocationRequiringTurn(tmcStartLocation, boolNearWall, sngOrientation)

        ' If reaching the first run's end already needs a turn, the heading is reset to the first
        ' downhill step and the run is recomputed from there.
        If ftnTypeOfMove(tmcStartLocation, tmcNextLocationRequiringTurn, sngTurnAngle) = "Turn" Then
            sngOrientation = ftnP1ToP2Angle(tmcStartLocation, ftnFindLowestCostNeighbor(tmcStartLocation, 0))
            tmcNextLocationRequiringTurn = ftnNextLocationRequiringTurn(tmcNextLocationRequiringTurn, boolNearWall, sngOrientation)
        End If
        Call subDoEventsIfMainThread()

        datetimeTimeOut = Now.AddMilliseconds(constTimeOut)
        ' Each pass advances to the next turn point and tests the straight line from the start to
        ' it, so small turns merge into one drive while the line stays clear.
        Do
            tmcCurrentLocation = tmcNextLocationRequiringTurn
            tmcNextLocationRequiringTurn = ftnNextLocationRequiringTurn(tmcNextLocationRequiringTurn, boolNearWall, sngOrientation)
            sngOrientation = ftnP1ToP2Angle(tmcCurrentLocation, ftnFindLowestCostNeighbor(tmcCurrentLocation, 0))
            tmcLowestCostNeighbor = tmcCurrentLocation
            boolClearPath = ftnClearPath(tmcStartLocation, tmcNextLocationRequiringTurn, tmcNextLocation)
            Call subDoEventsIfMainThread()
        Loop Until (boolShutDown = True) Or (boolStop = True) Or (boolClearPath = False) Or ftnMapLocationsEqual(tmcNextLocationRequiringTurn, tmcDestination) Or ((boolSlam = True) And (Now >= datetimeTimeOut)) Or ftnMapLocationsEqual(tmcNextLocationRequiringTurn, tmcStartLocation)
        ' A blocked line falls back to the turn point this pass started from.
        If boolClearPath = False Then
            tmcNextLocationRequiringTurn = tmcCurrentLocation
        End If
        tmcNextLocationRequiringTurn = ftnTurnLocationSafer(tmcStartLocation, tmcNextLocationRequiringTurn)

        Return tmcNextLocationRequiringTurn

    End Function

    ''' <summary>
    ''' Steps downhill until the step heading differs from sngOrientation by 4 or more, the code
    ''' stops falling, the cell is uncoded, or the destination is reached. It also stops on stop or
    ''' the SLAM timeout of constTimeOut / 2 (500 ms). After a heading change, the returned cell is
    ''' the first one off the straight run.
    ''' </summary>
    Public Function ftnNextLocationRequiringTurn(ByVal tmcStartLocation As typeMapCoordinate, ByVal boolNearWall As Boolean, ByVal sngOrientation As Single) As typeMapCoordinate

        Dim tmcCurrentLocation As typeMapCoordinate
        Dim tmcNextLocation As typeMapCoordinate
        Dim datetimeTimeOut As DateTime

        tmcCurrentLocation = tmcStartLocation
        datetimeTimeOut = Now.AddMilliseconds(constTimeOut / 2)
        Do
            tmcNextLocation = tmcCurrentLocation
            tmcCurrentLocation = ftnFindLowestCostNeighbor(tmcNextLocation, boolNearWall)
            Call subDoEventsIfMainThread()
        Loop Until (boolShutDown = True) Or (boolStop = True) Or ((boolSlam = True) And (Now > datetimeTimeOut)) Or (Abs(ftnAngleDifference(ftnP1ToP2Angle(tmcNextLocation, tmcCurrentLocation), sngOrientation)) >= 4) Or (intPathArray(tmcCurrentLocation.X, tmcCurrentLocation.Y) < constDestinationCost) Or (intPathArray(tmcCurrentLocation.X, tmcCurrentLocation.Y) >= intPathArray(tmcNextLocation.X, tmcNextLocation.Y)) Or ftnMapLocationsEqual(tmcCurrentLocation, tmcDestination)

        Return tmcCurrentLocation

    End Function

    Public Function ftnTypeOfMove(ByVal tmcCurrentLocation As typeMapCoordinate, ByVal tmcNextLocation As typeMapCoordinate, ByRef intTurnAngle As Short) As String

        intTurnAngle = ftnAngleOfTurn(tmcCurrentLocation, tmcNextLocation)
        ' With sngBotMovementAccuracy 0.5 a turn needs more than 6; with 1.0, more than 3.
        If Abs(ftnConvertTo180(intTurnAngle)) > (3 / sngBotMovementAccuracy) Then
            Return "Turn"
        Else
            Return "Fwd"
        End If

    End Function

    ''' <summary>
    ''' Samples cells along the line in steps of about one inch, from the bot radius out to just
    ''' past the end. It fails at the first cell that costs more than the start and exceeds a tier
    ''' limit based on C = constMaxBufferSpaceCost - intBufferSpaceMaxSize, with inch figures scaled
    ''' by accuracy. Past 65 inches the limit is C; past 40 it is C+2; past 12, or with large pose
    ''' uncertainty, it is C+5; with large uncertainty alone, C+2; otherwise C+5.
    ''' </summary>
    Public Function ftnClearPath(ByVal tmcStartLocation As typeMapCoordinate, ByVal tmcEndLocation As typeMapCoordinate, ByRef tmcFurthestSafeLocation As typeMapCoordinate) As Boolean

        On Error Resume Next

        Dim intMapBucketArrayValue As Integer
        Dim boolClearPath As Boolean = True
        Dim sngDistanceBetweenLocations As Single
        Dim tmcMapCell As typeMapCoordinate
        Dim sngDistanceToDest As Single = ftnDistanceBetweenLocations(tmcStartLocation, tmcEndLocation)
        Dim trvLocationVector As typeRangeVector
        Dim shortRange As Integer
        Dim byteTraversabilityCurrent As Byte
        Dim byteTraversabilitySensorData As Byte

        ' The bearing is taken relative to the pose heading, as the range vector expects.
        trvLocationVector.sngAngle = ftnConvertTo360(ftnP1ToP2Angle(tmcStartLocation, tmcEndLocation) - tbpBotPose.Orientation)
        byteTraversabilityCurrent = byteNavigationMap(tmcStartLocation.X, tmcStartLocation.Y)
        tmcFurthestSafeLocation = tmcStartLocation

        ' The step is rounded to whole cells: 1.4 cells per inch gives Int(1.9) = 1.
        For shortRange = sngBotRadius To sngDistanceToDest + 1 Step Int(ftnInchesToMapUnits(1) / sngGridSize + 0.5)
            trvLocationVector.sngRange = shortRange
            tmcMapCell = ftnLocationFromPossibleBotLocation(tmcStartLocation, trvLocationVector)
            byteTraversabilitySensorData = byteNavigationMap(tmcMapCell.X, tmcMapCell.Y)
            ' Cells no costlier than the start never block, so a bot already inside a buffer is
            ' not stopped by its own cost level.
            If byteTraversabilitySensorData > byteTraversabilityCurrent Then
                sngDistanceBetweenLocations = ftnDistanceBetweenLocations(tmcStartLocation, tmcMapCell)
                If (sngDistanceBetweenLocations >= ftnInchesToMapUnits(65) * sngBotMovementAccuracy) And (byteTraversabilitySensorData > constMaxBufferSpaceCost - intBufferSpaceMaxSize) Then
                    boolClearPath = False
                    Exit For
                ElseIf (sngDistanceBetweenLocations >= ftnInchesToMapUnits(40) * sngBotMovementAccuracy) And (byteTraversabilitySensorData > constMaxBufferSpaceCost - intBufferSpaceMaxSize + 2) Then
                    boolClearPath = False
                    Exit For
                ElseIf ((sngDistanceBetweenLocations >= ftnInchesToMapUnits(12) * sngBotMovementAccuracy) Or (ftnMapUnitsToInches(tbpBotPose.LocationUncertainty.X + tbpBotPose.LocationUncertainty.Y) * sngGridSize > ftnInchesToMapUnits(23))) And (byteTraversabilitySensorData > (constMaxBufferSpaceCost - intBufferSpaceMaxSize) + 5) Then
                    boolClearPath = False
                    Exit For
                ElseIf (ftnMapUnitsToInches(tbpBotPose.LocationUncertainty.X + tbpBotPose.LocationUncertainty.Y) * sngGridSize > ftnInchesToMapUnits(23)) And (byteTraversabilitySensorData > (constMaxBufferSpaceCost - intBufferSpaceMaxSize) + 2) Then
                    boolClearPath = False
                    Exit For
                ElseIf byteTraversabilitySensorData > (constMaxBufferSpaceCost - intBufferSpaceMaxSize) + 5 Then
                    boolClearPath = False
                    Exit For
                End If
            End If
            Call subDoEventsIfMainThread()
        Next

        ' Holds the last cell sampled, which on a block is the blocking cell.
        tmcFurthestSafeLocation = tmcMapCell

        Return boolClearPath

    End Function

    ''' <summary>
    ''' For a segment longer than half sngMaxTravel and 14 inches, probes 9 inches past the end. If
    ''' that cell is above the buffer ceiling, the end is pulled in to 3 inches short (range + 9 -
    ''' 12).
    ''' </summary>
    Public Function ftnTurnLocationSafer(ByVal tmcStartLocation As typeMapCoordinate, ByVal tmcEndLocation As typeMapCoordinate) As typeMapCoordinate

        Dim trvLocationVector As typeRangeVector
        Dim tmcMapLocation As typeMapCoordinate
        Dim tmcReturnValue As typeMapCoordinate = tmcEndLocation

        trvLocationVector.sngRange = ftnDistanceBetweenLocations(tmcStartLocation, tmcEndLocation)
        If (trvLocationVector.sngRange > (sngMaxTravel / 2)) And (trvLocationVector.sngRange > ftnInchesToMapUnits(14)) Then
            trvLocationVector.sngAngle = ftnConvertTo360(ftnP1ToP2Angle(tmcStartLocation, tmcEndLocation) - tbpBotPose.Orientation)
            trvLocationVector.sngRange = trvLocationVector.sngRange + ftnInchesToMapUnits(9)
            tmcMapLocation = ftnLocationFromPossibleBotLocation(tmcStartLocation, trvLocationVector)
            If byteNavigationMap(tmcMapLocation.X, tmcMapLocation.Y) > (constMaxBufferSpaceCost - intBufferSpaceMaxSize) Then
                trvLocationVector.sngRange = trvLocationVector.sngRange - ftnInchesToMapUnits(12)
                tmcReturnValue = ftnLocationFromPossibleBotLocation(tmcStartLocation, trvLocationVector)
            End If
        End If

        Return tmcReturnValue

    End Function

End Module
