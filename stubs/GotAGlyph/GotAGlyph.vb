' Stand-in for the glyph recognizer GotAGlyph: a line server on 127.0.0.1:9050 that answers "glyph" with the objects a user lists.
'
' Start: GotABot starts <its working directory>/GotAGlyph/GotAGlyph.exe itself; by hand: mono GotAGlyph.exe
' GotAGlyph_Objects.txt in the working directory (GotABot's, when GotABot starts it), re-read on every request, holds lines
'   name, pixelX, rangeCm[, rotationDeg]
' Reply to "glyph": one line per object, object "name" 70 100 pixelX 200 rangeCm [Rotation deg], then "OK", then the prompt ">"
' that GotABot waits for. Any other command: "Error: ..." and ">".
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module GotAGlyph

    Private Const ObjectsFile As String = "GotAGlyph_Objects.txt"

    Function Main() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 9050)
        Try
            listener.Start()
        Catch ex As SocketException
            Console.Error.WriteLine("GotAGlyph: 127.0.0.1:9050 is in use (" & ex.Message & ")")
            Return 1
        End Try
        Console.WriteLine("GotAGlyph: listening on 127.0.0.1:9050")
        Do
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start(listener.AcceptTcpClient())
        Loop
    End Function

    Private Sub Serve(state As Object)
        Dim client As TcpClient = DirectCast(state, TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        Dim buf(4095) As Byte
        Dim text As String = ""
        Console.WriteLine("GotAGlyph: client connected")
        Try
            Do
                Dim n As Integer = stream.Read(buf, 0, buf.Length)
                If n <= 0 Then Exit Do
                text &= Encoding.ASCII.GetString(buf, 0, n)
                Dim cut As Integer = text.IndexOfAny(New Char() {ChrW(13), ChrW(10)})
                Do While cut >= 0
                    Dim line As String = text.Substring(0, cut).Trim()
                    text = text.Substring(cut + 1)
                    If line <> "" Then
                        Dim reply As String
                        If line.Equals("glyph", StringComparison.OrdinalIgnoreCase) Then
                            reply = ObjectLines(ObjectsFile) & "OK" & vbCrLf & ">"
                        Else
                            reply = "Error: unknown command " & line & vbCrLf & ">"
                        End If
                        Console.WriteLine("GotAGlyph: " & line & " -> " & reply.Replace(vbCrLf, " | "))
                        Dim bytes() As Byte = Encoding.ASCII.GetBytes(reply)
                        stream.Write(bytes, 0, bytes.Length)
                    End If
                    cut = text.IndexOfAny(New Char() {ChrW(13), ChrW(10)})
                Loop
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        End Try
        client.Close()
        Console.WriteLine("GotAGlyph: client disconnected")
    End Sub

    ' Lines "name, pixelX, rangeCm[, rotationDeg]" become the object lines GotABot's localizers decode: after the quoted name
    ' they read field 3 as the pixel column and field 5 as the range in cm, then "Rotation" and the angle; 70, 100 and 200 are not read.
    Private Function ObjectLines(path As String) As String
        Dim sb As New StringBuilder()
        Try
            If Not File.Exists(path) Then Return ""
            For Each raw As String In File.ReadAllLines(path)
                Dim t As String = raw.Trim()
                If t = "" OrElse t.StartsWith("#") Then Continue For
                Dim f() As String = t.Split(","c)
                If f.Length < 3 Then Continue For
                sb.Append("object """ & f(0).Trim() & """ 70 100 " & Num(Val(f(1))) & " 200 " & Num(Val(f(2))))
                If f.Length > 3 Then sb.Append(" Rotation " & Num(Val(f(3))))
                sb.Append(vbCrLf)
            Next
        Catch ex As IOException
        End Try
        Return sb.ToString()
    End Function

    Private Function Num(v As Double) As String
        Return Math.Round(v, 2).ToString(CultureInfo.InvariantCulture)
    End Function

End Module
