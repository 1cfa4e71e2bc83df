Module modLocalizeMultipleLM
    ''' <summary>
    ''' Triangulates from the two most recognized landmarks and then blends the result into the
    ''' current pose with ftnFindAvgPose. When no valid pose is found, the unblended result of
    ''' ftnPoseIfMultipleLM is returned.
    ''' </summary>
    Public Function ftnLocalizeMultipleLM_Top(ByRef intValidRecognitions As Integer, _
                                              ByVal intTotalRecognitions As Integer) As typeBotPose
        Dim boolMultiLocated As Boolean = False
        Dim tbpNewPose As typeBotPose

        Dim tbpTempPose As typeBotPose = tbpBotPose

        ' The wait limit is sngLocalizationTime * 200 milliseconds from now, so a value of 5 gives
        ' one second.
        tbpNewPose = ftnPoseIfMultipleLM(Now.AddMilliseconds(sngLocalizationTime * 200), boolMultiLocated)

        subDoEventsIfMainThread()
        If boolMultiLocated Then
            tbpNewPose = ftnFindPoseOverlap(tbpNewPose, tbpBotPose)
            tbpNewPose = ftnMinPoseUncertainty(tbpNewPose)
            frmDebug.subWritePoseIfVerbose(">>>>>>>>>>>>> Pose Due To Multiple LMs ", tbpNewPose)

            ' When the X and Y uncertainty of the current pose sum to more than 40 inches, the new
            ' pose is averaged in seven times instead of two.
            If (tbpBotPose.LocationUncertainty.X + tbpBotPose.LocationUncertainty.Y) > ftnInchesToMapUnits(40) Then
                For intCount As Integer = 1 To 7
                    tbpTempPose = ftnFindAvgPose(tbpTempPose, tbpNewPose, intValidRecognitions)
                Next
                intTotalRecognitions = 7
            Else
                For intCount As Integer = 1 To 2
                    tbpTempPose = ftnFindAvgPose(tbpTempPose, tbpNewPose, intValidRecognitions)
                Next
                intTotalRecognitions = 2
            End If
            frmDebug.subWritePoseIfVerbose(">>>>>>>>>>>>> Pose Due To Multiple LMs ", tbpNewPose)
            ' The averaged pose replaces the triangulated one only after logging, so the log shows
            ' the triangulated pose.
            tbpNewPose = tbpTempPose
        End If
        Return tbpNewPose
    End Function

#Region " Public Function  ftnPoseIfMultipleLM(Time_Out as Date ) as TypeBotPose "
    ' Returns view only, the pose is not saved
    Public Function ftnPoseIfMultipleLM(Time_Out As Date, ByRef boolMutiLocated As Boolean) As typeBotPose
        On Error Resume Next
        ' Purpose: When there are more then one LM recognized
        ' Outputs: tbpReturnPose
        '          boolMultiLocated = TRUE if able to update, FALSE if not.
        ' Current Pose is only used to validate bot staying within 90 degrees when more than one
        ' LM is sighted or the first LM sighting did not result in a valid location estimate.
        If boolVerboseLogFile Then
            frmDebug.subWriteLogs(Color.Violet, " >>>>>>>>>>>>> Starting Pose Determination Using Mutiple LandMark Triangulation  <<<<<<<<<<<")
        End If
        If boolVerboseLogFile Then
            frmDebug.subWritePoseIfVerbose(">>>>>>>>>>>>> Before MutipleLandMarks: tbpBotPose ", tbpBotPose)
        End If

        Dim tbpNewPose As typeBotPose = tbpBotPose ' pose returned by this subroutine
        Dim sngActualAngle1_2 As Single ' angle between recognized LMs relative to robot in polar degrees
        Dim tirMostRecognizedLM1 As typeImageRecognized  ' most Recognized LM
        Dim tirMostRecognizedLM2 As typeImageRecognized   ' most Recognized other LM
        Dim sngBearingLM1 As Single ' relative bearing from Bot to LM1
        Dim sngAngleXAxisLMBot As Single ' relative to the x axis angle from a recognized LM to tbpBotPose.Location
        Dim sngBearingLM2 As Single ' relative bearing from Bot to LM2
        tirMostRecognizedLM1.Name = "" ' Give it a value. It does default to "" but including it keeps the compiler from making a useless message.
        tirMostRecognizedLM2.Name = ""

        ' Waits until 12 recognitions are queued, the time limit passes, or a stop or shutdown is
        ' requested. Counting then uses whatever is in the queue.
        While RecognizedImagesQueue.Count < 4 * 3 _
        And Now < Time_Out _
        And Not boolStop _
        And Not boolShutDown
            subDoEventsIfMainThread()
        End While

        subFindMostRecognizedLandMarks(tirMostRecognizedLM1, tirMostRecognizedLM2)
        ' An empty Name on either landmark means fewer than two qualified, and boolMutiLocated is
        ' then set False.
        If tirMostRecognizedLM1.Name <> "" And tirMostRecognizedLM2.Name <> "" Then
            Dim tlmLandMark As typeLandMark = tlmLandMarkArray(tirMostRecognizedLM1.intNumber)
            sngAngleXAxisLMBot = ftnLMtoBotAngle(tirMostRecognizedLM1, tbpBotPose.Orientation)
            sngBearingLM1 = ftnRelativeLandMarkBearing(tirMostRecognizedLM1)
            sngAngleXAxisLMBot = ftnLMtoBotAngle(tirMostRecognizedLM2, tbpBotPose.Orientation)
            sngBearingLM2 = ftnRelativeLandMarkBearing(tirMostRecognizedLM2)
            ' Each bearing passes through ftnConvertTo180 before subtraction. The absolute value
            ' makes the angle independent of landmark order.
            sngActualAngle1_2 = Math.Abs(ftnConvertTo180(sngBearingLM2) - _
                                           ftnConvertTo180(sngBearingLM1))

            tbpNewPose = ftnPoseFromMultipleLM(tirMostRecognizedLM1, tirMostRecognizedLM2, _
                                               sngActualAngle1_2, boolMutiLocated)
            If boolVerboseLogFile Then
                frmDebug.subWriteLogs(Color.Violet, ">>>>>>>>>>>>>  LandMarks Used: " & _
                tirMostRecognizedLM1.Name & " and " & tirMostRecognizedLM2.Name)
            End If
            ' The result of this validation is what the caller sees in boolMutiLocated.
            tbpNewPose = ftnValidatePose(tbpNewPose, tbpBotPose, boolMutiLocated)
            If boolMutiLocated Then
                frmDebug.WritePose(">>>>>>>>>>>>> Pose Using Multiple LandMarks ", tbpNewPose)
            End If
            Return tbpNewPose
        Else
            If boolVerboseLogFile Then
                frmDebug.subWriteLogs(Color.Violet, " >>>>>>>>>>>>> Did not find two valid LandMarks to compute pose")
            End If
            boolMutiLocated = False
            Return tbpNewPose
        End If
    End Function

#End Region
#Region "Public Sub subFindMostRecognizedLandMarks(..."
    ''' <summary>
    ''' Tallies hits per landmark number and keeps rolling averages of range and horizontal pixel
    ''' for each landmark. Both outputs keep an empty Name when fewer than two landmarks qualify.
    ''' </summary>
    Public Sub subFindMostRecognizedLandMarks(ByRef tirMostRecognizedLandMark1 As typeImageRecognized, _
                                              ByRef tirMostRecognizedLandMark2 As typeImageRecognized)
        ' Find the two most Recognized LandMarks 

        ' USES:
        '   tlmLandMarkArray() - Array of LandMarks containing Map Location

        ' INPUT:
        '   Queue: RecognizedImagesQueue - List of Strings
        '      LandMarkName zzzzzzzzz_dddd.dd_ppppp_aaaaaaa
        '      zzzzzz = LandMark Name
        '      dddd.dd = Distance to LM
        '      ppppp=Horizonal Pixel of LM
        '      aaaaaaa=Time
        ' OUTPUT
        '   tirMostRecognizedLandMark1 - Most Recognized Land Mark Structure
        '   tirMostRecognizedLandMark2 - Second Most Recognized Land Mark Structure

        Dim intLMHits(UBound(tlmLandMarkArray)) As Integer ' num hits on Each LM
        Dim intRangeAverage(UBound(tlmLandMarkArray)) As Single ' Average Range to Each LM
        Dim intXAverage(UBound(tlmLandMarkArray)) As Single ' Average X pixel for Each LM
        On Error Resume Next
        Dim intIndex As Integer ' Index into Sorted Array
        Dim intFirst As Integer ' number of LM hits on most Recognized LM
        Dim intSecond As Integer ' second Most Recognized LM
        Dim tmpRecognizedImagesQueue As Queue
        Dim strImageData As String
        Dim tirDecodedImageString As typeImageRecognized
        Dim tlmLandMark As typeLandMark

        For intIndex = 0 To UBound(tlmLandMarkArray)
            intLMHits(intIndex) = 0
            intRangeAverage(intIndex) = 0
            intXAverage(intIndex) = 0
        Next
        tmpRecognizedImagesQueue = New Queue()
        ' The queue is cloned so that dequeuing below does not consume the shared
        ' RecognizedImagesQueue.
        tmpRecognizedImagesQueue = CType(RecognizedImagesQueue.Clone(), Queue)

        If boolVerboseLogFile Then
            frmDebug.subWriteLogs(Color.Purple, ">>>>>>>>>>>>> subFindMostRecognizedLandMarks: Images in Queue <<<<<<<<<<<<<<<<<<<" & _
                                  tmpRecognizedImagesQueue.Count)
        End If

        ' A stop or shutdown ends the count early, and the landmarks are then chosen from a
        ' partial count.
        Do While tmpRecognizedImagesQueue.Count > 0 And Not boolStop And Not boolShutDown
            strImageData = Convert.ToString(tmpRecognizedImagesQueue.Dequeue())

            If strImageData <> "" Then

                tirDecodedImageString = ftnDecodeRecognitionString(strImageData)

                tlmLandMark = ftnGetLandMarkDetails(tirDecodedImageString.Name, tirDecodedImageString.intNumber)

                ' A recognition counts only while the bot lies in that landmark's valid region, and
                ' only for a name found in the table (an unknown name leaves the last entry).
                If ftnBotWithinLMValidRegion(tlmLandMark) And tlmLandMark.LandMarkName = tirDecodedImageString.Name Then
                    intLMHits(tirDecodedImageString.intNumber) += 1
                    ' The count is incremented first, so the first hit averages to the new value
                    ' alone: (0 * 0 + r) / 1 = r. Ranges are converted with CInt, so any fraction
                    ' is rounded away.
                    intRangeAverage(tirDecodedImageString.intNumber) = ftnRollingAverage( _
                        intLMHits(tirDecodedImageString.intNumber), _
                        CInt(intRangeAverage(tirDecodedImageString.intNumber)), CInt(tirDecodedImageString.Range))
                    intXAverage(tirDecodedImageString.intNumber) = ftnRollingAverage( _
                        intLMHits(tirDecodedImageString.intNumber), _
                        CInt(intXAverage(tirDecodedImageString.intNumber)), tirDecodedImageString.intPixelX)
                End If
            End If
        Loop
        ' Starting both thresholds at 1 means a landmark needs at least two hits to be chosen.
        intFirst = 1
        intSecond = 1
        For intIndex = 0 To UBound(tlmLandMarkArray)
            ' A new leader pushes the old leader and its count into second place, so one pass
            ' keeps both places in order.
            If intLMHits(intIndex) > intFirst Then
                If ftnBotWithinLMValidRegion(tlmLandMarkArray(intIndex)) Then
                    ' Update second first
                    tirMostRecognizedLandMark2 = tirMostRecognizedLandMark1 ' move first to second
                    ' Update first with current array
                    tirMostRecognizedLandMark1.Name = tlmLandMarkArray(intIndex).LandMarkName
                    tirMostRecognizedLandMark1.intNumber = CShort(intIndex)
                    tirMostRecognizedLandMark1.Range = intRangeAverage(intIndex)
                    tirMostRecognizedLandMark1.intPixelX = CShort(intXAverage(intIndex))
                    intSecond = intFirst
                    intFirst = intLMHits(intIndex)
                End If
            ElseIf intLMHits(intIndex) > intSecond Then ' > but not > then intFirst, updates for 2nd place
                If ftnBotWithinLMValidRegion(tlmLandMarkArray(intIndex)) Then
                    ' Update second with current array
                    tirMostRecognizedLandMark2.Name = tlmLandMarkArray(intIndex).LandMarkName
                    tirMostRecognizedLandMark2.intNumber = CShort(intIndex)
                    tirMostRecognizedLandMark2.Range = intRangeAverage(intIndex)
                    tirMostRecognizedLandMark2.intPixelX = CShort(intXAverage(intIndex))
                    intSecond = intLMHits(intIndex)
                End If
            End If
        Next
        If boolVerboseLogFile Then
            frmDebug.subWriteLogs(Color.Violet, " >>>>>>>>>>>>> Most Recognized LMs = " & _
                                 tirMostRecognizedLandMark1.Name & " " & _
                                 tirMostRecognizedLandMark2.Name)
        End If
    End Sub
#End Region
#Region "Public Function ftnRollingAverage(..."
    ''' <summary>
    ''' The count includes the new value. With an old average of 10 over 3 values and a new value of
    ''' 14, the count is 4, giving (10 * 3 + 14) / 4 = 11. CInt rounds the result to a whole number.
    ''' </summary>
    Public Function ftnRollingAverage(intCurrentNumber As Integer, intCurrentAverage As Integer, _
                                      intNewValue As Integer) As Integer
        ' Returns simple average of n numbers of one more number in a more efficient way of keeping a total and
        '  calculating a new average without adding up all the numbers each time.
        ' intCurrentNumber = current # of numbers used to make current average
        ' intCurrentAverage = current average to be updated with new value
        ' new Value


        If intCurrentNumber = 0 Then
            ' With a count of zero, the old average and the new value weigh equally, so 10 and 14
            ' give 12.
            ftnRollingAverage = CInt((intCurrentAverage + intNewValue) / 2)
        Else
            ftnRollingAverage = CInt((intCurrentAverage * (intCurrentNumber - 1) + intNewValue) / intCurrentNumber)
        End If

    End Function
#End Region
#Region "Public Function ftnPoseFromMultipleLM( ..."
    ''' <summary>
    ''' Triangulates from two landmarks, refines the result by searching orientations, and validates
    ''' it against tbpBotPose. boolValidLocation stays False unless a validation passes.
    ''' </summary>
    Public Function ftnPoseFromMultipleLM(tirMostRecognizedLandMark1 As typeImageRecognized, _
                                          tirMostRecognizedLandMark2 As typeImageRecognized, _
                                          sngLM1ToLM2Angle As Single, ByRef boolValidLocation As Boolean) _
                                          As typeBotPose
        On Error Resume Next
        ' calculates bot pose from two most Recognized landmarks.
        ' INPUTS:
        '  tlmLandMarkArray() - Global Array of LandMarks in the Arena
        '  tbpBotPose - used as start for search for pose and to verify if pose should be updated
        '  tirMostRecognizedLandMark1 - 1st most Recognized LandMark Structure, intRecognized image number index into 
        '                               array of landmarks within the navigation map.
        '  tirMostRecognizedLandMark2 - 2nd most Recognized LandMark Structure, intRecognized image number index into 
        '                               array of landmarks within the navigation map.
        '  sngLM1ToLM2Angle - This is the relative angle to brween the pixel location within the image of the two landmarks.
        ' RETURNS:
        '  tbpBotPoseEstimate - returns tbpCurrentPose if boolValidLocation is false.
        '   boolValidLocation - true if valid pose, false if pose was not updated
        Dim tbpBotPoseEstimate As typeBotPose = tbpBotPose
        Dim trvRangeAngleLM1ToLM2 As typeRangeVector ' range vector used to calculate bot range and angle using two landmarks
        Dim tlmLandMark1 As typeLandMark ' 1st most Recognized LandMark Structure
        Dim tlmLandMark2 As typeLandMark ' 2nd most Recognized LandMark Structure
        Dim sngAngleLM1ToLM2 As Single ' Angle From LM 1 To LM 2
        Dim sngRangeLM1ToLM2 As Single ' Range from LM 1 To LM 2
        Dim tirTemp As typeImageRecognized ' Temp image recognized storage (for swaping LM1 and LM 2)

        boolValidLocation = False

        ' The landmarks are swapped so that LM1 is the nearer one. The pose is projected from LM1,
        ' so the shorter measured range is used as the triangle side.
        If tirMostRecognizedLandMark2.Range < tirMostRecognizedLandMark1.Range Then
            tirTemp = tirMostRecognizedLandMark2
            tirMostRecognizedLandMark2 = tirMostRecognizedLandMark1
            tirMostRecognizedLandMark1 = tirTemp
        End If
        tlmLandMark1 = tlmLandMarkArray(tirMostRecognizedLandMark1.intNumber)
        tlmLandMark2 = tlmLandMarkArray(tirMostRecognizedLandMark2.intNumber)

        tirMostRecognizedLandMark1.Range = ftnRangeCorrectForHeight(tlmLandMark1, tirMostRecognizedLandMark1)
        tirMostRecognizedLandMark2.Range = ftnRangeCorrectForHeight(tlmLandMark2, tirMostRecognizedLandMark2)


        'Get range between landmarks on Navigation Map
        sngAngleLM1ToLM2 = ftnP1ToP2Angle(tlmLandMark1.LandMarkLocation, tlmLandMark2.LandMarkLocation)
        sngRangeLM1ToLM2 = ftnDistanceBetweenLocations(tlmLandMark1.LandMarkLocation, tlmLandMark2.LandMarkLocation)

        'Use Cosine Law ftnDetermine angle from LM1 to Pose
        'We really don't need to do this as we know a is like 90 degrees but do it anyway
        'Cos(x)=(a^2 + b^2 - c^2)/2ab
        'Where a=tlmLandMark1.Range, b=sngRangeLM1ToLM2, c=tlmLandMark2.Range
        trvRangeAngleLM1ToLM2.sngRange = tirMostRecognizedLandMark1.Range
        ' Law of cosines for the angle at LM1. With range a = 3 to LM1, range c = 4 to LM2 and
        ' spacing b = 5, (9 + 25 - 16) / (2 * 3 * 5) = 0.6, which is about 53.1 degrees.
        trvRangeAngleLM1ToLM2.sngAngle = CSng((tirMostRecognizedLandMark1.Range ^ 2 + sngRangeLM1ToLM2 ^
                                 2 - tirMostRecognizedLandMark2.Range ^ 2) /
                                (2 * tirMostRecognizedLandMark1.Range * sngRangeLM1ToLM2))

        ' Noisy ranges can describe sides that cannot form a triangle, which pushes the cosine
        ' outside -1..1. Math.Acos returns NaN there, so clamping turns those cases into 0 or 180
        ' degrees.
        If trvRangeAngleLM1ToLM2.sngAngle > 1 Then trvRangeAngleLM1ToLM2.sngAngle = 1         ' Bounds Check
        If trvRangeAngleLM1ToLM2.sngAngle < -1 Then trvRangeAngleLM1ToLM2.sngAngle = -1       ' Bounds Check
        trvRangeAngleLM1ToLM2.sngAngle = -(sngAngleLM1ToLM2 + ftnRadianToDegree(CSng(Math.Acos(trvRangeAngleLM1ToLM2.sngAngle))))

        tbpBotPoseEstimate.Location = ftnLocationFromLocation(tlmLandMark1.LandMarkLocation, _
                                                              trvRangeAngleLM1ToLM2.sngAngle, _
                                                              trvRangeAngleLM1ToLM2.sngRange)
        ' X and Y uncertainty are capped at 20 inches and orientation uncertainty at 25 before the
        ' search. This limits the search to at most 51 orientation steps.
        tbpBotPoseEstimate.LocationUncertainty.X = _
            CShort(ftnMinValue(tbpBotPose.LocationUncertainty.X, ftnInchesToMapUnits(20)))
        tbpBotPoseEstimate.LocationUncertainty.Y = _
            CShort(ftnMinValue(tbpBotPose.LocationUncertainty.Y, ftnInchesToMapUnits(20)))
        tbpBotPoseEstimate.OrientationUncertainty = CShort(ftnMinValue(tbpBotPose.OrientationUncertainty, 25))
        tbpBotPoseEstimate = ftnPoseFromMultipleLM_Search(tirMostRecognizedLandMark1, tirMostRecognizedLandMark2, _
                                                          sngLM1ToLM2Angle, tbpBotPoseEstimate)
        tbpBotPoseEstimate = ftnMinPoseUncertainty(tbpBotPoseEstimate)
        ' Since this works from either side of the triangle sometimes it might actually end up on the other
        ' side of the LM pointing away. If that is the case try it on the other side.
        tbpBotPoseEstimate = ftnValidatePose(tbpBotPoseEstimate, tbpBotPose, boolValidLocation)
        ' Two triangles fit the measured ranges, one on each side of the line between the
        ' landmarks. The retry repeats the calculation with the sign of sngAngleLM1ToLM2 reversed
        ' to try the other one.
        If Not boolValidLocation Then
            'Cos(x)=(a^2 + b^2 - c^2)/2ab
            'Where a=tlmLandMark1.Range, b=sngRangeLM1ToLM2, c=tlmLandMark2.Range
            trvRangeAngleLM1ToLM2.sngRange = tirMostRecognizedLandMark1.Range
            trvRangeAngleLM1ToLM2.sngAngle = CSng((tirMostRecognizedLandMark1.Range ^ 2 + sngRangeLM1ToLM2 ^
                                     2 - tirMostRecognizedLandMark2.Range ^ 2) /
                                    (2 * tirMostRecognizedLandMark1.Range * sngRangeLM1ToLM2))

            If trvRangeAngleLM1ToLM2.sngAngle > 1 Then trvRangeAngleLM1ToLM2.sngAngle = 1         ' Bounds Check
            If trvRangeAngleLM1ToLM2.sngAngle < -1 Then trvRangeAngleLM1ToLM2.sngAngle = -1       ' Bounds Check
            trvRangeAngleLM1ToLM2.sngAngle = -(-sngAngleLM1ToLM2 + ftnRadianToDegree(CSng(Math.Acos(trvRangeAngleLM1ToLM2.sngAngle))))

            tbpBotPoseEstimate.Location = ftnLocationFromLocation(tlmLandMark1.LandMarkLocation, _
                                                                  trvRangeAngleLM1ToLM2.sngAngle, _
                                                                  trvRangeAngleLM1ToLM2.sngRange)
            tbpBotPoseEstimate.LocationUncertainty.X = _
                CShort(ftnMinValue(tbpBotPose.LocationUncertainty.X, ftnInchesToMapUnits(20)))
            tbpBotPoseEstimate.LocationUncertainty.Y = _
                CShort(ftnMinValue(tbpBotPose.LocationUncertainty.Y, ftnInchesToMapUnits(20)))
            tbpBotPoseEstimate.OrientationUncertainty = CShort(ftnMinValue(tbpBotPose.OrientationUncertainty, 25))
            tbpBotPoseEstimate = ftnPoseFromMultipleLM_Search(tirMostRecognizedLandMark1, tirMostRecognizedLandMark2, _
                                                              sngLM1ToLM2Angle, tbpBotPoseEstimate)
            tbpBotPoseEstimate = ftnMinPoseUncertainty(tbpBotPoseEstimate)
            tbpBotPoseEstimate = ftnValidatePose(tbpBotPoseEstimate, tbpBotPose, boolValidLocation)
        End If
        Return tbpBotPoseEstimate
    End Function
#End Region
#Region "Public Function ftnPoseFromMultipleLM_Search(..."
    ''' <summary>
    ''' Steps through orientations in the reference pose's uncertainty window in steps of 1. At each
    ''' step the bot is placed at LM1's range, and the candidate is kept only if it lies within the
    ''' reference pose, agrees with the measured angle between the landmarks within 10, and is valid
    ''' for LM1.
    ''' </summary>
    Public Function ftnPoseFromMultipleLM_Search(tirMostRecognizedLandMark1 As typeImageRecognized, _
                                          tirMostRecognizedLandMark2 As typeImageRecognized, _
                                          sngLM1ToLM2Angle As Single, _
                                          tbpReferencePose As typeBotPose) As typeBotPose
        Dim boolValidLocation As Boolean = False ' is the location a valid location for the bot based on recognition.
        On Error Resume Next
        ' searches for valid bot pose from two most Recognized landmarks when multi landmark based calc is suboptimal.
        ' INPUTS:
        '  tlmLandMarkArray() - Global Array of LandMarks in the Arena
        '  tirMostRecognizedLandMark1 - 1st most Recognized LandMark Structure, intRecognized image number index into 
        '                               array of landmarks within the navigation map.
        '  tirMostRecognizedLandMark2 - 2nd most Recognized LandMark Structure, intRecognized image number index into 
        '                               array of landmarks within the navigation map.
        '  sngLM1ToLM2Angle - This is the relative angle to brween the pixel location within the image of the two landmarks.
        '  tbpReferencePose - used as start for the search and to bounds check the orientation of the bot.
        ' RETURNS:
        '  ftnPoseFromMultipleLM_Search - returns tbpReferencePose if no valid location was found.
        Dim tbpBotPoseEstimate As typeBotPose ' where we think the bot is based on image recognition.
        Dim intHighestX As Integer
        Dim intHighestY As Integer
        Dim intLowestX As Integer
        Dim intLowestY As Integer
        Dim tlmLandMark1 As typeLandMark
        Dim tlmLandMark2 As typeLandMark
        Dim intIndex As Single
        Dim sngAngleFromLM1ToBot As Single
        Dim tmcCandidateLocation As typeMapCoordinate
        Dim sngHighestOrientation As Single, sngLowestOrientation As Single

        tlmLandMark1 = tlmLandMarkArray(tirMostRecognizedLandMark1.intNumber)
        tlmLandMark2 = tlmLandMarkArray(tirMostRecognizedLandMark2.intNumber)

        tbpBotPoseEstimate = tbpReferencePose
        subDoEventsIfMainThread()

        intHighestX = 0
        intHighestY = 0
        intLowestX = 50000
        intLowestY = 50000

        If ftnOrientationPointsRight(tbpReferencePose.Orientation) Then
            sngLowestOrientation = ftnConvertTo180(tbpReferencePose.Orientation + tbpReferencePose.OrientationUncertainty)
            sngHighestOrientation = ftnConvertTo180(tbpReferencePose.Orientation - tbpReferencePose.OrientationUncertainty)
            For intIndex = ftnConvertTo180(tbpReferencePose.Orientation) - tbpReferencePose.OrientationUncertainty _
            To ftnConvertTo180(tbpReferencePose.Orientation) + tbpReferencePose.OrientationUncertainty
                sngAngleFromLM1ToBot = ftnLMtoBotAngle(tirMostRecognizedLandMark1, ftnConvertTo360(intIndex))
                tmcCandidateLocation = ftnLocationFromLocation(tlmLandMark1.LandMarkLocation, _
                                                               sngAngleFromLM1ToBot, _
                                                               tirMostRecognizedLandMark1.Range)
                If ftnLocationWithinPose(tmcCandidateLocation, tbpReferencePose) _
                And ftnCheckMultipleLmAngle(tirMostRecognizedLandMark1, tirMostRecognizedLandMark2, tmcCandidateLocation, sngLM1ToLM2Angle) _
                And ftnLocationValidForLM(tmcCandidateLocation, tlmLandMark1, tbpReferencePose) _
                Then
                    boolValidLocation = True
                    subDrawSmallPurpleCircle(tmcCandidateLocation)
                    If ftnConvertTo360(intIndex) < sngLowestOrientation Then sngLowestOrientation = intIndex
                    If ftnConvertTo360(intIndex) > sngHighestOrientation Then sngHighestOrientation = intIndex

                    ' A candidate on a cell valued 255 still narrows the orientation range but
                    ' does not widen the location spread.
                    If byteNavigationMap(tmcCandidateLocation.X, _
                                         tmcCandidateLocation.Y) <> 255 Then
                        If tmcCandidateLocation.X > intHighestX Then intHighestX = tmcCandidateLocation.X
                        If tmcCandidateLocation.Y > intHighestY Then intHighestY = tmcCandidateLocation.Y
                        If tmcCandidateLocation.X < intLowestX Then intLowestX = tmcCandidateLocation.X
                        If tmcCandidateLocation.Y < intLowestY Then intLowestY = tmcCandidateLocation.Y
                    End If
                End If
            Next
        Else
            sngLowestOrientation = ftnConvertTo360(tbpReferencePose.Orientation + tbpReferencePose.OrientationUncertainty)
            sngHighestOrientation = ftnConvertTo360(tbpReferencePose.Orientation - tbpReferencePose.OrientationUncertainty)
            For intIndex = tbpReferencePose.Orientation - tbpReferencePose.OrientationUncertainty _
            To tbpReferencePose.Orientation + tbpReferencePose.OrientationUncertainty
                sngAngleFromLM1ToBot = ftnLMtoBotAngle(tirMostRecognizedLandMark1, intIndex)
                tmcCandidateLocation = ftnLocationFromLocation(tlmLandMark1.LandMarkLocation, _
                                                               sngAngleFromLM1ToBot, _
                                                               tirMostRecognizedLandMark1.Range)
                If ftnLocationWithinPose(tmcCandidateLocation, tbpReferencePose) _
                And ftnCheckMultipleLmAngle(tirMostRecognizedLandMark1, tirMostRecognizedLandMark2, tmcCandidateLocation, sngLM1ToLM2Angle) _
                 And ftnLocationValidForLM(tmcCandidateLocation, tlmLandMark1, tbpReferencePose) _
                Then
                    boolValidLocation = True
                    subDrawSmallPurpleCircle(tmcCandidateLocation)
                    If intIndex < sngLowestOrientation Then sngLowestOrientation = intIndex
                    If intIndex > sngHighestOrientation Then sngHighestOrientation = intIndex
                    ' An occupied cell is excluded from the location spread in the same way, while
                    ' its orientation still counts.
                    If Not boolOccupiedCell(tmcCandidateLocation.X, _
                                            tmcCandidateLocation.Y) Then
                        If tmcCandidateLocation.X > intHighestX Then intHighestX = tmcCandidateLocation.X
                        If tmcCandidateLocation.Y > intHighestY Then intHighestY = tmcCandidateLocation.Y
                        If tmcCandidateLocation.X < intLowestX Then intLowestX = tmcCandidateLocation.X
                        If tmcCandidateLocation.Y < intLowestY Then intLowestY = tmcCandidateLocation.Y
                    End If
                End If
            Next

        End If
        ' Orientation becomes the midpoint of the accepted headings, with half the span as its
        ' uncertainty. Accepted headings from 80 to 100 give an uncertainty of 10 and a heading of
        ' 90.
        If boolValidLocation Then
            tbpBotPoseEstimate.OrientationUncertainty = CShort(Math.Abs(sngHighestOrientation - sngLowestOrientation) / 2)
            tbpBotPoseEstimate.Orientation = CShort(ftnConvertTo360(sngLowestOrientation + _
                                                                    tbpBotPoseEstimate.OrientationUncertainty))
            If tbpBotPoseEstimate.OrientationUncertainty > 20 Then
                tbpBotPoseEstimate.OrientationUncertainty = 20
            End If
            ' Location uncertainty is half the spread of accepted candidates that are not on
            ' blocked cells. X values from 40 to 50 give 5.
            tbpBotPoseEstimate.LocationUncertainty.X = CShort((intHighestX - intLowestX) / 2)
            tbpBotPoseEstimate.LocationUncertainty.Y = CShort((intHighestY - intLowestY) / 2)
            tbpBotPoseEstimate = ftnMinPoseUncertainty(tbpBotPoseEstimate)
            ' The location is recomputed from LM1 at the chosen heading so that it matches the
            ' reported orientation rather than one particular candidate.
            sngAngleFromLM1ToBot = ftnLMtoBotAngle(tirMostRecognizedLandMark1, tbpBotPoseEstimate.Orientation)
            tbpBotPoseEstimate.Location = ftnLocationFromLocation(tlmLandMark1.LandMarkLocation, _
                                                                  sngAngleFromLM1ToBot, _
                                                                  tirMostRecognizedLandMark1.Range)
            tbpBotPoseEstimate = ftnValidatePose(tbpBotPoseEstimate, tbpReferencePose, boolValidLocation)
        End If
        ' When no candidate was accepted, this is tbpReferencePose unchanged.
        Return tbpBotPoseEstimate
    End Function
#End Region
#Region "Private Function ftnCheckMultipleLmAngle(..."
    ''' <summary>
    ''' Passes when the angle between the two landmarks, as seen from the candidate location,
    ''' matches the measured angle within 10.
    ''' </summary>
    Private Function ftnCheckMultipleLmAngle(tirMostRecognizedLandMark1 As typeImageRecognized, _
                                            tirMostRecognizedLandMark2 As typeImageRecognized, _
                                            tmcCandidateLocation As typeMapCoordinate, _
                                            sngExpectedAngle As Single) As Boolean
        On Error Resume Next
        ' sees if the angle between two LMs from a candidate location is within range relative to the robot.

        Dim sngAngleFromLMrecognized1 As Single
        Dim sngAngleFromLMrecognized2 As Single
        Dim sngAngleDifference As Single
        sngAngleFromLMrecognized1 = ftnP1ToP2Angle(tmcCandidateLocation, tlmLandMarkArray(tirMostRecognizedLandMark1.intNumber).LandMarkLocation)
        sngAngleFromLMrecognized2 = ftnP1ToP2Angle(tmcCandidateLocation, tlmLandMarkArray(tirMostRecognizedLandMark2.intNumber).LandMarkLocation)
        ' Taking the absolute value makes the check independent of which landmark comes first.
        sngAngleDifference = Math.Abs(ftnAngleDifference(sngAngleFromLMrecognized1, sngAngleFromLMrecognized2))
        Return ftnAnglesWithinUncertainty(sngExpectedAngle, sngAngleDifference, 10)
    End Function
#End Region
End Module
