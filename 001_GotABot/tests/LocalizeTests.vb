Imports Xunit

' Localizing from a Kinect 2D scan of a flat wall, and choosing landmarks from their sightings.
<Collection("GotABot")>
Public Class LocalizeTests
    Public Sub New()
        subOpenShippedMap()
        boolSimulatedMovement = False
        boolStop = False
        boolSlam = False
    End Sub

    <Fact>
    Public Sub FlatWallScanCorrectsDistanceToTheWall()
        ' The bot stands at (80,35) facing east, the wall x 119-121 ahead; its estimate is 4 cells
        ' short. The scan is what the Kinect sees from the true pose: each beam runs to the
        ' wall's near face, (wall x - 80) / cos(beam angle).
        Dim tmcTrue As typeMapCoordinate = ftnLocation(80, 35)
        Dim tbpEstimate As typeBotPose = ftnPose(76, 35, 0)
        tbpEstimate.LocationUncertainty = ftnLocation(1, 1)
        tbpEstimate.OrientationUncertainty = 5
        Dim shtWallX As Short = tmcTrue.X
        Do Until boolOccupiedCell(shtWallX, tmcTrue.Y)
            shtWallX += 1S
        Loop
        Dim tmcOffsetSaved As typeMapCoordinate = tmcScanVectorOffset
        Try
            tmcScanVectorOffset = ftnLocation(0, 0)
            subInitializeKinectBeams()
            For intIndex = 0 To intNumberOfScanVectors - 1
                trvScanVectors(intIndex).sngRange = CSng((shtWallX - tmcTrue.X) / Math.Cos(ftnDegreeToRadian(trvScanVectors(intIndex).sngAngle)))
            Next
            ' While the bot moves, the scan that streamed in is used and the estimate is the
            ' dead-reckoned pose (no move under way: tbpBotPose itself).
            boolBotIsMoving = True
            boolScanVectorsAreFresh = True
            strTypeOfMove = ""
            tbpBotPose = tbpEstimate
            Dim boolGood As Boolean
            Dim sngCorrelation As Single
            Dim tbpFound As typeBotPose = ftn2dLocalize(tbpEstimate, boolGood, sngCorrelation)
            Assert.True(ftnDistanceBetweenLocations(tbpFound.Location, tmcTrue) < ftnDistanceBetweenLocations(tbpEstimate.Location, tmcTrue),
                        "found " & tbpFound.Location.X & "," & tbpFound.Location.Y)
        Finally
            boolBotIsMoving = False
            tmcScanVectorOffset = tmcOffsetSaved
        End Try
    End Sub

    <Fact>
    Public Sub LastLandmarksInTheTableCanBeTheMostRecognized()
        ' The two landmarks seen most often are the last two entries of the table.
        Dim tlmSaved() As typeLandMark = CType(tlmLandMarkArray.Clone(), typeLandMark())
        Dim objQueueSaved() As Object = RecognizedImagesQueue.ToArray()
        Try
            tbpBotPose = ftnPose(60, 45, 0)
            Dim intLast As Integer = UBound(tlmLandMarkArray)
            RecognizedImagesQueue.Clear()
            For intNumber As Integer = intLast - 1 To intLast
                tlmLandMarkArray(intNumber).LandMarkName = "Glyph" & intNumber
                tlmLandMarkArray(intNumber).LandMarkValidRegion = New System.Drawing.Rectangle(0, 0, 200, 200)
                For intCount As Integer = 1 To 3
                    RecognizedImagesQueue.Enqueue("object ""Glyph" & intNumber & """ 70 100 320 200 100")
                Next
            Next
            Dim tirFirst, tirSecond As typeImageRecognized
            subFindMostRecognizedLandMarks(tirFirst, tirSecond)
            Dim strNames() As String = {tirFirst.Name, tirSecond.Name}
            Array.Sort(strNames)
            Assert.Equal({"Glyph" & (intLast - 1), "Glyph" & intLast}, strNames)
        Finally
            tlmSaved.CopyTo(tlmLandMarkArray, 0)
            RecognizedImagesQueue.Clear()
            For Each objEntry As Object In objQueueSaved
                RecognizedImagesQueue.Enqueue(objEntry)
            Next
        End Try
    End Sub
End Class
