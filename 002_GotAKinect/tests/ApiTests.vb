Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Kinect
Imports Xunit

' The API on port 9060, one command group at a time, as GotABot and other clients use it.
<Collection("GotAKinect")>
Public Class ApiTests
    Private ReadOnly kinect As KinectProgram

    Public Sub New(program As KinectProgram)
        kinect = program
    End Sub

    <Fact>
    Public Sub ScanSamplesTheMiddleOfEachSectorOfTheRow()
        ' The count asked for is used from the next frame on, so the second reply has 8 values.
        kinect.Ask("get 2Dscan 8")
        ' Sector k of 80 columns is sampled at its middle, 40 + 80k; slot 0 is the rightmost.
        Assert.Equal("scan 1600 1520 1440 1360 1280 1200 1120 1040 OK", kinect.Ask("get 2Dscan 8"))
    End Sub

    <Fact>
    Public Sub FaceModeFollowsTheFaceInTheColourFrames()
        File.Copy(Astronaut, KinectProgram.ColorFile, True)
        Try
            Assert.Equal(" sensor on OK", kinect.Ask("set sensor on face"))
            ' The photo is 512 wide, scaled to 640; the astronaut's face spans about columns 225-335.
            Assert.InRange(FaceColumn(250, 310), 250, 310)
            ' The photo mirrored, in a later frame: the face spans about columns 305-415.
            Using photo As New Bitmap(Astronaut)
                photo.RotateFlip(RotateFlipType.RotateNoneFlipX)
                photo.Save(MirroredFile, ImageFormat.Bmp)
            End Using
            File.Delete(KinectProgram.ColorFile)
            Assert.InRange(FaceColumn(330, 390), 330, 390)
        Finally
            File.Delete(KinectProgram.ColorFile)
            File.Delete(MirroredFile)
            kinect.Ask("set sensor on")
        End Try
    End Sub

    Private Const Astronaut As String = "/usr/lib/python3/dist-packages/skimage/data/astronaut.png"
    Private Const MirroredFile As String = "KinectColor.bmp"

    ''' <summary>The face column GotAKinect reports, asked until it lies from lo to hi (10 s at most).</summary>
    Private Function FaceColumn(lo As Double, hi As Double) As Double
        Dim x As Double
        ' 320 is the answer without a face, 320.001 the answer before the next colour frame.
        kinect.AskUntil("get face position", Function(r) Double.TryParse(r.Split(" "c)(1), NumberStyles.Float, CultureInfo.InvariantCulture, x) And x >= lo And x <= hi, 10)
        Return x
    End Function

    <Fact>
    Public Sub CollisionFollowsTheTriggerAndDistanceTheAcceleration()
        kinect.Ask("get accelerometer distance")
        Dim started As Date = Now
        ' A push of 0.6 g on Z (a bump at the front): below the shipped trigger of 0.8, over 0.5.
        File.WriteAllText(KinectProgram.AccelerometerFile, "0 -1 -0.6")
        Try
            Dim stillGood As String = kinect.AskUntil("get collision status", Function(r) r <> " good  OK" Or Now > started.AddSeconds(3), 4)
            Assert.Equal(" good  OK", stillGood)
            Dim reply As String = kinect.Ask("get accelerometer distance")
            Dim seconds As Double = (Now - started).TotalSeconds
            ' s = a t^2 / 2 cm (a = 0.6 * 980.6 cm/s^2), plus up to a t for steps of up to 1 s.
            Dim parts As String() = reply.Split(" "c)
            Assert.Equal("distance", parts(0))
            Assert.InRange(Double.Parse(parts(1)), 1, 0.6 * 980.6 * (seconds * seconds / 2 + seconds))
            Assert.Equal(" trigger OK", kinect.Ask("set trigger 0.5"))
            Assert.Equal("collisionfront OK", kinect.AskUntil("get collision status", Function(r) r <> " good  OK", 3))
        Finally
            File.WriteAllText(KinectProgram.AccelerometerFile, "0 -1 0")
            kinect.Ask("set trigger 0.8")
            kinect.Ask("get collision status")
        End Try
    End Sub

    <Fact>
    Public Sub LaptopBatteryIsReportedAsAFraction()
        Assert.Matches("^laptop battery [0-9.]+ OK$", kinect.Ask("get laptop battery"))
    End Sub

    <Fact>
    Public Sub SensorOffStopsTheScansAndOnRestartsThem()
        Assert.Equal(" sensor off OK", kinect.Ask("set sensor off"))
        Assert.Equal("scan timeout OK", kinect.Ask("get 2Dscan 8"))
        Assert.Equal(" sensor on OK", kinect.Ask("set sensor on"))
        Assert.StartsWith("scan 1", kinect.AskUntil("get 2Dscan 8", Function(r) r.StartsWith("scan 1"), 5))
    End Sub

    <Fact>
    Public Sub UnknownCommandsAreReported()
        Assert.Equal("ERROR  UNRECOGNIZED COMMAND", kinect.Ask("get nothing here"))
        ' After a receive time-out (a second without a command) the echo holds just the new line.
        Thread.Sleep(1200)
        Assert.Equal("ERROR  UNRECOGNIZED COMMAND:  (hello" & vbCrLf & ") OK", kinect.Ask("hello"))
    End Sub

    <Fact>
    Public Sub HelpListsTheCommands()
        Dim reply As String = kinect.Ask("help")
        Assert.StartsWith("VALID COMMANDS :", reply)
        Assert.Contains("    get voice command" & vbCrLf, reply)
        Assert.EndsWith(vbCrLf & "OK", reply)
    End Sub

    <Fact>
    Public Sub SecondClientIsServedSoonAfterTheFirstDisconnects()
        kinect.Ask("kinect keep alive")
        kinect.Disconnect()
        Dim started As Date = Now
        kinect.Connect()
        Assert.Equal(" alive OK", kinect.Ask("kinect keep alive"))
        ' The server sees the link closed at once, not only when the 5 s API watchdog times it out.
        Assert.InRange((Now - started).TotalSeconds, 0, 4.5)
    End Sub
End Class

' The window's keys and the sensor's frames, on GotAKinect's UI thread.
<Collection("GotAKinect")>
Public Class SensorTests
    Private ReadOnly kinect As KinectProgram

    Public Sub New(program As KinectProgram)
        kinect = program
    End Sub

    <Fact>
    Public Sub UpArrowWithoutASensorIsSkipped()
        kinect.OnUi(Sub()
                        Dim connected As KinectSensor = Global.GotAKinect.sensor
                        Global.GotAKinect.sensor = Nothing
                        Try
                            kinect.PressKey(Keys.Up)
                        Finally
                            Global.GotAKinect.sensor = connected
                        End Try
                    End Sub)
    End Sub

    <Fact>
    Public Sub DepthFramesArrivingDuringAPassAreSkipped()
        Dim sensor As KinectSensor = Global.GotAKinect.sensor
        Dim frameArgs As DepthImageFrameReadyEventArgs = Nothing
        Dim keep As EventHandler(Of DepthImageFrameReadyEventArgs) = Sub(s, e) frameArgs = e
        Dim handler As EventHandler(Of DepthImageFrameReadyEventArgs) = AddressOf Global.GotAKinect.modKinect.subGetKinectDepthData
        ' The sensor's frames are kept aside; the program gets only the frames sent below.
        kinect.OnUi(Sub()
                        AddHandler sensor.DepthFrameReady, keep
                        RemoveHandler sensor.DepthFrameReady, handler
                    End Sub)
        Try
            Thread.Sleep(1000)
            Assert.NotNull(frameArgs)
            ' Passes that ran (they leave scan results), by how deep they were nested.
            Dim intDepth As Integer, intPasses(3) As Integer
            Dim frame As Action = Sub()
                                      intDepth += 1
                                      Global.GotAKinect.strGetScanResults = Nothing
                                      handler(sensor, frameArgs)
                                      If Global.GotAKinect.strGetScanResults IsNot Nothing Then intPasses(intDepth) += 1
                                      intDepth -= 1
                                  End Sub
            ' A frame, and two more that arrive while it is processed, as at 30 frames a second.
            kinect.OnUi(Sub()
                            SynchronizationContext.Current.Post(Sub(s) frame(), Nothing)
                            SynchronizationContext.Current.Post(Sub(s) frame(), Nothing)
                            frame()
                        End Sub)
            Assert.Equal(1, intPasses(1))
            Assert.Equal(0, intPasses(2))
        Finally
            kinect.OnUi(Sub()
                            RemoveHandler sensor.DepthFrameReady, keep
                            AddHandler sensor.DepthFrameReady, handler
                        End Sub)
        End Try
    End Sub
End Class
