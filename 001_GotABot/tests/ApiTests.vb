Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Xunit

' The typed API as a plain TCP client meets it: the servers modThreadControl.Start_Threads runs
' on the robot port + 100 and + 400, each command parsed by ftnAPICommands on the server thread.
' A small robot on the robot port answers the control-center lines the commands send.
<Collection("GotABot")>
Public Class ApiTests
    ''' <summary>
    ''' Port of the stub robot below; the API servers under test are reached at this port + 100 and
    ''' + 400, and Start_Threads finds the robot through intRobot_Port, which the constructor sets
    ''' to this value.
    ''' </summary>
    Const intPort As Integer = 19000
    ''' <summary>
    ''' Shared because xUnit builds a new instance for each test, while the stub robot,
    ''' Start_Threads and the robot login must run only once per test run.
    ''' </summary>
    Private Shared boolStarted As Boolean = False
    ''' <summary>Lines the robot received, and the values it answers "input analog N" with.</summary>
    Private Shared ReadOnly lstRobotLines As New List(Of String)
    ''' <summary>
    ''' Sixteen readings, indexes 0 to 15, chosen by the N of an "input analog N" line; a test sets
    ''' its entry before the command that makes the program ask for it.
    ''' </summary>
    Private Shared ReadOnly intAnalog(15) As Integer
    ''' <summary>The robot's present connection and how many it accepted; when boolSplitReplies, each
    ''' reply comes in two writes, the line end 20 ms after the text; strRobotReply answers every line.</summary>
    Private Shared tcpRobotNow As TcpClient
    ''' <summary>
    ''' Counts every connection accepted during the run, so the reconnect test can compare the count
    ''' before and after it drops the link.
    ''' </summary>
    Private Shared intRobotConnections As Integer = 0
    ''' <summary>
    ''' Both stay at their defaults except inside the one test that sets them, which puts them back
    ''' in its Finally block.
    ''' </summary>
    Private Shared boolSplitReplies As Boolean = False
    Private Shared strRobotReply As String = Nothing

    ''' <summary>
    ''' Runs before every test: the shipped map and the movement and stop flags are reset each time,
    ''' and the one-time startup below runs only on the first call.
    ''' </summary>
    Public Sub New()
        subOpenShippedMap()
        boolSimulatedMovement = False
        boolStop = False
        If boolStarted Then Exit Sub
        ' Set before Start_Threads so that the robot client connects to the stub on 19000 and the
        ' API servers listen at 19100 and 19400.
        intRobot_Port = intPort
        ' A background thread, so the endless accept loop does not keep the test process alive
        ' after the tests end.
        Dim thdRobot As New Thread(AddressOf subServeRobot) With {.IsBackground = True}
        thdRobot.Start()
        modThreadControl.Start_Threads()
        ' Waits up to 10 s, checking every 50 ms, for the robot client to connect; the login below
        ' is attempted even if the deadline passes first.
        Dim dtEnd As DateTime = Now.AddSeconds(10)
        Do Until modIF_ER1_AClient.classER1Client.Connected Or Now > dtEnd : Thread.Sleep(50) : Loop
        ' The stub answers "OK" to every line, so this login exchange succeeds.
        modIF_ER1_AClient.ftnLogin()
        ' Set only after every startup step has returned, so a failure above is retried by the
        ' next test's constructor.
        boolStarted = True
    End Sub

    ''' <summary>
    ''' Serves one robot connection at a time: when the client closes the link or a read fails, the
    ''' connection is closed and the next one is accepted, which is how a reconnect from the client
    ''' gets served.
    ''' </summary>
    Private Shared Sub subServeRobot()
        Dim lsnRobot As New TcpListener(IPAddress.Loopback, intPort)
        lsnRobot.Start()
        Do
            Dim tcpRobot As TcpClient = lsnRobot.AcceptTcpClient()
            ' Turning off Nagle's algorithm makes each Write go out at once, so the two halves of
            ' a split reply reach the client as separate reads.
            tcpRobot.NoDelay = True
            ' Kept so the reconnect test can shut down the connection in use now.
            tcpRobotNow = tcpRobot
            intRobotConnections += 1
            Dim rdr As New StreamReader(tcpRobot.GetStream(), Encoding.ASCII)
            ' AutoFlush sends each reply as soon as it is written; CrLf is the line end the client
            ' expects.
            Dim wrt As New StreamWriter(tcpRobot.GetStream(), Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Try
                Do
                    Dim strLine As String = rdr.ReadLine()
                    If strLine Is Nothing Then Exit Do
                    If strLine.Trim() = "" Then Continue Do   ' blank lines get no reply, as at the control center
                    ' Locked because the test thread reads this list through ftnRobotReceived
                    ' while this thread is adding to it.
                    SyncLock lstRobotLines : lstRobotLines.Add(strLine) : End SyncLock
                    Dim strWords() As String = strLine.Split(" "c)
                    ' Reply choice: strRobotReply answers every line when it is set; otherwise
                    ' "input analog 4" splits into three words and gets "OK 1234" when
                    ' intAnalog(4) is 1234; anything else gets "OK".
                    Dim strReply As String = "OK"
                    If strRobotReply IsNot Nothing Then
                        strReply = strRobotReply
                    ElseIf strWords.Length = 3 AndAlso strWords(0) = "input" AndAlso strWords(1) = "analog" Then
                        strReply = "OK " & intAnalog(CInt(strWords(2)))
                    End If
                    ' When set, "OK 1234" is written, then CrLf 20 ms later, so the client has to
                    ' go on reading until the line end arrives.
                    If boolSplitReplies Then
                        wrt.Write(strReply)
                        Thread.Sleep(20)
                        wrt.Write(vbCrLf)
                    Else
                        wrt.WriteLine(strReply)
                    End If
                Loop
            Catch ex As IOException
            End Try
            ' Closing here ends the old link before the loop goes back to accept the client's next
            ' connection.
            tcpRobot.Close()
        Loop
    End Sub

    ''' <summary>A client of the server on the robot port + intOffset; a server re-listens half a
    ''' second after its previous client left, so refused connects are retried.</summary>
    Private Function ftnConnect(Optional ByVal intOffset As Integer = 100) As TcpClient
        ' Retries for up to 5 s; once the deadline has passed, the exception filter lets the
        ' SocketException reach the test.
        Dim dtEnd As DateTime = Now.AddSeconds(5)
        Do
            ' A new client for each attempt; the one whose connect failed is closed in the Catch
            ' block.
            Dim tcpClient As New TcpClient()
            Try
                tcpClient.Connect(IPAddress.Loopback, intPort + intOffset)
                Return tcpClient
            Catch ex As SocketException When Now < dtEnd
                tcpClient.Close()
                Thread.Sleep(100)
            End Try
        Loop
    End Function

    ''' <summary>Sends one command line and reads the reply up to its closing " >".</summary>
    Private Function ftnSend(ByVal tcpClient As TcpClient, ByVal strCommand As String) As String
        ' The server reads one command per CrLf-terminated line.
        Dim bytCommand() As Byte = Encoding.ASCII.GetBytes(strCommand & vbCrLf)
        tcpClient.GetStream().Write(bytCommand, 0, bytCommand.Length)
        Dim sbReply As New StringBuilder()
        Dim bytBuffer(4095) As Byte
        ' A reply can arrive in several reads, so data is collected until it ends with the
        ' server's " >" prompt, for example "LOGIN ACCEPTED" CrLf "OK >".
        Do Until sbReply.ToString().EndsWith(" >")
            ' Mono's Read does not keep to ReadTimeout, so the 15 s wait is a Poll.
            If Not tcpClient.Client.Poll(15000000, SelectMode.SelectRead) Then Throw New TimeoutException("no reply to " & strCommand)
            Dim intRead As Integer = tcpClient.GetStream().Read(bytBuffer, 0, bytBuffer.Length)
            ' Zero bytes means the server closed the connection; whatever was gathered is
            ' returned, and the test's assertion then fails on it.
            If intRead = 0 Then Exit Do
            sbReply.Append(Encoding.ASCII.GetString(bytBuffer, 0, intRead))
        Loop
        Return sbReply.ToString()
    End Function

    Private Function ftnLoggedIn(Optional ByVal intOffset As Integer = 100) As TcpClient
        ftnLoggedIn = ftnConnect(intOffset)
        ' strPassword is whatever the loaded settings hold, so the login follows the settings
        ' file; anything other than the exact two-line reply fails the test.
        Assert.Equal("LOGIN ACCEPTED" & vbCrLf & "OK >", ftnSend(ftnLoggedIn, "login " & strPassword))
    End Function

    Private Function ftnRobotReceived(ByVal strLine As String) As Boolean
        SyncLock lstRobotLines
            ' Compares whole lines, ignoring surrounding spaces, so "set linear velocity 25" does
            ' not match a longer line that merely contains it.
            Return lstRobotLines.Exists(Function(strReceived) strReceived.Trim() = strLine)
        End SyncLock
    End Function

    ''' <summary>The shipped settings again, with this test's robot port and addresses.</summary>
    Private Sub subRestoreSettings()
        ' Loading the file can replace the port and addresses, so they are set back to the
        ' loopback stubs afterwards; tests call this in Finally so that later tests see shipped
        ' values.
        modSettings.LoadSettings("GotABot_Settings.xml")
        intRobot_Port = intPort
        ipRobot_IPAddress = IPAddress.Loopback
        ipKinectAddress = IPAddress.Loopback
    End Sub

    <Fact>
    Public Sub LoginWithThePasswordSettingAndHelp()
        Using tcpClient As TcpClient = ftnLoggedIn()
            Assert.StartsWith("VALID COMMANDS :", ftnSend(tcpClient, "help"))
            Assert.Contains("    get path xxx xxx", ftnSend(tcpClient, "?"))
        End Using
    End Sub

    <Fact>
    Public Sub NoLoginWrongPasswordAndUnknownCommandAreRefused()
        Using tcpClient As TcpClient = ftnConnect()
            Assert.Equal("PLEASE LOGIN >", ftnSend(tcpClient, "get pose"))
            Assert.Equal("ERROR: INCORRECT PASSWORD >", ftnSend(tcpClient, "login " & strPassword & "x"))
            Assert.Equal("PLEASE LOGIN >", ftnSend(tcpClient, "help"))
            Assert.StartsWith("LOGIN ACCEPTED", ftnSend(tcpClient, "login " & strPassword))
            Assert.Equal("ERROR  UNRECOGNIZED COMMAND >", ftnSend(tcpClient, "fly 10"))
        End Using
    End Sub

    <Fact>
    Public Sub SetCommandsChangeTheSettingsAndTheRobotSpeeds()
        Try
            Using tcpClient As TcpClient = ftnLoggedIn()
                For Each strCommand As String In {"set diameter 14", "set ltime 4", "set size 2", "set units cm", "set offset 3",
                                                  "set max 60", "set velocity 25", "set angular velocity 35", "set simulated true"}
                    Assert.Equal("OK >", ftnSend(tcpClient, strCommand))
                Next
                ' The second value is the radius, derived from the diameter: 14 / 2 = 7.
                Assert.Equal(New Single() {14, 7, 4, 2, 3, 60, 25, 35}, New Single() {sngBotDiameter, sngBotRadius, sngLocalizationTime,
                             sngGridSize, sngCameraOffset, sngMaxTravel, sngBotLinearVelocity, sngBotAngularVelocity})
                Assert.Equal("cm", strUnits)
                Assert.True(ftnRobotReceived("set linear velocity 25"))
                Assert.True(ftnRobotReceived("set angular velocity 35"))
                Assert.True(boolSimulatedMovement)
                Assert.Equal("OK >", ftnSend(tcpClient, "set simulated false"))
                Assert.False(boolSimulatedMovement)
            End Using
        Finally
            ' Restores the shipped values even when an assertion fails, so later tests do not
            ' inherit diameter 14 or cm units.
            subRestoreSettings()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsAndMapFilesAreLoadedAndSaved()
        ' The test deletes and rewrites the settings file, so the shipped bytes are kept here and
        ' written back in Finally.
        Dim bytShipped() As Byte = File.ReadAllBytes("GotABot_Settings.xml")
        Try
            Using tcpClient As TcpClient = ftnLoggedIn()
                ' Set to 30, a value the file does not hold, so reading 17 afterwards proves the
                ' load took place.
                sngBotDiameter = 30
                Assert.Equal("OK >", ftnSend(tcpClient, "load settings GotABot_Settings.xml"))
                Assert.Equal(17, sngBotDiameter)
                ' The loaded file replaces the robot port, so it is set back to the stub's port.
                intRobot_Port = intPort
                ' A missing settings file is answered with the same error as an unknown command.
                Assert.Equal("ERROR  UNRECOGNIZED COMMAND >", ftnSend(tcpClient, "load settings NoSuchFile.xml"))
                ' Shrunk to 2 by 2 so that an upper bound above 100 shows the bitmap was loaded.
                ReDim byteNavigationMap(1, 1)
                Assert.Equal("OK >", ftnSend(tcpClient, "load map GotABot_Map.bmp"))
                Assert.True(UBound(byteNavigationMap) > 100)
                ' Deleted first so that "save settings" must write a new file for the assertion to
                ' read.
                File.Delete("GotABot_Settings.xml")
                Assert.Equal("OK >", ftnSend(tcpClient, "save settings"))
                Assert.Contains("<xml_strPassword>" & strPassword & "</xml_strPassword>", File.ReadAllText("GotABot_Settings.xml"))
            End Using
        Finally
            File.WriteAllBytes("GotABot_Settings.xml", bytShipped)
            subRestoreSettings()
        End Try
    End Sub

    <Fact>
    Public Sub PoseCommandsSetWhatGetPoseReports()
        Using tcpClient As TcpClient = ftnLoggedIn()
            ' A pose takes six numbers, and "get pose" echoes them in the same order; "set
            ' orientation" replaces only the last two.
            Assert.Equal("OK >", ftnSend(tcpClient, "set pose 60 45 2 3 90 20"))
            Assert.Equal("POSE = 60 45 2 3 90 20" & vbCrLf & "OK >", ftnSend(tcpClient, "get pose"))
            Assert.Equal("OK >", ftnSend(tcpClient, "set orientation 100 10"))
            Assert.Equal("POSE = 60 45 2 3 100 10" & vbCrLf & "OK >", ftnSend(tcpClient, "get pose"))
            ' A bearing is a compass heading: 0 is north, which is map orientation 90.
            Assert.Equal("OK >", ftnSend(tcpClient, "set bearing 0 5"))
            Assert.Equal("POSE = 60 45 2 3 90 5" & vbCrLf & "OK >", ftnSend(tcpClient, "get pose"))
            ' The battery level is given as a fraction and stored as a percentage: 0.87 becomes
            ' 87.
            Assert.Equal("OK >", ftnSend(tcpClient, "set laptop_battery 0.87"))
            Assert.Equal(87, sngLaptopBatteryPercent)
            ' Ranger 3 is enabled at orientation 45 with a 50 cm range, stored in map units
            ' through ftnCmToMapUnits; the fourth number is not checked here.
            Assert.Equal("OK >", ftnSend(tcpClient, "set ranger 3 45 50 200"))
            Assert.True(trfRangeFinders(3).boolEnable)
            Assert.Equal(45, trfRangeFinders(3).intOrientation)
            Assert.Equal(ftnCmToMapUnits(50), trfRangeFinders(3).sngRange)
            ' Disabled again so that "get rangers" in another test lists only its own rangers.
            trfRangeFinders(3).boolEnable = False
        End Using
    End Sub

    ''' <summary>frmRangeFinder's job: each enabled ranger is read through its analog input.</summary>
    <Fact>
    Public Sub GetRangersListsTheEnabledRangersWithTheirReadings()
        ' Ranger 1 uses type 0, the IR formula, and ranger 2 uses type 1, the linear one, as the
        ' worked readings below show; both are limited to 80.
        trfRangeFinders(1).boolEnable = True : trfRangeFinders(1).intType = 0 : trfRangeFinders(1).sngMaxRange = 80
        trfRangeFinders(2).boolEnable = True : trfRangeFinders(2).intType = 1 : trfRangeFinders(2).intOrientation = 90
        trfRangeFinders(2).sngMaxRange = 80
        intAnalog(1) = 20000    ' 1.53 V: IR 270 / 1.53 / 10 = 17.7 cm
        intAnalog(2) = 2000     ' 0.153 V: linear 2590 * 0.153 / 10 = 39.5 cm
        Try
            Using tcpClient As TcpClient = ftnLoggedIn()
                ' Each ranger line holds its number, its reading, its orientation and two more
                ' fields, which are zero here.
                Dim strLines() As String = ftnSend(tcpClient, "get rangers").Split({vbCrLf}, StringSplitOptions.None)
                ' Three lines: the two enabled rangers and the prompt, so disabled rangers are
                ' left out.
                Assert.Equal(3, strLines.Length)
                Assert.Equal({"1", "0", "0", "0"}, {strLines(0).Split(" "c)(0), strLines(0).Split(" "c)(2), strLines(0).Split(" "c)(3), strLines(0).Split(" "c)(4)})
                ' The reading comes back in inches: 17.7 cm / 2.54 is about 6.97, compared to one
                ' decimal place.
                Assert.Equal(17.7 / 2.54, Val(strLines(0).Split(" "c)(1)), 1)
                Assert.StartsWith("2 ", strLines(1))
                Assert.Equal(39.5 / 2.54, Val(strLines(1).Split(" "c)(1)), 1)
                Assert.Equal("90", strLines(1).Split(" "c)(2))
                Assert.Equal("OK >", strLines(2))
            End Using
        Finally
            ' In Finally so that a failed assertion does not leave these rangers enabled for later
            ' tests.
            trfRangeFinders(1).boolEnable = False
            trfRangeFinders(2).boolEnable = False
        End Try
    End Sub

    <Fact>
    Public Sub BumperCommandsRaiseTheirCollisionCodes()
        ' The code is read right after each command; left, right, front and rear give 5, 6, 4 and
        ' 3.
        Using tcpClient As TcpClient = ftnLoggedIn()
            Dim bytCodes As New List(Of Byte)
            For Each strSide As String In {"left", "right", "front", "rear"}
                Assert.Equal("OK >", ftnSend(tcpClient, "bumper " & strSide))
                bytCodes.Add(byteCollisionCode_API)
            Next
            Assert.Equal(New Byte() {5, 6, 4, 3}, bytCodes.ToArray())
            byteCollisionCode_API = 7
        End Using
    End Sub

    <Fact>
    Public Sub TransmitHandsTheRestOfTheLineToTheRobot()
        Using tcpClient As TcpClient = ftnLoggedIn()
            ' Everything after "transmit" is passed to the robot as a line of its own.
            Assert.Equal("OK >", ftnSend(tcpClient, "transmit sense ir on"))
            Assert.True(ftnRobotReceived("sense ir on"))
        End Using
    End Sub

    <Fact>
    Public Sub DestinationPathStatusStopAndLocalizeInSimulation()
        Using tcpClient As TcpClient = ftnLoggedIn()
            ' In simulated mode the move completes without the robot, so right after "set
            ' destination" the pose already reads 80 45.
            Assert.Equal("OK >", ftnSend(tcpClient, "set simulated true"))
            Assert.Equal("OK >", ftnSend(tcpClient, "set pose 60 45 0 0 0 0"))
            ' The path reply ends with the goal point, written with two spaces before the y value.
            Assert.EndsWith(" 80  45" & vbCrLf & "OK >", ftnSend(tcpClient, "get path 80 45"))
            Assert.Equal("OK >", ftnSend(tcpClient, "set destination 80 45"))
            Assert.Equal("POSE = 80 45 0 0 0 0" & vbCrLf & "OK >", ftnSend(tcpClient, "get pose"))
            Assert.Equal("stopped" & vbCrLf & "OK >", ftnSend(tcpClient, "get status"))
            Assert.Equal("OK >", ftnSend(tcpClient, "stop"))
            ' "localize" answers with "Pose =" in mixed case, unlike the "POSE =" of "get pose".
            Assert.Equal("Pose = 80 45 0 0 0 0" & vbCrLf & "OK >", ftnSend(tcpClient, "localize"))
        End Using
    End Sub

    <Fact>
    Public Sub DockDrivesOntoTheDockInSimulation()
        ' Dock at 40, 160 facing 270, entered forwards; the robot starts 5 units short of it at
        ' 40, 155, facing the same way.
        tmcDock = ftnLocation(40, 160)
        intDockOrientation = 270
        boolDockBackIn = False
        Try
            Using tcpClient As TcpClient = ftnLoggedIn()
                Assert.Equal("OK >", ftnSend(tcpClient, "set simulated true"))
                Assert.Equal("OK >", ftnSend(tcpClient, "set pose 40 155 0 0 270 0"))
                Assert.Equal("OK >", ftnSend(tcpClient, "dock"))
                Assert.Equal("docked" & vbCrLf & "OK >", ftnSend(tcpClient, "get status"))
                Assert.StartsWith("POSE = 40 160 ", ftnSend(tcpClient, "get pose"))
            End Using
        Finally
            ' Cleared so that later tests see the status "stopped" rather than "docked".
            boolDocked = False
        End Try
    End Sub

    ''' <summary>From a pose inside a wall no path leads anywhere: the reply still comes, and the
    ''' server stays at the client's service.</summary>
    <Fact>
    Public Sub GetPathWithNoWayOutAnswersAndTheServerGoesOn()
        ' Uses the second server, at port + 400.
        Using tcpClient As TcpClient = ftnLoggedIn(400)
            Assert.Equal("OK >", ftnSend(tcpClient, "set pose 0 0 0 0 0 0"))
            Assert.EndsWith("OK >", ftnSend(tcpClient, "get path 180 45"))
            ' The same connection still answers afterwards, and the pose is unchanged.
            Assert.Equal("POSE = 0 0 0 0 0 0" & vbCrLf & "OK >", ftnSend(tcpClient, "get pose"))
        End Using
    End Sub

    ''' <summary>A client that connects and waits gets nothing until it sends a command.</summary>
    <Fact>
    Public Sub NoReplyBeforeTheFirstCommand()
        Using tcpClient As TcpClient = ftnConnect()
            ' A wait of 600 ms gives any greeting time to arrive before the check that nothing is
            ' waiting to be read.
            Thread.Sleep(600)
            Assert.Equal(0, tcpClient.Available)
            Assert.StartsWith("LOGIN ACCEPTED", ftnSend(tcpClient, "login " & strPassword))
        End Using
    End Sub

    ''' <summary>The odometry reading splits "OK X Y" on spaces, as it comes from the ER1.</summary>
    <Fact>
    Public Sub PositionOfTheVisionBotIsOkXY()
        ' With the vision bot selected, "position" is answered from tbpBotPose rather than by the
        ' robot; the flag is cleared in Finally.
        tbpBotPose = ftnPose(60, 45, 0)
        boolRoboRealmBotSelected = True
        Try
            Assert.Equal("OK 60 45", modIF_BotTop.ftnSendCommand("position"))
        Finally
            boolRoboRealmBotSelected = False
        End Try
    End Sub

    <Fact>
    Public Sub RobotReplySplitOverTwoReadsIsReadWhole()
        ' The stub answers "OK 1234" and sends its line end 20 ms later; the reading must still
        ' land whole in intAnalogReading.
        intAnalog(4) = 1234
        boolSplitReplies = True
        Try
            modIF_BotTop.ftnSendCommand("input analog 4")
            Assert.Equal(1234, intAnalogReading)
        Finally
            boolSplitReplies = False
        End Try
    End Sub

    ''' <summary>The robot closes the link: the client connects again by itself.</summary>
    <Fact>
    Public Sub RobotLinkReconnectsAfterTheRobotClosesIt()
        ' Shutting down both directions ends the stub's ReadLine, so it closes the link and waits
        ' for the client's next connection.
        Dim intBefore As Integer = intRobotConnections
        tcpRobotNow.Client.Shutdown(SocketShutdown.Both)
        Dim dtEnd As DateTime = Now.AddSeconds(10)
        ' Passes only when a new connection has been accepted and the client reports itself
        ' connected, within 10 s.
        Do Until (intRobotConnections > intBefore And modIF_ER1_AClient.classER1Client.Connected) Or Now > dtEnd : Thread.Sleep(50) : Loop
        Assert.True(intRobotConnections > intBefore And modIF_ER1_AClient.classER1Client.Connected)
    End Sub

    ''' <summary>A refused login (wrong password) ends, and leaves the robot marked not logged in.</summary>
    <Fact>
    Public Sub RefusedRobotLoginEnds()
        ' Every line the stub receives now gets the login failure.
        strRobotReply = "Error: Login failed, please login"
        Try
            ' Run on its own thread, so a login that never returns fails the 10 s Join instead of
            ' hanging the test run.
            Dim thdLogin As New Thread(Sub() modIF_ER1_AClient.ftnLogin()) With {.IsBackground = True}
            thdLogin.Start()
            Assert.True(thdLogin.Join(10000), "the login did not end")
            Assert.False(boolBotConnected)
        Finally
            strRobotReply = Nothing
            ' Logs in again with normal replies so that later tests have a logged-in robot link.
            modIF_ER1_AClient.ftnLogin()
        End Try
    End Sub

    <Fact>
    Public Sub ASecondClientIsServedAfterTheFirstLeaves()
        ' The first client logs in and leaves; ftnConnect's retries cover the time the server
        ' takes to listen again.
        ftnLoggedIn().Close()
        Using tcpClient As TcpClient = ftnLoggedIn()
            Assert.Equal("stopped" & vbCrLf & "OK >", ftnSend(tcpClient, "get status"))
        End Using
    End Sub
End Class
