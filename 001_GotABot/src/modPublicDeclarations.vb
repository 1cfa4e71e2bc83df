' Holds the program's shared state as public module fields and constants, readable and writable
' from anywhere in the project: robot geometry and motion parameters, map and path grids,
' connection settings, run flags, status-bar text and sensor tables. Several fields are
' initialised from fields declared above them. Module initialisers run once, in textual order, so
' those derived values are fixed at start-up and do not follow later changes to their sources. The
' nested classes pair a socket with a receive buffer and a StringBuilder. The structures define
' the pose, coordinate, landmark, sensor and SLAM record shapes stored in these fields.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module modPublicDeclarations
    Public intBufferSpaceMaxSize As Short
    Public Const constMaxBufferSpaceCost As Short = 32
    Public Const constMinimumBufferSpaceCost As Short = 2
    Public ticCameraResolution As typeImageCoordinate
    Public tmcDestination As typeMapCoordinate
    ''' <summary>
    ''' Path costs are UShort because the 60000 ceiling exceeds the 32767 limit of Short; 4096 would
    ''' fit either type.
    ''' </summary>
    Public Const constDestinationCost As UShort = 4096
    Public Const constMaxPathCost As UShort = 60000
    Public tbpBotPose As typeBotPose
    Public intDrivingSequenceNumber As Short
    Public sngMoveDistanceOrAngle As Single
    Public sngExpectedOrientationAfterMove As Single
    Public timeMoveCommandSent As Date
    Public timeDrivingStarted As Date
    Public tbpStartingPose As typeBotPose
    Public Const constER1FwdHysterises As Short = 1
    Public Const constER1TurnHysterises As Short = 3
    Public Const constMaxTurnsWithLocalization As Short = 2
    Public Const constVisualProcessingDelay As Double = 0.9
    Public Const constIR_MaxRange As Integer = 80
    Public Const constSlamRecordLength As Integer = 20
    Public tmcDock As typeMapCoordinate
    Public tmcAccelerometerDistance As typeMapCoordinate
    Public Const constGotAKinectDelay As Short = 0
    Public tmcScanVectorOffset As typeMapCoordinate
    Public Const intScanVectorsMaxRange As Short = 177
    Public Const intScanVectorsMinRange As Short = 20
    Public strUnits As String = "inch"
    ''' <summary>
    ''' VB array bounds are upper indices, so (400, 300) gives 401 by 301 cells, indices 0..400 and
    ''' 0..300; the occupancy grid below has the same shape.
    ''' </summary>
    Public byteNavigationMap(400, 300) As Byte
    Public boolOccupiedCell(400, 300) As Boolean
    Public sngGridSize As Single = 1
    Public sngZoom As Single = 1
    Public boolShowMore As Boolean = True
    Public boolER1Selected As Boolean = True
    Public boolRoboRealmBotSelected As Boolean = False
    Public sngBotDiameter As Single = 17
    ''' <summary>
    ''' Computed once at start-up from the default diameter, 17 / 2 = 8.5; assigning sngBotDiameter
    ''' later does not update this value.
    ''' </summary>
    Public sngBotRadius As Single = sngBotDiameter / 2
    Public sngCameraOffset As Single = -2
    Public sngCameraFOV As Single = 42
    Public boolEnableRangerAveraging As Boolean = False
    Public boolEnableBumperSwitches_ER1 As Boolean = True
    Public boolEnableEvolutionIR_ER1 As Boolean = False
    ''' <summary>
    ''' The bounds are read from the form's map size when the module initialises, so the array is
    ''' not resized if those values change afterwards.
    ''' </summary>
    Public intPathArray(My.Forms.GotABotClass.Map_SizeX, My.Forms.GotABotClass.Map_SizeY) As Integer
    ''' <summary>
    ''' CByte rounds to the nearest integer and throws OverflowException if the result falls outside
    ''' 0..255; here that would surface as a failure to initialise this module.
    ''' </summary>
    Public byteNoGoNearWallSpaceThreshold As Byte = CByte(constMaxBufferSpaceCost - ftnMapUnitsToInches(sngBotRadius) - 0.5)
    Public sngBotLinearVelocity As Single = 20
    Public sngBotLinearAcceleration As Single = 70
    ''' <summary>
    ''' Time to reach full speed, t = v / a = 20 / 70 ≈ 0.286.
    ''' </summary>
    Public sngBotLinearAccelerationTime As Single = sngBotLinearVelocity / sngBotLinearAcceleration
    ''' <summary>
    ''' Distance covered while accelerating is a·t²/2 = 70 × 0.286² / 2 ≈ 2.86, the same as v²/(2a)
    ''' = 400 / 140, before ftnCmToMapUnits converts it.
    ''' </summary>
    Public sngBotLinearAccelerationDistance As Single = ftnCmToMapUnits(sngBotLinearAcceleration * sngBotLinearAccelerationTime * sngBotLinearAccelerationTime / 2)
    Public sngVelocityCorrectionFactor As Single = 0.65F
    Public sngBotAngularVelocity As Single = 30
    Public sngBotAngularAcceleration As Single = 40
    ''' <summary>
    ''' Angular ramp time, 30 / 40 = 0.75.
    ''' </summary>
    Public sngBotAngularAccelerationTime As Single = sngBotAngularVelocity / sngBotAngularAcceleration
    ''' <summary>
    ''' Angle swept while ramping up, 40 × 0.75² / 2 = 11.25.
    ''' </summary>
    Public sngBotAngularAccelerationDistance As Single = sngBotAngularAcceleration * sngBotAngularAccelerationTime * sngBotAngularAccelerationTime / 2
    Public sngAngularVelocityCorrectionFactor As Single = 0.65F
    Public sngUnusedSavedVariable As Single = 8
    Public sngBotMovementAccuracy As Single = 0.65F
    ''' <summary>
    ''' Parsing runs during module initialisation; Trim strips surrounding whitespace first, and an
    ''' unparsable string would throw FormatException at that point.
    ''' </summary>
    Public ipRobot_IPAddress As IPAddress = IPAddress.Parse("192.168.10.150".Trim())
    Public intRobot_Port As Integer = 9000
    Public intLocalRccPort As Integer = 9200
    Public strPassword As String = "Password"
    Public boolStop As Boolean = False
    Public boolPause As Boolean = False
    Public boolSimulatedMovement As Boolean = False
    Public boolDrivingToDestination As Boolean = False
    Public sngMaxTravel As Single = 72
    Public boolCollisionDetected As Boolean = False
    Public boolPoseConfirmedAfterCollision As Boolean = True
    Public boolCollisionDetectionEnable As Boolean = True
    Public byteCollisionCode As Byte = 7
    Public byteCollisionCode_API As Byte = 7
    Public intLastCollisionSequenceNumber As Short = 0
    Public strTypeOfMove As String = ""
    Public boolCollisionPredicted As Boolean = False
    ''' <summary>
    ''' Both landmark tables hold 129 entries, indices 0 to 128.
    ''' </summary>
    Public tlmLandMarkArray(128) As typeLandMark
    Public tlm2DScanLandMarkArray(128) As typeLandMark
    Public strAPIPasswordReceived As String = ""
    Public boolLocalizationInProgress As Boolean = False
    Public boolEnableLocalizationWhileMoving As Boolean = True
    Public intCollisions As Short = 0
    Public boolBotIsMoving As Boolean = False
    Public boolRangeReadingsAreFresh As Boolean = False
    Public sngLaptopBatteryPercent As Single = 999
    Public intCompassUncertainty As Short = 4444
    Public intCompassOrientation As Short = 0
    Public sngStartOfMoveDelay As Single = 0
    Public sngLocalizationTime As Single = 10
    Public boolEnableLocalRCC As Boolean = False
    Public boolEnableLocalRR As Boolean = False
    Public boolEnableBotRCC As Boolean = False
    Public boolEnableYRotation As Boolean = False
    Public boolEnableGotAGlyph As Boolean = True
    Public boolEnableAVM As Boolean = False
    Public intHighestEnabledRangerNumber As Short = 14
    Public boolRangersAreEnabled As Boolean = False
    Public trfRangeFinders(128) As typeRangeFinder
    Public intAnalogReading As Integer = 0
    Public intNumberOfEnabledRangers As Short = 4
    Public intEvolution_IR_Threshold As Integer = 94
    Public intRangeCorrectionFactor(512) As Integer
    ''' <summary>
    ''' The upper index 20 matches constSlamRecordLength, giving slots 0..20.
    ''' </summary>
    Public tsrSlamRecords(20) As typeSlamRecords
    Public boolSlam As Boolean = False
    ''' <summary>
    ''' Created once when the module initialises.
    ''' </summary>
    Public bmpSlamMap As New Bitmap(1024, 1024)
    Public boolAllowRoboRealmToControlBot As Boolean = False
    Public boolAllowRRToControlBotIsActive As Boolean = False
    Public boolViewLM As Boolean = True
    Public boolViewDebug As Boolean = True
    Public boolSettingsChanged As Boolean = False
    Public boolMute As Boolean = False
    Public boolShutDown As Boolean = False
    Public boolBotConnected As Boolean = False
    Public boolLocalRCCConnected As Boolean = False
    Public boolRRConnected As Boolean = False
    Public boolSend_Complete As Boolean = True
    ''' <summary>
    ''' Format alignment -35 left-justifies the text and pads it with spaces to at least 35
    ''' characters, which keeps each status field a fixed width; longer text is not truncated.
    ''' </summary>
    Public strStatusDriving As String = String.Format("{0, -35}", "Waiting for command:     ")
    Public strStatusCommunications As String = String.Format("{0, -35}", "Coms:     ")
    Public strStatusBotVoltage As String = String.Format("{0, -15}", "   --   ")
    Public strStatusLaptopVoltage As String = String.Format("{0, -20}", "   --   ")
    Public strStatusMouseCoordinates As String = String.Format("{0, -15}", "    x,y    ")
    Public strStatusAPIMessage As String = String.Format("{0, -45}", "API: Not connected          ")
    Public strStatusMapContents As String = String.Format("{0, -15}", "   --   ")
    Public boolDock As Boolean = False
    Public boolDocked As Boolean = False
    Public intDockOrientation As Short = 0
    Public boolDockBackIn As Boolean = False
    Public intDockTriggerPC As Short = 30
    Public sngDockTriggerBot As Single = 11
    Public sngBotBatteryVoltage As Single = 2000
    Public ipKinectAddress As IPAddress = IPAddress.Parse("192.168.001.100".Trim())
    Public sngKinectCalibrate As Single = 1
    Public sngKinectCurveAdjust As Single = 0
    Public intNumberOfScanVectors As Short = 320
    ''' <summary>
    ''' 320 is the upper index, so the array has indices 0..320.
    ''' </summary>
    Public trvScanVectors(320) As typeRangeVector
    Public boolScanVectorsAreFresh As Boolean = False
    Public strNewsURL As String = "http://www.npr.org/player/v2/mediaPlayer.html?action=1&t=4&islist=false"
    Public strWeatherURL As String = "http://weather.yahooapis.com/forecastrss?w=743&u=c"
    Public boolLookAtMe As Boolean = False
    Public boolPCVoice As Boolean = True
    Public constCompile2dSpike As Object = False
    Public constCompile2dAccelerometer As Object = False
    Public constCompile2dMoving As Object = False
    Public boolVerboseLogFile As Boolean = False
    Public boolDebugLWM As Boolean = False
    Public boolDebugObstacle As Boolean = False
    Public boolDebugER1IF As Boolean = False
    Public boolDebugKinect_IF As Boolean = False
    Public boolDebugAPI_IF As Boolean = False
    Public boolDebugOdometry As Boolean = False

    ''' <summary>
    ''' Keeps a connection's socket, a fixed receive buffer and the text accumulated so far in one
    ''' object, so received bytes and the partial message travel together with the socket.
    ''' </summary>
    Public Class typeSocketClass
        Public workSocket As Socket = Nothing
        Public Const BufferSize As Integer = 4096
        ''' <summary>
        ''' Declared with upper bound BufferSize, so the array is 4097 bytes long (indices 0..4096).
        ''' </summary>
        Public byteReceiveBuffer(BufferSize) As Byte
        Public sbReceivedData As New StringBuilder()
    End Class

    ''' <summary>
    ''' Same layout as typeSocketClass, but its 64 BufferSize gives a 65-byte array.
    ''' </summary>
    Public Class typeSocketClass_SmallBuffer
        Public workSocket As Socket = Nothing
        Public Const BufferSize As Integer = 64
        Public byteReceiveBuffer(BufferSize) As Byte
        Public sbReceivedData As New StringBuilder()
    End Class

    ''' <summary>
    ''' A value type: assigning a pose copies its location, uncertainty and orientation fields, so
    ''' changing the copy leaves the original unchanged.
    ''' </summary>
    Public Structure typeBotPose
        Public Location As typeMapCoordinate
        Public LocationUncertainty As typeMapCoordinate
        Public Orientation As Short
        Public OrientationUncertainty As Short
    End Structure

    Public Structure typeImageCoordinate
        Public X As Short
        Public Y As Short
    End Structure

    Public Structure typeImageRecognized
        Public Name As String
        Public intNumber As Short
        Public intPixelX As Short
        Public Range As Single
        Public sngYRotation As Single
    End Structure

    Public Structure typeLandMark
        Public LandMarkName As String
        Public LandMarkLocation As typeMapCoordinate
        Public intLandMarkHeight As Short
        Public LandMarkValidRegion As Rectangle
        Public LandMarkRecognized As Integer
        Public LandMarkValid As Integer
    End Structure

    ''' <summary>
    ''' Short fields limit each axis to -32768..32767.
    ''' </summary>
    Public Structure typeMapCoordinate
        Public X As Short
        Public Y As Short
    End Structure

    Public Structure typeRangeFinder
        Public boolEnable As Boolean
        Public intOffset As typeMapCoordinate
        Public intOrientation As Short
        Public intType As Short
        Public sngRange As Single
        Public sngMaxRange As Single
        Public intCalibrate As Short
    End Structure

    Public Structure typeRangeVector
        Public sngAngle As Single
        Public sngRange As Single
    End Structure

    ''' <summary>
    ''' Assigning a record copies the array references, not the arrays, so both copies share the
    ''' same range-finder, recognition and map contents.
    ''' </summary>
    Public Structure typeSlamRecords
        Public trfRangeFinders() As typeRangeFinder
        Public intCompass As Integer
        Public tirImageRecognized() As typeImageRecognized
        Public byteNavigationMap(,) As Byte
        Public tbpBotPose As typeBotPose
        Public strdriveInstruction As String
    End Structure
End Module
