Imports Xunit

' The map conversion, the path legs, the angle comparison, points from a pose and the wait, checked on the shipped map.
<Collection("GotABot")>
Public Class NavigationUtilityTests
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

    <Fact>
    Public Sub PointsFromAPossiblePoseFollowItsOrientation()
        subUseProgramFolder()
        Dim tbpSaved As typeBotPose = tbpBotPose
        Try
            tbpBotPose = ftnPose(60, 45, 0)
            Dim tbpPossible As typeBotPose = ftnPose(100, 100, 90)
            Dim trvAhead As typeRangeVector
            trvAhead.sngRange = 10
            ' Ten units ahead of a bot facing 90 degrees is ten cells up the map.
            Dim tmcExpected As typeMapCoordinate = ftnLocation(100, 90)
            Assert.Equal(tmcExpected, ftnLocationFromPossibleBotPose(tbpPossible, ftnLocation(10, 0)))
            Assert.Equal(tmcExpected, ftnLocationFromPossibleBotPose(tbpPossible, trvAhead))
            Assert.Equal(tmcExpected, ftnLocationFromPossibleBotPose(tbpPossible, 0, 10))
        Finally
            tbpBotPose = tbpSaved
        End Try
    End Sub

    <Fact>
    Public Sub WaitLastsItsTimeWhenAnotherThreadWaits()
        subUseProgramFolder()
        Dim dtStart As DateTime = Now
        Dim thdOther As New Threading.Thread(Sub() subWait(100))
        ' The other thread starts its short wait while this one is in its long wait.
        Dim tmrStart As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tmrStart.Tick, Sub()
                                      tmrStart.Stop()
                                      thdOther.Start()
                                  End Sub
        tmrStart.Start()
        subWait(1000)
        tmrStart.Dispose()
        thdOther.Join()
        Assert.True((Now - dtStart).TotalMilliseconds >= 950, "waited " & (Now - dtStart).TotalMilliseconds)
    End Sub
End Class
