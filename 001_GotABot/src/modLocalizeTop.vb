''' <summary>
''' Combines several localization sources into one pose for the current reference pose.
''' ftnLocalize_Top tries the 2D scan first. It uses visual landmarks only when recognition is
''' enabled and the scan failed or is too uncertain. It then lets the range finders refine whatever
''' pose resulted. While it runs, boolLocalizationInProgress is set and the voice-command timer is
''' off, and boolSettingsChanged is put back to its value on entry. ftnFindPoseOverlap intersects
''' two poses' uncertainty boxes, and ftnAccelerometerCheck returns its input unchanged.
''' </summary>
Module modLocalizeTop

    Private boolTemp As Boolean

    Public Function ftnLocalize_Top(ByVal tbpReferencePose As typeBotPose) As typeBotPose

        On Error Resume Next

        'Hint: The Pose being passed into this function is the most recently reported Pose: Both extremes
        'and center of the triangle when moving or turning,
        'or, just the most recent Pose (possibly the best of several) when not moving

        boolLocalizationInProgress = True

        ' On Error Resume Next keeps execution going to the end, so the timer and the progress
        ' flag are always restored.
        GotABotClass.timerGetVoiceCommand.Enabled = False

        ' Any change to boolSettingsChanged made during localization is undone at the end.
        Dim boolSettingsChangedAsFound As Boolean = boolSettingsChanged
        tbpReferencePose.Orientation = ftnConvertTo360(tbpReferencePose.Orientation)

        Dim boolGoodLocalization2DScan As Boolean = False
        Dim boolGoodLocalizationVisualLMs As Boolean = False
        Dim boolGoodLocalizationRangeFinders As Boolean = False

        Dim tbpPoseFromL2DS As typeBotPose
        Dim tbpPoseFromVisualLMs As typeBotPose
        Dim tbpPoseFromRangeFinders As typeBotPose
        Dim shtNumberOfReadings As Short = 0
        Dim tbpNewestReliablePose As typeBotPose

        Dim sngCorrelationFactor As Single = 0
        Dim boolPoseGood As Boolean

        ' The range-finder step may append " RF" to this status text.
        strStatusDriving = intDrivingSequenceNumber & ":  Localize = "

        ' If no source is good, the normalised reference pose is the result.
        ftnLocalize_Top = tbpReferencePose

        'L2DS operates on the capture-history at present tbpReferencePose
        tbpPoseFromL2DS = ftnLocalizeFrom2DScan_Top(ftnLocalize_Top,
                                                     tbpReferencePose,
                                                     boolBotIsMoving,
                                                     boolGoodLocalization2DScan,
                                                     sngCorrelationFactor,
                                                     tbpNewestReliablePose)

        ' The visual step runs only when the scan's ftnPoseUncertaintyFactor exceeds 442 or the
        ' scan was not good.
        If ftnVisualRecognizerEnabled() And (Not boolGoodLocalization2DScan Or ftnPoseUncertaintyFactor(tbpPoseFromL2DS) > 442) Then
            subStartImageRecognition()
            tbpPoseFromVisualLMs = ftnLocalizeUsingVisualLMsTop(ftnLocalize_Top, tbpReferencePose, boolGoodLocalizationVisualLMs)
        End If

        If boolGoodLocalization2DScan And boolGoodLocalizationVisualLMs Then
            ' With both sources good, the current result is averaged with the visual pose. A
            ' second call with count 1 is made only when the visual pose is less uncertain than
            ' the scan pose.
            ftnLocalize_Top = ftnFindAvgPose(ftnLocalize_Top, tbpPoseFromVisualLMs, 0)
            If ftnPoseUncertaintyFactor(tbpPoseFromVisualLMs) < ftnPoseUncertaintyFactor(tbpPoseFromL2DS) Then
                ftnLocalize_Top = ftnFindAvgPose(ftnLocalize_Top, tbpPoseFromVisualLMs, 1)
            End If
        ElseIf boolGoodLocalization2DScan Then
            ftnLocalize_Top = tbpPoseFromL2DS

        ElseIf boolGoodLocalizationVisualLMs Then
            ftnLocalize_Top = tbpPoseFromVisualLMs

        End If

        ' The range finders search around the fused pose but are validated against the original
        ' reference.
        tbpPoseFromRangeFinders = ftnPoseFromRangeFinders_Top(ftnLocalize_Top,
                                                                tbpReferencePose,
                                                                boolGoodLocalizationRangeFinders)

        If boolGoodLocalizationRangeFinders Then
            ' A good range-finder pose replaces every earlier result.
            ftnLocalize_Top = tbpPoseFromRangeFinders
        End If

        frmDebug.WritePose("       Pose Derived From All Data      ", ftnLocalize_Top)

        boolSettingsChanged = boolSettingsChangedAsFound
        GotABotClass.subRedraw(ftnLocalize_Top)

        GotABotClass.timerGetVoiceCommand.Enabled = True
        boolLocalizationInProgress = False

    End Function


    Public Function ftnAccelerometerCheck(ByVal tbpReferencePose As typeBotPose) As typeBotPose


        ftnAccelerometerCheck = tbpReferencePose

    End Function


    Public Function ftnFindPoseOverlap(ByVal tbpNewPoseReading As typeBotPose,
                              ByVal tbpReferencePose As typeBotPose) As typeBotPose

        'Set location and uncertainty to the overlapping area between the reference (current) Pose and the new reading

        ftnFindPoseOverlap = tbpNewPoseReading

        Dim shtHighestX As Integer
        Dim shtHighestY As Integer
        Dim shtLowestX As Integer
        Dim shtLowestY As Integer

        'Find Lowest highest X & Y
        If Not tbpNewPoseReading.Location.X + tbpNewPoseReading.LocationUncertainty.X >
               tbpReferencePose.Location.X + tbpReferencePose.LocationUncertainty.X Then
            shtHighestX = tbpNewPoseReading.Location.X + tbpNewPoseReading.LocationUncertainty.X
        Else
            shtHighestX = tbpReferencePose.Location.X + tbpReferencePose.LocationUncertainty.X
        End If

        If Not tbpNewPoseReading.Location.Y + tbpNewPoseReading.LocationUncertainty.Y >
               tbpReferencePose.Location.Y + tbpReferencePose.LocationUncertainty.Y Then
            shtHighestY = tbpNewPoseReading.Location.Y + tbpNewPoseReading.LocationUncertainty.Y
        Else
            shtHighestY = tbpReferencePose.Location.Y + tbpReferencePose.LocationUncertainty.Y
        End If

        'Find Highest lowest X & Y
        If Not tbpNewPoseReading.Location.X - tbpNewPoseReading.LocationUncertainty.X <
               tbpReferencePose.Location.X - tbpReferencePose.LocationUncertainty.X Then
            shtLowestX = tbpNewPoseReading.Location.X - tbpNewPoseReading.LocationUncertainty.X
        Else
            shtLowestX = tbpReferencePose.Location.X - tbpReferencePose.LocationUncertainty.X
        End If

        If Not tbpNewPoseReading.Location.Y - tbpNewPoseReading.LocationUncertainty.Y <
               tbpReferencePose.Location.Y - tbpReferencePose.LocationUncertainty.Y Then
            shtLowestY = tbpNewPoseReading.Location.Y - tbpNewPoseReading.LocationUncertainty.Y
        Else
            shtLowestY = tbpReferencePose.Location.Y - tbpReferencePose.LocationUncertainty.Y
        End If

        ' This takes the lower of the two upper edges and the higher of the two lower edges. New X
        ' 10±4 (6..14) and reference 13±5 (8..18) give 14 and 8, so the uncertainty is 3 and the
        ' centre 11. Boxes that do not overlap give a negative span before ftnMinPoseUncertainty
        ' is applied.
        ftnFindPoseOverlap.LocationUncertainty.X = (shtHighestX - shtLowestX) / 2
        ftnFindPoseOverlap.Location.X = shtHighestX - ftnFindPoseOverlap.LocationUncertainty.X

        ftnFindPoseOverlap.LocationUncertainty.Y = (shtHighestY - shtLowestY) / 2
        ftnFindPoseOverlap.Location.Y = shtHighestY - ftnFindPoseOverlap.LocationUncertainty.Y

        ftnFindPoseOverlap = ftnMinPoseUncertainty(ftnFindPoseOverlap)

    End Function

End Module
