#Region "Imports"

Imports System.Net
Imports System.Threading
Imports System.Text
Imports System.Net.Sockets

#End Region

Module modLocalRccClient

#Region "Variables"

    Public strLocalRccSendMessage As String = ""
    Public strLocalRccReceiveMessage As String = ""
    Public evntLocalRccDataWaitingToSend As New ManualResetEvent(False)
    Public boolLocalRccDataWaitingToSend As Boolean = False
    Public evntLocalRccDataSent As New ManualResetEvent(False)
    Public evntLocalRccDataReceived As New ManualResetEvent(False)
    Public evntLocalRccClientDataPassed As New ManualResetEvent(False)

    Private intNoResponseCounter As Integer = 0
    Private boolLRccLoggedIn As Boolean = False 'logged in state the server will reconize
    Private boolWaitingForData As Boolean = False
    Private boolErrorDetected As Boolean = False

#End Region

#Region "Main"

    Public Function ftnLRCC_Communicate(ByVal strCommand As String, ByVal strResponse As String, ByVal intTimeOut As Integer) As String

        ' Errors are skipped and the function returns whatever reply it has gathered so far.
        On Error Resume Next

        'make sure local rcc is enbled
        'and connected
        'and not shut down
        ftnLRCC_Communicate = ""

        ' Returns an empty string when the client is disabled, disconnected or shutting down.
        If boolEnableLocalRCC And classLRCCClient.Connected And (Not boolShutDown) Then

            'make sure we are logged into the server
            'and login if we are not
            If boolLRccLoggedIn = False Then
                Call ftnLogin()
            End If

            'send the command
            Call ftnSendCommandLRCC(strCommand)

            'wait for response (if server should reply to command sent)
            If strResponse <> "" Then
                ' Returns all text gathered while waiting, not just the matched part; stays empty
                ' when no reply is expected.
                ftnLRCC_Communicate = ftnWaitForExpectedResponseLRCC(strResponse, intTimeOut)
            End If

            'check to see if server sent login response
            'if so, we are logged out
            '(if the response contains login)
            'if we are not logged in
            'log in
            If ((boolLRccLoggedIn = False) Or InStr(ftnLRCC_Communicate, "login") <> 0) And InStr(strCommand, "Login ") <> 1 Then
                ' A reply containing "login" means the server no longer sees this client as logged
                ' in. The login command itself is not followed by another login; ftnLogin reads
                ' its reply.
                Call ftnLogin()
            End If

            GC.Collect()

        End If

    End Function

    Public Function ftnLogin() As String

        Const cstrLRCCLoginResponse As String = "OK"
        ' Each step waits up to 1000 ms, so login plus the four defaults can take about five
        ' seconds.
        Const cintTimeOut As Integer = 1000

        'login to the server
        boolLRccLoggedIn = True
        ' boolLRccLoggedIn was set True just above so this nested call to ftnLRCC_Communicate does
        ' not call ftnLogin again before the login reply is read; after it, the login command is
        ' not followed by another login, so a refused password ends here.
        ftnLogin = ftnLRCC_Communicate("Login " & strPassword, cstrLRCCLoginResponse, cintTimeOut)

        'check to see if we are logged in
        '(if the response does not contain login then we are logged in)
        boolLRccLoggedIn = (InStr(ftnLogin, "login") = 0)

        'if logged in
        'set some defaults
        If boolLRccLoggedIn And (boolShutDown = False) Then
            'turn off speech sense so we don't hear stray commands
            ftnLRCC_Communicate("sense speech off", cstrLRCCLoginResponse, cintTimeOut)
            'turn off object sense for now
            ftnLRCC_Communicate("set collision detection off", cstrLRCCLoginResponse, cintTimeOut)
            ftnLRCC_Communicate("set obstacle avoidance off", cstrLRCCLoginResponse, cintTimeOut)
            'get response from server from last command
            ftnLogin = ftnLRCC_Communicate("sense objects on", cstrLRCCLoginResponse, cintTimeOut)

        End If

    End Function

    Public Function ftnSendCommandLRCC(ByVal strCommand As String) As String

        'sends a command to local rcc

        'make sure local rcc is enbled
        'and connected
        'and not shut down
        ftnSendCommandLRCC = ""

        If boolEnableLocalRCC And classLRCCClient.Connected And (Not boolShutDown) Then

            Try

                'clear flag so we don't receive old data
                'we aren't trying to empty this, just set it to false so we can tell when the real response comes
                evntLocalRccClientDataPassed.Reset()

                'load command
                strLocalRccSendMessage = strCommand & vbCrLf
                'alert to the new data
                boolLocalRccDataWaitingToSend = True
                evntLocalRccDataWaitingToSend.Set()

                GC.Collect() 'collect memory

            Catch ex As Exception

                ftnSendCommandLRCC = ""

            End Try

        End If

    End Function

    Public Function ftnWaitForExpectedResponseLRCC(ByVal strTextToWaitFor As String, ByVal intTimeOut As Integer) As String

        On Error Resume Next

        'wait for data sent by local rcc
        Dim dteTimeOutTime As DateTime = Now.AddMilliseconds(intTimeOut)

        ftnWaitForExpectedResponseLRCC = ""

        ' Collects text in reads of up to 150 ms until the target appears, the deadline passes or
        ' a stop flag is set. With a 1000 ms timeout that is about seven reads.
        Do
            'get some data
            ftnWaitForExpectedResponseLRCC = ftnWaitForExpectedResponseLRCC & ftnGetTextLRCC(150)
            'exit if we get what we are looking for
        Loop Until (Now > dteTimeOutTime) Or _
            (InStr(ftnWaitForExpectedResponseLRCC, strTextToWaitFor) <> 0) Or _
            boolStop Or _
            boolShutDown

    End Function

    Public Function ftnGetTextLRCC(ByVal intTimeout As Integer) As String

        On Error Resume Next

        ftnGetTextLRCC = ""

        If classLRCCClient.Connected And (Not boolShutDown) Then

            boolWaitingForData = True

            'wait for data
            If intTimeout > 0 Then
                ' A timeout of zero or less skips the wait and returns whatever is already
                ' buffered.
                evntLocalRccDataReceived.WaitOne(intTimeout)
            End If

            ftnGetTextLRCC = strLocalRccReceiveMessage 'send back the data
            strLocalRccReceiveMessage = "" 'clear old data
            boolWaitingForData = False

            evntLocalRccDataReceived.Reset() 'clear this flag so we aren't getting the data twice
            ' Releases the receive callback, which is blocked waiting for this handoff.
            evntLocalRccClientDataPassed.Set() 'set flag so client knows to look for data

        End If


    End Function

