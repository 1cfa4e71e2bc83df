Imports System.Net

' Runs the program's modules in the test process the way Form1_Load prepares them: from the
' folder the build put the shipped map and settings in, with every address on this machine.
Public Module TestSetup
    Private boolReady As Boolean = False

    Public Sub subUseProgramFolder()
        If boolReady Then Exit Sub
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        modSettings.LoadSettings("GotABot_Settings.xml")
        ipRobot_IPAddress = IPAddress.Loopback
        ipKinectAddress = IPAddress.Loopback
        boolReady = True
    End Sub

    ''' <summary>
    ''' The shipped map, opened as the start opens it, on the calling thread's main window.
    ''' </summary>
    Public Sub subOpenShippedMap()
        subUseProgramFolder()
        GotABot.My.MyProject.Forms.GotABotClass.subOpenMap("GotABot_Map.bmp")
    End Sub

    Public Function ftnLocation(ByVal shtX As Short, ByVal shtY As Short) As typeMapCoordinate
        ftnLocation.X = shtX
        ftnLocation.Y = shtY
    End Function

    Public Function ftnPose(ByVal shtX As Short, ByVal shtY As Short, ByVal sngOrientation As Single) As typeBotPose
        ftnPose.Location = ftnLocation(shtX, shtY)
        ftnPose.Orientation = sngOrientation
    End Function
End Module
