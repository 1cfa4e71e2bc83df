Imports Microsoft.Kinect

' **** Make these variables/declarations PUBLIC ****
Public Module modPublicDeclarations
    '
    ' Program structures
    Public sensor As KinectSensor  ' establish Kinect sensor

    '
    ' Accelerometer variables
    Public Structure typeVector4
        Dim W As Double
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
    End Structure
    Public boolShutDown As Boolean = False  ' Shut down flag to exit all while loops
    Public tv4AccelerometerAverage As typeVector4
    Public tv4AccelerometerDistance As typeVector4
    Public tv4AccelerometerOffset As typeVector4
    '
    ' Kinect depth-sensor-derived variables
    Public strGetScanResults As String
    Public intScanVectors(320) As Integer   ' Scan array maximum number of vectors is 320
    Public intNumberScanVectors As Integer = 128
    '
    Public Structure typeFaceCoordinate  ' Kinect Face target coordinate array
        Dim X As Short
        Dim Y As Short
    End Structure
    Public tfcFaceCoordinate(8) As typeFaceCoordinate
    Public strVoiceCommand As String
    '
    ' Local collision sensor variables
    Public boolCollisionDetected As Boolean = False  ' True is to indicate a collision was detected
    Public sngCollisionTrigger As Single = 0.8       ' Sensitivity of the collision algorithms (minimum acceleration range at which a collision is declared 
    Public boolAccelerometerEnable As Boolean = False   ' Monitor when we want to start an accumulation of acceleartor data
    Public boolBumpEnable As Boolean = False            ' Monitor when we want to start logging accelerometer derived collisions
    '
    ' Kinect
    Public strKinectStream As String = "Depth"     ' Tells what is the current Kinect Stream, "Depth" and "Face" are current options
    Public intColorHorizontalResolution As Integer = 640
    Public intColorVerticalResolution As Integer = 480
    Public strFaceLocationX As String
    Public intVoiceNumber As Integer = 0
    Public boolVoiceCommandReady As Boolean = False
    Public intAudioAngle, intAudioAngleLatch As Integer
    Public boolAPIActivity1 As Boolean = True
    '
    ' Threads
    Public evntVectorsAreFresh As New System.Threading.ManualResetEvent(False) ' used to notify when Kinect data is fresh

End Module
