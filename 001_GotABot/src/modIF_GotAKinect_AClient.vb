' Runs a TCP client link to the GotAKinect server on port 9060 and turns its text replies into
' robot state. A caller thread posts a command through ftnTransmitGotAKinect, which stores the
' text and signals evntGotAKinectDataWaitingToSend, and the socket thread in MainGotAKinect picks
' it up and sends it. The receive callback gathers bytes into strGotAKinectReceiveMessage. Once a
' carriage return arrives, it signals evntGotAKinectDataReceived and holds until
' ftnWaitForExpectedResponseGotAKinect has taken the text and set evntGotAKinectClientDataPassed.
' The reply then goes to subKinectParse, which fills scan ranges, turns toward a face or sound,
' raises collision codes, records laptop battery or passes voice commands on. Socket failures or
' repeated silence set boolErrorDetected, which makes the main loop drop the socket and connect
' again.
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Collections.Concurrent

Module modIF_GotAKinect_AClient

    ''' <summary>
    ''' Outgoing command with CRLF appended, written by ftnSendCommandGotAKinect and read by the
    ''' socket thread when it sends.
    ''' </summary>
    Public strGotAKinectSendMessage As String = ""
    ''' <summary>
    ''' Reply text built up by the receive callback; the waiting reader copies and empties it, so it
    ''' holds only the reply not yet taken.
    ''' </summary>
    Public strGotAKinectReceiveMessage As String = ""

    ''' <summary>
    ''' The event wakes the send loop early, but the loop only sends when the flag below is set, so
    ''' both must be raised together.
    ''' </summary>
    Public evntGotAKinectDataWaitingToSend As New ManualResetEvent(False)
    Public boolGotAKinectDataWaitingToSend As Boolean = False

    ''' <summary>
    ''' Set by subSendCallback on success and on failure, so subSend never waits past its 1500 ms
    ''' limit.
    ''' </summary>
    Public evntGotAKinectDataSent As New ManualResetEvent(False)
    Public evntGotAKinectDataReceived As New ManualResetEvent(False)
    ''' <summary>
    ''' Handshake back to the receive callback, which stays blocked until this is set, so no new
    ''' bytes are read before the reader has taken the last reply.
    ''' </summary>
    Public evntGotAKinectClientDataPassed As New ManualResetEvent(False)

    Private boolTransmitInProgress As Boolean = False
    ''' <summary>
    ''' Consecutive empty replies; a parsed scan or voice command also clears it.
    ''' </summary>
    Private intNoResponseCounter As Integer = 0
    ''' <summary>
    ''' Consecutive face reports at the centre token "320"; past three, the audio direction is used
    ''' instead.
    ''' </summary>
    Private intNoFaceCount As Integer = 0

    ''' <summary>
    ''' Shared failure flag set by socket callbacks, disconnect errors and repeated silence;
    ''' MainGotAKinect reads it to tear the link down and reconnect.
    ''' </summary>
    Private boolErrorDetected As Boolean = False

    ''' <summary>
    ''' Queues one command, then blocks up to intTimeOut ms for the reply and returns its text;
    ''' returns "" when offline, shutting down or simulating movement.
    ''' </summary>
    Public Function ftnTransmitGotAKinect(strCommand As String, strResponse As String, intTimeOut As Integer) As String
        On Error Resume Next
        ftnTransmitGotAKinect = ""
        If classGotAKinectClient.Connected = False Then Exit Function
        If boolShutDown = True Then Exit Function
        If boolSimulatedMovement Then Exit Function

        Application.DoEvents()
        ' Application.DoEvents lets UI handlers run, and one may call in here again; the flag
        ' makes such a nested call return "Transmit already in progress" instead of overwriting
        ' the pending command.
        If boolTransmitInProgress = True Then
            If boolDebugKinect_IF Then frmDebug.subWriteLogs(Color.Green, " ******  Kinect Transmit already in progress for: " & strCommand & vbCrLf)
            ftnTransmitGotAKinect = "Transmit already in progress"
            Exit Function
        Else
            boolTransmitInProgress = True
        End If

        ftnSendCommandGotAKinect(strCommand)
        Application.DoEvents() : Application.DoEvents()
        ftnTransmitGotAKinect = ftnWaitForExpectedResponseGotAKinect(strResponse, intTimeOut)
        Application.DoEvents()

        ' With On Error Resume Next, an error in the steps above still falls through to this line,
        ' so the guard is always released.
        boolTransmitInProgress = False


    End Function

    ''' <summary>
    ''' Only hands the command to the socket thread; it does not wait for the send and returns "" in
    ''' every path.
    ''' </summary>
    Public Function ftnSendCommandGotAKinect(strCommand As String) As String
        Dim iex As Exception
        ftnSendCommandGotAKinect = ""
        If boolDebugKinect_IF Then frmDebug.subWriteLogs(Color.Green, " $$$$$  Kinect Send command:: " & strCommand & vbCrLf)

        If classGotAKinectClient.Connected = False Then Exit Function
        If boolShutDown = True Then Exit Function
        If boolSimulatedMovement Then Exit Function
        Try
            ' The text is stored before the flag and event are raised, so the socket thread finds
            ' the new command when it wakes.
            strGotAKinectSendMessage = strCommand & vbCrLf
            boolGotAKinectDataWaitingToSend = True
            evntGotAKinectDataWaitingToSend.Set()
        Catch iex
            ftnSendCommandGotAKinect = ""
        End Try
    End Function


    ''' <summary>
    ''' Waits for a complete reply, hands it back, empties the shared buffer and parses it; on
    ''' timeout it returns whatever partial text was buffered, usually "".
    ''' </summary>
    Public Function ftnWaitForExpectedResponseGotAKinect(strTextToWaitFor As String, intTimeOut As Integer) As String
        On Error Resume Next
        ftnWaitForExpectedResponseGotAKinect = ""

        evntGotAKinectDataReceived.WaitOne(intTimeOut)
        ' Reset here so the next call waits for a fresh reply instead of passing straight through
        ' on this one.
        evntGotAKinectDataReceived.Reset()
        ftnWaitForExpectedResponseGotAKinect = strGotAKinectReceiveMessage
        strGotAKinectReceiveMessage = ""
        ' A missing reply counts; after more than two in a row MainGotAKinect rebuilds the link.
        If ftnWaitForExpectedResponseGotAKinect = "" Then intNoResponseCounter += 1 Else intNoResponseCounter = 0
        If intNoResponseCounter > 2 Then boolErrorDetected = True

        ' Releases the receive callback held at its handoff wait so it can resume reading.
        evntGotAKinectClientDataPassed.Set()

        If boolDebugKinect_IF Then frmDebug.subWriteLogs(Color.Green, " $$$$$ Kinect Received Data: " & ftnWaitForExpectedResponseGotAKinect & vbCrLf)
        ' Parsing runs on the caller's thread, so the pose turns and status updates it triggers
        ' happen there too.
        subKinectParse(ftnWaitForExpectedResponseGotAKinect)

    End Function


    ''' <summary>
    ''' Dispatches on keywords in the order scan, face, collision, laptop battery, command, and
    ''' every branch exits, so one reply is handled by one branch only. The parameter shares the
    ''' module field's name, so inside this sub that name means the passed text, not the shared
    ''' buffer.
    ''' </summary>
    Public Sub subKinectParse(strGotAKinectReceiveMessage As String)
        On Error Resume Next
        Dim strArray() As String
        Dim shortKeywordLocation As Short
        Dim intNumberOfVectors As Integer
        Dim shortIndex, shortFindTheOK As Short
        Dim sngKinectCalibrate, sngKinectCurveAdjust, sngKinectRange As Single
        Dim shortFaceIndex As Short, intFaceTurnAmount As Integer
        Dim intAudioTurnAmount As Integer
        Dim indexOfLaptop As Short
        ' The receive callback pads chunks with spaces, so the split yields empty tokens and
        ' keywords must be matched as exact tokens.
        strArray = strGotAKinectReceiveMessage.Split(CType(" ", Char()))

        ' Needs more tokens than scan vectors. With 3 vectors, "scan 100 200 300 OK" puts "scan"
        ' at index 0, the ranges at 1 to 3 and "OK" at 4.
        If InStr(strGotAKinectReceiveMessage, "scan") <> 0 And (UBound(strArray) > intNumberOfScanVectors) Then
            'found the beginning of the scan, "scan ".  All values after that belong to the scan, except for the last value "OK", which is a terminator
            shortKeywordLocation = ftnFindKeywordIndex("scan", strArray)
            intNumberOfVectors = 0
            ' The terminator must sit exactly N+1 tokens after the keyword; a scan with a missing
            ' or extra value fails this test.
            shortFindTheOK = shortKeywordLocation + intNumberOfScanVectors + 1
            If shortFindTheOK <= UBound(strArray) Then
                If InStr(strArray(shortFindTheOK), "OK") <> 0 Then
                    intNumberOfVectors = intNumberOfScanVectors
                End If
            End If
            ' On a failed check the count is still zero, so no range is written and the last
            ' vector keeps the sentinel set by ftnGetKinectRangeData, which then asks again.
            If intNumberOfVectors <> intNumberOfScanVectors Then
                'invalid number of vectors
                frmDebug.subWriteLogs(Color.Green, " ****** Invalid Number of Kinect Vectors " & strGotAKinectReceiveMessage & vbCrLf)
                subDoEventsIfMainThread()
                For shortIndex = 0 To (intNumberOfVectors - 1)
                    trvScanVectors(shortIndex).sngRange = 0
                Next
                Exit Sub
            End If
            ' The locals shadow module settings of the same name, hence the qualified reads.
            sngKinectCalibrate = modPublicDeclarations.sngKinectCalibrate / 10
            sngKinectCurveAdjust = modPublicDeclarations.sngKinectCurveAdjust / 29.25
            For shortIndex = 0 To (intNumberOfVectors - 1)
                ' Vector i takes the token i+1 after the keyword. Example: raw 150 with
                ' sngKinectCalibrate 10 gives factor 1 and 150 cm to ftnCmToMapUnits;
                ' sngKinectCurveAdjust 0.2925 gives 0.01, so a vector at angle 20 is scaled by
                ' 1.2.
                sngKinectRange = ftnCmToMapUnits(Val(strArray(shortIndex + shortKeywordLocation + 1)) * sngKinectCalibrate)
                sngKinectRange = sngKinectRange * (1 + (sngKinectCurveAdjust * Math.Abs(trvScanVectors(shortIndex).sngAngle)))
                trvScanVectors(shortIndex).sngRange = sngKinectRange
            Next
            ' A complete scan counts as a reply for the silence count.
            intNoResponseCounter = 0
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "scan") <> 0 Then
            'error getting scan data, ignore it for now!
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "face") <> 0 And (UBound(strArray) > 2) And boolLookAtMe Then
            shortFaceIndex = ftnFindKeywordIndex("face", strArray)
            ' Needs two values after the keyword; a missing keyword yields an index past the end
            ' and fails here.
            If UBound(strArray) > (2 + shortFaceIndex) Then
                strStatusDriving = "Look at Me: " & strArray(1 + shortFaceIndex) & " " & strArray(2 + shortFaceIndex)
                GotABotClass.subUpdateStatusLine()
                ' A string compare, so only the exact token "320" counts as a lost face.
                If strArray(1 + shortFaceIndex) <> "320" Then
                    'on screen image is 640 x 480
                    intNoFaceCount = 0
                    ' From "face 353.5 385.5 OK": 58.5 × 33.5 / 640 ≈ 3.06, stored as Integer 3,
                    ' not above 3, so no turn. x = 480 gives 14.6, rounded to 15, and the bot
                    ' turns; the sign follows x minus 320.
                    intFaceTurnAmount = (58.5 * (Val(strArray(1 + shortFaceIndex)) - 320)) / 640
                    If Not boolStop Then
                        If Not boolBotIsMoving Then
                            If Math.Abs(intFaceTurnAmount) > 3 Then
                                tbpBotPose = ftnBotTurn(tbpBotPose, intFaceTurnAmount, False)
                            End If
                        End If
                    End If
                Else
                    'Lost face image
                    intNoFaceCount += 1
                    ' Acts on the fourth lost report in a row; the count resets only when the
                    ' audio token is nonzero.
                    If intNoFaceCount > 3 Then
                        If strArray(2 + shortFaceIndex) <> "0" Then
                            intNoFaceCount = 0
                            ' The second token is negated, so "25" gives -25, exceeds 10, and
                            ' turns. The count was already cleared, so a small value still
                            ' restarts the wait.
                            intAudioTurnAmount = -Val(strArray(2 + shortFaceIndex))
                            If Not boolStop Then
                                If Not boolBotIsMoving Then
                                    If Math.Abs(intAudioTurnAmount) > 10 Then
                                        tbpBotPose = ftnBotTurn(tbpBotPose, intAudioTurnAmount, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "collision") And InStr(strGotAKinectReceiveMessage, "right") <> 0 Then
            boolCollisionDetectionEnable = True
            byteCollisionCode_API = 6
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "collision") And InStr(strGotAKinectReceiveMessage, "left") <> 0 Then
            boolCollisionDetectionEnable = True
            byteCollisionCode_API = 5
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "collision") And InStr(strGotAKinectReceiveMessage, "rear") <> 0 Then
            boolCollisionDetectionEnable = True
            byteCollisionCode_API = 3
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "collision") <> 0 Then
            boolCollisionDetectionEnable = True
            byteCollisionCode_API = 4
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "laptop") <> 0 And InStr(strGotAKinectReceiveMessage, "battery") <> 0 Then
            indexOfLaptop = ftnFindKeywordIndex("laptop", strArray)
            If UBound(strArray) > (2 + indexOfLaptop) Then
                If Val(strArray(2 + indexOfLaptop) >= 0) Then
                    sngLaptopBatteryPercent = Int(Val(strArray(2 + indexOfLaptop)) * 100)
                    GotABotClass.subUpdateAllText(tbpBotPose)
                End If
            End If
            Exit Sub
        ElseIf InStr(strGotAKinectReceiveMessage, "command") <> 0 Then
            ' Voice commands go to subVoiceParse and also count as a reply for the silence count.
            subVoiceParse(strGotAKinectReceiveMessage)
            intNoResponseCounter = 0
            Exit Sub
        Else
            ' $ get 2Dscan 20
            ' $$$$$ Kinect Received Data: sensor camera angle 3.5 OK 
            ' $$$$$ Kinect Received Data: sensor on OK 
            ' $$$$$ Kinect Received Data: set 2DPitch 1.6 OK 
            ' $$$$$ Kinect Received Data: cmd blank 
            ' $$$$$ Kinect Received Data: face 353.5 385.5 OK 
            If boolDebugKinect_IF Then
                ' Known acknowledgements stay silent; anything else is logged with the last
                ' command sent (module field) and this reply (parameter).
                If InStr(strGotAKinectReceiveMessage, "cmd blank") Then
                    ' not an error
                ElseIf InStr(strGotAKinectReceiveMessage, "sensor on") Then
                    ' not an error
                ElseIf InStr(strGotAKinectReceiveMessage, "sensor off") Then
                    ' not an error
                ElseIf InStr(strGotAKinectReceiveMessage, "trigger OK") Then
                    ' not an error
                ElseIf InStr(strGotAKinectReceiveMessage, "alive OK") Then
                    ' not an error
                Else
                    frmDebug.subWriteLogs(Color.Green, " ****** Invalid Kinect Response for: " & strGotAKinectSendMessage & vbCrLf)
                    frmDebug.subWriteLogs(Color.Green, " ******                    Response: " & strGotAKinectReceiveMessage & vbCrLf)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first token exactly equal to the keyword. With no match the loop
    ''' runs off the end and returns UBound+1, e.g. 3 for a three-token array, which the callers'
    ''' bounds checks reject.
    ''' </summary>
    Public Function ftnFindKeywordIndex(strKeyword As String, strArray() As String) As Short
        Dim shortIndex As Short
        ftnFindKeywordIndex = 0
        For shortIndex = 0 To UBound(strArray)
            If strArray(shortIndex) = strKeyword Then
                Exit For
            End If
        Next
        ftnFindKeywordIndex = shortIndex
    End Function

    ''' <summary>
    ''' Requests a scan up to three times, 1500 ms each, using the last vector as a sentinel: set to
    ''' -8888 first and overwritten only by a fully parsed scan. In look-at-me mode nothing is sent
    ''' and the fresh flag stays false.
    ''' </summary>
    Public Function ftnGetKinectRangeData() As String
        On Error Resume Next
        boolScanVectorsAreFresh = False
        trvScanVectors(intNumberOfScanVectors - 1).sngRange = -8888
        Application.DoEvents()

        If Not boolLookAtMe Then
            ftnGetKinectRangeData = ftnTransmitGotAKinect("get 2Dscan " & intNumberOfScanVectors.ToString, "OK", 1500)
        End If

        ' A retry is skipped once boolStop is set.
        If trvScanVectors(intNumberOfScanVectors - 1).sngRange = -8888 And Not boolStop And Not boolLookAtMe Then
            If boolDebugKinect_IF Then frmDebug.subWriteLogs(Color.Green, " ****** No Kinect Data Received 1: " & ftnGetKinectRangeData)
            Application.DoEvents()
            ftnGetKinectRangeData = ftnTransmitGotAKinect("get 2Dscan " & intNumberOfScanVectors.ToString, "OK", 1500)
        End If

        If trvScanVectors(intNumberOfScanVectors - 1).sngRange = -8888 And Not boolStop And Not boolLookAtMe Then
            If boolDebugKinect_IF Then frmDebug.subWriteLogs(Color.Green, " ****** No Kinect Data Received 2: " & ftnGetKinectRangeData)
            Application.DoEvents()
            ftnGetKinectRangeData = ftnTransmitGotAKinect("get 2Dscan " & intNumberOfScanVectors.ToString, "OK", 1500)
        End If

        If trvScanVectors(intNumberOfScanVectors - 1).sngRange = -8888 And Not boolStop And Not boolLookAtMe Then
            If boolDebugKinect_IF Then frmDebug.subWriteLogs(Color.Green, " ****** No Kinect Data Received 3: " & ftnGetKinectRangeData)
        End If

        If trvScanVectors(intNumberOfScanVectors - 1).sngRange <> -8888 Then
            boolScanVectorsAreFresh = True
        End If

    End Function

    ''' <summary>
    ''' Connected is shared so the module functions and the shared socket callbacks all see one link
    ''' state.
    ''' </summary>
    Public Class classGotAKinectClient

        ' ManualResetEvent instances signal completion.
        Public Shared evntConnectDone As New ManualResetEvent(False)

        Public Shared Connected As Boolean = False

        ''' <summary>
        ''' Runs on its own thread until boolShutDown; each pass builds a socket, connects, starts
        ''' reading, then serves queued sends until an error, pausing 1500 ms between passes.
        ''' </summary>
        Public Sub MainGotAKinect()

            '-------------------------------------------------------------------------------------------------------
            '   this loop keeps trying to connect to the server
            '-------------------------------------------------------------------------------------------------------
            'Connect to a remote device.
            Dim bytes(4095) As Byte
            ' The address is read once, so a later change takes effect only on a new call of this
            ' sub.
            Dim kinectIpAddress As IPAddress = ipKinectAddress

            While boolShutDown = False
                GC.Collect()
                Dim kinectEndPoint As IPEndPoint
                Dim client As Socket
                kinectEndPoint = New IPEndPoint(kinectIpAddress, 9060)
                client = New Socket(AddressFamily.InterNetwork, _
                    SocketType.Stream, ProtocolType.Tcp)
                client.SendTimeout = 2000
                client.ReceiveTimeout = 2000

                If boolShutDown = False Then
                    ' Marking the link down stops both the send loop and the receive callback, and
                    ' clearing the count keeps the next connection from failing at once.
                    If boolErrorDetected Or intNoResponseCounter > 2 Then
                        Connected = False 'stop receiving thread and start over!
                        intNoResponseCounter = 0
                        If (client IsNot Nothing) Then
                            If client.Connected Then
                                Connected = False
                                client.Disconnect(Not boolShutDown)
                            End If
                        End If
                    End If
                    ' Cleared before the new attempt so the send loop below can run.
                    boolErrorDetected = False
                    Try
                        kinectEndPoint = New IPEndPoint(kinectIpAddress, 9060)
                        client = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                        client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)

                        If (kinectEndPoint IsNot Nothing) Then
                            If Connected = False And boolShutDown = False Then
                                Thread.Sleep(100)
                                ' BeginConnect returns at once; the one-second sleep is the only
                                ' wait for subConnectCallback, and reading starts only if
                                ' Connected is set by then.
                                client.BeginConnect(kinectEndPoint, AddressOf subConnectCallback, client)
                                GC.Collect()
                                Thread.Sleep(1000)

                                'Receive the response from the remote device.
                                If Connected And boolShutDown = False Then
                                    subReceive(client)
                                End If

                            End If
                            ' Wakes on the send event or every second to recheck the flags; the
                            ' event and flag are cleared only after subSend returns.
                            While Connected And boolErrorDetected = False And boolShutDown = False
                                evntGotAKinectDataWaitingToSend.WaitOne(1000)
                                If boolGotAKinectDataWaitingToSend Then
                                    If boolErrorDetected = False And boolShutDown = False Then
                                        'Send the data through the socket
                                        subSend(client, strGotAKinectSendMessage)
                                        evntGotAKinectDataWaitingToSend.Reset()
                                        boolGotAKinectDataWaitingToSend = False
                                        GC.Collect()
                                    End If
                                End If
                            End While
                            ' Closes the socket only when leaving for shutdown or an error.
                            If boolShutDown = True Or boolErrorDetected = True Then
                                subDisconnect(client)
                                Connected = False
                            End If
                        End If
                    Catch ex As Exception
                        subDisconnect(client)
                        Connected = False
                    End Try
                Else
                    subDisconnect(client)
                    Connected = False
                End If

                ' Pause between connection attempts.
                Thread.Sleep(1500)
            End While

        End Sub

        ''' <summary>
        ''' Shuts down both directions, disconnects with reuse allowed unless shutting down, and
        ''' disposes; any exception marks the link failed so the main loop starts over.
        ''' </summary>
        Private Sub subDisconnect(ByRef client As Socket)
            Try
                If client IsNot Nothing Then
                    client.Shutdown(SocketShutdown.Both)
                    If client.Connected Then
                        Thread.Sleep(500)
                        client.Disconnect(Not boolShutDown)
                        Thread.Sleep(500)
                    End If
                    client.Dispose()
                End If
                Thread.Sleep(500)
                GC.Collect()
            Catch ex As Exception
                Connected = False
                boolErrorDetected = True
                Thread.Sleep(500)
            End Try
        End Sub

        ''' <summary>
        ''' Connected mirrors the socket's state after the attempt; any exception marks the link
        ''' failed.
        ''' </summary>
        Private Shared Sub subConnectCallback(ByVal ar As IAsyncResult)
            ' Retrieve the socket from the state object.
            Try
                Dim client As Socket = CType(ar.AsyncState, Socket)

                ' Complete the connection.
                If client.Connected And boolShutDown = False Then
                    client.EndConnect(ar)
                    ' Signal that the connection has been made.
                    evntConnectDone.Set()
                End If
                Connected = client.Connected
            Catch ex As Exception
                boolErrorDetected = True
                Connected = False
            End Try
        End Sub

        ''' <summary>
        ''' Starts the first asynchronous read into a fresh state object; later reads are re-armed
        ''' by subReceiveCallback, so one read is pending at a time.
        ''' </summary>
        Private Shared Sub subReceive(ByVal client As Socket)
            ' Begin receiving the data from the remote device.
            If Connected Then
                Try
                    Dim state As New typeSocketClass
                    state.workSocket = client
                    client.BeginReceive(state.byteReceiveBuffer, 0, typeSocketClass.BufferSize, SocketFlags.None, New AsyncCallback(AddressOf subReceiveCallback), state)
                    GC.Collect()
                Catch ex As Exception
                    boolErrorDetected = True
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Handles one received chunk, hands a complete reply to the waiting reader, then arms the
        ''' next read.
        ''' </summary>
        Private Shared Sub subReceiveCallback(ByVal ar As IAsyncResult)
            Dim numberOfBytesRead As Integer
            Dim ReceiveStateObject As typeSocketClass
            Dim ReceiveClientSoc As Socket
            Try
                If Connected And boolShutDown = False Then
                    ' Retrieve the state object and the client socket 
                    ' from the asynchronous state object.
                    ReceiveStateObject = CType(ar.AsyncState, typeSocketClass)
                    ReceiveClientSoc = ReceiveStateObject.workSocket

                    ' Read data from the remote device.
                    numberOfBytesRead = ReceiveClientSoc.EndReceive(ar)
                    ' No bytes: GotAKinect closed the link (it drops a client silent for 5 s), so
                    ' the main loop connects again.
                    If numberOfBytesRead = 0 Then boolErrorDetected = True

                    'If error detected in sockets, stop contacting server, clear the buffer
                    If boolErrorDetected = False Then
                        If numberOfBytesRead > 0 And boolShutDown = False Then
                            'Accumulate characters from socket call into a received data buffer
                            'to be processed later.
                            If ReceiveStateObject.sbReceivedData.Length < UBound(ReceiveStateObject.byteReceiveBuffer) - numberOfBytesRead Then
                                ReceiveStateObject.sbReceivedData.Append(System.Text.Encoding.ASCII.GetString(ReceiveStateObject.byteReceiveBuffer, 0, numberOfBytesRead) & " ")
                                ReceiveStateObject.sbReceivedData.Append(" ")
                                If strGotAKinectReceiveMessage.Length + numberOfBytesRead < UBound(ReceiveStateObject.byteReceiveBuffer) Then
                                    strGotAKinectReceiveMessage = strGotAKinectReceiveMessage & ReceiveStateObject.sbReceivedData.ToString
                                    ReceiveStateObject.sbReceivedData.Clear()
                                End If
                            End If

                            'look for end of message character
                            If strGotAKinectReceiveMessage.Length > 3 And boolShutDown = False Then
                                If InStr(strGotAKinectReceiveMessage, vbCr) Then
                                    ReceiveStateObject.sbReceivedData.Clear()  'discard any cr lf etc
                                    evntGotAKinectDataReceived.Set()
                                    ' Blocks this callback up to 1500 ms until the reader sets
                                    ' DataPassed; no new read is armed meanwhile, so replies are
                                    ' handed over one at a time.
                                    evntGotAKinectClientDataPassed.WaitOne(1500)

                                    evntGotAKinectDataReceived.Reset()

                                    evntGotAKinectClientDataPassed.Reset()
                                    ReceiveStateObject.sbReceivedData.Clear()
                                End If
                            End If
                        End If
                    End If
                    ' The next read is armed only while healthy; otherwise none is pending and the
                    ' main loop reconnects.
                    If boolErrorDetected = False And boolShutDown = False Then
                        ReceiveClientSoc.BeginReceive(ReceiveStateObject.byteReceiveBuffer, 0, typeSocketClass.BufferSize, SocketFlags.None, New AsyncCallback(AddressOf subReceiveCallback), ReceiveStateObject)
                    End If
                Else
                    ' A callback arriving after the link was marked down or during shutdown is
                    ' treated as an error.
                    boolErrorDetected = True
                End If
            Catch ex As Exception
                boolErrorDetected = True
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the MainGotAKinect thread and waits up to 1500 ms for subSendCallback, so the
        ''' send loop handles one command at a time.
        ''' </summary>
        Private Sub subSend(ByVal GotAKinectClientSocket As Socket, ByVal strMessage As String)
            ' Convert the string data to byte data using ASCII encoding.
            Dim byteData() As Byte = Encoding.ASCII.GetBytes(strMessage)

            ' Begin sending the data to the GotAKinect server via port 9060
            Try
                If boolShutDown = False Then
                    GotAKinectClientSocket.BeginSend(byteData, 0, byteData.Length, SocketFlags.None, New AsyncCallback(AddressOf subSendCallback), GotAKinectClientSocket)
                End If
                GC.Collect()
            Catch ex As Exception
                boolErrorDetected = True
            End Try

            evntGotAKinectDataSent.WaitOne(1500)
            evntGotAKinectDataSent.Reset()

        End Sub

        ''' <summary>
        ''' Sets the event in both paths so subSend is released at once; a failed send also flags a
        ''' reconnect.
        ''' </summary>
        Private Sub subSendCallback(ByVal ar As IAsyncResult)
            Try

                'Retrieve the socket from the state object.
                Dim GotAKinectClient As Socket = CType(ar.AsyncState, Socket)
                GotAKinectClient.EndSend(ar)

                evntGotAKinectDataSent.Set()

            Catch ex As Exception
                evntGotAKinectDataSent.Set()
                boolErrorDetected = True
            End Try
        End Sub

    End Class

End Module
