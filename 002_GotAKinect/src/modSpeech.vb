' Turns spoken words into command strings for the robot: subStartSpeechRecognition loads a fixed
' word list and starts continuous recognition, and each recognized word is passed to
' reco_SpeechRecognized. That handler builds the shared strVoiceCommand step by step, starting at
' the wake word "gotabot" and routing words through subMovement and subNumbers. subNumbers hands
' digits to subUpdateVoiceNumber, which keeps intVoiceNumber and the digits at the end of
' strVoiceCommand in step. A finished command sets boolVoiceCommandReady, and further words are
' ignored while it is True. Bad sequences go through subVoiceError, which clears all of this
' state.
Imports System.Speech
Imports System.Speech.Synthesis
Imports System.Speech.Recognition
Imports System.Speech.Recognition.SrgsGrammar
Module modSpeech

    ''' <summary>
    ''' WithEvents lets reco_SpeechRecognized attach to this engine through its Handles clause.
    ''' </summary>
    Public WithEvents reco As SpeechRecognitionEngine = New SpeechRecognitionEngine

    ''' <summary>
    ''' Deadline for the next word of a command in progress; a month ahead means no command is being
    ''' timed.
    ''' </summary>
    Dim Time_Out As Date
    ''' <summary>
    ''' Holds the last value passed to subUpdateVoiceNumber.
    ''' </summary>
    Dim intLastDigit As Int32 = 0
    ''' <summary>
    ''' True when the last number word was a nonzero multiple of ten, so the next smaller value is
    ''' added to it rather than appended as more digits.
    ''' </summary>
    Dim boolLastDigitWasDecade As Boolean = False
    ''' <summary>
    ''' On Error Resume Next means a failing step, such as having no audio device, is skipped and
    ''' the rest still run.
    ''' </summary>
    Public Sub subStartSpeechRecognition()
        On Error Resume Next

        Dim strr As SrgsRule

        Dim srgs As SrgsDocument = New SrgsDocument()

        strr = New SrgsRule("GotAVoice")

        ' Recognition can only return these exact words, so any word tested in the handlers but
        ' missing from this list never arrives.
        Dim choices As SrgsOneOf = _
        New SrgsOneOf("destination", "stop", "right", "left", "pausemode", _
        "inches", "centimeters", "degrees", "up", "down", "elevate", _
        "comma", "enter", "LookAtMe", "recharge", "status", "localize", _
        "telltime", "forecast", "minus", "one", "two", "to", "too", "three", "four", "five", _
        "six", "seven", "eight", "nine", "ten", "zero", "eleven", "twelve", "thirteen", _
        "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen", _
        "teen", "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety", _
        "hundred", "thousand", "million", "newscast", "npr", "bbc", "foxnews", "batchfile", "proceed", "funny", "gotabot", "thankyou", "goodbye", "hello")

        strr.Add(choices)

        srgs.Rules.Add(strr)

        ' Add a rule for the grammar and specify the rule as the root rule.
        srgs.Root = strr

        reco.LoadGrammar(New Grammar(srgs))

        reco.SetInputToDefaultAudioDevice()

        ' RecognizeMode.Multiple keeps listening after each result, raising SpeechRecognized once
        ' per word.
        reco.RecognizeAsync(RecognizeMode.Multiple)
        Time_Out = Now.AddMonths(1)
    End Sub

    ''' <summary>
    ''' Follows the voice checkbox on frmGotAKinect. Starting recognition while it is already
    ''' running throws, and On Error Resume Next skips that.
    ''' </summary>
    Public Sub subSpeechEnableChange()
        On Error Resume Next
        If frmGotAKinect.chkVoiceRecognition.Checked Then
            reco.RecognizeAsync(RecognizeMode.Multiple)
        Else
            reco.RecognizeAsyncStop()
        End If
    End Sub

    ''' <summary>
    ''' Runs for every recognized word. The wake word always restarts a command. A late word only
    ''' resets the state and is itself dropped. Otherwise the word extends the command while
    ''' strVoiceCommand contains "command". Beeps signal the outcome: one for wake, two for an
    ''' error, three for a timeout.
    ''' </summary>
    Private Sub reco_SpeechRecognized(ByVal sender As Object, ByVal e As System.Speech.Recognition.RecognitionEventArgs) Handles reco.SpeechRecognized
        On Error Resume Next

        ' While a finished command waits with boolVoiceCommandReady True, all words, even the wake
        ' word, skip this block and only refresh the status label.
        If Not boolVoiceCommandReady Then
            If e.Result.Text = "gotabot" Then
                strVoiceCommand = "command "
                boolVoiceCommandReady = False
                intVoiceNumber = 0
                ' Latches the sound direction heard at the moment of the wake word.
                intAudioAngleLatch = intAudioAngle
                Time_Out = Now.AddSeconds(7)
                Beep()
            ElseIf Now > Time_Out Then
                strVoiceCommand = " "
                Time_Out = Now.AddMonths(1)
                boolVoiceCommandReady = False
                Beep()
                Beep()
                Beep()
            ElseIf InStr(strVoiceCommand, "command") <> 0 Then
                Select Case e.Result.Text
                    Case "status"
                        subVoiceCommandSendNow("command ", "report", boolVoiceCommandReady)
                    Case "thankyou"
                        subVoiceCommandSendNow("command ", "thanks", boolVoiceCommandReady)
                    Case "byebye"
                        subVoiceCommandSendNow("command ", "goodbye", boolVoiceCommandReady)
                    Case "goodbye"
                        subVoiceCommandSendNow("command ", e.Result.Text, boolVoiceCommandReady)
                    Case "hello"
                        subVoiceCommandSendNow("command ", e.Result.Text, boolVoiceCommandReady)
                    Case "localize"
                        subVoiceCommandSendNow("command ", e.Result.Text, boolVoiceCommandReady)
                    Case "foxnews"
                        subVoiceAddWord("command ", "fox")
                    Case "npr"
                        subVoiceAddWord("command ", e.Result.Text)
                    Case "bbc"
                        subVoiceAddWord("command ", e.Result.Text)
                    Case "newscast"
                        ' Only a bare "command " or one naming a station may take "newscast". For
                        ' example "foxnews" then "newscast" gives "command fox " and then "command
                        ' fox news".
                        If strVoiceCommand = "command " Then
                            strVoiceCommand &= "news"
                            boolVoiceCommandReady = True
                        ElseIf strVoiceCommand = "command fox " Then
                            strVoiceCommand = "command fox news"
                            boolVoiceCommandReady = True
                        ElseIf strVoiceCommand = "command bbc " Then
                            strVoiceCommand = "command bbc news"
                            boolVoiceCommandReady = True
                        ElseIf strVoiceCommand = "command npr " Then
                            strVoiceCommand = "command npr news"
                            boolVoiceCommandReady = True
                        Else
                            subVoiceError()
                        End If
                    Case "forecast"
                        subVoiceCommandSendNow("command ", e.Result.Text, boolVoiceCommandReady)
                    Case "telltime"
                        subVoiceCommandSendNow("command ", "time", boolVoiceCommandReady)
                    Case "recharge"
                        subVoiceCommandSendNow("command ", "dock", boolVoiceCommandReady)
                        ' Docking from the face stream switches the sensor back to depth.
                        If strKinectStream = "Face" Then subEnableDepthStream()
                    Case "elevate"
                        ' Choosing elevation gives 15 seconds instead of 7 for the longer phrase
                        ' that follows.
                        Time_Out = Now.AddSeconds(15)
                        subVoiceAddWord("command ", e.Result.Text)
                    Case "up"
                        ' "up" and "down" only follow "elevate" directly, and they tilt the sensor
                        ' by 5 degrees at once.
                        If strVoiceCommand = ("command elevate ") Then
                            strVoiceCommand &= e.Result.Text
                            sensor.ElevationAngle += 5
                        Else
                            subVoiceError()
                        End If
                    Case "down"
                        If strVoiceCommand = ("command elevate ") Then
                            strVoiceCommand &= e.Result.Text
                            sensor.ElevationAngle -= 5
                        Else
                            subVoiceError()
                        End If
                    Case "batchfile"
                        subVoiceAddWord("command ", "batch")
                    Case "proceed"
                        ' Only move and batch commands need "proceed" to finish them; other
                        ' commands are completed by their own word.
                        If InStr(strVoiceCommand, "command") <> 0 And (InStr(strVoiceCommand, "move") <> 0 Or InStr(strVoiceCommand, "batch") <> 0) Then
                            boolVoiceCommandReady = True
                        Else
                            subVoiceError()
                        End If
                    Case "funny"
                        subVoiceCommandSendNow("command ", e.Result.Text, boolVoiceCommandReady)
                    Case "LookAtMe"
                        subVoiceCommandSendNow("command ", e.Result.Text, boolVoiceCommandReady)
                        If strKinectStream = "Depth" Then subEnableColorStream()
                    Case Else
                        ' Any other word is passed to both routines, and each one ignores words it
                        ' does not handle.
                        subNumbers(e.Result.Text)
                        subMovement(e.Result.Text)
                End Select
            End If
        End If

        If boolVoiceCommandReady Then
            frmGotAKinect.ToolStripStatusLabel3.ForeColor = Color.Green
        Else
            frmGotAKinect.ToolStripStatusLabel3.ForeColor = Color.Black
        End If
        frmGotAKinect.ToolStripStatusLabel3.Text = strVoiceCommand

        ' Batch commands are run here and never stay ready. For example "gotabot", "batchfile",
        ' "three", "proceed" gives "command batch 3" and starts kbatch3.bat from the current
        ' directory.
        If InStr(strVoiceCommand, "command") <> 0 And InStr(strVoiceCommand, "batch") <> 0 And boolVoiceCommandReady Then
            boolVoiceCommandReady = False
            If Dir("kbatch" & intVoiceNumber & ".bat") <> "" Then
                System.Diagnostics.Process.Start("kbatch" & intVoiceNumber & ".bat")
            Else
                subTextToSpeech("ERROR.  File not found")
            End If
            ' The label text replaces the command, so the next command needs the wake word again.
            strVoiceCommand = "batch file started: kbatch" & intVoiceNumber & ".bat"
        End If
        frmGotAKinect.Refresh()
    End Sub

    ''' <summary>
    ''' Needs an exact match, so the word must come directly after the prefix; it adds a trailing
    ''' space that later exact tests, such as "command fox ", rely on.
    ''' </summary>
    Public Sub subVoiceAddWord(ByVal strRequired As String, ByVal strRecognized As String)
        If strVoiceCommand = strRequired Then
            strVoiceCommand = strVoiceCommand & strRecognized & " "
        Else
            subVoiceError()
        End If
    End Sub

    ''' <summary>
    ''' Unlike subVoiceAddWord, this only checks that strRequired appears somewhere. It then appends
    ''' the word and marks the command ready. The ByRef parameter shadows the module flag, so
    ''' callers pass boolVoiceCommandReady to have it written back.
    ''' </summary>
    Public Sub subVoiceCommandSendNow(ByVal strRequired As String, ByVal strRecognized As String, ByRef boolVoiceCommandReady As Boolean)
        If InStr(strVoiceCommand, strRequired) <> 0 Then
            strVoiceCommand = strVoiceCommand & strRecognized
            boolVoiceCommandReady = True
        Else
            subVoiceError()
        End If
    End Sub

    ''' <summary>
    ''' Appends only the letters b, c, n, p and r, and ignores any other input.
    ''' </summary>
    Public Sub subAlphabet(ByVal strCommand As String)
        Select Case strCommand
            Case "b"
                strVoiceCommand &= "b"
            Case "c"
                strVoiceCommand &= "c"
            Case "n"
                strVoiceCommand &= "n"
            Case "p"
                strVoiceCommand &= "p"
            Case "r"
                strVoiceCommand &= "r"
        End Select
    End Sub

    ''' <summary>
    ''' Two "right" words give "command move -45 degrees" and two "left" words give "command move 45
    ''' degrees". A single one leaves "move -" or "move " waiting for a number.
    ''' </summary>
    Public Sub subMovement(ByVal strCommand As String)
        Select Case strCommand
            Case "stop"
                subVoiceCommandSendNow("command ", strCommand, boolVoiceCommandReady)
            Case "pausemode"
                subVoiceCommandSendNow("command ", "pause", boolVoiceCommandReady)
            Case "right"
                If strVoiceCommand = "command " Then
                    strVoiceCommand &= "move -"
                ElseIf strVoiceCommand = "command move " Then
                    strVoiceCommand = "command move -45 degrees"
                    boolVoiceCommandReady = True
                Else
                    subVoiceError()
                End If
            Case "left"
                If strVoiceCommand = "command " Then
                    strVoiceCommand &= "move "
                ElseIf strVoiceCommand = "command move " Then
                    strVoiceCommand = "command move 45 degrees"
                    boolVoiceCommandReady = True
                Else
                    subVoiceError()
                End If
            Case "destination"
                Time_Out = Now.AddSeconds(15)
                subVoiceAddWord("command ", "move")
            Case "degrees"
                ' Outside a move or elevate command, "degrees" is ignored without an error.
                If InStr(strVoiceCommand, "move") <> 0 Or InStr(strVoiceCommand, "elevate") <> 0 Then
                    strVoiceCommand &= " degrees"
                    If InStr(strVoiceCommand, "command elevate") <> 0 Then
                        ' For elevation the spoken number becomes the tilt angle at once, and the
                        ' command stays open instead of becoming ready.
                        sensor.ElevationAngle = intVoiceNumber
                    Else
                        boolVoiceCommandReady = True
                    End If
                End If
            Case "inches"
                ' "command move" is matched without a trailing space, so "command move 12" becomes
                ' "command move 12i".
                subVoiceCommandSendNow("command move", "i", boolVoiceCommandReady)
            Case "centimeters"
                subVoiceCommandSendNow("command move ", " cm", boolVoiceCommandReady)
            Case "enter"
                ' Separates values within a move. Resetting intVoiceNumber stops the next number
                ' from trimming the digits already written.
                If InStr(strVoiceCommand, "move") <> 0 Then
                    Time_Out = Now.AddSeconds(15)
                    strVoiceCommand &= " "
                    intVoiceNumber = 0
                Else
                    subVoiceError()
                End If
            Case "comma"
                If InStr(strVoiceCommand, "move") <> 0 Then
                    Time_Out = Now.AddSeconds(15)
                    strVoiceCommand &= ", "
                    intVoiceNumber = 0
                Else
                    subVoiceError()
                End If
            Case ","
                If InStr(strVoiceCommand, "move") <> 0 Then
                    Time_Out = Now.AddSeconds(15)
                    strVoiceCommand &= " "
                    intVoiceNumber = 0
                Else
                    subVoiceError()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Numbers count only inside move, elevate or batch commands, and other words pass through
    ''' unchanged. "to" and "too" are taken as two.
    ''' </summary>
    Public Sub subNumbers(ByVal strNumber As String)
        If InStr(strVoiceCommand, "move") <> 0 Or InStr(strVoiceCommand, "elevate") <> 0 Or InStr(strVoiceCommand, "batch") <> 0 Then
            Select Case strNumber
                Case "minus"
                    strVoiceCommand &= "-"
                Case "zero"
                    subUpdateVoiceNumber(0)
                Case "one"
                    subUpdateVoiceNumber(1)
                Case "two"
                    subUpdateVoiceNumber(2)
                Case "to"
                    subUpdateVoiceNumber(2)
                Case "too"
                    subUpdateVoiceNumber(2)
                Case "three"
                    subUpdateVoiceNumber(3)
                Case "four"
                    subUpdateVoiceNumber(4)
                Case "five"
                    subUpdateVoiceNumber(5)
                Case "six"
                    subUpdateVoiceNumber(6)
                Case "seven"
                    subUpdateVoiceNumber(7)
                Case "eight"
                    subUpdateVoiceNumber(8)
                Case "nine"
                    subUpdateVoiceNumber(9)
                Case "ten"
                    subUpdateVoiceNumber(10)
                Case "eleven"
                    subUpdateVoiceNumber(11)
                Case "twelve"
                    subUpdateVoiceNumber(12)
                Case "thirteen"
                    subUpdateVoiceNumber(13)
                Case "fourteen"
                    subUpdateVoiceNumber(14)
                Case "fifteen"
                    subUpdateVoiceNumber(15)
                Case "sixteen"
                    subUpdateVoiceNumber(16)
                Case "seventeen"
                    subUpdateVoiceNumber(17)
                Case "eighteen"
                    subUpdateVoiceNumber(18)
                Case "nineteen"
                    subUpdateVoiceNumber(19)
                Case "teen"
                    ' The flag forces 10 to be added. For example, after "six" gives 6, "teen"
                    ' makes 6+10=16 and the string's "6" becomes "16". The flag is then cleared so
                    ' the next digit appends normally.
                    boolLastDigitWasDecade = True
                    subUpdateVoiceNumber(10)
                    boolLastDigitWasDecade = False
                Case "twenty"
                    subUpdateVoiceNumber(20)
                Case "thirty"
                    subUpdateVoiceNumber(30)
                Case "forty"
                    subUpdateVoiceNumber(40)
                Case "fifty"
                    subUpdateVoiceNumber(50)
                Case "sixty"
                    subUpdateVoiceNumber(60)
                Case "seventy"
                    subUpdateVoiceNumber(70)
                Case "eighty"
                    subUpdateVoiceNumber(80)
                Case "ninety"
                    subUpdateVoiceNumber(90)
                Case "hundred"
                    subUpdateVoiceNumber(100)
                Case "thousand"
                    subUpdateVoiceNumber(1000)
                Case "million"
                    subUpdateVoiceNumber(1000000)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Trims the digits it appended last time and then appends the new total. Examples: "twenty"
    ''' gives 20, then "five" adds 5 because 20 is a decade, giving 25. "one" then "two" gives
    ''' 1*10+2=12. "one", "hundred", "twenty" gives 1, then 100, then 120.
    ''' </summary>
    Public Sub subUpdateVoiceNumber(ByVal intNumber As Int32)
        ' The trim count is worked out from the old value, which matches the text written on the
        ' previous call.
        If intVoiceNumber <> 0 Then subRemoveNumberFrom_strVoiceCommand(ftnDigitsToTrim)
        If intNumber < 10 Then
            If boolLastDigitWasDecade Then
                intVoiceNumber = intVoiceNumber + intNumber
            Else
                intVoiceNumber = intVoiceNumber * 10 + intNumber
            End If
        ElseIf intNumber < 100 Then
            If boolLastDigitWasDecade Then
                intVoiceNumber = intVoiceNumber + intNumber
            Else
                intVoiceNumber = intVoiceNumber * 100 + intNumber
            End If
        ElseIf intNumber = 100 Then
            intVoiceNumber = intVoiceNumber * 100
        ElseIf intNumber = 1000 Then
            intVoiceNumber = intVoiceNumber * 1000
        ElseIf intNumber = 1000000 Then
            intVoiceNumber = intVoiceNumber * 1000000
        End If
        intLastDigit = intNumber
        ' Example: 20 and 100 count as decades, while 25 and 0 do not.
        boolLastDigitWasDecade = Int(intNumber / 10) * 10 = intNumber And intNumber <> 0
        strVoiceCommand &= intVoiceNumber
    End Sub
    ''' <summary>
    ''' Returns the number of decimal digits in intVoiceNumber below one million, and 0 from one
    ''' million up, so such values are not trimmed.
    ''' </summary>
    Public Function ftnDigitsToTrim()
        If intVoiceNumber < 10 Then
            Return 1
        ElseIf intVoiceNumber < 100 Then
            Return 2
        ElseIf intVoiceNumber < 1000 Then
            Return 3
        ElseIf intVoiceNumber < 10000 Then
            Return 4
        ElseIf intVoiceNumber < 100000 Then
            Return 5
        ElseIf intVoiceNumber < 1000000 Then
            Return 6
        Else
            Return 0
        End If
    End Function

    Public Sub subRemoveNumberFrom_strVoiceCommand(ByVal intDigitsToRemove As Int32)
        ' String.Remove with one argument drops everything from that index to the end, and a count
        ' of 0 leaves the string unchanged.
        strVoiceCommand = strVoiceCommand.Remove(strVoiceCommand.Length - intDigitsToRemove)
    End Sub

    ''' <summary>
    ''' An empty strVoiceCommand has no "command", so every word is ignored until the next
    ''' "gotabot". Moving Time_Out a month ahead stops the timeout branch from firing.
    ''' </summary>
    Public Sub subVoiceError()
        strVoiceCommand = ""
        boolVoiceCommandReady = False
        intVoiceNumber = 0
        boolLastDigitWasDecade = False
        Time_Out = Now.AddMonths(1)
        Beep()
        Beep()
    End Sub

    Public Sub subTextToSpeech(ByVal strText As String)
        On Error Resume Next
        ' Builds a new synthesizer on each call. Speak is synchronous, so the caller waits until
        ' the text has been spoken, and the synthesizer is then disposed.
        Dim reader As SpeechSynthesizer = New SpeechSynthesizer()
        reader.SetOutputToDefaultAudioDevice()
        reader.Volume = 100
        reader.Speak(strText)
        reader.Dispose()
    End Sub
End Module
