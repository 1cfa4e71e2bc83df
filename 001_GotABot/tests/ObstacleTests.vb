Imports Xunit

' Obstacle vectors from the rangers and from the map.
<Collection("GotABot")>
Public Class ObstacleTests
    Public Sub New()
        subOpenShippedMap()
        boolSimulatedMovement = False
        boolStop = False
        boolSlam = False
    End Sub

    <Fact>
    Public Sub EnabledRangerSeeingAWallAheadGivesAVector()
        ' Cloning an array of structures copies their values, so CopyTo in Finally puts every
        ' ranger back as it was.
        Dim trfSaved() As typeRangeFinder = CType(trfRangeFinders.Clone(), typeRangeFinder())
        Try
            ' The loop starts at 1, so rangers 1 and up are disabled. Ranger 1 is then the only
            ' one of those enabled again.
            For intCount = 1 To UBound(trfRangeFinders)
                trfRangeFinders(intCount).boolEnable = False
            Next
            intHighestEnabledRangerNumber = 14
            tbpBotPose = ftnPose(60, 45, 0)
            With trfRangeFinders(1)
                .boolEnable = True
                ' The ranger sits at the bot's centre, aims straight ahead and reads 30 cm. It
                ' should give a vector of that length, within one map unit, at angle 0.
                .intOffset = ftnLocation(0, 0)
                .intOrientation = 0
                .sngRange = ftnCmToMapUnits(30)
            End With
            Dim trvVector As typeRangeVector = ftnRangerObstacleVector(False)
            Assert.InRange(trvVector.sngRange, ftnCmToMapUnits(30) - 1, ftnCmToMapUnits(30) + 1)
            Assert.Equal(0.0F, trvVector.sngAngle)
        Finally
            trfSaved.CopyTo(trfRangeFinders, 0)
        End Try
    End Sub

    <Fact>
    Public Sub MapWallOnTheLeftOfThePathIsFound()
        ' Facing east at (100,95), the wall y 89-91 (x 81-121) is 4 cells to the left.
        Dim trvVector As typeRangeVector = ftnMapObstacleVector(ftnPose(100, 95, 0), ftnInchesToMapUnits(12))
        ' The wall must be found within the bot's radius of the pose, and its angle must fall
        ' strictly on one side of the heading.
        Assert.True(trvVector.sngRange <= sngBotRadius, "range " & trvVector.sngRange)
        Assert.InRange(trvVector.sngAngle, 1.0F, 179.0F)
    End Sub
End Class
