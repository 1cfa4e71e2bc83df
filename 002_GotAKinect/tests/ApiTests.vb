Imports System.Globalization
Imports System.IO
Imports System.Threading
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
    Public Sub FaceModeReportsTheColumnOfTheFaceInTheColourFrame()
        ' The photo is 512 wide, scaled to 640; the astronaut's face spans about columns 225-335.
        File.Copy("/usr/lib/python3/dist-packages/skimage/data/astronaut.png", KinectProgram.ColorFile, True)
        Try
            Assert.Equal(" sensor on OK", kinect.Ask("set sensor on face"))
            ' 320 is the answer without a face, 320.001 the answer before the next colour frame.
            Dim reply As String = kinect.AskUntil("get face position",
                                                  Function(r) Not r.StartsWith("face 320") And r <> "face  0 OK", 10)
            Dim parts As String() = reply.Split(" "c)
            Assert.Equal("face", parts(0))
            Assert.InRange(Double.Parse(parts(1), CultureInfo.InvariantCulture), 250, 310)
        Finally
            File.Delete(KinectProgram.ColorFile)
            kinect.Ask("set sensor on")
        End Try
    End Sub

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
    Public Sub SecondClientIsServedAfterTheFirstDisconnects()
        kinect.Disconnect()
        kinect.Connect()
        Assert.Equal(" alive OK", kinect.Ask("kinect keep alive"))
    End Sub
End Class
