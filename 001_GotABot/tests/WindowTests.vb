Imports System.Reflection
Imports Xunit

' The Landmark editor's Delete, Find and Next and count boxes, the AVM range correction window's
' Cancel, and the debug window's log file.
<Collection("GotABot")>
Public Class WindowTests
    Private ReadOnly frmLM As frmLandMarkEdit

    ''' <summary>
    ''' Each landmark entry is reset to an empty name rather than Nothing. Every test then starts
    ''' from a blank table, and the empty-string checks below hold.
    ''' </summary>
    Public Sub New()
        subOpenShippedMap()
        frmLM = GotABot.My.MyProject.Forms.frmLandMarkEdit
        For intIndex As Integer = 0 To UBound(tlmLandMarkArray)
            tlmLandMarkArray(intIndex) = New typeLandMark
            tlmLandMarkArray(intIndex).LandMarkName = ""
        Next
    End Sub

    ''' <summary>
    ''' Calls a private handler of the editor by name through reflection, with a null sender and
    ''' empty arguments.
    ''' </summary>
    Private Sub subClick(ByVal strHandler As String)
        GetType(frmLandMarkEdit).GetMethod(strHandler, BindingFlags.Instance Or BindingFlags.NonPublic) _
            .Invoke(frmLM, New Object() {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub DeleteShiftsTheLastEntryDownAndBlanksTheTop()
        ' Deleting entry 5 moves the entries above it down one. The name at 127, the editor's top,
        ' lands at 126, and 127 is blanked.
        tlmLandMarkArray(5).LandMarkName = "Gone"
        tlmLandMarkArray(127).LandMarkName = "Last"
        frmLM.UpDnLM.Value = 5
        boolSettingsChanged = False
        subClick("butDeleteLM_Click")
        Assert.Equal("Last", tlmLandMarkArray(126).LandMarkName)
        Assert.Equal("", tlmLandMarkArray(127).LandMarkName)
        Assert.True(boolSettingsChanged)
    End Sub

    <Fact>
    Public Sub FindAndNextStayWithinTheEditorsRange()
        ' Entry 128 is past the editor's range. Typing text that only entry 128 holds leaves the
        ' selector at 0, while Needle finds entry 3.
        tlmLandMarkArray(3).LandMarkName = "Needle"
        tlmLandMarkArray(128).LandMarkName = "Needle out of range"
        frmLM.UpDnLM.Value = 0
        frmLM.txtBoxFind.Text = "out of range"
        Assert.Equal(0D, frmLM.UpDnLM.Value)
        frmLM.txtBoxFind.Text = "Needle"
        Assert.Equal(3D, frmLM.UpDnLM.Value)
        ' Next from 127 must not stop at 128; it comes round to the match at 3.
        frmLM.UpDnLM.Value = 127
        subClick("picNext_Click")
        Assert.Equal(3D, frmLM.UpDnLM.Value)
    End Sub

    <Fact>
    Public Sub NameIsKeptWhateverTheRecognizedBoxHolds()
        frmLM.UpDnLM.Value = 4
        frmLM.TextBoxRecognized.Text = ""
        frmLM.TextBoxName.Text = "Door"
        Assert.Equal("Door", tlmLandMarkArray(4).LandMarkName)
    End Sub

    <Fact>
    Public Sub CountBoxesTakeTheLeadingNumberOfTypedText()
        ' Typed text is read for its leading number: 12abc gives 12 and 7x gives 7. The edit also
        ' marks the settings as changed.
        frmLM.UpDnLM.Value = 6
        frmLM.TextBoxRecognized.Text = "12abc"
        Assert.Equal(12, tlmLandMarkArray(6).LandMarkRecognized)
        boolSettingsChanged = False
        frmLM.TextBoxValid.Text = "7x"
        Assert.Equal(7, tlmLandMarkArray(6).LandMarkValid)
        Assert.True(boolSettingsChanged)
    End Sub

    <Fact>
    Public Sub CancelInTheRangeCorrectionWindowPutsTheFactorBack()
        intRangeCorrectionFactor(3) = 100
        Dim frmAvm As frmAvmRangeCorrection = GotABot.My.MyProject.Forms.frmAvmRangeCorrection
        frmAvm.Show()
        frmAvm.UpDnAVMNumber.Value = 3
        ' The factor is changed in the window and then cancelled, so the value set before the
        ' window was shown must come back.
        frmAvm.updnCorrectionFactor.Value = 250
        frmAvm.Cancel_Button.PerformClick()
        Assert.Equal(100, intRangeCorrectionFactor(3))
    End Sub

    <Fact>
    Public Sub LogIsWrittenInTheWorkingDirectory()
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "GotABotLogTest")
        IO.Directory.CreateDirectory(strFolder)
        ' The old log is deleted first, so any matching text can only come from this write.
        IO.File.Delete(IO.Path.Combine(strFolder, "GotABot_Log.txt"))
        Dim strSaved As String = Environment.CurrentDirectory
        ' The working directory is put back in Finally, since other tests read files from the
        ' program folder.
        Environment.CurrentDirectory = strFolder
        Try
            GotABot.My.MyProject.Forms.frmDebug.subWriteStrToLogFile("log line for the test")
            Assert.Contains("log line for the test", IO.File.ReadAllText(IO.Path.Combine(strFolder, "GotABot_Log.txt")))
        Finally
            Environment.CurrentDirectory = strSaved
        End Try
    End Sub
End Class
