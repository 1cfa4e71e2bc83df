Imports System.IO
Imports System.Threading
Imports Xunit

' Phrases appended to the voice file, as the recognizer hears them, and the commands they compose.
<Collection("GotAKinect")>
Public Class VoiceTests
    Private ReadOnly kinect As KinectProgram

    Public Sub New(program As KinectProgram)
        kinect = program
    End Sub

    <Fact>
    Public Sub StatusPhraseIsHandedOutOnce()
        Assert.Equal("cmd blank OK", kinect.Ask("get voice command"))
        Assert.Equal("command report OK", kinect.Say("gotabot status"))
        ' Say returns the first reply that is not blank, so this ask finding blank again shows
        ' that reading the command cleared it.
        Assert.Equal("cmd blank OK", kinect.Ask("get voice command"))
    End Sub

    <Fact>
    Public Sub RightTurnKeepsItsMinusSign()
        ' Say appends the phrase to the voice file and polls "get voice command" for up to 5 s; if
        ' no command forms, it returns "cmd blank OK" and this assertion fails.
        Assert.Equal("command move -25 degrees OK", kinect.Say("gotabot right twenty five degrees"))
    End Sub

    <Fact>
    Public Sub MinusAndHundredsMakeOneNumber()
        Assert.Equal("command move -120 degrees OK", kinect.Say("gotabot left minus one hundred twenty degrees"))
    End Sub

    <Fact>
    Public Sub CentimetersAreSentAsCm()
        Assert.Equal("command move 30 cm OK", kinect.Say("gotabot destination thirty centimeters"))
    End Sub

    <Fact>
    Public Sub CommaSeparatesTheCoordinates()
        Assert.Equal("command move 100, 50 degrees OK", kinect.Say("gotabot destination one hundred comma fifty degrees"))
    End Sub

    <Fact>
    Public Sub BatchFileCommandRunsOnProceed()
        ' A batch command is run by GotAKinect itself, not handed out; the status then names the file.
        File.AppendAllText(KinectProgram.VoiceFile, "gotabot batchfile three proceed" & vbLf)
        ' The program's shared field is polled directly, not through the API, because a batch
        ' command is never handed out; the 5 s limit matches Say.
        Dim deadline As Date = Now.AddSeconds(5)
        Do Until Global.GotAKinect.strVoiceCommand = "batch file started: kbatch3.bat" Or Now > deadline
            Thread.Sleep(100)
        Loop
        Assert.Equal("batch file started: kbatch3.bat", Global.GotAKinect.strVoiceCommand)
    End Sub
End Class
