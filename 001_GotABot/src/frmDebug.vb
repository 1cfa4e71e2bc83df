''' <summary>
''' Shows a color-coded debug log, appends the same text to a log file, sends typed commands to the
''' bot and lets the user edit the shared pose tbpBotPose. subWriteLogs is the entry point for
''' logging: called from another thread, it re-invokes itself on GotABotClass's thread, then calls
''' subDebugLog for the on-screen box and subWriteStrToLogFile for the file. Every other method that
''' checks GotABotClass.InvokeRequired just returns, so its work is silently dropped when called off
''' the UI thread. The pose spin boxes write user edits into tbpBotPose, mirror them into frmPose
''' and redraw unless the bot is driving to a destination.
''' </summary>
Public Class frmDebug

#Region "Declaration"

    ''' <summary>
    ''' Text whose file append failed. The next successful write prepends it and clears it, so the
    ''' file keeps the original order of messages.
    ''' </summary>
    Private strCouldntWrite As String = ""


    ''' <summary>
    ''' Matches subWriteLogs' signature so that method can be handed to Invoke with its two
    ''' arguments.
    ''' </summary>
    Public Delegate Sub DelegateWriteLogs(ByVal colFont As Color, ByVal strtext As String)

#End Region

#Region "Tool Control"

    ''' <summary>
    ''' Close raises FormClosing, so Exit_Click runs these same steps a second time; repeating them
    ''' does no harm.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Visible = False
        boolViewDebug = False
        GotABotClass.subRedraw(tbpBotPose)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Handles FormClosing, so closing from the title bar also clears boolViewDebug and redraws,
    ''' just like the OK button.
    ''' </summary>
    Private Sub Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing
        Me.Visible = False
        boolViewDebug = False
        GotABotClass.subRedraw(tbpBotPose)
    End Sub

#End Region

