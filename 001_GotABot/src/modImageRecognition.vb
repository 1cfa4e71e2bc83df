Module modImageRecognition
    ''' <summary>
    ''' Holds "object ..." text lines; 24 is only the initial capacity, and the queue grows as
    ''' needed. The polling thread enqueues while the main thread dequeues and clears, so each
    ''' call is locked.
    ''' </summary>
    Public RecognizedImagesQueue As Queue = Queue.Synchronized(New Queue(24))

    Public Sub subStartImageRecognition()
        'get ready for image recognition
        'instruct roboRealm or roboRealCC to start searching for images
        If ftnVisualRecognizerEnabled() Then
            ftnSendToRecognizer("clear")
            RecognizedImagesQueue.Clear()
            If RecognizedImagesQueue.Count <> 0 Then RecognizedImagesQueue.Dequeue()
            ftnSendToRecognizer("events")
            ' The empty entry holds no "object" text, so ftnGetNextObject passes over it.
            RecognizedImagesQueue.Enqueue("")
            classAddImageToQueue.boolGetMoreRecognizedImages = True
        End If
    End Sub

    Public Sub subEndImageRecognition()
        'ending image recognition
        'turn off Emgu and roboRealm recognition
        If ftnVisualRecognizerEnabled() Then
            ' The producer flag is cleared before the queue is cleared.
            classAddImageToQueue.boolGetMoreRecognizedImages = False
            If boolEnableLocalRCC Then ftnLRCC_Communicate("clear", "OK", 1000)
            If boolEnableBotRCC Then ftnER1_Communicate("clear", "OK", 1000)

            classAddImageToQueue.boolGetMoreRecognizedImages = False
            If boolVerboseLogFile Then frmDebug.subWriteLogs(Drawing.Color.Purple, "////// End Image Recognition //////")
            RecognizedImagesQueue.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Dequeues until it finds an entry containing "object", discarding the entries before it. It
    ''' returns "" when the queue runs out or on stop or shutdown.
    ''' </summary>
    Public Function ftnGetNextObject() As String
        On Error Resume Next
        'get next object if available
        ftnGetNextObject = ""
        Do While RecognizedImagesQueue.Count > 0 And Not InStr(ftnGetNextObject, "object") <> 0 And Not boolStop And Not boolShutDown
            ftnGetNextObject = Convert.ToString(RecognizedImagesQueue.Dequeue())
        Loop
        If InStr(ftnGetNextObject, "object") = 0 Then ftnGetNextObject = ""
    End Function

    Public Function ftnSendToRecognizer(ByVal strTextToSend As String) As String
        'send command to recognizer
        'formally objectrecognition()
        ftnSendToRecognizer = ""
        If boolEnableLocalRCC Then
            ftnSendToRecognizer = ftnLRCC_Communicate(strTextToSend, "OK", 1000)
        End If
        If boolEnableBotRCC Then
            ' When both recognizers are enabled, their replies are concatenated.
            ftnSendToRecognizer = ftnSendToRecognizer & ftnER1_Communicate(strTextToSend, "OK", 1000)
        End If

    End Function

    Public Class classAddImageToQueue
        'add more images to queue if available
        Public Shared boolGetMoreRecognizedImages As Boolean = False

        ''' <summary>
        ''' Polls every 200 ms until shutdown. Fiducials are read before the other recognizers.
        ''' </summary>
        Public Sub subGetMoreRecognizedImages()
            On Error Resume Next
            'enqueue more recognized images if available

            While Not boolShutDown
                If boolGetMoreRecognizedImages Then
                    'get images from RoboRealm
                    If boolEnableLocalRR Then subGetMoreFiducialRecognitions()

                    'get images from recognizer (robo or Emgu)
                    If ftnVisualRecognizerEnabled() Then
                        subGetMoreRecognitions()
                    End If
                End If
                System.Threading.Thread.Sleep(200)
            End While
        End Sub

        Public Sub subGetMoreRecognitions()
            On Error Resume Next
            Dim i As Integer = 0
            Dim k As Integer = 0

            Dim strRecognizerText As String = ""
            ' The appended " EndOfText" leaves a last, non-empty segment after the split. LF is
            ' removed and the text is split on CR, so CRLF and CR line ends are both handled.
            strRecognizerText = ftnGetTextFromRecognizer() & " EndOfText"
            strRecognizerText = strRecognizerText.Replace(vbLf, "")
            Dim strAll() As String = strRecognizerText.Split(Chr(13))
            While i <= UBound(strAll) And Not boolShutDown
                If InStr(strAll(i), "object") <> 0 Then
                    Dim intLoc As Integer = strAll(i).IndexOf("object")
                    ' Text before "object" on the line is dropped.
                    strAll(i) = strAll(i).Substring(intLoc, strAll(i).Length - intLoc)
                    'has object definition
                    Dim strFields() As String = strAll(i).Split(" ")
                    ' A line needs at least 7 space-separated fields; for example, object "cup" 70
                    ' 100 320 200 15 has exactly 7. A quoted name containing spaces adds fields.
                    If UBound(strFields) >= 6 Then
                        RecognizedImagesQueue.Enqueue(strAll(i))
                        k = k + 1

                    End If
                End If
                i = i + 1
            End While
        End Sub

        Public Sub subGetMoreFiducialRecognitions()
            On Error Resume Next
            Dim i As Integer
            Dim strObjectFound As String
            ' Indexes 0 to 64 exist, but the loop stops at 64, so at most 64 fiducials are
            ' enqueued. Reading stops at the first empty Name.
            Dim arrFiducials(64) As typeImageRecognized
            strObjectFound = ""
            i = 0
            arrFiducials(0).Name = ""
            GetFiducials(arrFiducials) 'get the fiducials from robo realm

            Do Until arrFiducials(i).Name = "" Or i >= 64 Or boolShutDown 'strip the info into an enqueue format
                ' Name "F1", intPixelX 160, Range 36 and sngYRotation 12 give object "F1" 70 100
                ' 160 200 36 Rotation 12. These lines skip the 7-field check, but they always have
                ' more than 7 fields.
                strObjectFound = "object """ & arrFiducials(i).Name & """ 70 100 " & _
                    CStr(arrFiducials(i).intPixelX) & " " & "200 " & arrFiducials(i).Range & _
                     " Rotation " & arrFiducials(i).sngYRotation & vbCrLf
                RecognizedImagesQueue.Enqueue(strObjectFound)
                i = i + 1
            Loop 'clean out all the fiducials from RoboRealm
        End Sub

        ''' <summary>
        ''' Concatenates the replies of every enabled source. The bot recognizer is skipped while
        ''' the bot is moving.
        ''' </summary>
        Private Function ftnGetTextFromRecognizer() As String
            ftnGetTextFromRecognizer = ""
            'get text from gotA glyph
            If boolEnableGotAGlyph Then
                ftnGetTextFromRecognizer = ftnGotAGlyph_Communicate("glyph", ">", 1000)
            End If
            'get text from LocalRCC
            If boolEnableLocalRCC Then
                ftnGetTextFromRecognizer = ftnGetTextFromRecognizer & ftnGetTextLRCC(1000)
            End If
            'get text from BotRCC
            If boolEnableBotRCC And Not boolBotIsMoving Then
                ftnGetTextFromRecognizer = ftnGetTextFromRecognizer & ftnGetER1Response(1000)
            End If
            If boolEnableAVM Then
                ftnGetTextFromRecognizer = ftnGetTextFromRecognizer & ftnGetAVMResponse()
            End If

        End Function

    End Class
End Module
