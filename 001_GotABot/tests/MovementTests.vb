Imports Xunit

' Rocking a stuck bot free, stuck detection after a turn and collision recovery, through the
' program's movement code on the shipped map.
<Collection("GotABot")>
Public Class MovementTests
    Public Sub New()
        subOpenShippedMap()
        boolSimulatedMovement = False
        boolStop = False
        boolSlam = False
        intCompassUncertainty = 5555
    End Sub

    Private Function ftnStartPose() As typeBotPose
        ftnStartPose = ftnPose(60, 45, 0)
        ftnStartPose.LocationUncertainty = ftnLocation(2, 2)
        ftnStartPose.OrientationUncertainty = 5
    End Function

    <Fact>
    Public Sub RockingAfterATurnEndsFourInchesAhead()
        ' Forward 6 inches, then back 2 from where that move ended.
        boolSimulatedMovement = True
        tbpBotPose = ftnStartPose()
        Dim tbpEnd As typeBotPose = ftnGetUnStuck(ftnStartPose(), "Turn")
        Dim sngAhead As Single = (tbpEnd.Location.X - 60) * sngGridSize
        Assert.InRange(sngAhead, ftnInchesToMapUnits(3), ftnInchesToMapUnits(5))
    End Sub

    <Fact>
    Public Sub TurnThatDidNotHappenIsFoundStuck()
        ' No robot is selected, so the commanded 90-degree turn leaves the heading as it was; the
        ' pass after the move finds the bot stuck and rocks it: two forward moves.
        Dim boolER1Saved As Boolean = boolER1Selected
        Dim boolRRSaved As Boolean = boolRoboRealmBotSelected
        Try
            boolER1Selected = False
            boolRoboRealmBotSelected = False
            boolDrivingToDestination = False
            tbpBotPose = ftnStartPose()
            subInitializeDrivingControl()
            timeMoveCommandSent = Now
            Dim tbpAfterTurn As typeBotPose = ftnBotTurn(ftnStartPose(), 90, False)
            Dim intSequence As Integer = intDrivingSequenceNumber
            ftnPostMovement(tbpAfterTurn, strTypeOfMove, ftnStartPose())
            Assert.Equal(intSequence + 2, intDrivingSequenceNumber)
        Finally
            boolER1Selected = boolER1Saved
            boolRoboRealmBotSelected = boolRRSaved
            strTypeOfMove = ""
        End Try
    End Sub

    <Fact>
    Public Sub CollisionRecoveryWithoutMovesKeepsThePose()
        ' In STOP mode, and for an unidentified collision code, no recovery move is made: the
        ' pose that comes back is the one passed in, not the map's corner.
        boolSimulatedMovement = True
        Dim tbpStart As typeBotPose = ftnStartPose()
        tbpStart.Orientation = 90
        tbpBotPose = tbpStart
        boolStop = True
        Dim tbpEnd As typeBotPose = ftnCollisionRecovery(tbpStart)
        boolStop = False
        Assert.True(ftnMapLocationsEqual(tbpEnd.Location, tbpStart.Location), "stop: " & tbpEnd.Location.X & "," & tbpEnd.Location.Y)
        Assert.Equal(tbpStart.Orientation, tbpEnd.Orientation)
        byteCollisionCode = 0
        tbpEnd = ftnCollisionRecovery(tbpStart)
        Assert.True(ftnMapLocationsEqual(tbpEnd.Location, tbpStart.Location), "code 0: " & tbpEnd.Location.X & "," & tbpEnd.Location.Y)
        Assert.Equal(tbpStart.Orientation, tbpEnd.Orientation)
    End Sub
End Class
