' Stand-in for the vision program's API on 127.0.0.1:6060: XML get_variable / set_variable requests over a store of variables,
' with its own robot pose that follows the move and turn commands written to the "command" variable.
'
' Start: mono VisionApi.exe   (in the directory that holds VisionApi_Variables.txt, if any)
' Requests (no line ends; each ends with </request>) and replies (each ends with </response>):
'   <request><get_variable>NAME</get_variable></request>                              -> <response><NAME>value</NAME></response>
'   <request><set_variable><name>NAME</name><value>V</value></set_variable></request> -> <response>OK</response>
' Setting "command" to "move" (or "turn") drives (turns) the pose by "intDistance" inches (degrees), then sets "command" to "0".
' VisionApi_Variables.txt, re-read on every get, holds lines NAME=value (e.g. FIDUCIALS, FIDUCIALS_PATH, NV_OBJECTS_TOTAL,
' NV_ARR_OBJ_IDX, NV_ARR_OBJ_RECT_X/W/H, move, battery); a name listed there reads from the file, not from the store.
' Starting values: battery=122 (GotABot reads 122 / 127 * 12.5 = 12.0 V), command=0, move=0.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module VisionApi

    Private Const VariablesFile As String = "VisionApi_Variables.txt"
    Private ReadOnly Gate As New Object()
    Private ReadOnly Store As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ' The robot: position in inches, heading in degrees (0 along +x, counter-clockwise positive).
    Private X As Double, Y As Double, Heading As Double

    Sub Main()
        Store("battery") = "122"
        Store("command") = "0"
        Store("move") = "0"
        Dim listener As New TcpListener(IPAddress.Loopback, 6060)
        listener.Start()
        Console.WriteLine("VisionApi: listening on 127.0.0.1:6060")
        Do
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start(listener.AcceptTcpClient())
        Loop
    End Sub

    Private Sub Serve(state As Object)
        Dim client As TcpClient = DirectCast(state, TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        Dim buf(4095) As Byte
        Dim text As String = ""
        Console.WriteLine("VisionApi: client connected")
        Try
            Do
                Dim n As Integer = stream.Read(buf, 0, buf.Length)
                If n <= 0 Then Exit Do
                text &= Encoding.ASCII.GetString(buf, 0, n)
                Dim endAt As Integer = text.IndexOf("</request>", StringComparison.Ordinal)
                Do While endAt >= 0
                    Dim request As String = text.Substring(0, endAt + "</request>".Length)
                    text = text.Substring(endAt + "</request>".Length)
                    Dim reply As String = Handle(request)
                    Console.WriteLine("VisionApi: " & request.Trim() & " -> " & reply)
                    Dim bytes() As Byte = Encoding.ASCII.GetBytes(reply)
                    stream.Write(bytes, 0, bytes.Length)
                    endAt = text.IndexOf("</request>", StringComparison.Ordinal)
                Loop
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        End Try
        client.Close()
        Console.WriteLine("VisionApi: client disconnected")
    End Sub

    Private Function Handle(request As String) As String
        If request.Contains("<get_variable>") Then
            Dim name As String = Between(request, "<get_variable>", "</get_variable>")
            Return "<response><" & name & ">" & GetValue(name) & "</" & name & "></response>"
        ElseIf request.Contains("<set_variable>") Then
            Dim name As String = Between(request, "<name>", "</name>")
            Dim value As String = Between(request, "<value>", "</value>")
            SyncLock Gate
                Store(name) = value
                If name.Equals("command", StringComparison.OrdinalIgnoreCase) AndAlso (value = "move" OrElse value = "turn") Then
                    CarryOut(value)
                End If
            End SyncLock
            Return "<response>OK</response>"
        End If
        Return "<response><error>unknown request</error></response>"
    End Function

    Private Sub CarryOut(command As String)
        Dim amount As Double = 0
        If Store.ContainsKey("intDistance") Then amount = Val(Store("intDistance"))
        If command = "turn" Then
            Heading = (Heading + amount) Mod 360
            If Heading < 0 Then Heading += 360
        Else
            X += amount * Math.Cos(Heading * Math.PI / 180)
            Y += amount * Math.Sin(Heading * Math.PI / 180)
        End If
        Store("command") = "0"
        Console.WriteLine("VisionApi: " & command & " " & amount & ", pose " & Num(X) & " " & Num(Y) & " in, " & Num(Heading) & " deg")
    End Sub

    Private Function GetValue(name As String) As String
        Try
            If File.Exists(VariablesFile) Then
                For Each raw As String In File.ReadAllLines(VariablesFile)
                    Dim eq As Integer = raw.IndexOf("="c)
                    If eq > 0 AndAlso Not raw.TrimStart().StartsWith("#") AndAlso
                            raw.Substring(0, eq).Trim().Equals(name, StringComparison.OrdinalIgnoreCase) Then
                        Return raw.Substring(eq + 1).Trim()
                    End If
                Next
            End If
        Catch ex As IOException
        End Try
        SyncLock Gate
            If Store.ContainsKey(name) Then Return Store(name)
        End SyncLock
        Return ""
    End Function

    Private Function Between(text As String, first As String, last As String) As String
        Dim a As Integer = text.IndexOf(first, StringComparison.Ordinal)
        If a < 0 Then Return ""
        a += first.Length
        Dim b As Integer = text.IndexOf(last, a, StringComparison.Ordinal)
        Return If(b < 0, text.Substring(a), text.Substring(a, b - a))
    End Function

    Private Function Num(v As Double) As String
        Return Math.Round(v, 2).ToString(CultureInfo.InvariantCulture)
    End Function

End Module
