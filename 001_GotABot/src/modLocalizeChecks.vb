''' <summary>
''' Geometric and map tests that localization uses to accept or reject candidate positions and
''' poses. A location is clamped to the map array, then tested against three things: a reference
''' pose's rectangular uncertainty box, the navigation map's wall and buffer costs, and a landmark's
''' valid-region rectangle. ftnValidatePose chains these tests with an orientation tolerance check.
''' Several functions read the global tbpBotPose rather than a parameter, so they use the bot's pose
''' at the time of the call. ftnOrientationCheck compares a localized pose with the compass and with
''' the expected post-move heading, and can rerun ftnLocalize_Top.
''' </summary>
Module modLocalizeChecks
    Function ftnLocationValidForLM(ByVal tmcPossibleLocation As typeMapCoordinate, ByVal LandMark As typeLandMark, ByVal tbpReferencePose As typeBotPose) As Boolean
        ' On Error Resume Next
        Dim blnResult As Boolean
        ' The clamped coordinate, not the caller's original, is what gets tested and drawn, so a
        ' point off the map is judged at the nearest edge cell.
        tmcPossibleLocation = ftnCheckMapArrayLimits(tmcPossibleLocation)
        ' VB And does not short-circuit, so all three tests always run. A candidate must be inside
        ' the reference uncertainty box, outside wall and buffer cells, and inside the landmark's
        ' valid rectangle.
        If ftnLocationWithinPose(tmcPossibleLocation, tbpReferencePose) And Not ftnInWall(tmcPossibleLocation) And ftnLocationWithinLMValidRegion(tmcPossibleLocation, LandMark) Then
            blnResult = True
            ' Lime marks an accepted candidate. Drawing is skipped while the bot moves unless
            ' verbose logging is on.
            If Not boolBotIsMoving Or boolVerboseLogFile Then subDrawSmallLimeCircle(tmcPossibleLocation)
            Return blnResult
        End If
        blnResult = False
        If Not boolBotIsMoving Or boolVerboseLogFile Then subDrawSmallRedCircle(tmcPossibleLocation)
        Return blnResult
    End Function
    ''' <summary>
    ''' Uses the same acceptance rule as ftnLocationValidForLM, except that any occupied cell
    ''' disqualifies the point instead of the wall-cost band, and nothing is drawn.
    ''' </summary>
    Function ftnLocationOKForLM(ByVal tmcPossibleLocation As typeMapCoordinate, ByVal tlmLandMark As typeLandMark, ByVal tbpReferencePose As typeBotPose) As Boolean
        ' On Error Resume Next
        tmcPossibleLocation = ftnCheckMapArrayLimits(tmcPossibleLocation)
        If ftnLocationWithinPose(tmcPossibleLocation, tbpReferencePose) And _
            Not boolOccupiedCell(tmcPossibleLocation.X, tmcPossibleLocation.Y) And _
            ftnLocationWithinLMValidRegion(tmcPossibleLocation, tlmLandMark) _
            Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the candidate when it passes every test, otherwise the reference pose;
    ''' boolValidLocation reports which happened. The tests stop at the first failure.
    ''' </summary>
    Function ftnValidatePose(ByVal tbpCandidatePose As typeBotPose, ByVal tbpReferencePose As typeBotPose, ByRef boolValidLocation As Boolean) As typeBotPose
        ' On Error Resume Next
        If Not ftnMapLocationsEqual(ftnCheckMapArrayLimits(tbpCandidatePose.Location), tbpCandidatePose.Location) Then
            boolValidLocation = False
            Return tbpReferencePose
        ElseIf ftnInWall(tbpCandidatePose.Location) Then
            boolValidLocation = False
            Return tbpReferencePose
        ElseIf Not ftnLocationWithinPose(tbpCandidatePose.Location, tbpReferencePose) Then
            boolValidLocation = False
            Return tbpReferencePose
        ElseIf Not ftnAnglesWithinUncertainty(tbpCandidatePose.Orientation, tbpReferencePose.Orientation, tbpReferencePose.OrientationUncertainty) Then
            boolValidLocation = False
            Return tbpReferencePose
        End If
        boolValidLocation = True
        Return tbpCandidatePose
    End Function

    ''' <summary>
    ''' Tests whether the global bot pose's uncertainty box overlaps the landmark rectangle, so
    ''' touching counts. Example: X 50 with uncertainty 5 spans 45 to 55, and a region at X 54 with
    ''' width 10 spans 54 to 64. Since 55 &gt;= 54 and 45 &lt;= 64, the X axis passes.
    ''' </summary>
    Function ftnBotWithinLMValidRegion(ByVal LandMark As typeLandMark) As Boolean
        ' On Error Resume Next
        If tbpBotPose.Location.X + tbpBotPose.LocationUncertainty.X >= LandMark.LandMarkValidRegion.X And _
            tbpBotPose.Location.X - tbpBotPose.LocationUncertainty.X <= LandMark.LandMarkValidRegion.X + LandMark.LandMarkValidRegion.Width And _
            tbpBotPose.Location.Y + tbpBotPose.LocationUncertainty.Y >= LandMark.LandMarkValidRegion.Y And _
            tbpBotPose.Location.Y - tbpBotPose.LocationUncertainty.Y <= LandMark.LandMarkValidRegion.Y + LandMark.LandMarkValidRegion.Height Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Inclusive box test on each axis. Example: a reference X of 100 with uncertainty 10 accepts X
    ''' 90 through 110 and rejects 111.
    ''' </summary>
    Function ftnLocationWithinPose(ByVal tmcPossibleLocation As typeMapCoordinate, ByVal tbpReferencePose As typeBotPose) As Boolean
        ' On Error Resume Next
        If Math.Abs(tmcPossibleLocation.X - tbpReferencePose.Location.X) <= tbpReferencePose.LocationUncertainty.X And _
            Math.Abs(tmcPossibleLocation.Y - tbpReferencePose.Location.Y) <= tbpReferencePose.LocationUncertainty.Y Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' The far edges X+Width and Y+Height count as inside.
    ''' </summary>
    Function ftnLocationWithinLMValidRegion(ByVal tmcPossibleLocation As typeMapCoordinate, ByVal LandMark As typeLandMark) As Boolean
        ' On Error Resume Next
        If tmcPossibleLocation.X >= LandMark.LandMarkValidRegion.X And _
            tmcPossibleLocation.X <= LandMark.LandMarkValidRegion.X + LandMark.LandMarkValidRegion.Width And _
            tmcPossibleLocation.Y >= LandMark.LandMarkValidRegion.Y And _
            tmcPossibleLocation.Y <= LandMark.LandMarkValidRegion.Y + LandMark.LandMarkValidRegion.Height Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same overlap rule as ftnBotWithinLMValidRegion, applied to the given pose instead of the
    ''' global bot pose.
    ''' </summary>
    Function ftnPoseWithinLMValidRegion(ByVal tbpPossiblePose As typeBotPose, ByVal LandMark As typeLandMark) As Boolean
        ' On Error Resume Next
        If tbpPossiblePose.Location.X + tbpPossiblePose.LocationUncertainty.X >= LandMark.LandMarkValidRegion.X And _
            tbpPossiblePose.Location.X - tbpPossiblePose.LocationUncertainty.X <= LandMark.LandMarkValidRegion.X + LandMark.LandMarkValidRegion.Width And _
            tbpPossiblePose.Location.Y + tbpPossiblePose.LocationUncertainty.Y >= LandMark.LandMarkValidRegion.Y And _
            tbpPossiblePose.Location.Y - tbpPossiblePose.LocationUncertainty.Y <= LandMark.LandMarkValidRegion.Y + LandMark.LandMarkValidRegion.Height Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Compares two bearings, both normalized to 0-360. The predicted one runs from the bot to the
    ''' landmark on the map. The measured one is bot heading plus the sensed relative angle. They
    ''' must agree within the bot's current orientation uncertainty.
    ''' </summary>
    Function ftnBotToLMAngleCheck(ByVal LandMarkDetails As typeLandMark, ByVal sngBottoLMRelativeAngle As Single) As Boolean
        ' On Error Resume Next
        Dim sngBottoLMAngle As Single
        Dim blnResult As Boolean
        sngBottoLMAngle = ftnConvertTo360(ftnBotToLMAngle(LandMarkDetails))
        Dim sngActualangle As Single = ftnConvertTo360(tbpBotPose.Orientation + sngBottoLMRelativeAngle)
        blnResult = ftnAnglesWithinUncertainty(sngBottoLMAngle, sngActualangle, tbpBotPose.OrientationUncertainty)
        If Not blnResult And boolVerboseLogFile Then
            frmDebug.subWriteLogs(Color.Violet, "    Angle to LM is wrong: ")
            frmDebug.subWriteLogs(Color.Violet, "          Measured Angle: " & CStr(sngActualangle) & " degrees ")
            frmDebug.subWriteLogs(Color.Violet, "          Expected angle: " & CStr(sngBottoLMAngle) & " +/- " & CStr(tbpBotPose.OrientationUncertainty) & " degrees")
        End If
        Return blnResult
    End Function
    ''' <summary>
    ''' Rechecks only when the compass is usable, meaning its uncertainty is under 180. Localization
    ''' then reruns from the compass heading if the compass disagrees, or if the heading strays from
    ''' sngExpectedOrientationAfterMove by more than the pose's own uncertainty.
    ''' </summary>
    Function ftnOrientationCheck(ByVal tbpLocalizedPose As typeBotPose, ByVal tbpEstimatedPose As typeBotPose) As typeBotPose
        ' On Error Resume Next
        Dim tbpRecalibratedPose As typeBotPose
        tbpRecalibratedPose = tbpLocalizedPose
        If intCompassUncertainty < 180 Then
            ' The expected-heading branch runs only when the compass agrees.
            If Math.Abs(ftnAngleDifference(tbpLocalizedPose.Orientation, intCompassOrientation)) > intCompassUncertainty Then
                frmDebug.subWriteLogs(Color.Green, CStr(Now) & " Compass does not agree with Pose.  Rechecking")
                tbpEstimatedPose.Orientation = intCompassOrientation
                tbpEstimatedPose.OrientationUncertainty = intCompassUncertainty
                tbpRecalibratedPose = ftnLocalize_Top(tbpEstimatedPose)
                ' Keeps whichever pose has the lower uncertainty factor; on a tie the recalibrated
                ' pose wins.
                If ftnPoseUncertaintyFactor(tbpLocalizedPose) < ftnPoseUncertaintyFactor(tbpRecalibratedPose) Then tbpRecalibratedPose = tbpLocalizedPose
                frmDebug.WritePose("       Pose Derived From Compass :", tbpRecalibratedPose)
                Call subDoEventsIfMainThread()
            ElseIf Math.Abs(ftnAngleDifference(tbpLocalizedPose.Orientation, sngExpectedOrientationAfterMove)) > tbpLocalizedPose.OrientationUncertainty Then
                frmDebug.subWriteLogs(Color.Green, CStr(Now) & " Orientation does not match expected.  Rechecking")
                tbpEstimatedPose.Orientation = intCompassOrientation
                tbpEstimatedPose.OrientationUncertainty = intCompassUncertainty
                tbpRecalibratedPose = ftnLocalize_Top(tbpEstimatedPose)
                If ftnPoseUncertaintyFactor(tbpLocalizedPose) < ftnPoseUncertaintyFactor(tbpRecalibratedPose) Then tbpRecalibratedPose = tbpLocalizedPose
                frmDebug.WritePose("       Pose Derived From Compass :", tbpRecalibratedPose)
                Call subDoEventsIfMainThread()
            End If
        End If
        Return tbpRecalibratedPose
    End Function
    Public Function ftnBotToLMAngle(ByVal tlmLandMarkDetails As typeLandMark) As Single
        ftnBotToLMAngle = ftnP1ToP2Angle(tbpBotPose.Location, tlmLandMarkDetails.LandMarkLocation)
    End Function
    ''' <summary>
    ''' Indexes the map without clamping, so callers must pass in-range coordinates.
    ''' </summary>
    Function ftnInWall(ByVal tmcPossibleLocation As typeMapCoordinate) As Boolean
        ' On Error Resume Next
        Dim bytGridValue As Byte
        bytGridValue = byteNavigationMap(tmcPossibleLocation.X, tmcPossibleLocation.Y)
        ' And binds tighter than Or, so a cell counts as wall when its cost is inside the no-go
        ' buffer band or equals 255.
        If bytGridValue >= byteNoGoNearWallSpaceThreshold And _
            bytGridValue <= constMaxBufferSpaceCost Or _
            bytGridValue = 255 _
            Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Probes five points at the bot radius plus 3.5 inches from the current bot pose: straight
    ''' ahead, and at 60 and 90 degrees to each side. Any occupied probe means a near-wall front,
    ''' and every probe runs even after a hit.
    ''' </summary>
    Function ftnNearWallFront(ByVal tmcPossibleLocation As typeMapCoordinate) As Boolean
        ' On Error Resume Next
        Dim blnDetectCollision As Boolean = False
        Dim sngSideDetectDistance As Single = sngBotRadius + ftnInchesToMapUnits(3.5)
        Dim tmcCheckLocation As typeMapCoordinate
        tmcCheckLocation = ftnLocationFromBot(0, sngSideDetectDistance)
        If boolOccupiedCell(tmcCheckLocation.X, tmcCheckLocation.Y) Then blnDetectCollision = True
        tmcCheckLocation = ftnLocationFromBot(60, sngSideDetectDistance)
        If boolOccupiedCell(tmcCheckLocation.X, tmcCheckLocation.Y) Then blnDetectCollision = True
        tmcCheckLocation = ftnLocationFromBot(90, sngSideDetectDistance)
        If boolOccupiedCell(tmcCheckLocation.X, tmcCheckLocation.Y) Then blnDetectCollision = True
        tmcCheckLocation = ftnLocationFromBot(-60, sngSideDetectDistance)
        If boolOccupiedCell(tmcCheckLocation.X, tmcCheckLocation.Y) Then blnDetectCollision = True
        tmcCheckLocation = ftnLocationFromBot(-90, sngSideDetectDistance)
        If boolOccupiedCell(tmcCheckLocation.X, tmcCheckLocation.Y) Then blnDetectCollision = True
        If boolVerboseLogFile And blnDetectCollision Then frmDebug.subWriteLogs(Color.Purple, " %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%  Bot Front Near Wall %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%")
        Return blnDetectCollision
    End Function
End Module
