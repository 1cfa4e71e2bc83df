Imports Xunit

' The Range Finders window: a reading as a vector from the bot's centre, and the enabled count.
<Collection("GotABot")>
Public Class RangeFinderTests
    <Fact>
    Public Sub ReadingBecomesVectorFromBotCentre()
        subUseProgramFolder()
        Dim frm As GotABot.frmRangeFinder = GotABot.My.MyProject.Forms.frmRangeFinder
        Dim trfSaved() As typeRangeFinder = CType(trfRangeFinders.Clone(), typeRangeFinder())
        Dim intEnabledSaved As Short = intNumberOfEnabledRangers
        Try
            For intCount = 1 To UBound(trfRangeFinders)
                trfRangeFinders(intCount).boolEnable = False
            Next
            intHighestEnabledRangerNumber = 14
            Assert.False(frm.ftnRangersAreEnabled())
            ' A ranger 8 ahead looking left, reading 6: the point is 8 ahead and 6 left.
            trfRangeFinders(2).intOffset = ftnLocation(8, 0)
            trfRangeFinders(2).boolEnable = True
            Dim trvVector As typeRangeVector = frm.ftnRangeFinderVector(2, 6, 90)
            Assert.Equal(10.0F, trvVector.sngRange, 3)
            Assert.Equal(36.87F, trvVector.sngAngle, 2)
            Assert.True(frm.ftnRangersAreEnabled())
            Assert.Equal(1S, intNumberOfEnabledRangers)
        Finally
            trfSaved.CopyTo(trfRangeFinders, 0)
            intNumberOfEnabledRangers = intEnabledSaved
        End Try
    End Sub
End Class
