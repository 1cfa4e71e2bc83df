' Starts the robot's servers, clients, localizers and collision watcher on background threads, and
' relays their events to the form's UI thread. Events from the two API servers and the obstacle
' watcher arrive here on the thread that raised them. Each handler hands itself to
' GotABotClass.Invoke until it runs on the UI thread, then parses the command or stops the bot.
' Command handling sets per-server activity flags that subCheckForAPITimeout reads and clears, so
' a connected server that sends no command between two checks is reported as timed out.
Imports System.Windows.Forms
Imports System.Threading
Module modThreadControl

    Private WithEvents classNewER1Client As modIF_ER1_AClient.classER1Client


    ' ------ The API 1 Server -------------------------------------------------------
    Private WithEvents classNewAPI1Server As modIF_Api1_Server.classAPI1Server

    ''' <summary>
    ''' The event carries a flag, and only a True raise leads to handling, so a False raise is
    ''' ignored.
    ''' </summary>
    Public Sub evntAPI_evntAPICommandReceived(boolAPICommandReceived As Boolean) _
        Handles classNewAPI1Server.evntAPICommandReceived
        If boolAPICommandReceived Then
            APICommandReceived()
        End If
    End Sub

    Public Delegate Sub DelegateevntAPI()
    ''' <summary>
    ''' When called off the UI thread, this wraps itself in a delegate and Invoke blocks until the
    ''' UI thread reruns it. On that rerun the map control's InvokeRequired is False, so the Else
    ''' branch does the work. On Error Resume Next hides any failure, including one inside the
    ''' parsing.
    ''' </summary>
    Public Sub APICommandReceived()
        '--------------------------------------------------------------------
        On Error Resume Next
        '--------------------------------------------------------------------
        If GotABotClass.myMap.InvokeRequired And Not boolShutDown Then
            Dim del As New DelegateevntAPI(AddressOf APICommandReceived)
            GotABotClass.Invoke(del)
        Else
            ' During shutdown the first test fails even off the UI thread, so control lands here.
            ' This second test then keeps the command from being parsed on the wrong thread.
            If Not boolShutDown Then
                ' Marks interface 1 as active so the next subCheckForAPITimeout reports no timeout
                ' for it.
                boolAPIActivity1 = True
                API1ParseAndRespond()
            End If
        End If
    End Sub
    ' ------ The API 2 Server -------------------------------------------------------
    Private WithEvents classNewAPI2Server As modIF_Api2_Server.classAPI2Server

    Public Sub evntAPI_evntAPI2CommandReceived(boolAPICommandReceived As Boolean) _
        Handles classNewAPI2Server.evntAPICommandReceived
        If boolAPICommandReceived Then
            API2CommandReceived()
        End If
    End Sub

    Public Delegate Sub DelegateevntAPI2()
    ''' <summary>
    ''' Same marshalling as APICommandReceived, but it tests InvokeRequired on the form itself
    ''' rather than on its map control.
    ''' </summary>
    Public Sub API2CommandReceived()
        '--------------------------------------------------------------------
        On Error Resume Next
        '--------------------------------------------------------------------
        If GotABotClass.InvokeRequired And Not boolShutDown Then
            Dim del As New DelegateevntAPI2(AddressOf API2CommandReceived)
            GotABotClass.Invoke(del)
        Else
            If Not boolShutDown Then
                ' Marks interface 2 as active for the next timeout check.
                boolAPIActivity2 = True
                API2ParseAndRespond()
            End If
        End If
    End Sub

    Private WithEvents classNewLocalRccClient As modLocalRccClient.classLRCCClient

    Private WithEvents classNewGotAGlyphClient As modIF_GotAGlyph_AClient.classGotAGlyphClient

    ' ----- GotAKinect -------------------------------------------------------------
    Private GotAKinectMainThread As Thread
    Private WithEvents classNewGotAKinectClient As modIF_GotAKinect_AClient.classGotAKinectClient
    Public Delegate Sub DelegateevntGotAKinectClient()

    Private WithEvents classNewRoboRealmClient As modIF_RoboRealm_AClient.classRoboRealmClient

    ' ----- LocalizeMovingVisual ---------------------------------------------------
    Private LocalizeMovingVisualMainThread As Thread
    Private WithEvents classNewLocalizeMovingVisual _
            As modLocalizeMovingVisual.classLocalizeMovingVisual
    Public Delegate Sub DelegateevntLocalizeMoving()

    ' ----- LocalizeMoving2Dscan ---------------------------------------------------
    Private LocalizeMoving2DscanMainThread As Thread
    Private WithEvents classNewLocalizeMoving2Dscan _
                        As modLocalizeMoving2Dscan.classLocalizeMoving2Dscan
    Public Delegate Sub DelegateevntLocalizeMoving2Dscan()

    ' ------------------------------------------------------------------------------

    Private WithEvents classNewObstacleMoving As modPreventCollisions.classObstacleMoving

    Public Sub subCollisionPredictedTop() _
    Handles classNewObstacleMoving.evntCollisionPredicted
        subCollisionPredicted()
    End Sub

    Public Delegate Sub DelegateevntCollisionPredicted()
    ''' <summary>
    ''' Exit Sub after Invoke is needed because the UI-thread rerun has already stopped the bot, and
    ''' falling through would stop it a second time.
    ''' </summary>
    Public Sub subCollisionPredicted()
        '----------------------------------------------------------------------------
        On Error Resume Next
        If GotABotClass.InvokeRequired Then
            Dim del As New DelegateevntCollisionPredicted(AddressOf subCollisionPredicted)
            GotABotClass.Invoke(del)
            Exit Sub
        End If

        ' A prediction while the bot is standing still does nothing.
        If boolBotIsMoving Then
            ' The flag is True only for the duration of ftnBotStop, so code reached during the
            ' stop can tell that a predicted collision caused it. On Error Resume Next lets the
            ' reset still run if the stop fails.
            boolCollisionPredicted = True
            ' The stop receives the dead-reckoning pose computed from tbpBotPose.
            ftnBotStop(modLocalizeDeadReckoning.ftnLocalizeUsingDeadReckoning(tbpBotPose, 0))
            boolCollisionPredicted = False
        End If

    End Sub

    Private WithEvents classNewAddImageToQueue As modImageRecognition.classAddImageToQueue

    ''' <summary>
    ''' Both flags start True, so the first check after startup cannot report a timeout before any
    ''' command could arrive.
    ''' </summary>
    Private boolAPIActivity1 As Boolean = True
    Private boolAPIActivity2 As Boolean = True

    ''' <summary>
    ''' Creates each client, server and while-moving localizer and runs its loop on a background
    ''' thread. Form1_Load calls this once, right after the settings are loaded.
    ''' </summary>
    Public Sub Start_Threads()
        classNewAPI1Server = New modIF_Api1_Server.classAPI1Server
        ' subMain is referenced through the class rather than the instance just created, while
        ' that instance is the one whose events are handled here.
        ftnStartThread(AddressOf modIF_Api1_Server.classAPI1Server.subMain)
        classNewAPI2Server = New modIF_Api2_Server.classAPI2Server
        ftnStartThread(AddressOf modIF_Api2_Server.classAPI2Server.subMain)
        classNewER1Client = New modIF_ER1_AClient.classER1Client
        ftnStartThread(AddressOf classNewER1Client.subMain)
        classNewLocalRccClient = New modLocalRccClient.classLRCCClient
        ftnStartThread(AddressOf classNewLocalRccClient.subMain)
        classNewGotAGlyphClient = New modIF_GotAGlyph_AClient.classGotAGlyphClient
        ftnStartThread(AddressOf classNewGotAGlyphClient.subMain)
        classNewGotAKinectClient = New modIF_GotAKinect_AClient.classGotAKinectClient
        ' Only the Kinect thread and the two localizer threads are kept in fields; the other
        ' returned Thread objects are discarded.
        GotAKinectMainThread = ftnStartThread(AddressOf classNewGotAKinectClient.MainGotAKinect)
        classNewRoboRealmClient = New modIF_RoboRealm_AClient.classRoboRealmClient
        ftnStartThread(AddressOf classNewRoboRealmClient.MainRoboRealm)
        classNewLocalizeMovingVisual = New modLocalizeMovingVisual.classLocalizeMovingVisual
        LocalizeMovingVisualMainThread = ftnStartThread(AddressOf classNewLocalizeMovingVisual.subLocalizeWhileMovingVisual_Top)
        classNewLocalizeMoving2Dscan = New modLocalizeMoving2Dscan.classLocalizeMoving2Dscan
        LocalizeMoving2DscanMainThread = ftnStartThread(AddressOf classNewLocalizeMoving2Dscan.subLocalizeWhileMoving2Dscan_Top)
        classNewObstacleMoving = New modPreventCollisions.classObstacleMoving
        ftnStartThread(AddressOf classNewObstacleMoving.subPreventCollisions)
        classNewAddImageToQueue = New modImageRecognition.classAddImageToQueue
        ftnStartThread(AddressOf classNewAddImageToQueue.subGetMoreRecognizedImages)
    End Sub

    ''' <summary>
    ''' Background threads do not keep the process alive once the form closes. The started thread is
    ''' returned so callers may keep it.
    ''' </summary>
    Private Function ftnStartThread(ByVal tsLoop As ThreadStart) As Thread
        ftnStartThread = New Thread(tsLoop)
        ftnStartThread.IsBackground = True
        ftnStartThread.Start()
    End Function

    ''' <summary>
    ''' Pumping messages first, when on the main thread, lets queued Invoke calls from the API
    ''' handlers run and set their activity flags before they are tested.
    ''' </summary>
    Public Sub subCheckForAPITimeout()
        subDoEventsIfMainThread()

        ' A timeout needs both a connected server and no command since the previous check. A
        ' disconnected server is never reported.
        If modIF_Api1_Server.classAPI1Server.Connected And boolAPIActivity1 = False Then
            intCompassUncertainty = 6666
            modIF_Api1_Server.subAPITimeout()
            GotABot.frmDebug.subWriteLogs(Color.DarkGray, " $$$$$$$$######################################## API 1 TIMEOUT = ")
            GotABotClass.subUpdateAllText(tbpBotPose)
            subDoEventsIfMainThread()
        End If
        ' Cleared right after its own check: a command that the pumping below runs for interface 1
        ' then counts for the next check.
        boolAPIActivity1 = False

        ' Interface 2 is tested independently, so one call can report timeouts for both servers,
        ' each writing its own value into intCompassUncertainty.
        If modIF_Api2_Server.classAPI2Server.Connected And boolAPIActivity2 = False Then
            intCompassUncertainty = 7777
            modIF_Api2_Server.subAPITimeout()
            GotABot.frmDebug.subWriteLogs(Color.DarkGray, " $$$$$$$$######################################## API 2 TIMEOUT = ")
            GotABotClass.subUpdateAllText(tbpBotPose)
            subDoEventsIfMainThread()
        End If

        ' Cleared after its check, so the next check reports a timeout only if no command arrived
        ' in between.
        boolAPIActivity2 = False

    End Sub

End Module
