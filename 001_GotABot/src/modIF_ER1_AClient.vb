Imports System.Threading
Imports System.Text
Imports System.Net
Imports System.Net.Sockets

Module modIF_ER1_AClient

    Public strER1SendMessage As String = ""
    Public strER1ReceiveMessage As String = ""
    Public evntER1DataWaitingToSend As New ManualResetEvent(False)
    Public boolER1DataWaitingToSend As Boolean = False
    Public evntER1DataSent As New ManualResetEvent(False)
    Public evntER1DataReceived As New ManualResetEvent(False)
    Public evntER1ClientDataPassed As New ManualResetEvent(False)
    Dim intNoResponseCounter As Integer = 0
    Dim boolMoveComplete As Boolean = False
    Public strMoveResponse As String = ""
    Dim boolErrorDetected As Boolean = False
    Dim boolLoginInProgress As Boolean = False


    ' -----------------------------------------------------------------------------------------
    '
    ' ftnER1_Communicate
    '
    ' Purpose         : Call this routine to use the TCP connection to control the robot.  
    '                       Pass in the command to be send to the robot, and if the response starts
    '                       with a certain character or string, pass it in the strResponse variable.
    '                       If none is expected, use ""
    '
    '                       The amount of time to wait in milliseconds for the response must be
    '                       specified in the intTimeout variable.  Then it will wait for that
    '                       response to show up up to that time.  
    '
    '                       After the ftnSendCommandER1 is called, the 
    '                       ftnWaitForExpectedResponse is also called to wait for the response
    '                       for the desired pre-determined length of time.
    '
    '                       This mutliplexing type 
    '                       of strategy of first sending the command, then monitoring the objects on the
    '                       Bot and the response and passing everything along when it happens 
    '                       is needed because the ER1 won't execute commands and listen for objects at 
    '                       the same time on the same TCP channel.
    '
    ' -----------------------------------------------------------------------------------------
    Public Function ftnER1_Communicate(ByVal strCommand As String, ByVal strResponse As String, ByVal intTimeOut As Integer) As String

        ' Errors are ignored, so a failing step still returns whatever strReturnVariable holds at
        ' that point.
        On Error Resume Next

        Dim strReturnVariable As String = ""

        ' Returns "" without sending when the socket is down or shutting down.
        If classER1Client.Connected And Not boolShutDown Then

            ' When not logged in, the command is not sent at all. Login is attempted instead and
            ' "" is returned.
            If Not boolBotConnected Then
                strStatusDriving = "ER1 Not Logged In "
                GotABotClass.subUpdateStatusLine()
                ftnLogin()
            ElseIf Not boolShutDown Then

                'Send the command to the robot
                ftnSendCommandER1(strCommand)

                'Wait for the desired amount of time and try to 
                'get the expected response
                If strResponse <> "" Then
                    ' With no expected text the command is sent without waiting, and "" is
                    ' returned.
                    strReturnVariable = ftnWaitForExpectedResponse(strResponse, intTimeOut)
                End If

                'If the response is bad or no response, then reconnect.  There seems to be a memory leak 
                'at the robot and it slowly looses ability to communicate so reconecting helps.
                If (Not boolBotConnected Or InStr(strReturnVariable, "login")) And Not boolLoginInProgress Then
                    ' A reply containing "login" means the robot dropped the session, so the login
                    ' and setup sequence is run again, but not from within that sequence itself.
                    ftnLogin()
                End If

                If strReturnVariable <> "" Then
                    frmDebug.subDebugLog(Color.Green, Now() & "            Received From Bot: " & strReturnVariable)
                End If

                subDoEventsIfMainThread()

            End If
        End If

        Return strReturnVariable

    End Function

    ' -----------------------------------------------------------------------------------------
    '
    ' ftnLogin
    '
    ' Purpose         : This routine sends the "Login" message to the robot when it is first 
    '                       connected and then sets up the robot's sensing and motion settings.
    '
    ' -----------------------------------------------------------------------------------------
    Function ftnLogin() As String

        ' Marked connected before the first command, because ftnER1_Communicate calls ftnLogin
        ' whenever boolBotConnected is False, so the login command would never be sent and the two
        ' routines would call each other without end.
        boolBotConnected = True
        ' The login and setup commands below start no further login (see ftnER1_Communicate).
        boolLoginInProgress = True

        ' Attempt initial logon
        Dim strReturnVariable As String = ftnER1_Communicate("Login " & strPassword, "OK", 1000)

        ' A reply containing "Login" means the login was refused. An empty reply, such as after a
        ' timeout, still counts as logged in.
        boolBotConnected = Not (InStr(strReturnVariable, "Login") <> 0)

        If Not boolBotConnected = True Then
            Debug.Print("Failed to login on first try, might try again.")
        Else

            strStatusDriving = "ER1 Logged In "
            GotABotClass.subUpdateStatusLine()
            ftnER1_Communicate("sense speech off", "OK", 1000)
            ftnER1_Communicate("set collision detection off", "OK", 1000)
            ftnER1_Communicate("set obstacle avoidance off", "OK", 1000)
            ftnER1_Communicate("set linear velocity " & sngBotLinearVelocity, "OK", 1000)
            ftnER1_Communicate("set angular velocity " & sngBotAngularVelocity, "OK", 1000)
            ' Every setup command waits up to 1000 ms for "OK". Failures are not checked, and the
            ' sequence goes on regardless.
            ftnER1_Communicate("set power moving 75", "OK", 1000)

            ftnER1_Communicate("sense objects on", "OK", 1000)

            ' Setup IR stuff
            If boolEnableEvolutionIR_ER1 Then
                ' Sets the threshold value.
                ftnER1_Communicate("ir all threshold " & intEvolution_IR_Threshold, "OK", 1000)

                ' The ER1 supposedly has modulated IR that it repeats by IR all flash.
                ftnER1_Communicate("ir all flash 7 ", "OK", 1000)

            End If


            ' Sense whatever objects
            If boolEnableEvolutionIR_ER1 Then
                ftnER1_Communicate("sense ir", "OK", 1000)
            End If

            ' The return value of ftnLogin is the reply to this last command.
            strReturnVariable = ftnER1_Communicate("sense objects on", "OK", 1000)

        End If

        boolLoginInProgress = False
        Return strReturnVariable

    End Function

    ' -----------------------------------------------------------------------------------------
    '
    ' ftnSendCommandER1
    '
    ' Purpose         : This routine calls the socket server to really send the command 
    '                       over the TCP server and let the communication routine handle 
    '                       waiting for the response.  Rather than send using the socket class
    '                       implemented in this module it just posts a message and lets the 
    '                       socket dedicated thread and class subs send the actual data.
    ' -----------------------------------------------------------------------------------------
    Function ftnSendCommandER1(ByVal strCommand As String) As String

        ' OK, send it to the robot
        Dim strReturnVariable As String = ""

        ' With simulated movement, or when not connected, nothing is sent. The return value is
        ' always "".
        If classER1Client.Connected And Not boolShutDown And Not boolSimulatedMovement Then

            Try

                subDoEventsIfMainThread()

                ' Keep the password out of the log
                Dim strLogCommand As String = strCommand
                ' Only the log copy is masked. The real command still carries the password.
                If Left(strCommand, 6) = "Login " Then
                    strLogCommand = "Login ********"
                End If

                frmDebug.subDebugLog(Color.Purple, Now() & " ################ Sending to Bot: " & strLogCommand)

                '   Make sure the data received flag is off
                evntER1ClientDataPassed.Reset()

                ' Keep this order: message text, then flag, then event. After the event, the
                ' sender thread checks the flag and then reads the text. A second command posted
                ' before the send replaces the first.
                subDoEventsIfMainThread()

                '   Set the message to send
                strER1SendMessage = strCommand & vbCrLf


                ' Set flag
                boolER1DataWaitingToSend = True

                ' send the message
                evntER1DataWaitingToSend.Set()

            Catch ex As Exception
                strReturnVariable = ""
            End Try

        End If

        Return strReturnVariable

    End Function

    ' -----------------------------------------------------------------------------------------
    '
    ' ftnWaitForExpectedResponse
    '
    ' Purpose         : This routine takes in the expected response and waits for an amount 
    '                       of time in milliseconds specified by intTimeOut to expect a particular
    '                       response.  While waiting, it monitors and passes any data for objects 
    '                       senses by the bot and also monitors for any obstacles that must be avoided.
    '
    ' -----------------------------------------------------------------------------------------
    Public Function ftnWaitForExpectedResponse(ByVal strTextToWaitFor As String, ByVal intTimeOut As Integer) As String

        On Error Resume Next

        ' Initialize the Return Variable
        Dim strReturnVariable As String = ""

        If classER1Client.Connected Then

            subDoEventsIfMainThread()

            ' Then keep asking for more in a new string incase the command response 
            ' takes a while to get back
            Dim datTimeOut As Date
            Dim datCurrentTime As Date
            datCurrentTime = Now()
            datTimeOut = datCurrentTime.AddMilliseconds(intTimeOut)

            Dim shrWaitTime As Short
            ' Each read waits at most 150 ms, so during a drive the map, collision check and stop
            ' flags are refreshed several times a second. For example, a 1000 ms timeout gives
            ' about 7 reads.
            shrWaitTime = ftnMinValue(150, intTimeOut)

            Dim boolIsDriving As Boolean

            ' Any expected text containing " done" marks a drive command. The position InStr
            ' returns converts to True when it is nonzero.
            boolIsDriving = InStr(strTextToWaitFor, " done")
            If boolIsDriving Then
                ' Cleared before the loop so that a " done" left over from an earlier move does
                ' not end this wait at once.
                boolMoveComplete = False
            End If

            Do

                subDoEventsIfMainThread()

                ' Replies can arrive in several pieces, so each read is appended until the
                ' expected text appears.
                strReturnVariable = strReturnVariable & ftnGetER1Response(shrWaitTime)

                If boolIsDriving And Not boolCollisionDetected Then
                    subUpdateMapDuringMove()
                    strMoveResponse = strReturnVariable

                    boolCollisionDetected = ftnCheckForCollision()

                    strReturnVariable = strReturnVariable & strGetDigital
                End If

            Loop Until (Now() > datTimeOut) Or (InStr(strReturnVariable, strTextToWaitFor) <> 0) Or (boolShutDown) _
                        Or (boolIsDriving And (boolStop Or boolMoveComplete Or boolCollisionDetected Or boolCollisionPredicted))

            ' If we time out - ask for the response again
            If (Now() > datTimeOut) And Not (boolIsDriving And boolMoveComplete) And Not (boolStop) Then
                ' Only a real timeout is logged and given one more 100 ms read. A completed move
                ' or a stop is not.
                frmDebug.subWriteLogs(Color.Purple, " }}}}}}}}}}  WARNING: Bot Communication Timeout while waiting for response: " & strTextToWaitFor)
                frmDebug.subWriteLogs(Color.Purple, " }}}}}}}}}}                  ftnWaitForExpectedResponse = " & strReturnVariable)

                strReturnVariable = strReturnVariable & ftnGetER1Response(100)

            End If

            ' Sometimes the responses are quite long - like for ir sensors - get the additional data...?
            If (strReturnVariable <> "") And Not (InStr(strReturnVariable, vbCr) <> 0) Then
                ' Without a carriage return the reply may be cut off, so one more 10 ms read is
                ' made.
                strReturnVariable = strReturnVariable & ftnGetER1Response(10)
            End If

            If boolDebugER1IF Then
                frmDebug.subWriteLogs(Color.Purple, " }}}}}}}}}}==== ")
                frmDebug.subWriteLogs(Color.Purple, " }}}}}}}}}}====              strTextToWaitFor = " & strTextToWaitFor)
                frmDebug.subWriteLogs(Color.Purple, " }}}}}}}}}}====              ftnWaitForExpectedResponse = " & strReturnVariable)
                frmDebug.subWriteLogs(Color.Purple, " }}}}}}}}}}==== ")
            End If

            ' This needs to be included for the Drive Using ER1Localization command.  
            ' At the end of the driving the "done" command comes back before the collision status and OK does
            If boolIsDriving And Not boolCollisionDetected Then
                ' A drive reply has " done" before the collision status and "OK", so one short
                ' extra read is made when "OK" is still missing.
                If InStr(strReturnVariable, "OK") = 0 Then
                    strReturnVariable = strReturnVariable & ftnGetER1Response(10)
                End If
            End If

            ' Send back the response
            Return strReturnVariable

        Else

            ' "com error" is returned, and clearing boolBotConnected makes the next
            ' ftnER1_Communicate log in again.
            strReturnVariable = "com error"

            frmDebug.subWriteLogs(Color.Red, " :  WARNING - Bot not connected")
            strStatusDriving = ":  WARNING - Bot not connected"
            GotABotClass.subUpdateStatusLine()
            subDoEventsIfMainThread()

            boolBotConnected = False

        End If

        Return strReturnVariable

    End Function

    ' -----------------------------------------------------------------------------------------
    '
    ' ftnGetER1Response
    '
    ' Purpose         : This routine reads the response from the ER1 that comes in via the
    '                       dedicated TCP socket.  Arriving data is buffered and passed in 
    '                       via the socket handler to a variable strER1ReceiveMessage.  If the
    '                       response holds the end of a drive command, the move is marked complete.
    '
    ' -----------------------------------------------------------------------------------------
    Public Function ftnGetER1Response(ByVal intTimeOut As Integer) As String

        On Error Resume Next

        ' Dimension this return variable so it doesn't use too much resources when we check it
        Dim strReturnVariable As String = ""

        If intTimeOut > 0 Then
            ' A timeout of 0 or less does not wait and only takes whatever text is already
            ' buffered.
            evntER1DataReceived.WaitOne(intTimeOut)
        End If

        'Reset the DataReceived event so it doesn't keep signaling before it is really done
        'with the most recent round of data.
        evntER1DataReceived.Reset()

        strReturnVariable = strER1ReceiveMessage

        ' Cleared after reading so the same text is not returned by the next call, and before the
        ' signal, so text the released socket thread stores next is kept.
        strER1ReceiveMessage = ""

        'Signal that the data has been read, so that the 
        'socket handling thread will know when ready to send more data in
        evntER1ClientDataPassed.Set()

        ' Look for end ("done") of drive command - use this to check for status flags
        If InStr(strReturnVariable, " done") Then
            ' Setting this flag is what ends a drive wait in ftnWaitForExpectedResponse, even
            ' before the full expected text has arrived.
            boolMoveComplete = True
        End If

        Return strReturnVariable

    End Function

    ''' <summary>
    ''' Keeps only characters from 32 to 126. For example, "OK" followed by a carriage return and
    ''' line feed becomes "OK".
    ''' </summary>
    Private Sub subRemoveNonPrintable(ByRef strText As String)
        Dim chrArray() As Char
        chrArray = strText.ToCharArray
        strText = ""
        Dim intASCII As Integer
        For Each chrText As Char In chrArray
            intASCII = Convert.ToInt32(chrText)
            If (intASCII < 127) And (intASCII > 31) Then
                strText = strText & chrText.ToString
            End If
        Next chrText
    End Sub

    Public Sub subUpdateMapDuringMove()

        ' The pose is advanced by dead reckoning on every 150 ms poll of a drive wait, and then
        ' redrawn.
        tbpBotPose = ftnLocalizeUsingDeadReckoning(tbpBotPose, 0)
        GotABotClass.subRedraw(tbpBotPose)

    End Sub


    Public Class classER1Client

        Public Shared evntConnectDone As New ManualResetEvent(False)
        Public Shared Connected As Boolean = False

        ''' <summary>
        ''' Runs on its own thread until shutdown. Each pass builds a new socket, connects, then
        ''' sends until an error or disconnect, and then disposes the socket.
        ''' </summary>
        Sub subMain()

            On Error Resume Next

            ' Keep this running forever 
            While (Not (boolShutDown))

                ' Clean up anything left over
                GC.Collect()

                '   first - set the connected flag to false
                Connected = False
                ' Errors from the last connection are cleared here, so every failure leads to a
                ' fresh reconnect attempt.
                boolErrorDetected = False
                intNoResponseCounter = 0

                Dim robotClientSocket As Socket

                ' Establish the remote endpoint for the socket.
                ' The name of the 
                ' remote device is "Robot".  The Robot's IP Address and the port numbers are 
                ' saved in the module data
                Dim RobotEndPoint As New IPEndPoint(ipRobot_IPAddress, intRobot_Port)

                ' Create a TCP/IP socket to communicate with the ER1
                robotClientSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

                ' Socket timeouts are 1500 ms, the same as the connect wait.
                robotClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 1500)
                robotClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 1500)
                robotClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                robotClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, True)


                ' Start a loop to reconnect each time a connection is lost
                If boolER1Selected And Not Connected And Not boolErrorDetected And Not boolShutDown Then

                    ' Wait 100 msec before connecting
                    Threading.Thread.Sleep(100)

                    ' Connect to the remote endpoint.

                    evntConnectDone.Reset()

                    ' CONNECT the actual network connection to the ER1
                    robotClientSocket.BeginConnect(RobotEndPoint, _
                        New AsyncCallback(AddressOf subConnectCallback), robotClientSocket)
                    GC.Collect()

                    ' Wait for the connect to complete
                    evntConnectDone.WaitOne(1500)

                    ' Start receiving data
                    If Connected Then
                        ' Receiving starts only if the connect callback reported success within
                        ' 1500 ms. Otherwise the inner loop is skipped, the socket is disposed and
                        ' a new one is tried.
                        subReceive(robotClientSocket)
                    End If

                End If

                intNoResponseCounter = 0

                ' Now that it is connected, start a loop waiting for a message to 
                ' send from the program and send it
                While (Connected And Not boolErrorDetected And Not boolShutDown And boolER1Selected)

                    ' This code will provide for a 1-message queue.  If it misses a message,
                    ' then a 2nd message posted will overwrite it, but that should be 
                    ' OK if it is only sending control commands every second or so.

                    ' Wait for message to come 
                    evntER1DataWaitingToSend.WaitOne(1000)
                    ' The wait ends either on a posted message or after 1000 ms. The flag below
                    ' tells the two apart, and the timeout lets the loop recheck shutdown and
                    ' connection state.
                    evntER1DataWaitingToSend.Reset()

                    If boolER1DataWaitingToSend And Not boolErrorDetected And Not boolShutDown Then

                        ' Mark it sent
                        boolER1DataWaitingToSend = False

                        ' send the message
                        subSend(robotClientSocket, strER1SendMessage)

                        ' More than 24 missed responses counts as an error, which ends this loop
                        ' and forces a reconnect.
                        If intNoResponseCounter > 24 Then boolErrorDetected = True

                        GC.Collect()

                    End If

                End While

                subDisconnect(robotClientSocket)

            End While

        End Sub

        Private Sub subDisconnect(ByRef client As Socket)
            Try

                Connected = False
                intNoResponseCounter = 0
                If client IsNot Nothing Then
                    If client.Connected Then
                        client.Shutdown(SocketShutdown.Both)
                        Thread.Sleep(500)

                        ' The Disconnect argument is False only during shutdown.
                        client.Disconnect(Not boolShutDown)
                        Thread.Sleep(500)
                    End If

                    client.Dispose()
                End If
                GC.Collect()
                System.Threading.Thread.Sleep(500)
            Catch ex As Exception
                Connected = False
                ' An error here is cleared again at the top of the outer loop in subMain.
                boolErrorDetected = True
                System.Threading.Thread.Sleep(500)

            End Try

        End Sub

        ' This is called when the connect started in subMain completes.
        ' If it works, it signals evntConnectDone and sets the Connected flag
        Private Shared Sub subConnectCallback(ByVal ar As IAsyncResult)
            Try

                If Not boolErrorDetected And Not boolShutDown Then
                    If Not ar Is Nothing Then

                        Dim client As Socket = CType(ar.AsyncState, Socket)

                        ' Complete the connection.
                        If Not client Is Nothing Then
                            If client.Connected And Not boolShutDown Then
                                client.EndConnect(ar)
                                evntConnectDone.Set()
                            End If

                            ' Connected follows the socket state even when the connect failed.
                            ' evntConnectDone is only set on success, so a failed connect makes
                            ' subMain wait the full 1500 ms.
                            Connected = client.Connected()

                        End If

                    End If
                End If

            Catch ex As Exception
                boolErrorDetected = True
                Connected = False
            End Try
        End Sub

        ' This sub starts listening for incomming messages on the specified socket
        ' Once something comes in, then the callback function is called
        Private Shared Sub subReceive(ByVal client As Socket)

            If Connected And Not boolShutDown And Not boolErrorDetected And Not (client Is Nothing) Then

                Try
                    ' Create the state object to pass into the read code.
                    Dim state As New typeSocketClass
                    state.workSocket = client

                    ' Receive data from the remote device.
                    client.BeginReceive(state.byteReceiveBuffer, 0, typeSocketClass.BufferSize, SocketFlags.None, _
                        New AsyncCallback(AddressOf subReceiveCallback), state)
                    GC.Collect()

                Catch ex As Exception
                    boolErrorDetected = True
                End Try
            End If
        End Sub

        ' Once subReceive has started watching for incomming messages
        ' on the specified socket, this is called when something comes in.
        ' It handles the buffered arriving data and then offers it up in strER1ReceiveMessage
        Private Shared Sub subReceiveCallback(ByVal ar As IAsyncResult)
            Try
                If Connected And Not boolShutDown And Not boolErrorDetected And Not (ar Is Nothing) Then
                    ' Retrieve the state object and the handler socket
                    ' from the asynchronous state object.
                    Dim state As typeSocketClass = CType(ar.AsyncState, typeSocketClass)
                    Dim client As Socket = state.workSocket
                    ' Read data from the remote device.
                    Dim bytesRead As Integer = client.EndReceive(ar)
                    ' No bytes: the robot has closed the connection, so the send loop in subMain
                    ' ends and reconnects, and the receive is not armed again.
                    If bytesRead = 0 Then boolErrorDetected = True
                    ' A whole reply not yet taken by ftnGetER1Response is replaced; a piece without
                    ' a carriage return stays, and this read is added to it.
                    If InStr(strER1ReceiveMessage, vbCr) Then strER1ReceiveMessage = ""

                    If Connected And Not boolErrorDetected And bytesRead > 0 And Not boolShutDown And Not (client Is Nothing) Then

                        ' Give any extra goes to the receive message

                        If state.sbReceivedData.Length < UBound(state.byteReceiveBuffer) - bytesRead Then
                            ' UBound is the last index, one less than the buffer length, so the
                            ' appended text plus this read must stay under that limit.
                            state.sbReceivedData.Append(System.Text.Encoding.ASCII.GetString(state.byteReceiveBuffer, 0, bytesRead) + " ")
                            state.sbReceivedData.Append(" ")

                            If strER1ReceiveMessage.Length + bytesRead < UBound(state.byteReceiveBuffer) Then
                                strER1ReceiveMessage = strER1ReceiveMessage & state.sbReceivedData.ToString
                                state.sbReceivedData.Clear()
                            End If

                        End If

                        ' Data is only handed on once it is longer than 3 characters and holds a
                        ' carriage return. Shorter pieces wait for the next callback.
                        If (strER1ReceiveMessage.Length > 3) Then

                            If InStr(strER1ReceiveMessage, vbCr) Then

                                ' Clear the StringBuilder
                                state.sbReceivedData.Clear()

                                ' Get the new data to the data stream
                                evntER1DataReceived.Set()
                                ' Holds this callback, and so the next BeginReceive, for up to 500
                                ' ms until ftnGetER1Response has taken the message and set
                                ' evntER1ClientDataPassed.
                                evntER1ClientDataPassed.WaitOne(500)
                                evntER1ClientDataPassed.Reset()

                                ' Clear the StringBuilder
                                state.sbReceivedData.Clear()

                            End If

                        End If

                    End If

                    ' Ready to receive the next message
                    If Connected And Not boolShutDown And Not boolErrorDetected And Not (client Is Nothing) Then

                        ' Re-armed only while no error or shutdown is flagged. Otherwise receiving
                        ' stops for this socket.
                        client.BeginReceive(state.byteReceiveBuffer, 0, typeSocketClass.BufferSize, SocketFlags.None, _
                            New AsyncCallback(AddressOf subReceiveCallback), state)

                    End If

                Else
                    ' Any callback arriving after disconnect or error sets the error flag, which
                    ' ends the send loop in subMain.
                    boolErrorDetected = True
                End If

            Catch ex As Exception
                boolErrorDetected = True
            End Try

        End Sub

        ' Once the socket is connected, this routine writes to it
        ' The receive routine is already listening so it should be able to respond
        Private Sub subSend(ByVal ER1ClientSocket As Socket, _
                ByVal strMessage As String)

            ' Convert the string to byte data using ASCII encoding.
            Dim byteData As Byte() = Encoding.ASCII.GetBytes(strMessage)

            ' Begin sending the data to the remote device.
            ' Don't send anything if connected is false or an error has been detected
            Try
                If Connected And Not boolErrorDetected And Not boolShutDown And Not (ER1ClientSocket Is Nothing) Then

                    ER1ClientSocket.BeginSend(byteData, 0, byteData.Length, SocketFlags.None, _
                       New AsyncCallback(AddressOf subSendCallback), ER1ClientSocket)

                End If

                GC.Collect()

            Catch ex As Exception
                boolErrorDetected = True

            End Try

            ' Wait for the move to be sent, with a 300 msec timeout.  If the 
            ' handler doesn't get the signal (meaning a transmission error), then it will just wait
            ' 300 msec and go on.
            evntER1DataSent.WaitOne(300)

            evntER1DataSent.Reset()

        End Sub

        ' This is the special callback for sending a message.
        ' This function is called once the send is complete
        Private Sub subSendCallback(ByVal ar As IAsyncResult)

            Try
                If Connected And Not boolErrorDetected And Not boolShutDown And Not (ar Is Nothing) Then

                    ' Retrieve the socket from the state object.
                    Dim ERClientSocket As Socket = CType(ar.AsyncState, Socket)

                    ' Set the flag signifying all sent
                    evntER1DataSent.Set()

                End If
            Catch ex As Exception
                ' Signals even on failure, so subSend is not held for its full 300 ms.
                evntER1DataSent.Set()
                boolErrorDetected = True
            End Try
        End Sub

    End Class

End Module
