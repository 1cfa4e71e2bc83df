Imports Xunit

' Paths and drives on the shipped map: three rooms whose walls are black pixels, joined by
' doorways (the wall at x 119-121 is open for y 70-110).
<Collection("GotABot")>
Public Class NavigationTests
    ''' <summary>
    ''' Every test starts from a freshly opened shipped map with simulated movement, stop and SLAM
    ''' cleared, because these flags are shared module state that other tests in the collection
    ''' change.
    ''' </summary>
    Public Sub New()
        subOpenShippedMap()
        boolSimulatedMovement = False
        boolStop = False
        boolSlam = False
    End Sub

    <Fact>
    Public Sub SimulatedDriveReachesADestinationBehindAWall()
        boolSimulatedMovement = True
        tbpBotPose = ftnPose(60, 45, 0)
        ' The goal is across the wall at x 119-121, and at y 45 it is outside the doorway, so the
        ' drive has to detour through the doorway.
        Dim tmcGoal As typeMapCoordinate = ftnLocation(180, 45)
        tmcDestination = tmcGoal
        subDriveToDestination_Top(tmcGoal)
        ' Arrival counts if the bot ends within a third of its diameter of the goal.
        Assert.True(ftnDistanceBetweenLocations(tbpBotPose.Location, tmcGoal) <= sngBotDiameter / 3,
                    "ended at " & tbpBotPose.Location.X & "," & tbpBotPose.Location.Y)
        Assert.True(intDrivingSequenceNumber > 1)
    End Sub

    <Fact>
    Public Sub PathGoesThroughTheDoorway()
        Dim tmcStart As typeMapCoordinate = ftnLocation(60, 45)
        Dim tmcGoal As typeMapCoordinate = ftnLocation(180, 45)
        subGeneratePathMatrix()
        Assert.True(ftnFindPathToDestination(tmcGoal, tmcStart))
        Dim tmcCell As typeMapCoordinate = tmcStart
        Dim intSteps As Integer = 0
        ' The 1000-step cap ends the walk if following the lowest-cost neighbours never reaches
        ' the goal. Each cell on the way must be free, and any cell in column 120 must lie inside
        ' the doorway.
        Do Until ftnMapLocationsEqual(tmcCell, tmcGoal) Or intSteps > 1000
            tmcCell = ftnFindLowestCostNeighbor(tmcCell, False)
            Assert.False(boolOccupiedCell(tmcCell.X, tmcCell.Y))
            If tmcCell.X = 120 Then Assert.InRange(tmcCell.Y, 70, 110)
            intSteps += 1
        Loop
        Assert.True(ftnMapLocationsEqual(tmcCell, tmcGoal))
    End Sub
End Class
