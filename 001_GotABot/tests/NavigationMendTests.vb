Imports Xunit

' Mends in the map conversion, the path legs and the angle comparison, checked on the shipped map.
<Collection("GotABot")>
Public Class NavigationMendTests
    Public Sub New()
        boolSimulatedMovement = False
        boolStop = False
        boolSlam = False
    End Sub

    <Fact>
    Public Sub FirstMapConversionAddsBufferNextToWalls()
        ' At start intBufferSpaceMaxSize is 0; opening the map converts it once.
        intBufferSpaceMaxSize = 0
        subOpenShippedMap()
        ' Two cells below the wall y 89-91 (x 0-39), white floor gets a buffer cost.
        Assert.True(byteNavigationMap(20, 93) > 0, "cost " & byteNavigationMap(20, 93))
        Assert.Equal(0, CInt(byteNavigationMap(60, 140)))
    End Sub

    <Fact>
    Public Sub SouthwardLegRunsItsLength()
        subOpenShippedMap()
        Dim tmcStart As typeMapCoordinate = ftnLocation(60, 100)
        Dim tmcGoal As typeMapCoordinate = ftnLocation(60, 140)
        tbpBotPose = ftnPose(60, 100, 270)
        tmcDestination = tmcGoal
        subGeneratePathMatrix()
        Assert.True(ftnFindPathToDestination(tmcGoal, tmcStart))
        Dim sngHeading As Single = ftnP1ToP2Angle(tmcStart, ftnFindLowestCostNeighbor(tmcStart, False))
        Dim tmcTurn As typeMapCoordinate = ftnNextLocationRequiringTurn(tmcStart, False, sngHeading)
        Assert.True(ftnMapLocationsEqual(tmcTurn, tmcGoal), "stopped at " & tmcTurn.X & "," & tmcTurn.Y)
    End Sub

    <Fact>
    Public Sub AnglesFarApartAreNotWithinUncertainty()
        Assert.False(ftnAnglesWithinUncertainty(CShort(10), CShort(170), CShort(5)))
        Assert.False(ftnAnglesWithinUncertainty(10.0F, 170.0F, 5.0F))
    End Sub
End Class
