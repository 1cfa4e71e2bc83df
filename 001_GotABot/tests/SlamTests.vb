Imports Xunit

' The SLAM search for the nearest unexplored place, on the shipped map's size with a raw
' occupancy map laid out by each case.
<Collection("GotABot")>
Public Class SlamTests
    Private byteSavedRaw(,) As Byte
    Private byteSavedNavigation(,) As Byte
    Private tbpSavedPose As typeBotPose

    Public Sub New()
        subOpenShippedMap()
        boolStop = False
        byteSavedRaw = CType(byteSlamRawMapArray.Clone(), Byte(,))
        byteSavedNavigation = CType(byteNavigationMap.Clone(), Byte(,))
        tbpSavedPose = tbpBotPose
    End Sub

    Private Sub subRestore()
        Array.Copy(byteSavedRaw, byteSlamRawMapArray, byteSavedRaw.Length)
        byteNavigationMap = byteSavedNavigation
        tbpBotPose = tbpSavedPose
    End Sub

    ''' <summary>
    ''' Every cell explored and open except an unexplored strip along the left border.
    ''' </summary>
    <Fact>
    Public Sub UnexploredCellAtTheBorderIsFound()
        Try
            For intX As Integer = 0 To UBound(byteSlamRawMapArray, 1)
                For intY As Integer = 0 To UBound(byteSlamRawMapArray, 2)
                    byteSlamRawMapArray(intX, intY) = If(intX <= 1, CByte(127), CByte(0))
                Next
            Next
            subThresholdSlamRawMapArrayToMapArray()
            tbpBotPose = ftnPose(20, 90, 0)
            Dim tmcFound As typeMapCoordinate = ftnFindNearestUnexploredLocation()
            Assert.Equal(0, CInt(tmcFound.X))
        Finally
            subRestore()
        End Try
    End Sub

    ''' <summary>
    ''' The bot stands in explored open space, walled in ahead, with nothing unexplored left.
    ''' </summary>
    <Fact>
    Public Sub NoUnexploredPlaceLeavesTheBotsCellOpen()
        Try
            For intX As Integer = 0 To UBound(byteSlamRawMapArray, 1)
                For intY As Integer = 0 To UBound(byteSlamRawMapArray, 2)
                    Dim intRing As Integer = Math.Max(Math.Abs(intX - 120), Math.Abs(intY - 90))
                    byteSlamRawMapArray(intX, intY) = If(intRing >= 4 And intRing <= 10, CByte(200), CByte(0))
                Next
            Next
            tbpBotPose = ftnPose(120, 90, 0)
            Assert.False(ftnFindSlamPath())
            Assert.Equal(0, CInt(byteSlamRawMapArray(120, 90)))
        Finally
            subRestore()
        End Try
    End Sub
End Class
