Option Explicit On
Imports System
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.IO

Module modIF_Api1_Server
    ''' <summary>
    ''' Reply text shared by the socket loop and API1ParseAndRespond. subAPIToMainIF fills it with
    ''' the received command, API1ParseAndRespond replaces it with the result of ftnAPICommands, and
    ''' subMain sends whatever it holds once its wait ends.
    ''' </summary>
    Dim strAPIMessage As String
    Dim evntSendComplete As New ManualResetEvent(False)
    ''' <summary>
    ''' subMain resets this before each command and API1ParseAndRespond sets it. subMain waits at
    ''' most 1000 ms, so if nothing sets it in time the reply is the command text as subAPIToMainIF
    ''' left it.
    ''' </summary>
    Dim evntParseComplete As New ManualResetEvent(False)
    ''' <summary>
    ''' Passed to ftnAPICommands with every command, and cleared at each new connection and in
    ''' subAPITimeout, so a login never carries over to the next client.
    ''' </summary>
    Dim boolLoggedIn As Boolean = False
    Dim boolTimeOut As Boolean = False
    ''' <summary>
    ''' Setting boolTimeOut ends subMain's receive loop at its next check, so the current client is
    ''' disconnected and a fresh listener is opened. The top of the outer loop clears the flag
    ''' again.
    ''' </summary>
    Sub subAPITimeout()
        boolTimeOut = True
        boolLoggedIn = False
        subDoEventsIfMainThread()
    End Sub

    Sub API1ParseAndRespond()
        ' If ftnAPICommands raises an error, the assignment is skipped and strAPIMessage keeps the
        ' command text, but evntParseComplete is still set, so subMain does not sit out its full
        ' 1000 ms wait.
        On Error Resume Next
        strAPIMessage = ftnAPICommands(strAPIMessage, boolLoggedIn)
        subDoEventsIfMainThread()
        evntParseComplete.Set()
    End Sub
    Class classAPI1Server
        ''' <summary>
        ''' Raised once for each complete line received, after strAPIMessage has been filled; the
        ''' argument is always True.
        ''' </summary>
        Public Shared Event evntAPICommandReceived(ByVal boolAPICommandReceived As Boolean)
        Public Shared Connected As Boolean = False
        Private Shared boolErrorDetected As Boolean = False
        Private Shared strMessageReceived As String = String.Empty
        Private Shared evntAllDone As New ManualResetEvent(False)
        Public Shared data As String = Nothing

        ''' <summary>
        ''' Serves one client at a time until boolShutDown. Each pass opens a listener, accepts a
        ''' single connection and closes the listener, so other clients wait for the next pass. It
        ''' then trades line-terminated commands for replies until shutdown, timeout or disconnect.
        ''' </summary>
        Shared Sub subMain()
            ' With On Error Resume Next, a failing statement (for example Bind on a port already
            ' in use) is skipped and the next one runs, instead of ending the thread.
            On Error Resume Next
            ' Dim bytes(1024) gives 1025 elements, and that full length is what Receive is
            ' offered.
            Dim bytes(1024) As Byte
            Dim AClientSocket As Socket
            Dim localEndPoint As IPEndPoint
            Dim localIPAddress As IPAddress
            Dim ipHostInfo As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName())
            localIPAddress = IPAddress.Loopback
            Do Until boolShutDown = True
                Dim sListener As Socket
                ' This server uses intRobot_Port + 100 and the second server below uses + 400, so
                ' with port 1000 they take 1100 and 1400.
                localEndPoint = New IPEndPoint(localIPAddress, intRobot_Port + 100)
                sListener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                boolTimeOut = False
                boolErrorDetected = False
                boolLoggedIn = False
                If Socket.OSSupportsIPv6 Then
                    localIPAddress = IPAddress.IPv6Loopback
                    localEndPoint = New IPEndPoint(IPAddress.IPv6Any, intRobot_Port + 100)
                    sListener = New Socket(AddressFamily.InterNetworkV6, SocketType.Stream, ProtocolType.Tcp)
                    ' IPv6Only set to 0 makes the IPv6 socket dual-stack, so IPv4 clients can also
                    ' reach the IPv6Any endpoint. IPv6Any and Any accept on every interface, not
                    ' only loopback.
                    sListener.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, 0)
                    sListener.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, True)
                Else
                    localIPAddress = IPAddress.Loopback
                    localEndPoint = New IPEndPoint(IPAddress.Any, intRobot_Port + 100)
                    sListener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                End If
                sListener.Bind(localEndPoint)
                sListener.Listen(10)
                ' Accept blocks until a client connects; boolShutDown is only checked again after
                ' it returns.
                AClientSocket = sListener.Accept()
                sListener.Close()
                AClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                AClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 1000)
                data = ""   ' empty, not Nothing: a first poll with no bytes must not make a command of a null buffer
                Connected = AClientSocket.Connected
                Do Until boolShutDown = True Or boolTimeOut = True Or AClientSocket.Connected = False
                    Thread.Sleep(50)
                    ReDim bytes(1024)
                    Dim bytesRec As Integer = 0
                    ' Poll waits up to 100000 microseconds (100 ms) for readable data, so with the
                    ' 50 ms sleep an idle pass takes about 150 ms.
                    If AClientSocket.Poll(100000, SelectMode.SelectRead) Then
                        bytesRec = AClientSocket.Receive(bytes, bytes.Length, SocketFlags.None)
                        If bytesRec = 0 Then Exit Do   ' readable with no data: the client has closed the connection
                    End If
                    If bytesRec > 0 Then
                        data = data & System.Text.Encoding.ASCII.GetString(bytes, 0, bytesRec)
                    End If

                    ' Bytes accumulate across passes until a CRLF appears anywhere in data. The
                    ' whole buffer, including any text after the CRLF, is then handed over as one
                    ' command; e.g. "batt" then "ery" & vbCrLf give "battery" & vbCrLf.
                    If Not data.IndexOf(vbCrLf) = -1 Then
                        ' Reset before the hand-off so that a Set left over from the previous
                        ' command cannot release the wait early.
                        evntParseComplete.Reset()
                        subAPIToMainIF(data)
                        evntParseComplete.WaitOne(1000)
                        ' ASCII encoding turns any non-ASCII character in the reply into '?'.
                        Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(strAPIMessage)
                        data = ""
                        If AClientSocket.Connected Then
                            AClientSocket.Send(msg)
                        End If
                    End If
                Loop
                ' Disconnect(True) allows the socket to be reused; during shutdown False is
                ' passed. The half-second pause comes before Connected is published again and a
                ' new listener is built.
                AClientSocket.Disconnect(Not boolShutDown)
                Thread.Sleep(500)
                Connected = AClientSocket.Connected
            Loop
        End Sub
        ''' <summary>
        ''' Chooses the reply seed. A pending timeout answers "API_Timeout", an earlier error or
        ''' timeout on this connection answers "Error_Detected", and otherwise the command itself is
        ''' used. Replies end with vbCr only, not vbCrLf.
        ''' </summary>
        Private Shared Sub subAPIToMainIF(ByVal strMessage As String)
            On Error Resume Next
            If boolTimeOut Then
                evntAllDone.Set()
                strAPIMessage = "API_Timeout" & vbCr
                boolTimeOut = False
                ' boolErrorDetected stays True for the rest of this connection, so any later
                ' command on it gets "Error_Detected"; only the top of subMain's outer loop clears
                ' it.
                boolErrorDetected = True
            ElseIf boolErrorDetected = True Then
                evntAllDone.Set()
                strAPIMessage = "Error_Detected" & vbCr
                boolTimeOut = False
                boolErrorDetected = True
            Else
                strAPIMessage = strMessage
            End If
            RaiseEvent evntAPICommandReceived(True)
        End Sub
  
    End Class
End Module

''' <summary>
''' Same logic as modIF_Api1_Server, but with its own copies of every variable and event, so the two
''' servers keep separate login, timeout and reply state; the port is the only other difference.
''' </summary>
Module modIF_Api2_Server
    Dim strAPIMessage As String
    Dim evntSendComplete As New ManualResetEvent(False)
    Dim evntParseComplete As New ManualResetEvent(False)
    Dim boolLoggedIn As Boolean = False
    Dim boolTimeOut As Boolean = False
    Sub subAPITimeout()
        boolTimeOut = True
        boolLoggedIn = False
        subDoEventsIfMainThread()
    End Sub

    ''' <summary>
    ''' Sets this module's evntParseComplete, which only classAPI2Server.subMain waits on. Calling
    ''' API1ParseAndRespond for this server's command would leave that wait to run out after 1000
    ''' ms.
    ''' </summary>
    Sub API2ParseAndRespond()
        On Error Resume Next
        strAPIMessage = ftnAPICommands(strAPIMessage, boolLoggedIn)
        subDoEventsIfMainThread()
        evntParseComplete.Set()
    End Sub
    Class classAPI2Server
        Public Shared Event evntAPICommandReceived(ByVal boolAPICommandReceived As Boolean)
        Public Shared Connected As Boolean = False
        Private Shared boolErrorDetected As Boolean = False
        Private Shared strMessageReceived As String = String.Empty
        Private Shared evntAllDone As New ManualResetEvent(False)
        Public Shared data As String = Nothing

        Shared Sub subMain()
            On Error Resume Next
            Dim bytes(1024) As Byte
            Dim AClientSocket As Socket
            Dim localEndPoint As IPEndPoint
            Dim localIPAddress As IPAddress
            Dim ipHostInfo As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName())
            localIPAddress = IPAddress.Loopback
            Do Until boolShutDown = True
                Dim sListener As Socket
                ' The second server listens on intRobot_Port + 400.
                localEndPoint = New IPEndPoint(localIPAddress, intRobot_Port + 400)
                sListener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                boolTimeOut = False
                boolErrorDetected = False
                boolLoggedIn = False
                If Socket.OSSupportsIPv6 Then
                    localIPAddress = IPAddress.IPv6Loopback
                    localEndPoint = New IPEndPoint(IPAddress.IPv6Any, intRobot_Port + 400)
                    sListener = New Socket(AddressFamily.InterNetworkV6, SocketType.Stream, ProtocolType.Tcp)
                    sListener.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, 0)
                    sListener.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, True)
                Else
                    localIPAddress = IPAddress.Loopback
                    localEndPoint = New IPEndPoint(IPAddress.Any, intRobot_Port + 400)
                    sListener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                End If
                sListener.Bind(localEndPoint)
                sListener.Listen(10)
                AClientSocket = sListener.Accept()
                sListener.Close()
                AClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                AClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 1000)
                data = ""   ' empty, not Nothing: a first poll with no bytes must not make a command of a null buffer
                Connected = AClientSocket.Connected
                Do Until boolShutDown = True Or boolTimeOut = True Or AClientSocket.Connected = False
                    Thread.Sleep(50)
                    ReDim bytes(1024)
                    Dim bytesRec As Integer = 0
                    If AClientSocket.Poll(100000, SelectMode.SelectRead) Then
                        bytesRec = AClientSocket.Receive(bytes, bytes.Length, SocketFlags.None)
                        If bytesRec = 0 Then Exit Do   ' readable with no data: the client has closed the connection
                    End If
                    If bytesRec > 0 Then
                        data = data & System.Text.Encoding.ASCII.GetString(bytes, 0, bytesRec)
                    End If

                    ' Same CRLF rule as the first server: the whole accumulated buffer becomes one
                    ' command and is then cleared.
                    If Not data.IndexOf(vbCrLf) = -1 Then
                        evntParseComplete.Reset()
                        subAPIToMainIF(data)
                        evntParseComplete.WaitOne(1000)
                        Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(strAPIMessage)
                        data = ""
                        If AClientSocket.Connected Then
                            AClientSocket.Send(msg)
                        End If
                    End If
                Loop
                AClientSocket.Disconnect(Not boolShutDown)
                Thread.Sleep(500)
                Connected = AClientSocket.Connected
            Loop
        End Sub
        Private Shared Sub subAPIToMainIF(ByVal strMessage As String)
            On Error Resume Next
            If boolTimeOut Then
                evntAllDone.Set()
                strAPIMessage = "API_Timeout" & vbCr
                boolTimeOut = False
                boolErrorDetected = True
            ElseIf boolErrorDetected = True Then
                evntAllDone.Set()
                strAPIMessage = "Error_Detected" & vbCr
                boolTimeOut = False
                boolErrorDetected = True
            Else
                strAPIMessage = strMessage
            End If
            RaiseEvent evntAPICommandReceived(True)
        End Sub
  
    End Class
End Module
