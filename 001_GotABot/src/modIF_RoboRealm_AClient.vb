Imports System.Threading.Thread
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Text.Encoding
''' <summary>
''' Shared handoff between callers and the socket thread: a caller posts strRoboRealmSendMessage and
''' raises the send flag and event, the receive callback posts strRoboRealmReceiveMessage and raises
''' evntRoboRealmDataReceived, and the reader raises evntRoboRealmClientDataPassed once it has
''' copied the reply.
''' </summary>
Module modIF_RoboRealm_AClient
    Public strRoboRealmSendMessage As String = ""
    Public strRoboRealmReceiveMessage As String = ""
    Public evntRoboRealmDataWaitingToSend As New ManualResetEvent(False)
    Public boolRoboRealmDataWaitingToSend As Boolean = False
    Public evntRoboRealmDataSent As New ManualResetEvent(False)
    Public evntRoboRealmDataReceived As New ManualResetEvent(False)
    Public evntRoboRealmClientDataPassed As New ManualResetEvent(False)
    Private boolErrorDetected As Boolean = False

    ''' <summary>
    ''' Only "Fwd" and "Turn" are matched, case-sensitively; any other value leaves sngTime at 0 and
    ''' sends no command, so the wait below lasts 4000 ms before the stop is sent.
    ''' </summary>
    Public Sub ControlRRBot(ByVal sngDistance As Single, ByVal strTypeOfMove As String)
        'control bot with roboRealm commands
        Dim sngTime As Single
        On Error Resume Next
        'strTypeOfMove "turn" or "move"
        'NOTE: within roboRealm use intdistance as the linear or angular velocity in inches/sec
        '    then start a new roborealm timer for the appropriate time (linear or angular)
        '    this timer will be after the delay timer
        '    a) for linear this timer will be 0.5 sec, or the other way, it will be 1/2 sec (intdistance=linear velocity in inches/sec)
        '    b) for angular control this timer will call control via move name angular
        '           (1 intdistance = 1 angle degree)

        If strTypeOfMove = "Fwd" Then
            'find if within acceleration or deceleration range
            If Math.Abs(sngDistance) < sngBotLinearAccelerationDistance Then
                ' Short moves use t = sqrt(d / a), scaled by 1100 rather than 1000; if d / a is 4,
                ' then sngTime = 2 * 1100 = 2200 ms.
                sngTime = Math.Sqrt(Math.Abs(sngDistance) / ftnCmToMapUnits(sngBotLinearAcceleration)) * 1100
            Else
                ' Long moves use (d - 1.4 * accelDistance) / v + accelTime seconds; with d = 100,
                ' 1.4 * accelDistance = 14, v = 20 and accelTime = 0.5, this is 4.8 s, so sngTime
                ' = 4800 ms.
                sngTime = ((Math.Abs(sngDistance) - 1.4 * sngBotLinearAccelerationDistance) / ftnCmToMapUnits(sngBotLinearVelocity) + _
                    sngBotLinearAccelerationTime) * 1000
            End If
        ElseIf strTypeOfMove = "Turn" Then
            If Math.Abs(sngDistance) < sngBotAngularAccelerationDistance Then
                sngTime = Math.Sqrt(Math.Abs(sngDistance) / (sngBotAngularAcceleration)) * 1100
            Else
                sngTime = ((Math.Abs(sngDistance) - 1.4 * sngBotAngularAccelerationDistance) / (sngBotAngularVelocity) + _
                    sngBotAngularAccelerationTime) * 1000
            End If
        End If

        ' CShort rounds to the nearest whole inch; a value outside -32768 to 32767 raises an
        ' error, and On Error Resume Next then skips this whole call, so intDistance keeps its old
        ' value.
        ftnSetVariableRR("intDistance", CStr(CShort(ftnMapUnitsToInches(sngDistance))))
        If strTypeOfMove = "Turn" Then
            ftnSetVariableRR("command", "turn")
        ElseIf strTypeOfMove = "Fwd" Then
            ftnSetVariableRR("command", "move")
        End If
        Dim strResponse As String = " "
        Dim dteEndTime As Date
        Dim dteTime As Date
        subDoEventsIfMainThread()
        dteTime = Now
        ' The deadline is eight times the estimate plus 4 s; 2200 ms gives 21,600 ms.
        dteEndTime = dteTime.AddMilliseconds(sngTime * 8 + 4000)
        Do
            subDoEventsIfMainThread()
            dteTime = Now
        Loop Until dteTime > dteEndTime Or ftnGetVariableFromRR("command") = "0" Or boolStop Or boolCollisionDetected
        ' Sent on every exit (done, timeout, stop or collision); move = 0 is what
        ' AllowRRToControlBot reads as stop.
        ftnSetVariableRR("command", "stop")
        ftnSetVariableRR("move", "0")

    End Sub

    ''' <summary>
    ''' Polls the RoboRealm "move" variable: 0 stops, 1 and 2 drive forward and back, 5 and 6 turn.
    ''' A motion command is issued only from the stopped state, so changing from 1 to 2 needs a 0 in
    ''' between. boolStopped starts False, so a 0 must be seen before the first move.
    ''' </summary>
    Public Sub AllowRRToControlBot()
        Dim strBotCommand As String
        Dim boolStopped As Boolean = False
        Dim intCommand As Integer
        On Error Resume Next

        'delay de-activation of this routine until it finishes executing
        boolAllowRRToControlBotIsActive = True
        While boolAllowRoboRealmToControlBot And classRoboRealmClient.Connected And Not boolShutDown
            subDoEventsIfMainThread()

            ' Val of an empty or non-numeric reply is 0, so a lost reply reads as stop.
            intCommand = CType(Val(ftnGetVariableFromRR("move")), Integer)
            'determine which bot for execution
            If boolER1Selected Then
                Select Case intCommand
                    Case 0
                        If Not boolStopped Then
                            ' The stop command goes out only on the change to stopped, not on
                            ' every pass.
                            tbpBotPose = ftnBotStop(tbpBotPose)
                        End If
                        boolStopped = True
                    Case 1
                        If boolStopped Then
                            boolStopped = False
                            ' The large distance keeps the bot moving until a later 0 stops it.
                            ftnER1_Communicate("move 330 inches", "", 0)
                        End If
                    Case 2
                        If boolStopped Then
                            boolStopped = False
                            ftnER1_Communicate("move -330 inches", "", 0)
                        End If
                    Case 5
                        If boolStopped Then
                            boolStopped = False
                            ftnER1_Communicate("move 720 degrees", "", 0)
                        End If
                    Case 6
                        If boolStopped Then
                            boolStopped = False
                            ftnER1_Communicate("move -720 degrees", "", 0)
                        End If
                End Select
                ' Position and battery are reported on every pass, and only when the ER1 is
                ' selected.
                Dim strPositionFromBot As String = ftnSendCommand("position")
                If InStr(strPositionFromBot, "OK") <> 0 Then strPositionFromBot = strPositionFromBot.Replace("OK", "")
                ftnSetVariableRR("position", strPositionFromBot) 'send position to RoboRealm
                ftnSendCommand("battery")
                ftnSetVariableRR("battery", strStatusBotVoltage)

            End If
        End While
        'reactivate this routine
        boolAllowRRToControlBotIsActive = False

    End Sub

    ''' <summary>
    ''' The name is inserted into the XML unescaped, so it must not contain markup characters. A
    ''' reply of "&lt;response&gt;&lt;command&gt;0&lt;/command&gt;&lt;/response&gt;" yields "0".
    ''' When the tags are missing, the raw reply is returned, which is "" when not connected.
    ''' </summary>
    Public Function ftnGetVariableFromRR(ByVal strVariable As String) As String
        On Error Resume Next
        Dim strCommand As String
        Dim strResponse As String = ""
        Dim strFinal As String

        'basic RoboReam data to be sent template 
        'Tell RoboRealm what type of request you are performing, in this case get a variable
        ' from the server and provide the name of the variable; the response should be
        ' what is in the variable (carried in the appropriately named XML tags)
        ' <request><get_variable>XXXXXXX</get_variable></request>
        strCommand = "<request><get_variable>XXXX</get_variable></request>"
        strCommand = strCommand.Replace("XXXX", strVariable)

        strResponse = ftnSendCommandRR(strCommand)
        ' Replace removes every occurrence of the tag, not just the first.
        If InStr(strResponse, "<response><" & strVariable & ">") <> 0 Then strResponse = strResponse.Replace("<response><" & strVariable & ">", "")
        'trim off the end xml
        If InStr(strResponse, "</" & strVariable & "></response>") <> 0 Then
            strFinal = strResponse.Replace("</" & strVariable & "></response>", "")
        Else
            strFinal = strResponse
        End If

        GC.Collect()
        Return strFinal

    End Function

    ''' <summary>
    ''' The name and value are inserted into the XML unescaped. The raw reply is returned.
    ''' </summary>
    Public Function ftnSetVariableRR(ByVal strVariable As String, ByVal strValue As String) As String
        On Error Resume Next
        Dim strCommand As String
        Dim strResponse As String = ""

        'To change a variable use the set_variable command, and provide the name of the variable
        ' you wish to set along with the desired value.
        ' The response should be "OK"
        ' <request><set_variable><name>ABCD</name><value>123</value></set_variable></request>
        strCommand = "<request><set_variable><name>XXXX</name><value>YYYY</value></set_variable></request>"
        strCommand = strCommand.Replace("XXXX", strVariable)
        strCommand = strCommand.Replace("YYYY", strValue)

        strResponse = ftnSendCommandRR(strCommand)

        GC.Collect()
        Return strResponse
    End Function

    ''' <summary>
    ''' The ack event is reset before the message is posted, and the message string is set before
    ''' the flag and event, so the socket thread never sends a stale string.
    ''' </summary>
    Public Function ftnSendCommandRR(ByVal strCommand As String) As String
        'send a command via roboRealm variable names
        Try
            evntRoboRealmClientDataPassed.Reset()
            strRoboRealmSendMessage = strCommand
            boolRoboRealmDataWaitingToSend = True
            evntRoboRealmDataWaitingToSend.Set()
            ftnSendCommandRR = ftnGetTextRR(True) 'waits for response, use dequeue to get all responses
            GC.Collect()
        Catch ex As Exception
            ftnSendCommandRR = ""
        End Try

    End Function

    ''' <summary>
    ''' The immediate reply from ftnSendCommandRR is discarded. With an empty strResponse, "" is
    ''' returned without waiting.
    ''' </summary>
    Public Function ftnTransmitRR(ByVal strCommand As String, _
    ByVal strResponse As String, ByVal intTimeOut As Integer) As String
        On Error Resume Next
        Dim strTotalResponse As String = ""

        'send the command
        ftnSendCommandRR(strCommand)
        If strResponse <> "" Then strTotalResponse = ftnWaitForExpectedResponseRR(strResponse, intTimeOut)

        Return strTotalResponse
    End Function

    Public Function ftnWaitForExpectedResponseRR(ByVal strTextToWaitFor As String, _
        ByVal intTimeOut As Integer) As String

        On Error Resume Next
        Dim dteEndTime As Date = Now.AddMilliseconds(intTimeOut)
        ftnWaitForExpectedResponseRR = ""
        Do
            ' ftnGetTextRR(False) does not block, so this loop spins and appends the current
            ' stored reply on each pass; the result can contain the same text many times.
            ftnWaitForExpectedResponseRR = ftnWaitForExpectedResponseRR & ftnGetTextRR(False)
        Loop Until Now > dteEndTime Or InStr(ftnWaitForExpectedResponseRR, strTextToWaitFor) <> 0 Or boolStop

    End Function

    ''' <summary>
    ''' When not connected, this returns "" at once. If nothing arrives within 1.5 s, the string
    ''' last posted by the receive callback is returned as is. Setting evntRoboRealmClientDataPassed
    ''' releases the receive callback, which is waiting for it.
    ''' </summary>
    Public Function ftnGetTextRR(ByVal boolWait As Boolean) As String
        On Error Resume Next
        'get text from RR, boolwait=true if wait for a response, =false if no wait
        Dim strReponse As String = ""
        If classRoboRealmClient.Connected Then
            If boolWait Then evntRoboRealmDataReceived.WaitOne(1500, True)

            evntRoboRealmDataReceived.Reset()
            strReponse = strRoboRealmReceiveMessage
            evntRoboRealmClientDataPassed.Set()
        End If

        Return strReponse
    End Function

    Public Class classRoboRealmClient
        Public Shared evntConnectDone As New ManualResetEvent(False)
        Public Shared Connected As Boolean = False

        Public Sub MainRoboRealm()
            Dim arrReceiveBuffer(1023) As Byte
            Dim ipaAddress As IPAddress = IPAddress.Parse("127.0.0.1")
            While Not boolShutDown
                GC.Collect()
                Dim remoteEP As New IPEndPoint(ipaAddress, 6060)
                ' Create a TCP/IP socket.
                Dim sock As New Socket(AddressFamily.InterNetwork, _
                    SocketType.Stream, ProtocolType.Tcp)
                GC.Collect()

                If (boolRoboRealmBotSelected Or _
                boolAllowRoboRealmToControlBot Or _
                boolEnableLocalRR Or boolEnableAVM) And Not boolShutDown Then

                    boolErrorDetected = False
                    sock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                    Try

                        If boolEnableLocalRR And Not Connected And Not boolShutDown Then
                            Sleep(100)

                            ' Connected is set only by the callback, so the fixed 2300 ms pause
                            ' must cover the connect; a slower connect leaves Connected False and
                            ' the next pass tries again.
                            Call sock.BeginConnect(remoteEP, AddressOf classRoboRealmClient.subConnectCallback, sock)
                            GC.Collect()
                            ' Wait for connect.

                            Sleep(2300)
                            If Connected Then
                                ' Receiving is started once per connection; the callback re-arms
                                ' itself.
                                subReceive(sock)
                            End If
                        End If

                        While Connected And (boolRoboRealmBotSelected Or _
                            boolAllowRoboRealmToControlBot Or _
                            boolEnableLocalRR Or boolEnableAVM) And Not boolErrorDetected _
                            And Not boolShutDown
                            'is there data to be sent to rcc?
                            'wait for data to be queued
                            evntRoboRealmDataWaitingToSend.WaitOne(2000)
                            If boolRoboRealmDataWaitingToSend And Not boolErrorDetected And Not boolShutDown Then
                                boolRoboRealmDataWaitingToSend = False
                                subSend(sock, strRoboRealmSendMessage)
                                evntRoboRealmDataWaitingToSend.Reset()
                                GC.Collect()

                            End If
                        End While
                        ' Leaving the loop always disconnects and clears Connected, so the next
                        ' pass reconnects.
                        subDisconnect(sock)
                        Connected = False
                    Catch ex As Exception
                        'a connection error occured
                        subDisconnect(sock)
                        Connected = False
                    End Try
                Else
                    subDisconnect(sock)
                    Connected = False
                End If
                ' When neither local RoboRealm nor AVM is enabled, an idle pass takes 1 s instead
                ' of 500 ms.
                If Not (boolEnableLocalRR Or boolEnableAVM) Then
                    Sleep(500)
                End If
                Sleep(500)
            End While
        End Sub


        ''' <summary>
        ''' Shutdown comes before Disconnect. The socket may be reused unless the program is
        ''' shutting down, and it is disposed either way. The pauses total 1.5 s when the socket is
        ''' still connected.
        ''' </summary>
        Private Sub subDisconnect(ByRef client As Socket)
            'disconnect from RoboRealm
            Try
                If Not client Is Nothing Then
                    If client.Connected Then client.Shutdown(SocketShutdown.Both)
                    If client.Connected Then
                        Sleep(500)
                        client.Disconnect(Not boolShutDown)
                        Sleep(500)
                    End If
                    client.Dispose()
                End If
                Sleep(500)
                GC.Collect()
            Catch ex As Exception
                Connected = False
                boolErrorDetected = True
                System.Threading.Thread.Sleep(500)
            End Try
        End Sub

        ''' <summary>
        ''' Connected mirrors the socket's state after the attempt; a failed attempt leaves it
        ''' False.
        ''' </summary>
        Private Shared Sub subConnectCallback(ByVal ar As IAsyncResult)
            ' Retrieve the client socket from the asynchronous state object.
            ' Complete the connection.
            Try
                Dim client As Socket = CType(ar.AsyncState, Socket)

                If client.Connected And Not boolShutDown Then
                    client.EndConnect(ar)

                    ' Signal that the connection has been made.
                    evntConnectDone.Set()
                End If

                Connected = client.Connected

            Catch ex As Exception
                boolErrorDetected = True
            End Try
        End Sub

        ''' <summary>
        ''' 4096 is passed as the length, so typeSocketClass.byteReceiveBuffer must hold at least
        ''' 4096 bytes.
        ''' </summary>
        Private Shared Sub subReceive(ByVal client As Socket)
            'receive data from roboRealm
            If Connected And Not boolShutDown Then
                Try
                    Dim State As New typeSocketClass
                    State.workSocket = client
                    client.BeginReceive(State.byteReceiveBuffer, 0, typeSocketClass.BufferSize, SocketFlags.None, New AsyncCallback(AddressOf subReceiveCallback), State)
                    GC.Collect()

                Catch ex As Exception
                    boolErrorDetected = True
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Chunks are accumulated until "/response&gt;" appears. Partial text is also posted to
        ''' strRoboRealmReceiveMessage, so a reader that times out can see an incomplete reply. Once
        ''' the reply is complete, the callback waits up to 1.5 s for the reader's acknowledgment
        ''' before it resets both events and reads again.
        ''' </summary>
        Private Shared Sub subReceiveCallback(ByVal ar As IAsyncResult)
            Dim bytesRead As Integer
            Try
                If Connected And Not boolShutDown Then
                    'get data from roboRealm
                    ' Retrieve the state object and the client socket from the asynchronous state object.
                    Dim state As typeSocketClass = CType(ar.AsyncState, typeSocketClass)
                    Dim client As Socket = state.workSocket
                    client.ReceiveTimeout = 5000
                    client.SendTimeout = 5000
                    ' Read data from the socket.
                    bytesRead = client.EndReceive(ar)
                    ' No bytes: RoboRealm closed the link, so MainRoboRealm drops it and reconnects.
                    If bytesRead = 0 Then boolErrorDetected = True
                    If Not boolErrorDetected And bytesRead > 0 And Not boolShutDown Then
                        'add data to the buffer and check for end of data flag
                        ' There might be more data, so store the data received so far.
                        state.sbReceivedData.Append(ASCII.GetString(state.byteReceiveBuffer, 0, bytesRead))

                        'post response
                        strRoboRealmReceiveMessage = state.sbReceivedData.ToString()
                        'all responses end with </response>
                        If strRoboRealmReceiveMessage.IndexOf("/response>") > -1 Then
                            ' Bytes after "/response>" in the same chunk stay in the posted
                            ' message and are not carried into the next one.
                            state.sbReceivedData = New StringBuilder("")
                            'post the message
                            evntRoboRealmDataReceived.Set()
                            evntRoboRealmClientDataPassed.WaitOne(1500)
                            evntRoboRealmDataReceived.Reset()
                            evntRoboRealmClientDataPassed.Reset()

                        End If


                    End If
                    If Not boolErrorDetected Then
                        ' Get the rest of the data.
                        client.BeginReceive(state.byteReceiveBuffer, 0, typeSocketClass.BufferSize, SocketFlags.None, AddressOf subReceiveCallback, state)
                    End If
                End If

            Catch ex As Exception
                boolErrorDetected = True
            End Try
        End Sub

        ''' <summary>
        ''' Blocks until the send callback fires or 10 s pass; the reset makes the next send wait
        ''' fresh. ASCII encoding turns non-ASCII characters into '?'.
        ''' </summary>
        Private Sub subSend(ByVal RoboRealmClientSocket As Socket, ByVal strMessage As String)
            'send data to RoboRealm
            Try

                ' Convert the string data to byte data using ASCII encoding.
                Dim byteData As Byte() = ASCII.GetBytes(strMessage)

                ' Begin sending the data to the remote device.
                RoboRealmClientSocket.BeginSend(byteData, 0, byteData.Length, SocketFlags.None, AddressOf subSendCallback, RoboRealmClientSocket)
                GC.Collect()

            Catch ex As Exception
                boolErrorDetected = True
            End Try
            evntRoboRealmDataSent.WaitOne(10000)
            evntRoboRealmDataSent.Reset()
        End Sub

        ''' <summary>
        ''' The event is set on both paths, so subSend is released whenever this callback runs.
        ''' </summary>
        Private Sub subSendCallback(ByVal ar As IAsyncResult)
            Try

                ' Retrieve the socket from the state object.
                Dim client As Socket = CType(ar.AsyncState, Socket)
                client.EndSend(ar)
                evntRoboRealmDataSent.Set()

            Catch ex As Exception
                evntRoboRealmDataSent.Set()
                boolErrorDetected = True
            End Try
        End Sub

    End Class



End Module
