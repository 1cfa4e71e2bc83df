Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' GotAKinect started once for all tests the way the program starts: its main form (the My.Forms
' default instance) run on its own STA thread, with the test output folder as the working
' directory, where the files feeding the Kinect and speech stand-ins are written. Its Load starts
' the sensor, speech recognition and the API server on port 9060, which the tests talk to.
Public Class KinectProgram
    Implements IDisposable

    Public Const VoiceFile As String = "GotAKinect_Voice.txt"
    Public Const AccelerometerFile As String = "KinectAccelerometer.txt"
    Public Const ColorFile As String = "KinectColor.png"

    Private ReadOnly uiThread As Thread
    Private form As Global.GotAKinect.frmGotAKinect
    Private client As TcpClient

    Public Sub New()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' One row of depths, used for every row of the frame: column c is 1000 + c mm away.
        Dim depths(639) As String
        For c As Integer = 0 To 639
            depths(c) = (1000 + c).ToString()
        Next
        File.WriteAllText("KinectDepth.txt", String.Join(" ", depths))
        File.WriteAllText(AccelerometerFile, "0 -1 0")
        File.Delete(ColorFile)
        File.WriteAllText(VoiceFile, "")

        uiThread = New Thread(Sub()
                                  form = Global.GotAKinect.My.MyProject.Forms.frmGotAKinect
                                  Application.Run(form)
                              End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        Connect()
    End Sub

    ''' <summary>Connects as a client, waiting (up to 20 s) until the server accepts one.</summary>
    Public Sub Connect()
        Dim deadline As Date = Now.AddSeconds(20)
        Do
            Try
                client = New TcpClient("127.0.0.1", 9060)
                client.ReceiveTimeout = 5000
                Exit Sub
            Catch ex As SocketException
                If Now > deadline Then Throw
                Thread.Sleep(200)
            End Try
        Loop
    End Sub

    Public Sub Disconnect()
        client.Close()
    End Sub

    ''' <summary>Sends one command line and returns the reply, without its final CR LF.</summary>
    Public Function Ask(strCommand As String) As String
        Dim stream As NetworkStream = client.GetStream()
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(strCommand & vbCrLf)
        stream.Write(bytes, 0, bytes.Length)
        Dim reply As String = ""
        Dim buffer(4095) As Byte
        Do Until reply.EndsWith(vbCrLf)
            Dim n As Integer = stream.Read(buffer, 0, buffer.Length)
            If n = 0 Then Throw New IOException("link closed after " & reply)
            reply &= Encoding.ASCII.GetString(buffer, 0, n)
        Loop
        Return reply.Substring(0, reply.Length - 2)
    End Function

    ''' <summary>Asks again every 100 ms until the reply passes the check or the seconds are up.</summary>
    Public Function AskUntil(strCommand As String, check As Func(Of String, Boolean), intSeconds As Integer) As String
        Dim deadline As Date = Now.AddSeconds(intSeconds)
        Dim reply As String = Ask(strCommand)
        Do Until check(reply) Or Now > deadline
            Thread.Sleep(100)
            reply = Ask(strCommand)
        Loop
        Return reply
    End Function

    ''' <summary>Runs the action on GotAKinect's UI thread, as its timers, keys and sensor frames run.</summary>
    Public Sub OnUi(action As Action)
        form.Invoke(action)
    End Sub

    ''' <summary>Presses a key on GotAKinect's window, as the keyboard does.</summary>
    Public Sub PressKey(key As Keys)
        OnUi(Sub() GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New KeyEventArgs(key)}))
    End Sub

    ''' <summary>Says a phrase (a line appended to the voice file) and returns the voice command it made.</summary>
    Public Function Say(strPhrase As String) As String
        File.AppendAllText(VoiceFile, strPhrase & vbLf)
        Return AskUntil("get voice command", Function(r) r <> "cmd blank OK", 5)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Close()
        form.Invoke(New MethodInvoker(AddressOf form.Close))
        uiThread.Join(5000)
    End Sub
End Class

<CollectionDefinition("GotAKinect")>
Public Class GotAKinectCollection
    Implements ICollectionFixture(Of KinectProgram)
End Class
