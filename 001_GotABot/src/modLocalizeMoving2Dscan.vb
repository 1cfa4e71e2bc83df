Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Threading
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports System.Drawing

''' <summary>
''' Holds the scan-based localizer that runs while the Bot drives forward or turns. Its counters
''' live at module level.
''' </summary>
Public Module modLocalizeMoving2Dscan

    Private intLocalizationsWhileMoving As Int16 = 0
    ''' <summary>
    ''' Incremented for each scan correction that is accepted, and reset to zero each time the Bot
    ''' is found stopped.
    ''' </summary>
    Private intValidLocalizationsWhileMoving As Int16 = 0

    ''' <summary>
    ''' Create one instance and run its top procedure on its own thread, because the procedure loops
    ''' until shutdown.
    ''' </summary>
    Public Class classLocalizeMoving2Dscan


        ''******************************************************************************
        ''*  Name: subLocalizeWhileMoving2Dscan_Top
        ''* 
        ''*  Description:
        ''*  This procedure runs in a continuous loop updating the Bot's "best guess" location
        ''*  using 2D scans built from the data received from the Kinect.
        ''*  
        ''******************************************************************************

        Public Sub subLocalizeWhileMoving2Dscan_Top()

            ' A runtime error moves on to the next statement, so the loop survives a failed scan.
            ' A failed assignment keeps the value from the previous pass.
            On Error Resume Next

            Dim boolPoseIsValid As Boolean = False
            ' This local hides the module-level counter of the same name, so the counting, logging
            ' and reset below all act on this local.
            Dim intLocalizationsWhileMoving As Int16 = 0

            Dim sngCorrelationFactorBest As Single
            ' Computed once, before the loop starts. At a velocity of 50 the radius is 5 inches;
            ' at 100 it is 10 inches. Later velocity changes do not alter it.
            Dim sngScanRadius As Single = ftnInchesToMapUnits(5) * sngBotLinearVelocity / 50

            Dim tbpDRPose As typeBotPose
            Dim tbpVerifyPose As typeBotPose
            Dim tbp2dScanPose As typeBotPose
            Dim tmcEndOfMoveCoordinate As typeMapCoordinate
            Dim sngEndOfTurnOrientation As Single
            Dim strDebugMessage As String = ""

            ' boolShutDown is the only way out. Each branch below sleeps, so the loop never spins
            ' without a pause.
            Do Until boolShutDown

                If classGotAKinectClient.Connected = True Then
                    If boolBotIsMoving = True And boolEnableLocalizationWhileMoving = True _
                        And boolStop = False And boolPause = False And boolShutDown = False Then

                        'This is the loop that LocalizeWhileMoving ordinarily spends most of its time in.
                        Do While boolScanVectorsAreFresh = False And boolBotIsMoving _
                                And boolStop = False And boolShutDown = False

                            ' Polls every 25 ms for a fresh scan and keeps the UI message queue
                            ' serviced meanwhile.
                            Application.DoEvents()
                            Thread.Sleep(25)
                            tbpDRPose = ftnLocalizeUsingDeadReckoning(tbpBotPose, 0)  'Get DR pose without uncertainties being adjusted.
                        Loop


                        'Exit this loop if the Bot has stopped moving or if the user pressed the Stop button.
                        'If a new scan has been detected, localize with it.
                        If boolBotIsMoving = True And boolStop = False And boolShutDown = False _
                            And boolCollisionPredicted = False And boolCollisionDetected = False Then

                            'This pose includes the Dead Reckoning of the Bot's location and orientation
                            'since the start of the move.
                            tbpDRPose = ftnLocalizeUsingDeadReckoning(tbpBotPose, 0)  'Get DR pose without uncertainties being adjusted.

                            ' Cleared so the correction below needs a correlation produced on this
                            ' pass.
                            sngCorrelationFactorBest = 0

                            If boolBotIsMoving = True Then

                                If strTypeOfMove = "Fwd" Then

                                    tmcEndOfMoveCoordinate = ftnLocationFromLocation(tbpStartingPose.Location, tbpDRPose.Orientation, sngMoveDistanceOrAngle)
                                    ' A scan localization runs only after the DR location is more
                                    ' than sngScanRadius from this projected point.
                                    If ftnDistanceBetweenLocations(tmcEndOfMoveCoordinate, tbpDRPose.Location) > sngScanRadius Then

                                        'The Bot has moved far enough for a scan-localization to be performed.

                                        tbpDRPose.LocationUncertainty.X += ftnInchesToMapUnits(8)
                                        ' Both axes widen by the same 8 inches before the DR pose
                                        ' is handed to the scan localizer.
                                        tbpDRPose.LocationUncertainty.Y += ftnInchesToMapUnits(8)

                                        intLocalizationsWhileMoving += 1

                                        'Find the best location for the Bot using a 2D scan.
                                        tbp2dScanPose = ftnLocalizeFrom2DScan_Top(tbpDRPose, tbpDRPose, True, boolPoseIsValid, sngCorrelationFactorBest, tbpVerifyPose)

                                        ' The text accumulates for the whole move and is written
                                        ' only once the Bot is found stopped.
                                        If boolDebugLWM Then
                                            strDebugMessage &= intLocalizationsWhileMoving & _
                                                ": tbpDRPose = " & tbpDRPose.Location.X & ", " & tbpDRPose.Location.Y & _
                                                " at " & tbpDRPose.Orientation & " degrees." & vbCrLf
                                            strDebugMessage &= "  ScanPose =  " & tbpVerifyPose.Location.X & ", " & tbpVerifyPose.Location.Y & _
                                                " at " & tbpVerifyPose.Orientation & " degrees." & vbCrLf
                                            strDebugMessage &= "  sngCorrelationFactorBest =  " & sngCorrelationFactorBest & _
                                                ", boolValidLocation = " & boolPoseIsValid & vbCrLf
                                        End If

                                    End If

                                ElseIf strTypeOfMove = "Turn" Then

                                    'See if the DR Pose is within 10-degrees of the angle computed when the move was initiated.
                                    'If it is not then the Bot has moved enough for a scan-localization to be performed.
                                    sngEndOfTurnOrientation = ftnConvertTo180(tbpStartingPose.Orientation + sngMoveDistanceOrAngle)
                                    ' Wrapping the difference keeps a crossing of the ±180 seam
                                    ' from looking large. For 175 and -175 the raw difference of
                                    ' 350 wraps to -10, whose absolute value is 10.
                                    If Abs(ftnConvertTo180(tbpDRPose.Orientation - sngEndOfTurnOrientation)) > 10 Then
                                        '2D Vector Scan
                                        tbpDRPose.OrientationUncertainty = tbpDRPose.OrientationUncertainty + 50

                                        intLocalizationsWhileMoving += 1

                                        'Find the best location for the Bot using a 2D scan.
                                        tbp2dScanPose = ftnLocalizeFrom2DScan_Top(tbpDRPose, tbpDRPose, True, boolPoseIsValid, sngCorrelationFactorBest, tbpVerifyPose)

                                        If boolDebugLWM Then
                                            strDebugMessage &= intLocalizationsWhileMoving & _
                                                ": tbpDRPose = " & tbpDRPose.Location.X & ", " & tbpDRPose.Location.Y & _
                                                " at " & tbpDRPose.Orientation & " degrees." & vbCrLf
                                            strDebugMessage &= "  ScanPose =  " & tbpVerifyPose.Location.X & ", " & tbpVerifyPose.Location.Y & _
                                                " at " & tbpVerifyPose.Orientation & " degrees." & vbCrLf
                                            strDebugMessage &= "  sngCorrelationFactorBest =  " & sngCorrelationFactorBest & _
                                                ", boolValidLocation = " & boolPoseIsValid & vbCrLf
                                        End If

                                    End If

                                End If
                            End If

                            ' A scan result changes the pose only when it is marked valid and its
                            ' correlation exceeds 1.
                            If sngCorrelationFactorBest > 1 And boolPoseIsValid = True Then

                                ' A scan orientation is blended in only when its own orientation
                                ' uncertainty is below 13.
                                If strTypeOfMove = "Fwd" And tbp2dScanPose.OrientationUncertainty < 13 Then

                                    'Assume that the angle detected while moving is better than the DR-computed angular orientation.
                                    'Average the 2 angles getting a weighted average.
                                    If tbpDRPose.Orientation > 90 And tbpDRPose.Orientation < 270 Then
                                        ' The weighting is 1:2 in favour of DR. Averaging in the
                                        ' 0–360 range avoids the 0/360 seam for headings between
                                        ' 90 and 270. With scan 170 and DR 190: (170+190+190)/3 =
                                        ' 183.3, which rounds to 183.
                                        tbpStartingPose.Orientation = ftnConvertTo360(Convert.ToInt16((tbp2dScanPose.Orientation + tbpDRPose.Orientation + tbpDRPose.Orientation) / 3))
                                    Else
                                        ' Averaging in the ±180 range avoids the 0/360 seam here.
                                        ' With scan 350 and DR 10: (-10+10+10)/3 = 3.3, which
                                        ' rounds to 3.
                                        tbpStartingPose.Orientation = ftnConvertTo360(Convert.ToInt16((ftnConvertTo180(tbp2dScanPose.Orientation) + ftnConvertTo180(tbpDRPose.Orientation) + ftnConvertTo180(tbpDRPose.Orientation)) / 3))
                                    End If

                                ElseIf strTypeOfMove = "Turn" Then

                                    ' During a turn only the location is taken from the average;
                                    ' the starting orientation is left as it was.
                                    tbpStartingPose.Location = ftnFindAvgPose(tbpStartingPose, tbp2dScanPose, 0).Location

                                End If

                                intValidLocalizationsWhileMoving += 1

                            End If

                        End If

                    Else
                        ' The summary is logged once per stop, because the counters and the
                        ' message are cleared straight after.
                        If boolDebugLWM And intLocalizationsWhileMoving > 0 Then
                            frmDebug.subWriteLogs(Color.Black, strDebugMessage)
                            frmDebug.subWriteLogs(Color.Black, "         2D Localized While Moving " & intLocalizationsWhileMoving & _
                                " times.  Valid = " & intValidLocalizationsWhileMoving & " times.) ")
                        End If

                        'Reset every time the Bot is stopped.
                        intLocalizationsWhileMoving = 0
                        intValidLocalizationsWhileMoving = 0

                        strDebugMessage = ""

                        Thread.Sleep(100)

                    End If
                Else
                    ' While the Kinect client is disconnected, the loop checks again once per
                    ' second.
                    Thread.Sleep(1000)
                End If
            Loop

        End Sub
    End Class

End Module
