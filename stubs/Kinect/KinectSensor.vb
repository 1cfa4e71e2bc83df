' Stand-in for Microsoft.Kinect (Kinect for Windows SDK): one connected sensor whose depth, colour and
' accelerometer readings come from files in the working directory (KinectDepth.txt, KinectColor.png/.jpg/.bmp,
' KinectAccelerometer.txt). While started it delivers a frame of each enabled stream every 200 ms, raised on the
' thread that first asked for KinectSensor.KinectSensors (the UI thread of a WinForms program).
' As with the real sensor, an opened colour frame holds one of the stream's two frame buffers until it is
' disposed: while both are held no colour frame is delivered.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace Microsoft.Kinect

    Public Enum KinectStatus
        Undefined = 0
        Disconnected = 1
        Connected = 2
    End Enum

    Public Enum DepthImageFormat
        Undefined = 0
        Resolution640x480Fps30 = 1
    End Enum

    Public Enum ColorImageFormat
        Undefined = 0
        RgbResolution640x480Fps30 = 1
    End Enum

    Public Enum DepthRange
        [Default] = 0
        Near = 1
    End Enum

    ''' <summary>An accelerometer reading in g.</summary>
    Public Structure Vector4
        Public Property X As Single
        Public Property Y As Single
        Public Property Z As Single
        Public Property W As Single
    End Structure

    Public Structure DepthImagePixel
        ''' <summary>Distance in millimetres (0 = unknown).</summary>
        Public Property Depth As Short
    End Structure

    Public Class KinectSensorCollection
        Inherits ReadOnlyCollection(Of KinectSensor)
        Friend Sub New(sensors As IList(Of KinectSensor))
            MyBase.New(sensors)
        End Sub
    End Class

    Public Class DepthImageStream
        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return Format <> DepthImageFormat.Undefined
            End Get
        End Property
        Public Property Format As DepthImageFormat = DepthImageFormat.Undefined
        ''' <summary>
        ''' Range is only stored here, and depths come from the file unchanged; with the SDK, Near
        ''' range changes which distances the sensor reports.
        ''' </summary>
        Public Property Range As DepthRange = DepthRange.Default
        Public Sub Enable(format As DepthImageFormat)
            Me.Format = format
        End Sub
        Public Sub Disable()
            Format = DepthImageFormat.Undefined
        End Sub
    End Class

    Public Class ColorImageStream
        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return Format <> ColorImageFormat.Undefined
            End Get
        End Property
        Public Property Format As ColorImageFormat = ColorImageFormat.Undefined
        Public Sub Enable(format As ColorImageFormat)
            Me.Format = format
        End Sub
        Public Sub Disable()
            Format = ColorImageFormat.Undefined
        End Sub
    End Class

    Public Class BeamAngleChangedEventArgs
        Inherits EventArgs
        Public Property Angle As Double
    End Class

    Public Class SoundSourceAngleChangedEventArgs
        Inherits EventArgs
        Public Property Angle As Double
        Public Property ConfidenceLevel As Double
    End Class

    ''' <summary>No microphone array here: Start hands back an empty audio stream and no angle events are raised.</summary>
    Public Class KinectAudioSource
        Public Event BeamAngleChanged As EventHandler(Of BeamAngleChangedEventArgs)
        Public Event SoundSourceAngleChanged As EventHandler(Of SoundSourceAngleChangedEventArgs)
        Private _stream As Stream
        Public Function Start() As Stream
            _stream = New MemoryStream()
            Return _stream
        End Function
        Public Sub [Stop]()
            If _stream IsNot Nothing Then _stream.Dispose()
            _stream = Nothing
        End Sub
    End Class

    Public Class DepthImageFrame
        Implements IDisposable
        Private ReadOnly _depths As Short()
        Friend Sub New(depths As Short())
            _depths = depths
        End Sub
        Public ReadOnly Property Width As Integer = KinectSensor.FrameWidth
        Public ReadOnly Property Height As Integer = KinectSensor.FrameHeight
        Public ReadOnly Property PixelDataLength As Integer
            Get
                Return _depths.Length
            End Get
        End Property
        Public Sub CopyDepthImagePixelDataTo(pixelData As DepthImagePixel())
            For i As Integer = 0 To Math.Min(pixelData.Length, _depths.Length) - 1
                pixelData(i).Depth = _depths(i)
            Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ColorImageFrame
        Implements IDisposable
        Private ReadOnly _bytes As Byte()
        Private ReadOnly _sensor As KinectSensor
        Private _disposed As Integer
        Friend Sub New(bytes As Byte(), sensor As KinectSensor)
            _bytes = bytes
            _sensor = sensor
            Interlocked.Increment(sensor.HeldColorFrames)
        End Sub
        Public ReadOnly Property Width As Integer = KinectSensor.FrameWidth
        Public ReadOnly Property Height As Integer = KinectSensor.FrameHeight
        Public ReadOnly Property BytesPerPixel As Integer = 4
        Public ReadOnly Property PixelDataLength As Integer
            Get
                Return _bytes.Length
            End Get
        End Property
        ''' <summary>Bytes B,G,R,X per pixel, row after row.</summary>
        Public Sub CopyPixelDataTo(pixelData As Byte())
            Array.Copy(_bytes, pixelData, Math.Min(pixelData.Length, _bytes.Length))
        End Sub
        ''' <summary>Gives the frame buffer back to the sensor (once, however often it is called).</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Interlocked.Exchange(_disposed, 1) = 0 Then Interlocked.Decrement(_sensor.HeldColorFrames)
        End Sub
    End Class

    Public Class DepthImageFrameReadyEventArgs
        Inherits EventArgs
        Private ReadOnly _depths As Short()
        Friend Sub New(depths As Short())
            _depths = depths
        End Sub
        ''' <summary>
        ''' This always gives a frame and never Nothing; the SDK's open call gives Nothing once the
        ''' frame is no longer available.
        ''' </summary>
        Public Function OpenDepthImageFrame() As DepthImageFrame
            Return New DepthImageFrame(_depths)
        End Function
    End Class

    Public Class ColorImageFrameReadyEventArgs
        Inherits EventArgs
        Private ReadOnly _bytes As Byte()
        Private ReadOnly _sensor As KinectSensor
        Friend Sub New(bytes As Byte(), sensor As KinectSensor)
            _bytes = bytes
            _sensor = sensor
        End Sub
        ''' <summary>A new frame holding a frame buffer until it is disposed.</summary>
        Public Function OpenColorImageFrame() As ColorImageFrame
            ' Unlike the SDK, this never gives Nothing, and each call opens one more frame that
            ' holds a buffer.
            Return New ColorImageFrame(_bytes, _sensor)
        End Function
    End Class

    Public Class KinectSensor
        Friend Const FrameWidth As Integer = 640
        Friend Const FrameHeight As Integer = 480
        ''' <summary>
        ''' Frames are delivered every 200 ms, about 5 per second, although the formats are named
        ''' for the 30 per second the SDK delivers.
        ''' </summary>
        Private Const FrameIntervalMs As Integer = 200
        Private Const FrameBuffers As Integer = 2
        Public Const MinElevationAngle As Integer = -27
        Public Const MaxElevationAngle As Integer = 27

        Public Const DepthFile As String = "KinectDepth.txt"
        Public Const AccelerometerFile As String = "KinectAccelerometer.txt"
        Private Shared ReadOnly ColorFiles As String() = {"KinectColor.png", "KinectColor.jpg", "KinectColor.bmp"}

        Private Shared _sensors As KinectSensorCollection
        Private Shared ReadOnly _sharedLock As New Object()

        ''' <summary>The one stand-in sensor, always connected. The first call fixes the thread frames are raised on.</summary>
        Public Shared ReadOnly Property KinectSensors As KinectSensorCollection
            Get
                SyncLock _sharedLock
                    If _sensors Is Nothing Then
                        _sensors = New KinectSensorCollection(New List(Of KinectSensor) From {New KinectSensor()})
                    End If
                    Return _sensors
                End SyncLock
            End Get
        End Property

        Public Event DepthFrameReady As EventHandler(Of DepthImageFrameReadyEventArgs)
        Public Event ColorFrameReady As EventHandler(Of ColorImageFrameReadyEventArgs)

        Public ReadOnly Property Status As KinectStatus = KinectStatus.Connected
        ''' <summary>
        ''' This id is fixed, while the SDK reports an id of the actual device.
        ''' </summary>
        Public ReadOnly Property UniqueKinectId As String = "StandInKinect0"
        Public ReadOnly Property DepthStream As New DepthImageStream()
        Public ReadOnly Property ColorStream As New ColorImageStream()
        Public ReadOnly Property AudioSource As New KinectAudioSource()

        Private ReadOnly _context As SynchronizationContext
        Private ReadOnly _lock As New Object()
        Private _timer As Timer
        Private _running As Boolean
        Private _postPending As Integer
        Private _elevation As Integer
        ' colour frames opened and not yet disposed
        Friend HeldColorFrames As Integer

        ' file caches: the parsed contents and the last write time they were read at
        Private _depthTime As DateTime = DateTime.MinValue
        Private _depths As Short() = New Short(FrameWidth * FrameHeight - 1) {}
        Private _colorPath As String = Nothing
        Private _colorTime As DateTime = DateTime.MinValue
        Private _colorBytes As Byte() = GreyFrame()
        Private _accelTime As DateTime = DateTime.MinValue
        Private _accel As New Vector4 With {.X = 0, .Y = -1, .Z = 0, .W = 0}

        Private Sub New()
            _context = SynchronizationContext.Current
        End Sub

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return _running
            End Get
        End Property

        ''' <summary>Tilt in degrees, kept within -27..27.</summary>
        Public Property ElevationAngle As Integer
            Get
                Return _elevation
            End Get
            Set(value As Integer)
                ' Values outside the range are clamped silently and nothing moves; the SDK's
                ' setter throws ArgumentOutOfRangeException for them.
                _elevation = Math.Max(MinElevationAngle, Math.Min(MaxElevationAngle, value))
            End Set
        End Property

        Public Sub Start()
            SyncLock _lock
                If _running Then Return
                _running = True
                _timer = New Timer(AddressOf OnTimer, Nothing, FrameIntervalMs, FrameIntervalMs)
            End SyncLock
        End Sub

        Public Sub [Stop]()
            SyncLock _lock
                _running = False
                If _timer IsNot Nothing Then _timer.Dispose()
                _timer = Nothing
            End SyncLock
        End Sub

        ''' <summary>The reading of KinectAccelerometer.txt ("X Y Z" in g); 0 -1 0 without the file.</summary>
        Public Function AccelerometerGetCurrentReading() As Vector4
            SyncLock _lock
                Dim t As DateTime = WriteTime(AccelerometerFile)
                If t <> _accelTime Then
                    If t = DateTime.MinValue Then
                        _accel = New Vector4 With {.X = 0, .Y = -1, .Z = 0}
                        _accelTime = t
                    Else
                        Try
                            Dim parts As String() = File.ReadAllText(AccelerometerFile).Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, ","c}, StringSplitOptions.RemoveEmptyEntries)
                            Dim v(2) As Single
                            For i As Integer = 0 To Math.Min(3, parts.Length) - 1
                                Single.TryParse(parts(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v(i))
                            Next
                            _accel = New Vector4 With {.X = v(0), .Y = v(1), .Z = v(2)}
                            _accelTime = t
                        Catch ex As IOException
                            ' being written: keep the last reading, try again next call
                        End Try
                    End If
                End If
                Return _accel
            End SyncLock
        End Function

        Private Sub OnTimer(state As Object)
            If Not _running Then Return
            ' one delivery at a time: skip this tick while the last frame still waits for the UI thread
            If Interlocked.CompareExchange(_postPending, 1, 0) <> 0 Then Return
            Dim depths As Short() = Nothing
            Dim colour As Byte() = Nothing
            Try
                SyncLock _lock
                    If DepthStream.IsEnabled Then depths = ReadDepths()
                    If ColorStream.IsEnabled Then colour = ReadColour()
                End SyncLock
            Catch
            End Try
            If depths Is Nothing And colour Is Nothing Then
                _postPending = 0
                Return
            End If
            If _context Is Nothing Then
                Deliver(depths, colour)
            Else
                _context.Post(Sub(s) Deliver(depths, colour), Nothing)
            End If
        End Sub

        Private Sub Deliver(depths As Short(), colour As Byte())
            _postPending = 0
            If Not _running Then Return
            If depths IsNot Nothing AndAlso DepthStream.IsEnabled Then
                RaiseEvent DepthFrameReady(Me, New DepthImageFrameReadyEventArgs(depths))
            End If
            If colour IsNot Nothing AndAlso ColorStream.IsEnabled AndAlso _running AndAlso HeldColorFrames < FrameBuffers Then
                RaiseEvent ColorFrameReady(Me, New ColorImageFrameReadyEventArgs(colour, Me))
            End If
        End Sub

        ''' <summary>KinectDepth.txt: depths in mm, a whole 640x480 frame row by row, or one row of 640 used for every row.</summary>
        Private Function ReadDepths() As Short()
            Dim t As DateTime = WriteTime(DepthFile)
            If t = _depthTime Then Return _depths
            Dim frame(FrameWidth * FrameHeight - 1) As Short
            If t <> DateTime.MinValue Then
                Dim values As String()
                Try
                    values = File.ReadAllText(DepthFile).Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Catch ex As IOException
                    Return _depths
                End Try
                Dim row As Boolean = (values.Length = FrameWidth)
                For i As Integer = 0 To frame.Length - 1
                    Dim k As Integer = If(row, i Mod FrameWidth, i)
                    If k >= values.Length Then Exit For
                    Dim d As Integer
                    Integer.TryParse(values(k), d)
                    frame(i) = CShort(Math.Max(Short.MinValue, Math.Min(Short.MaxValue, d)))
                Next
            End If
            _depths = frame
            _depthTime = t
            Return _depths
        End Function

        ''' <summary>KinectColor.png (or .jpg, .bmp) scaled to 640x480 as B,G,R,X bytes; grey without a file.</summary>
        Private Function ReadColour() As Byte()
            Dim path As String = Nothing
            For Each p As String In ColorFiles
                If File.Exists(p) Then path = p : Exit For
            Next
            Dim t As DateTime = If(path Is Nothing, DateTime.MinValue, WriteTime(path))
            If path = _colorPath AndAlso t = _colorTime Then Return _colorBytes
            If path Is Nothing Then
                _colorBytes = GreyFrame()
            Else
                Try
                    Using ms As New MemoryStream(File.ReadAllBytes(path)), img As Image = Image.FromStream(ms),
                          bmp As New Bitmap(FrameWidth, FrameHeight, PixelFormat.Format32bppRgb)
                        Using g As Graphics = Graphics.FromImage(bmp)
                            ' nearest pixel: smoothing would blend the image border with black
                            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                            g.DrawImage(img, 0, 0, FrameWidth, FrameHeight)
                        End Using
                        Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, FrameWidth, FrameHeight), ImageLockMode.ReadOnly, PixelFormat.Format32bppRgb)
                        Dim bytes(FrameWidth * FrameHeight * 4 - 1) As Byte
                        For y As Integer = 0 To FrameHeight - 1
                            Marshal.Copy(data.Scan0 + y * data.Stride, bytes, y * FrameWidth * 4, FrameWidth * 4)
                        Next
                        bmp.UnlockBits(data)
                        _colorBytes = bytes
                    End Using
                Catch ex As Exception
                    ' half written or not an image: keep the last frame, try again next tick
                    Return _colorBytes
                End Try
            End If
            _colorPath = path
            _colorTime = t
            Return _colorBytes
        End Function

        Private Shared Function GreyFrame() As Byte()
            Dim bytes(FrameWidth * FrameHeight * 4 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1 Step 4
                bytes(i) = 128 : bytes(i + 1) = 128 : bytes(i + 2) = 128 : bytes(i + 3) = 255
            Next
            Return bytes
        End Function

        Private Shared Function WriteTime(path As String) As DateTime
            If Not File.Exists(path) Then Return DateTime.MinValue
            Return File.GetLastWriteTimeUtc(path)
        End Function
    End Class

End Namespace
