Option Explicit On

Imports System.Math
Imports System.Threading

''' <summary>
''' Holds the landmark-based localizer that runs while the Bot is moving.
''' </summary>
Module modLocalizeMovingVisual

    Public Class classLocalizeMovingVisual

        Private intLocalizationsWhileMoving As Int16
        Private intValidLocalizationsWhileMoving As Int16
        Private sngFwdOrientation As Single
        ''' <summary>
        ''' Carries the running average of the turn location from one call to the next.
        ''' </summary>
        Private dblTurnPoseX, dblTurnPoseY As Double

        Public Sub New()
            intLocalizationsWhileMoving = 0
            intValidLocalizationsWhileMoving = 0
        End Sub

        ''******************************************************************************
        ''*  Name: subLocalizeWhileMovingVisual_Top
        ''* 
        ''*  Description:
        ''*  This procedure runs in a continuous loop updating the Bot's "best guess" location
        ''*  using landmarks recognized by the image recognition app while the Bot is moving.
        ''*  
        ''******************************************************************************

        Public Sub subLocalizeWhileMovingVisual_Top()

            ' A runtime error moves on to the next statement, so a bad recognition string does not
            ' end the loop.
            On Error Resume Next

            'Initialize image recognition and start it.  If it is already running then it
            'terminates then restarts.
            subStartImageRecognition()

            'The value of strRecvdPacket & strRecvdTextString can change at ANY TIME by code in a different
            'procedure so in this code I MUST work with a copy of it as a local constant.  Otherwise I can
            'process an empty value of strRecvdPacket & strRecvdTextString if a new packet is received between
            'when I check strRecvdPacket & strRecvdTextString and act on it.
            Dim strTxtRecv As String
            ' Starts as a default structure. Each pass without a recognized object advances it by
            ' dead reckoning.
            Dim tbpBotSavedPose As typeBotPose

            Do Until boolShutDown
                If ftnVisualRecognizerEnabled() = True Then
                    If boolBotIsMoving = True And ftnVisualRecognizerEnabled() = True _
                        And boolEnableLocalizationWhileMoving = True _
                        And boolStop = False Then

                        'Do an update using VisualLocalizationWhileMoving.
                        'This loop continues until the Bot stops moving.

                        strTxtRecv = ftnGetNextObject()

                        ' InStr returns a position, and any non-zero position converts to True.
                        ' The match is case-sensitive; an empty string gives 0.
                        If InStr(strTxtRecv, "object") Then
                            subVisualLocalizeWhileMoving(strTxtRecv, tbpBotSavedPose)
                            'Request a new image when done.
                            subStartImageRecognition()
                            ' Counted whether or not the result was valid. Valid results are
                            ' counted separately.
                            intLocalizationsWhileMoving += 1
                        Else
                            'Adjust the BotPose by the Move Since the Move was Initiated.
                            tbpBotSavedPose = ftnLocalizeUsingDeadReckoning(tbpBotSavedPose, constVisualProcessingDelay)
                        End If

                    Else
                        'Bot is no longer moving.

                        If intLocalizationsWhileMoving > 0 And strTypeOfMove = "Fwd" Then
                            ' Only forward moves are summarized.
                            If boolDebugLWM Then
                                frmDebug.subWriteLogs(Color.Black, "        (Localized While Moving " & intLocalizationsWhileMoving & _
                                        " times.  Valid Results " & intValidLocalizationsWhileMoving & " times.) ")
                            End If
                        End If

                        'Reset every time the Bot is Stopped.
                        intLocalizationsWhileMoving = 0
                        intValidLocalizationsWhileMoving = 0

                        ' Every idle pass refreshes sngFwdOrientation, so the averaging in
                        ' ftnFindPoseWhileMovingFwd starts each move from the starting
                        ' orientation.
                        Thread.Sleep(100)

                        'Save the orientation at the start of the move.
                        sngFwdOrientation = tbpStartingPose.Orientation

                    End If
                Else
                    Thread.Sleep(1000)
                End If
            Loop

        End Sub

        ''' <summary>
        ''' The ByRef pose is replaced only during a forward move.
        ''' </summary>
        Private Sub subVisualLocalizeWhileMoving(ByVal strTxtRecv As String, ByRef tbpLocalizedBotPose As typeBotPose)

            'This procedure adjusts the orientation of the Bot. ONLY
            'while the Bot is moving.

            'Indicates if the location computed by THIS subroutine is valid or not.
            Dim boolValidLocation As Boolean = False

            On Error Resume Next

            Dim tirLandMark As typeImageRecognized
            Dim tlmLandMark As typeLandMark

            'Decode the message sent by the image recognition app.
            tirLandMark = ftnDecodeRecognitionString(strTxtRecv)

            'Get the full information about the land mark from the landmark dictionary.
            tlmLandMark = ftnGetLandMarkDetails(tirLandMark.Name, tirLandMark.intNumber)

            If strTypeOfMove = "Turn" And boolBotIsMoving = True Then

            ElseIf strTypeOfMove = "Fwd" And boolBotIsMoving = True Then
                tbpLocalizedBotPose = ftnFindPoseWhileMovingFwd(tbpStartingPose, tlmLandMark, tirLandMark, boolValidLocation)
            End If

            If boolValidLocation = True Then
                intValidLocalizationsWhileMoving += 1

            End If

        End Sub

        Private Function ftnFindPoseWhileMovingFwd(ByVal tbpPose As typeBotPose, ByVal tlmLandMark As typeLandMark, _
                        ByVal tirLandMark As typeImageRecognized, ByRef boolValidLocation As Boolean) As typeBotPose

            On Error Resume Next

            'Finds the current location of the Bot from the Landmark & Image Recognition position
            'both are sent to this subroutine.
            '
            'NOTE:  There is similar code in modLocalizeWhileTurningVisual.subLocalizeTurningVisual().
            '       Changes should be made to both modules

            Dim intNewX, intNewY As Integer
            Dim sngLMAngleWRTBot As Single
            Dim sngTriangleAngleC, sngTriangleAngleA, sngTriangleSideC As Single
            Dim tbpDRPose As typeBotPose
            Dim sngOrientationFromVRML As Single

            ' Snapshot taken before tbpStartingPose.Orientation can be overwritten further down,
            ' so the acceptance test compares against the orientation at entry.
            sngOrientationFromVRML = tbpStartingPose.Orientation

            'Start from the pose at the start of the move.
            ftnFindPoseWhileMovingFwd = tbpStartingPose

            boolValidLocation = False

            'Localize the Bot using Dead Reckoning.
            tbpDRPose = ftnLocalizeUsingDeadReckoning(tbpPose, constVisualProcessingDelay)

            ' The camera range must exceed 15 inches and the start-to-landmark distance must
            ' exceed 10 inches. Otherwise the DR pose is returned as not valid.
            Dim sngDistanceToLandMark As Single
            sngDistanceToLandMark = ftnDistanceBetweenLocations(tbpStartingPose.Location, tlmLandMark.LandMarkLocation)

            'This Function is Only Used to FIND A POSE.  THE NEAREST ONE.  IT IS NOT USED TO 
            'VERIFY AN EXISTING POSE BECAUSE BDAPROP UPDATES THAT.  
            If tirLandMark.Range > ftnInchesToMapUnits(15.0) And _
                    sngDistanceToLandMark > ftnInchesToMapUnits(10) Then

                Dim sngTriangleAngleLMwrtOrientation As Single
                Dim sngBearingFromCamera As Single

                ' The result lies between 0 and 180. A relative bearing of either 30 or -30 gives
                ' 150.
                sngLMAngleWRTBot = 180 - Abs(ftnConvertTo180(ftnRelativeLandMarkBearing(tirLandMark)))
                ' The nudge keeps Sin from being zero, since the side computation divides by it.
                If sngLMAngleWRTBot = 0 Or sngLMAngleWRTBot = 180 Or sngLMAngleWRTBot = -180 Then sngLMAngleWRTBot += 0.01
                'Triangle Angle at the Bot
                'Triangle Angle C (BOT)   is    sngTriangleAngleC 

                sngTriangleAngleC = CSng(tirLandMark.Range / sngDistanceToLandMark * Sin(ftnDegreeToRadian(sngLMAngleWRTBot)))
                ' This value is a sine, so ASin needs it to lie between 0 and 1. With range 60,
                ' distance 120 and angle 150: 60/120 × 0.5 = 0.25, giving about 14.48 degrees. A
                ' value outside that span means no triangle exists.
                If sngTriangleAngleC < 0 Or sngTriangleAngleC > 1 Then
                    boolValidLocation = False
                    Return tbpDRPose
                Else
                    'Triangle Angle at the LandMark.
                    'Triangle Angle A (LM)    is    sngTriangleAngleA 
                    'Angle A (LM)             is    Bearing from LandMark to Me (WorldBearing)

                    sngTriangleAngleA = ftnRadianToDegree(CSng(ASin(sngTriangleAngleC)))
                    'Triangle Angle B (Camera) is 180 - sngTriangleAngleA - sngTriangleAngleC

                    sngTriangleAngleLMwrtOrientation = 180 - sngLMAngleWRTBot - sngTriangleAngleA
                    ' This is the law of sines. Continuing the example, the third angle is
                    ' 180-150-14.48 = 15.52, and 120/sin150 × sin15.52 ≈ 64.2.
                    sngTriangleSideC = CSng(sngDistanceToLandMark / Sin(ftnDegreeToRadian(sngLMAngleWRTBot)) * Sin(ftnDegreeToRadian(sngTriangleAngleLMwrtOrientation)))
                    ' The cap bounds the result before the integer conversions.
                    If sngTriangleSideC > 99999 Then sngTriangleSideC = 99999
                    ' This uses the current tbpBotPose orientation. Y is negated, so an
                    ' orientation of 90 moves the pose toward smaller Y. Dividing by sngGridSize
                    ' below converts the offsets to grid cells.
                    intNewX = CInt(sngTriangleSideC * Cos(ftnDegreeToRadian(tbpBotPose.Orientation)))
                    intNewY = CInt(sngTriangleSideC * Sin(ftnDegreeToRadian(-tbpBotPose.Orientation)))

                    'Move the pose along the Bot's orientation and keep it inside the map.
                    ftnFindPoseWhileMovingFwd.Location.X = CShort(ftnFindPoseWhileMovingFwd.Location.X + intNewX / sngGridSize)
                    ftnFindPoseWhileMovingFwd.Location.Y = CShort(ftnFindPoseWhileMovingFwd.Location.Y + intNewY / sngGridSize)
                    ' The clamp is applied after both axes have been updated.
                    ftnFindPoseWhileMovingFwd.Location = ftnCheckMapArrayLimits(ftnFindPoseWhileMovingFwd.Location)

                    ' The heading is the world bearing to the landmark minus the camera bearing. A
                    ' world bearing of 90 and a camera bearing of 20 give 70.
                    sngBearingFromCamera = ftnRelativeLandMarkBearing(tirLandMark)

                    'Calculate the Orientation of the Bot from the bearing to the landmark in world
                    'coordinates and the bearing of the landmark seen by the camera.
                    ftnFindPoseWhileMovingFwd.Orientation = CShort(ftnConvertTo360(ftnP1ToP2Angle(ftnFindPoseWhileMovingFwd.Location, tlmLandMark.LandMarkLocation) - sngBearingFromCamera))

                    'Finally, if the location computed is the same as the original location, or differs from
                    'the location computed from the Landmark range only by a small margin then 
                    'We have Successfully Localized only the Orientation of the Bot
                    If ftnAnglesWithinUncertainty(sngOrientationFromVRML, ftnFindPoseWhileMovingFwd.Orientation, tbpStartingPose.OrientationUncertainty + 10) = True _
                            And ftnLocationWithinPose(ftnFindPoseWhileMovingFwd.Location, tbpDRPose) = True _
                            And ftnLocationWithinLMValidRegion(ftnFindPoseWhileMovingFwd.Location, tlmLandMark) = True _
                            And ftnInWall(ftnFindPoseWhileMovingFwd.Location) = False Then

                        'The MORE TIMES the accelerometer detects Forward movement,
                        'The MORE Valid the sngLocalizedOrientation gets.
                        boolValidLocation = True
                        ' This point is reached only when the orientation lies within the starting
                        ' uncertainty plus 10, and the location is inside the DR pose, inside the
                        ' landmark's valid region and not in a wall. Both branches weight 3:1
                        ' toward the running value. In the ±180 range, running 350 and new 10 give
                        ' (-30+10)/4 = -5, which is 355.
                        If ftnOrientationPointsRight(tbpStartingPose.Orientation) = True Then
                            'The orientation from VRML is correct.  The orientation computed is probably wrong.
                            sngFwdOrientation = ftnConvertTo360((ftnConvertTo180(sngFwdOrientation) * 3 _
                                            + ftnConvertTo180(ftnFindPoseWhileMovingFwd.Orientation)) / 4)
                        Else
                            'The orientation from VRML is probably wrong.  The orientation computed is probably correct.
                            sngFwdOrientation = ftnConvertTo360((sngFwdOrientation * 3 _
                                            + ftnFindPoseWhileMovingFwd.Orientation) / 4)
                        End If
                        ' Writing tbpStartingPose means later calls start from this averaged
                        ' orientation.
                        tbpStartingPose.Orientation = CShort(sngFwdOrientation)
                        ftnFindPoseWhileMovingFwd.Orientation = tbpStartingPose.Orientation

                        Return ftnFindPoseWhileMovingFwd
                    Else
                        boolValidLocation = False
                        Return tbpDRPose
                    End If
                End If
            Else
                boolValidLocation = False
                Return tbpDRPose
            End If

        End Function

        ''' <summary>
        ''' Returns the DR pose unless a landmark fix passes validation.
        ''' </summary>
        Private Function ftnFindPoseWhileTurning(ByVal tbpPose As typeBotPose, ByVal tlmLandMark As typeLandMark, _
                        ByVal tirLandMark As typeImageRecognized, ByRef boolValidLocation As Boolean) As typeBotPose

            On Error Resume Next

            'Localizes the Bot using the LandMark bearing when turning.

            Dim booltemp As Boolean = boolShowMore
            ftnFindPoseWhileTurning = ftnLocalizeUsingDeadReckoning(tbpPose, constVisualProcessingDelay)
            Dim intTurnDrift As Integer
            Dim tbpDRPose As typeBotPose = ftnFindPoseWhileTurning


            boolValidLocation = False

            ' The drift threshold is twice the angular velocity, with a floor of 11. A velocity of
            ' 3 gives 11; a velocity of 20 gives 40.
            intTurnDrift = CInt(sngBotAngularVelocity * 2)
            ' In the test below And binds tighter than Or. Y uncertainty above the drift therefore
            ' passes regardless of the range.
            If intTurnDrift < 11 Then intTurnDrift = 11

            'NOTE: If the critical value of the threshold changes from Dead Ahead then it
            'should also be changed in the matching code in ftnFindPoseWhileMoving().

            'This Function is Only Used to FIND A POSE.  THE NEAREST ONE.  IT IS NOT USED TO 
            'VERIFY AN EXISTING POSE BECAUSE BDAPROP UPDATES THAT.  
            If tirLandMark.Range > ftnInchesToMapUnits(22) _
                        And tbpPose.LocationUncertainty.X * sngGridSize > intTurnDrift Or tbpPose.LocationUncertainty.Y * sngGridSize > intTurnDrift Then
                'If the Bot has not moved much then it doesn't make sense to calculate a potentially different  position
                'because it will probably will be within the calculation error of the current (DR) location.
                'However, if the Bot has moved beyond the implied sphere of uncertainty (Uncertainty Vector) which is X * GridSize 
                'then its worth calculating the current position.

                boolShowMore = False

                Dim sngLMAngleWRTBot, sngBearingToLMPrevious, sngDeltaPhi As Single
                Dim timeSaved As DateTime
                Dim sngMoveTimeScaling As Single


                'Calculate the additional time used used in the move.  This time is added to the
                'Move Initiation Time to compensate for the time the Bot spent moving.
                'This time is used to determine when to terminate the move when Localizing
                'with landmarks when turning.  If the Bot spends more time turning then
                'this equals the Initiation time which causes less time to be spent turning
                'and results in a more accurate localization.
                timeSaved = timeMoveCommandSent
                sngLMAngleWRTBot = ftnRelativeLandMarkBearing(tirLandMark)
                sngBearingToLMPrevious = ftnP1ToP2Angle(tbpBotPose.Location, tlmLandMark.LandMarkLocation)

                sngDeltaPhi = Abs(ftnAngleDifference(tbpStartingPose.Orientation, sngBearingToLMPrevious))
                sngDeltaPhi = sngDeltaPhi + ftnConvertTo180(sngLMAngleWRTBot)
                ' At 45 degrees per second, a 30-degree difference plus a 15-degree bearing give 1
                ' second. The command time is then moved 1000 ms earlier.
                sngMoveTimeScaling = sngDeltaPhi / sngBotAngularVelocity

                'Localize the Bot.
                timeMoveCommandSent = Now.AddMilliseconds(-sngMoveTimeScaling * 1000)
                ' timeMoveCommandSent is shifted only around the pose search. On Error Resume Next
                ' still reaches the restore below if this fails.
                ftnFindPoseWhileTurning = ftnPoseFromLM(tlmLandMark, tirLandMark, boolValidLocation, ftnFindPoseWhileTurning)

                If boolValidLocation = True Then
                    ftnFindPoseWhileTurning = ftnValidatePose(ftnFindPoseWhileTurning, tbpDRPose, boolValidLocation)
                End If
                timeMoveCommandSent = timeSaved


                ' The first localization keeps the pose passed in. Later ones blend 11:1 into
                ' tbpStartingPose: a start X of 100 and a found X of 112 give (1100+112)/12 ≈ 101.
                If boolValidLocation = True And intLocalizationsWhileMoving = 1 Then
                    dblTurnPoseX = tbpPose.Location.X
                    dblTurnPoseY = tbpPose.Location.Y
                ElseIf boolValidLocation = True Then
                    dblTurnPoseX = (tbpStartingPose.Location.X * 11 + ftnFindPoseWhileTurning.Location.X) / 12
                    dblTurnPoseY = (tbpStartingPose.Location.Y * 11 + ftnFindPoseWhileTurning.Location.Y) / 12
                    tbpStartingPose.Location.X = CShort(dblTurnPoseX)
                    tbpStartingPose.Location.Y = CShort(dblTurnPoseY)

                    ftnFindPoseWhileTurning.Location = tbpStartingPose.Location
                Else
                    boolValidLocation = False

                End If

            Else
                boolValidLocation = False
            End If

            ' Restores the boolShowMore value saved on entry. It was turned off only for the pose
            ' search.
            boolShowMore = booltemp

        End Function

    End Class

End Module