#Region "Screen Resizing"

    ''' <summary>
    ''' Runs on Paint, not Resize, and fits the log box to the form with fixed margins: an 800x500
    ''' form gives a 745x278 box.
    ''' </summary>
    Private Sub Got_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Paint
        rrtxtDebugLog.Width = Width - 55
        rrtxtDebugLog.Height = Height - 222
    End Sub

    ''' <summary>
    ''' Each wheel notch scales the form by Delta/1000: with Delta 120 and Width 800, Width becomes
    ''' 800 + CInt(96) = 896.
    ''' </summary>
    Private Sub Zoom_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rrtxtDebugLog.MouseWheel

        If e.Delta = 0 Then Exit Sub

        Width = Width + CInt(Width * e.Delta / 1000)
        Height = Height + CInt(Height * e.Delta / 1000)

        ' Shrinking stops at 600x300 and growing stops at the primary screen's size, so the form
        ' can't collapse or run off screen.
        If e.Delta <= 0 Then
            If Height < 300 Then Height = 300
            If Width < 600 Then Width = 600
        Else
            If Height > Screen.PrimaryScreen.Bounds.Height Then Height = Screen.PrimaryScreen.Bounds.Height
            If Width > Screen.PrimaryScreen.Bounds.Width Then Width = Screen.PrimaryScreen.Bounds.Width
        End If
        ' Refits the log box at once instead of waiting for the next Paint.
        Call Got_Resize(sender, e)

        Call subDoEventsIfMainThread()
        Refresh()
    End Sub
    ''' <summary>
    ''' Has no Handles clause and only forwards to Zoom_MouseWheel.
    ''' </summary>
    Private Sub ComZoom_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Call Zoom_MouseWheel(sender, e)
    End Sub

#End Region


    ''' <summary>
    ''' Every command is echoed in green with a timestamp. Text containing "move" is run locally as
    ''' a move, and any other text goes straight to ftnSendCommand.
    ''' </summary>
    Private Sub butSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSend.Click
        Dim tbpMoveEndingPose As typeBotPose
        subWriteLogs(Color.Green, CStr(Now) & "****** Debug Window User Generated Command :   " & txtCommand.Text)
        If InStr(txtCommand.Text, "move") <> 0 Then
            ' Any move mentioning "degrees" counts as a turn; every other move counts as forward
            ' driving.
            If InStr(txtCommand.Text, "degrees") <> 0 Then
                strTypeOfMove = "Turn"
            Else
                strTypeOfMove = "Fwd"
            End If

            ' Keeps the pose from before the move so its uncertainties can be restored: a manual
            ' move changes position and heading but not the uncertainty.
            tbpMoveEndingPose = tbpBotPose
            tbpBotPose = ftnExecuteMove(tbpBotPose, txtCommand.Text)
            tbpBotPose.LocationUncertainty = tbpMoveEndingPose.LocationUncertainty
            tbpBotPose.OrientationUncertainty = tbpMoveEndingPose.OrientationUncertainty
        Else
            Call ftnSendCommand(txtCommand.Text)
        End If
    End Sub

#Region "Debug Log"

    ''' <summary>
    ''' Writes to the file only, never to the on-screen box. The block is six blank lines, a header
    ''' with the driving sequence number and time, the current pose, then the command. A turn shows
    ''' its angle through ftnConvertTo180; any other move shows the distance in strUnits.
    ''' </summary>
    Public Sub subWriteMoveStartLogFile(ByVal strTypeOfMove As String, ByVal sngDistance As Single)
        Dim strMessage As String

        If GotABotClass.InvokeRequired() Then
            Exit Sub

        End If
        strMessage = vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                        "===========  " & CStr(intDrivingSequenceNumber) & " - " & Now() & "  =================================================" & vbCrLf & vbCrLf &
                        "Bot Pose = " & CStr(tbpBotPose.Location.X) & " " & CStr(tbpBotPose.Location.Y) & "  +/- " & CStr(tbpBotPose.LocationUncertainty.X) & " " & CStr(tbpBotPose.LocationUncertainty.Y) &
                        "      at " & CStr(tbpBotPose.Orientation) & "  +/- " & CStr(tbpBotPose.OrientationUncertainty) & " degrees" & vbCrLf & vbCrLf
        If strTypeOfMove = "Turn" Then
            strMessage = strMessage & "Driving Command = " & "move " & CStr(ftnConvertTo180(sngDistance)) & " degrees" & vbCrLf & vbCrLf
        Else
            strMessage = strMessage & "Driving Command = " & "move " & CStr(sngDistance) & " " & strUnits & vbCrLf & vbCrLf
        End If

        Call subWriteStrToLogFile(strMessage)

        Call Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Appends to GotABot_Log.txt through a relative path, so the file lands in the process's
    ''' current working directory.
    ''' </summary>
    Public Sub subWriteStrToLogFile(ByVal strToWrite As String)
        On Error GoTo Error_Log
        If GotABotClass.InvokeRequired() Then
            Exit Sub
        End If
        strToWrite = strCouldntWrite & strToWrite
        strCouldntWrite = ""
        My.Computer.FileSystem.WriteAllText("GotABot_Log.txt", strToWrite & vbCrLf, True)
        Application.DoEvents()
        Exit Sub

