' Handles the main form's map picture box and its File and Map menus. Mouse events turn the
' pointer into a clamped map cell through ftnMouseToMapPosition. Then, depending on which mode is
' active, they move the bot pose, set a destination and start the drive, or fill the landmark
' editor's location and validity-region fields. The mouse handlers share boolMouseDown and
' tmcMouseDown, so MouseDown must store the press point before MouseMove can stretch a validity
' region from it. Menu handlers load or save settings, replace or edit the bitmap map, and manage
' the log file; after a map change they rebuild the map arrays and recompute sngZoom before
' redrawing.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Ports
Imports System.Math
Imports System.Threading

Partial Public Class GotABotClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Derives the time and distance needed to reach cruise speed under constant acceleration, as t
    ''' = v/a and d = a·t²/2. For example, velocity 20 and acceleration 10 give t = 2 and d = 10·4/2
    ''' = 20 cm, which is then converted to map units. The angular distance stays in the angular
    ''' units of its inputs. A zero acceleration makes Single division give Infinity or NaN rather
    ''' than an error.
    ''' </summary>
    Public Sub subBotSpeedCalculations()
        sngBotLinearAccelerationTime = sngBotLinearVelocity / sngBotLinearAcceleration
        sngBotLinearAccelerationDistance = ftnCmToMapUnits(sngBotLinearAcceleration * sngBotLinearAccelerationTime * sngBotLinearAccelerationTime / 2)
        sngBotAngularAccelerationTime = sngBotAngularVelocity / sngBotAngularAcceleration
        sngBotAngularAccelerationDistance = sngBotAngularAcceleration * sngBotAngularAccelerationTime * sngBotAngularAccelerationTime / 2
    End Sub
    ''' <summary>
    ''' Shows imgMap in the picture box scaled by sngZoom, which must already be set because it is
    ''' not recomputed here. At zoom 1.5, a 400×300 image gives a 600×450 box.
    ''' </summary>
    Public Sub subLoadImage()
        Me.myMap.Image = imgMap
        Me.myMap.Width = sngZoom * imgMap.Width
        Me.myMap.Height = sngZoom * imgMap.Height
    End Sub
    '
    Private Sub myMap_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseWheel
        ' Ignores calls that arrive off the UI thread, zero wheel movement and a minimized window.
        If Me.InvokeRequired Then : Exit Sub
        End If
        If e.Delta = 0 Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized Then
            Exit Sub
        End If

        ' The longer side of the window drives the resize, and the other side follows from the
        ' map's aspect ratio, so the map keeps its proportions.
        If Me.Height > Me.Width Then
            ' Grows or shrinks by Delta/1000 of the current size. One wheel notch of 120 on a 700
            ' pixel tall window adds 84 pixels, and -120 removes 84.
            Me.Height += CInt((Me.Height * e.Delta) / 1000)
            If e.Delta <= 0 Then
                ' The 320 pixel floor applies only when shrinking; the screen-size cap applies in
                ' both directions.
                If Me.Height < 320 Then Me.Height = 320
            End If
            If Me.Height > Screen.PrimaryScreen.Bounds.Height Then Me.Height = Screen.PrimaryScreen.Bounds.Height
            ' The zoom is recomputed from the new map height, so later pointer-to-cell conversions
            ' match the rescaled picture.
            myMap.Height = Me.Height - 150
            sngZoom = myMap.Height / Map_SizeY
            myMap.Width = (sngZoom * Map_SizeX)
            Me.Width = myMap.Width + 80
            ' The width clamp runs after the map width is set, so on a narrow screen the map box
            ' can end up wider than the form.
            If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width
        Else
            Me.Width += CInt((Me.Width * e.Delta) / 1000)
            If e.Delta <= 0 Then
                If Me.Width < 320 Then Me.Width = 320
            End If
            If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width
            myMap.Width = Me.Width - 80
            sngZoom = myMap.Width / Map_SizeX
            myMap.Height = (sngZoom * Map_SizeY)
            Me.Height = myMap.Height + 150
            If Me.Height > Screen.PrimaryScreen.Bounds.Height Then Me.Height = Screen.PrimaryScreen.Bounds.Height
        End If
        ' Lets the resize take effect before the bot is redrawn on the rescaled map.
        Application.DoEvents()
        subRedraw(tbpBotPose)
    End Sub

    ''' <summary>
    ''' Runs on button release. The pointer's map cell is used according to whichever mode is
    ''' checked, and the right button opens the map context menu instead.
    ''' </summary>
    Public Sub myMap_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseUp, myMap.MouseClick
        Dim tmcNewLocation As typeMapCoordinate
        tmcNewLocation = ftnMouseToMapPosition()
        tmcNewLocation = ftnCheckMapArrayLimits(tmcNewLocation)
        ' boolMouseDown here records whether the released button was the left one, and it gates
        ' each mode below.
        boolMouseDown = (e.Button = MouseButtons.Left)

        If e.Button = MouseButtons.Right Then
            boolMouseDown = False
            ' The context menu is placed in screen coordinates, which is why Control.MousePosition
            ' is used instead of e.X and e.Y.
            MapContextMenu.Visible = True
            MapContextMenu.Left = Control.MousePosition.X
            MapContextMenu.Top = Control.MousePosition.Y
        ElseIf (mnuPlaceBot.Checked) And (boolMouseDown) Then
            frmDebug.subWriteLogs(Color.Black, " ")
            frmDebug.subWriteLogs(Color.Black, " ")
            frmDebug.subWriteLogs(Color.Black, " ******************************************************************************************")
            frmDebug.subWriteLogs(Color.Black, " ")
            frmDebug.subWriteLogs(Color.Black, " New Bot Location selected: Location = " & tmcNewLocation.X & ", " & tmcNewLocation.Y)
            tbpBotPose.Location = tmcNewLocation
            subRedraw(tbpBotPose)
        ElseIf (mnuPlaceDestination.Checked) And (boolMouseDown) Then
            ' Destination mode is one-shot, so it is unchecked here. boolStop is cleared so that
            ' an earlier stop does not halt the new drive at once.
            mnuPlaceDestination.Checked = False
            boolStop = False
            frmDebug.subWriteLogs(Color.Black, " ")
            frmDebug.subWriteLogs(Color.Black, " ")
            frmDebug.subWriteLogs(Color.Black, " ******************************************************************************************")
            frmDebug.subWriteLogs(Color.Black, " ")
            frmDebug.subWriteLogs(Color.Black, " New destination selected: Location = " & tmcNewLocation.X & ", " & tmcNewLocation.Y)
            tmcDestination = tmcNewLocation
            subRedraw(tbpBotPose)
            subDrawDestination(tmcDestination)
            ftnSendCommand("play phrase 'Searching for path!'")
            boolDock = False
            ' Mono keeps the mouse captured by the map until this handler returns, so the first
            ' click on Stop or Pause during the drive would come back to the map.
            myMap.Capture = False
            ' The drive starts from inside the click handler, so this handler does not return
            ' until subDriveToDestination_Top does.
            subDriveToDestination_Top(tmcDestination)
        ElseIf (frmLandMarkEdit.Visible) And (frmLandMarkEdit.boolLocationFocused) And (boolMouseDown) Then
            Dim tmcLMLocation As typeMapCoordinate
            tmcLMLocation = ftnMouseToMapPosition()
            ' Copies a cell freshly read from the pointer into the landmark editor's location
            ' fields, setting both Value and Text of each up-down control.
            frmLandMarkEdit.UpDnLocX.Value = tmcLMLocation.X
            frmLandMarkEdit.UpDnLocX.Text = tmcLMLocation.X
            frmLandMarkEdit.UpDnLocY.Value = tmcLMLocation.Y
            frmLandMarkEdit.UpDnLocY.Text = tmcLMLocation.Y
            subRedraw(tbpBotPose)
        End If


    End Sub

    Public Sub myMap_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseMove
        ' With On Error Resume Next, an index outside the map arrays or a failure inside any call
        ' is skipped silently, and the handler carries on.
        On Error Resume Next
        Dim tmcNewLocation As typeMapCoordinate
        tmcNewLocation = ftnMouseToMapPosition()
        ' Giving the map focus lets it receive MouseWheel events, which go to the focused control.
        myMap.Select()
        ' The status text shows the cell as zero-padded X, Y (for example 0042, 0107), followed by
        ' the map value and path value at that cell.
        strStatusMouseCoordinates = tmcNewLocation.X.ToString("0000") & ", " & tmcNewLocation.Y.ToString("0000")

        ' With SLAM on, the raw SLAM map is shown instead of the navigation map; both use the same
        ' cell index.
        If boolSlam Then
            strStatusMapContents = byteSlamRawMapArray(tmcNewLocation.X, tmcNewLocation.Y).ToString & ", " & intPathArray(tmcNewLocation.X, tmcNewLocation.Y)
        Else
            strStatusMapContents = byteNavigationMap(tmcNewLocation.X, tmcNewLocation.Y).ToString & ", " & intPathArray(tmcNewLocation.X, tmcNewLocation.Y)
        End If
        ' Moving without the left button held ends any drag, so the branches below act only during
        ' a left-button drag.
        If e.Button <> MouseButtons.Left Then
            boolMouseDown = False
        End If

        ' Dragging in place-bot mode moves the bot continuously and marks the settings as changed,
        ' so closing the form will offer to save.
        If (mnuPlaceBot.Checked) And (boolMouseDown) Then
            tbpBotPose.Location = ftnMouseToMapPosition()
            boolSettingsChanged = True
            subRedraw(tbpBotPose)
        ElseIf (mnuPlaceDestination.Checked) And (boolMouseDown) Then
            tmcDestination = tmcNewLocation
            subRedraw(tbpBotPose)
            subDrawDestination(tmcDestination)
        ElseIf (frmLandMarkEdit.Visible) And (boolMouseDown) And (frmLandMarkEdit.boolValidtyRegionFocused) Then
            ' tmcMouseDown is the press point stored by myMap_Down, and the region is the
            ' rectangle between it and the current pointer.
            subLMValidityRegion(tmcMouseDown)
        ElseIf (frmLandMarkEdit.Visible) And (boolMouseDown) And (frmLandMarkEdit.boolLocationFocused) Then
            frmLandMarkEdit.UpDnLocX.Value = tmcNewLocation.X
            frmLandMarkEdit.UpDnLocX.Text = tmcNewLocation.X
            frmLandMarkEdit.UpDnLocY.Value = tmcNewLocation.Y
            frmLandMarkEdit.UpDnLocY.Text = tmcNewLocation.Y
            subRedraw(tbpBotPose)
        Else
            ' With no drag in progress, only the status text is refreshed rather than the whole
            ' map.
            subUpdateAllText(tbpBotPose)
        End If
    End Sub
    ''' <summary>
    ''' Stores the anchor point for validity-region drags, or sets the landmark location at once.
    ''' Presses while either place mode is checked are left to MouseMove and MouseUp.
    ''' </summary>
    Public Sub myMap_Down(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseDown ' Valid Region MapDown Event Handler
        boolMouseDown = (e.Button = MouseButtons.Left)
        Dim tmcNewLocation As typeMapCoordinate

        If e.Button = MouseButtons.Right Then
            boolMouseDown = False
            MapContextMenu.Visible = True
            MapContextMenu.Left = Control.MousePosition.X
            MapContextMenu.Top = Control.MousePosition.Y
        ElseIf (Not mnuPlaceDestination.Checked) And (Not mnuPlaceBot.Checked) And (boolMouseDown) _
                    And (frmLandMarkEdit.Visible) And (frmLandMarkEdit.boolValidtyRegionFocused) Then
            tmcMouseDown = ftnMouseToMapPosition()
        ElseIf (Not mnuPlaceDestination.Checked) And (Not mnuPlaceBot.Checked) And _
                (boolMouseDown) And (frmLandMarkEdit.Visible) And (frmLandMarkEdit.boolLocationFocused) _
                And (boolMouseDown) Then
            tmcNewLocation = ftnMouseToMapPosition()
            frmLandMarkEdit.UpDnLocX.Value = tmcNewLocation.X
            frmLandMarkEdit.UpDnLocX.Text = tmcNewLocation.X
            frmLandMarkEdit.UpDnLocY.Value = tmcNewLocation.Y
            frmLandMarkEdit.UpDnLocY.Text = tmcNewLocation.Y
            subRedraw(tbpBotPose)
        End If
    End Sub

    ''' <summary>
    ''' Each of these three form events redraws the bot over the map and forces a garbage
    ''' collection; Activated and Shown first wait 100 ms.
    ''' </summary>
    Public Sub me_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        subWait(100)
        subDrawBot(tbpBotPose)
        System.GC.Collect()
    End Sub

    Public Sub me_DragOver(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragOver
        subDrawBot(tbpBotPose)
        System.GC.Collect()
    End Sub

    Public Sub me_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        subWait(100)
        subDrawBot(tbpBotPose)
        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' Builds the rectangle from the press point and the current pointer in any drag direction: X
    ''' and Y take the smaller coordinate, and width and height the absolute difference. Pressing at
    ''' (50, 80) and moving to (30, 120) gives X 30, Y 80, width 20, height 40. The result is stored
    ''' in the landmark selected by UpDnLM and shown in the editor.
    ''' </summary>
    Public Sub subLMValidityRegion(tmcMouseDown As typeMapCoordinate)
        On Error Resume Next
        Dim tmcMouse As typeMapCoordinate
        If (Not mnuPlaceDestination.Checked) And (Not mnuPlaceBot.Checked) And (boolMouseDown) _
             And (frmLandMarkEdit.Visible) And (frmLandMarkEdit.boolValidtyRegionFocused) Then
            ' Each call to ftnMouseToMapPosition reads the pointer again, so the compared value
            ' and the assigned value come from separate reads.
            If ftnMouseToMapPosition.Y >= tmcMouseDown.Y Then
                ' If a value falls outside an up-down control's range, the assignment raises an
                ' error that On Error Resume Next skips, which leaves the earlier value in place.
                frmLandMarkEdit.UpDnValidHeight.Value = ftnMouseToMapPosition.Y - tmcMouseDown.Y
                frmLandMarkEdit.UpDnValidY.Value = tmcMouseDown.Y
            Else
                frmLandMarkEdit.UpDnValidHeight.Value = tmcMouseDown.Y - ftnMouseToMapPosition.Y
                frmLandMarkEdit.UpDnValidY.Value = ftnMouseToMapPosition.Y
            End If
            tmcMouse = ftnMouseToMapPosition()
            If tmcMouse.X >= tmcMouseDown.X Then
                frmLandMarkEdit.UpDnValidWidth.Value = (ftnMouseToMapPosition.X) - tmcMouseDown.X
                frmLandMarkEdit.UpDnValidX.Value = tmcMouseDown.X
            Else
                frmLandMarkEdit.UpDnValidWidth.Value = tmcMouseDown.X - ftnMouseToMapPosition.X
                frmLandMarkEdit.UpDnValidX.Value = ftnMouseToMapPosition.X
            End If
            tlmLandMarkArray(frmLandMarkEdit.UpDnLM.Value).LandMarkValidRegion.X = frmLandMarkEdit.UpDnValidX.Value
            tlmLandMarkArray(frmLandMarkEdit.UpDnLM.Value).LandMarkValidRegion.Y = frmLandMarkEdit.UpDnValidY.Value
            tlmLandMarkArray(frmLandMarkEdit.UpDnLM.Value).LandMarkValidRegion.Width = frmLandMarkEdit.UpDnValidWidth.Value
            tlmLandMarkArray(frmLandMarkEdit.UpDnLM.Value).LandMarkValidRegion.Height = frmLandMarkEdit.UpDnValidHeight.Value
            frmLandMarkEdit.UpDnValidX.Text = frmLandMarkEdit.UpDnValidX.Value.ToString
            frmLandMarkEdit.UpDnValidY.Text = frmLandMarkEdit.UpDnValidY.Value.ToString
            frmLandMarkEdit.UpDnValidWidth.Text = frmLandMarkEdit.UpDnValidWidth.Value.ToString
            frmLandMarkEdit.UpDnValidHeight.Text = frmLandMarkEdit.UpDnValidHeight.Value.ToString
            frmLandMarkEdit.subLM_Refresh()
            System.GC.Collect()
        End If
    End Sub

    ''' <summary>
    ''' Acts only on user edits, detected by the control having focus. It rounds to the nearest
    ''' whole degree with Int(x + 0.5), so 89.6 becomes 90, and then wraps the angle with
    ''' ftnConvertTo360. Writing the rounded value back can raise this event again, but the second
    ''' pass yields the same value and stops there.
    ''' </summary>
    Private Sub updnOrientation_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnOrientation.ValueChanged
        If Me.InvokeRequired Then : Exit Sub
        ElseIf updnOrientation.Focused Then
            tbpBotPose.Orientation = Int(updnOrientation.Value + 0.5)
            tbpBotPose.Orientation = ftnConvertTo360(tbpBotPose.Orientation)
            updnOrientation.Value = tbpBotPose.Orientation
            sngExpectedOrientationAfterMove = tbpBotPose.Orientation
            ' The bot is not redrawn here while a drive to a destination is under way.
            If Not boolDrivingToDestination Then subDrawBot(tbpBotPose)
            frmDebug.updnOrientation.Value = tbpBotPose.Orientation
            frmDebug.Refresh()
        End If
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Acts as a toggle. The first press sets boolStop, stops the bot and shows a sunken border; a
    ''' second press clears the flag and the border without sending anything to the bot.
    ''' </summary>
    Private Sub picStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picStop.MouseUp
        boolStop = Not boolStop
        If boolStop Then picStop.BorderStyle = BorderStyle.Fixed3D Else picStop.BorderStyle = BorderStyle.None
        If boolStop Then tbpBotPose = ftnBotStop(tbpBotPose)


        subRedraw(tbpBotPose)
        If boolStop Then frmDebug.subWriteLogs(Color.Black, Now & "    >>>>  STOP button was pushed  >>> ")
    End Sub

    Private Sub picPause_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPause.MouseUp
        ' Also a toggle, but only entering the paused state is logged.
        boolPause = Not boolPause
        subRedraw(tbpBotPose)
        If boolPause Then frmDebug.subWriteLogs(Color.Black, Now & "    >>>>  PAUSE button was pushed  >>> ")
    End Sub

    ''' <summary>
    ''' Turns the screen mouse position into a map cell. The pointer is taken on the picture box
    ''' (window frame or none), less its padding, then divided by the zoom. At zoom 2, a 200 pixel
    ''' offset gives cell 100. The result is always clamped to the map array limits.
    ''' </summary>
    Private Function ftnMouseToMapPosition() As typeMapCoordinate
        'return as the bot position the pixel coordinates from the top left
        If InStr(Environment.OSVersion().ToString, "6.2") Then
            ftnMouseToMapPosition.X = (myMap.PointToClient(MousePosition).X - myMap.Padding.Left) / sngZoom 'get offset X
            ftnMouseToMapPosition.Y = (myMap.PointToClient(MousePosition).Y - myMap.Padding.Top) / sngZoom 'pointer on the Picture Box
        Else
            ftnMouseToMapPosition.X = (myMap.PointToClient(MousePosition).X - myMap.Padding.Left) / sngZoom 'get offset X
            ftnMouseToMapPosition.Y = (myMap.PointToClient(MousePosition).Y - myMap.Padding.Top) / sngZoom 'pointer on the Picture Box
        End If
        ftnMouseToMapPosition = ftnCheckMapArrayLimits(ftnMouseToMapPosition)
    End Function

    ''' <summary>
    ''' Loads the fixed settings file from the working directory. It then recomputes the zoom from
    ''' the current map height and rebuilds the navigation array before redrawing.
    ''' </summary>
    Public Sub mnuLoadSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLoadSettings.MouseUp
        On Error Resume Next
        LoadSettings("GotABot_Settings.xml")
        boolSettingsChanged = False
        sngZoom = myMap.Height / Map_SizeY
        subRedraw(tbpBotPose)
        subConvertMapToArray()
        strStatusDriving = "Waiting for command "
        subRedraw(tbpBotPose)
        ftnSendCommand("play phrase 'Ready'")
        Application.DoEvents()
    End Sub
    '
    Private Sub mnuLoadSettingsFileSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLoadSettingsFileSelect.MouseUp
        On Error Resume Next
        Dim intResult As Integer
        OpenFD.Title = "Load GotABot Settings"
        OpenFD.Filter = "xml Files(*.xml)|*.xml"
        intResult = OpenFD.ShowDialog()
        ' ShowDialog returns DialogResult.Cancel, whose value equals vbCancel, so any other result
        ' loads the chosen file.
        If intResult <> vbCancel Then 'User chose Yes.
            LoadSettings(OpenFD.FileName)
        End If
        ' Resizes the navigation array to the possibly new map size and rebuilds it even when the
        ' dialog was cancelled. ReDim bounds are inclusive, giving Map_SizeX + 1 by Map_SizeY + 1
        ' cells.
        ReDim byteNavigationMap(Map_SizeX, Map_SizeY)
        subConvertMapToArray()
        boolSettingsChanged = False
        sngZoom = myMap.Height / Map_SizeY
        strStatusDriving = "Waiting for command "
        ftnSendCommand("play phrase 'Ready'")
        subRedraw(tbpBotPose)
        System.GC.Collect()
        Application.DoEvents()
    End Sub

    Public Sub mnuSaveSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveSettings.MouseUp
        On Error Resume Next
        ' Writes to the fixed file name in the working directory, the same file that
        ' mnuLoadSettings reads.
        SaveSettings("GotABot_Settings.xml")
        boolSettingsChanged = False
        subRedraw(tbpBotPose)
    End Sub

    Private Sub mnuSaveSettingsFileSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveSettingsFileSelect.MouseUp
        On Error Resume Next
        Dim intResult As Integer
        Dim sfdSaveFileDialog As SaveFileDialog = New SaveFileDialog
        sfdSaveFileDialog.Title = "GotABot Settings Changed - Save?"
        sfdSaveFileDialog.Filter = "xml Files(*.xml)|*.xml"
        intResult = sfdSaveFileDialog.ShowDialog()

        ' Cancelling leaves boolSettingsChanged set, so the unsaved state is kept.
        If intResult <> vbCancel Then SaveSettings(sfdSaveFileDialog.FileName) 'User chose Yes.
        If intResult <> vbCancel Then boolSettingsChanged = False
        System.GC.Collect()
        subRedraw(tbpBotPose)
        Application.DoEvents()
    End Sub

    Private Sub mnuNewLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewLog.MouseUp
        On Error Resume Next
        ' Dir returns an empty string when the file is absent, so deletion is tried only when the
        ' file exists. AllDialogs may show the system's file-operation dialogs, and a user cancel
        ' does nothing.
        If Dir("GotABot_Log.txt") <> "" Then My.Computer.FileSystem.DeleteFile("GotABot_Log.txt", FileIO.UIOption.AllDialogs, FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.DoNothing)
        subRedraw(tbpBotPose)
        Application.DoEvents()
    End Sub

    Private Sub mnuOpenLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpenLog.MouseUp
        On Error Resume Next
        ' Opens the log in the system text editor; a failure to start it is ignored.
        Process.Start("notepad", "GotABot_Log.txt")
        subRedraw(tbpBotPose)
        Application.DoEvents()
    End Sub

    Private Sub mnuVerboseLogFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVerboseLogFile.MouseUp
        On Error Resume Next
        ' Turning verbose logging on also switches on the four debug flags; turning it off leaves
        ' those flags as they are.
        boolVerboseLogFile = Not boolVerboseLogFile
        mnuVerboseLogFile.Checked = boolVerboseLogFile

        If boolVerboseLogFile Then
            boolDebugLWM = boolVerboseLogFile
            boolDebugER1IF = boolVerboseLogFile
            boolDebugKinect_IF = boolVerboseLogFile
            boolDebugAPI_IF = boolVerboseLogFile
        End If
        Application.DoEvents()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.MouseUp
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shutdown order: stop the bot and disable the watchdog and voice timers, then set
    ''' boolShutDown and boolStop so running loops exit. Next it releases the map bitmap, asks every
    ''' process with the given name to close and then kills it, offers to save changed settings, and
    ''' finally waits three seconds.
    ''' </summary>
    Private Sub me_exit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        On Error Resume Next
        tbpBotPose = ftnBotStop(tbpBotPose)
        boolAllowRoboRealmToControlBot = False 'Don't let RoboRealm send commands to the bot
        timerWatchDog.Enabled = False
        timerGetVoiceCommand.Enabled = False

        ftnSendCommand("play phrase 'Goodby'")
        boolShutDown = True 'Flag to stop loops when closing
        boolStop = True
        bmpMap.Dispose()
        Dim myProcess As Process() = Process.GetProcessesByName("GotAGlyph")
        For i = 0 To myProcess.Count - 1
            myProcess(i).CloseMainWindow()
            myProcess(i).Kill()
        Next
        ' Reuses the save-dialog handler, so cancelling that dialog discards the changes.
        If boolSettingsChanged Then mnuSaveSettingsFileSelect_Click(sender, e) 'save seet if it's been changed
        subWait(3000)


    End Sub
    '
    ' Note: Map menus are included here to allow pass through.  Code needs to be in this file for form access
    Private Sub mnuMap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMap.DropDownOpened
        ' The menu captions show the current grid size and units each time the menu opens.
        mnuGridSize.Text = "Grid Size            (" & sngGridSize & ")"
        mnuUnits.Text = "Grid Units           (" & strUnits & ")"
    End Sub

    ''' <summary>
    ''' Releases the loaded map images before the external editor opens the file, since
    ''' Image.FromFile keeps the file locked. The file is then reloaded, the map size is taken from
    ''' its pixels, and both map arrays are resized and rebuilt. WaitForExit blocks this handler
    ''' until the editor closes.
    ''' </summary>
    Private Sub mnuEditMap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditMap.MouseUp
        On Error Resume Next
        Dim intResult As Integer
        Dim pMSPaint As Process
        OpenFD.Title = "Edit a Map"
        OpenFD.Filter = "BitMap Files(*.bmp)|*.bmp"
        intResult = OpenFD.ShowDialog()
        If intResult <> vbCancel Then
            If Not Me.InvokeRequired Then Application.DoEvents()
            imgMap.Dispose()
            bmpMap.Dispose()
            pMSPaint = Process.Start("mspaint", OpenFD.FileName)
            pMSPaint.WaitForExit()
            imgMap = Image.FromFile(OpenFD.FileName)
            myMap.Image = imgMap
            bmpMap = Bitmap.FromFile(OpenFD.FileName)
            myMap.Height = imgMap.Height
            myMap.Width = imgMap.Width
            Map_SizeX = imgMap.Width
            Map_SizeY = imgMap.Height
            ReDim byteNavigationMap(Map_SizeX, Map_SizeY)
            ReDim intPathArray(Map_SizeX, Map_SizeY)
            System.GC.Collect()
            subConvertMapToArray()
        End If
        If Not Me.InvokeRequired Then Application.DoEvents()

        ' After an edit, myMap takes the image's own height, so the zoom becomes Map_SizeY /
        ' Map_SizeY = 1. After a cancel, the zoom is recomputed from the current sizes.
        sngZoom = myMap.Height / Map_SizeY
        subRedraw(tbpBotPose)
        Application.DoEvents()
    End Sub

    Public Sub mnuOpenMap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        On Error Resume Next
        Dim intResult As Integer
        OpenFD.Title = "Open a New Map"
        OpenFD.Filter = "BitMap Files(*.bmp)|*.bmp"
        intResult = OpenFD.ShowDialog()
        ' Loading and setup of the chosen bitmap are left entirely to subOpenMap.
        If intResult <> vbCancel Then subOpenMap(OpenFD.FileName)
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.MouseUp
        On Error Resume Next
        Dim intResult As Integer
        Dim sfdSaveFileDialog As SaveFileDialog = New SaveFileDialog
        sfdSaveFileDialog.Title = "Save a copy of the map"
        sfdSaveFileDialog.Filter = "BitMap Files(*.bmp)|*.bmp"
        intResult = sfdSaveFileDialog.ShowDialog()
        ' Saves bmpMap in BMP format. A cancel skips the save, but the map is still redrawn.
        If intResult <> vbCancel Then bmpMap.Save(sfdSaveFileDialog.FileName, Imaging.ImageFormat.Bmp) 'User chose Yes.
        subRedraw(tbpBotPose)
        Application.DoEvents()
    End Sub

End Class
