' Startup and repainting for the main robot map form. Load warns if the log exceeds ten million
' bytes, fills the units menu, loads settings, starts the worker threads, opens the map and draws
' once. Shown then sets range-finder limits, the default camera resolution, landmark dialog limits
' from the map size and which helper forms are visible. It also arms a one-minute watchdog, sends
' opening commands over each link, converts the map to an array and redraws. subRedraw is the
' shared repaint: it updates text, toggle borders, the map and the bot, plus dock and path marks
' while the bot is still.
Option Strict Off

Imports Emgu


Partial Public Class GotABotClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loaded while the form is constructed, from the working directory; Image.FromFile throws if
    ''' the file is absent, so the form cannot be created without it.
    ''' </summary>
    Friend imgMap As System.Drawing.Image = System.Drawing.Image.FromFile("GotABot_Map.bmp")
    ''' <summary>
    ''' Fixed at 1024 by 1024 whatever size the loaded map is.
    ''' </summary>
    Friend bmpMap As Bitmap = New Drawing.Bitmap(1024, 1024)


    ''' <summary>
    ''' Field initializers run in declaration order, so imgMap must stay declared above these two.
    ''' </summary>
    Friend Map_SizeX As Integer = imgMap.Width
    Friend Map_SizeY As Integer = imgMap.Height

    Dim boolMouseDown As Boolean = False


    ''' <summary>
    ''' Holds boolSettingsChanged while subRedraw copies the view flags, so the flag ends as it was.
    ''' </summary>
    Dim boolSettingsChangedTemp As Boolean = False

    Dim boolManualControl As Boolean = False


    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim fi As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo("GotABot_Log.txt")
        ' Reading Length throws for a file that does not exist, so it is only read after Dir finds
        ' the log.
        If Dir("GotABot_Log.txt") <> "" Then
            If fi.Length > 10000000 Then MsgBox(" GotABot_Log.txt is growing excessively large.  Please start a new log file")
        End If

        ''fill in the menu items
        mnuMapUnits.Items.Add("inch")
        mnuMapUnits.Items.Add("cm")


        ' Settings are loaded before the threads start and before the first redraw.
        modSettings.LoadSettings("GotABot_Settings.xml")


        modThreadControl.Start_Threads()
        subOpenMap("GotABot_Map.bmp")
        Text = "GOTABOT" & "       (" & My.Application.Info.Version.ToString & ")"

        subRedraw(tbpBotPose)

        Application.DoEvents()

    End Sub

    Public Sub subInitialize(sender As Object, e As EventArgs) Handles Me.Shown


        ' Any step that fails, such as a link that does not answer, is skipped and the rest of
        ' startup still runs.
        On Error Resume Next

        Dim X As Integer

        For X = 0 To UBound(trfRangeFinders)
            trfRangeFinders(X).sngMaxRange = constIR_MaxRange

        Next

        ' An X of zero is taken as unset and replaced with 640 by 480.
        If ticCameraResolution.X = 0 Then
            ticCameraResolution.X = 640
            ticCameraResolution.Y = 480
        End If

        subBotSpeedCalculations()


        ' Caps the landmark editor's up-down controls at the map's pixel size, so positions and
        ' valid areas cannot be entered beyond the map.
        frmLandMarkEdit.UpDnLocX.Maximum = imgMap.Width
        frmLandMarkEdit.UpDnLocY.Maximum = imgMap.Height
        frmLandMarkEdit.UpDnValidX.Maximum = imgMap.Width
        frmLandMarkEdit.UpDnValidY.Maximum = imgMap.Height
        frmLandMarkEdit.UpDnValidWidth.Maximum = imgMap.Width
        frmLandMarkEdit.UpDnValidHeight.Maximum = imgMap.Height


        boolStop = False

        frmRangeFinder.Visible = False
        frmPose.Visible = False

        frmDebug.Visible = boolViewDebug
        frmLandMarkEdit.Visible = boolViewLM
        frmLM_Image.Visible = False

        frmRangeFinder.Visible = False
        boolRangersAreEnabled = frmRangeFinder.ftnRangersAreEnabled


        ' The expected orientation starts equal to the current pose, so the first move is compared
        ' against where the bot already points.
        sngExpectedOrientationAfterMove = tbpBotPose.Orientation


        subEndImageRecognition()  ''** can't remember why I put this in

        boolSettingsChanged = False

        If boolEnableGotAGlyph = True And ProcessesRunning("GotAGlyph") = 0 Then

            System.Diagnostics.Process.Start(Environment.CurrentDirectory & "\GotAGlyph\GotAGlyph.exe", "")


        End If

        ' 60000 ms, so the watchdog fires once a minute.
        timerWatchDog.Interval = 60000
        timerWatchDog.Enabled = True


        subInitializeKinectBeams()

        ftnTransmitGotAKinect("set sensor on ", "OK", 1000)

        ftnSendCommand("stop")  ''just to be sure

        ftnGotAGlyph_Communicate("glyph", ">", 500)  ''for debugging

        ftnLRCC_Communicate("events" & vbCrLf, "OK", 1000)

        ftnSendCommand("battery")

        AboutBox1.LabelVer.Text = "Version " & My.Application.Info.Version.ToString

        subConvertMapToArray()

        strStatusDriving = "Waiting for command "


        ftnSendCommand("play phrase 'Ready'")


        Application.DoEvents()
        subRedraw(tbpBotPose)


    End Sub



    Sub subRedraw(tbpBotPose As typeBotPose)

        'if we are called from another thread  we have to use Invoke to update the main form


        On Error Resume Next

        ' A call from another thread returns without drawing, so only the UI thread ever repaints.
        If myMap.InvokeRequired = True Then Exit Sub


        If boolAllowRoboRealmToControlBot = True And boolAllowRRToControlBotIsActive = False Then
            modIF_RoboRealm_AClient.AllowRRToControlBot()

        End If


        If Me.WindowState <> FormWindowState.Minimized Then


            ' Keeps the form no larger than the primary screen unless it is minimized.
            If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width
            If Me.Height > Screen.PrimaryScreen.Bounds.Height Then Me.Height = Screen.PrimaryScreen.Bounds.Height


        End If

        subLoadImage()

        subUpdateAllText(tbpBotPose)

        ' Each toggle picture shows its state with a sunken border while active.
        If mnuPlaceBot.Checked Then
            picBot.BorderStyle = BorderStyle.Fixed3D
        Else
            picBot.BorderStyle = BorderStyle.None
        End If

        If mnuPlaceDestination.Checked Then
            picDestination.BorderStyle = BorderStyle.Fixed3D
        Else
            picDestination.BorderStyle = BorderStyle.None
        End If

        If boolStop Then
            picStop.BorderStyle = BorderStyle.Fixed3D
        Else
            picStop.BorderStyle = BorderStyle.None
        End If

        If boolPause Then
            picPause.BorderStyle = BorderStyle.Fixed3D
        Else
            picPause.BorderStyle = BorderStyle.None
        End If

        Me.Refresh()
        ' Under Mono the form's Refresh leaves the map's repaint queued; painted later it would
        ' wipe the marks drawn below, so the map is painted now.
        myMap.Update()

        ' The bot is drawn after the map has painted, so it lands on top.
        subDrawBot(tbpBotPose)

        If boolBotIsMoving = False Then
            ' These visibility copies only happen while the bot is still.
            boolViewDebug = frmDebug.Visible

            boolSettingsChangedTemp = boolSettingsChanged

            boolViewLM = frmLandMarkEdit.Visible

            boolSettingsChanged = boolSettingsChangedTemp


            ' The dock circle and path are drawn last so the redraw above does not cover them.
            If boolDock Then subDrawSmallPurpleCircle(tmcDock)
            If boolDrivingToDestination Then subShowPath(tmcDestination)

        End If
        ' Focus returns to the map only while the bot is still.
        If boolBotIsMoving = False Then myMap.Select()

        Application.DoEvents()

        ' A full garbage collection is forced after every redraw.
        GC.Collect()

    End Sub

    Sub subUpdateAllText(tbpBotPose As typeBotPose)
        On Error Resume Next

        If Me.InvokeRequired = True Then

            Exit Sub

        End If


        ' NumericUpDown.Value throws when the value is outside the control's range; On Error
        ' Resume Next then skips only that assignment.
        updnOrientation.Value = tbpBotPose.Orientation

        subUpdateStatusLine()


        If frmDebug.Visible Then
            frmDebug.updnLocationX.Value = tbpBotPose.Location.X
            frmDebug.updnLocationY.Value = tbpBotPose.Location.Y
            frmDebug.updnOrientation.Value = tbpBotPose.Orientation
            frmDebug.updnUncertaintyX.Value = tbpBotPose.LocationUncertainty.X
            frmDebug.updnUncertaintyY.Value = tbpBotPose.LocationUncertainty.Y
            frmDebug.updnOrientationUncertainty.Value = tbpBotPose.OrientationUncertainty
            frmDebug.Refresh()
        End If

        If frmPose.Visible Then

            frmPose.updnLocationX.Value = tbpBotPose.Location.X
            frmPose.updnLocationY.Value = tbpBotPose.Location.Y
            frmPose.updnOrientation.Value = tbpBotPose.Orientation
            frmPose.updnUncertaintyX.Value = tbpBotPose.LocationUncertainty.X
            frmPose.updnUncertaintyY.Value = tbpBotPose.LocationUncertainty.Y
            frmPose.updnOrientationUncertainty.Value = tbpBotPose.OrientationUncertainty
            frmPose.Refresh()

        End If

        Application.DoEvents()
    End Sub

    Sub subUpdateStatusLine()
        On Error Resume Next


        If Me.InvokeRequired Then
            Exit Sub
        End If


        ' The laptop text is updated only when the percentage differs from 999; otherwise the
        ' previous text is kept.
        If sngLaptopBatteryPercent <> 999 Then

            strStatusLaptopVoltage = "Laptop: " & sngLaptopBatteryPercent.ToString & "%"
        End If


        ' Connected is true only when the link is both enabled and connected; the ElseIf covers
        ' every other case.
        If (boolEnableLocalRCC = True) And classLRCCClient.Connected = True Then
            boolLocalRCCConnected = True
        ElseIf (boolEnableLocalRCC = False) Or (classLRCCClient.Connected = False) Then
            boolLocalRCCConnected = False
        End If

        If ((boolRoboRealmBotSelected Or boolEnableLocalRR) = True) And classRoboRealmClient.Connected = True Then
            boolRRConnected = True
        ElseIf ((boolRoboRealmBotSelected Or boolEnableLocalRR) = False) Or (classRoboRealmClient.Connected = False) Then
            boolRRConnected = False
        End If

        strStatusCommunications = "Comms: "
        If boolBotConnected Then
            strStatusCommunications += "Bot "

        End If

        If boolRRConnected Then
            strStatusCommunications += "RR "
        End If

        If boolLocalRCCConnected Then
            strStatusCommunications += "LRCC "
        End If

        If classAPI1Server.Connected Then

            strStatusCommunications += "API "
        End If

        If classAPI2Server.Connected Then

            strStatusCommunications += "API2 "
        End If

        If boolEnableGotAGlyph And classGotAGlyphClient.Connected Then
            strStatusCommunications += "Glyph "
        End If

        If classGotAKinectClient.Connected Then
            strStatusCommunications += "Kinect "
        End If


        ' The status line is built in fixed columns: driving text 0-39, comms 40-69, bot voltage
        ' 70-84, laptop 85-104, mouse 105-119, API message 120-149, map contents from 150 with no
        ' limit.
        Dim sbTemp As Text.StringBuilder

        sbTemp = New Text.StringBuilder(strStatusDriving)

        sbTemp.EnsureCapacity(191)

        ' Each field is padded with more spaces than its column needs, so the Remove count is
        ' never negative. Example: "Waiting for command " (20 chars) plus 45 spaces is 65, and
        ' cutting back to 40 leaves the text plus 20 spaces. Longer text is truncated at the
        ' column edge.
        sbTemp.Append("                                             ")
        sbTemp.Remove(40, sbTemp.Length - 40)

        sbTemp.Append(strStatusCommunications)
        sbTemp.Append("                                   ")
        sbTemp.Remove(70, sbTemp.Length - 70)

        sbTemp.Append(strStatusBotVoltage)
        sbTemp.Append("                 ")
        sbTemp.Remove(85, sbTemp.Length - 85)

        sbTemp.Append(strStatusLaptopVoltage)
        sbTemp.Append("                         ")
        sbTemp.Remove(105, sbTemp.Length - 105)

        sbTemp.Append(strStatusMouseCoordinates)
        sbTemp.Append("                    ")
        sbTemp.Remove(120, sbTemp.Length - 120)

        sbTemp.Append(strStatusAPIMessage)
        sbTemp.Append("                                             ")
        sbTemp.Remove(150, sbTemp.Length - 150)


        sbTemp.Append(strStatusMapContents)

        StatusDriving.Text = sbTemp.ToString


        ' The strip is made visible and enabled on every update.
        StatusStrip2.Visible = True
        StatusStrip2.Enabled = True
    End Sub


    Private Sub subSizeChanged(sender As Object, e As MouseEventArgs)
        ' A resize repaints using the current shared pose.
        subRedraw(tbpBotPose)

    End Sub


End Class
