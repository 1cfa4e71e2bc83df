Module modApiIF
    Dim boolTimeOut As Boolean = False
    Dim intFaceInProgressCounter As Integer = 0
    Public boolFaceReplyInProgress As Boolean = False
    
    Public Function ftnAPICommands(ByVal strAPIMessage As String) As String
        '
        ' Purpose : To decode and execute API commands and prepare API response documents.
        '
        '  Notes  :  1.  When in the GET/SET converstaion we're listening for the final "\r\n", 
        '                it's possible that more than one full GET and/or SET strings have
        '                been appended to form one completed strAPIMessage.  This could happen
        '                if two GET/SET transactions were sent without a transport using
        '                a wait to give local processing time to read and respond.  So, the
        '                only proven method, so far in early testingation, for a user to reliabley
        '                initiate a GET and/or SET in a program is to wait for a response to the
        '                previous transaction before any succeeding transaction.  Since then
        '                this API is intended to simply define the means to initiate the
        '                transaction and the means to retieve the requested document.  Its not
        '                for some race betwene two processes answering the calling process which
        '                of the two is next to run or safely execute.

        ' First, is the calling program listening to hear anything from?  Or is the calling program 
        ' in effect the "SERVER" who is processing requests from this AP?.  We will clearly define
        ' an API TCP/IP server as a socket processing request to which a host (this AI) responds
        ' This client/server designation carries from a AI socket which will be listening for a link
        ' to initiate from a lower in the pecking order processor.
        '
        On Error Resume Next

        ' *********************************************************************
        ' *********************************************************************
        ' *********************************************************************
        ' *********************************************************************
        '
        ' Collect all of the various command versions current incoming characters.
        '
        Dim words() As String = strAPIMessage.Split(New Char() {" "c})
        Dim i As Short      ' used for throw away loops, use them only once !
        Dim z As Integer
        Dim n As Short
        Dim p As Integer
        ' ********************************************************************
        ' ****  SEARCH FOR VALID COMMANDS  ***********************************
        ' ********************************************************************
        '
        ' *************************************************************************************
        ' REMEBER A FULLY SPECIFIED "m" and "n" in text string "strAPIMessage Like "*m*n" goes 
        ' from any point on INCLUSIVE, going to the end of the string.
        ' REMEMBER WHEN USING SUBSTRINGS IN CASE STATEMENTS IT IS NECESSARY TO PUT THE TEST SEQUENCE
        ' IN THE RIGHT SEQUENCE, MORE UNIQUE TEST SEGMENTS MUST BE PUT FIRST
        ' SO WHEN A TEXT SUBSTRING MATCH IS FOUND, THE CASE MUST BE SATITIFIED, NOT GO TO NEXT LINE OF 
        ' CODE SEARCHING FOR A MATCH.  +++++ OTHERWISE TO IT'S SIMPLEST FORM +++++
        ' *************************************************************************************
        '
        ' ********************************************************************
        ' ****  SCAN   ***********************************************
        ' **********************************************************
        '   First, did we receive a valid Kinect string
        ' 
        If Not (UBound(words) < 2) Then
            If InStr(strAPIMessage, "get") <> 0 And InStr(strAPIMessage, "2Dscan") <> 0 And strKinectStream = "Depth" Then
                ' while in depth mode get the best scan from the kinect array, do the 2-d part of the scan every time.
                ftnKinectInitialized()
                ' Setup Kinect depth scan array
                evntVectorsAreFresh.Reset()
                ' if there is a timeout, do not wait forever.  The user could have unplugged the camera, etc.
                If evntVectorsAreFresh.WaitOne(1000) = False Then
                    strAPIMessage = "scan timeout OK"
                Else
                    ' **** EXTERNAL DATA DELIMITER  **********
                    ' Find short vector list size
                    For i = 0 To UBound(words)
                        If InStr(words(i), "2Dscan") <> 0 Then Exit For
                    Next i
                    Dim intRequestedVectors As Integer = 0
                    intRequestedVectors = CInt(Val(words(i + 1)))
                    If intRequestedVectors >= 1 And intRequestedVectors <= UBound(intScanVectors) Then
                        intNumberScanVectors = intRequestedVectors
                    End If

                    strAPIMessage = "scan " + strGetScanResults + "OK"
                    strGetScanResults = " stale "
                End If
            Else
                If InStr(strAPIMessage, "get") <> 0 And InStr(strAPIMessage, "2Dscan") <> 0 And Not (strKinectStream = "Depth") Then
                    ' if we are in face depth mode set it back.
                    strKinectStream = "Depth"
                    subEnableDepthStream()
                Else
                    ' ********************************************************************
                    ' ****  GET FACE   ******************************************
                    ' **********************************************************
                    '   First, did we receive a valid Kinect string
                    ' 
                    If InStr(strAPIMessage, "get") <> 0 And InStr(strAPIMessage, "face") <> 0 And strKinectStream = "Face" Then
                        ' Configure Kinect for color streaming if Kinect is not already configured
                        ftnKinectInitialized()
                        ' we have a face and light target AND we want the target facing our robot.
                        strAPIMessage = "face " + strFaceLocationX + " " & intAudioAngleLatch & " OK"
                        intAudioAngleLatch = 0
                        ' clear the face array
                        For z = 0 To UBound(tfcFaceCoordinate)
                            tfcFaceCoordinate(z).X = 0
                            tfcFaceCoordinate(z).Y = 0
                        Next z
                        strFaceLocationX = "320.001"

                    Else
                        ' ********************************************************************
                        ' ****  GET  *************************************************
                        ' **********************************************************
                        '   First, did we receive a valid Kinect string
                        ' 
                        If InStr(strAPIMessage, "get") <> 0 And InStr(strAPIMessage, "collision") <> 0 And InStr(strAPIMessage, "status") <> 0 Then
                            ' Check to see if a collision has been detected
                            If boolCollisionDetected = False Then
                                strAPIMessage = " good "
                            Else
                                strAPIMessage = "collision"
                                If tv4AccelerometerAverage.Z < 0 Then
                                    strAPIMessage = strAPIMessage + "front"
                                Else
                                    If Math.Abs(tv4AccelerometerAverage.X) < sngCollisionTrigger / 2 Then
                                        strAPIMessage = strAPIMessage + "rear"
                                    Else
                                        If tv4AccelerometerAverage.X > sngCollisionTrigger / 2 Then
                                            strAPIMessage = strAPIMessage + "right"
                                        Else
                                            strAPIMessage = strAPIMessage + "left"
                                        End If
                                    End If
                                End If
                            End If
                            strAPIMessage = strAPIMessage + " OK"
                            ' reset collision detection flags allowing for another detection
                            boolCollisionDetected = False
                            boolBumpEnable = True

                        Else
                            ' ********************************************************************
                            ' ****  GET VOICE  *******************************************
                            ' **********************************************************
                            '   First, did we receive a valid Kinect string
                            ' 
                            If InStr(strAPIMessage, "get") <> 0 And InStr(strAPIMessage, "voice") <> 0 And InStr(strAPIMessage, "command") <> 0 Then
                                ' Check to see if a voice command has been recognized
                                If boolVoiceCommandReady = True Then
                                    strAPIMessage = strVoiceCommand + " OK"
                                    boolVoiceCommandReady = False
                                    frmGotAKinect.ToolStripStatusLabel3.ForeColor = Color.Black
                                    strVoiceCommand = ""
                                    frmGotAKinect.Refresh()
                                Else
                                    strAPIMessage = "cmd blank OK"
                                End If

                            Else
                                ' ********************************************************************
                                ' ****  GET LAPTOP BATTERY  **********************************
                                ' **********************************************************
                                '   First, did we receive a valid Kinect string
                                ' 
                                If InStr(strAPIMessage, "get") <> 0 And InStr(strAPIMessage, "laptop") <> 0 And InStr(strAPIMessage, "battery") <> 0 Then
                                    ' Report the laptop battery charge
                                    ' Mono has no power status (it throws): the reply then says full, as for a PC on mains.
                                    strAPIMessage = "laptop battery 1 OK"
                                    strAPIMessage = "laptop battery" & Str(SystemInformation.PowerStatus.BatteryLifePercent) & " OK"
                                Else
                                    ' ********************************************************************
                                    ' ****  GET ACCELEROMETER DISTANCE  **************************
                                    ' **********************************************************
                                    '   First, did we receive a valid Kinect string
                                    ' 
                                    If InStr(strAPIMessage, "get") <> 0 And InStr(strAPIMessage, "accelerometer") <> 0 And InStr(strAPIMessage, "distance") <> 0 Then
                                        strAPIMessage = "distance " + tv4AccelerometerDistance.Z.ToString() + " " + tv4AccelerometerDistance.X.ToString() + " OK"
                                        tv4AccelerometerDistance.W = 0
                                        tv4AccelerometerDistance.X = 0
                                        tv4AccelerometerDistance.Y = 0
                                        tv4AccelerometerDistance.Z = 0
                                        tv4AccelerometerOffset = tv4AccelerometerAverage
                                        boolAccelerometerEnable = True

                                    Else
                                        ' ********************************************************************
                                        ' ****  SET TRIGGER  *****************************************
                                        ' **********************************************************
                                        '   First, did we receive a valid Kinect string
                                        ' 
                                        If InStr(strAPIMessage, "set") <> 0 And InStr(strAPIMessage, "trigger") <> 0 Then
                                            ' Find the word following "trigger"
                                            For n = 0 To UBound(words)
                                                If InStr(words(n), "trigger") <> 0 Then Exit For
                                            Next n
                                            sngCollisionTrigger = CSng(Val(words(n + 1)))
                                            strAPIMessage = " trigger OK"

                                        Else
                                            ' ********************************************************************
                                            ' ****  SET SENSOR-ON  ***************************************
                                            ' **********************************************************
                                            '   First, did we receive a valid Kinect string
                                            ' 
                                            If InStr(strAPIMessage, "set") <> 0 And InStr(strAPIMessage, "sensor") <> 0 And InStr(strAPIMessage, "on") <> 0 Then
                                                ' If were are looking for faces then modify whatever stream to ensure were are seeing the color stream also
                                                If InStr(strAPIMessage, "face") <> 0 Then
                                                    ' If we are in 2-D streem we need to enable color.  If look like we are in face mode leave alone.
                                                    If strKinectStream = "Depth" Then
                                                        subEnableColorStream()
                                                    End If
                                                Else
                                                    ' if we are going back to 2-d or other, be sure we return to depth if that's where we started.
                                                    If strKinectStream = "Face" Then
                                                        ' insure kinect is streaming depth data as well as color data. 2-D scans require depth data.
                                                        subEnableDepthStream()
                                                    End If
                                                End If

                                                ' Reset the Kinect alive monitoring timer since this executes background alive task periodically
                                                subKinectStandby(False)
                                                strAPIMessage = " sensor on OK"


                                            Else
                                                If InStr(strAPIMessage, "set") <> 0 And InStr(strAPIMessage, "sensor") <> 0 And InStr(strAPIMessage, "on") <> 0 Then
                                                    ' Reset the Kinect alive monitoring timer since this executes background alive task periodically
                                                    subKinectStandby(False)
                                                    strAPIMessage = " sensor on OK"

                                                Else
                                                    ' ********************************************************************
                                                    ' ****  SET SENSOR-OFF  ***************************************
                                                    ' **********************************************************
                                                    '   First, did we receive a valid Kinect string
                                                    ' 
                                                    If InStr(strAPIMessage, "set") <> 0 And InStr(strAPIMessage, "sensor") <> 0 And InStr(strAPIMessage, "off") <> 0 Then
                                                        ' Reset the Kinect alive monitoring timer since this executes background alive task periodically
                                                        subKinectStandby(True)
                                                        strAPIMessage = " sensor off OK"

                                                        ' clear any scan array report
                                                        For p = 0 To intNumberScanVectors - 1
                                                            intScanVectors(p) = 0
                                                        Next p

                                                    Else
                                                        ' ********************************************************************
                                                        ' ****  KINECT KEEP-ALIVE  ***************************************
                                                        ' **********************************************************
                                                        '   First, did we receive a valid Kinect string
                                                        ' 
                                                        If InStr(strAPIMessage, "kinect") <> 0 And InStr(strAPIMessage, "keep") <> 0 And InStr(strAPIMessage, "alive") <> 0 Then
                                                            strAPIMessage = " alive OK"


                                                        Else
                                                            ' ********************************************************************
                                                            ' ****  UNRECOGNIZED COMMAND *********************************
                                                            ' **********************************************************
                                                            strAPIMessage = "ERROR  UNRECOGNIZED COMMAND"
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            '
            ' See if we asked for help with the commands or this was an invalid command
            '
            If InStr(strAPIMessage, "help") <> 0 Or InStr(strAPIMessage, "?") <> 0 Then
                strAPIMessage = "VALID COMMANDS :" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "  " & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    get 2Dscan xx" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    get collision status" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    get laptop battery" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    get accelerometer distance" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    get voice command" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    set trigger xx" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    set sensor on" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    set sensor off" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    kinect keep alive" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    help" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "    ?" & ControlChars.NewLine
                strAPIMessage = strAPIMessage & "OK"
            Else
                strAPIMessage = "ERROR  UNRECOGNIZED COMMAND:  (" + strAPIMessage + ") OK"
            End If
        End If
        strAPIMessage = strAPIMessage & ControlChars.NewLine

        Return strAPIMessage

    End Function

    Public Sub subAPITimeout()
        boolTimeOut = True
        frmGotAKinect.subDoEvents()
    End Sub

    '
    ' Server Class -- LISTEN AND RESPOND TO SOCKET MESSAGES
    '
    Public Class classAPIServer
        '
        ' This class sets up an TCP/IP server to field GET SET API command requests for
        ' information.  From other robots, computers, etc.  The Swarmie is the server.  When two
        ' swarmies are running and they wish to share information such as voice commands,
        ' detected faces, one swarmie becomes the requesting client asking to GET a face, GET
        ' a vioce command if any, or SET a face direction target.
        '
        '
        ' Establish public properties
        '
        Public Shared Connected As Boolean = False
        Public Shared strAPIMessage As String = String.Empty
        ' 


        Public Shared Sub subMain()

            On Error Resume Next

            Dim bolGracefulExit As Boolean
            Dim bytes As [Byte]() = New [Byte](128) {}
            Dim bytesRecd As Integer
            Dim listener As System.Net.Sockets.Socket
            Dim ipAddress As System.Net.IPAddress
            Dim hostEntry As System.Net.IPHostEntry

            Dim dataPort As String = String.Empty   ' Accumulatively add characters until final frame character \r\n
            '
            ' Get host related information.
            hostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
            ipAddress = System.Net.IPAddress.Loopback

            bolGracefulExit = False   ' When we exit due to a error, kill the while loops

            '
            ' Create a socket connection with the specified server and port. "LISTENER" is not watch dogged
            '
            While boolShutDown = False

                Dim serverEndPoint As System.Net.IPEndPoint = New System.Net.IPEndPoint(ipAddress, 9060)
                Dim listeningSocket As System.Net.Sockets.Socket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
                boolTimeOut = False
                ' Both branches below make a new socket, so this first one is released.
                listeningSocket.Close()

                If System.Net.Sockets.Socket.OSSupportsIPv6 Then
                    ' Server offers to respond to both Ipv6 and IPv4 (it's a feature of a connection, not a socket)
                    ipAddress = System.Net.IPAddress.IPv6Loopback
                    serverEndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.IPv6Any, 9060)
                    listeningSocket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetworkV6, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
                    listeningSocket.SetSocketOption(System.Net.Sockets.SocketOptionLevel.IPv6, System.Net.Sockets.SocketOptionName.IPv6Only, System.Convert.ToInt32(False))
                    listeningSocket.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.DontLinger, True)

                Else
                    ' Netowork interface offers to communicate only via IPv4 in this interface (only one interface card in this box)
                    ipAddress = System.Net.IPAddress.Loopback
                    serverEndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Any, 9060)
                    listeningSocket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

                End If
                '
                '
                ' Start listening for connections.
                '
                ' Program will pause to wait here until a connection is established.
                ' *************************************
                '
                listeningSocket.Bind(serverEndPoint)      ' Begin to listen on the cofigured socket

                listeningSocket.Listen(10)
                '
                '   NOTE: at this point the listeners existence looks like the other end is also 
                '   established and listen mode.  Only when an accept is complete, then this end is 
                '   cleared that since it is connected, as a server it will respond without
                '   subsequent listens, but while connected is not listen enabled.  When the
                '   connection is disctonnected then it will once again be an automatically implied
                '   listener.
                ' 
                '  Remember, the following command puts the program and thread in a WAIT state
                '  until another socket end point makes the Ethernet or ever is relevant connection.
                '
                ' THIS "LISTENER" IS NOT WATCH-DOGGED IN THE PROGRAM LOGIC.
                '
                ' **********************************************************************************
                ' **********************************************************************************
                listener = listeningSocket.Accept()
                listeningSocket.Close()
                ' **********************************************************************************
                ' *********************************************************************************
                '
                ' ***************************
                ' SET SOCKET OPTIONS
                ' ***************************
                '
                listener.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.ReuseAddress, 1)
                listener.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.ReceiveTimeout, 1000)
                listener.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.SendTimeout, 1000)
                listener.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.Debug, True)

                ' ***************************
                ' BEGIN LISTENING AFTER LINK STARTS
                
                ' Begin a port check
                dataPort = Nothing

                Connected = listener.Connected

                While boolShutDown = False And boolTimeOut = False And listener.Connected = True
                    ' Receive the response from the remote device.
                    Threading.Thread.Sleep(50)
                    bytes = New [Byte](128) {}
                    bytesRecd = 0
                    Err.Clear()
                    bytesRecd = listener.Receive(bytes)
                    ' No bytes without a time-out error: the client closed the link, so the next one is accepted.
                    If bytesRecd = 0 And Err.Number = 0 Then Exit While
                    dataPort = dataPort + System.Text.Encoding.ASCII.GetString(bytes, 0, bytesRecd)
                    ' receive and and append dataports until we get a cariage return \r Line feed \n String 
                    ' then we have a complete host message see if we should act upon them.
                    ' ****************************************************
                    ' LOOK FOR COMPLETED COMMAND SET
                    ' ****************************************************
                    ' Is we get an lf charater notice that the command and whatever info come in on this
                    ' same data line, save in strAPIMessage and update this API before returning response.
                    ' With the socket current information from any
                    ' Examine the data to see if it includes a <cr> and <lf>.
                    ' ASCII code 13 = carriage return \r, code 10 is line feed true return \n.
                    '
                    If dataPort.IndexOf(System.Convert.ToChar(13) & System.Convert.ToChar(10)) > -1 Then
                        boolAPIActivity1 = True
                        frmGotAKinect.timerUpdate.Enabled = False
                        strAPIMessage = dataPort
                        strAPIMessage = ftnAPICommands(strAPIMessage)

                        Dim msg As [Byte]() = System.Text.Encoding.ASCII.GetBytes(strAPIMessage)

                        ' Send the message
                        If boolShutDown = False And boolTimeOut = False And listener.Connected = True Then
                            listener.Send(msg)
                        End If
                        ' Clear the dataport
                        dataPort = ""
                        strAPIMessage = ""

                        frmGotAKinect.timerUpdate.Enabled = True
                    End If
                End While

                If Not (listener Is Nothing) Then
                    '
                    '
                    ' *************************************
                    ' close the Socket connection cleanly
                    ' *************************************
                    listener.Shutdown(System.Net.Sockets.SocketShutdown.Both)

                    ' Release the socket.
                    If listener.Connected = True Then
                        ' Allow time for socket to shut down
                        Threading.Thread.Sleep(500)
                        listener.Disconnect(Not boolShutDown)
                        ' Allow time for socket to shut down
                        Threading.Thread.Sleep(500)

                    End If
                    listener.Dispose()

                End If
                Threading.Thread.Sleep(500)
                GC.Collect()
                Threading.Thread.Sleep(500)
                Connected = listener.Connected

            End While

        End Sub
    End Class
    
End Module
