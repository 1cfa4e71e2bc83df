Option Strict Off
Option Explicit On

Imports System.Math

Module modLocalizeVisualLMs
    Public Function ftnLocalizeUsingVisualLMsTop(ByVal tbpCurrentPose As typeBotPose, ByVal tbpReferencePose As typeBotPose, ByRef boolGoodVisualDLocalization As Boolean) As typeBotPose
        On Error Resume Next

        ftnLocalizeUsingVisualLMsTop = tbpCurrentPose
        If boolStop Then Exit Function

        Dim intValidRecognitions As Short = 0
        Dim intTotalRecognitions As Short = 0
        ' Keeps the status prefix before the inner function overwrites strStatusDriving, so the
        ' final line is rebuilt from it.
        Dim strTemp As String = strStatusDriving & ": "

        ' The averaged pose is validated again here against the reference pose.
        ftnLocalizeUsingVisualLMsTop = ftnGetPoseUsingObjectRecognition(tbpCurrentPose, tbpReferencePose, intValidRecognitions, intTotalRecognitions)

        ' alpha recognitions are those that are real, valid, recognitions that could have been made in some location
        ' beta recognitions are the same, except that they are the best alpha recognitions and were used to improve the pose
        ftnLocalizeUsingVisualLMsTop = ftnValidatePose(ftnLocalizeUsingVisualLMsTop, tbpReferencePose, boolGoodVisualDLocalization)

        subEndImageRecognition()

        frmDebug.subWriteLogs(Color.Green, "  ")
        frmDebug.subWriteLogs(Color.Green, "  ")
        frmDebug.subWriteLogs(Color.Green, " ##################################### ")
        frmDebug.subWriteLogs(Color.Green, "  Completed Image Localization.  Valid  = " & intValidRecognitions & ", Total = " & intTotalRecognitions)
        frmDebug.WritePose("       Pose Derived From LM Recognition:", ftnLocalizeUsingVisualLMsTop)

        strStatusDriving = strTemp & " LMs= " & intValidRecognitions & "/" & intTotalRecognitions
        Call GotABotClass.subUpdateStatusLine()

        ' This can only clear the flag, never set it: a good localisation also needs at least one
        ' valid landmark.
        If boolGoodVisualDLocalization Then
            boolGoodVisualDLocalization = (intValidRecognitions > 0)
        End If

        GotABotClass.subRedraw(ftnLocalizeUsingVisualLMsTop)

    End Function

    Public Function ftnGetPoseUsingObjectRecognition(ByVal tbpCurrentPose As typeBotPose, ByVal tbpReferencePose As typeBotPose, ByRef intValidRecognitions As Short, ByRef intTotalRecognitions As Short) As typeBotPose
        On Error Resume Next

        ' returns total recognitions

        ftnGetPoseUsingObjectRecognition = tbpCurrentPose
        ' With the recognizer off, the current pose is returned unchanged and both counts stay 0.
        If Not (ftnVisualRecognizerEnabled()) Then Exit Function

        Dim strRecognized As String = ""
        Dim strTemp As String
        Dim boolValidLMRecognition As Boolean
        Dim boolValidLocalization As Boolean
        Dim tbpTempPose As typeBotPose = tbpCurrentPose

        Dim boolBotOutOfValidLandMarkRegion As Boolean
        Dim intBotOutOfLMValidRegion As Short = 0
        Dim intDistanceOutOfRange As Short = 0
        Dim intAngleOutOfRange As Short = 0

        boolValidLocalization = False
        boolValidLMRecognition = False
        intBotOutOfLMValidRegion = 0

        strTemp = strStatusDriving

        ' don't do any Image Localisation if bot is already moving!  It won't work, and causes stop
        If Not boolBotIsMoving Then

            strStatusDriving = strTemp & "  LMs= Searching ..."
            GotABotClass.subUpdateStatusLine()

            'draw the bot pose on screen before before correcting it
            subDrawBot(tbpCurrentPose)

            frmDebug.subWritePoseIfVerbose("Pose Before Using LMs:", tbpCurrentPose)

            Call subDoEventsIfMainThread()

            ' ----- first LM improves the pose estimation, next LM just further increases number of valid recognitions
            ' ==============================================================================================================================================

            Dim vtlNow As Date = Now
            ' The full window is sngLocalizationTime seconds. The loop gives up at 30% of it if
            ' nothing at all has been recognised; for example, 5 s gives 5000 ms and 1500 ms.
            Dim vtlTargetTime As Date = vtlNow.AddMilliseconds(sngLocalizationTime * 1000)
            Dim vtlTargetTime2 As Date = vtlNow.AddMilliseconds(sngLocalizationTime * 300)

            ' When lost, the multi-landmark result becomes the starting estimate that the
            ' averaging below builds on.
            If ftnIAmLost(tbpBotPose) Then
                ftnGetPoseUsingObjectRecognition = ftnLocalizeMultipleLM_Top(intValidRecognitions, intTotalRecognitions)
            End If

            ' get next image "object recognized (as text)"  
            Do While vtlNow < vtlTargetTime _
                And intValidRecognitions < 15 _
                And Not boolStop _
                And Not boolShutDown _
                And Not (vtlNow > vtlTargetTime2 And intTotalRecognitions = 0)

                boolValidLMRecognition = False
                strRecognized = ftnGetNextObject()

                If Not (strRecognized = "") Then  ' query event list for latest object recognized
                    ' Every landmark is checked against the same tbpReferencePose, not against the
                    ' average being built up.
                    tbpTempPose = ftnFindPoseFromLM(strRecognized, boolValidLMRecognition, tbpReferencePose, intTotalRecognitions, intBotOutOfLMValidRegion, intDistanceOutOfRange, intAngleOutOfRange)

                    If boolValidLMRecognition Then
                        ' intValidRecognitions changes in this loop only through this call.
                        ftnGetPoseUsingObjectRecognition = ftnFindAvgPose(ftnGetPoseUsingObjectRecognition, tbpTempPose, intValidRecognitions)
                    End If

                    ' "object" is stripped only for the status text, after decoding has already
                    ' used the raw string.
                    If InStr(strRecognized, "object") <> 0 Then
                        strRecognized = strRecognized.Replace("object", "")
                    End If

                    strStatusDriving = strTemp & " LMs= (" & intValidRecognitions & "/" & intTotalRecognitions & ") " & strRecognized
                    Call GotABotClass.subUpdateStatusLine()

                End If

                Call subDoEventsIfMainThread()
                vtlNow = Now
            Loop

            ' The recognizer may have been disabled during the loop, in which case the status line
            ' keeps its last text.
            If ftnVisualRecognizerEnabled() Then
                strStatusDriving = strTemp & " LMs= " & intValidRecognitions & "/" & intTotalRecognitions & " ; "
            End If
        End If

        ftnGetPoseUsingObjectRecognition = ftnValidatePose(ftnGetPoseUsingObjectRecognition, tbpReferencePose, boolValidLocalization)

    End Function

    Public Function ftnFindPoseFromLM(ByVal strImageRecognized As String, ByRef boolValidLocation As Boolean, ByVal tbpReferencePose As typeBotPose, ByRef intTotalRecognitions As Short, ByRef intBotOutOfLMValidRegion As Short, ByRef intDistanceOutOfRange As Short, ByRef intAngleOutOfRange As Short) As typeBotPose
        On Error Resume Next

        ' When no valid location is found, the reference pose is returned; callers use the result
        ' only when boolValidLocation is True.
        ftnFindPoseFromLM = tbpReferencePose

        Dim sngRelativeLMAngle As Single
        Dim PoseFromLM As typeBotPose

        ' decode the string returned from Emgu Object Recognition algorithm
        Dim ImageRecognized As typeImageRecognized = ftnDecodeRecognitionString(strImageRecognized)
        Dim tlmLMRecognised As typeLandMark = ftnGetLandMarkDetails(ImageRecognized.Name, ImageRecognized.intNumber)

        ' get angles for recognized LM
        sngRelativeLMAngle = ftnRelativeLandMarkBearing(ImageRecognized)

        ' increment recognized count for this LM (if name in derived from name provided)
        If tlmLMRecognised.LandMarkName = ImageRecognized.Name And Not ImageRecognized.Name = "" Then tlmLandMarkArray(ImageRecognized.intNumber).LandMarkRecognized += 1

        ' update the LM edit form
        If Not (boolBotIsMoving) And (frmLandMarkEdit.Visible) And (GotABotClass.InvokeRequired = False) Then
            ' The form is refreshed only on the UI thread while the bot is stopped.
            frmLandMarkEdit.Refresh()
        End If

        boolValidLocation = False

        frmDebug.subWriteLogs(Color.Green, "  Localizing: " & intTotalRecognitions & ":   LM = " & ImageRecognized.Name)

        ' Get pose from LM if the valid-name and (Y-rotation if possible), else use the table.
        If tlmLMRecognised.LandMarkName = ImageRecognized.Name And Not ImageRecognized.Name = "" Then  'this matches the LM details with the recognised one
            ' Only landmarks found in the table count towards the total.
            intTotalRecognitions += 1
            subDrawBotToLM(tlmLMRecognised.LandMarkLocation, System.Drawing.Color.Red)

            ' The validity region is checked against the reference pose before any pose is
            ' computed, and landmarks outside it are rejected.
            If Not ftnPoseWithinLMValidRegion(tbpReferencePose, tlmLMRecognised) Then
                intBotOutOfLMValidRegion += 1
                boolValidLocation = False
                subDrawBotToLM(tlmLMRecognised.LandMarkLocation, System.Drawing.Color.Gray)
                frmDebug.subWriteLogs(Color.Green, " - - - - - - - -  - -   - - - -  Bot location outside of Land Mark Validity Region")
            Else
                ' A Y rotation of 9999 means none was decoded, so the orientation sweep is used
                ' instead.
                If ImageRecognized.sngYRotation = 9999 Or Not boolEnableYRotation Then
                    PoseFromLM = ftnPoseFromLM(tlmLMRecognised, ImageRecognized, boolValidLocation, tbpReferencePose)
                Else
                    PoseFromLM = ftnPoseFromYRotation(tlmLMRecognised, ImageRecognized, sngRelativeLMAngle, boolValidLocation, tbpReferencePose)
                End If

                If boolValidLocation Then
                    ftnFindPoseFromLM = PoseFromLM
                    subDrawBotToLM(tlmLMRecognised.LandMarkLocation, System.Drawing.Color.Green)
                    tlmLandMarkArray(ImageRecognized.intNumber).LandMarkValid += 1
                    frmDebug.WritePose("- - - - - - - - Pose From LM: ", PoseFromLM)

                Else
                    ' This only picks which failure counter to bump. Range is tested first, then
                    ' angle, so each rejection lands in exactly one bucket.
                    If Abs(ftnDistanceBetweenLocations(tbpReferencePose.Location, tlmLMRecognised.LandMarkLocation) - ImageRecognized.Range) > Math.Sqrt((tbpReferencePose.LocationUncertainty.X) ^ 2 + tbpReferencePose.LocationUncertainty.Y ^ 2) * sngGridSize ^ 2 Then
                        intDistanceOutOfRange += 1
                        subDrawBotToLM(tlmLMRecognised.LandMarkLocation, System.Drawing.Color.Blue)
                        frmDebug.subWriteLogs(Color.Green, " - - - - - - - -  - -   - - - -  Range invalid for this Land Mark")

                    Else
                        If Not ftnBotToLMAngleCheck(tlmLMRecognised, sngRelativeLMAngle) Then
                            intAngleOutOfRange += 1
                            subDrawBotToLM(tlmLMRecognised.LandMarkLocation, System.Drawing.Color.Yellow)
                            frmDebug.subWriteLogs(Color.Green, " - - - - - - - -  - -   - - - -  Bot orientation invalid for this Land Mark")

                        Else
                            frmDebug.subWriteLogs(Color.Green, " - - - - - - - -  - -   - - - -  No location determined")
                        End If

                    End If
                End If
            End If

        Else
            frmDebug.subWriteLogs(Color.Green, " - - - - - - - -  - -   - - - -  Unknown LM")

        End If

        UpdateStats()

    End Function
    Public Function ftnDecodeRecognitionString(ByVal strImageRecognized As String) As typeImageRecognized
        ' decode the string returned from Emgu Object Recognition algorithm
        On Error Resume Next
        Dim arrStr() As String
        Dim arrSubstr() As String
        Dim arrSubSubstr() As String
        Dim sngConversion As Single

        'set default 
        ftnDecodeRecognitionString.Name = "Null"

        'Add partial strings to end of last string so that we get the right "split" outcome
        'the strings don't exist if the recognition failed to find a specific value
        strImageRecognized = strImageRecognized & "  Null  Null" & vbCr

        ' "object" "Name" x y h w   "Rotation" value  vbCr
        arrStr = strImageRecognized.Split(vbCr)
        If InStr(arrStr(0), Chr(34)) <> 0 Then  ' the first character of the string is for the Y rotation
            arrSubstr = arrStr(0).Split(Chr(34))
            If UBound(arrSubstr) >= 2 Then  ' this should break the string into three parts, using the " as the separator
                arrSubSubstr = arrSubstr(2).Split(" ")
                If UBound(arrSubSubstr) >= 5 Then 'break to sub-sub-strings if the final part  contains at least 5 expected segments
                    ' The prefix must be exactly "object " with the trailing space; anything else
                    ' leaves the name as "Null".
                    If arrSubstr(0) = "object " Then ' then this is a readable object
                        ftnDecodeRecognitionString.Name = arrSubstr(1)
                        ' get the X pixel value of the LM location
                        If Val(arrSubSubstr(3)) >= 0 Then
                            ftnDecodeRecognitionString.intPixelX = Int(Val(arrSubSubstr(3)))

                        Else
                            ftnDecodeRecognitionString.intPixelX = 0

                        End If
                        ' A following record run into this field is blanked so Val reads only the
                        ' range.
                        If InStr(arrSubSubstr(5), "object") <> 0 Then
                            arrSubSubstr(5) = arrSubSubstr(5).Replace("object", "  ")
                        End If
                        If Val(arrSubSubstr(5)) >= 0 And InStr(arrSubSubstr(5), "object") = 0 Then
                            ftnDecodeRecognitionString.Range = Val(arrSubSubstr(5))
                        Else
                            ftnDecodeRecognitionString.Range = 0

                        End If
                        'convert to map units
                        ftnDecodeRecognitionString.Range = ftnCmToMapUnits(ftnDecodeRecognitionString.Range) + sngCameraOffset
                    Else
                        ftnDecodeRecognitionString.Name = "Null"

                    End If
                End If
                If UBound(arrSubSubstr) >= 7 Then 'break to sub-sub-strings if the final part  contains at least 7 expected segments
                    If arrSubSubstr(6) = "Rotation" Then ' arrSubstr(1) containes the angle
                        ftnDecodeRecognitionString.sngYRotation = ftnConvertTo360(CSng(Val(arrSubSubstr(7))))

                    Else
                        ftnDecodeRecognitionString.sngYRotation = 9999

                    End If
                End If
            End If
        Else
            ftnDecodeRecognitionString.Name = "Null"
        End If

        ' if the name ends with the special test ID code, then read the desired range from the name and fix it
        If InStr(ftnDecodeRecognitionString.Name, "_!#$") Then
            sngConversion = Val(Right(ftnDecodeRecognitionString.Name, 1))
            Select Case sngConversion
                Case 0
                    sngConversion = 0.125
                Case 1
                    sngConversion = 0.25
                Case 2
                    sngConversion = 0.5
                Case 3
                    sngConversion = 1
                Case 4
                    sngConversion = 2
                Case 5
                    sngConversion = 4
                Case 6
                    sngConversion = 8
                Case 7
                    sngConversion = 16
                Case 8
                    sngConversion = 32
                Case 9
                    sngConversion = 64
            End Select

            ftnDecodeRecognitionString.Range = ftnDecodeRecognitionString.Range * sngConversion

        End If
    End Function

    Private Sub UpdateStats()
        ' Runs only on the UI thread. It shows counts for the landmark selected in the editor,
        ' which need not be the one just recognised.
        If Not (GotABotClass.InvokeRequired) Then
            frmLandMarkEdit.TextBoxRecognized.Text = tlmLandMarkArray(frmLandMarkEdit.UpDnLM.Value).LandMarkRecognized
            frmLandMarkEdit.TextBoxValid.Text = tlmLandMarkArray(frmLandMarkEdit.UpDnLM.Value).LandMarkValid
            If frmLandMarkEdit.Visible Then
                frmLandMarkEdit.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear search that stops at the first name match, at the last index, or early on stop or
    ''' shutdown. The index reached is returned through intLandMarkNo even when nothing matched.
    ''' </summary>
    Public Function ftnGetLandMarkDetails(ByVal strLandMarkName As String, ByRef intLandMarkNo As Short) As typeLandMark

        ftnGetLandMarkDetails.LandMarkLocation.X = -1000
        ftnGetLandMarkDetails.LandMarkLocation.Y = -1000
        ftnGetLandMarkDetails.LandMarkName = ""
        intLandMarkNo = -1

        Dim intLastLandMark As Short = UBound(tlmLandMarkArray)
        Do
            intLandMarkNo = intLandMarkNo + 1
        Loop Until intLandMarkNo = intLastLandMark Or _
            strLandMarkName = tlmLandMarkArray(intLandMarkNo).LandMarkName Or _
            boolStop Or boolShutDown

        ftnGetLandMarkDetails = tlmLandMarkArray(intLandMarkNo)

    End Function
    Public Function ftnLMtoBotAngle(ByVal tirRecognizedLandmark As typeImageRecognized, ByVal sngBotOrientation As Single) As Single
        'returns angle from bot to LM
        Try
            ' Adding 180 reverses the bot-to-landmark bearing into the direction from the landmark
            ' back to the bot. For example, orientation 90 plus bearing 10 gives 280.
            ftnLMtoBotAngle = 180 + ftnConvertTo360(sngBotOrientation + ftnRelativeLandMarkBearing(tirRecognizedLandmark))
            ftnLMtoBotAngle = ftnConvertTo360(ftnLMtoBotAngle)

        Catch
            ftnLMtoBotAngle = 0

        End Try
    End Function
    Public Function ftnRelativeLandMarkBearing(ByVal tirRecognizedLandmark As typeImageRecognized) As Single
        ' uses real-world LM location (x,y) and height and distance to LM (Z) to get angle from bot to LM

        Try
            ' Pixel offset from image centre is scaled across the camera field of view; left of
            ' centre gives a positive angle. For example, width 640, FOV 60 and pixel 160 give
            ' (320-160)/640*60 = 15 degrees.
            ftnRelativeLandMarkBearing = (ticCameraResolution.X / 2 - tirRecognizedLandmark.intPixelX) / ticCameraResolution.X * sngCameraFOV

            ' Recomputes that angle from the bot's centre rather than the camera, using
            ' sngCameraOffset along the view axis.
            Dim sngDistance As Single = tirRecognizedLandmark.Range * Cos(ftnDegreeToRadian(ftnRelativeLandMarkBearing)) + sngCameraOffset
            Dim sngOpposite As Single = tirRecognizedLandmark.Range * Sin(ftnDegreeToRadian(ftnRelativeLandMarkBearing))
            ' A zero adjacent side would divide by zero in Atan, so the bearing is set to 90
            ' instead.
            If sngDistance = 0 Then
                ftnRelativeLandMarkBearing = 90
            Else
                ftnRelativeLandMarkBearing = ftnRadianToDegree(Atan(sngOpposite / sngDistance))
            End If
            sngDistance = 0.000001
        Catch
            ftnRelativeLandMarkBearing = 145

        End Try

    End Function
    Public Function ftnPoseFromLM(ByVal tlmLandMark As typeLandMark, ByVal tirLandMark As typeImageRecognized, ByRef boolValidLocation As Boolean, ByVal tbpReferencePose As typeBotPose) As typeBotPose
        ' Get pose from combination of all locations estimated in all orientations
        On Error Resume Next

        boolValidLocation = False

        Call subDoEventsIfMainThread()

        ' correct for the fact that we do not see the LM as being at ground level!
        tirLandMark.Range = ftnRangeCorrectForHeight(tlmLandMark, tirLandMark)

        ' Determine pose from robot orientation and LM object location
        ftnPoseFromLM = ftnPoseFromLM_Loop(tlmLandMark, tirLandMark, boolValidLocation, tbpReferencePose)

    End Function

    Public Function ftnPoseFromLM_Loop(ByVal tlmLandMark As typeLandMark, ByVal tirLandMark As typeImageRecognized, ByRef boolValidLocation As Boolean, ByVal tbpReferencePose As typeBotPose) As typeBotPose
        'returns the position of the robot based on Object Recognition

        On Error Resume Next

        ' this is the values that are "on the max and min markers" - not corrected for BOT alpha!
        Dim sngBotO As Single
        Dim tmcTestLocation As typeMapCoordinate
        Dim intCandidateOrientation As Short
        Dim tmcMin As typeMapCoordinate
        Dim tmcMax As typeMapCoordinate
        Dim intStartAngle As Short
        Dim intEndAngle As Short
        Dim intLowestValidAngle As Short
        Dim intHighestValidAngle As Short

        ' The bounding box starts from these values and is widened only by candidate locations
        ' that pass ftnLocationOKForLM.
        tmcMin.X = tbpReferencePose.Location.X + tbpReferencePose.LocationUncertainty.X
        tmcMin.Y = tbpReferencePose.Location.Y + tbpReferencePose.LocationUncertainty.Y
        tmcMax.X = 0
        tmcMax.Y = 0

        Call subFindStartEndAngles(tbpReferencePose, intStartAngle, intEndAngle)
        intLowestValidAngle = intEndAngle
        intHighestValidAngle = intStartAngle

        '----- Actual Alpha Angles
        For intCandidateOrientation = intStartAngle To intEndAngle
            sngBotO = ftnLMtoBotAngle(tirLandMark, ftnConvertTo360(intCandidateOrientation))

            tmcTestLocation = ftnLocationFromLocation(tlmLandMark.LandMarkLocation, sngBotO, tirLandMark.Range)

            ' test to see that this location is OK
            If ftnLocationOKForLM(tmcTestLocation, tlmLandMark, tbpReferencePose) Then

                If intCandidateOrientation < intLowestValidAngle Then intLowestValidAngle = intCandidateOrientation
                If intCandidateOrientation > intHighestValidAngle Then intHighestValidAngle = intCandidateOrientation

                If (tmcTestLocation.X > tmcMax.X) Then tmcMax.X = tmcTestLocation.X
                If (tmcTestLocation.Y > tmcMax.Y) Then tmcMax.Y = tmcTestLocation.Y
                If (tmcTestLocation.X < tmcMin.X) Then tmcMin.X = tmcTestLocation.X
                If (tmcTestLocation.Y < tmcMin.Y) Then tmcMin.Y = tmcTestLocation.Y
                boolValidLocation = True

                subDrawSmallLimeCircle(tmcTestLocation)

            End If
        Next intCandidateOrientation
        Call subDoEventsIfMainThread()

        ' now find the central point which is important, but must ensure that it is valid and if not move in because this is now a valid location
        If boolValidLocation Then
            If ftnOrientationPointsRight(tbpReferencePose.Orientation) Then
                ' Angles are taken to the +/-180 range before differencing when the heading points
                ' right, so a spread either side of 0/360 is measured as a small gap, not nearly
                ' 360.
                ftnPoseFromLM_Loop.OrientationUncertainty = Abs(ftnConvertTo180(intHighestValidAngle) - ftnConvertTo180(intLowestValidAngle)) / 2
            Else
                ftnPoseFromLM_Loop.OrientationUncertainty = Abs(intHighestValidAngle - intLowestValidAngle) / 2
            End If

            ' The heading is the middle of the valid sweep. For example, valid angles 80 to 100
            ' give an uncertainty of 10 and an orientation of 90.
            ftnPoseFromLM_Loop.Orientation = ftnConvertTo360(intLowestValidAngle + ftnPoseFromLM_Loop.OrientationUncertainty)
            ' The 20 degree cap comes after the centre is computed, so capping never shifts the
            ' heading.
            If ftnPoseFromLM_Loop.OrientationUncertainty > 20 Then ftnPoseFromLM_Loop.OrientationUncertainty = 20
            ftnPoseFromLM_Loop.LocationUncertainty.X = (tmcMax.X - tmcMin.X) / 2
            ftnPoseFromLM_Loop.LocationUncertainty.Y = (tmcMax.Y - tmcMin.Y) / 2
            ftnPoseFromLM_Loop = ftnMinPoseUncertainty(ftnPoseFromLM_Loop)

            ' The location is recomputed from the central heading rather than taken from the
            ' middle of the candidate box.
            sngBotO = ftnLMtoBotAngle(tirLandMark, ftnPoseFromLM_Loop.Orientation)
            ftnPoseFromLM_Loop.Location = ftnLocationFromLocation(tlmLandMark.LandMarkLocation, sngBotO, tirLandMark.Range)
            ' Final validation may still clear boolValidLocation after a valid sweep.
            ftnPoseFromLM_Loop = ftnValidatePose(ftnPoseFromLM_Loop, tbpReferencePose, boolValidLocation)

        Else
            ftnPoseFromLM_Loop = tbpReferencePose
            subDrawSmallRedCircle(ftnPoseFromLM_Loop.Location)

        End If

    End Function

    Public Function ftnPoseFromYRotation(ByVal tlmLandMark As typeLandMark, ByVal tirLandMark As typeImageRecognized, ByVal sngBottoLMRelativeAngle As Single, ByRef boolValidLocation As Boolean, ByVal tbpReferencePose As typeBotPose) As typeBotPose
        ' Assume we have a Y rotation value, therefore we know the relative angle of the LM to the bot, therefore we can determine the location and orientation that the bot MUST be in
        Dim intX, intY As Short

        intX = tlmLandMark.LandMarkLocation.X - tbpReferencePose.Location.X
        intY = tlmLandMark.LandMarkLocation.Y - tbpReferencePose.Location.Y
        ftnPoseFromYRotation = tbpReferencePose

        ' Picks the axis on which the landmark is farther from the reference location, and places
        ' the bot along that side using the Y rotation.
        If Abs(intY) > Abs(intX) Then
            ' use the X value to determine the location
            If intY < 0 Then
                ' bot is below LM
                ftnPoseFromYRotation.Location.X = tlmLandMark.LandMarkLocation.X - ((tirLandMark.Range * Sin(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))
                ftnPoseFromYRotation.Location.Y = tlmLandMark.LandMarkLocation.Y + ((tirLandMark.Range * Cos(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))
            Else
                ' bot is ABOVE LM
                ftnPoseFromYRotation.Location.X = tlmLandMark.LandMarkLocation.X + ((tirLandMark.Range * Sin(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))
                ftnPoseFromYRotation.Location.Y = tlmLandMark.LandMarkLocation.Y - ((tirLandMark.Range * Cos(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))
            End If
        Else
            ' use the Y value to estimate location
            If intX > 0 Then
                ' Bot is left of LM = the target location is the X + Cos(theta), Y - Sin(theta)
                ftnPoseFromYRotation.Location.X = tlmLandMark.LandMarkLocation.X - ((tirLandMark.Range * Cos(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))
                ftnPoseFromYRotation.Location.Y = tlmLandMark.LandMarkLocation.Y - ((tirLandMark.Range * Sin(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))

            Else
                ' bot is RIGHT of LM
                ftnPoseFromYRotation.Location.X = tlmLandMark.LandMarkLocation.X + ((tirLandMark.Range * Cos(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))
                ftnPoseFromYRotation.Location.Y = tlmLandMark.LandMarkLocation.Y + ((tirLandMark.Range * Sin(ftnDegreeToRadian(tirLandMark.sngYRotation)) / sngGridSize))

            End If
        End If

        ' Heading is the bearing to the landmark minus the raw pixel angle, without the
        ' camera-offset correction used elsewhere.
        ftnPoseFromYRotation.Orientation = ftnConvertTo360(CSng(ftnP1ToP2Angle(ftnPoseFromYRotation.Location, tlmLandMark.LandMarkLocation) - ((ticCameraResolution.X / 2 - tirLandMark.intPixelX) / ticCameraResolution.X * sngCameraFOV)))

        ' check that the pose derived is valid
        If ftnLocationValidForLM(ftnPoseFromYRotation.Location, tlmLandMark, tbpReferencePose) And ftnLocationWithinPose(ftnPoseFromYRotation.Location, tbpReferencePose) Then
            boolValidLocation = True
        Else
            boolValidLocation = False
            ftnPoseFromYRotation = tbpReferencePose

        End If

    End Function

End Module