' At this point strCouldntWrite was already cleared, so the buffer ends up holding the combined
' text, with the older text first.
Error_Log:
        strCouldntWrite = strToWrite & strCouldntWrite & vbCrLf
        Application.DoEvents()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Does nothing while the form is hidden, so messages logged then never appear in the box,
    ''' although subWriteLogs still sends them to the file.
    ''' </summary>
    Public Sub subDebugLog(ByVal colFont As Color, ByVal strtext As String)
        On Error Resume Next

        If GotABotClass.InvokeRequired() Then
            Exit Sub
        End If

        If Not Me.Visible Then
            Exit Sub
        End If

        ' Line breaks are removed, so the text stays as long as the rich box stores it.
        If InStr(strtext, vbCr) <> 0 Then
            strtext = strtext.Replace(vbCrLf, "")
        End If

        ' Start is the offset where the new text begins, so Find searches only the text just
        ' appended and selects it for coloring.
        Dim Start, Endd As Integer

        rrtxtDebugLog.AppendText(strtext)
        Endd = rrtxtDebugLog.TextLength
        Start = rrtxtDebugLog.TextLength - strtext.Length


        rrtxtDebugLog.Find(strtext, Start, Endd, RichTextBoxFinds.WholeWord)
        ' Colors only the selected text. The line break is appended after coloring, so each call
        ' produces exactly one line.
        rrtxtDebugLog.SelectionColor = colFont
        rrtxtDebugLog.BackColor = Color.White
        rrtxtDebugLog.AppendText(vbCrLf)
        ' Moves the caret to the end and scrolls there, so the newest line stays in view.
        rrtxtDebugLog.SelectionStart = rrtxtDebugLog.TextLength
        rrtxtDebugLog.ScrollToCaret()
        Refresh()
        Application.DoEvents()
        GC.Collect()


    End Sub

    ''' <summary>
    ''' Off the UI thread, Invoke runs this same method synchronously on GotABotClass's thread with
    ''' the same arguments, then the caller returns. On the UI thread, the text goes to the box
    ''' first and then to the file.
    ''' </summary>
    Public Sub subWriteLogs(ByVal colFont As Color, ByVal strtext As String)
        On Error Resume Next

        If GotABotClass.InvokeRequired() Then
            Dim d As New DelegateWriteLogs(AddressOf subWriteLogs)
            GotABotClass.Invoke(d, New Object() {colFont, strtext})
            Application.DoEvents()
            Exit Sub

        End If

        subDebugLog(colFont, strtext)
        subWriteStrToLogFile(strtext)
        GC.Collect()
        Application.DoEvents()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Writes a framed banner of eight lines, giving elapsed time since timeDrivingStarted and the
    ''' collision count, all in black.
    ''' </summary>
    Public Sub subWriteFinishedMessage()
        On Error Resume Next

        Call subWriteLogs(Color.Black, "  ===============================================================================================  ")
        Call subWriteLogs(Color.Black, "    ")
        Call subWriteLogs(Color.Black, "    ")
        Call subWriteLogs(Color.Black, CStr(Now) & "  : " & CStr(intDrivingSequenceNumber) & "    -----------------------------  Finished Driving.  ------------------------- ")
        Call subWriteLogs(Color.Black, "                          Elapsed Time = " & Now.Subtract(timeDrivingStarted).ToString & "    // Collisions = " & intCollisions)
        Call subWriteLogs(Color.Black, "    ")
        Call subWriteLogs(Color.Black, "    ")
        Call subWriteLogs(Color.Black, "  ===============================================================================================  ")

    End Sub

    ''' <summary>
    ''' Acts only while this spin box has focus, so a Value set from code while focus is elsewhere
    ''' is not written back into the pose. CShort rounds the decimal value: 12.5 becomes 12.
    ''' </summary>
    Private Sub updnPositionX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnLocationX.ValueChanged
        If GotABotClass.InvokeRequired() Then
            Exit Sub
        End If
        If updnLocationX.Focused Then
            tbpBotPose.Location.X = CShort(updnLocationX.Value)
            frmPose.updnLocationX.Value = updnLocationX.Value
            frmPose.Refresh()
            If Not boolDrivingToDestination Then
                GotABotClass.subRedraw(tbpBotPose)
            End If
            Me.Focus()

        End If
        If Me.Visible Then
            Refresh()
        End If

    End Sub

    Private Sub updnPositionY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnLocationY.ValueChanged
        If GotABotClass.InvokeRequired() Then
            Exit Sub
        End If
        If updnLocationY.Focused Then
            tbpBotPose.Location.Y = CShort(updnLocationY.Value)
            frmPose.updnLocationY.Value = updnLocationY.Value
            frmPose.Refresh()
            If Not boolDrivingToDestination Then

                GotABotClass.subRedraw(tbpBotPose)
            End If
            Me.Focus()

        End If
        If Me.Visible Then
            Refresh()
        End If

    End Sub

    Private Sub updnOrientation_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnOrientation.ValueChanged
        If GotABotClass.InvokeRequired() Then
            Exit Sub
        End If
        If updnOrientation.Focused Then
            tbpBotPose.Orientation = CShort(updnOrientation.Value)
            ' A hand-set heading also becomes the orientation expected after the next move.
            sngExpectedOrientationAfterMove = tbpBotPose.Orientation
            frmPose.updnOrientation.Value = updnOrientation.Value
            frmPose.Refresh()
            If Not boolDrivingToDestination Then

                GotABotClass.subRedraw(tbpBotPose)
            End If
            Me.Focus()

        End If
        If Me.Visible Then
            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Follows the same pattern as the location handlers, applied to the X uncertainty.
    ''' </summary>
    Private Sub updnUncertaintyX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnUncertaintyX.ValueChanged
        If GotABotClass.InvokeRequired() Then
            Exit Sub
        End If
        If updnUncertaintyX.Focused Then
            tbpBotPose.LocationUncertainty.X = CShort(updnUncertaintyX.Value)
            frmPose.updnUncertaintyX.Value = updnUncertaintyX.Value
            frmPose.Refresh()
            If Not boolDrivingToDestination Then
                GotABotClass.subRedraw(tbpBotPose)

            End If
            Me.Focus()

        End If
        If Me.Visible Then
            Refresh()
        End If

    End Sub

    Private Sub updnUncertaintyY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnUncertaintyY.ValueChanged
        If GotABotClass.InvokeRequired() Then
            Exit Sub

        End If
        If updnUncertaintyY.Focused Then
            tbpBotPose.LocationUncertainty.Y = CShort(updnUncertaintyY.Value)
            frmPose.updnUncertaintyY.Value = updnUncertaintyY.Value
            frmPose.Refresh()
            If Not boolDrivingToDestination Then

                GotABotClass.subRedraw(tbpBotPose)
            End If
            Me.Focus()

        End If
        If Me.Visible Then
            Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern again, for heading uncertainty. Unlike the orientation handler, it
    ''' leaves sngExpectedOrientationAfterMove unchanged.
    ''' </summary>
    Private Sub updnOrientationUncertainty_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnOrientationUncertainty.ValueChanged
        If GotABotClass.InvokeRequired() Then
            Exit Sub

        End If
        If updnOrientationUncertainty.Focused Then
            tbpBotPose.OrientationUncertainty = CShort(updnOrientationUncertainty.Value)
            frmPose.updnOrientationUncertainty.Value = updnOrientationUncertainty.Value
            frmPose.Refresh()
            If Not boolDrivingToDestination Then

                GotABotClass.subRedraw(tbpBotPose)
            End If
            Me.Focus()

        End If
        If Me.Visible Then
            Refresh()
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Draws the current pose once when the form loads.
    ''' </summary>
    Private Sub frmDebug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GotABotClass.subRedraw(tbpBotPose)
    End Sub

#Region "WritePose"

    ''' <summary>
    ''' Pose lines go out only when verbose logging is on.
    ''' </summary>
    Public Sub subWritePoseIfVerbose(ByVal strIdentify As String, ByVal tbpWritePose As typeBotPose)
        If boolVerboseLogFile Then
            WritePose(strIdentify, tbpWritePose)
        End If
    End Sub

    ''' <summary>
    ''' Unlike subWriteLogs, this returns without logging when called off the UI thread instead of
    ''' marshalling the call.
    ''' </summary>
    Public Sub WritePose(ByVal strIdentify As String, ByVal tbpWritePose As typeBotPose)
        On Error Resume Next

        If GotABotClass.InvokeRequired() Then
            Exit Sub

        End If
        subWriteLogs(Color.Green, " ****** " & strIdentify & " = " & CStr(tbpWritePose.Location.X) & ", " & CStr(tbpWritePose.Location.Y) & " +/- " & CStr(tbpWritePose.LocationUncertainty.X) & ", " & CStr(tbpWritePose.LocationUncertainty.Y) & " at " & CStr(tbpWritePose.Orientation) & " +/- " & CStr(tbpWritePose.OrientationUncertainty) & " degrees")

    End Sub

#End Region

End Class
