Imports System.Drawing
Imports System.Speech.Synthesis
Imports System.Threading
Imports System.Windows.Forms

Module modIF_BotTop
    ''' <summary>
    ''' Last raw ER1 reply, shared by ftnGetAnalog, ftnGetDigital and the ER1 battery read; each
    ''' call overwrites it.
    ''' </summary>
    Dim strRecv As String
    ''' <summary>
    ''' Raw text of the most recent "input digital" reply, kept public so other code can read it.
    ''' </summary>
    Public strGetDigital As String = ""
    ''' <summary>
    ''' Dispatches on the first space-separated word. An empty command splits into one empty
    ''' element, so it reaches Case Else and is forwarded unchanged. boolSend_Complete is False
    ''' while a command runs and True afterwards, even after an exception.
    ''' </summary>
    Public Function ftnSendCommand(ByVal strCommand As String) As String
        Dim strParsedText() As String = strCommand.Split(CChar(" "))
        ftnSendCommand = ""
        boolSend_Complete = False
        Try
            subDoEventsIfMainThread()
            ' In simulated movement nothing is sent, and the function returns "" after the fixed
            ' 1000 ms wait below.
            If Not boolSimulatedMovement Then
                Select Case strParsedText(0)
                    Case "move"
                        ' While boolStop is set, a move is dropped and "" is returned.
                        If Not boolStop Then ftnSendCommand = ftnMoveCommand(strParsedText, strCommand)
                    Case "battery"
                        ftnSendCommand = ftnGetBattery(strParsedText, strCommand)
                    Case "input"
                        ' "input" alone, or followed by a word other than analog or digital,
                        ' returns "".
                        If UBound(strParsedText) > 0 Then
                            If strParsedText(1) = "analog" Then
                                ftnSendCommand = ftnGetAnalog(strParsedText, strCommand)
                            ElseIf strParsedText(1) = "digital" Then
                                ftnSendCommand = CStr(ftnGetDigital())
                            End If
                        End If
                    Case "play"
                        ftnSendCommand = ftnSpeak(strCommand)
                    Case "position"
                        ftnSendCommand = ftnGetPosition(strParsedText, strCommand)
                    Case "bumper"
                        ftnSendCommand = ftnGetBumper(strParsedText, strCommand)
                    Case "set"
                        ftnSendCommand = ftnSet(strParsedText, strCommand)
                    Case "stop"
                        ftnSendCommand = ftnStop(strParsedText, strCommand)
                    Case Else
                        If boolER1Selected Then
                            ftnSendCommand = ftnER1_Communicate(strCommand, "OK", 1500)
                        ElseIf boolRoboRealmBotSelected Then
                            ftnSendCommand = ftnTransmitRR(strCommand, "", 0)
                        End If
                End Select
                GC.Collect()
            End If
        Catch oEX As Exception
            ' Errors from handlers without their own On Error (ftnSpeak and the ER1 and RoboRealm
            ' forwards) land here. The function then returns whatever had been assigned before the
            ' failure.
            subBotComError(strCommand, oEX)
        End Try

        boolSend_Complete = True
        subDoEventsIfMainThread()
        If boolSimulatedMovement Then
            subWait(1000)
        End If
    End Function

    ''' <summary>
    ''' Returns "OK" unless the ER1 path overwrites it with the reply to "events". If neither bot
    ''' type is selected, nothing is sent and "OK" still comes back.
    ''' </summary>
    Private Function ftnMoveCommand(ByVal strParsedText() As String, ByVal strCommand As String) As String
        On Error Resume Next
        ftnMoveCommand = "OK"
        ' Val reads only a leading number, so "move abc" gives 0.
        sngMoveDistanceOrAngle = CSng(Val(strParsedText(1)))
        Dim sngResult As Single = sngMoveDistanceOrAngle
        subDoEventsIfMainThread()

        If boolRoboRealmBotSelected Then
            If boolEnableLocalRCC And boolEnableLocalizationWhileMoving Then subStartImageRecognition()
            timeMoveCommandSent = Now
            ControlRRBot(sngResult, strTypeOfMove)
            Exit Function
        ElseIf boolER1Selected Then

            Dim sngEventsTimeout As Single

            If strTypeOfMove = "Turn" Then
                sngResult = sngMoveDistanceOrAngle
                ' Worked number: a 90 turn with sngBotAngularVelocity 45 gives 90/45*2500 = 5000,
                ' plus 4000 and sngStartOfMoveDelay, so 9000 ms plus the delay.
                sngEventsTimeout = Math.Abs(sngResult / sngBotAngularVelocity * 2500) + sngStartOfMoveDelay + 4000
                ' Hysteresis is added in the direction of the turn, so turns either way are
                ' lengthened by constER1TurnHysterises.
                If sngResult > 0 Then
                    sngResult = sngResult + constER1TurnHysterises
                Else
                    sngResult = sngResult - constER1TurnHysterises
                End If
            Else
                ' Example: 50 inches at sngBotLinearVelocity 25 gives 50/25*2.54*2000 = 10160 ms,
                ' plus the start delay and 4000.
                sngEventsTimeout = Math.Abs(ftnMapUnitsToInches(sngMoveDistanceOrAngle) / sngBotLinearVelocity * 2.54 * 2000) + sngStartOfMoveDelay + 4000
                If sngResult > 0 Then
                    sngResult = sngResult + ftnInchesToMapUnits(constER1FwdHysterises)
                Else
                    ' Backward moves, and a move of 0, are offset by a fixed 1/3 inch instead of
                    ' constER1FwdHysterises.
                    sngResult = sngResult - ftnInchesToMapUnits(1 / 3)
                End If
            End If

            ' Needs a third word in the incoming command. Without strParsedText(2) this statement
            ' is skipped under On Error Resume Next, and the original, unadjusted command is sent.
            strCommand = "move" & " " & CStr(sngResult) & " " & strParsedText(2)
            If boolEnableLocalizationWhileMoving Then subStartImageRecognition()
            ' A reply left over from an earlier timed-out wait (e.g. the bumper check during the last
            ' move) would pass for this move's "OK" at once, and the next command would then replace
            ' the move before it is sent: drop it first.
            ftnGetER1Response(0)
           
            ' "OK" only acknowledges the command; the move's result is the " done" event awaited
            ' next, with the timeout computed above.
            ftnER1_Communicate(strCommand, "OK", 2000)
            timeMoveCommandSent = Now
            ftnMoveCommand = ftnER1_Communicate("events", " done", CInt(sngEventsTimeout))
        End If
    End Function
    ''' <summary>
    ''' Answers "OK x y" in map units. The ER1 reply must split into exactly six fields with "OK"
    ''' first, and fields 1 and 2 are converted from centimetres. Any other reply is appended to
    ''' "ERROR :".
    ''' </summary>
    Private Function ftnGetPosition(ByVal strParsedText() As String, ByVal strCommand As String) As String
        On Error Resume Next
        ftnGetPosition = "ERROR :"
        If boolRoboRealmBotSelected Then
            ftnGetPosition = "OK "
            ftnGetPosition = ftnGetPosition & tbpBotPose.Location.X.ToString
            ftnGetPosition = ftnGetPosition & " " & tbpBotPose.Location.Y.ToString
        ElseIf boolER1Selected Then
            Dim strResponse As String = ftnER1_Communicate("position", vbCr, 1000)
            strParsedText = strResponse.Split(CChar(" "))
            If UBound(strParsedText) = 5 Then
                If strParsedText(0) = "OK" Then
                    ftnGetPosition = "OK "
                    ftnGetPosition &= ftnCmToMapUnits(CSng(Val(strParsedText(1)))).ToString
                    ftnGetPosition &= " " & ftnCmToMapUnits(CSng(Val(strParsedText(2)))).ToString
                Else
                    ftnGetPosition &= strResponse
                End If
            Else
                ftnGetPosition &= strResponse
            End If
        End If
    End Function

    Private Function ftnGetBumper(ByVal strParsedText() As String, ByVal strCommand As String) As String
        On Error Resume Next
        ftnGetBumper = ""
        If boolRoboRealmBotSelected Then
            Exit Function
        ElseIf boolER1Selected Then
            ' Keeps the low three bits of the digital inputs; "OK 3" gives "3". ftnGetDigital
            ' falls back to 255 without a valid reply, so a failed read also yields "7", the same
            ' as a reading of 0.
            Dim bytBumpers As Byte = ftnGetDigital() And &H7
            If bytBumpers = 0 Then
                ftnGetBumper = "7"
            Else
                ftnGetBumper = bytBumpers.ToString
            End If
        End If
    End Function
    Private Function ftnStop(ByVal strParsedText() As String, ByVal strCommand As String) As String
        On Error Resume Next
        ftnStop = ""
        If boolRoboRealmBotSelected Then
            ControlRRBot(0, "Fwd")
            Exit Function
        ElseIf boolER1Selected Then
            ftnStop = ftnER1_Communicate(strCommand, "OK", 1000)
        End If
    End Function

    Private Function ftnSet(ByVal strParsedText() As String, ByVal strCommand As String) As String
        On Error Resume Next
        ftnSet = ""
        If boolRoboRealmBotSelected Then
            Exit Function
        ElseIf boolER1Selected Then
            ftnSet = ftnER1_Communicate(strCommand, "OK", 1000)
        End If
    End Function

    Private Function ftnGetBattery(ByVal strParsedText() As String, ByVal strCommand As String) As String
        On Error Resume Next
        Dim intBotBatteryPercent As Integer = 0
        If boolRoboRealmBotSelected Then
            ' Worked number: raw 120 gives 120/127*12.5 = 11.81 V, then 100*(11.81-11.35)/0.75 =
            ' 61. That value is clamped to 0..100 and floored to a multiple of 20, giving 60%.
            sngBotBatteryVoltage = CSng(Val(ftnGetVariableFromRR("battery"))) / 127 * 12.5
            intBotBatteryPercent = Int(100 * (sngBotBatteryVoltage - 11.35) / 0.75) '12.1 to 11.35 900ma
            If intBotBatteryPercent > 100 Then intBotBatteryPercent = 100 '12.1 to 11.35 900ma
            If intBotBatteryPercent < 0 Then intBotBatteryPercent = 0
            intBotBatteryPercent = Int(intBotBatteryPercent / 20) * 20
            ' Updated only on the UI thread; from other threads the previous status text is
            ' returned.
            If Not GotABotClass.InvokeRequired Then strStatusBotVoltage = "Bot: " & intBotBatteryPercent.ToString & "%"
        ElseIf boolER1Selected And boolBotIsMoving = False Then
            strRecv = ftnER1_Communicate("input analog 15", "OK", 1100)
            strParsedText = strRecv.Split(CChar(" "))
            If UBound(strParsedText) >= 1 And strParsedText(0) = "OK" Then
                If Val(strParsedText(1)) > 0 Then
                    ' A 16-bit reading scaled so that 65536 means 16.4 V; 45000 gives about 11.26
                    ' V. A zero reading keeps the previous voltage.
                    sngBotBatteryVoltage = CSng(Val(strParsedText(1)) / (65536) * 16.4) '16.4 for a 3s batt 4 diodes 1=5v*3 2=10.5=6io 10.8 w/ 1 ma tested at 10.97
                End If
                strStatusBotVoltage = "Bot: " & sngBotBatteryVoltage.ToString("N1") & "V"
            ElseIf strParsedText(0) = "Error:" Or sngBotBatteryVoltage = 0 Then
                strStatusBotVoltage = "   ??   "
            End If

        End If
        ftnGetBattery = strStatusBotVoltage
        ' Calls ftnSendCommand recursively to speak a warning, which sets boolSend_Complete before
        ' this outer call has finished.
        If ftnGetBattery = "   ??   " Then ftnSendCommand("play phrase 'No power'")
        If Not classGotAKinectClient.Connected And intCompassUncertainty = 4444 Then '4444 code for low Kinect battery level, reuse variable
            ' BatteryLifePercent is a fraction from 0 to 1, so multiplying by 100 gives a
            ' percentage.
            sngLaptopBatteryPercent = Int(SystemInformation.PowerStatus.BatteryLifePercent * 100) 'Hack to save space on status bar. 
            GotABotClass.subUpdateAllText(tbpBotPose)
        End If
        ' Sent on every call whatever the bot type; the reply is discarded.
        ftnTransmitGotAKinect("get laptop battery", "OK", 2000)

    End Function
    ''' <summary>
    ''' Each field after "OK" becomes an integer. An empty or unparsable field repeats the previous
    ''' value, so "OK 12  34" gives "12 12 34 " (with a trailing space). intAnalogReading ends
    ''' holding the last value.
    ''' </summary>
    Private Function ftnGetAnalog(ByVal strParsedText() As String, ByVal strCommand As String) As String
        'This gets the latest analog value stored in the BOT
        On Error Resume Next
        Dim x As Integer
        intAnalogReading = 0
        ftnGetAnalog = ""
        If boolER1Selected Then
            strRecv = ftnER1_Communicate(strCommand, "OK", 1500)
            strParsedText = strRecv.Split(CChar(" "))
            If strParsedText(0) = "OK" Then
                If UBound(strParsedText) >= 1 Then
                    intAnalogReading = 0
                    For x = 1 To UBound(strParsedText)
                        If Not strParsedText(x) Is Nothing And Not strParsedText(x) = "" Then intAnalogReading = CInt(strParsedText(x))
                        ftnGetAnalog = ftnGetAnalog & intAnalogReading.ToString & " "
                    Next
                End If
            End If
        End If
    End Function

    Function ftnGetDigital() As Byte
        On Error Resume Next
        ' The string "&Hff" converts to the Byte 255, which is the result when no valid reply
        ' arrives.
        ftnGetDigital = "&Hff"
        If boolER1Selected Then
            strRecv = ftnER1_Communicate("input digital", "OK f", 1500)
            strGetDigital = strRecv
            Dim Parsed() As String = strRecv.Split(CChar(" "))
            If UBound(Parsed) >= 1 Then
                If Parsed(0) = "OK" Then
                    ' The &H prefix makes Val read the field as hex, so "OK 1f" gives 31. A value
                    ' above 255 fails the Byte conversion, the statement is skipped, and the
                    ' result stays 255.
                    ftnGetDigital = Val("&H" & Parsed(1))
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Has no On Error handler, so failures reach the Catch in ftnSendCommand.
    ''' </summary>
    Private Function ftnSpeak(ByVal strCommand As String) As String
        Dim strParsedText() As String = strCommand.Split(CChar(" "))
        Dim objSpeaker As SpeechSynthesizer
        If boolER1Selected And Not boolMute And Not boolPCVoice Then
            If boolMute Then
                ftnSpeak = "OK"
            Else
                Thread.Sleep(100)
                subDoEventsIfMainThread()
                ftnSpeak = ftnER1_Communicate(strCommand, "OK", 1000)
                ' Allows 1500 ms plus 650 per word after the first; "play phrase 'hello there'"
                ' splits into 4 words, giving 3450 ms. The result joins both replies.
                ftnSpeak &= ftnER1_Communicate("events", "play done", 1500 + (UBound(strParsedText) * 650))
            End If
        Else
            If Not boolMute Then
                objSpeaker = New SpeechSynthesizer
                ' The local path strips "play phrase" and quotes before speaking, and Speak blocks
                ' until speech ends. "OK" is returned even when muted.
                strCommand = strCommand.Replace("play phrase", "")
                strCommand = strCommand.Replace("'", "")
                objSpeaker.Speak(strCommand)
            End If
            ftnSpeak = "OK"
        End If

    End Function
    ''' <summary>
    ''' Logs the failed command in red with the current call stack. With the ER1 selected, it blocks
    ''' the caller for 2 s before the final message.
    ''' </summary>
    Private Sub subBotComError(ByVal strCommand As String, ByVal oEX As Exception)
        frmDebug.subWriteLogs(Color.Red, " SocketException While Sending: " & strCommand & ".    Error Message Received: " & oEX.Message)
        frmDebug.subWriteLogs(Color.Red, "  ")
        frmDebug.subWriteLogs(Color.Red, "  ----------------Stack Trace-------------------")
        frmDebug.subWriteLogs(Color.Red, Environment.StackTrace)
        frmDebug.subWriteLogs(Color.Red, "  ")
        If Not boolSlam Then GotABotClass.subRedraw(tbpBotPose)
        If boolER1Selected Then
            Thread.Sleep(2000)
            frmDebug.subWriteLogs(Color.Red, "   Driving terminated due to Bot communication error.")
        End If
    End Sub

End Module
