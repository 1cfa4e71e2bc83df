Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports Xunit

' The links to the control center on this PC (robot port + 200), GotAGlyph (9050), the vision
' program (6060) and GotAKinect (9060), each run by its client loop as Start_Threads runs it, against
' a small server here; and the recognized-objects queue the polling thread fills.
<Collection("GotABot")>
Public Class LinkTests
    ''' <summary>
    ''' Port used only by these tests; the local control-center stub listens at this port + 200,
    ''' that is 29100.
    ''' </summary>
    Const intRobotPort As Integer = 28900
    ''' <summary>
    ''' Shared because xUnit builds a new instance for each test, while each client loop must be
    ''' started only once per test run.
    ''' </summary>
    Private Shared ReadOnly lstStarted As New List(Of String)

    Public Sub New()
        ' Runs before each test and resets the stop and simulation flags that other tests may have
        ' set.
        subUseProgramFolder()
        boolStop = False
        boolSimulatedMovement = False
    End Sub

    ''' <summary>Starts a client loop once, unless Start_Threads (the API tests) already runs it.</summary>
    Private Shared Sub subStartClient(ByVal strName As String, ByVal tsLoop As ThreadStart)
        ' Reads the private static GotAKinectMainThread field of modThreadControl through
        ' reflection; a value there is taken to mean Start_Threads has run, and then no client
        ' loop is started here.
        If GetType(modThreadControl).GetField("GotAKinectMainThread", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing) IsNot Nothing Then Exit Sub
        ' Checked and recorded under one lock, so two tests cannot both start the same loop.
        SyncLock lstStarted
            If lstStarted.Contains(strName) Then Exit Sub
            lstStarted.Add(strName)
        End SyncLock
        Dim thdLoop As New Thread(tsLoop) With {.IsBackground = True}
        thdLoop.Start()
    End Sub

    ''' <summary>
    ''' Checks every 50 ms until the condition holds or the time runs out, then returns a last
    ''' check, so a condition met at the deadline still counts.
    ''' </summary>
    Private Shared Function ftnWaitFor(ByVal fnDone As Func(Of Boolean), ByVal intSeconds As Integer) As Boolean
        Dim dtEnd As DateTime = Now.AddSeconds(intSeconds)
        Do Until fnDone() Or Now > dtEnd : Thread.Sleep(50) : Loop
        Return fnDone()
    End Function

    ''' <summary>A line server: each line gets the chunks fnReply gives, written 20 ms apart; with no
    ''' fnReply every link is closed as soon as it is accepted.</summary>
    Private Class LineServer
        Implements IDisposable
        ''' <summary>
        ''' Holds every accepted link, including those closed at once, so intAccepted counts
        ''' connections: a value above 1 shows the client connected again.
        ''' </summary>
        Public ReadOnly lstClients As New List(Of TcpClient)
        Private ReadOnly lsnServer As TcpListener
        Private ReadOnly fnReply As Func(Of String, String())

        Public Sub New(ByVal intPort As Integer, Optional ByVal fnReply As Func(Of String, String()) = Nothing)
            Me.fnReply = fnReply
            lsnServer = New TcpListener(IPAddress.Loopback, intPort)
            lsnServer.Start()
            Dim thdAccept As New Thread(AddressOf subAccept) With {.IsBackground = True}
            thdAccept.Start()
        End Sub

        Public ReadOnly Property intAccepted As Integer
            Get
                SyncLock lstClients : Return lstClients.Count : End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Runs until Stop in Dispose makes AcceptTcpClient throw; the Catch then ends the thread.
        ''' </summary>
        Private Sub subAccept()
            Try
                Do
                    Dim tcpClient As TcpClient = lsnServer.AcceptTcpClient()
                    tcpClient.NoDelay = True
                    SyncLock lstClients : lstClients.Add(tcpClient) : End SyncLock
                    ' With no reply function, the link is closed as soon as it is accepted, as by
                    ' a server that drops its clients.
                    If fnReply Is Nothing Then
                        tcpClient.Close()
                    Else
                        ' Each client is served on its own background thread, so the accept loop
                        ' keeps running.
                        Dim thdServe As New Thread(Sub() subServe(tcpClient)) With {.IsBackground = True}
                        thdServe.Start()
                    End If
                Loop
            Catch ex As Exception
            End Try
        End Sub

        Private Sub subServe(ByVal tcpClient As TcpClient)
            Try
                Dim rdr As New StreamReader(tcpClient.GetStream(), Encoding.ASCII)
                Do
                    Dim strLine As String = rdr.ReadLine()
                    If strLine Is Nothing Then Exit Do
                    ' Blank lines get nothing; other lines are trimmed before fnReply sees them.
                    If strLine.Trim() = "" Then Continue Do
                    ' With NoDelay and a 20 ms pause between writes, the chunks reach the client
                    ' as separate reads, which checks that the client joins them.
                    For Each strChunk As String In fnReply(strLine.Trim())
                        Dim bytChunk() As Byte = Encoding.ASCII.GetBytes(strChunk)
                        tcpClient.GetStream().Write(bytChunk, 0, bytChunk.Length)
                        Thread.Sleep(20)
                    Next
                Loop
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>Closes the links it holds, as a server that drops its clients.</summary>
        Public Sub subDropClients()
            SyncLock lstClients
                ' Closing ends the serving thread's read with an exception, and the client sees
                ' its link drop.
                For Each tcpClient As TcpClient In lstClients : tcpClient.Close() : Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Stops listening first, so no client is accepted after the drop.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            lsnServer.Stop()
            subDropClients()
        End Sub
    End Class

    ''' <summary>The control center on this PC: "events" gets an object line split over two reads.</summary>
    Private Function ftnLocalRccReply(ByVal strLine As String) As String()
        ' The first chunk is the object line without its line end; the second carries CrLf, OK and
        ' CrLf, so the client must join both reads.
        If strLine = "events" Then Return {"object ""Door"" 70 100 160 200 36", vbCrLf & "OK" & vbCrLf}
        Return {"OK" & vbCrLf}
    End Function

    ''' <summary>A control center that takes another password than the one set.</summary>
    Private Function ftnRefusingRccReply(ByVal strLine As String) As String()
        ' A line starting with "Login " gets a login failure, and any other line is told to log
        ' in, so the client keeps being sent back to log in.
        Return {If(strLine.StartsWith("Login "), "Error: Login failed, please login", "Error: not logged in, please login") & vbCrLf}
    End Function

    Private Function ftnStartLocalRcc(ByVal fnReply As Func(Of String, String())) As LineServer
        ' Listens at intRobotPort + 200, and intRobot_Port is set so the local control-center
        ' client connects there; the flag is set before the loop starts.
        ftnStartLocalRcc = New LineServer(intRobotPort + 200, fnReply)
        intRobot_Port = intRobotPort
        boolEnableLocalRCC = True
        Dim clsClient As New modLocalRccClient.classLRCCClient
        subStartClient("LocalRcc", AddressOf clsClient.subMain)
    End Function

    <Fact>
    Public Sub LocalRccReplyInTwoReadsComesOnceAndClosedLinkIsBuiltAgain()
        ' The port is saved so Finally can restore it for the API tests.
        Dim intPort As Integer = intRobot_Port
        Try
            Using srvRcc As LineServer = ftnStartLocalRcc(AddressOf ftnLocalRccReply)
                Assert.True(ftnWaitFor(Function() srvRcc.intAccepted > 0 And modLocalRccClient.classLRCCClient.Connected, 10), "no link")
                Dim strReply As String = ftnLRCC_Communicate("events", "OK", 1000)
                ' Splitting on "Door" gives two parts when the name appears once, so the joined
                ' reply carries the object exactly once.
                Assert.Equal(1, strReply.Split({"Door"}, StringSplitOptions.None).Length - 1)
                ' After the drop the client must connect again, which raises the accepted count
                ' above 1.
                srvRcc.subDropClients()
                Assert.True(ftnWaitFor(Function() srvRcc.intAccepted > 1, 10), "not connected again")
            End Using
        Finally
            boolEnableLocalRCC = False
            intRobot_Port = intPort
        End Try
    End Sub

    <Fact>
    Public Sub LocalRccRefusedPasswordEndsTheCommand()
        Dim intPort As Integer = intRobot_Port
        ' Run on a thread so that endless calls between login and command fail the 15 s Join
        ' instead of hanging the test run.
        Dim thdCommand As New Thread(Sub() ftnLRCC_Communicate("events", "OK", 1000)) With {.IsBackground = True}
        Try
            Using srvRcc As LineServer = ftnStartLocalRcc(AddressOf ftnRefusingRccReply)
                Assert.True(ftnWaitFor(Function() srvRcc.intAccepted > 0 And modLocalRccClient.classLRCCClient.Connected, 10), "no link")
                thdCommand.Start()
                Assert.True(thdCommand.Join(15000), "login and command call each other without end")
            End Using
        Finally
            ' A disabled link returns at once, which unwinds a call still going round.
            boolEnableLocalRCC = False
            ' Waits once more after the link is disabled, so the call is over before the port is
            ' restored.
            If thdCommand.IsAlive Then thdCommand.Join(15000)
            intRobot_Port = intPort
        End Try
    End Sub

    <Fact>
    Public Sub GlyphSplitOverTwoReadsIsQueuedAndClosedLinkIsBuiltAgain()
        ' GotAGlyph stub on port 9050; each line gets the object line, then CrLf, OK, CrLf and the
        ' ">" prompt in a second chunk.
        Using srvGlyph As New LineServer(9050, Function(strLine) {"object ""Door"" 70 100 160 200 36", vbCrLf & "OK" & vbCrLf & ">"})
            boolEnableGotAGlyph = True
            Try
                Dim clsClient As New modIF_GotAGlyph_AClient.classGotAGlyphClient
                subStartClient("GotAGlyph", AddressOf clsClient.subMain)
                Assert.True(ftnWaitFor(Function() modIF_GotAGlyph_AClient.classGotAGlyphClient.Connected, 10), "no link")
                ' Cleared so that the next object taken is the one from this reply.
                RecognizedImagesQueue.Clear()
                ' Runs one polling round directly on this thread, which fills the queue from
                ' GotAGlyph's reply.
                Call New modImageRecognition.classAddImageToQueue().subGetMoreRecognitions()
                Assert.StartsWith("object ""Door"" 70 100 160", ftnGetNextObject())
                srvGlyph.subDropClients()
                Assert.True(ftnWaitFor(Function() srvGlyph.intAccepted > 1, 10), "not connected again")
            Finally
                boolEnableGotAGlyph = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub VisionLinkClosedByTheVisionProgramIsBuiltAgain()
        ' No reply function, so the vision program's stub closes each link at once; a second
        ' accept shows the client reconnects, and up to 20 s are allowed.
        Using srvVision As New LineServer(6060)
            boolEnableLocalRR = True
            Try
                Dim clsClient As New modIF_RoboRealm_AClient.classRoboRealmClient
                subStartClient("RoboRealm", AddressOf clsClient.MainRoboRealm)
                Assert.True(ftnWaitFor(Function() srvVision.intAccepted > 1, 20), "not connected again")
            Finally
                boolEnableLocalRR = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub KinectLinkIsBuiltAgainWhenRepliesStop()
        ' GotAKinect keeps the link open but answers nothing.
        Using srvKinect As New LineServer(9060, Function(strLine) New String() {})
            Dim clsClient As New modIF_GotAKinect_AClient.classGotAKinectClient
            subStartClient("GotAKinect", AddressOf clsClient.MainGotAKinect)
            Assert.True(ftnWaitFor(Function() modIF_GotAKinect_AClient.classGotAKinectClient.Connected, 10), "no link")
            ' Other client loops of earlier tests may connect too; let them settle.
            Thread.Sleep(3000)
            ' The link count once the other loops have settled; only a rise above it counts as a
            ' reconnect.
            Dim intLinks As Integer = srvKinect.intAccepted
            For intTry As Integer = 1 To 3
                ' Three commands, each waiting up to 1000 ms for an "OK" that never comes.
                ftnTransmitGotAKinect("get laptop battery", "OK", 1000)
            Next
            Assert.True(ftnWaitFor(Function() srvKinect.intAccepted > intLinks, 10), "not connected again")
        End Using
    End Sub

    <Fact>
    Public Sub ObjectsQueuedWhileTheyAreTakenAreAllTaken()
        ' The polling thread enqueues recognized objects while the main thread takes them.
        Const intCount As Integer = 200000
        ' Starts empty so that only this test's objects are counted.
        RecognizedImagesQueue.Clear()
        Dim thdPoll As New Thread(Sub()
                                      For intObject As Integer = 1 To intCount
                                          RecognizedImagesQueue.Enqueue("object ""F" & intObject & """ 70 100 160 200 36")
                                      Next
                                  End Sub)
        thdPoll.Start()
        Dim intTaken As Integer = 0
        Dim dtEnd As DateTime = Now.AddSeconds(30)
        ' Goes on while the producer runs or items remain, with a 30 s limit; an empty string from
        ' ftnGetNextObject is taken as no object.
        Do While (thdPoll.IsAlive Or RecognizedImagesQueue.Count > 0) And Now < dtEnd
            If ftnGetNextObject() <> "" Then intTaken += 1
        Loop
        ' Every object must be taken exactly once: none lost and none counted twice under
        ' concurrent use.
        Assert.Equal(intCount, intTaken)
    End Sub
End Class
