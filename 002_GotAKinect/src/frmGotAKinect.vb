' Drives a Kinect monitoring form. On load it arms a watchdog timer, initializes the sensor and
' speech recognition, picks which stream panel to show, starts a background thread for the API
' server, and fixes the depth chart's Y axis. Two timers then poll: timerUpdate refreshes the API
' status label and retries sensor initialization, while timerWatchDog also retries initialization
' and calls subAPITimeout when a connected client has been silent. boolShutDown is shared state;
' once the form closes it stops subWait and subDoEvents from pumping messages.
Imports Microsoft.Kinect
Imports System.Threading
Imports System.Threading.Thread
Imports System
Imports System.IO

Public Class frmGotAKinect
    Private Sub GotAKinect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        'Blank watch dog timer..
        timerWatchDog.Interval = 5000
        ' The watchdog clears boolAPIActivity1 on every tick, so a client must show activity
        ' within each 5000 ms interval; a client that goes quiet right after a tick can stay
        ' silent for up to about ten seconds before the timeout fires.
        timerWatchDog.Enabled = True

        'Set Color to Red until connection is esatblised..
        ToolStripStatusLabel2.ForeColor = Color.Red

        'Initialize Kinect..
        ftnKinectInitialized()

        'Start Speech Recognition..
        subStartSpeechRecognition()

        'Show Kinect Stream
        chkShowData_CheckedChanged(sender, e)

        'Turn On All Threadss..
        Start_Threads()

        ' A fixed 0 to 4500 range on the Y axis keeps the chart scale from jumping between frames.
        ScanData2D.ChartAreas(0).AxisY.IntervalAutoMode() = DataVisualization.Charting.IntervalAutoMode.FixedCount
        ScanData2D.ImeMode = ImeMode.NoControl
        ScanData2D.ChartAreas(0).AxisY.Minimum = 0
        ScanData2D.ChartAreas(0).AxisY.Maximum = 4500
    End Sub
    Private Sub timerUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdate.Tick
        On Error Resume Next
        ' The timer is stopped while the tick runs because Application.DoEvents below could
        ' otherwise let another Tick start before this one finishes.
        timerUpdate.Enabled = False
        '---------------------------------------------------------------------------------------------------------------------
        If classAPIServer.Connected = True Then
            ToolStripStatusLabel2.ForeColor = Color.Black
            ToolStripStatusLabel2.Text = "API: Connected."

        Else
            ToolStripStatusLabel2.ForeColor = Color.Red
            ToolStripStatusLabel2.Text = "API: Not Connected."
        End If

        'Initialize Kinect..
        ftnKinectInitialized()

        'Needs for the time-being..
        Application.DoEvents()
        '---------------------------------------------------------------------------------------------------------------
        timerUpdate.Enabled = True
    End Sub
    Private Sub me_exit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        'Call this left first, since it blocked the closing of the UI..
        On Error Resume Next
        ' The flag is set before standby so that subWait and subDoEvents stop pumping messages
        ' while the form closes.
        boolShutDown = True
        subKinectStandby(True)
        ' This pumps messages for up to 1.5 s while the sensor goes to standby, and returns at
        ' once because boolShutDown is already True.
        subWait(1500)
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' The sensor refuses a tilt beyond its range, too frequent tilts, or any tilt without a
        ' sensor; such a key press is skipped.
        On Error Resume Next
        If e.KeyCode = Keys.Down Then

        End If
        If e.KeyCode = Keys.Up Then
            ' Each Up press asks for 5 more degrees of tilt; the other arrow keys do nothing.
            sensor.ElevationAngle += 5
        End If
        If e.KeyCode = Keys.Right Then

        End If
        If e.KeyCode = Keys.Left Then

        End If
    End Sub

    ''' <summary>
    ''' Sleeps in 15 ms steps and pumps messages between them, so 1500 ms takes roughly 100 passes.
    ''' It exits early as soon as boolShutDown is True.
    ''' </summary>
    Public Sub subWait(ByVal intMillseconds As Integer)
        'This code removes the lockup on loading..
        Dim dateEnd As Date = Now.AddMilliseconds(intMillseconds)
        Do
            Threading.Thread.Sleep(15)
            subDoEvents()
        Loop Until (Now() > dateEnd) Or (boolShutDown = True)
    End Sub

    Public Sub subDoEvents()
        'This code removes the lockup on loading..
        On Error Resume Next
        ' Application.DoEvents must run on the UI thread, so a call from a worker thread
        ' re-invokes this method there. Invoke blocks the caller until that finishes.
        If Me.InvokeRequired And boolShutDown = False Then
            Dim dlgt As New DelegateDoEvents(AddressOf subDoEvents)
            Me.Invoke(dlgt)
        Else
            If boolShutDown = False Then
                Application.DoEvents()
            End If
        End If
    End Sub
    Delegate Sub DelegateDoEvents()

    Dim WithEvents classNewAPIServer As classAPIServer
    Sub Start_Threads()
        ' The thread runs the shared classAPIServer.subMain. IsBackground lets the process exit
        ' without waiting for that loop.
        classNewAPIServer = New classAPIServer
        '--------------------------------------------------------
        Dim tAPIServer As New Thread(AddressOf classAPIServer.subMain)
        tAPIServer.IsBackground = True
        tAPIServer.Start()
    End Sub

    Private Sub timerWatchDog_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerWatchDog.Tick
        On Error Resume Next
        'Initialize Kinect..
        ftnKinectInitialized()

        'API Server Not Connected.
        'Disconnect All Motors.
        If classAPIServer.Connected = True And boolAPIActivity1 = False Then
            'API Server Timed Out
            subAPITimeout()
            'Needs for the time-being..
            Application.DoEvents()
        End If
        ' Clearing the flag means the next tick only sees activity from this interval.
        boolAPIActivity1 = False

    End Sub

    Private Sub chkShowData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowData.CheckedChanged
        If chkShowData.Checked = True Then

            ' "Depth" shows the chart and axis bars. Any other stream value shows the color image
            ' and the sound-direction bar instead.
            If strKinectStream = "Depth" Then
                ScanData2D.Visible = True
                ScanData2D.BringToFront()
                proX.Visible = True
                proY.Visible = True
                proZ.Visible = True
                Label1.Visible = True
                Label2.Visible = True
                Label3.Visible = True
                Label4.Visible = True
                picKinectColorStream.Visible = False
                picKinectColorStream.SendToBack()
                proSndDirection.Visible = False
                Label5.Visible = False
            Else
                ScanData2D.Visible = False
                ScanData2D.SendToBack()
                proX.Visible = False
                proY.Visible = False
                proZ.Visible = False
                Label1.Visible = False
                Label2.Visible = False
                Label3.Visible = False
                Label4.Visible = False
                picKinectColorStream.Visible = True
                picKinectColorStream.BringToFront()
                proSndDirection.Visible = True
                proSndDirection.BringToFront()
                Label5.Visible = True
                Label5.BringToFront()
            End If
        Else
            ' When the box is unchecked, every stream control is hidden regardless of
            ' strKinectStream.
            ScanData2D.Visible = False
            proX.Visible = False
            proY.Visible = False
            proZ.Visible = False
            proSndDirection.Visible = False
            Label1.Visible = False
            Label2.Visible = False
            Label3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            picKinectColorStream.Visible = False
        End If
    End Sub

    Private Sub chkVoiceRecognition_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVoiceRecognition.CheckedChanged
        ' Each toggle of the checkbox hands control to subSpeechEnableChange.
        subSpeechEnableChange()
    End Sub
End Class
