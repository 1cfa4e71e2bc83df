''' <summary>
''' Refines a robot pose from range-finder readings by testing nearby map positions against each
''' reading. ftnPoseFromRangeFinders_Top checks the enable and stop flags and calls
''' ftnPoseFromRangeFinders. That function reads the rangers, then calls subAveragePosesFromRangers.
''' subAveragePosesFromRangers writes one averaged matching location per usable ranger into
''' tmcRangerAverageLocation. Next, ftnAveragePoseOfAverages combines those locations into a pose,
''' and ftnRangerPoseUncertainty sizes its uncertainty from their spread. Because both readers use
''' the array the sub has just written, the sub must run first. intRangerSearchRadius is also
''' shared: it is reset on each ftnPoseFromRangeFinders call and bounds the grid search in
''' ftnFindAverageRangeLocation.
''' </summary>
Module modLocalizeRangers

    ''' <summary>
    ''' This is the initial search half-width of 10 inches in grid cells. Every
    ''' ftnPoseFromRangeFinders call replaces it.
    ''' </summary>
    Private intRangerSearchRadius As Short = ftnInchesToMapUnits(10) / sngGridSize
    ''' <summary>
    ''' The array is sized once, when the module initialises. Every loop starts at ranger 1, so
    ''' element 0 is never read.
    ''' </summary>
    Private tmcRangerAverageLocation(intHighestEnabledRangerNumber) As typeMapCoordinate

    Public Function ftnPoseFromRangeFinders_Top(ByVal tbpCandidatePose As typeBotPose,
                        ByVal tbpReferencePose As typeBotPose,
                        ByRef boolGoodLocalization As Boolean) As typeBotPose

        On Error Resume Next

        Dim strStatusDrivingSave As String = strStatusDriving
        ' When the guard below fails, the candidate comes back unchanged and boolGoodLocalization
        ' is left as the caller set it.
        ftnPoseFromRangeFinders_Top = tbpCandidatePose

        If Not boolSlam And
           boolRangersAreEnabled And
           Not boolStop Then

            ftnPoseFromRangeFinders_Top = ftnPoseFromRangeFinders(tbpCandidatePose,
                                                                  tbpReferencePose,
                                                                  boolGoodLocalization)
            frmDebug.WritePose("       Pose Derived From Range Finders ", ftnPoseFromRangeFinders_Top)
            subDoEventsIfMainThread()

            If boolGoodLocalization Then strStatusDrivingSave = strStatusDrivingSave & " RF"
        End If

        ' Whatever strStatusDriving the calls above leave behind is replaced by the saved text,
        ' with " RF" added on a good localization.
        strStatusDriving = strStatusDrivingSave

    End Function


    Public Function ftnPoseFromRangeFinders(ByVal tbpCandidatePose As typeBotPose,
                        ByVal tbpReferencePose As typeBotPose,
                        ByRef boolGoodLocalization As Boolean) As typeBotPose

        On Error Resume Next
        ' The half-width grows with the number of enabled rangers. Five rangers give 2 + 4 = 6
        ' inches, converted to map units and then to grid cells.
        intRangerSearchRadius = ftnInchesToMapUnits(2 + intNumberOfEnabledRangers * 0.8) / sngGridSize

        ' With no bot connected, the reference pose is returned and boolGoodLocalization is not
        ' touched.
        ftnPoseFromRangeFinders = tbpReferencePose
        If boolBotConnected Then

            frmRangeFinder.subGetRangerReadings()

            ' This call fills tmcRangerAverageLocation, which the two steps below read.
            subAveragePosesFromRangers(tbpCandidatePose, tbpReferencePose)

            ftnPoseFromRangeFinders = ftnAveragePoseOfAverages(tbpCandidatePose)

            ' The averaged pose from the line above becomes the reference that the per-ranger
            ' deviations are measured against.
            ftnPoseFromRangeFinders = ftnRangerPoseUncertainty(ftnPoseFromRangeFinders)

            ftnPoseFromRangeFinders = ftnValidatePose(ftnPoseFromRangeFinders, tbpReferencePose, boolGoodLocalization)

            If boolShowMore And Not boolSlam Then
                subDrawMapPixel(ftnPoseFromRangeFinders.Location.X, ftnPoseFromRangeFinders.Location.Y, Color.Red)
            End If

        End If

    End Function


    Public Sub subAveragePosesFromRangers(ByRef tbpCandidatePose As typeBotPose,
                        ByVal tbpReferencePose As typeBotPose)

        On Error Resume Next

        Dim shtRNum As Short

        Dim trv As typeRangeVector

        For shtRNum = 1 To intHighestEnabledRangerNumber
            ' Readings within 0.1 of sngMaxRange (in cm) are skipped. In that case the ranger
            ' keeps its previous tmcRangerAverageLocation entry, and the readers below apply the
            ' same test before using it.
            If trfRangeFinders(shtRNum).boolEnable And
               trfRangeFinders(shtRNum).sngRange < ftnCmToMapUnits(trfRangeFinders(shtRNum).sngMaxRange - 0.1) Then

                'Store the Reference Location so the Average Location can be calculated
                tmcRangerAverageLocation(shtRNum) = tbpReferencePose.Location

                'Get the vector from the ranger to the first object (the reference vector)
                trv = frmRangeFinder.ftnRangeFinderVector(shtRNum,
                                                          trfRangeFinders(shtRNum).sngRange,
                                                          trfRangeFinders(shtRNum).intOrientation)
                If boolShowMore And Not boolSlam Then subDrawVectorFromBot(trv.sngRange, trv.sngAngle, True)

                ' The search is centred on the candidate pose, not the reference pose. The
                ' reference location stored above stays in place only if the search returns
                ' nothing else.
                tmcRangerAverageLocation(shtRNum) = ftnFindAverageRangeLocation(tbpCandidatePose, trv)

                If boolShowMore And Not boolSlam Then
                    subDrawMapPixel(tmcRangerAverageLocation(shtRNum).X, tmcRangerAverageLocation(shtRNum).Y, Color.Cyan)
                End If
            End If
        Next shtRNum

    End Sub


    Public Function ftnAveragePoseOfAverages(ByVal tbpCandidatePose As typeBotPose) As typeBotPose

        On Error Resume Next
        ftnAveragePoseOfAverages = tbpCandidatePose
        ' Only Location is replaced per ranger; the candidate's orientation is kept.
        Dim tbpRangerLocation As typeBotPose = tbpCandidatePose

        Dim shtRangerNumber As Short = 0
        Dim shtPosesAveraged As Short = 0

        For shtRangerNumber = 1 To intHighestEnabledRangerNumber

            If trfRangeFinders(shtRangerNumber).boolEnable Then

                tbpRangerLocation.Location = tmcRangerAverageLocation(shtRangerNumber)

                ' When both range tests pass, the ranger's location is passed to ftnFindAvgPose
                ' twice, so readings under 16 inches are counted twice.
                If trfRangeFinders(shtRangerNumber).sngRange < ftnInchesToMapUnits(16) Then
                    ftnAveragePoseOfAverages = ftnFindAvgPose(tbpCandidatePose, tbpRangerLocation, shtPosesAveraged)

                End If

                If trfRangeFinders(shtRangerNumber).sngRange < ftnCmToMapUnits(trfRangeFinders(shtRangerNumber).sngMaxRange - 0.1) Then
                    ftnAveragePoseOfAverages = ftnFindAvgPose(tbpCandidatePose, tbpRangerLocation, shtPosesAveraged)
                End If

            End If
        Next shtRangerNumber

        subCheckForPause()

    End Function


    Public Function ftnRangerPoseUncertainty(ByVal tbpReferencePose As typeBotPose) As typeBotPose

        On Error Resume Next

        Dim sngTotalDistanceDeviationWeighted As Single = 0
        ftnRangerPoseUncertainty = tbpReferencePose
        Dim intRangerUsedCount16in As Short = 0
        Dim intRangerUsedCountMax As Short = 0
        Dim shtRangerNumber As Short

        'Weight the distance between the reference Pose and the average pose founnd by each used ranger.
        'i.e. If the pose found by one ranger is far away from the reference pose it would contribute more than
        'the average Pose located by a ranger very close to the reference pose
        For shtRangerNumber = 1 To intHighestEnabledRangerNumber

            If trfRangeFinders(shtRangerNumber).boolEnable Then
                ' Each used ranger adds the square of its distance from the reference, in inches
                ' divided by 3. Distances of 3, 3, 6 and 6 inches give 1 + 1 + 4 + 4 = 10.
                If trfRangeFinders(shtRangerNumber).sngRange < ftnCmToMapUnits(trfRangeFinders(shtRangerNumber).sngMaxRange - 0.1) Then
                    sngTotalDistanceDeviationWeighted = sngTotalDistanceDeviationWeighted +
                                                        (ftnMapUnitsToInches(ftnDistanceBetweenLocations(tmcRangerAverageLocation(shtRangerNumber),
                                                         tbpReferencePose.Location)) / (3.0F)) ^ 2

                    intRangerUsedCountMax = intRangerUsedCountMax + 1

                    If trfRangeFinders(shtRangerNumber).sngRange < ftnInchesToMapUnits(16) Then
                        intRangerUsedCount16in = intRangerUsedCount16in + 1
                    End If
                End If
            End If
        Next shtRangerNumber

        If intRangerUsedCountMax > 0 Then
            ' This is a root mean square: sqrt(10 / 4) is about 1.58. The floor on the next line
            ' keeps the result at least 1.
            sngTotalDistanceDeviationWeighted = Math.Sqrt(sngTotalDistanceDeviationWeighted / intRangerUsedCountMax)
        End If

        sngTotalDistanceDeviationWeighted = ftnMaxValue(sngTotalDistanceDeviationWeighted, 1.0F)

        ' The uncertainty is changed only when at least three rangers were used, and ftnMinValue
        ' means this step can only shrink it. sngGridSize cancels out of the expression, leaving
        ' the old X scaled by ftnInchesToMapUnits(160) / ftnInchesToMapUnits(6) times the
        ' deviation divided by (3 × rangers under 16 inches + all rangers used). Close rangers
        ' therefore tighten it three times as hard.
        If intRangerUsedCountMax > 2 Then
            ftnRangerPoseUncertainty.LocationUncertainty.X = ftnMinValue(ftnRangerPoseUncertainty.LocationUncertainty.X,
                                 ftnInchesToMapUnits(160) * sngTotalDistanceDeviationWeighted / (intRangerUsedCount16in * 3 + intRangerUsedCountMax) / sngGridSize *
                                 ftnRangerPoseUncertainty.LocationUncertainty.X / (ftnInchesToMapUnits(6) / sngGridSize))
            ' Y is copied from X, so the uncertainty is square.
            ftnRangerPoseUncertainty.LocationUncertainty.Y = ftnRangerPoseUncertainty.LocationUncertainty.X
        End If

        ftnRangerPoseUncertainty = ftnMinPoseUncertainty(ftnRangerPoseUncertainty)

    End Function


    Public Function ftnFindAverageRangeLocation(ByVal tbpReferencePose As typeBotPose,
                                                ByVal trvRangeVectorFromBotCenter As typeRangeVector) As typeMapCoordinate

        On Error Resume Next

        Dim shtMatchCount As Short = 0
        ftnFindAverageRangeLocation = tbpReferencePose.Location

        Dim tbpPossiblePose As typeBotPose = tbpReferencePose

        shtMatchCount = 0

        ' Scans a square of (2r + 1)² cells around the reference at its own orientation; a radius
        ' of 3 gives 49 positions. Each match goes to ftnFindAvgPose with the running count, and
        ' only the Location of the latest call's result is kept. With no match, the reference
        ' location is returned.
        For tbpPossiblePose.Location.Y = tbpReferencePose.Location.Y - intRangerSearchRadius To _
                                         tbpReferencePose.Location.Y + intRangerSearchRadius
            For tbpPossiblePose.Location.X = tbpReferencePose.Location.X - intRangerSearchRadius To _
                                             tbpReferencePose.Location.X + intRangerSearchRadius
                If ftnRangeVectoMatchesMap(tbpPossiblePose, trvRangeVectorFromBotCenter, True) Then

                    With ftnFindAvgPose(tbpReferencePose, tbpPossiblePose, shtMatchCount)
                        ftnFindAverageRangeLocation = .Location
                    End With

                    If boolShowMore And Not boolSlam Then
                        subDrawMapPixel(tbpPossiblePose.Location.X, tbpPossiblePose.Location.Y, Color.CornflowerBlue)
                    End If
                End If
            Next tbpPossiblePose.Location.X
        Next tbpPossiblePose.Location.Y

    End Function


    Public Function ftnRangeVectoMatchesMap(ByVal tbpPossiblePose As typeBotPose,
                                             ByVal trvRangeVector As typeRangeVector,
                                             ByVal boolCheckForWallAtEnd As Boolean) As Boolean

        On Error Resume Next

        ' The location is clamped to the map array before any cell is read.
        tbpPossiblePose.Location = ftnCheckMapArrayLimits(tbpPossiblePose.Location)

        If ftnInWall(tbpPossiblePose.Location) Then
            ftnRangeVectoMatchesMap = False
            Exit Function
        End If

        ftnRangeVectoMatchesMap = True

        Dim mclPointOnRangeVector As typeMapCoordinate 'Point along line from location of possible pose to location of range finder
        Dim mclRangeEndPoint As typeMapCoordinate 'End of range from location of possible pose 

        ' The reading's angle is relative to the bot, so the pose orientation is added before the
        ' end point is projected.
        mclRangeEndPoint = ftnLocationFromLocation(tbpPossiblePose.Location,
                                                   ftnConvertTo360(trvRangeVector.sngAngle + tbpPossiblePose.Orientation),
                                                   trvRangeVector.sngRange)

        If boolCheckForWallAtEnd Then
            ' When requested, the reading must end on an occupied cell.
            If Not boolOccupiedCell(mclRangeEndPoint.X, mclRangeEndPoint.Y) Then ftnRangeVectoMatchesMap = False
        End If

        If ftnRangeVectoMatchesMap Then
            ' The walk starts sngBotRadius out from the pose centre, so cells under the bot's own
            ' footprint are not tested.
            mclPointOnRangeVector = ftnLocationFromLocation(tbpPossiblePose.Location,
                                                            ftnConvertTo360(trvRangeVector.sngAngle +
                                                                            tbpPossiblePose.Orientation), sngBotRadius)

            'Check for other walls in postulated pose pointing towards range finder to endpoint
            While Not ftnMapLocationsEqual(mclPointOnRangeVector, mclRangeEndPoint) And
                  Not boolOccupiedCell(mclPointOnRangeVector.X, mclPointOnRangeVector.Y) And Not boolStop And Not boolShutDown

                mclPointOnRangeVector = ftnNextPointOnLine(mclPointOnRangeVector, mclRangeEndPoint)

            End While

            ' An occupied cell found before the end point means the beam would have stopped short,
            ' so the pose is rejected. If boolStop or boolShutDown ends the walk on a free cell,
            ' the pose still counts as matching.
            If Not ftnMapLocationsEqual(mclPointOnRangeVector, mclRangeEndPoint) And
               boolOccupiedCell(mclPointOnRangeVector.X, mclPointOnRangeVector.Y) Then
                ftnRangeVectoMatchesMap = False
            End If
        End If

    End Function


End Module
