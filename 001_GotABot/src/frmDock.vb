' Edits the dock settings in a dialog and drives the robot into and out of the dock. Each control
' writes its value straight into shared globals and sets boolSettingsChanged, so Cancel reloads
' the saved settings. subDock first drives to a pre-dock point 5 inches from the dock. It then
' repeats three steps: fine-tune the pose, take a battery baseline, and push onto the contacts. It
' stops when a voltage rise shows contact, or on stop, lost pose or shutdown. The fine moves turn
' off boolEnableLocalizationWhileMoving and restore it afterwards.
Imports System.Math
Imports System.Windows.forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Emgu.CV
Imports Emgu.CV.UI
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports Emgu.CV.CvEnum

Public Class frmDock

#Region "Form Events"

    ''' <summary>
    ''' Copies the current shared dock settings into the controls. Setting each value fires its
    ''' change handler, which writes the same value back and sets boolSettingsChanged.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpDnLocX.Value = tmcDock.X
        UpDnLocY.Value = tmcDock.Y
        updnOrientation.Value = intDockOrientation
        UpDownPCTrigger.Value = intDockTriggerPC
        txtBotBatteryTrigger.Text = sngDockTriggerBot.ToString()
        chkBackIn.Checked = boolDockBackIn
    End Sub

    Private Sub UpDnLocX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnLocX.ValueChanged
        On Error Resume Next
        boolSettingsChanged = True
        tmcDock.X = UpDnLocX.Value
        ' The result of ftnCheckMapArrayLimits is written back to the control. If it adjusts X,
        ' ValueChanged fires once more with a value that now passes the check unchanged.
        tmcDock = ftnCheckMapArrayLimits(tmcDock)
        UpDnLocX.Value = tmcDock.X
    End Sub

    Private Sub UpDnLocY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnLocY.ValueChanged
        On Error Resume Next
        tmcDock.Y = UpDnLocY.Value
        tmcDock = ftnCheckMapArrayLimits(tmcDock)
        UpDnLocY.Value = tmcDock.Y
        boolSettingsChanged = True
    End Sub

    Private Sub updnOrientation_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnOrientation.ValueChanged
        On Error Resume Next

        intDockOrientation = updnOrientation.Value

        boolSettingsChanged = True
    End Sub

    Private Sub ChkBackIn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBackIn.CheckedChanged
        On Error Resume Next
        boolDockBackIn = chkBackIn.Checked
        boolSettingsChanged = True
    End Sub

    Private Sub UpDownPCTrigger_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDownPCTrigger.ValueChanged
        On Error Resume Next

        intDockTriggerPC = UpDownPCTrigger.Value
        boolSettingsChanged = True
    End Sub

    Private Sub txtBotBatteryTrigger_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBotBatteryTrigger.TextChanged
        On Error Resume Next
        ' Val takes only the leading number, so "12.5V" gives 12.5 and "abc" gives 0. Empty text
        ' keeps the previous trigger value.
        If txtBotBatteryTrigger.Text <> "" Then sngDockTriggerBot = Val(txtBotBatteryTrigger.Text)
        boolSettingsChanged = True
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Visible = False
        GotABotClass.subRedraw(tbpBotPose)

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        ' Every control change has already been written to the shared settings, so Cancel calls
        ' the main form's settings-load handler to replace them.
        GotABotClass.mnuLoadSettings_Click(tlmLandMarkArray, e)
    End Sub

    ''' <summary>
    ''' Handles FormClosing, so it runs on every close, including the Close calls in the OK and
    ''' Cancel handlers.
    ''' </summary>
    Private Sub Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormClosing
        Me.Visible = False
        GotABotClass.subRedraw(tbpBotPose)
    End Sub


#End Region

#Region "Procedures to Move Bot"

    ''' <summary>
    ''' Runs one full docking attempt and reports the outcome through speech, the status text and
    ''' the Dock menu check. It works on the shared tbpBotPose and returns when docked, stopped,
    ''' lost or shut down.
    ''' </summary>
    Sub subDock()
        On Error Resume Next

        boolDock = True

        ftnSendCommand("play phrase 'Docking.'")

        If boolSimulatedMovement = False Then tbpBotPose = ftnLocalize_Top(tbpBotPose)
        subDriveToPreDock()

        If boolSimulatedMovement = False Then tbpBotPose = ftnLocalize_Top(tbpBotPose)

        Dim sngBotBatteryPreDock As Single
        Do
            subPreDockAdjust()
            subCheckForPause()
            sngBotBatteryPreDock = ftnGetBatteryPreDock()
            subDockMakeContact()

            ' A failed contact is backed out with subUnDock before the pose is re-localized and
            ' the loop retries from the adjustment step.
            boolDocked = ftnDocked(sngBotBatteryPreDock)
            If boolDocked = False Then subUnDock()
            If boolSimulatedMovement = False Then tbpBotPose = ftnLocalize_Top(tbpBotPose)
            If boolDocked = False And ftnIAmLost(tbpBotPose) = True Then
                ' A successful recovery leaves ftnIAmLost false, so the loop condition lets
                ' docking retry rather than end.
                Call ftnLostRecoveryTop(tbpBotPose)
            End If

        Loop Until boolDocked = True Or boolStop = True Or ftnIAmLost(tbpBotPose) = True Or boolShutDown = True

        ' Counts as success only when contact was detected and no stop or shutdown happened.
        If boolDocked = True And boolStop = False And boolShutDown = False Then
            If ftnIAmLost(tbpBotPose) = True Then tbpBotPose = ftnLocalize_Top(tbpBotPose)
            ' The pose is set to the dock point exactly, since the robot now sits on the dock.
            tbpBotPose.Location = tmcDock
            ' UI controls are touched only when already on the UI thread. The spoken message and
            ' boolDocked are set on either thread.
            If GotABotClass.InvokeRequired = False Then
                frmDebug.subWriteFinishedMessage()
                GotABotClass.StatusDriving.ForeColor = Color.Black
                strStatusDriving = "DOCKED"
                GotABotClass.mnuDock.Checked = False
            End If

            ftnSendCommand("play phrase 'Docking Completed.'")

            boolDocked = True
        Else
            If boolStop = True Then
                boolDocked = False
                GotABotClass.mnuDock.Checked = False
                ftnSendCommand("play phrase 'By your command.'")
            Else
                boolDocked = False
                GotABotClass.mnuDock.Checked = False
                ftnSendCommand("play phrase 'Docking Failed.'")
            End If
        End If
        GotABotClass.subRedraw(tbpBotPose)
    End Sub

    Sub subUnDock()
        On Error Resume Next
        ' Acts only when not stopped, paused or shut down, and only when the pose is at the dock
        ' or boolDocked is set.
        If boolStop = False And boolPause = False And (ftnMapLocationsEqual(tbpBotPose.Location, tmcDock) = True Or boolDocked = True) And boolShutDown = False Then

            frmDebug.subWriteLogs(Color.Black, Now & "    ")
            frmDebug.subWriteLogs(Color.Black, Now & "    ")
            frmDebug.subWriteLogs(Color.Black, Now & "    ")
            frmDebug.subWriteLogs(Color.Black, Now & "    " & "--------------------------  UnDocking.  ----------------------- ")
            boolPoseConfirmedAfterCollision = True
            For i As Integer = 1 To 5
                Beep()
                subWait(200)
            Next

            ' A back-in dock is left by driving 6 inches forward. A nose-in dock is left by
            ' reversing 4 inches plus the robot radius.
            If boolDockBackIn = True Then
                tbpBotPose = ftnBotFwd(tbpBotPose, ftnInchesToMapUnits(6))
            Else
                tbpBotPose = ftnBotFwd(tbpBotPose, -ftnInchesToMapUnits(4) - sngBotRadius)
            End If

            boolDocked = False
            GotABotClass.mnuDock.Checked = False
            If boolSimulatedMovement = False Then tbpBotPose = ftnLocalize_Top(tbpBotPose)
        End If
    End Sub

    ''' <summary>
    ''' Repeats the battery request until two readings settle. It stops when the drop between them
    ''' is below 1% of the earlier one, for example 12.0 to 11.95, a drop of 0.05 &lt; 0.12. It also
    ''' stops after 4 seconds, or on stop or shutdown. It returns the earlier reading of the last
    ''' pair.
    ''' </summary>
    Function ftnGetBatteryPreDock() As Single
        On Error Resume Next

        Call ftnSendCommand("battery")

        Dim tmeMaxTime As DateTime = Now.AddMilliseconds(4000)
        Do
            ftnGetBatteryPreDock = sngBotBatteryVoltage

            Call ftnSendCommand("battery")
        Loop Until ftnGetBatteryPreDock - sngBotBatteryVoltage < ftnGetBatteryPreDock / 100 Or boolStop = True Or boolShutDown = True Or Now > tmeMaxTime
    End Function

    Sub subDriveToPreDock()
        On Error Resume Next

        tmcDestination = ftnPreDockLocation()
        subDriveToDestination_Top(tmcDestination)
        If boolSimulatedMovement = False Then tbpBotPose = ftnLocalize_Top(tbpBotPose)

    End Sub

    ''' <summary>
    ''' Loops until three conditions hold, or until stop, shutdown or a lost pose. The robot must be
    ''' within 3 inches of the pre-dock point, within 15° of the dock heading, and within 10° of
    ''' facing the contact point.
    ''' </summary>
    Sub subPreDockAdjust()
        On Error Resume Next
        Dim sngTurn As Single

        Dim boolSaveLocalize As Boolean = boolEnableLocalizationWhileMoving
        boolEnableLocalizationWhileMoving = False

        Dim sngOrientation As Single = intDockOrientation
        If boolDockBackIn = True Then
            ' When backing in, the robot must face away from the dock. For example, a dock
            ' orientation of 90 becomes a target of 270.
            sngOrientation = ftnConvertTo360(sngOrientation + 180)
        End If

        While boolStop = False And boolShutDown = False And ftnIAmLost(tbpBotPose) = False _
          And (ftnDistanceBetweenLocations(tbpBotPose.Location, ftnPreDockLocation()) > ftnInchesToMapUnits(3) _
               Or Abs(ftnAngleDifference(tbpBotPose.Orientation, sngOrientation)) > 15 _
               Or Abs(ftnAngleDifference(tbpBotPose.Orientation, ftnP1ToP2Angle(tbpBotPose.Location, ftnDockContactLocation))) > 10)

            subDoEventsIfMainThread()

            frmDebug.subWriteLogs(Color.Black, "    ")
            frmDebug.subWriteLogs(Color.Black, "    ")
            frmDebug.subWriteLogs(Color.Black, "    ")
            frmDebug.subWriteLogs(Color.Black, Now & "    " & "--------------------------  PreDocking Adjustment  ----------------------- ")

            sngTurn = ftnConvertTo180(ftnP1ToP2Angle(tbpBotPose.Location, ftnPreDockLocation) - tbpBotPose.Orientation)
            Dim sngDistance As Single = ftnDistanceBetweenLocations(tbpBotPose.Location, ftnPreDockLocation)
            ' The pre-dock point is behind the robot (more than 135° off) and 3 to 12 inches away.
            ' Rather than turning around, the robot turns so its rear faces the point and
            ' reverses. A turn of 170 becomes ftnConvertTo180(-10) = -10.
            If Abs(sngTurn) > 135 And sngDistance > ftnInchesToMapUnits(3) _
                                  And sngDistance < ftnInchesToMapUnits(12) Then
                frmDebug.subWriteLogs(Color.Red, Now & " ***** Turn and Backup: . ***************************")
                If Abs(ftnConvertTo180(sngTurn - 180)) > 5 Then
                    tbpBotPose = ftnBotTurn(tbpBotPose, ftnConvertTo180(sngTurn - 180), True)
                End If

                If boolSimulatedMovement = False And boolStop = False And ftnPoseUncertaintyFactor(tbpBotPose) > 560 Then tbpBotPose = ftnLocalize_Top(tbpBotPose)
                subPostDockingMovement()
                tbpBotPose = ftnBotFwd(tbpBotPose, -sngDistance)

            ElseIf sngDistance > ftnInchesToMapUnits(3) _
                                                                 Then
                sngTurn = ftnConvertTo180(ftnP1ToP2Angle(tbpBotPose.Location, ftnPreDockLocation) - tbpBotPose.Orientation)
                If Abs(sngTurn) > 5 Then tbpBotPose = ftnBotTurn(tbpBotPose, sngTurn, True)
                subPostDockingMovement()
                tbpBotPose = ftnBotFwd(tbpBotPose, ftnDistanceBetweenLocations(tbpBotPose.Location, ftnPreDockLocation))
            End If
            subPostDockingMovement()

            ' Each pass ends by aiming at the contact point, so the 10° check in the loop
            ' condition can pass.
            If boolStop = False And Abs(ftnConvertTo180(ftnP1ToP2Angle(tbpBotPose.Location, ftnDockContactLocation) - tbpBotPose.Orientation)) > 5 Then
                tbpBotPose = ftnBotTurn(tbpBotPose, ftnConvertTo180(ftnP1ToP2Angle(tbpBotPose.Location, ftnDockContactLocation) - tbpBotPose.Orientation), True)
            End If
            subPostDockingMovement()

            If boolSimulatedMovement = False And boolStop = False Then tbpBotPose = ftnLocalize_Top(tbpBotPose)
            subDoEventsIfMainThread()

        End While
        boolEnableLocalizationWhileMoving = boolSaveLocalize
    End Sub

    ''' <summary>
    ''' For a back-in dock, turns the rear toward the contact point; otherwise turns the front
    ''' toward it. If aligned within 15° (back-in) or 10° (nose-in), it drives the distance to the
    ''' dock plus 5 extra inches. The 8-second wait sits between this push and the voltage check in
    ''' ftnDocked.
    ''' </summary>
    Sub subDockMakeContact()
        On Error Resume Next
        If boolStop = False And boolShutDown = False Then
            Dim boolSaveLocalize As Boolean = boolEnableLocalizationWhileMoving
            boolEnableLocalizationWhileMoving = False

            subDoEventsIfMainThread()

            frmDebug.subWriteLogs(Color.Black, "    ")
            frmDebug.subWriteLogs(Color.Black, "    ")
            frmDebug.subWriteLogs(Color.Black, "    ")
            frmDebug.subWriteLogs(Color.Black, Now & "    " & "--------  Final Docking Sequence  --------- ")

            Dim sngTurn As Single = ftnP1ToP2Angle(tbpBotPose.Location, ftnDockContactLocation) - tbpBotPose.Orientation
            If boolDockBackIn = True And boolStop = False And boolShutDown = False Then
                tbpBotPose = ftnBotTurn(tbpBotPose, sngTurn + 180, True)
                subPostDockingMovement()

                If Abs(ftnAngleDifference(ftnConvertTo360(tbpBotPose.Orientation + 180), ftnP1ToP2Angle(tbpBotPose.Location, ftnDockContactLocation))) < 15 Then
                    ' The distance is negated so ftnBotFwd reverses into the dock.
                    tbpBotPose = ftnBotFwd(tbpBotPose, -ftnDistanceBetweenLocations(tbpBotPose.Location, tmcDock) - ftnInchesToMapUnits(5))
                    intDrivingSequenceNumber += 1
                End If
            ElseIf boolStop = False And boolShutDown = False Then
                tbpBotPose = ftnBotTurn(tbpBotPose, sngTurn, True)
                subPostDockingMovement()
                If Abs(ftnAngleDifference(tbpBotPose.Orientation, ftnP1ToP2Angle(tbpBotPose.Location, ftnDockContactLocation))) < 10 Then
                    tbpBotPose = ftnBotFwd(tbpBotPose, ftnDistanceBetweenLocations(tbpBotPose.Location, tmcDock) + ftnInchesToMapUnits(5))
                    intDrivingSequenceNumber += 1
                End If
            End If

            If boolSimulatedMovement = False Then subWait(8000)
            boolEnableLocalizationWhileMoving = boolSaveLocalize
        End If
    End Sub


    ''' <summary>
    ''' Runs after each docking move on a real robot. It waits 1 second, checks for a collision and
    ''' recovers if one is found, advances intDrivingSequenceNumber and honours a pause. It does
    ''' nothing in simulation or after a stop.
    ''' </summary>
    Sub subPostDockingMovement()
        If boolSimulatedMovement = False And boolStop = False Then
            subWait(1000)
            boolCollisionDetected = ftnCheckForCollision()
            If boolCollisionDetected = True Then tbpBotPose = ftnCollisionRecovery(tbpBotPose)
            intDrivingSequenceNumber += 1
            subCheckForPause()
        End If
    End Sub

    ''' <summary>
    ''' Places the pre-dock point 5 inches from the dock along the dock orientation: toward positive
    ''' distance when backing in, negative otherwise.
    ''' </summary>
    Function ftnPreDockLocation() As typeMapCoordinate
        On Error Resume Next
        If boolDockBackIn = True Then
            ftnPreDockLocation = ftnLocationFromLocation(tmcDock, intDockOrientation, ftnInchesToMapUnits(5))
        Else
            ftnPreDockLocation = ftnLocationFromLocation(tmcDock, intDockOrientation, -ftnInchesToMapUnits(5))
        End If
    End Function

    ''' <summary>
    ''' Places the contact point one robot radius from the dock, with the opposite sign to
    ''' ftnPreDockLocation, so it lies on the far side of the dock from the pre-dock point.
    ''' </summary>
    Function ftnDockContactLocation() As typeMapCoordinate
        On Error Resume Next
        If boolDockBackIn = True Then
            ftnDockContactLocation = ftnLocationFromLocation(tmcDock, intDockOrientation, -sngBotRadius)
        Else
            ftnDockContactLocation = ftnLocationFromLocation(tmcDock, intDockOrientation, sngBotRadius)
        End If
    End Function

    ''' <summary>
    ''' Simulation always reports docked. On stop or shutdown, the function returns its default
    ''' False.
    ''' </summary>
    Function ftnDocked(ByVal sngBotBatteryPreDock As Single) As Boolean

        On Error Resume Next

        If boolSimulatedMovement = True Then
            ftnDocked = True
        ElseIf boolStop = False And boolShutDown = False Then

            Call ftnSendCommand("battery")

            ' Contact means the voltage rose more than 1.5% above the baseline. For example, a
            ' 12.0 baseline needs more than 12.18.
            ftnDocked = (sngBotBatteryVoltage > sngBotBatteryPreDock * 1.015)

            If boolVerboseLogFile = True Then
                frmDebug.subWriteLogs(Color.Black, Now & " sngBotBatteryPreDock: " & CStr(sngBotBatteryPreDock) & "    sngBotBatteryVoltage: " & CStr(sngBotBatteryVoltage) & " ftnDocked: " & CStr(ftnDocked))
            End If
        End If

    End Function

#End Region

End Class
