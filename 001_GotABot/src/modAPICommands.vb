''' <summary>
''' Parses one line of text received over the API, acts on the robot's shared state, and returns the
''' reply string. That state lives in module-level variables and on the main form. The caller's
''' login flag is passed ByRef, so a session stays logged in across calls until a login fails. While
''' the flag is False, every command other than login and API_Timeout is refused. The line is padded
''' with asterisk tokens, split on spaces, and matched word by word in one If chain where the first
''' matching branch wins; every reply ends with OK or an error text and then " &gt;".
''' </summary>
Module modAPICommands

   Public Function ftnAPICommands(ByVal strAPIMessage As String, ByRef boolLoggedIn As Boolean) As String
      ' With Resume Next, a statement that raises an error is skipped and the next one runs; the
      ' Err test near the end then turns the reply into an error text.
      On Error Resume Next

      ' Called from a thread other than the UI thread, the function returns at once with no reply
      ' string (Nothing) and changes nothing.
      If GotABotClass.InvokeRequired Then
         Exit Function
      End If

      If boolDebugAPI_IF Then frmDebug.subWriteLogs(Color.Green, " \\\\\  API Received Command: " & strAPIMessage & vbNewLine)

      ' Lets pending window messages run before the command touches forms and shared state.
      Application.DoEvents()
      Application.DoEvents()

      ' strip off any EOL characters from the API input
      Dim strTrimChars() As String = strAPIMessage.Split(vbCrLf)
      strAPIMessage = strTrimChars(0)
      ' The status text keeps the command as received, before the padding below is added.
      strStatusAPIMessage = "API: " & strAPIMessage

      Dim strTrimSpaces() As String
      ' Padding guarantees at least eight tokens after the command word, so reading
      ' strTrimSpaces2(1) through (8) stays inside the array. A missing argument reads as "*",
      ' whose Val is 0. For example, "set size" becomes "set size * * ...", its > 0 test fails,
      ' and the line falls through to the unrecognized-command reply.
      strAPIMessage = strAPIMessage & " * " & "* " & "* " & "* " & "* " & "* " & "* " & "* "

      Dim strTrimSpaces2() As String
      strTrimSpaces = strAPIMessage.Split(vbCrLf)
      strTrimSpaces2 = strTrimSpaces(0).Split(" ")

      ' API_Timeout and login are tested before the login gate, so they answer even when logged
      ' out.
      If strTrimSpaces2(0) = "API_Timeout" Then
         strAPIMessage = "API Timeout" & vbNewLine & "PLEASE LOGIN"
      ElseIf strTrimSpaces2(0) = "login" Then
         ' The password is the single token after login, so a password containing a space is cut
         ' at the space.
         strAPIPasswordReceived = strTrimSpaces2(1)
         If strAPIPasswordReceived = strPassword Then
            strAPIMessage = "LOGIN ACCEPTED" & vbNewLine & "OK"
            boolLoggedIn = True
         Else
            strAPIMessage = "ERROR: INCORRECT PASSWORD"
            boolLoggedIn = False
         End If
      ElseIf boolLoggedIn = False Then
         ' Gate: every branch below runs only with boolLoggedIn True.
         strAPIMessage = "PLEASE LOGIN"
      ElseIf strTrimSpaces2(0) = "" Then
         ' A blank line gives an empty first token and is answered with OK, which acts as a
         ' keep-alive.
         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "diameter" And Val(strTrimSpaces2(2)) > 0 Then
         sngBotDiameter = Val(strTrimSpaces2(2))
         ' For example, "set diameter 18" gives a radius of 9.
         sngBotRadius = sngBotDiameter / 2
         GotABotClass.subAPI_Redraw()

         ' The map array is rebuilt only after the new size is stored and the form redrawn.
         Call subConvertMapToArray()
         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "ltime" And Val(strTrimSpaces2(2)) > 0 Then
         sngLocalizationTime = Val(strTrimSpaces2(2))
         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "size" And Val(strTrimSpaces2(2)) > 0 Then
         sngGridSize = Val(strTrimSpaces2(2))
         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "units" And (strTrimSpaces2(2) = "inch" Or strTrimSpaces2(2) = "cm") Then
         strUnits = strTrimSpaces2(2)
         GotABotClass.mnuMapUnits.Text = strUnits
         strAPIMessage = "OK"

      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "offset" And Val(strTrimSpaces2(2)) > 0 Then
         sngCameraOffset = Val(strTrimSpaces2(2))
         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "simulated" And (strTrimSpaces2(2) = "true" Or strTrimSpaces2(2) = "false") Then
         ' The token "true" or "false" becomes a Boolean through VB's implicit conversion; the
         ' menu check mark and the flag are set together.
         GotABotClass.mnuSimulatedMovement.Checked = strTrimSpaces2(2)
         boolSimulatedMovement = strTrimSpaces2(2)
         strAPIMessage = "OK"

      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "velocity" Then
         ' No range check is made here: a missing value reads as "*", Val gives 0, and "set linear
         ' velocity 0" is sent to the robot.
         sngBotLinearVelocity = Val(strTrimSpaces2(2))
         Call ftnSendCommand("set linear velocity " & sngBotLinearVelocity)
         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "angular" And strTrimSpaces2(2) = "velocity" Then
         sngBotAngularVelocity = Val(strTrimSpaces2(3))
         Call ftnSendCommand("set angular velocity " & sngBotAngularVelocity)
         strAPIMessage = "OK"

      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "max" And Val(strTrimSpaces2(2)) > 0 Then
         sngMaxTravel = Val(strTrimSpaces2(2))
         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "pose" Then
         ' Each field is truncated with Int, so 120.7 is stored as 120; the view is redrawn once,
         ' after all six fields.
         If Val(strTrimSpaces2(2) >= 0) <> 0 Then tbpBotPose.Location.X = Int(Val(strTrimSpaces2(2)))
         If Val(strTrimSpaces2(3) >= 0) <> 0 Then tbpBotPose.Location.Y = Int(Val(strTrimSpaces2(3)))
         If Val(strTrimSpaces2(4) >= 0) <> 0 Then tbpBotPose.LocationUncertainty.X = Int(Val(strTrimSpaces2(4)))
         If Val(strTrimSpaces2(5) >= 0) <> 0 Then tbpBotPose.LocationUncertainty.Y = Int(Val(strTrimSpaces2(5)))
         If Val(strTrimSpaces2(6) >= 0) <> 0 Then tbpBotPose.Orientation = Int(Val(strTrimSpaces2(6)))
         If Val(strTrimSpaces2(7) >= 0) <> 0 Then tbpBotPose.OrientationUncertainty = Int(Val(strTrimSpaces2(7)))

         GotABotClass.subAPI_Redraw()

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "ranger" Then
         ' Token 2 is the ranger index, 3 its orientation, 4 its current range in cm and 5 its
         ' maximum range in cm. An index outside 0 to UBound(trfRangeFinders) changes nothing, but
         ' the reply is still OK.
         If Val(strTrimSpaces2(2)) >= 0 And Val(strTrimSpaces2(3)) >= 0 _
            And Val(strTrimSpaces2(2)) <= UBound(trfRangeFinders) Then
            ' Tracks the highest index ever set, so that get rangers and the ranger spinner reach
            ' it.
            If Val(strTrimSpaces2(2)) > intHighestEnabledRangerNumber Then
               intHighestEnabledRangerNumber = Val(strTrimSpaces2(2))
               frmRangeFinder.updnFinderNumber.Maximum = intHighestEnabledRangerNumber
            End If

            trfRangeFinders(Val(strTrimSpaces2(2))).intOrientation = Val(strTrimSpaces2(3))
            trfRangeFinders(Val(strTrimSpaces2(2))).sngRange = ftnCmToMapUnits(Val(strTrimSpaces2(4)))
            trfRangeFinders(Val(strTrimSpaces2(2))).boolEnable = True
            ' An absent fifth token reads as "*", whose Val is 0, so sngMaxRange becomes
            ' ftnCmToMapUnits(0); the constant is used only for a negative value.
            If Val(strTrimSpaces2(5)) >= 0 Then
               trfRangeFinders(Val(strTrimSpaces2(2))).sngMaxRange = ftnCmToMapUnits(Val(strTrimSpaces2(5)))
            Else
               trfRangeFinders(Val(strTrimSpaces2(2))).sngMaxRange = constIR_MaxRange
            End If

            boolRangersAreEnabled = True
         End If

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "orientation" And Val(strTrimSpaces2(2)) >= 0 And Val(strTrimSpaces2(3)) >= 0 Then
         ' CShort holds the angle to the Short range before ftnConvertTo360 receives it.
         intCompassOrientation = ftnConvertTo360(CShort(Val(strTrimSpaces2(2))))
         intCompassUncertainty = Int(Val(strTrimSpaces2(3)))

         ' In SLAM mode the compass reading replaces the pose orientation outright and the bot is
         ' redrawn; the text is refreshed only while the bot is not moving.
         If boolSlam = True Then
            tbpBotPose.Orientation = intCompassOrientation
            tbpBotPose.OrientationUncertainty = intCompassUncertainty
            If Not boolBotIsMoving Then GotABotClass.subUpdateAllText(tbpBotPose)
            Call subDrawBot(tbpBotPose)
         End If

         ' Outside a drive to a destination, and unless a dock is under way that is neither
         ' finished nor paused, the reading is adopted only if it is at least as certain. For
         ' example, with current uncertainty 10, a compass uncertainty of 5 is taken and 15 leaves
         ' the pose as it is.
         If (Not boolDrivingToDestination) And ((Not boolDock) Or boolDocked Or boolPause) Then
            If intCompassUncertainty <= tbpBotPose.OrientationUncertainty Then
               tbpBotPose.OrientationUncertainty = intCompassUncertainty
               tbpBotPose.Orientation = intCompassOrientation
            End If
         End If

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "bearing" And Val(strTrimSpaces2(2)) >= 0 And Val(strTrimSpaces2(3)) >= 0 Then
         ' A bearing becomes an orientation as 90 minus the bearing: bearing 30 gives 60, and
         ' bearing 180 gives -90, which ftnConvertTo360 then receives.
         intCompassOrientation = ftnConvertTo360(CSng(90 - CShort(Val(strTrimSpaces2(2)))))
         intCompassUncertainty = Int(Val(strTrimSpaces2(3)))

         If boolSlam = True Then
            tbpBotPose.Orientation = intCompassOrientation
            ' Unlike set orientation, SLAM mode here keeps the smaller of the two uncertainties.
            tbpBotPose.OrientationUncertainty = ftnMinValue(intCompassUncertainty, tbpBotPose.OrientationUncertainty)
            If Not boolBotIsMoving Then GotABotClass.subUpdateAllText(tbpBotPose)
            Call subDrawBot(tbpBotPose)
         End If

         If (Not boolDrivingToDestination) And ((Not boolDock) Or boolDocked Or boolPause) Then
            If intCompassUncertainty <= tbpBotPose.OrientationUncertainty Then
               tbpBotPose.OrientationUncertainty = intCompassUncertainty
               tbpBotPose.Orientation = intCompassOrientation
            End If
         End If

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "set" And strTrimSpaces2(1) = "laptop_battery" Then
         If Val(strTrimSpaces2(2) >= 0) <> 0 Then
            ' The value is taken as a fraction, so 0.73 is stored as 73.
            sngLaptopBatteryPercent = Int(Val(strTrimSpaces2(2)) * 100)

            GotABotClass.subUpdateAllText(tbpBotPose)
         End If

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(1) = "destination" Then
         If Val(strTrimSpaces2(2) >= 0) <> 0 Then tmcDestination.X = Int(Val(strTrimSpaces2(2)))
         If Val(strTrimSpaces2(3) >= 0) <> 0 Then tmcDestination.Y = Int(Val(strTrimSpaces2(3)))

         ' boolStop and boolDock are cleared before the destination is drawn and driven to.
         tmcDestination = ftnCheckMapArrayLimits(tmcDestination)
         ' The place-destination menu stays checked only for the span of subDrawDestination.
         GotABotClass.mnuPlaceDestination.Checked = True
         boolStop = False
         boolDock = False
         Call subDrawDestination(tmcDestination)
         GotABotClass.mnuPlaceDestination.Checked = False

         If boolVerboseLogFile Then
            frmDebug.subWriteLogs(Color.Black, "  ")
            frmDebug.subWriteLogs(Color.Black, "/////////////////////////////////////////////////////////////////////////////////  ")
            frmDebug.subWriteLogs(Color.Black, "  ")
            frmDebug.subWriteLogs(Color.Black, " DESTINATION = " & tmcDestination.X & ", " & tmcDestination.Y)
            frmDebug.subWriteLogs(Color.Black, "  ")
            frmDebug.subWriteLogs(Color.Black, "  ")
         End If

         GotABotClass.subAPI_Redraw()
         ' The OK reply is set only after subDriveToDestination_Top returns.
         Call subDriveToDestination_Top(tmcDestination)

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "dock" Then
         GotABotClass.mnuDock.Checked = True
         frmDock.subDock()

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "localize" Then
         ' Sends "events" to the robot before localizing. The reply lists X, Y, their
         ' uncertainties, then orientation and its uncertainty.
         Call ftnSendCommand("events")

         tbpBotPose = ftnLocalize_Top(tbpBotPose)
         strAPIMessage = "Pose = " & tbpBotPose.Location.X & " " & tbpBotPose.Location.Y & " " _
                         & tbpBotPose.LocationUncertainty.X & " " & tbpBotPose.LocationUncertainty.Y & " " _
                         & tbpBotPose.Orientation & " " & tbpBotPose.OrientationUncertainty & vbNewLine

         strAPIMessage = strAPIMessage & "OK"
      ElseIf strTrimSpaces2(0) = "stop" Then
         frmDebug.subWriteLogs(Color.Navy, "API Command Received: stop")

         ' ftnBotStop returns the pose that is kept; collision confirmation and docking are reset
         ' after it.
         tbpBotPose = ftnBotStop(tbpBotPose)
         boolPoseConfirmedAfterCollision = False
         boolDock = False
         GotABotClass.subAPI_Redraw()

         strAPIMessage = "OK"

      ElseIf strTrimSpaces2(0) = "bumper" Then
         ' A bumper hit during a turn records how far the turn got, worked out from the elapsed
         ' time.
         If strTypeOfMove = "Turn" Then
            sngMoveDistanceOrAngle = ftnElapsedAngle(ftnElapsedTime())
         End If

         ' An unknown side leaves byteCollisionCode_API as it was, but the reply is still OK.
         Select Case strTrimSpaces2(1)
            Case "left" : byteCollisionCode_API = 5
            Case "right" : byteCollisionCode_API = 6
            Case "front" : byteCollisionCode_API = 4
            Case "rear" : byteCollisionCode_API = 3
         End Select

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "load" And strTrimSpaces2(1) = "settings" And Dir(strTrimSpaces2(2)) <> "" Then
         Call LoadSettings(strTrimSpaces2(2))
         GotABotClass.subAPI_Redraw()

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "load" And strTrimSpaces2(1) = "map" And Dir(strTrimSpaces2(2)) <> "" Then
         GotABotClass.subOpenMap(strTrimSpaces2(2))
         GotABotClass.subAPI_Redraw()

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "save" And strTrimSpaces2(1) = "settings" Then
         ' The menu handler is called directly, with tlmLandMarkArray passed as its sender.
         Call GotABotClass.mnuSaveSettings_Click(tlmLandMarkArray, Nothing)

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "get" And strTrimSpaces2(1) = "pose" Then
         strAPIMessage = "POSE = " & tbpBotPose.Location.X & " " & tbpBotPose.Location.Y & " " _
                         & tbpBotPose.LocationUncertainty.X & " " & tbpBotPose.LocationUncertainty.Y & " " _
                         & tbpBotPose.Orientation & " " & tbpBotPose.OrientationUncertainty & vbNewLine

         strAPIMessage = strAPIMessage & "OK"
      ElseIf strTrimSpaces2(0) = "get" And strTrimSpaces2(1) = "rangers" Then
         strAPIMessage = ""
         ' Counting starts at 1, so ranger 0 is never listed even when set through set ranger 0.
         ' Each line gives the index, a fresh range read from frmRangeFinder, the orientation, and
         ' the X and Y offset.
         For intCounter As Integer = 1 To intHighestEnabledRangerNumber
            If trfRangeFinders(intCounter).boolEnable = True Then
               trfRangeFinders(intCounter).sngRange = frmRangeFinder.ftnRangeFinderRange(intCounter)
               strAPIMessage = strAPIMessage & intCounter & " " & trfRangeFinders(intCounter).sngRange _
                               & " " & trfRangeFinders(intCounter).intOrientation _
                               & " " & trfRangeFinders(intCounter).intOffset.X _
                               & " " & trfRangeFinders(intCounter).intOffset.Y & vbNewLine
            End If
         Next intCounter
         strAPIMessage = strAPIMessage & "OK"
      ElseIf strTrimSpaces2(0) = "get" And strTrimSpaces2(1) = "status" Then
         ' Docked takes priority over the moving test.
         If boolDocked Then
            strAPIMessage = "docked" & vbNewLine & "OK"
         ElseIf Not boolBotIsMoving Then
            strAPIMessage = "stopped" & vbNewLine & "OK"
         Else
            strAPIMessage = "moving" & vbNewLine & "OK"
         End If
      ElseIf strTrimSpaces2(0) = "get" And strTrimSpaces2(1) = "path" Then
         ' Plans a path from the current pose to the given cell without driving. Pose and
         ' destination are saved here and restored after the loop, because the walk below
         ' overwrites tbpBotPose and tmcDestination.
         strAPIMessage = "PATH = " & vbNewLine
         Dim tbpSavePose As typeBotPose
         tbpSavePose = tbpBotPose

         Dim tmcDestination_Start As typeMapCoordinate
         tmcDestination_Start = tmcDestination

         Dim tmcLoopLocation, tmcLoopLocationPrevious As typeMapCoordinate
         Dim pathToDestination As Boolean

         tmcLoopLocationPrevious.X = tbpBotPose.Location.X
         tmcLoopLocationPrevious.Y = tbpBotPose.Location.Y

         tmcLoopLocation = tmcLoopLocationPrevious

         tmcDestination.X = CSng(Val(strTrimSpaces2(2)))
         tmcDestination.Y = CSng(Val(strTrimSpaces2(3)))

         tmcDestination = ftnCheckMapArrayLimits(tmcDestination)


         Call subGeneratePathMatrix()
         ' The path matrix is generated first, because the search and the turn-location walk both
         ' read it.
         Call ftnFindPathToDestination(tmcDestination, tmcLoopLocation)

         ' Ends on reaching the destination, or when stop or shutdown is raised.
         Do Until (tmcLoopLocation.X = tmcDestination.X And tmcLoopLocation.Y = tmcDestination.Y) _
         Or boolStop = True Or boolShutDown = True

            tmcLoopLocationPrevious = tmcLoopLocation
            Dim shtOrientationPrevious As Short = tbpBotPose.Orientation

            ' Steps from turn point to turn point. Each new point is written into the pose, facing
            ' its lowest-cost neighbour, so the next pass starts from there.
            tmcLoopLocation = ftnFindTurnLocation(tmcLoopLocationPrevious, pathToDestination)
            tbpBotPose.Location.X = tmcLoopLocation.X
            tbpBotPose.Location.Y = tmcLoopLocation.Y
            tbpBotPose.Orientation = ftnP1ToP2Angle(tmcLoopLocation, ftnFindLowestCostNeighbor(tmcLoopLocation, pathToDestination))
            ' Neither moved nor turned: every further pass would find the same, so no path goes on.
            If ftnMapLocationsEqual(tmcLoopLocation, tmcLoopLocationPrevious) And tbpBotPose.Orientation = shtOrientationPrevious Then Exit Do

            ' Each turn point adds one line, "X  Y".
            strAPIMessage = strAPIMessage & " " _
                            & tmcLoopLocation.X & "  " _
                            & tmcLoopLocation.Y & vbNewLine
         Loop

         tbpBotPose = tbpSavePose
         tmcDestination = tmcDestination_Start
         strAPIMessage = strAPIMessage & "OK"
      ElseIf strTrimSpaces2(0) = "transmit" Then
         ' Removes the command word and every "*", including any the caller sent; the spaces left
         ' by the padding stay at the end of what is sent.
         If InStr(strAPIMessage, "transmit") Then strAPIMessage = strAPIMessage.Replace("transmit ", "")
         If InStr(strAPIMessage, "*") Then strAPIMessage = strAPIMessage.Replace("*", "")
         Call ftnSendCommand(strAPIMessage & vbNewLine)

         strAPIMessage = "OK"
      ElseIf strTrimSpaces2(0) = "subReceive" Then
         ' The robot's response is returned as it is, with OK appended directly after it.
         strAPIMessage = ftnGetER1Response(1000)
         strAPIMessage = strAPIMessage & "OK"
      ElseIf strTrimSpaces2(0) = "help" Or strTrimSpaces2(0) = "?" Then
         ' The list is fixed text; set ranger also reads a fifth field that this list does not
         ' show.
         strAPIMessage = "VALID COMMANDS :" & vbNewLine
         strAPIMessage = strAPIMessage & "  " & vbNewLine
         strAPIMessage = strAPIMessage & "    set diameter xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set ltime xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set size xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set units xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set velocity xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set angular velocity xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set pose xxx xxx xx xx xxx xx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set ranger x xxx xx " & vbNewLine
         strAPIMessage = strAPIMessage & "    set orientation xx xx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set bearing xx xx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set laptop_battery xx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set destination xxxx xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set simulated xx " & vbNewLine
         strAPIMessage = strAPIMessage & "    set max xx" & vbNewLine
         strAPIMessage = strAPIMessage & "    set offset xx" & vbNewLine
         strAPIMessage = strAPIMessage & "    localize" & vbNewLine
         strAPIMessage = strAPIMessage & "    stop" & vbNewLine
         strAPIMessage = strAPIMessage & "    dock" & vbNewLine
         strAPIMessage = strAPIMessage & "    bumper xxxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    get pose" & vbNewLine
         strAPIMessage = strAPIMessage & "    get rangers" & vbNewLine
         strAPIMessage = strAPIMessage & "    get path xxx xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    get status" & vbNewLine
         strAPIMessage = strAPIMessage & "    login xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    load settings xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    save settings " & vbNewLine
         strAPIMessage = strAPIMessage & "    load map xxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    transmit xxxxxxx" & vbNewLine
         strAPIMessage = strAPIMessage & "    subReceive" & vbNewLine
         strAPIMessage = strAPIMessage & "OK"
      Else
         strAPIMessage = "ERROR  UNRECOGNIZED COMMAND"

      End If

      ' A step that failed (e.g. an orientation too large for a Short) left the state unchanged:
      ' the reply says so instead of OK.
      If Err.Number <> 0 Then strAPIMessage = "ERROR  " & Err.Description

      ' " >" ends every reply, errors included, as a prompt.
      strAPIMessage = strAPIMessage & " >"
      ftnAPICommands = strAPIMessage

      If boolDebugAPI_IF Then frmDebug.subWriteLogs(Color.Green, " \\\\\  API Response: " & strAPIMessage)

      ' Gives pending messages a turn once the reply is built.
      Call subDoEventsIfMainThread()
   End Function

End Module
