' Keeps a text link to a local TCP service on loopback port 9050, passing commands and replies
' through shared module fields and events. Callers put a CRLF-ended command in
' strGotAGlyphSendMessage and signal evntGotAGlyphDataWaitingToSend. classGotAGlyphClient.subMain
' connects, starts a receive chain and sends whatever is waiting. subReceiveCallback gathers
' replies into strGotAGlyphReceiveMessage and signals evntGotAGlyphDataReceived;
' ftnGetTextGotAGlyph takes that text and signals evntGotAGlyphClientDataPassed back. Any callback
' failure sets boolErrorDetected, and too many replies without "OK" do the same at send time;
' either way subMain tears the socket down and reconnects.
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Array
Imports System.Text
Module modIF_GotAGlyph_AClient
    ''' <summary>
    ''' Holds a single pending command with its CRLF; a second send before the loop takes it
    ''' overwrites the first.
    ''' </summary>
    Public strGotAGlyphSendMessage As String = ""
    ''' <summary>
    ''' Appended to by subReceiveCallback and emptied by ftnGetTextGotAGlyph, so it holds text no
    ''' reader has taken yet.
    ''' </summary>
    Public strGotAGlyphReceiveMessage As String = ""
    Public evntGotAGlyphDataWaitingToSend As New ManualResetEvent(False)
    ''' <summary>
    ''' Lets the send loop tell a real request from a plain 1000 ms wait timeout.
    ''' </summary>
    Public boolGotAGlyphDataWaitingToSend As Boolean = False
    Public evntGotAGlyphDataSent As New ManualResetEvent(False)
    Public evntGotAGlyphDataReceived As New ManualResetEvent(False)
    Public evntGotAGlyphClientDataPassed As New ManualResetEvent(False)
    ''' <summary>
    ''' Counts reads in a row without "OK"; reset by any read containing "OK" and on each reconnect.
    ''' </summary>
    Private intNoResponseCounter As Integer = 0
    ''' <summary>
    ''' Once true, the send loop ends and subMain disposes the socket; the next pass clears it.
    ''' </summary>
    Private boolErrorDetected As Boolean = False

    ''' <summary>
    ''' With an empty strResponse, or when not connected, nothing is assigned and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function ftnGotAGlyph_Communicate(ByVal strCommand As String, ByVal strResponse As String, ByVal intTimeOut As Integer) As String
        On Error Resume Next
        If classGotAGlyphClient.Connected And Not boolShutDown Then
            ftnSendCommandGotAGlyph(strCommand)
            If strResponse <> "" Then ftnGotAGlyph_Communicate = ftnWaitForExpectedResponseGotAGlyph(strResponse, intTimeOut)
        End If
    End Function

    ''' <summary>
    ''' This function sends a command to GotAGlyph.
    ''' </summary>
    ''' <param name="strCommand">The command to be sent.</param>
    Public Function ftnSendCommandGotAGlyph(ByVal strCommand As String) As String
        ftnSendCommandGotAGlyph = ""
        If classGotAGlyphClient.Connected And Not boolShutDown Then
            Try
                ' Clears a leftover handshake so the receive callback's next 300 ms wait is not
                ' released by an earlier read.
                evntGotAGlyphClientDataPassed.Reset()
                strGotAGlyphSendMessage = strCommand & vbCrLf
                boolGotAGlyphDataWaitingToSend = True
                ' Wakes the send loop at once instead of after its 1000 ms poll.
                evntGotAGlyphDataWaitingToSend.Set()
                GC.Collect()
            Catch ex As Exception
                ftnSendCommandGotAGlyph = ""
            End Try
        End If
    End Function
    ''' <summary>
    ''' This function makes sure that a response to a command is received.
    ''' </summary>
    ''' <param name="strTextToWaitFor">The text to be received.</param>
    ''' <param name="intTimeOut">The maximum amount of time to wait in milliseconds.</param>
    Public Function ftnWaitForExpectedResponseGotAGlyph(ByVal strTextToWaitFor As String, ByVal intTimeOut As Integer) As String
        ' The deadline is checked only after each read, so the loop can overrun it by up to about
        ' 150 ms.
        Dim dateTimeOut As DateTime = Now.AddMilliseconds(intTimeOut)

        ftnWaitForExpectedResponseGotAGlyph = ""
        Do
            ' Each pass waits up to 150 ms and appends whatever arrived, so a reply split over
            ' reads still matches; with intTimeOut 1000 and silence that is about seven passes.
            ftnWaitForExpectedResponseGotAGlyph &= ftnGetTextGotAGlyph(150)
        Loop Until Now > dateTimeOut Or InStr(ftnWaitForExpectedResponseGotAGlyph, strTextToWaitFor) <> 0 Or boolStop Or boolShutDown
        ' Only "OK" resets the counter, whatever text was awaited; each empty read inside the loop
        ' has already raised it.
        If InStr(ftnWaitForExpectedResponseGotAGlyph, "OK") <> 0 Then
            intNoResponseCounter = 0
        Else
            intNoResponseCounter += 1
            ' After more than three misses, boolEnableGotAGlyph is dropped for 1200 ms; subMain
            ' checks that flag before each connection attempt.
            If boolEnableGotAGlyph And Not boolShutDown And intNoResponseCounter > 3 Then
                boolEnableGotAGlyph = False
                subWait(1200)
                boolEnableGotAGlyph = True
            End If
        End If

    End Function

    ''' <summary>
    ''' A timeout of zero or less skips the wait and just takes what is already there.
    ''' </summary>
    Public Function ftnGetTextGotAGlyph(ByVal intTimeOut As Integer) As String
        On Error Resume Next
        ftnGetTextGotAGlyph = ""
        If classGotAGlyphClient.Connected And Not boolShutDown Then
            If intTimeOut > 0 Then
                ' The WaitOne result is ignored; the text is taken whether or not the event fired.
                evntGotAGlyphDataReceived.WaitOne(intTimeOut)
            End If
            ftnGetTextGotAGlyph = strGotAGlyphReceiveMessage
            ' Cleared on taking so the same text is not returned twice.
            strGotAGlyphReceiveMessage = ""
            evntGotAGlyphDataReceived.Reset()
            ' Releases subReceiveCallback, which waits up to 300 ms for this before reading again.
            If Not boolShutDown Then evntGotAGlyphClientDataPassed.Set()
        End If
        ' Every call counts, so 25 reads in a row without "OK" are enough to trip the limit
        ' subMain checks after a send.
        If InStr(ftnGetTextGotAGlyph, "OK") <> 0 Then
            intNoResponseCounter = 0
        Else
            intNoResponseCounter += 1
        End If
    End Function

    ''' <summary>
    ''' Owns the socket; its shared fields are read by the module functions to decide whether to
    ''' send or read.
    ''' </summary>
    Public Class classGotAGlyphClient

        Public Shared evntConnectDone As New ManualResetEvent(False)
        Public Shared Connected As Boolean = False

        ''' <summary>
        ''' Does not return until boolShutDown is set; each outer pass builds a fresh socket, tries
        ''' one connect, serves sends, then disposes it.
        ''' </summary>
        Sub subMain()
            On Error Resume Next
            Dim GotAGlyphClientEndPoint As IPEndPoint
            Dim GotAGlyphClientSocket As Socket

            Do While Not boolShutDown
                GC.Collect()
                Connected = False
                boolErrorDetected = False
                intNoResponseCounter = 0
                ' Fixed loopback endpoint, port 9050.
                GotAGlyphClientEndPoint = New IPEndPoint(IPAddress.Parse("127.0.0.1"), 9050)
                GotAGlyphClientSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                GotAGlyphClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 1500)
                GotAGlyphClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 1500)
                GotAGlyphClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                GotAGlyphClientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, True)
                ' Connected and boolErrorDetected were just cleared, so boolEnableGotAGlyph and
                ' boolShutDown decide; when disabled, the pass falls through to subDisconnect,
                ' whose sleeps pace the retries at about 500 ms.
                If boolEnableGotAGlyph And Not Connected And Not boolErrorDetected And Not boolShutDown Then
                    Thread.Sleep(100)

                    evntConnectDone.Reset()
                    ' The socket is the async state so the callback can finish the connect on it.
                    GotAGlyphClientSocket.BeginConnect(GotAGlyphClientEndPoint, AddressOf subConnectCallback, GotAGlyphClientSocket)
                    GC.Collect()
                    ' If the callback has not signalled within 1500 ms, Connected stays false and
                    ' the send loop is skipped.
                    evntConnectDone.WaitOne(1500)
                    ' Starts the receive chain once per connection; the callback re-arms itself
                    ' after that.
                    If Connected And Not boolShutDown Then subReceive(GotAGlyphClientSocket)
                End If
                intNoResponseCounter = 0

                Do While Connected And Not boolErrorDetected And Not boolShutDown

                    evntGotAGlyphDataWaitingToSend.WaitOne(1000)
                    ' The flag, not the event, decides whether to send, so a timed-out wait just
                    ' loops to recheck Connected and the error flag.
                    evntGotAGlyphDataWaitingToSend.Reset()
                    If boolGotAGlyphDataWaitingToSend And Not boolErrorDetected And Not boolShutDown Then
                        boolGotAGlyphDataWaitingToSend = False
                        subSend(GotAGlyphClientSocket, strGotAGlyphSendMessage)
                        GC.Collect()
                        ' Checked only after a send: more than 24 reads in a row without "OK"
                        ' force a reconnect.
                        If intNoResponseCounter > 24 Then boolErrorDetected = True
                    End If
                Loop
                subDisconnect(GotAGlyphClientSocket)
            Loop

        End Sub

        ''' <summary>
        ''' Shuts down, disconnects and disposes, sleeping 500 ms between steps, so a connected
        ''' socket takes about 1.5 s to drop.
        ''' </summary>
        Private Sub subDisconnect(ByRef client As Socket)
            Try
                Connected = False
                intNoResponseCounter = 0
                If Not client Is Nothing Then
                    If client.Connected Then
                        client.Shutdown(SocketShutdown.Both)
                        Thread.Sleep(500)
                        client.Disconnect(Not boolShutDown)
                        Thread.Sleep(500)
                    End If
                    client.Dispose()
                End If
                Thread.Sleep(500)
                GC.Collect()
            Catch ex As Exception
                ' The error flag set here is cleared at the top of the next outer pass.
                Connected = False
                boolErrorDetected = True
                Thread.Sleep(500)
            End Try

        End Sub

        Private Shared Sub subConnectCallback(ByVal ar As IAsyncResult)
            Try
                If Not boolErrorDetected And Not boolShutDown And Not ar Is Nothing Then
                    Dim client As Socket = ar.AsyncState
                    If Not client Is Nothing Then
                        If client.Connected And Not boolShutDown Then
                            ' EndConnect throws if the attempt failed, which lands in the Catch.
                            client.EndConnect(ar)
                            ' Set before the signal, since subMain reads it as soon as it wakes.
                            Connected = True
                            evntConnectDone.Set()
                        End If
                        ' If the socket is not connected the event is never set, so subMain waits
                        ' out its full 1500 ms.
                        Connected = client.Connected
                    End If
                End If
            Catch ex As Exception
                boolErrorDetected = True
                Connected = False
            End Try
        End Sub

        Private Shared Sub subReceive(ByVal client As Socket)
            If Connected And Not boolShutDown And Not boolErrorDetected And Not client Is Nothing Then
                Try
                    ' The same state object and buffer are reused by every later read on this
                    ' connection.
                    Dim socketSocketState As typeSocketClass = New typeSocketClass()
                    socketSocketState.workSocket = client
                    client.BeginReceive(socketSocketState.byteReceiveBuffer, 0, typeSocketClass.BufferSize, 0, AddressOf subReceiveCallback, socketSocketState)

                    GC.Collect()
                Catch ex As Exception
                    boolErrorDetected = True
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Each completion decodes the bytes, may hand text to a reader, then re-arms itself; any
        ''' failure sets boolErrorDetected and ends the chain.
        ''' </summary>
        Private Shared Sub subReceiveCallback(ByVal ar As IAsyncResult)
            'OK a message has been received. Assume that it will be small enough to fit into the socketSocketState.byteReceiveBuffer
            Try
                If Connected And Not boolShutDown And Not boolErrorDetected And Not ar Is Nothing Then
                    Dim intNumberOfReceivedBytes As Integer
                    Dim socketReadSocketState As typeSocketClass = ar.AsyncState
                    Dim client As Socket = socketReadSocketState.workSocket
                    intNumberOfReceivedBytes = client.EndReceive(ar)
                    ' No bytes: GotAGlyph closed the link, so the send loop leaves and reconnects.
                    If intNumberOfReceivedBytes = 0 Then boolErrorDetected = True
                    ' A reply signalled earlier but not taken by the reader is dropped, so it is not
                    ' offered again; the first part of a reply split over reads is kept.
                    If evntGotAGlyphDataReceived.WaitOne(0) Then strGotAGlyphReceiveMessage = ""
                    If Connected And Not boolErrorDetected And intNumberOfReceivedBytes > 0 And Not boolShutDown And Not client Is Nothing Then
                        ' Size guard against the buffer's upper bound: e.g. with an upper bound of
                        ' 1023 and 100 bytes read, the builder must hold fewer than 923 characters
                        ' or the chunk is not added.
                        If socketReadSocketState.sbReceivedData.Length < UBound(socketReadSocketState.byteReceiveBuffer) - intNumberOfReceivedBytes Then
                            ' Each chunk is ASCII-decoded and followed by two spaces in total, so
                            ' chunks are separated by spaces.
                            socketReadSocketState.sbReceivedData.Append(ASCIIEncoding.ASCII.GetString(socketReadSocketState.byteReceiveBuffer, 0, intNumberOfReceivedBytes) & " ")
                            socketReadSocketState.sbReceivedData.Append(" ")
                            ' Text moves to the shared string only if it stays under the same
                            ' bound; otherwise it waits in the builder.
                            If strGotAGlyphReceiveMessage.Length + intNumberOfReceivedBytes < UBound(socketReadSocketState.byteReceiveBuffer) Then
                                strGotAGlyphReceiveMessage &= socketReadSocketState.sbReceivedData.ToString
                                socketReadSocketState.sbReceivedData.Clear()
                            End If
                        End If
                        ' e.g. "OK" plus CRLF and the two spaces is 6 characters with a CR, so a
                        ' reader is signalled.
                        If strGotAGlyphReceiveMessage.Length > 3 _
                        AndAlso (InStr(strGotAGlyphReceiveMessage, vbCr) <> 0 Or InStr(strGotAGlyphReceiveMessage, ">") <> 0) Then
                            evntGotAGlyphDataReceived.Set()
                            ' Waits up to 300 ms for ftnGetTextGotAGlyph to take the text; if none
                            ' does, the next read drops it.
                            evntGotAGlyphClientDataPassed.WaitOne(300)
                            evntGotAGlyphClientDataPassed.Reset()
                            socketReadSocketState.sbReceivedData.Clear()
                        End If
                    End If
                    If Connected And Not boolShutDown And Not boolErrorDetected And Not client Is Nothing Then
                        client.BeginReceive(socketReadSocketState.byteReceiveBuffer, 0, typeSocketClass.BufferSize, 0, AddressOf subReceiveCallback, socketReadSocketState)
                    End If
                Else
                    ' A completion arriving after an error or disconnect stops the chain.
                    boolErrorDetected = True
                End If
            Catch ex As Exception
                boolErrorDetected = True
            End Try
        End Sub

        ''' <summary>
        ''' Starts an async send, then waits up to 300 ms for its completion, which paces the send
        ''' loop; if nothing is sent, the full 300 ms passes.
        ''' </summary>
        Private Sub subSend(ByVal GotAGlyphClientSocket As Socket, ByVal strMessage As String)
            Dim byteSendBuffer As Byte() = ASCIIEncoding.ASCII.GetBytes(strMessage)
            Try
                If Connected And Not boolErrorDetected And Not boolShutDown And Not GotAGlyphClientSocket Is Nothing Then GotAGlyphClientSocket.BeginSend(byteSendBuffer, 0, byteSendBuffer.Length, SocketFlags.None, AddressOf subSendCallback, GotAGlyphClientSocket)
                GC.Collect()
            Catch ex As Exception
                boolErrorDetected = True
            End Try
            evntGotAGlyphDataSent.WaitOne(300)
            evntGotAGlyphDataSent.Reset()
        End Sub

        Private Sub subSendCallback(ByVal ar As IAsyncResult)
            Try
                'Called when send is complete
                If Connected And Not boolErrorDetected And Not boolShutDown And Not ar Is Nothing Then
                    Dim client As Socket = ar.AsyncState
                    client.EndSend(ar)
                    evntGotAGlyphDataSent.Set()
                End If
            Catch ex As Exception
                ' Signals even on failure so subSend does not wait out its full 300 ms.
                evntGotAGlyphDataSent.Set()
                boolErrorDetected = True
            End Try
        End Sub

    End Class
End Module
