' Stand-in for the robot's control center: a line server on 127.0.0.1:<port> that keeps its own robot pose and answers the commands GotABot sends.
'
' Start: mono ControlCenter.exe <port> [password]
'   GotABot connects to the robot port setting (modIF_ER1_AClient, e.g. 9000) and to port + 200 (modLocalRccClient, e.g. 9200):
'   start one instance per port. Without a password any "Login <password>" is accepted.
' Files read from the working directory on every request (<port> is this instance's port; a missing file or line gives the default):
'   ControlCenter_<port>_Analog.txt   lines "N value"  values for "input analog N" (default: 49152 for 15, the battery, which GotABot
'                                      reads as 49152 / 65536 * 16.4 = 12.3 V; 32768, mid-range, for every other input)
'   ControlCenter_<port>_Digital.txt  one number 0-15  the bumper bits of "input digital" (GotABot's codes: 4 front, 5 left front,
'                                      6 right front, 3 rear; 0 or 7 = no collision; default 0)
'   ControlCenter_<port>_IR.txt       lines "N value"  IR sensors 1-3 for "sense all" and the "ir N" events (default 0)
'   ControlCenter_<port>_Objects.txt  lines "name, pixelX, rangeCm[, rotationDeg]"  recognized objects, sent as
'                                      object "name" 70 100 pixelX 200 rangeCm [Rotation deg]
' Replies are single lines ended by CR LF: "OK", "OK <values>", "Error: ...". A move changes the pose at once; its "move done"
' (and a phrase's "play done") is reported on the next "events", once the time it would take has passed (distance / linear velocity
' or angle / angular velocity, 0.3 s a word, plus 0.25 s to start): that reply lists the pending events, the objects, then "OK".
' After "events" (until "clear") the object lines are also sent every second while the connection is idle.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module ControlCenter

    Private ReadOnly Gate As New Object()
    Private Port As Integer
    Private Password As String = Nothing

    ' The robot: position in inches, heading in degrees (0 along +x, counter-clockwise positive).
    Private X As Double, Y As Double, Heading As Double
    Private LinearVelocity As Double = 20    ' cm/s, from "set linear velocity N"
    Private AngularVelocity As Double = 30   ' degrees/s, from "set angular velocity N"
    ' Events not yet reported ("move done", "play done") and when each is due: the time the move or phrase would take.
    Private ReadOnly Pending As New List(Of KeyValuePair(Of String, DateTime))
    Private SpeakOn As Boolean = True
    Private ObjectsOn As Boolean
    Private IrOn As Boolean
    Private IrThreshold As Integer
    Private EventsOn As Boolean

    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: mono ControlCenter.exe <port> [password]")
            Return 2
        End If
        Port = Integer.Parse(args(0), CultureInfo.InvariantCulture)
        If args.Length > 1 Then Password = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Console.WriteLine("ControlCenter: listening on 127.0.0.1:" & Port)
        Do
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start(listener.AcceptTcpClient())
        Loop
    End Function

    Private Sub Serve(state As Object)
        Dim client As TcpClient = DirectCast(state, TcpClient)
        Dim sock As Socket = client.Client
        Dim loggedIn As Boolean = False
        Dim text As String = ""
        Dim lastCommand As DateTime = DateTime.Now
        Dim lastPush As DateTime = DateTime.Now
        Dim buf(4095) As Byte
        Console.WriteLine("ControlCenter: client connected")
        Try
            Do
                If sock.Poll(100000, SelectMode.SelectRead) Then
                    Dim n As Integer = sock.Receive(buf)
                    If n <= 0 Then Exit Do
                    text &= Encoding.ASCII.GetString(buf, 0, n)
                    Dim cut As Integer = text.IndexOfAny(New Char() {ChrW(13), ChrW(10)})
                    Do While cut >= 0
                        Dim line As String = text.Substring(0, cut).Trim()
                        text = text.Substring(cut + 1)
                        If line <> "" Then
                            Dim reply As String = Handle(line, loggedIn)
                            Dim shown As String = If(line.StartsWith("login", StringComparison.OrdinalIgnoreCase), "Login ********", line)
                            Console.WriteLine("ControlCenter: " & shown & " -> " & reply.Replace(vbCrLf, " | "))
                            sock.Send(Encoding.ASCII.GetBytes(reply & vbCrLf))
                            lastCommand = DateTime.Now
                        End If
                        cut = text.IndexOfAny(New Char() {ChrW(13), ChrW(10)})
                    Loop
                ElseIf loggedIn AndAlso text = "" AndAlso (DateTime.Now - lastCommand).TotalMilliseconds >= 250 _
                        AndAlso (DateTime.Now - lastPush).TotalMilliseconds >= 1000 Then
                    ' Recognized objects keep coming while events are on, as GotABot reads them without asking.
                    lastPush = DateTime.Now
                    Dim pushed As String = ""
                    SyncLock Gate
                        If EventsOn AndAlso ObjectsOn Then pushed = ObjectLines(FileName("Objects"))
                    End SyncLock
                    If pushed <> "" Then
                        sock.Send(Encoding.ASCII.GetBytes(pushed))
                        Console.WriteLine("ControlCenter: sent objects: " & pushed.Replace(vbCrLf, " | "))
                    End If
                End If
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
        client.Close()
        Console.WriteLine("ControlCenter: client disconnected")
    End Sub

    Private Function Handle(line As String, ByRef loggedIn As Boolean) As String
        Dim words() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim cmd As String = words(0).ToLowerInvariant()
        Dim arg1 As String = If(words.Length > 1, words(1).ToLowerInvariant(), "")
        Dim arg2 As String = If(words.Length > 2, words(2).ToLowerInvariant(), "")

        ' GotABot's ER1 client takes a reply containing "Login" as a refused login, its local client one containing "login";
        ' both log in again when a reply contains "login".
        If cmd = "login" Then
            Dim given As String = If(words.Length > 1, line.Substring(line.IndexOf(" "c) + 1).Trim(), "")
            loggedIn = (Password Is Nothing OrElse given = Password)
            Return If(loggedIn, "OK", "Error: Login failed, please login")
        End If
        If Not loggedIn Then Return "Error: not logged in, please login"

        If cmd = "events" Then
            ' Wait, outside the lock, until the pending moves and phrases are done.
            Dim due As DateTime = DateTime.Now
            SyncLock Gate
                For Each e As KeyValuePair(Of String, DateTime) In Pending
                    If e.Value > due Then due = e.Value
                Next
            End SyncLock
            Dim wait As Double = (due - DateTime.Now).TotalMilliseconds
            If wait > 0 Then Thread.Sleep(CInt(wait))
        End If

        SyncLock Gate
            Select Case cmd
                Case "set"
                    If words.Length < 3 Then Return "Error: set needs a setting and a value"
                    If arg2 = "velocity" AndAlso words.Length > 3 AndAlso Val(words(3)) > 0 Then
                        If arg1 = "linear" Then LinearVelocity = Val(words(3))
                        If arg1 = "angular" Then AngularVelocity = Val(words(3))
                    End If
                    Return "OK"
                Case "sense"
                    Select Case arg1
                        Case "objects" : ObjectsOn = (arg2 <> "off")
                        Case "ir" : IrOn = (arg2 <> "off")
                        Case "all" : Return SenseAll()
                    End Select
                    Return "OK"
                Case "ir"
                    If arg2 = "threshold" AndAlso words.Length > 3 Then IrThreshold = CInt(Val(words(3)))
                    Return "OK"
                Case "clear"
                    Pending.Clear()
                    EventsOn = False
                    Return "OK"
                Case "speak"
                    SpeakOn = (arg1 <> "off")
                    Return "OK"
                Case "move"
                    Return Move(words)
                Case "stop"
                    ' A stopped move is not reported done.
                    Pending.RemoveAll(Function(e) e.Key = "move done")
                    Return "OK"
                Case "position"
                    ' GotABot splits this on spaces and wants exactly: OK x y heading (x and y in cm).
                    Return "OK " & Num(X * 2.54) & " " & Num(Y * 2.54) & " " & Num(Heading)
                Case "input"
                    If arg1 = "analog" AndAlso words.Length > 2 Then
                        Dim values As Dictionary(Of Integer, Integer) = ReadPairs(FileName("Analog"))
                        Dim reply As String = "OK"
                        For i As Integer = 2 To words.Length - 1
                            Dim channel As Integer = CInt(Val(words(i)))
                            Dim v As Integer = If(channel = 15, 49152, 32768)
                            If values.ContainsKey(channel) Then v = values(channel)
                            reply &= " " & v
                        Next
                        Return reply
                    ElseIf arg1 = "digital" Then
                        ' The unused upper inputs read high; GotABot waits for "OK f" and keeps the low three bits.
                        Return "OK " & (&HF0 Or (ReadNumber(FileName("Digital")) And &HF)).ToString("x2")
                    End If
                    Return "Error: input analog N or input digital"
                Case "play"
                    Dim phrase As String = line.Substring(line.IndexOf(" "c) + 1).Trim()
                    If phrase.StartsWith("phrase", StringComparison.OrdinalIgnoreCase) Then phrase = phrase.Substring(6).Trim()
                    phrase = phrase.Trim("'"c)
                    If SpeakOn Then Console.WriteLine("ControlCenter: says """ & phrase & """")
                    Dim seconds As Double = 0.25 + 0.3 * phrase.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Length
                    Pending.Add(New KeyValuePair(Of String, DateTime)("play done", DateTime.Now.AddSeconds(seconds)))
                    Return "OK"
                Case "events"
                    EventsOn = True
                    Dim reply As New StringBuilder()
                    For Each e As KeyValuePair(Of String, DateTime) In Pending
                        reply.Append(e.Key & vbCrLf)
                    Next
                    Pending.Clear()
                    If IrOn Then
                        Dim ir As Dictionary(Of Integer, Integer) = ReadPairs(FileName("IR"))
                        For sensor As Integer = 1 To 3
                            If ir.ContainsKey(sensor) AndAlso ir(sensor) > 0 AndAlso ir(sensor) >= IrThreshold Then reply.Append("ir " & sensor & vbCrLf)
                        Next
                    End If
                    If ObjectsOn Then reply.Append(ObjectLines(FileName("Objects")))
                    Return reply.ToString() & "OK"
                Case Else
                    Return "Error: unknown command " & words(0)
            End Select
        End SyncLock
    End Function

    ' "move N i|in|inch|inches|cm" drives along the heading, "move N degrees" turns; the pose changes at once.
    Private Function Move(words() As String) As String
        If words.Length < 3 Then Return "Error: move needs a distance and a unit"
        Dim amount As Double = Val(words(1))
        Select Case words(2).ToLowerInvariant()
            Case "i", "in", "inch", "inches"
            Case "cm"
                amount /= 2.54
            Case "degrees", "degree", "deg"
                Heading = (Heading + amount) Mod 360
                If Heading < 0 Then Heading += 360
                Return Moved(Math.Abs(amount) / AngularVelocity)
            Case Else
                Return "Error: unknown unit " & words(2)
        End Select
        X += amount * Math.Cos(Heading * Math.PI / 180)
        Y += amount * Math.Sin(Heading * Math.PI / 180)
        Return Moved(Math.Abs(amount) * 2.54 / LinearVelocity)
    End Function

    Private Function Moved(seconds As Double) As String
        Pending.Add(New KeyValuePair(Of String, DateTime)("move done", DateTime.Now.AddSeconds(0.25 + seconds)))
        Console.WriteLine("ControlCenter: pose " & Num(X) & " " & Num(Y) & " in, " & Num(Heading) & " deg")
        Return "OK"
    End Function

    ' GotABot reads fields 1, 4 and 7 as the IR readings (three fields per sensor: reading, threshold, 1 when at or over it).
    Private Function SenseAll() As String
        Dim ir As Dictionary(Of Integer, Integer) = ReadPairs(FileName("IR"))
        Dim reply As String = "OK"
        For sensor As Integer = 1 To 3
            Dim v As Integer = If(ir.ContainsKey(sensor), ir(sensor), 0)
            reply &= " " & v & " " & IrThreshold & " " & If(v > 0 AndAlso v >= IrThreshold, "1", "0")
        Next
        Return reply
    End Function

    Private Function FileName(kind As String) As String
        Return "ControlCenter_" & Port & "_" & kind & ".txt"
    End Function

    Private Function Num(v As Double) As String
        Return Math.Round(v, 2).ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function ReadLines(path As String) As List(Of String)
        Dim result As New List(Of String)
        Try
            If File.Exists(path) Then
                For Each raw As String In File.ReadAllLines(path)
                    Dim t As String = raw.Trim()
                    If t <> "" AndAlso Not t.StartsWith("#") Then result.Add(t)
                Next
            End If
        Catch ex As IOException
        End Try
        Return result
    End Function

    Private Function ReadPairs(path As String) As Dictionary(Of Integer, Integer)
        Dim result As New Dictionary(Of Integer, Integer)
        For Each t As String In ReadLines(path)
            Dim f() As String = t.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If f.Length >= 2 Then result(CInt(Val(f(0)))) = CInt(Val(f(1)))
        Next
        Return result
    End Function

    Private Function ReadNumber(path As String) As Integer
        Dim lines As List(Of String) = ReadLines(path)
        Return If(lines.Count > 0, CInt(Val(lines(0))), 0)
    End Function

    ' Lines "name, pixelX, rangeCm[, rotationDeg]" become the object lines GotABot's localizers decode: after the quoted name
    ' they read field 3 as the pixel column and field 5 as the range in cm, then "Rotation" and the angle; 70, 100 and 200 are not read.
    Private Function ObjectLines(path As String) As String
        Dim sb As New StringBuilder()
        For Each t As String In ReadLines(path)
            Dim f() As String = t.Split(","c)
            If f.Length < 3 Then Continue For
            sb.Append("object """ & f(0).Trim() & """ 70 100 " & Num(Val(f(1))) & " 200 " & Num(Val(f(2))))
            If f.Length > 3 Then sb.Append(" Rotation " & Num(Val(f(3))))
            sb.Append(vbCrLf)
        Next
        Return sb.ToString()
    End Function

End Module
