''' <summary>
''' Recovers the pose when its uncertainty grows too large. ftnLostRecoveryTop retries
''' ftnLostRecovery with search boxes of 30, 60 and 120 inches, pausing between attempts. Each
''' attempt widens the pose uncertainty and tries to get unstuck. It then turns through a full
''' circle one camera field of view at a time, localizing and refining after each turn until
''' ftnIAmLost clears. ftnRefineLocalization repeats ftnLocalize_Top while orientation uncertainty
''' is in mid-range bands, and every loop honors boolStop and boolShutDown.
''' </summary>
Module modLocalizeLost
    Function ftnLostRecoveryTop(ByVal tbpEstimatedPose As typeBotPose) As typeBotPose
        ' On Error Resume Next
        Dim tbpRecoveredPose As typeBotPose
        tbpRecoveredPose = tbpEstimatedPose
        ' A pose that is not lost, or a stop or shutdown request, returns the estimate unchanged.
        If ftnIAmLost(tbpEstimatedPose) And Not boolStop And Not boolShutDown Then
            ' Inches are converted to grid cells; the Integer parameter rounds the value.
            tbpRecoveredPose = ftnLostRecovery(tbpRecoveredPose, ftnInchesToMapUnits(30) / sngGridSize)
            If ftnIAmLost(tbpRecoveredPose) And Not boolStop And Not boolShutDown Then
                Call subWait(1500)
                tbpRecoveredPose = ftnLostRecovery(tbpRecoveredPose, ftnInchesToMapUnits(60) / sngGridSize)
            End If
            If ftnIAmLost(tbpRecoveredPose) And Not boolStop And Not boolShutDown Then
                Call subWait(1500)
                tbpRecoveredPose = ftnLostRecovery(tbpRecoveredPose, ftnInchesToMapUnits(120) / sngGridSize)
            End If
            ' This final check runs even after a stop, so an interrupted recovery still reports
            ' being lost.
            If ftnIAmLost(tbpRecoveredPose) Then
                frmDebug.subWriteLogs(Drawing.Color.Red, CStr(intDrivingSequenceNumber) & " : HELP!  I'm lost - ")
                strStatusDriving = CStr(intDrivingSequenceNumber) & " : HELP!  I'm lost -"
                GotABotClass.subUpdateAllText(tbpRecoveredPose)
            Else
                ftnSendCommand("play phrase 'Ok. I know where I am.'")
            End If
        End If
        Return tbpRecoveredPose
    End Function
    Function ftnIAmLost(ByVal tbpEstimatedPose As typeBotPose) As Boolean
        ' On Error Resume Next
        Dim blnLost As Boolean = False
        ' With SLAM on, the pose is never treated as lost.
        If Not boolSlam Then
            ' The pose is lost if any one of three holds: uncertainty factor over 1200,
            ' orientation uncertainty over 40 degrees, or X plus Y location uncertainty over 40
            ' once converted to inches and scaled by grid size.
            If ftnPoseUncertaintyFactor(tbpEstimatedPose) > 1200 Or tbpEstimatedPose.OrientationUncertainty > 40 Or _
                ftnMapUnitsToInches(tbpEstimatedPose.LocationUncertainty.X + tbpEstimatedPose.LocationUncertainty.Y) * sngGridSize > 40 Then
                blnLost = True
            Else
                blnLost = False
            End If
        End If
        Return blnLost
    End Function
    Private Function ftnLostRecovery(ByVal tbpEstimatedPose As typeBotPose, ByVal intPositionUncertainty As Integer) As typeBotPose
        ' On Error Resume Next
        Dim tbpRecoveredPose As typeBotPose
        Dim intSavedScanIndex As Integer
        Dim blnCollisionDetectionSave As Boolean
        ' Collision detection is off during the scan and restored from this saved value on return;
        ' boolPoseConfirmedAfterCollision stays True.
        blnCollisionDetectionSave = boolCollisionDetectionEnable
        ' The number of turns needed to cover 360 degrees, for example 6 for a 60 degree field of
        ' view.
        Dim intNumberOfScans As Integer = CInt(360 / sngCameraFOV)
        Dim intScanIndex As Integer
        Dim tbpLostPose As typeBotPose
        tbpLostPose = tbpEstimatedPose
        tbpRecoveredPose = tbpEstimatedPose
        boolCollisionDetectionEnable = False
        boolPoseConfirmedAfterCollision = True
        Call ftnSendCommand("play phrase 'i am lost'")
        frmDebug.subWriteLogs(Color.Red, "@@@@@@@@@@@@@@@@ I'm lost, Attempting recovery........@@@@@@@@@@@@@@@@@@ ")
        tbpRecoveredPose.LocationUncertainty.X = intPositionUncertainty
        tbpRecoveredPose.LocationUncertainty.Y = intPositionUncertainty
        tbpRecoveredPose.OrientationUncertainty = 140
        ' Try to get unstuck in case we are surrounded on three sides.
        tbpRecoveredPose = ftnGetUnStuck(tbpRecoveredPose, "Fwd")
        tbpRecoveredPose = ftnLocalize_Top(tbpRecoveredPose)
        tbpRecoveredPose = ftnRefineLocalization(tbpRecoveredPose)
        intScanIndex = 0
        ' Stops once the pose is no longer lost, after one full circle of turns, or on stop or
        ' shutdown.
        Do While ftnIAmLost(tbpRecoveredPose) And intScanIndex < intNumberOfScans And Not boolStop And Not boolShutDown
            Call subDoEventsIfMainThread()
            frmDebug.subWritePoseIfVerbose(" ftnLostRecovery:  Starting Bot Pose ", tbpRecoveredPose)
            GotABotClass.subRedraw(tbpRecoveredPose)
            ' Each pass restarts from the lost location, advances the heading by one field of view
            ' per scan, and reapplies the wide uncertainty. This keeps an earlier localization
            ' from narrowing the next search.
            tbpRecoveredPose.Location = tbpLostPose.Location
            tbpRecoveredPose.Orientation = ftnConvertTo360(tbpLostPose.Orientation + intScanIndex * sngCameraFOV)
            tbpRecoveredPose.LocationUncertainty.X = intPositionUncertainty
            tbpRecoveredPose.LocationUncertainty.Y = intPositionUncertainty
            tbpRecoveredPose.OrientationUncertainty = 140
            tbpRecoveredPose = ftnBotTurn(tbpRecoveredPose, sngCameraFOV, False)
            If ftnAmIStuck(tbpRecoveredPose, "Turn", sngCameraFOV, tbpLostPose) Then
                tbpRecoveredPose = ftnGetUnStuck(tbpRecoveredPose, "Turn")
            End If
            If ftnCheckForCollision() Then
                tbpRecoveredPose = ftnCollisionRecovery(tbpRecoveredPose)
            End If
            frmDebug.subWritePoseIfVerbose(" ftnLostRecovery:  Bot Pose after turn ", tbpRecoveredPose)
            frmDebug.subWriteLogs(Color.Red, "@@@@@@@@@@@@@@@@@@@@@@@ Localizing...")
            GotABotClass.subRedraw(tbpRecoveredPose)

            ' Localize and refine the estimate of the bot pose
            tbpRecoveredPose = ftnLocalize_Top(tbpRecoveredPose)
            tbpRecoveredPose = ftnRefineLocalization(tbpRecoveredPose)
            frmDebug.subWritePoseIfVerbose(" ftnLostRecovery:  Bot Pose after Localization", tbpRecoveredPose)
            GotABotClass.Refresh()
            intScanIndex += 1
        Loop
        boolCollisionDetectionEnable = blnCollisionDetectionSave
        Return tbpRecoveredPose
    End Function
    Function ftnRefineLocalization(ByVal tbpEstimatedPose As typeBotPose) As typeBotPose
        ' On Error Resume Next
        Dim intRefinement As Integer
        Dim tbpRefinedPose As typeBotPose
        tbpRefinedPose = tbpEstimatedPose
        ' Refinement runs only when the Kinect client is not connected.
        If Not classGotAKinectClient.Connected And Not boolStop And Not boolShutDown Then
            ' Get a better estimate of the current position and orientation by repeating the localization process
            If tbpEstimatedPose.OrientationUncertainty > 35 And tbpEstimatedPose.OrientationUncertainty < 90 Then
                Call subDoEventsIfMainThread()
                tbpRefinedPose = ftnLocalize_Top(tbpRefinedPose)
                frmDebug.subWritePoseIfVerbose(" ftnLostRecovery - Refinement 1:  Bot Pose after Localization", tbpRefinedPose)
                GotABotClass.subRedraw(tbpRefinedPose)
            End If
            For intRefinement = 1 To 3
                ' Up to three more passes while uncertainty stays strictly between 20 and 55; at
                ' 20 or below the rest are skipped. Example: 50 qualifies, and if that pass leaves
                ' 30, so does the next.
                If tbpRefinedPose.OrientationUncertainty > 20 And tbpRefinedPose.OrientationUncertainty < 55 And Not boolStop And Not boolShutDown Then
                    Call subDoEventsIfMainThread()
                    tbpRefinedPose = ftnLocalize_Top(tbpRefinedPose)
                    frmDebug.subWritePoseIfVerbose(" ftnLostRecovery - Refinement :  Bot Pose after Localization", tbpRefinedPose)
                    GotABotClass.subRedraw(tbpRefinedPose)
                End If
            Next intRefinement
        End If
        Return tbpRefinedPose
    End Function
End Module