#End Region

#Region "LocalRCCClient"

    Public Class classLRCCClient

        Public Shared evntConnectDone As New ManualResetEvent(False)
        Public Shared Connected As Boolean = False

        Public Sub subMain()

            'connects to and handles receiving from server

            On Error Resume Next

            While (boolShutDown = False)

                'set connect flag
                Connected = False
                'clear error flag
                boolErrorDetected = False
                intNoResponseCounter = 0

                ' Loopback only, on the robot port plus 200; a robot port of 5000 gives 5200.
                Dim ipe As New IPEndPoint(IPAddress.Parse("127.0.0.1"), intRobot_Port + 200) 'set end point
                Dim client As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

                client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 1500)
                client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 1500)
                client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, True)

                ' Connected and boolErrorDetected were just cleared, so in practice only the
                ' enable and shutdown flags decide whether to connect.
                If boolEnableLocalRCC And (Connected = False) And (boolErrorDetected = False) And (boolShutDown = False) Then 'connect to server if no Connected.

                    'delay here to give the system a little time to make sure the old connection is closed
                    Thread.Sleep(100)

                    'clear the confirmation flag so we know connect is finished
                    evntConnectDone.Reset()

                    client.BeginConnect(ipe, AddressOf subConnectCallback, client) 'begin connect

                    ' If no connection is made within 1500 ms, Connected stays False, the send
                    ' loop is skipped and the outer loop retries with a new socket.
                    evntConnectDone.WaitOne(1500) 'wait for connection to be established

                    If Connected And (boolShutDown = False) Then
                        ' Receiving is started once per connection; subReceiveCallback posts each
                        ' later receive itself.
                        subReceive(client) 'send socket to receive function
                    End If

                End If

                intNoResponseCounter = 0

                'if connected
                'and no error
                'and not shut down
                While Connected And (boolErrorDetected = False) And (boolShutDown = False)

                    'wait for data or timeout after 1 seconds
                    evntLocalRccDataWaitingToSend.WaitOne(1000)
                    evntLocalRccDataWaitingToSend.Reset()

                    'if there is data to send
                    'and no error
                    'and not shut down
                    If boolLocalRccDataWaitingToSend And (boolErrorDetected = False) And (boolShutDown = False) Then
                        'start send
                        boolLocalRccDataWaitingToSend = False
                        ' subSend blocks up to 300 ms for its callback, so only one command is in
                        ' flight at a time.
                        subSend(client, strLocalRccSendMessage)
                        If intNoResponseCounter > 2 Then boolErrorDetected = True
                    End If

                    Thread.Sleep(10)
                    GC.Collect()

                End While

                ' Runs on every pass, connected or not, before a new socket is built.
                subDisconnect(client)

            End While

        End Sub

        ''' <summary>
        ''' Sleeps between one and two seconds in total, giving the server time to see the close
        ''' before reconnecting.
        ''' </summary>
        Private Sub subDisconnect(ByRef client As Socket)

            'disconnects from server

            Try

                'set flags to disconnect
                Connected = False
                'reset no response counter
                intNoResponseCounter = 0

                Thread.Sleep(500)

                If client IsNot Nothing Then

                    If client.Connected Then
                        client.Shutdown(SocketShutdown.Both) 'stop any more send/recivery
                        Thread.Sleep(500)

                        If client.Connected Then
                            ' The socket is offered for reuse except during shutdown.
                            client.Disconnect(Not boolShutDown) 'disconnect from sever
                        End If
                        Thread.Sleep(500)

                    End If

                    client.Dispose()

                End If

                Thread.Sleep(500)

            Catch ex As Exception 'if any errors, then set error flag
                Connected = False
                ' The error flag is cleared again at the top of the next connect pass in subMain.
                boolErrorDetected = True
            End Try

        End Sub


        Private Shared Sub subConnectCallback(ByVal ar As IAsyncResult)

            'called when server accepts connection (we have connected)

            Try

                'if no error
                'and not shut down
                'and asychrous result not null
                If (boolErrorDetected = False) And (boolShutDown = False) And (ar IsNot Nothing) Then

                    'get the socket from the asynchronous state object
                    Dim client As Socket = CType(ar.AsyncState, Socket)

                    If client IsNot Nothing Then

                        'if connected
                        'and not shut down
                        If client.Connected And (boolShutDown = False) Then
                            'complete connection
                            client.EndConnect(ar)
                            ' Set before the signal, since subMain reads it as soon as it wakes.
                            Connected = True
                            'set flag to signal connect
                            evntConnectDone.Set()
                        End If

                        ' Connected follows the socket's real state whether or not EndConnect ran;
                        ' a failed EndConnect goes to the catch below.
                        Connected = client.Connected

                    End If

                End If

            Catch ex As Exception
                boolErrorDetected = True
                Connected = False
            End Try

        End Sub


        Private Shared Sub subReceive(ByVal client As Socket)
            'starts receiving data from server

            'if connected
            'and no error
            'and socket is not nothing
            'and not shut down
            If Connected And (boolShutDown = False) And (boolErrorDetected = False) And (client IsNot Nothing) Then

                Try
                    'Create the state object.
                    Dim state As New typeSocketClass With {
                        .workSocket = client
                    }
                    'begin receive command
                    client.BeginReceive(state.byteReceiveBuffer, 0, typeSocketClass.BufferSize, 0, New AsyncCallback(AddressOf subReceiveCallback), state)

                    GC.Collect()

                Catch ex As Exception
                    boolErrorDetected = True
                End Try

            End If

        End Sub

        Private Shared Sub subReceiveCallback(ByVal ar As IAsyncResult)
            'called when data is received from the server

            Try

                'if connected
                'and no error
                'and not shut down
                'and asychrous result not null
                If Connected And (boolShutDown = False) And (boolErrorDetected = False) And (ar IsNot Nothing) Then

                    Dim dataRead As Integer

                    'get the socket from the asynchronous state object
                    Dim state As typeSocketClass = CType(ar.AsyncState, typeSocketClass)
                    Dim socketClient As Socket = state.workSocket

                    'Read data from the remote device.
                    dataRead = socketClient.EndReceive(ar)
                    ' No bytes: the server closed the link, so subMain drops it and reconnects.
                    If dataRead = 0 Then boolErrorDetected = True

                    If (Connected = True) And (boolErrorDetected = False) And (dataRead > 0) And (boolShutDown = False) And (socketClient IsNot Nothing) Then

                        'make sure our buffer will not overflow
                        'or lock up system
                        If state.sbReceivedData.Length < UBound(state.byteReceiveBuffer) - dataRead Then
                            ' Each chunk is followed by two spaces, one here and one on the next
                            ' line, so a reply split across two reads has spaces inside it when
                            ' InStr looks for it.
                            state.sbReceivedData.Append(Encoding.ASCII.GetString(state.byteReceiveBuffer, 0, dataRead) & " ")

                            state.sbReceivedData.Append(" ")

                            If strLocalRccReceiveMessage.Length + dataRead < UBound(state.byteReceiveBuffer) Then
                                strLocalRccReceiveMessage = strLocalRccReceiveMessage & state.sbReceivedData.ToString
                                state.sbReceivedData.Clear()
                            End If
                        End If

                        'is we received an entire response, then send the response back to the client
                        If (strLocalRccReceiveMessage.Length > 3) And boolWaitingForData Then 'wait for at least 3 charters to come through before we pass on data
                            If InStr(strLocalRccReceiveMessage, vbCr) <> 0 Then 'wait for end of line before we pass on data

                                evntLocalRccDataReceived.Set() 'let the propper function know that we have data now
                                ' Holds this callback for up to 500 ms until ftnGetTextLRCC has
                                ' taken the text; no new BeginReceive is posted meanwhile, so
                                ' later bytes wait in the socket.
                                evntLocalRccClientDataPassed.WaitOne(500) 'don't let any more data come in untill we are sure we passed our data on to the main sub
                                evntLocalRccClientDataPassed.Reset() 'reset flag no we can receive more data
                                state.sbReceivedData.Clear() 'reset buffers
                                strLocalRccReceiveMessage = ""

                            End If
                        End If

                    End If

                    'begin receive command again
                    'if connected
                    'and not shut down
                    'and no error
                    'and not nothing
                    If Connected And (boolShutDown = False) And (boolErrorDetected = False) And (socketClient IsNot Nothing) Then
                        ' If any flag fails here, receiving stops for good and the send loop in
                        ' subMain ends, leading to a reconnect.
                        socketClient.BeginReceive(state.byteReceiveBuffer, 0, typeSocketClass.BufferSize, 0, New AsyncCallback(AddressOf subReceiveCallback), state)
                    End If

                Else
                    ' A null result or a lost connection is flagged as an error so subMain drops
                    ' the socket and reconnects.
                    boolErrorDetected = True
                End If

            Catch ex As Exception
                boolErrorDetected = True
            End Try

        End Sub

        Private Sub subSend(ByVal LocalRCCClientSocket As Socket, ByVal strMessage As String)

            'begin send to server
            Dim byteData As Byte() = Encoding.ASCII.GetBytes(strMessage) 'convert message to byte array

            Try

                'if connected
                'and not error
                'and not shut down
                'and not nothing
                If Connected And (boolErrorDetected = False) And (boolShutDown = False) And (LocalRCCClientSocket IsNot Nothing) Then
                    LocalRCCClientSocket.BeginSend(byteData, 0, byteData.Length, 0, New AsyncCallback(AddressOf subSendCallback), LocalRCCClientSocket)  'send data
                End If

                GC.Collect() 'collect memory

            Catch ex As Exception
                boolErrorDetected = True
            End Try

            ' Returns after 300 ms even if the send callback never signals.
            evntLocalRccDataSent.WaitOne(300) 'wait for data to be sent 
            evntLocalRccDataSent.Reset() 'reset flag so we don't send again before we are ready

        End Sub

        Private Sub subSendCallback(ByVal ar As IAsyncResult)
            'called when sent ends

            Try

                'if connected
                'and no error
                'and not shut down
                'and result not nothing
                If Connected And (boolErrorDetected = False) And (boolShutDown = False) And (ar IsNot Nothing) Then

                    'retrieve the socket from the state object
                    Dim socketClient As Socket = CType(ar.AsyncState, Socket)
                    socketClient.EndSend(ar) 'a failed send throws here

                    evntLocalRccDataSent.Set() 'signal that data has been sent

                End If

            Catch ex As Exception
                ' Signals even on failure so subSend does not sit out its full 300 ms wait.
                evntLocalRccDataSent.Set() 'signal that data has been sent
                boolErrorDetected = True
            End Try

        End Sub

    End Class

#End Region

End Module
