' Estimates the robot's pose by matching a Kinect range scan against the navigation map.
' ftnLocalizeFrom2DScan_Top serialises requests with a module flag. It gets a scan-derived pose
' from ftn2dLocalize, blends it with the estimate and validates it. ftn2dLocalize uses
' ftnNonFlatWall to choose between two methods. One is a full position and heading search:
' ftnPoseFrom2DScan runs a coarse pass and then a fine pass of
' ftnPoseWithBestScanToMapCorrelation. The other is a flat-wall method that first corrects range
' along the heading. Candidates are scored by ftnScanToMapCorrelation, which reads
' trvScanVectorsCopy, so ftn2dLocalize must assign that array before any scoring; each routine
' runs under On Error Resume Next, so a failing statement is skipped.
Option Strict Off
Option Explicit On

Imports Emgu.CV
Imports Emgu.CV.UI
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports System.Runtime.InteropServices
Module modLocalize2Dscan
    'Localize using scan data 
    Private strKinectResponse As String
    ''' <summary>
    ''' Set while a localization runs; another caller waits up to 2 seconds for it to clear before
    ''' falling back to dead reckoning.
    ''' </summary>
    Private bool2DScanLocalizationInProgress As Boolean = False

    ''' <summary>
    ''' Scan vectors read by every scoring routine here; ftn2dLocalize assigns it from
    ''' trvScanVectors before any matching.
    ''' </summary>
    Private trvScanVectorsCopy(320) As typeRangeVector

    ''' <summary>
    ''' Sensor error model: one sigma is 5 inches in map units, and its multiples below set the
    ''' match tolerances in ftnScanToMapCorrelation and ftnNearVectorCount.
    ''' </summary>
    Private sngOneSigma As Single = ftnInchesToMapUnits(5) 'error in sinusoidal projector
    Public sngOneDotFiveSigma As Single = 1.5 * sngOneSigma
    Private sngTwoSigma As Single = 2 * sngOneSigma
    Private sngFourSigma As Single = 4 * sngOneSigma
    Private sngSixSigma As Single = 6 * sngOneSigma

    ''' <summary>
    ''' Returns the estimate when the Kinect is unavailable or the match fails, and a dead-reckoned
    ''' pose on a wait time-out. Otherwise it returns the scan pose averaged with the estimate and
    ''' checked by ftnValidatePose. The estimate may already have been re-estimated inside
    ''' ftn2dLocalize. The correlation and good flag are cleared first, so early exits report
    ''' failure with zero correlation.
    ''' </summary>
    Public Function ftnLocalizeFrom2DScan_Top(ByRef tbpEstimatedPose As typeBotPose, _
    ByVal tbpReferencePose As typeBotPose, ByVal boolBotIsMoving As Boolean, ByRef boolGood2DLocalization As Boolean, _
    ByRef sngCorrelationFactor As Single, ByRef tbpRawScanPose As typeBotPose) As typeBotPose
        On Error Resume Next
        sngCorrelationFactor = 0
        boolGood2DLocalization = False
        ftnLocalizeFrom2DScan_Top = tbpEstimatedPose

        If classGotAKinectClient.Connected = True And Not boolStop And Not boolSimulatedMovement And Not boolLookAtMe Then
            Dim strSensorStatus As String = strStatusDriving
            Dim boolGoodKinectScan As Boolean = False
            Call subDoEventsIfMainThread()
            Dim dteTimeOut As Date = Now.AddMilliseconds(2000)
            ' The wait also ends on stop or shutdown; then the time-out test below is false and
            ' localization proceeds.
            Do While bool2DScanLocalizationInProgress And Now < dteTimeOut And Not boolStop And Not boolShutDown
                Application.DoEvents()
            Loop
            If Now >= dteTimeOut Then
                ftnLocalizeFrom2DScan_Top = ftnLocalizeUsingDeadReckoning(ftnLocalizeFrom2DScan_Top, 0)
                Call frmDebug.subWriteLogs(Color.Green, "  ftnLocalizeFrom2DScan_Top TimeOut ")
            Else
                bool2DScanLocalizationInProgress = True
                ' boolGoodKinectScan receives ftn2dLocalize's correlation-threshold verdict, not
                ' just whether data arrived.
                tbpRawScanPose = ftn2dLocalize(tbpEstimatedPose, boolGoodKinectScan, sngCorrelationFactor)
                If Not boolGoodKinectScan Then
                    ftnLocalizeFrom2DScan_Top = tbpEstimatedPose
                    'Do Nothing
                Else
                    ' Blends scan and estimate, then applies the uncertainty floor before
                    ' validation.
                    ftnLocalizeFrom2DScan_Top = ftnFindAvgPose(tbpRawScanPose, tbpEstimatedPose, 0)
                    ftnLocalizeFrom2DScan_Top = ftnMinPoseUncertainty(ftnLocalizeFrom2DScan_Top)
                    ' While moving, the reference is replaced by the estimate, so validation
                    ' compares against where the robot is believed to be now.
                    If boolBotIsMoving Then tbpReferencePose = tbpEstimatedPose
                    ftnLocalizeFrom2DScan_Top = ftnValidatePose(ftnLocalizeFrom2DScan_Top, tbpReferencePose, boolGood2DLocalization)
                End If
                ' Status text, redraw, ray drawing and logging happen only when stationary.
                If Not boolBotIsMoving Then
                    strStatusDriving = strSensorStatus & " 2D=" & FormatNumber(sngCorrelationFactor, 2) & "; "
                    GotABotClass.subRedraw(ftnLocalizeFrom2DScan_Top)
                    Call subDrawScanVectors(tbpRawScanPose, boolGood2DLocalization)
                    Call frmDebug.WritePose("       Pose Derived From 2D Scan Data  ", tbpRawScanPose)
                    If boolGood2DLocalization Then
                        Call frmDebug.subWriteLogs(Color.Green, "                  Correlation Factor = " & FormatNumber(sngCorrelationFactor, 2))
                    Else
                        Call frmDebug.subWriteLogs(Color.Red, "                    Correlation Factor = " & FormatNumber(sngCorrelationFactor, 2) & "   (Invalid Pose)")
                        Dim strRangeString As String = ""
                        For intIndex As Int16 = 0 To intNumberOfScanVectors - 1
                            strRangeString &= trvScanVectors(intIndex).sngRange.ToString & " "
                        Next
                    End If
                    Call subDoEventsIfMainThread
                End If
                ' Only the call that set the flag clears it, so a re-entrant call that timed out
                ' or found no Kinect leaves a running localization flagged.
                bool2DScanLocalizationInProgress = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Draws the scan as rays from the pose, only when detail display is on and on the UI thread.
    ''' The rays span a 58.5-degree field. Vector 0 is at heading plus 29.25 degrees, and later
    ''' vectors decrease by 58.5 / count. With 320 vectors every 4th is drawn, and vector 316 falls
    ''' near heading minus 28.5 degrees; zero ranges are skipped.
    ''' </summary>
    Public Sub subDrawScanVectors(ByVal tbpPose As typeBotPose, ByVal boolGreen As Boolean)
        On Error Resume Next
        If boolShowMore And Not GotABotClass.InvokeRequired Then
            Dim intStep As Int16 = 1
            If intNumberOfScanVectors >= 256 Then
                intStep = 4
            ElseIf intNumberOfScanVectors >= 128 Then
                intStep = 2
            End If
            Dim sngStartAngle As Single = 29.25 + tbpPose.Orientation
            Dim sngAngleStep As Single = 58.5 / intNumberOfScanVectors
            For intIndex As Int16 = 0 To intNumberOfScanVectors - 1 Step intStep
                If trvScanVectors(intIndex).sngRange > 0 Then
                    Call subDrawVector(tbpPose.Location, trvScanVectors(intIndex).sngRange, ftnConvertTo360(sngStartAngle - (sngAngleStep * intIndex)), boolGreen)
                End If
            Next intIndex
            Call subWait(100)
        End If
    End Sub
    ''' <summary>
    ''' Stationary and not in look-at-me mode, it requests a fresh Kinect scan. Otherwise it waits
    ''' up to 1 second for fresh vectors. It then replaces the ByRef estimate with a dead-reckoned
    ''' pose from tbpBotPose, which also changes the caller's estimate.
    ''' </summary>
    Public Function ftn2dLocalize(ByRef tbpEstimatedPose As typeBotPose, ByRef boolGood2DLocalization As Boolean, ByRef sngCorrelationFactorBest As Single) As typeBotPose
        On Error Resume Next
        ftn2dLocalize = tbpEstimatedPose
        If Not boolLookAtMe And Not boolBotIsMoving Then
            strKinectResponse = ftnGetKinectRangeData()
        Else
            Dim dteTimeOut As Date = Now.AddMilliseconds(1000)
            Do While Not boolScanVectorsAreFresh And Now < dteTimeOut And Not boolStop And Not boolShutDown
                Application.DoEvents()
                Threading.Thread.Sleep(25)
            Loop
            tbpEstimatedPose = ftnLocalizeUsingDeadReckoning(tbpBotPose, 0)
        End If
        ' All scoring below reads trvScanVectorsCopy only.
        trvScanVectorsCopy = trvScanVectors

        sngCorrelationFactorBest = 0.0
        ' Scans showing curvature or steps use the full grid search; scans that look like one flat
        ' wall use the wall method.
        If ftnNonFlatWall() Then
            ftn2dLocalize = ftnPoseFrom2DScan(tbpEstimatedPose, sngCorrelationFactorBest)
        Else
            ftn2dLocalize = ftnPoseFrom2DscanOfFlatWall(tbpEstimatedPose, sngCorrelationFactorBest)
        End If


        ' Acceptance depends on the estimate. A very uncertain one (factor above 288) needs 0.75,
        ' a scan pose more than 5 inches away needs 0.65, and a nearby one needs only 0.5. For
        ' example, 0.6 with an 8-inch shift fails, while 0.6 with a 3-inch shift passes.
        If ftnPoseUncertaintyFactor(tbpEstimatedPose) > 36 * 8 Then
            boolGood2DLocalization = (sngCorrelationFactorBest >= 0.75)
        ElseIf ftnDistanceBetweenLocations(tbpEstimatedPose.Location, ftn2dLocalize.Location) > ftnInchesToMapUnits(5) Then
            boolGood2DLocalization = (sngCorrelationFactorBest >= 0.65)
        Else
            boolGood2DLocalization = (sngCorrelationFactorBest >= 0.5)
        End If

    End Function

    Public Function ftnPoseFrom2DscanOfFlatWall(ByVal tbpEstimatedPose As typeBotPose, ByRef sngCorrelationFactorBest As Single) As typeBotPose
        'technique to minimize bad poses along straight lines
        'zero out x and then use full 2D scan algorithm to try to get y
        'essentially only evaluating the nearby range is the same
        On Error Resume Next
        sngCorrelationFactorBest = 0
        ftnPoseFrom2DscanOfFlatWall = tbpEstimatedPose
        ' Runs only when the estimate is fairly certain (factor below 288); otherwise the estimate
        ' returns with zero correlation.
        If ftnPoseUncertaintyFactor(tbpEstimatedPose) < 36 * 8 Then
            Dim rvWall As typeRangeVector
            rvWall.sngAngle = tbpEstimatedPose.Orientation
            Dim intValidVectorCounter As Int16 = 0
            rvWall.sngRange = 0
            ' Averages the nonzero ranges of the 21 vectors centred on the middle of the scan;
            ' with 320 vectors these are indices 150 to 170.
            For intIndex As Int16 = intNumberOfScanVectors / 2 - 10 To intNumberOfScanVectors / 2 + 10
                If trvScanVectorsCopy(intIndex).sngRange <> 0 Then
                    rvWall.sngRange += trvScanVectorsCopy(intIndex).sngRange
                    intValidVectorCounter += 1
                End If
            Next
            ' No usable centre range: the estimate returns with zero correlation.
            If intValidVectorCounter = 0 Then
                sngCorrelationFactorBest = 0
                Exit Function
            End If


            rvWall.sngRange /= intValidVectorCounter
            Dim sngDistanceToWall As Single
            ' Only the distance output of the wall search is used; the returned wall cell is
            ' discarded.
            ftnClosestMapWallOnVector(tbpEstimatedPose.Location, rvWall, sngDistanceToWall, False)

            ' Moves the estimate along its heading by that distance.
            ftnPoseFrom2DscanOfFlatWall.Location = ftnLocationFromLocation(tbpEstimatedPose.Location, tbpEstimatedPose.Orientation, sngDistanceToWall)


            ' A shift over 5 inches is rejected and the correlation stays zero, which fails every
            ' threshold in ftn2dLocalize.
            If ftnDistanceBetweenLocations(tbpEstimatedPose.Location, ftnPoseFrom2DscanOfFlatWall.Location) > ftnInchesToMapUnits(5) Then
                'stay with the current pose
                ftnPoseFrom2DscanOfFlatWall = tbpEstimatedPose
                Exit Function
            End If

            'change uncertainty to help hone in on best solution
            ftnPoseFrom2DscanOfFlatWall.LocationUncertainty.X = ftnInchesToMapUnits(6) / sngGridSize
            ftnPoseFrom2DscanOfFlatWall.LocationUncertainty.Y = ftnInchesToMapUnits(6) / sngGridSize


            ftnPoseFrom2DscanOfFlatWall = ftnPoseFrom2DScan(ftnPoseFrom2DscanOfFlatWall, sngCorrelationFactorBest)
            ftnPoseFrom2DscanOfFlatWall = ftnMinPoseUncertainty(ftnPoseFrom2DscanOfFlatWall)
        End If
    End Function

    ''' <summary>
    ''' Coarse-to-fine search. The first pass covers the estimate's own uncertainty window with a
    ''' 4-inch step. The second searches around that result in a 5-inch window, with 5-degree
    ''' orientation uncertainty and a 1-inch step. The returned correlation is the second pass's,
    ''' since each pass restarts its score from its own starting pose.
    ''' </summary>
    Public Function ftnPoseFrom2DScan(ByVal tbpEstimatedPose As typeBotPose, ByRef sngCorrelationFactorBest As Single) As typeBotPose
        On Error Resume Next
        Dim intValidVectorCounterBest As Int16 = 0
        sngCorrelationFactorBest = 0
        ftnPoseFrom2DScan = ftnPoseWithBestScanToMapCorrelation(tbpEstimatedPose, _
        sngCorrelationFactorBest, ftnInchesToMapUnits(8 / 2), intValidVectorCounterBest)
        ftnPoseFrom2DScan.LocationUncertainty.X = ftnInchesToMapUnits(10 / 2) / sngGridSize
        ftnPoseFrom2DScan.LocationUncertainty.Y = ftnInchesToMapUnits(10 / 2) / sngGridSize
        ftnPoseFrom2DScan.OrientationUncertainty = 5
        ftnPoseFrom2DScan = ftnPoseWithBestScanToMapCorrelation(ftnPoseFrom2DScan, sngCorrelationFactorBest, _
        ftnInchesToMapUnits(2 / 2), intValidVectorCounterBest)

    End Function

    ''' <summary>
    ''' Exhaustive search over X and Y within the pose's uncertainty at intStep spacing.
    ''' Orientations come from subFindStartEndAngles at half that step, at least 1, and cells inside
    ''' walls are skipped. The estimate is the starting best, so if no candidate scores higher it
    ''' returns unchanged with its own uncertainty.
    ''' </summary>
    Public Function ftnPoseWithBestScanToMapCorrelation _
    (ByVal tbpEstimatedPose As typeBotPose, ByRef sngCorrelationFactorBest As Single, _
    ByVal intStep As Int16, ByRef intValidVectorCounterBest As Int16) As typeBotPose
        On Error Resume Next
        Dim intLowerXLimit, intLowerYLimit, intUpperXLimit, intUpperYLimit As Int16
        Dim sngCorrelationFactor As Single

        Dim tbpBestPose As typeBotPose
        Dim tbpNextPose As typeBotPose = tbpEstimatedPose
        'This algorithm takes advantage of strong correlation in both x and y

        Dim intAngleDelta As Int16 = ftnMaxValue(intStep / 2, 1)

        Dim intValidVectorCounter As Int16 = 0
        intValidVectorCounterBest = 0

        tbpBestPose = tbpEstimatedPose
        intLowerXLimit = tbpEstimatedPose.Location.X - tbpEstimatedPose.LocationUncertainty.X
        intUpperXLimit = tbpEstimatedPose.Location.X + tbpEstimatedPose.LocationUncertainty.X
        intLowerYLimit = tbpEstimatedPose.Location.Y - tbpEstimatedPose.LocationUncertainty.Y
        intUpperYLimit = tbpEstimatedPose.Location.Y + tbpEstimatedPose.LocationUncertainty.Y
        Dim intStartOrientation As Int16
        Dim intEndOrientation As Int16
        Call subFindStartEndAngles(tbpEstimatedPose, intStartOrientation, intEndOrientation)
        Dim sngStdDeviationNull As Single = 0

        ' The baseline uses the full check, so candidates must beat an accurate score.
        sngCorrelationFactorBest = ftnScanToMapCorrelation(tbpEstimatedPose, sngStdDeviationNull, intValidVectorCounter, False)
        For intX = intLowerXLimit To intUpperXLimit Step intStep
            For intY = intLowerYLimit To intUpperYLimit Step intStep
                tbpNextPose.Location = ftnConvertToTMC(intX, intY)
                tbpNextPose.Location = ftnCheckMapArrayLimits(tbpNextPose.Location)
                If Not ftnInWall(tbpNextPose.Location) Then
                    For intOrientation = intStartOrientation To intEndOrientation Step intAngleDelta
                        tbpNextPose.Orientation = intOrientation
                        ' The quick check screens candidates cheaply; only those beating the best
                        ' are rescored with the full check, and that score decides.
                        sngCorrelationFactor = ftnScanToMapCorrelation(tbpNextPose, sngStdDeviationNull, intValidVectorCounter, True)
                        If sngCorrelationFactor > sngCorrelationFactorBest Then
                            sngCorrelationFactor = ftnScanToMapCorrelation(tbpNextPose, sngStdDeviationNull, intValidVectorCounter, False)
                            If sngCorrelationFactor > sngCorrelationFactorBest Then
                                tbpBestPose = tbpNextPose
                                ' sngStdDeviationNull now holds this candidate's deviation from
                                ' the full check, so uncertainty is tightened to its fit.
                                tbpBestPose = ftnPoseUncertaintyFrom2DScan(tbpBestPose, sngCorrelationFactor, sngStdDeviationNull)
                                sngCorrelationFactorBest = sngCorrelationFactor
                            End If
                        End If
                        ' intValidVectorCounter holds the valid count from whichever check ran last for
                        ' this candidate.
                        If intValidVectorCounter > intValidVectorCounterBest Then intValidVectorCounterBest = intValidVectorCounter
                    Next intOrientation
                End If
            Next intY
        Next intX
        tbpBestPose.Orientation = ftnConvertTo360(tbpBestPose.Orientation)
        ' Penalises distance from the estimate after selection, lowering the reported score
        ' without changing which pose wins. The divisor is 1 plus distance over 20 inches plus
        ' heading change over 30 degrees. A best of 0.9 found 10 inches and 6 degrees away becomes
        ' 0.9 / 1.7 = 0.53.
        sngCorrelationFactorBest = sngCorrelationFactorBest / _
        (1 + ftnDistanceBetweenLocations(tbpEstimatedPose.Location, tbpBestPose.Location) / ftnInchesToMapUnits(20) _
        + Math.Abs(ftnConvertTo180(ftnAngleDifference(tbpEstimatedPose.Orientation, tbpBestPose.Orientation))) / 30)
        Call subDoEventsIfMainThread()
        Return (tbpBestPose)
    End Function

    ''' <summary>
    ''' Counts vectors in trvScanVectorsCopy whose range is nonzero and below six times the 5-inch
    ''' sigma.
    ''' </summary>
    Public Function ftnNearVectorCount() As Int16
        On Error Resume Next
        Dim intValidVectorCounter As Int16 = 0
        For intIndex As Int16 = 0 To intNumberOfScanVectors - 1
            If trvScanVectorsCopy(intIndex).sngRange > 0 And trvScanVectorsCopy(intIndex).sngRange < sngSixSigma Then intValidVectorCounter += 1
        Next
        Return (intValidVectorCounter)
    End Function

    ''' <summary>
    ''' Scores the scan's fit to the map from the given pose. Each vector is cast from the sensor
    ''' origin (pose plus tmcScanVectorOffset), adding weight to intValidVectorCounter and squared
    ''' error to sngStdDeviation. The counter is later halved, so a close match earns 1 and other
    ''' accepted cases 0.5. The result is counter / RMS error / vector count, or 0 when 55 percent
    ''' or fewer count.
    ''' </summary>
    Public Function ftnScanToMapCorrelation(ByVal tbpEstimatedPose As typeBotPose, ByRef sngStdDeviation As Single _
    , ByRef intValidVectorCounter As Int16, ByVal boolQuickCheck As Boolean) As Single
        On Error Resume Next
        Dim sngCorrelationFactor As Single = 0
        sngStdDeviation = 0
        intValidVectorCounter = 0
        'for each vector
        'find the wall on that vector
        Dim tmcClosestWall As typeMapCoordinate
        Dim sngDistanceToClosestWall As Single
        Dim boolOutsideMaxRange As Boolean
        'find location of scan vector origin on map
        Dim tmcScanVectorOrigin As typeMapCoordinate = _
        ftnLocationFromPossibleBotPose(tbpEstimatedPose, tmcScanVectorOffset)
        Dim rvScanVector As typeRangeVector
        For intScanVector As Int16 = 0 To intNumberOfScanVectors - 1
            'Then compare with the vector
            'Compare scan to map; measure the correlation; increase intValidVectorCounter for each valid vector
            'measure closeness; use guassian distribution for sensor error about center
            If trvScanVectorsCopy(intScanVector).sngRange = 0 Then
                'process no-range vectors
                rvScanVector.sngRange = 10
                rvScanVector.sngAngle = ftnConvertTo360(trvScanVectorsCopy(intScanVector).sngAngle + tbpEstimatedPose.Orientation)
                tmcClosestWall = ftnClosestMapWallOnVector(tmcScanVectorOrigin, rvScanVector, sngDistanceToClosestWall, False)
                If Math.Abs(sngDistanceToClosestWall) < rvScanVector.sngRange Then
                    sngStdDeviation += 1
                    intValidVectorCounter += 1
                End If
            Else
                'process normal point-to-point vector
                rvScanVector.sngRange = trvScanVectorsCopy(intScanVector).sngRange
                rvScanVector.sngAngle = ftnConvertTo360(trvScanVectorsCopy(intScanVector).sngAngle + tbpEstimatedPose.Orientation)

                ' boolQuickCheck affects only this search; no-range vectors always use the full
                ' one.
                tmcClosestWall = ftnClosestMapWallOnVector(tmcScanVectorOrigin, rvScanVector, sngDistanceToClosestWall, boolQuickCheck)
                sngDistanceToClosestWall = Math.Abs(sngDistanceToClosestWall)
                ' Ranges beyond 14.75 feet (177 inches) count only if a wall lies within two
                ' sigma, at error 1; otherwise they fall to the branches below.
                boolOutsideMaxRange = (rvScanVector.sngRange > ftnInchesToMapUnits(12 * 14.75))
                If boolOutsideMaxRange And sngDistanceToClosestWall < sngTwoSigma Then
                    sngStdDeviation += 1
                    intValidVectorCounter += 1
                ElseIf sngDistanceToClosestWall > sngOneDotFiveSigma Then
                    'ignore points that are within sensor range but do not detect wall
                    'reduce confidence if wall not detected
                    'reduce confidence for ranges out of the allowable range (sonar > 14.75 feet/vector 
                    If byteNavigationMap(tmcClosestWall.X, tmcClosestWall.Y) > 0 Then
                        intValidVectorCounter += 1
                        sngStdDeviation += 1.5
                    Else
                        sngStdDeviation += 2.25 '1.5 * 1.5
                    End If

                ElseIf byteNavigationMap(tmcClosestWall.X, tmcClosestWall.Y) > 0 Then
                    intValidVectorCounter += 2
                    sngStdDeviation += ftnMinValue((sngDistanceToClosestWall / sngOneSigma) ^ 2, 1.5)
                Else
                    intValidVectorCounter += 2
                    sngStdDeviation += ftnMinValue((sngDistanceToClosestWall / sngOneSigma) ^ 2, 1.5 * 1.5)
                End If
            End If
        Next intScanVector

        ' Option Strict Off lets this Int16 take the division result, rounded back to a whole
        ' number.
        intValidVectorCounter /= 2
        ' With 320 vectors all at one sigma, the counter is 640 halved to 320, with error sum 320
        ' and RMS 1, giving 320 / 1 / 320 = 1. At half a sigma the RMS is 0.5 and the score 2, so
        ' scores can exceed 1. Fewer than 177 counted vectors gives 0.
        If intValidVectorCounter > 0.55 * intNumberOfScanVectors Then
            sngStdDeviation = Math.Sqrt(sngStdDeviation / intValidVectorCounter)
            ' The floor keeps a perfect fit from dividing by zero.
            sngStdDeviation = ftnMaxValue(sngStdDeviation, 0.001)
            sngCorrelationFactor = intValidVectorCounter / sngStdDeviation / intNumberOfScanVectors
        End If
        Return (sngCorrelationFactor)

    End Function


    ''' <summary>
    ''' Tightens uncertainty by match quality. At 0.75 or more, X is capped at 8 inches per unit of
    ''' deviation, in grid cells, and heading at 10 degrees; at 0.5 or more the same with 12
    ''' degrees. Above 0.35 the caps are 12 inches per unit and 15 degrees. The tiers only lower
    ''' values, Y is capped by the new X, and ftnMinPoseUncertainty then applies its floor. For
    ''' example, deviation 0.5 at 0.8 caps X at 4 inches.
    ''' </summary>
    Public Function ftnPoseUncertaintyFrom2DScan(ByVal tbpCurrentPose As typeBotPose, _
    ByVal sngCorrelationFactor As Single, ByVal sngStdDeviation As Single) As typeBotPose
        On Error Resume Next
        ftnPoseUncertaintyFrom2DScan = tbpCurrentPose
        If sngCorrelationFactor >= 0.75 Then
            ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X = ftnMinValue(ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X, _
            ftnInchesToMapUnits(sngStdDeviation * 8) / sngGridSize)
            ftnPoseUncertaintyFrom2DScan.LocationUncertainty.Y = ftnMinValue(ftnPoseUncertaintyFrom2DScan.LocationUncertainty.Y, ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X)
            ftnPoseUncertaintyFrom2DScan.OrientationUncertainty = ftnMinValue(ftnPoseUncertaintyFrom2DScan.OrientationUncertainty, 5 * 2)


        ElseIf sngCorrelationFactor >= 0.5 Then
            ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X = ftnMinValue(ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X, _
            ftnInchesToMapUnits(sngStdDeviation * 8) / sngGridSize)
            ftnPoseUncertaintyFrom2DScan.LocationUncertainty.Y = ftnMinValue(ftnPoseUncertaintyFrom2DScan.LocationUncertainty.Y, ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X)
            ftnPoseUncertaintyFrom2DScan.OrientationUncertainty = ftnMinValue(ftnPoseUncertaintyFrom2DScan.OrientationUncertainty, 6 * 2)

        ElseIf sngCorrelationFactor > 0.35 Then
            ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X = ftnMinValue(ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X, _
            ftnInchesToMapUnits(sngStdDeviation * 6 * 2) / sngGridSize)
            ftnPoseUncertaintyFrom2DScan.LocationUncertainty.Y = ftnMinValue(ftnPoseUncertaintyFrom2DScan.LocationUncertainty.Y, ftnPoseUncertaintyFrom2DScan.LocationUncertainty.X)
            ftnPoseUncertaintyFrom2DScan.OrientationUncertainty = ftnMinValue(ftnPoseUncertaintyFrom2DScan.OrientationUncertainty, 7.5 * 2)
        End If
        ftnPoseUncertaintyFrom2DScan = ftnMinPoseUncertainty(ftnPoseUncertaintyFrom2DScan)
    End Function

    ''' <summary>
    ''' Decides whether the scan is more than a flat wall. Zero ranges are filled from neighbours,
    ''' the first three from the next vector and the rest from the previous one, so gaps do not read
    ''' as jumps. It returns True at the first nonzero pair where the slope change, or the change
    ''' over two vectors, exceeds 2 inches.
    ''' </summary>
    Public Function ftnNonFlatWall() As Boolean
        On Error Resume Next
        Dim boolNonFlatWall As Boolean = False
        Dim sngDifferentialRange() As Single
        Dim sngRange() As Single
        Dim sngMaxDeviationFromLine As Single = ftnInchesToMapUnits(2)

        ReDim sngRange(intNumberOfScanVectors)
        ReDim sngDifferentialRange(intNumberOfScanVectors)
        For intVector As Int16 = 0 To intNumberOfScanVectors - 1
            sngRange(intVector) = trvScanVectorsCopy(intVector).sngRange
        Next
        If sngRange(2) = 0 Then sngRange(2) = sngRange(3)
        If sngRange(1) = 0 Then sngRange(1) = sngRange(2)
        If sngRange(0) = 0 Then sngRange(0) = sngRange(1)
        sngDifferentialRange(1) = sngRange(1) - sngRange(0)
        For intIndex As Int16 = 2 To intNumberOfScanVectors - 1
            If sngRange(intIndex) = 0 Then sngRange(intIndex) = sngRange(intIndex - 1)
            sngDifferentialRange(intIndex) = sngRange(intIndex) - sngRange(intIndex - 1)
            'Angle of wall may vary but differential range varies greatly (2.5 inches/vector) only if not flat
            If (Math.Abs(sngDifferentialRange(intIndex) - sngDifferentialRange(intIndex - 1)) > sngMaxDeviationFromLine Or _
            Math.Abs(sngRange(intIndex) - sngRange(intIndex - 2)) > sngMaxDeviationFromLine) And _
            sngRange(intIndex) <> 0 And sngRange(intIndex - 1) <> 0 Then
                boolNonFlatWall = True
                Return boolNonFlatWall
            End If
        Next
        ' An all-zero scan never passes the nonzero test, so it reads as flat and takes the
        ' flat-wall path.
        Return boolNonFlatWall
    End Function

End Module
