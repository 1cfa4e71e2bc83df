Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

' Voice commands as GotAKinect now composes them (its reply to "get voice command"), acted on by
' subVoiceParse with Simulated Movement on, and the link that brings them.
<Collection("GotABot")>
Public Class VoiceTests
    Public Sub New()
        subOpenShippedMap()
        boolSimulatedMovement = True
        boolStop = False
        boolSlam = False
        boolLookAtMe = False
        tbpBotPose = ftnPose(60, 45, 0)
    End Sub

    <Fact>
    Public Sub RightTurnWithItsMinusSignTurnsClockwise()
        subVoiceParse("command move -25 degrees OK" & vbCrLf)
        Assert.InRange(tbpBotPose.Orientation, 334, 336)
    End Sub

    <Fact>
    Public Sub CentimetersDriveThatDistance()
        ' The shipped map is in inches: 30 cm is 11.8.
        subVoiceParse("command move 30 cm OK" & vbCrLf)
        Assert.InRange(tbpBotPose.Location.X, 70, 73)
        Assert.Equal(45, tbpBotPose.Location.Y)
    End Sub

    <Fact>
    Public Sub CommaSetsTheDestination()
        ' GotAKinect ends a spoken destination with its unit word; the comma form wins over degrees.
        subVoiceParse("command move 64, 45 degrees OK" & vbCrLf)
        Assert.Equal(64, tmcDestination.X)
        Assert.Equal(45, tmcDestination.Y)
        Assert.True(ftnDistanceBetweenLocations(tbpBotPose.Location, tmcDestination) <= sngBotDiameter / 3)
    End Sub

    <Fact>
    Public Sub KinectLinkIsBuiltAgainAfterGotAKinectDropsIt()
        ' GotAKinect closes a link that stayed silent for 5 s (e.g. during a long move).
        Dim server As New TcpListener(IPAddress.Loopback, 9060)
        server.Start()
        Try
            Dim client As New modIF_GotAKinect_AClient.classGotAKinectClient
            Dim t As New Thread(AddressOf client.MainGotAKinect)
            t.IsBackground = True
            t.Start()
            server.AcceptTcpClient().Close()
            Dim deadline As Date = Now.AddSeconds(10)
            Do Until server.Pending() Or Now > deadline
                Thread.Sleep(100)
            Loop
            Assert.True(server.Pending(), "no new connection")
        Finally
            server.Stop()
        End Try
    End Sub
End Class
