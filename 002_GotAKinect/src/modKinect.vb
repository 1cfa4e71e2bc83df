' Drives one Kinect sensor in either a depth mode, which samples one row of each depth frame into
' a range array, or a colour mode, which runs Haar face detection on each frame and tilts the
' sensor toward the face nearest the horizontal centre. ftnKinectInitialized picks the first
' connected sensor and hands off to the enable routine named by strKinectStream; each enable
' routine stops the sensor, swaps the frame-ready handler, sets form controls and restarts through
' ftnKinectStart. Each depth pass also runs the accelerometer routines: ftnBumpDetect smooths
' readings and latches a collision flag, and ftnAccelerometerDistance integrates readings over
' elapsed time. Module flags keep a second frame from being processed while one is in progress,
' since the handlers pump messages with Application.DoEvents. subKinectStandby detaches and stops
' everything, or restores the current mode.
Imports Microsoft.Kinect
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports Emgu.Util
Imports System.Threading
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Module modKinect
    ''' <summary>
    ''' Time of the last integration step; ftnElapsedTime overwrites it with Now on every call, so
    ''' each step covers only the gap since the previous call.
    ''' </summary>
    Dim timeAccelerometerDistanceUpdated As DateTime
    ''' <summary>
    ''' Busy flag for the depth handler; subEnableDepthStream also clears it so depth frames are
    ''' accepted again after a mode switch.
    ''' </summary>
    Dim boolGetKinectDataRunning As Boolean = False
    ''' <summary>
    ''' Busy flag for the colour handler, held for the whole detection pass including its two 100 ms
    ''' sleeps.
    ''' </summary>
    Dim boolFaceInProgress As Boolean = False
    Dim cap As Capture
    ''' <summary>
    ''' Face classifier loaded by ftnKinectInitialized and used by every colour frame pass.
    ''' </summary>
    Dim haar As HaarCascade
    ''' <summary>
    ''' Holds the stream returned when colour mode starts the audio source.
    ''' </summary>
    Dim audioStream As IO.Stream
    ''' <summary>
    ''' Returns True only when the sensor ends up running. Once a sensor is assigned, the early
    ''' branch just restarts it if needed through ftnKinectStart, which is the path the depth
    ''' handler takes on every frame.
    ''' </summary>
    Public Function ftnKinectInitialized() As Boolean

        ' Any failing statement falls through to the next one, so with no sensor the Capture
        ' construction on sensor.UniqueKinectId raises and is skipped rather than leaving the
        ' function.
        On Error Resume Next

        ftnKinectInitialized = False

        If sensor Is Nothing = False Then
            ' already initialized
            ftnKinectInitialized = ftnKinectStart()
            Exit Function
        End If

        ' not initialized yet

        ' Look through all sensors and use the first connected one.
        ' This requires that a Kinect is connected at the time of app startup.
        ' To make your app robust against plug/unplug, 
        ' it is recommended to use KinectSensor.KinectSensors.StatusChanged event
        For Each availableSensor As KinectSensor In KinectSensor.KinectSensors
            If availableSensor.Status = KinectStatus.Connected Then
                ' Assigns the shared sensor field that the rest of the module reads as sensor.
                GotAKinect.sensor = availableSensor
                Exit For
            End If
        Next


        If sensor Is Nothing = False Then
            ' Only "Depth" selects depth mode; any other value, "Face" included, selects colour
            ' mode.
            If strKinectStream = "Depth" Then
                subEnableDepthStream()
            Else
                subEnableColorStream()
            End If

            ' The enable routines start the sensor themselves, so this only reports whether that
            ' start succeeded.
            ftnKinectInitialized = sensor.IsRunning
        Else
            frmGotAKinect.ToolStripStatusLabel1.ForeColor = Color.Red
            frmGotAKinect.ToolStripStatusLabel1.Text = "No available Kinect!"
        End If

        Application.DoEvents()
        ' Integrated state is reset: per ftnAccelerometerDistance, W and Y hold velocities, X and
        ' Z distances.
        tv4AccelerometerDistance.w = 0 : tv4AccelerometerDistance.x = 0 : tv4AccelerometerDistance.y = 0
        tv4AccelerometerDistance.z = 0
        ' The current smoothed average becomes the zero offset, so later distance integration
        ' measures motion relative to the pose at initialization.
        tv4AccelerometerOffset = tv4AccelerometerAverage
        Application.DoEvents()
        ' Restarts the time base so the first integration step does not span the whole start-up.
        timeAccelerometerDistanceUpdated = Now

        ' initialize face recognition parameters
        haar = New HaarCascade("haarcascade_frontalface_alt2.xml")
        cap = New Capture(sensor.UniqueKinectId)

    End Function

    ''' <summary>
    ''' Starts the sensor if needed, then polls IsRunning for up to 5 seconds while pumping
    ''' messages, stopping early when boolShutDown is set. The status label turns green or red to
    ''' match the result; with no sensor it returns False and leaves the label alone.
    ''' </summary>
    Public Function ftnKinectStart() As Boolean

        On Error Resume Next

        Const intStartTimeOut As Integer = 5000     ' milliseconds

        Dim dtmTimeOutExpires As DateTime

        ftnKinectStart = False

        If sensor Is Nothing Then Exit Function

        ' start it if not running
        If sensor.IsRunning = False Then
            sensor.Start()
        End If

        ' have a timeout loop if not running
        dtmTimeOutExpires = Now.AddMilliseconds(intStartTimeOut)
        Do Until sensor.IsRunning Or boolShutDown Or Now > dtmTimeOutExpires
            Application.DoEvents()
        Loop

        ftnKinectStart = sensor.IsRunning

        If ftnKinectStart Then
            frmGotAKinect.ToolStripStatusLabel1.ForeColor = Color.Green
            frmGotAKinect.ToolStripStatusLabel1.Text = "Operating."
        Else
            frmGotAKinect.ToolStripStatusLabel1.ForeColor = Color.Red
            frmGotAKinect.ToolStripStatusLabel1.Text = "Not running!"
        End If

    End Function


    ''' <summary>
    ''' Switches to depth mode: disables colour and audio, clears the range chart, stops the sensor,
    ''' swaps the frame handler, enables 640x480 depth and restarts. The depth handler's index
    ''' arithmetic depends on that 640-pixel width.
    ''' </summary>
    Public Sub subEnableDepthStream()

        On Error Resume Next

        If sensor Is Nothing = False And sensor.Status = KinectStatus.Connected Then

            ' set COLOR video stream OFF
            sensor.ColorStream.Disable()
            sensor.AudioSource.Stop()

            frmGotAKinect.ScanData2D.Enabled = False
            ' Chart updates are suspended while points are cleared and resumed further down once
            ' the stream is set up.
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.SuspendUpdates()
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.Clear()

            ' The sensor is stopped before streams and handlers change; ftnKinectStart below
            ' starts it again.
            If sensor.IsRunning Then
                sensor.Stop()
            End If

            ' initiate depth stream

            RemoveHandler sensor.ColorFrameReady, AddressOf subGetKinectColorData
            AddHandler sensor.DepthFrameReady, AddressOf subGetKinectDepthData

            sensor.DepthStream.Enable(DepthImageFormat.Resolution640x480Fps30)
            sensor.DepthStream.Range = DepthRange.Default

            boolGetKinectDataRunning = False

            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.ResumeUpdates()

            ' The Show Data checkbox decides whether the chart, the three accelerometer bars and
            ' their labels appear.
            frmGotAKinect.ScanData2D.Enabled = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.ScanData2D.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.ScanData2D.BringToFront()

            frmGotAKinect.proX.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.proY.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.proZ.Visible = frmGotAKinect.chkShowData.Checked

            frmGotAKinect.Label1.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.Label2.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.Label3.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.Label4.Visible = frmGotAKinect.chkShowData.Checked


            frmGotAKinect.picKinectColorStream.Visible = False
            frmGotAKinect.picKinectColorStream.SendToBack()

            frmGotAKinect.proSndDirection.Visible = False
            frmGotAKinect.Label5.Visible = False

            ' The handler accepts frames only while the mode is "Depth", so this must be set
            ' before the restart delivers frames.
            GotAKinect.strKinectStream = "Depth"
            ftnKinectStart()

            ' Tilt is set only after the restart, to a fixed 11 degrees.
            sensor.ElevationAngle = 11


        End If


    End Sub


    ''' <summary>
    ''' Switches to colour mode: disables depth, stops the sensor, enables 640x480 colour, attaches
    ''' the colour and audio-angle handlers, starts audio, hides the depth controls and restarts.
    ''' Face processing then runs in subGetKinectColorData.
    ''' </summary>
    Public Sub subEnableColorStream()

        On Error Resume Next
        Const intStartTimeOut As Integer = 3000     ' milliseconds

        Dim dtmTimeOutExpires As DateTime

        If sensor Is Nothing = False And sensor.Status = KinectStatus.Connected Then


            sensor.DepthStream.Disable()

            If sensor.IsRunning Then
                sensor.Stop()
            End If
            RemoveHandler sensor.DepthFrameReady, AddressOf subGetKinectDepthData

            frmGotAKinect.ScanData2D.Enabled = False
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.SuspendUpdates()
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.Clear()

            sensor.ColorStream.Enable(ColorImageFormat.RgbResolution640x480Fps30)

            ' have a timeout loop if not running
            dtmTimeOutExpires = Now.AddMilliseconds(intStartTimeOut)
            Do Until sensor.IsRunning Or boolShutDown Or Now > dtmTimeOutExpires
                Application.DoEvents()
            Loop

            AddHandler sensor.ColorFrameReady, AddressOf subGetKinectColorData

            AddHandler sensor.AudioSource.BeamAngleChanged, AddressOf subAudioSourceBeamChanged
            AddHandler sensor.AudioSource.SoundSourceAngleChanged, AddressOf subAudioSourceSoundSourceAngleChanged
            ' Starting the audio source is what lets the sound-source angle events drive
            ' proSndDirection.
            audioStream = sensor.AudioSource.Start()

            ' The shared face-reply flag is cleared each time colour mode is entered.
            boolFaceReplyInProgress = False

            frmGotAKinect.ScanData2D.Enabled = False
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.SuspendUpdates()
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.Clear()

            frmGotAKinect.ScanData2D.Visible = False
            frmGotAKinect.ScanData2D.SendToBack()

            frmGotAKinect.proX.Visible = False
            frmGotAKinect.proY.Visible = False
            frmGotAKinect.proZ.Visible = False

            frmGotAKinect.Label1.Visible = False
            frmGotAKinect.Label2.Visible = False
            frmGotAKinect.Label3.Visible = False
            frmGotAKinect.Label4.Visible = False

            frmGotAKinect.picKinectColorStream.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.picKinectColorStream.BringToFront()
            frmGotAKinect.proSndDirection.Visible = frmGotAKinect.chkShowData.Checked
            frmGotAKinect.Label5.Visible = frmGotAKinect.chkShowData.Checked
            ' The colour handler processes frames only while the mode is "Face".
            GotAKinect.strKinectStream = "Face"

            ftnKinectStart()

        End If

    End Sub
    ''' <summary>
    ''' Handles each depth frame when no pass is in progress and the mode is "Depth". It samples one
    ''' row into intScanVectors, publishes them as a space-separated string in strGetScanResults,
    ''' signals evntVectorsAreFresh, then runs bump detection, distance integration and the chart
    ''' refresh.
    ''' </summary>
    Public Sub subGetKinectDepthData(ByVal sender As Object, ByVal e As DepthImageFrameReadyEventArgs)

        On Error Resume Next
        If Not boolGetKinectDataRunning And strKinectStream = "Depth" Then

            boolGetKinectDataRunning = True

            If ftnKinectInitialized() Then


                ' The scale can be fractional: with 48 vectors it is 13.333, the offset is
                ' CInt(204800 + 6.667) = 204807, and sample 1 reads Int(204807 + 13.333) = 204820.
                Dim sngDepthLookupScale As Single = CSng(640 / intNumberScanVectors)
                ' 204800 = 320 * 640, the first pixel of row 320 in a 640-wide frame. Each sample is
                ' the middle of its sector of the row. Example: with 64 vectors the offset is 204800 +
                ' 5 = 204805, and the scale is 10.
                Dim sngDepthIndexOffset As Integer = CInt(204800 + 320 / intNumberScanVectors)
                Dim strTemp As String


                Using DepthImageFrame As DepthImageFrame = e.OpenDepthImageFrame()
                    If DepthImageFrame IsNot Nothing Then

                        strTemp = ""

                        ' Copy the pixel data from the image to a temporary array
                        Dim pixelData(DepthImageFrame.PixelDataLength - 1) As DepthImagePixel
                        ' The whole frame is copied even though only one row is sampled.
                        DepthImageFrame.CopyDepthImagePixelDataTo(pixelData)
                        Dim sngA As Short
                        ' sample the depth across the frame
                        For sngA = 0 To intNumberScanVectors - 1
                            ' The array is filled from the end, so slot 0 holds the rightmost
                            ' sample. Example with 64 vectors: a=63 reads index 204805 + 630 =
                            ' 205435, which is row 320, column 635.
                            intScanVectors(intNumberScanVectors - sngA - 1) = pixelData(Int(sngDepthIndexOffset + sngA * sngDepthLookupScale)).Depth
                        Next sngA
                        Application.DoEvents()

                        ' show the current range data array

                        For sngA = 0 To intNumberScanVectors - 1
                            ' Builds text such as "812 790 " in slot order, with a trailing space.
                            strTemp = strTemp & intScanVectors(sngA).ToString & " "
                        Next sngA
                        Application.DoEvents()

                        ' give the output for the remote command
                        strGetScanResults = strTemp
                        ' Lets any waiter on evntVectorsAreFresh know strGetScanResults now holds
                        ' a new scan.
                        evntVectorsAreFresh.Set()
                        DepthImageFrame.Dispose()

                    Else
                        ' An empty frame gives the text " nothing " and does not set the event.
                        strGetScanResults = " nothing "
                    End If


                End Using

                Application.DoEvents()

                ' show the current accelerometer data and bump detect, if Boolean enabled
                ftnBumpDetect()
                ftnAccelerometerDistance()
                Application.DoEvents()
                subShowData()

            End If

        Else
            ' A frame skipped by the guard leaves the flag to the pass that set it.
            Exit Sub
        End If

        ' The guard flag is cleared when the pass that set it ends.
        boolGetKinectDataRunning = False

    End Sub
    ''' <summary>
    ''' Handles each colour frame when no pass is in progress, the sensor is running and connected,
    ''' the mode is "Face" and a frame was delivered. The frame becomes a Bitmap, then an Emgu
    ''' image; faces found in its grayscale copy are recorded as centre points in tfcFaceCoordinate
    ''' and drawn in green, and the sensor tilts toward the chosen face.
    ''' </summary>
    Public Sub subGetKinectColorData(ByVal sender As Object, ByVal e As ColorImageFrameReadyEventArgs)

        On Error Resume Next
        ' let frmGotAKinect reply to a face request

        ' The frame is opened once and disposed on every path, so the sensor can reuse its buffer.
        Dim frmColorFrame As ColorImageFrame = e.OpenColorImageFrame()
        If Not boolFaceInProgress And sensor.IsRunning And strKinectStream = "Face" And frmColorFrame IsNot Nothing And sensor.Status = KinectStatus.Connected Then
            boolFaceInProgress = True

            Dim bmpColorFrame As Bitmap
            Dim sngTiltOffsetDegrees As Integer
            Dim intFaceIndex As Integer = 0
            ' ftnImageFrameToBmp disposes the frame it is given before returning.
            bmpColorFrame = ftnImageFrameToBmp(frmColorFrame)
            e.OpenColorImageFrame.Dispose()

            Dim tfcFaceCenter As typeFaceCoordinate

            Using imgFrame As Image(Of Bgr, Byte) = New Image(Of Bgr, Byte)(bmpColorFrame)
                If Not imgFrame Is Nothing Then
                    Dim Faces As Emgu.CV.Structure.MCvAvgComp()
                    Dim Convertedimage As Image(Of Gray, Byte) = imgFrame.Convert(Of Gray, Byte)()
                    Dim intFaceCounter As Integer
                    Dim F As Emgu.CV.Structure.MCvAvgComp
                    'clear previous face coordinates
                    For intFaceCounter = 0 To UBound(tfcFaceCoordinate, 1)
                        tfcFaceCoordinate(intFaceCounter).X = 0
                        tfcFaceCoordinate(intFaceCounter).Y = 0
                    Next
                    ' Scale step 1.2, at least 4 neighbouring detections, Canny pruning and a
                    ' 20x20 pixel minimum face.
                    Faces = haar.Detect(Convertedimage, 1.2, 4, CvEnum.HAAR_DETECTION_TYPE.DO_CANNY_PRUNING, New Size(20, 20))
                    If Not Faces Is Nothing Then
                        For Each F In Faces
                            ' Stores the rectangle centre, e.g. X 300 and width 40 give 320.
                            tfcFaceCoordinate(intFaceIndex).X = CShort(F.rect.X + F.rect.Width / 2)
                            tfcFaceCoordinate(intFaceIndex).Y = CShort(F.rect.Y + F.rect.Height / 2)
                            ' The index stops at the last slot, so surplus faces overwrite it:
                            ' with an upper bound of 3 and five faces, faces 4 and 5 both land in
                            ' slot 3 and the index stays 3.
                            If intFaceIndex < UBound(tfcFaceCoordinate, 1) Then intFaceIndex += 1
                            imgFrame.Draw(F.rect, New Bgr(Color.Green), 3)
                        Next
                    End If

                    ' ToBitmap gives the picture box a new Bitmap that includes the drawn
                    ' rectangles.
                    frmGotAKinect.picKinectColorStream.Image = imgFrame.ToBitmap

                    Convertedimage.Dispose()

                End If
                imgFrame.Dispose()
            End Using

            ' we are done with the Bitmap
            bmpColorFrame.Dispose()
            ' Besides returning the nearest face, ftnFaceClosestToCenter copies it into slot 0.
            tfcFaceCenter = ftnFaceClosestToCenter()
            ' tilt the Kinect until the face is vertically centered
            strFaceLocationX = ftnFaceClosestToCenter().X
            ' With a vertical resolution of 480 and a face at Y 360, -42 * 120 / 480 = -10.5,
            ' which the Integer assignment rounds to -10. With no face the centre Y of 240 is
            ' returned, giving 0.
            sngTiltOffsetDegrees = -42 * (tfcFaceCenter.Y - 240) / intColorVerticalResolution

            ' Tilting needs at least one detected face.
            If intFaceIndex > 0 Then
                ' Offsets of 5 degrees or less are ignored, so small errors do not move the motor.
                If Math.Abs(sngTiltOffsetDegrees) > 5 Then
                    sensor.ElevationAngle = sensor.ElevationAngle + sngTiltOffsetDegrees
                End If
            End If

            ' Two 100 ms sleeps, pumping messages only on the UI thread, hold the busy flag at
            ' least 200 ms, so frames arriving meanwhile are skipped.
            Thread.Sleep(100)
            If frmGotAKinect.InvokeRequired = False Then
                Application.DoEvents()
            End If
            Thread.Sleep(100)
            If frmGotAKinect.InvokeRequired = False Then
                Application.DoEvents()
            End If
            boolFaceInProgress = False

        End If
        ' A skipped frame is released here; a used one was already disposed by ftnImageFrameToBmp.
        frmColorFrame.Dispose()

    End Sub


    ''' <summary>
    ''' Copies the frame's raw bytes straight into a 32 bits per pixel Bitmap. The copy assumes the
    ''' frame's 4-byte pixels and the bitmap rows line up exactly, which holds for 640 pixels at
    ''' 2560 bytes per row. The frame is disposed before returning, so callers must not use it
    ''' afterwards.
    ''' </summary>
    Private Function ftnImageFrameToBmp(Image As ColorImageFrame) As Bitmap
        Dim pixelData As Byte() = New Byte(Image.PixelDataLength - 1) {}
        Image.CopyPixelDataTo(pixelData)

        ' Create a blank new bitmap using the image dimensions.
        Dim bmap As New Bitmap(Image.Width, Image.Height, PixelFormat.Format32bppRgb)

        ' Access the pixels of the bitmap for writing.
        Dim bmapdata As BitmapData = bmap.LockBits(New Rectangle(0, 0, Image.Width, Image.Height), ImageLockMode.WriteOnly, bmap.PixelFormat)

        ' Get the memory pointer to the bitmap pixel memory buffer
        Dim ptr As IntPtr = bmapdata.Scan0

        ' Copy the converted RGB pixels to the bitmap
        Marshal.Copy(pixelData, 0, ptr, Image.PixelDataLength)

        ' The bits must be unlocked before the Bitmap is drawn or converted.
        bmap.UnlockBits(bmapdata)

        ' we are done with the Image frame data
        ftnImageFrameToBmp = bmap
        Image.Dispose()

    End Function


    ''' <summary>
    ''' Measures each slot's horizontal distance from the frame centre and keeps the smallest in
    ''' slot 0 of the shared array, overwriting it. Example at width 640: faces at X 100 and 400
    ''' give distances 220 and 80, so 400's coordinate wins.
    ''' </summary>
    Public Function ftnFaceClosestToCenter() As typeFaceCoordinate
        On Error Resume Next
        Dim intDeltas() As Integer, intCenterX As Integer, intCenterY As Integer
        ReDim intDeltas(UBound(tfcFaceCoordinate, 1))
        ' An empty slot's distance equals intCenterX, the largest a face inside the frame can
        ' have, and ties never replace slot 0, so an empty slot never beats a real face.
        intCenterX = intColorHorizontalResolution / 2
        intCenterY = intColorVerticalResolution / 2
        Dim intA As Integer, intB As Integer

        For intA = 0 To UBound(tfcFaceCoordinate, 1)
            ' get the horizontal distance from center of frame to X
            intDeltas(intA) = Math.Abs(intCenterX - tfcFaceCoordinate(intA).X)
        Next

        ' find the lowest delta and save those coordinates, then return them
        For intB = 1 To UBound(tfcFaceCoordinate, 1)
            If intDeltas(0) > intDeltas(intB) Then
                tfcFaceCoordinate(0) = tfcFaceCoordinate(intB)
                intDeltas(0) = intDeltas(intB)
            End If

        Next
        ' A nonzero X counts as True; if every slot is empty the frame centre, e.g. (320, 240), is
        ' returned so no tilt follows.
        If tfcFaceCoordinate(0).X Then
            ftnFaceClosestToCenter = tfcFaceCoordinate(0)
        Else
            ftnFaceClosestToCenter.X = intCenterX
            ftnFaceClosestToCenter.Y = intCenterY
        End If

    End Function

    ''' <summary>
    ''' Redraws the range chart from intScanVectors, slot index against depth, and sets the three
    ''' accelerometer bars, doing nothing while Show Data is unchecked. Any exception, such as a
    ''' value a bar rejects, ends the routine through the empty Catch.
    ''' </summary>
    Public Sub subShowData()

        Try

            If frmGotAKinect.chkShowData.Checked = False Then Exit Sub


            Dim cstrItems(intNumberScanVectors - 1) As CStringItem
            Dim shtA As Int16, shtB As Int16

            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.SuspendUpdates()
            frmGotAKinect.ScanData2D.Enabled = False
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.Clear()

            For shtA = 0 To intNumberScanVectors - 1
                cstrItems(intNumberScanVectors - shtA - 1) = New CStringItem(intScanVectors(intNumberScanVectors - shtA - 1).ToString)
            Next shtA

            Application.DoEvents()
            For shtB = 0 To intNumberScanVectors - 1
                frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.AddXY(shtB, intScanVectors(shtB))
            Next shtB
            Application.DoEvents()

            ' show resulting array on 2d depth screen

            frmGotAKinect.ScanData2D.Enabled = True
            frmGotAKinect.ScanData2D.Series("KinectRangeData").Points.ResumeUpdates()
            frmGotAKinect.ScanData2D.ResetAutoValues()

            ' Maps -1 to 1 onto 0 to 200, e.g. an average X of 0.25 gives 125.
            frmGotAKinect.proX.Value = (tv4AccelerometerAverage.X + 1) * 100
            frmGotAKinect.proY.Value = (tv4AccelerometerAverage.Y + 1) * 100
            frmGotAKinect.proZ.Value = (tv4AccelerometerAverage.Z + 1) * 100


        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Samples row 320 into intScanVectors in reverse order like the depth handler, but publishes
    ''' no string and sets no event.
    ''' </summary>
    Public Sub subGetKinectSkeletonData(ByVal sender As Object, ByVal e As DepthImageFrameReadyEventArgs)

        On Error Resume Next
        Dim cstrItems(intNumberScanVectors - 1) As CStringItem
        Dim intA As Int32

        Using DepthImageFrame As DepthImageFrame = e.OpenDepthImageFrame()

            If Not (DepthImageFrame Is Nothing) Then

                ' Copy the pixel data from the image to a temporary array
                Dim pixelData(DepthImageFrame.PixelDataLength - 1) As DepthImagePixel
                DepthImageFrame.CopyDepthImagePixelDataTo(pixelData)

                ' With 64 vectors, sample 0 reads 204795, which is row 319, column 635, because
                ' the half step runs back past the start of row 320.
                For intA = 0 To intNumberScanVectors - 1
                    ' The depth handler's sampling less a half step. With 64 vectors, index = 204800 +
                    ' 10a - 5, where the depth handler reads 204805 + 10a.
                    intScanVectors(intNumberScanVectors - intA - 1) = _
                                            pixelData(Int(204800 + intA _
                                            * 640 / intNumberScanVectors _
                                            - 640 / intNumberScanVectors / 2)).Depth
                    cstrItems(intNumberScanVectors - intA - 1) = New CStringItem(intScanVectors(intNumberScanVectors - intA - 1).ToString)

                Next intA

            End If
        End Using

    End Sub

    ''' <summary>
    ''' Dead-reckons motion while accelerometer use or Show Data is on. Over each elapsed step,
    ''' offset-corrected Z acceleration updates velocity Y, then distance Z; X acceleration updates
    ''' velocity W, then distance X. Example: a step of 0.1 s with dblZ 0.2 from rest gives Y 0.02
    ''' and adds 980.6 * (0.002 + 0.001) = 2.94 to Z.
    ''' </summary>
    Public Function ftnAccelerometerDistance() As typeVector4
        On Error Resume Next

        'accelerometer distance
        If boolAccelerometerEnable = False Then
            If frmGotAKinect.chkShowData.Checked = False Then Exit Function
        End If

        Dim sngInc As Single
        Dim sngIncSqr As Single
        Dim dblZ As Double
        Dim dblX As Double
        Dim tv4Temp As Vector4
        ' This call also resets the stored timestamp to Now.
        sngInc = ftnElapsedTime(timeAccelerometerDistanceUpdated)

        ' do not let huge time gap occur due to screen drag or popup
        If sngInc > 1 Then sngInc = 0

        ' calculate the squares for the accelerometer computations
        sngIncSqr = sngInc * sngInc / 2

        ' get latest Z and X to evaluate, relative to the stored offset
        tv4Temp = sensor.AccelerometerGetCurrentReading()
        ' Readings within 0.1 of the offset are treated as zero so sensor noise does not
        ' accumulate into distance.
        dblZ = -(tv4Temp.Z - tv4AccelerometerOffset.Z) : If Math.Abs(dblZ) < 0.1 Then dblZ = 0
        tv4Temp = sensor.AccelerometerGetCurrentReading()
        dblX = (tv4Temp.X - tv4AccelerometerOffset.X) : If Math.Abs(dblX) < 0.1 Then dblX = 0

        'Z = 1/2 * A * T^2 + V * T     where Z and V are distance and velocity
        tv4AccelerometerDistance.Y = tv4AccelerometerDistance.Y + sngInc * dblZ
        ' Velocity is kept in g times seconds; 980.6 converts g to centimetres per second squared,
        ' so distance comes out in centimetres.
        tv4AccelerometerDistance.Z = tv4AccelerometerDistance.Z _
                                + 980.6 * (tv4AccelerometerDistance.Y * sngInc + dblZ * sngIncSqr)
        'X = 1/2 * A * T^2 + V * T     where X and W are distance and velocity
        tv4AccelerometerDistance.W = tv4AccelerometerDistance.W + sngInc * dblX
        tv4AccelerometerDistance.X = tv4AccelerometerDistance.X _
                                + 980.6 * (tv4AccelerometerDistance.W * sngInc + dblX * sngIncSqr)

        ftnAccelerometerDistance = tv4AccelerometerDistance

    End Function
    ''' <summary>
    ''' Latches a collision: once boolCollisionDetected is True the smoothing stops and True keeps
    ''' being returned, and nothing in this module clears it.
    ''' </summary>
    Public Function ftnBumpDetect() As Boolean

        On Error Resume Next

        'bumpdetect trigger
        If Not boolCollisionDetected And (boolBumpEnable Or frmGotAKinect.chkShowData.Checked) Then

            Dim tv4Temp As typeVector4
            tv4Temp = ftnAccelerometerData()

            ' Each reading carries a weight of one quarter: from an average of 0, readings of 0.8
            ' give 0.2, then 0.35.
            tv4AccelerometerAverage.X = (tv4AccelerometerAverage.X * 3 + tv4Temp.X) / 4
            tv4AccelerometerAverage.Y = (tv4AccelerometerAverage.Y * 3 + tv4Temp.Y) / 4
            tv4AccelerometerAverage.Z = (tv4AccelerometerAverage.Z * 3 + tv4Temp.Z) / 4

            ' Fires when Y stays near zero while Z exceeds the trigger or X exceeds half of it;
            ' with a trigger of 0.3, Y 0.05 and Z 0.4 fire, and so does X 0.2.
            If Math.Abs(tv4AccelerometerAverage.Y) < sngCollisionTrigger And (Math.Abs(tv4AccelerometerAverage.Z) > sngCollisionTrigger Or Math.Abs(tv4AccelerometerAverage.X) > sngCollisionTrigger / 2) Then
                boolCollisionDetected = True
            End If

        End If

        ftnBumpDetect = boolCollisionDetected

    End Function
    ''' <summary>
    ''' Takes a separate reading for each axis and adds 1 to Y, so a level sensor reads near 0 on
    ''' that axis.
    ''' </summary>
    Public Function ftnAccelerometerData() As typeVector4

        On Error Resume Next
        Dim tv4Temp As Vector4

        tv4Temp = sensor.AccelerometerGetCurrentReading()
        ftnAccelerometerData.X = tv4Temp.X

        tv4Temp = sensor.AccelerometerGetCurrentReading()
        ftnAccelerometerData.Y = tv4Temp.Y + 1 '(1 is Standard gravity)

        tv4Temp = sensor.AccelerometerGetCurrentReading()
        ftnAccelerometerData.Z = tv4Temp.Z

    End Function

    ''' <summary>
    ''' True detaches every handler, disables the streams and audio, stops the sensor and waits up
    ''' to 5 seconds for it to stop. False re-enables the mode in strKinectStream and retries
    ''' initialization for up to 5 seconds. If boolShutDown is set, either path ends in a full
    ''' teardown.
    ''' </summary>
    Public Sub subKinectStandby(boolStandby As Boolean)

        On Error Resume Next

        Dim dtmUtimeOutWaiting As DateTime

        Const intStartTimeOut As Integer = 5000     ' milliseconds

        If sensor Is Nothing Then Exit Sub

        ' standby means shut down

        If boolStandby Then

            RemoveHandler sensor.AudioSource.BeamAngleChanged, AddressOf subAudioSourceBeamChanged
            RemoveHandler sensor.AudioSource.SoundSourceAngleChanged, AddressOf subAudioSourceSoundSourceAngleChanged
            RemoveHandler sensor.DepthFrameReady, AddressOf subGetKinectDepthData
            RemoveHandler sensor.ColorFrameReady, AddressOf subGetKinectColorData
            sensor.ColorStream.Disable()
            sensor.DepthStream.Disable()

            sensor.AudioSource.Stop()

            sensor.Stop()
            ' have a timeout loop if not running
            dtmUtimeOutWaiting = Now.AddMilliseconds(intStartTimeOut)
            Do Until sensor.IsRunning = False Or boolShutDown Or Now > dtmUtimeOutWaiting
                Application.DoEvents()
            Loop
        Else

            ' else restore

            If strKinectStream = "Depth" Then
                subEnableDepthStream()
            ElseIf strKinectStream = "Face" Then
                subEnableColorStream()
            End If

            ' have a timeout loop if not running

            dtmUtimeOutWaiting = Now.AddMilliseconds(intStartTimeOut)

            ' Each call can itself wait up to 5 seconds inside ftnKinectStart, so this loop can
            ' run longer than its own timeout.
            Do Until ftnKinectInitialized() Or boolShutDown Or Now > dtmUtimeOutWaiting
                Application.DoEvents()
            Loop

        End If

        If boolShutDown Then
            sensor.ColorStream.Disable()
            sensor.DepthStream.Disable()

            sensor.AudioSource.Stop()

            sensor.Stop()
            RemoveHandler sensor.AudioSource.BeamAngleChanged, AddressOf subAudioSourceBeamChanged
            RemoveHandler sensor.AudioSource.SoundSourceAngleChanged, AddressOf subAudioSourceSoundSourceAngleChanged

            RemoveHandler sensor.DepthFrameReady, AddressOf subGetKinectDepthData
            RemoveHandler sensor.ColorFrameReady, AddressOf subGetKinectColorData
            ' With the field cleared, the next ftnKinectInitialized searches the sensor list
            ' again.
            sensor = Nothing
        End If
    End Sub
    Private Sub subAudioSourceSoundSourceAngleChanged(sender As Object, e As SoundSourceAngleChangedEventArgs)
        ' The angle is negated before display, e.g. e.Angle 30 gives -30 and a bar value of 20.
        intAudioAngle = -e.Angle
        frmGotAKinect.proSndDirection.Value = 50 + intAudioAngle

    End Sub

    Private Sub subAudioSourceBeamChanged(sender As Object, e As BeamAngleChangedEventArgs)

    End Sub
    ''' <summary>
    ''' Returns seconds since timeOfStart, e.g. 250 ms gives 0.25, and negative gaps become 0.
    ''' Whatever start time is passed, the module timestamp is set to Now.
    ''' </summary>
    Public Function ftnElapsedTime(ByVal timeOfStart As DateTime) As Single
        On Error Resume Next
        Application.DoEvents()
        timeAccelerometerDistanceUpdated = Now
        ftnElapsedTime = Convert.ToSingle(timeAccelerometerDistanceUpdated.Subtract(timeOfStart).TotalMilliseconds.ToString) / 1000
        If ftnElapsedTime < 0 Then
            ftnElapsedTime = 0
        End If
    End Function
End Module
