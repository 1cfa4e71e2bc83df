Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Math


Module modSpeechAPI

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
          (ByVal hwnd As Long, ByVal lpOperation As String, _
          ByVal lpFile As String, ByVal lpParameters As String, _
          ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long

    Sub subVoiceParse(strVoiceCommand As String)


        ' Any failing statement is skipped and execution goes on with the next one. A bad or
        ' missing word therefore leaves the target value or pose as it was instead of raising.
        On Error Resume Next

        'clear the receive buffer in case there is a left over command in there
        strGotAKinectReceiveMessage = ""

        '*********************
        'separate the string into 3 parts, the key word, separator character (usually ,) and the parameter

        Dim strParts() As String
        ' Only the first line, up to the first carriage return, is split into words below. The
        ' InStr keyword tests still search the whole string, including any text after the carriage
        ' return.
        strParts = strVoiceCommand.Split(Chr(13))   'stop at carraige return

        '*********************
        'if the command starts with "command" then send the remainder of the string to the bot
        Dim strToAdd As String
        Dim strCommandWords() As String

        'do parts
        strCommandWords = strParts(0).Split(" "c)


        ' Keywords are matched with InStr as plain substrings, and the first matching branch wins,
        ' so the order matters. "fox news" must stay ahead of "news", and the comma and degrees
        ' forms of "move" must stay ahead of plain "move". A keyword inside a longer word also
        ' matches. The chain runs only on the thread that owns GotABotClass; off that thread a
        ' "command" phrase falls through to the distance test.
        If InStr(strVoiceCommand, "command") <> 0 And Not GotABotClass.InvokeRequired Then

            '*********************
            ' start of series of special voice commands

            'if they say the word dock then dock
            If InStr(strVoiceCommand, "dock") <> 0 Then
                ' Face mode is left first, so the dock routine starts from map scanning.
                subScanMode()
                frmDock.subDock()

                'if look at me then look for a face
            ElseIf InStr(strVoiceCommand, "LookAtMe") <> 0 Then
                ' The sensor is switched to face tracking before undocking. The flag set after it
                ' tells later movement commands to call subScanMode first.
                ftnTransmitGotAKinect("set sensor on face ", "OK", 1000)
                frmDock.subUnDock()
                boolLookAtMe = True


                'if the drive is not working and so can not calculate its position then ask the kinect
                'sensor for the position
            ElseIf InStr(strVoiceCommand, "localize") <> 0 Then
                ' Face mode is left first, so the sensor is back on the map before localizing.
                If boolLookAtMe = True Then
                    subScanMode()
                End If
                ftnTransmitGotAKinect("set sensor on ", "OK", 1000)
                tbpBotPose = ftnLocalize_Top(tbpBotPose)

                'if the robot is supposta pause, 
            ElseIf InStr(strVoiceCommand, "pause") <> 0 Then
                ' Each pause phrase flips the flag, so a second one resumes. Only entering pause
                ' is announced and logged.
                boolPause = Not boolPause
                If boolPause = True Then
                    ftnSendCommand("play phrase 'I am in pause mode.'")
                End If
                If boolPause = True Then
                    frmDebug.subWriteLogs(Color.Black, Now & "    >>>>  PAUSE voice command received  >>> ")
                End If

                'play news then start up a browser and go there
            ElseIf InStr(strVoiceCommand, "fox news") <> 0 Then
                ftnSendCommand("play phrase 'Starting fox news.'")
                System.Diagnostics.Process.Start("xdg-open", " http://affiliates.foxnewsradio.com/radio/player.html")

                'play news then start up a browser and go there
            ElseIf InStr(strVoiceCommand, "npr news") <> 0 Then
                ftnSendCommand("play phrase 'Starting n p r news.'")
                System.Diagnostics.Process.Start("xdg-open", "http://www.npr.org/player/v2/mediaPlayer.html?action=1&t=4&islist=false")

                'play news then start up a browser and go there
            ElseIf InStr(strVoiceCommand, "bbc news") <> 0 Then
                ftnSendCommand("play phrase 'Starting b b c news.'")
                System.Diagnostics.Process.Start("xdg-open", "http://tunein.com/radio/Newshour-(BBC)-p5/")

                'play news then start up a browser and go there
            ElseIf InStr(strVoiceCommand, "news") <> 0 Then
                ' This is the fallback for any other phrase with "news"; the address comes from
                ' strNewsURL.
                ftnSendCommand("play phrase 'Starting news.'")
                System.Diagnostics.Process.Start("xdg-open", strNewsURL)

                'get weather RSS
            ElseIf InStr(strVoiceCommand, "forecast") <> 0 Then

                Dim strTemp As String = ftnGetWeatherRSS(strWeatherURL)
                ftnSendCommand("play phrase '" & strTemp & "'")

                'get time
            ElseIf InStr(strVoiceCommand, "time") <> 0 Then
                ' ToShortTimeString follows the current culture, e.g. "3:05 PM" in US English.
                ftnSendCommand("play phrase '" & DateTime.Now.ToShortTimeString & "'")


                'if the string is stop then stop the bot
            ElseIf InStr(strVoiceCommand, "stop") <> 0 Then

                'if we are looking at the user
                'change back to looking at the map
                If boolLookAtMe = True Then
                    subScanMode()
                End If

                'tell the bot to stop
                tbpBotPose = ftnBotStop(tbpBotPose)


                ftnSendCommand("play phrase 'I am stopped'")

                '****  new command to find the bot
                tbpBotPose = ftnLocalize_Top(tbpBotPose)

                'if the string contains the word, move and the word , then it is drive to a point
            ElseIf InStr(strVoiceCommand, "move") <> 0 And InStr(strVoiceCommand, ",") <> 0 And UBound(strCommandWords) >= 3 Then

                'if the robot is looking for a face then go to scan mode
                If boolLookAtMe = True Then
                    subScanMode()
                End If

                ' Word 2 is X and word 3 is Y. A value that fails to convert leaves that
                ' coordinate as it was.
                tmcDestination.X = strCommandWords(2)
                tmcDestination.Y = strCommandWords(3)

                subDrawDestination(tmcDestination)

                subDriveToDestination_Top(tmcDestination)


                'if the user tells the robot to report, do a battery check and then reply with either full, ok or low
            ElseIf InStr(strVoiceCommand, "report") <> 0 Then
                ftnSendCommand("battery")


                '1st check the voltage
                If sngBotBatteryVoltage < 11.4 Or sngLaptopBatteryPercent < 40 Then
                    'battery is low get it charged
                    ftnSendCommand("play phrase 'Battery is low'")
                ElseIf sngBotBatteryVoltage < 11.9 Or sngLaptopBatteryPercent < 90 Then
                    'battery is ok
                    ftnSendCommand("play phrase 'Battery is OK'")
                Else
                    'battery is full
                    ftnSendCommand("play phrase 'Battery is full'")
                End If

                If Not GotABotClass.InvokeRequired Then
                    subWait(300)
                End If


                'if we are docked then .....
                If ftnMapLocationsEqual(tbpBotPose.Location, tmcDock) = True Or boolDocked = True Then
                    ftnSendCommand("play phrase 'I am at my docking station'")

                ElseIf boolDock = True Then
                    ftnSendCommand("play phrase 'I am docking'")


                ElseIf boolDrivingToDestination = True Then
                    ftnSendCommand("play phrase 'I am driving to destination'")

                ElseIf ftnIAmLost(tbpBotPose) = True Then
                    'they asked if the robot is lost.
                    ftnSendCommand("play phrase 'I am lost'")

                End If

                'if the robot has been put into pause mode then tell that to the user
                If boolPause = True Then
                    ftnSendCommand("play phrase 'I am in pause mode'")
                End If

                'if the robot is in look for a face mode then tell them that
                If boolLookAtMe = True Then
                    ftnSendCommand("play phrase 'I am looking for you'")
                End If

                '*********** get a joke and tell it to the user
            ElseIf InStr(strVoiceCommand, "funny") <> 0 Then
                subJoke()

                '*********** general greetings
            ElseIf InStr(strVoiceCommand, "thanks") <> 0 Then
                subThanks()

                '*********** general greetings
            ElseIf InStr(strVoiceCommand, "hello") <> 0 Then
                subHi()

                '*********** general greetings
            ElseIf InStr(strVoiceCommand, "goodbye") <> 0 Then
                subGoodBye()

                '*******  commands to turn degrees
                ' if the string contains the word, move and the word degrees then turn degrees
            ElseIf InStr(strVoiceCommand, "move") <> 0 And InStr(strVoiceCommand, "degrees") <> 0 And UBound(strCommandWords) >= 2 Then

                'if the robot is looking for a face then go to scan mode
                If boolLookAtMe = True Then
                    subScanMode()
                End If

                ' Val reads the leading number of the word and returns 0 when there is none, so
                ' "command move 90 degrees" passes 90.
                tbpBotPose = ftnBotTurn(tbpBotPose, Val(strCommandWords(2)), False)

            ElseIf InStr(strVoiceCommand, "move") <> 0 Then

                'if the robot is looking for a face then go to scan mode
                If boolLookAtMe = True Then
                    subScanMode()
                End If

                ' The leading space keeps " cm" from matching inside another word. Without it, the
                ' distance is taken as inches. Example: "command move 30 cm" passes 30 to the
                ' centimetre conversion. Word 2 is not range-checked here; if it is missing, the
                ' statement fails and the pose stays unchanged.
                If InStr(strVoiceCommand, " cm") <> 0 Then
                    'move x cm
                    tbpBotPose = ftnBotFwd(tbpBotPose, ftnCmToMapUnits(Val(strCommandWords(2))))
                Else
                    'move x inches
                    tbpBotPose = ftnBotFwd(tbpBotPose, ftnInchesToMapUnits(Val(strCommandWords(2))))
                End If
                '****** end of movement commnads

            Else

                'If tthe user wraps a command in a string like 
                ' "command pause for 30"
                'then us the next string following the command keyword in the command sent to the bot

                '*********
                'remove the keyword
                strVoiceCommand = Replace(strVoiceCommand, "command ", "")

                'if the string has OK in it then remove it
                strVoiceCommand = Replace(strVoiceCommand, "OK", "")

                'send the string to the bot
                ftnSendCommand(strVoiceCommand)

            End If

            'end of series of special voice commands
            '*********************

            GotABotClass.subRedraw(tbpBotPose)


        ElseIf UBound(strCommandWords) >= 2 And InStr(strVoiceCommand, "distance") <> 0 Then
            'set accelerometer in pixels per second for a move command
            tmcAccelerometerDistance.X = ftnCmToMapUnits(Val(strCommandWords(1)))
            tmcAccelerometerDistance.Y = ftnCmToMapUnits(Val(strCommandWords(2)))

        End If


    End Sub

    ''' <summary>
    ''' This leaves face-tracking mode: it stops the bot, announces it and returns the sensor to map
    ''' mode. It does nothing when face mode is off.
    ''' </summary>
    Sub subScanMode()
        '********************
        'if the robot is looking for a face then stop looking and start looking at the map
        If boolLookAtMe = True Then
            boolLookAtMe = False
            tbpBotPose = ftnBotStop(tbpBotPose)
            ftnSendCommand("play phrase 'I am stopped'")

            Dim dteStopTime As Date = Now.AddMilliseconds(3000)

            '****** if we stop looking to me
            Do While boolLookAtMe = True And Now < dteStopTime And (boolShutDown = False)
                boolLookAtMe = False
                subWait(1000)
            Loop
            ftnTransmitGotAKinect("set sensor on ", "OK", 1000)
        End If


    End Sub

    Sub subHi()

        On Error Resume Next

        Dim r As New Random()
        ' Next excludes its upper bound, so this yields 1 to 8.
        Dim rnd As Integer = r.Next(1, 9)

        Select Case rnd
            Case 1
                ftnSendCommand("play phrase 'Hi.'")
            Case 2
                ftnSendCommand("play phrase 'Hello.'")
            Case 3
                ftnSendCommand("play phrase 'Good to see you.'")
            Case 4
                ftnSendCommand("play phrase 'Whats up?'")
            Case 5
                ftnSendCommand("play phrase 'How are you today?'")
            Case 6
                ftnSendCommand("play phrase 'Bonjour.'")
            Case 7
                ftnSendCommand("play phrase 'Good Day.'")
            Case 8
                ftnSendCommand("play phrase 'Greetings.'")
            Case Else
                ftnSendCommand("play phrase 'Hey.'")

        End Select

    End Sub

    Sub subGoodBye()

        On Error Resume Next

        Dim r As New Random()
        ' Next excludes its upper bound, so this yields 1 to 9.
        Dim rnd As Integer = r.Next(1, 10)

        Select Case rnd
            Case 1
                ftnSendCommand("play phrase 'Bye.'")
            Case 2
                ftnSendCommand("play phrase 'Good Bye.'")
            Case 3
                ftnSendCommand("play phrase 'See you later.'")
            Case 4
                ftnSendCommand("play phrase 'Until next time.'")
            Case 5
                ftnSendCommand("play phrase 'Take care.'")
            Case 6
                ftnSendCommand("play phrase 'Cheerio.'")
            Case 7
                ftnSendCommand("play phrase 'Bye Bye.'")
            Case 8
                ftnSendCommand("play phrase 'So Long.'")
            Case 9
                ftnSendCommand("play phrase 'hasta la vista, baby.'")
            Case Else
                ftnSendCommand("play phrase 'Adios.'")

        End Select

    End Sub

    Sub subThanks()

        On Error Resume Next

        Dim r As New Random()
        ' Next excludes its upper bound, so this yields 1 to 12.
        Dim rnd As Integer = r.Next(1, 13)

        Select Case rnd
            Case 1
                ftnSendCommand("play phrase 'You are welcome.'")
            Case 2
                ftnSendCommand("play phrase 'You are most welcome.'")
            Case 3
                ftnSendCommand("play phrase 'No problem.'")
            Case 4
                ftnSendCommand("play phrase 'Glad to be of service.'")
            Case 5
                ftnSendCommand("play phrase 'Your wish is my command.'")
            Case 6
                ftnSendCommand("play phrase 'Any time.'")
            Case 7
                ftnSendCommand("play phrase 'My pleasure.'")
            Case 8
                ftnSendCommand("play phrase 'Dont mention it.'")
            Case 9
                ftnSendCommand("play phrase 'It was nothing.'")
            Case 10
                ftnSendCommand("play phrase 'Not at all.'")
            Case 11
                ftnSendCommand("play phrase 'No worries.'")
            Case 12
                ftnSendCommand("play phrase 'no problemo.'")
            Case Else
                ftnSendCommand("play phrase 'Youre welcome.'")

        End Select

    End Sub

    Sub subJoke()
        On Error Resume Next


        Dim r As New Random()
        ' Next excludes its upper bound, so this yields 1 to 25, one value per joke.
        Dim rnd As Integer = r.Next(1, 26)

        subDoEventsIfMainThread()

        Select Case rnd
            Case 1
                ftnSendCommand("play phrase 'Two robots are working.'")
                ' The waits space the lines of a joke, so the punch line comes after the setup.
                subWait(1500)
                ftnSendCommand("play phrase 'One says to the other, You are such a tool.'")

            Case 2
                ftnSendCommand("play phrase 'A robot walks into a bar and orders a drink.'")
                subWait(500)
                ftnSendCommand("play phrase 'The bartender says, hey. we do not serve robots.'")
                subWait(500)
                ftnSendCommand("play phrase 'And the robot says, Oh, but someday you will.'")

            Case 3
                ftnSendCommand("play phrase 'A man buys a lie detector robot that slaps people who lie.'")
                subWait(500)
                ftnSendCommand("play phrase 'He decides to try it out at dinner.'")
                subWait(500)
                ftnSendCommand("play phrase 'Dad asks his son, Where were you today?'")
                subWait(500)
                ftnSendCommand("play phrase 'The son says, At school.'")
                subWait(500)
                ftnSendCommand("play phrase 'The Robot slaps son. Ok, I went to the movies.'")
                subWait(500)
                ftnSendCommand("play phrase 'Dad says, Which one?'")
                subWait(500)
                ftnSendCommand("play phrase 'The son says, Toy Story. The Robot slaps son again.'")
                subWait(500)
                ftnSendCommand("play phrase 'Ok, it was A Day with a Porn Star.'")
                subWait(500)
                ftnSendCommand("play phrase 'Dad says,  When I was your age, I did not even know what porn was.'")
                subWait(500)
                ftnSendCommand("play phrase 'The Robot slaps dad.'")
                subWait(500)
                ftnSendCommand("play phrase 'Mom says, HA HA! After all, he is your son.'")
                subWait(500)
                ftnSendCommand("play phrase 'The Robot slaps mom'")
                subWait(500)

            Case 4
                ftnSendCommand("play phrase ' what do robots like to eat?'")
                subWait(500)
                ftnSendCommand("play phrase 'microchips'")

            Case 5
                ftnSendCommand("play phrase ' Why did the robot cross the road?'")
                subWait(500)
                ftnSendCommand("play phrase 'He was programmed to chase the chicken!'")


            Case 6
                ftnSendCommand("play phrase ' What is a robots favorite type of music?'")
                subWait(500)
                ftnSendCommand("play phrase 'Heavy metal!'")

            Case 7
                ftnSendCommand("play phrase '  Why did the robot go back to robot school?'")
                subWait(500)
                ftnSendCommand("play phrase 'Because his skills were getting a little rusty!'")


            Case 8
                ftnSendCommand("play phrase 'Why are robots never afraid?'")
                subWait(500)
                ftnSendCommand("play phrase 'Because they have nerves of steel!'")

            Case 9
                ftnSendCommand("play phrase 'Why is a robot mechanic never lonely?'")
                subWait(500)
                ftnSendCommand("play phrase 'Because he is always making new friends!'")


            Case 10
                ftnSendCommand("play phrase 'What did the man say to his dead robot?'")
                subWait(500)
                ftnSendCommand("play phrase 'Rust in peace.'")

            Case 11
                ftnSendCommand("play phrase 'What do you get when you cross a robot and a tractor?'")
                subWait(500)
                ftnSendCommand("play phrase 'A trans farmer.'")

            Case 12
                ftnSendCommand("play phrase 'Why did the robot act crazy?'")
                subWait(500)
                ftnSendCommand("play phrase 'Because he had a screw loose.'")

            Case 13
                ftnSendCommand("play phrase 'Do robots have sisters?'")
                subWait(500)
                ftnSendCommand("play phrase 'No, just transistors.'")

            Case 14
                ftnSendCommand("play phrase 'What do you call a robot that always takes the longest route round ?'")
                subWait(500)
                ftnSendCommand("play phrase 'R2 detour.'")

            Case 15
                ftnSendCommand("play phrase 'What is a zombies favorite toy?'")
                subWait(500)
                ftnSendCommand("play phrase 'A DEADY bear!'")

            Case 16
                ftnSendCommand("play phrase 'Why did the zombie ignore all his new Facebook friends?'")
                subWait(500)
                ftnSendCommand("play phrase 'He was still DIGESTING all his old Facebook friends!'")

            Case 17
                ftnSendCommand("play phrase 'Who did the zombie take out for dinner?'")
                subWait(500)
                ftnSendCommand("play phrase 'His GHOULfriend!'")

            Case 18
                ftnSendCommand("play phrase 'What kind of candy do zombies refuse to eat?'")
                subWait(500)
                ftnSendCommand("play phrase 'LIFE Savers!'")

            Case 19
                ftnSendCommand("play phrase 'Where do zombies go swimming?'")
                subWait(500)
                ftnSendCommand("play phrase 'The DEAD Sea!'")

            Case 20
                ftnSendCommand("play phrase 'Where do most zombies live?'")
                subWait(500)
                ftnSendCommand("play phrase 'On DEAD end streets!'")

            Case 21
                ftnSendCommand("play phrase 'Where is the safest place in your home from a zombie?'")
                subWait(500)
                ftnSendCommand("play phrase 'The LIVING room!'")

            Case 22
                ftnSendCommand("play phrase 'What did the zombie say before his fight?'")
                subWait(500)
                ftnSendCommand("play phrase 'Do you want a PIECE of me?'")

            Case 23
                ftnSendCommand("play phrase 'How do you know a zombie is tired?'")
                subWait(500)
                ftnSendCommand("play phrase 'Hes DEAD on his feet!'")


            Case 24
                ftnSendCommand("play phrase 'Why did the zombie cross the road?'")
                subWait(500)
                ftnSendCommand("play phrase 'He wanted to EAT the chicken!'")

            Case 25
                ftnSendCommand("play phrase 'Why was the zombie afraid to cross the road?'")
                subWait(500)
                ftnSendCommand("play phrase 'He had LOST his GUTS!'")

            Case Else
                ftnSendCommand("play phrase 'Error.  Joke not found'")

        End Select


    End Sub

End Module
