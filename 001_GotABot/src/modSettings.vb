' Saves the robot program's configuration (dock position, sensor calibration, motion limits,
' camera, map, landmarks and option toggles) to an XML file and restores it. SaveSettings copies
' module-wide globals and some menu states into a new BotSettings, which serializes itself with
' XmlSerializer. LoadSettings goes the other way: it deserializes a BotSettings, copies each value
' back into its global and mirrors it onto the matching dock-dialog control or menu item.
' BotSettings is a property bag whose array properties keep fixed-size backing arrays and copy
' incoming elements into them. Loading skips errors one statement at a time, so a missing or
' damaged file leaves the affected globals at their previous values; a few values are clamped or
' derived on the way in.
Option Explicit On
Imports System.IO.Directory
Imports System.Xml.Serialization
Imports System.IO

Public Module modSettings
    ''' <summary>
    ''' Takes a snapshot of the live configuration into a fresh BotSettings, writes it to
    ''' strFileName, then redraws the map at the current pose. Most values come from globals. The
    ''' map units and several feature toggles come from GotABotClass menu items instead, so for
    ''' those the menu state is what gets saved.
    ''' </summary>
    Public Sub SaveSettings(ByVal strFileName As String)
        Dim objSettings As New BotSettings
        objSettings.xml_tmcDock = tmcDock
        objSettings.xml_boolDockBackIn = boolDockBackIn
        objSettings.xml_intDockOrientation = intDockOrientation
        objSettings.xml_intDockTriggerPC = intDockTriggerPC
        objSettings.xml_sngDockTriggerBot = sngDockTriggerBot
        objSettings.xml_sngKinectCalibrate = sngKinectCalibrate
        objSettings.xml_sngKinectCurveAdjust = sngKinectCurveAdjust
        ' IPAddress has no public parameterless constructor, so XmlSerializer cannot round-trip
        ' it. Addresses are therefore stored in their text form and parsed back in LoadSettings.
        objSettings.xml_ipKinectAddress = Convert.ToString(ipKinectAddress)
        objSettings.xml_tmcScanVectorOffset = tmcScanVectorOffset
        objSettings.xml_intNumberOfScanVectors = intNumberOfScanVectors
        objSettings.xml_Robot_IPAddress = Convert.ToString(ipRobot_IPAddress)
        objSettings.xml_Robot_Port = intRobot_Port
        objSettings.xml_sngLocalizationTime = sngLocalizationTime
        objSettings.xml_sngVelocityCorrectionFactor = sngVelocityCorrectionFactor
        objSettings.xml_sngAngularVelocityCorrectionFactor = sngAngularVelocityCorrectionFactor
        objSettings.xml_sngBotLinearAcceleration = sngBotLinearAcceleration
        objSettings.xml_sngBotLinearVelocity = sngBotLinearVelocity
        objSettings.xml_sngBotAngularVelocity = sngBotAngularVelocity
        objSettings.xml_sngBotAngularAcceleration = sngBotAngularAcceleration
        objSettings.xml_sngUnusedSavedVariable = sngUnusedSavedVariable
        objSettings.xml_strNewsURL = strNewsURL
        objSettings.xml_strWeatherURL = strWeatherURL
        objSettings.xml_strPassword = strPassword
        objSettings.xml_sngBotDiameter = sngBotDiameter
        objSettings.xml_sngCameraOffset = sngCameraOffset
        objSettings.xml_sngCameraFOV = sngCameraFOV
        objSettings.xml_ticCameraResolution = ticCameraResolution
        objSettings.xml_sngBotMovementAccuracy = sngBotMovementAccuracy
        objSettings.xml_sngMaxTravel = sngMaxTravel
        objSettings.xml_sngZoom = sngZoom
        ' The start-of-move delay is stored under the xml_sngVideoDelay element, and LoadSettings
        ' maps it back the same way. If either side is renamed, the other must change with it.
        objSettings.xml_sngVideoDelay = sngStartOfMoveDelay
        objSettings.xml_sngGridSize = sngGridSize
        ' The units are saved as the menu item's caption text, so whatever text the menu shows
        ' becomes the stored value.
        objSettings.xml_strUnits = GotABotClass.mnuMapUnits.Text
        objSettings.xml_tbpBotPose = tbpBotPose
        ' Assigning an array runs the property setter. It copies elements 1 to 14 of
        ' trfRangeFinders into the settings object's own array, so the global needs at least 15
        ' elements.
        objSettings.xml_trfRangeFinders = trfRangeFinders
        ' The setter copies element by element up to the global's upper bound. That bound matches
        ' the backing array, because the backing array was sized from this same global when
        ' objSettings was created.
        objSettings.xml_intRangeCorrectionFactor = intRangeCorrectionFactor
        ' Both landmark arrays are copied into 129-slot backing arrays. The setters loop over the
        ' globals' own bounds, not over the backing arrays'.
        objSettings.xml_LandMark = tlmLandMarkArray
        objSettings.xml_RangeLandMark = tlm2DScanLandMarkArray
        objSettings.xml_boolShowMore = boolShowMore
        objSettings.xml_boolPCVoice = boolPCVoice
        objSettings.xml_boolVerboseLogFile = boolVerboseLogFile
        objSettings.xml_boolEnableYRotation = boolEnableYRotation
        objSettings.xml_boolSimulatedMovement = boolSimulatedMovement
        ' These five menu check states are saved straight from the menu items. LoadSettings
        ' restores the menus first and reads the globals back from them.
        objSettings.xml_mnuEnableLocalRCC = GotABotClass.mnuEnableLocalRCC.Checked
        objSettings.xml_mnuEnableGotAGlyph = GotABotClass.mnuEnableGotAGlyph.Checked
        objSettings.xml_mnuEnableAVM = GotABotClass.mnuEnableAVM.Checked
        objSettings.xml_mnuEnableLocalRR = GotABotClass.mnuEnableLocalRR.Checked
        objSettings.xml_mnuEnableBotRCC = GotABotClass.mnuEnableBotRCC.Checked
        objSettings.xml_boolViewLM = boolViewLM
        objSettings.xml_boolViewDebug = boolViewDebug
        objSettings.xml_boolEnableLocalizationWhileMoving = boolEnableLocalizationWhileMoving
        objSettings.xml_boolMute = boolMute
        objSettings.xml_boolER1Selected = boolER1Selected
        objSettings.xml_boolEnableBumperSwitches_ER1 = boolEnableBumperSwitches_ER1
        objSettings.xml_boolEnableEvolutionIR_ER1 = boolEnableEvolutionIR_ER1
        objSettings.xml_intEvolution_IR_Threshold = intEvolution_IR_Threshold
        objSettings.xml_boolEnableRangerAveraging = boolEnableRangerAveraging
        objSettings.xml_boolRoboRealmBotSelected = boolRoboRealmBotSelected
        objSettings.xml_boolAllowRoboRealmToControlBot = boolAllowRoboRealmToControlBot
        ' SaveSettingsXml skips its own errors, so this call returns normally even when the file
        ' could not be written.
        objSettings.SaveSettingsXml(strFileName)
        ' The redraw runs after the write attempt whatever its outcome.
        GotABotClass.subRedraw(tbpBotPose)
    End Sub
    ''' <summary>
    ''' Reads strFileName into a BotSettings and pushes each value back into its global and, where
    ''' one exists, onto its control. Accelerations and grid size of 0 or less become 1, and empty
    ''' URLs keep the current ones. The radius and the no-go threshold are derived from the loaded
    ''' diameter rather than stored.
    ''' </summary>
    Public Sub LoadSettings(ByVal strFileName As String)
        ' Each failing statement is skipped and execution continues with the next, so a bad or
        ' absent field affects only its own global and whatever is derived from it.
        On Error Resume Next
        ' If the file is missing or unreadable, LoadSettingsXml returns Nothing. Every read of
        ' objSettings then fails and is skipped, so loaded globals keep their current values.
        ' Lines that use only globals still run on those old values: the control mirroring, the
        ' clamps, the radius, the threshold and the debug flags.
        Dim objSettings As BotSettings = BotSettings.LoadSettingsXml(strFileName)
        tmcDock = objSettings.xml_tmcDock
        ' Each dock value is pushed into frmDock's controls right after its global is set, so the
        ' dock dialog shows the loaded value.
        frmDock.UpDnLocX.Value = tmcDock.X
        frmDock.UpDnLocY.Value = tmcDock.Y
        intDockOrientation = objSettings.xml_intDockOrientation
        frmDock.updnOrientation.Value = intDockOrientation
        intDockTriggerPC = objSettings.xml_intDockTriggerPC
        frmDock.UpDownPCTrigger.Value = intDockTriggerPC
        sngDockTriggerBot = objSettings.xml_sngDockTriggerBot
        frmDock.txtBotBatteryTrigger.Text = sngDockTriggerBot.ToString
        boolDockBackIn = objSettings.xml_boolDockBackIn
        frmDock.chkBackIn.Checked = boolDockBackIn
        sngKinectCalibrate = objSettings.xml_sngKinectCalibrate
        sngKinectCurveAdjust = objSettings.xml_sngKinectCurveAdjust
        ' Trim fails on a Nothing string and Parse fails on malformed text. Either error is
        ' skipped, leaving ipKinectAddress at its previous value. Trim also lets stray spaces
        ' around a stored address parse cleanly.
        ipKinectAddress = Net.IPAddress.Parse(objSettings.xml_ipKinectAddress.Trim)
        intNumberOfScanVectors = objSettings.xml_intNumberOfScanVectors
        tmcScanVectorOffset = objSettings.xml_tmcScanVectorOffset
        ' Handled the same way as the Kinect address: a missing or malformed string leaves
        ' ipRobot_IPAddress unchanged.
        ipRobot_IPAddress = Net.IPAddress.Parse(objSettings.xml_Robot_IPAddress.Trim)
        intRobot_Port = objSettings.xml_Robot_Port
        sngLocalizationTime = objSettings.xml_sngLocalizationTime
        sngVelocityCorrectionFactor = objSettings.xml_sngVelocityCorrectionFactor
        sngAngularVelocityCorrectionFactor = objSettings.xml_sngAngularVelocityCorrectionFactor
        sngBotLinearAcceleration = objSettings.xml_sngBotLinearAcceleration
        ' A file without this element deserializes it as 0. Zero or negative values, such as 0 or
        ' -0.5, are replaced by 1 so the linear acceleration is positive after loading.
        If sngBotLinearAcceleration <= 0 Then
            sngBotLinearAcceleration = 1
        End If
        sngBotLinearVelocity = objSettings.xml_sngBotLinearVelocity
        sngBotAngularVelocity = objSettings.xml_sngBotAngularVelocity
        sngBotAngularAcceleration = objSettings.xml_sngBotAngularAcceleration
        ' Same guard for angular acceleration: a stored 0 or -2 becomes 1.
        If sngBotAngularAcceleration <= 0 Then
            sngBotAngularAcceleration = 1
        End If
        sngUnusedSavedVariable = objSettings.xml_sngUnusedSavedVariable
        ' VB compares Nothing as equal to an empty string, so both a missing and an empty URL keep
        ' the current strNewsURL. The same holds for the weather URL below.
        If objSettings.xml_strNewsURL <> "" Then
            strNewsURL = objSettings.xml_strNewsURL
        End If
        If objSettings.xml_strWeatherURL <> "" Then
            strWeatherURL = objSettings.xml_strWeatherURL
        End If
        strPassword = objSettings.xml_strPassword
        sngBotDiameter = objSettings.xml_sngBotDiameter
        ' The radius is derived, not stored. A diameter of 18 gives 9 in the same map units, and a
        ' missing diameter loads as 0 and gives a radius of 0.
        sngBotRadius = sngBotDiameter / 2
        sngCameraFOV = objSettings.xml_sngCameraFOV
        ticCameraResolution = objSettings.xml_ticCameraResolution
        sngBotMovementAccuracy = objSettings.xml_sngBotMovementAccuracy
        sngCameraOffset = objSettings.xml_sngCameraOffset
        sngMaxTravel = objSettings.xml_sngMaxTravel
        sngZoom = objSettings.xml_sngZoom
        ' Reverses the mapping made in SaveSettings: the xml_sngVideoDelay element feeds
        ' sngStartOfMoveDelay.
        sngStartOfMoveDelay = objSettings.xml_sngVideoDelay
        sngGridSize = objSettings.xml_sngGridSize
        ' A grid size of 0 or less becomes 1. For example, a file without this element loads 0 and
        ' ends up with 1.
        If sngGridSize <= 0 Then
            sngGridSize = 1
        End If
        ' The stored units text goes both to the menu item's caption and to strUnits, before the
        ' threshold below is computed.
        GotABotClass.mnuMapUnits.Text = objSettings.xml_strUnits
        strUnits = objSettings.xml_strUnits
        ' This must follow the radius line, since it reads sngBotRadius converted to inches. With
        ' a cost constant of 20 and a radius of 9 inches, the result is 20 - 9 - 0.5 = 10.5,
        ' before any conversion to the variable's type.
        byteNoGoNearWallSpaceThreshold = (constMaxBufferSpaceCost - ftnMapUnitsToInches(sngBotRadius)) - 0.5
        ' The pose is replaced as one whole value taken from the file.
        tbpBotPose = objSettings.xml_tbpBotPose
        ' Only indices 1 to 14 are copied; index 0 of trfRangeFinders is never loaded. Each element
        ' is copied whole into the existing array instead of replacing the array, so the global
        ' array keeps its own size.
        For intCount = 1 To 14
            trfRangeFinders(intCount) = objSettings.xml_trfRangeFinders(intCount)
        Next
        ' Loops over the global's bounds. The deserialized array was sized from the same global
        ' when the serializer constructed objSettings, so both arrays have the same upper bound.
        For intCount = 0 To UBound(intRangeCorrectionFactor)
            intRangeCorrectionFactor(intCount) = objSettings.xml_intRangeCorrectionFactor(intCount)
        Next
        ' The landmark arrays are replaced by the deserialized arrays themselves, unlike the range
        ' finders, which are copied element by element.
        tlmLandMarkArray = objSettings.xml_LandMark
        ' Both globals now refer to the settings object's 129-slot backing arrays, so their upper
        ' bound after loading is 128, whatever it was before.
        tlm2DScanLandMarkArray = objSettings.xml_RangeLandMark
        boolPCVoice = objSettings.xml_boolPCVoice
        GotABotClass.mnuPCVoice.Checked = boolPCVoice
        boolShowMore = objSettings.xml_boolShowMore
        GotABotClass.mnuShowDebugGraphics.Checked = boolShowMore
        boolVerboseLogFile = objSettings.xml_boolVerboseLogFile
        GotABotClass.mnuVerboseLogFile.Checked = boolVerboseLogFile
        ' The verbose flag only switches the six debug flags on. When it is False they keep
        ' whatever values they already had, so loading a non-verbose file does not turn debugging
        ' off.
        If boolVerboseLogFile = True Then
            boolDebugLWM = boolVerboseLogFile
            boolDebugObstacle = boolVerboseLogFile
            boolDebugER1IF = boolVerboseLogFile
            boolDebugKinect_IF = boolVerboseLogFile
            boolDebugAPI_IF = boolVerboseLogFile
            boolDebugOdometry = boolVerboseLogFile
        End If
        boolEnableYRotation = objSettings.xml_boolEnableYRotation
        GotABotClass.mnuEnableYRotation.Checked = boolEnableYRotation
        boolSimulatedMovement = objSettings.xml_boolSimulatedMovement
        GotABotClass.mnuSimulatedMovement.Checked = boolSimulatedMovement
        ' For these toggles the menu item is set first and the global is read back from its
        ' Checked state, so the menu is the single source for both after loading.
        GotABot.GotABotClass.mnuEnableLocalRCC.Checked = objSettings.xml_mnuEnableLocalRCC
        boolEnableLocalRCC = GotABotClass.mnuEnableLocalRCC.Checked
        GotABotClass.mnuEnableGotAGlyph.Checked = objSettings.xml_mnuEnableGotAGlyph
        GotABotClass.mnuEnableAVM.Checked = objSettings.xml_mnuEnableAVM
        boolEnableGotAGlyph = GotABotClass.mnuEnableGotAGlyph.Checked
        boolEnableAVM = GotABotClass.mnuEnableAVM.Checked
        GotABotClass.mnuEnableLocalRR.Checked = objSettings.xml_mnuEnableLocalRR
        boolEnableLocalRR = GotABotClass.mnuEnableLocalRR.Checked
        GotABotClass.mnuEnableBotRCC.Checked = objSettings.xml_mnuEnableBotRCC
        boolEnableBotRCC = GotABotClass.mnuEnableBotRCC.Checked
        ' These two view flags are restored to globals only; no menu item or control is updated
        ' here.
        boolViewLM = objSettings.xml_boolViewLM
        boolViewDebug = objSettings.xml_boolViewDebug
        boolEnableLocalizationWhileMoving = objSettings.xml_boolEnableLocalizationWhileMoving
        GotABotClass.mnuEnableLocalizationWhileMoving.Checked = boolEnableLocalizationWhileMoving
        boolMute = objSettings.xml_boolMute
        GotABotClass.mnuMute.Checked = boolMute
        boolER1Selected = objSettings.xml_boolER1Selected
        GotABotClass.mnuER1Selected.Checked = boolER1Selected
        boolEnableBumperSwitches_ER1 = objSettings.xml_boolEnableBumperSwitches_ER1
        GotABotClass.mnuEnableBumperSwitches.Checked = boolEnableBumperSwitches_ER1
        boolEnableEvolutionIR_ER1 = objSettings.xml_boolEnableEvolutionIR_ER1
        GotABotClass.mnuEnableEvolutionIRs.Checked = boolEnableEvolutionIR_ER1
        ' The IR threshold is restored to its global only; no control mirrors it here.
        intEvolution_IR_Threshold = objSettings.xml_intEvolution_IR_Threshold
        boolEnableRangerAveraging = objSettings.xml_boolEnableRangerAveraging
        GotABotClass.mnuEnableRangerAveraging.Checked = boolEnableRangerAveraging
        boolRoboRealmBotSelected = objSettings.xml_boolRoboRealmBotSelected
        GotABotClass.mnuRoboRealmBotSelected.Checked = boolRoboRealmBotSelected
        boolAllowRoboRealmToControlBot = objSettings.xml_boolAllowRoboRealmToControlBot
        GotABotClass.mnuAllowRoboRealmToControlBot.Checked = boolAllowRoboRealmToControlBot
    End Sub

    ''' <summary>
    ''' Every persisted setting as a public read/write property, which XmlSerializer writes as one
    ''' XML element named after the property. Renaming a property therefore changes the file format.
    ''' An older file's element under the old name is ignored on load, and the property keeps its
    ''' default.
    ''' </summary>
    Public Class BotSettings
        ''' <summary>
        ''' The properties share one pattern: a getter and setter over a private field of the same
        ''' name with a leading underscore. Only the four array properties add copying logic in
        ''' their setters.
        ''' </summary>
        Public Property xml_tmcDock() As typeMapCoordinate
            Get
                Return Me._xml_tmcDock
            End Get
            Set(ByVal value As typeMapCoordinate)
                Me._xml_tmcDock = value
            End Set
        End Property
        Private _xml_tmcDock As typeMapCoordinate

        Public Property xml_intDockOrientation() As Integer
            Get
                Return Me._xml_intDockOrientation
            End Get
            Set(ByVal value As Integer)
                Me._xml_intDockOrientation = value
            End Set
        End Property
        Private _xml_intDockOrientation As Integer

        Public Property xml_intDockTriggerPC() As Integer
            Get
                Return Me._xml_intDockTriggerPC
            End Get
            Set(ByVal value As Integer)
                Me._xml_intDockTriggerPC = value
            End Set
        End Property
        Private _xml_intDockTriggerPC As Integer

        Public Property xml_sngDockTriggerBot() As Single
            Get
                Return Me._xml_sngDockTriggerBot
            End Get
            Set(ByVal value As Single)
                Me._xml_sngDockTriggerBot = value
            End Set
        End Property
        Private _xml_sngDockTriggerBot As Single

        Public Property xml_boolDockBackIn() As Boolean
            Get
                Return Me._xml_boolDockBackIn
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolDockBackIn = value
            End Set
        End Property
        Private _xml_boolDockBackIn As Boolean

        Public Property xml_sngKinectCalibrate() As Single
            Get
                Return Me._xml_sngKinectCalibrate
            End Get
            Set(ByVal value As Single)
                Me._xml_sngKinectCalibrate = value
            End Set
        End Property
        Private _xml_sngKinectCalibrate As Single

        Public Property xml_sngKinectCurveAdjust() As Single
            Get
                Return Me._xml_sngKinectCurveAdjust
            End Get
            Set(ByVal value As Single)
                Me._xml_sngKinectCurveAdjust = value
            End Set
        End Property
        Private _xml_sngKinectCurveAdjust As Single

        Public Property xml_ipKinectAddress() As String
            Get
                Return Me._xml_ipKinectAddress
            End Get
            Set(ByVal value As String)
                Me._xml_ipKinectAddress = value
            End Set
        End Property
        Private _xml_ipKinectAddress As String

        Public Property xml_tmcScanVectorOffset() As typeMapCoordinate
            Get
                Return Me._xml_tmcScanVectorOffset
            End Get
            Set(ByVal value As typeMapCoordinate)
                Me._xml_tmcScanVectorOffset = value
            End Set
        End Property
        Private _xml_tmcScanVectorOffset As typeMapCoordinate

        Public Property xml_intNumberOfScanVectors() As Integer
            Get
                Return Me._xml_intNumberOfScanVectors
            End Get
            Set(ByVal value As Integer)
                Me._xml_intNumberOfScanVectors = value
            End Set
        End Property
        Private _xml_intNumberOfScanVectors As Integer

        Public Property xml_sngLocalizationTime() As Single
            Get
                Return Me._xml_sngLocalizationTime
            End Get
            Set(ByVal value As Single)
                Me._xml_sngLocalizationTime = value
            End Set
        End Property
        Private _xml_sngLocalizationTime As Single

        Public Property xml_sngVelocityCorrectionFactor() As Single
            Get
                Return Me._xml_sngVelocityCorrectionFactor
            End Get
            Set(ByVal value As Single)
                Me._xml_sngVelocityCorrectionFactor = value
            End Set
        End Property
        Private _xml_sngVelocityCorrectionFactor As Single

        Public Property xml_sngAngularVelocityCorrectionFactor() As Single
            Get
                Return Me._xml_sngAngularVelocityCorrectionFactor
            End Get
            Set(ByVal value As Single)
                Me._xml_sngAngularVelocityCorrectionFactor = value
            End Set
        End Property
        Private _xml_sngAngularVelocityCorrectionFactor As Single

        Public Property xml_sngBotLinearAcceleration() As Single
            Get
                Return Me._xml_sngBotLinearAcceleration
            End Get
            Set(ByVal value As Single)
                Me._xml_sngBotLinearAcceleration = value
            End Set
        End Property
        Private _xml_sngBotLinearAcceleration As Single

        Public Property xml_sngBotLinearVelocity() As Single
            Get
                Return Me._xml_sngBotLinearVelocity
            End Get
            Set(ByVal value As Single)
                Me._xml_sngBotLinearVelocity = value
            End Set
        End Property
        Private _xml_sngBotLinearVelocity As Single

        Public Property xml_sngBotAngularVelocity() As Single
            Get
                Return Me._xml_sngBotAngularVelocity
            End Get
            Set(ByVal value As Single)
                Me._xml_sngBotAngularVelocity = value
            End Set
        End Property
        Private _xml_sngBotAngularVelocity As Single

        Public Property xml_sngBotAngularAcceleration() As Single
            Get
                Return Me._xml_sngBotAngularAcceleration
            End Get
            Set(ByVal value As Single)
                Me._xml_sngBotAngularAcceleration = value
            End Set
        End Property
        Private _xml_sngBotAngularAcceleration As Single

        Public Property xml_sngUnusedSavedVariable() As Single
            Get
                Return Me._xml_sngUnusedSavedVariable
            End Get
            Set(ByVal value As Single)
                Me._xml_sngUnusedSavedVariable = value
            End Set
        End Property
        Private _xml_sngUnusedSavedVariable As Single

        Public Property xml_sngCameraFOV() As Single
            Get
                Return Me._xml_sngCameraFOV
            End Get
            Set(ByVal value As Single)
                Me._xml_sngCameraFOV = value
            End Set
        End Property
        Private _xml_sngCameraFOV As Single

        Public Property xml_ticCameraResolution() As typeImageCoordinate
            Get
                Return Me._xml_ticCameraResolution
            End Get
            Set(ByVal value As typeImageCoordinate)
                Me._xml_ticCameraResolution = value
            End Set
        End Property
        Private _xml_ticCameraResolution As typeImageCoordinate

        Public Property xml_sngBotMovementAccuracy() As Single
            Get
                Return Me._xml_sngBotMovementAccuracy
            End Get
            Set(ByVal value As Single)
                Me._xml_sngBotMovementAccuracy = value
            End Set
        End Property
        Private _xml_sngBotMovementAccuracy As Single

        Public Property xml_sngCameraOffset() As Single
            Get
                Return Me._xml_sngCameraOffset
            End Get
            Set(ByVal value As Single)

                Me._xml_sngCameraOffset = value
            End Set
        End Property
        Private _xml_sngCameraOffset As Single

        Public Property xml_sngZoom() As Single
            Get
                Return Me._xml_sngZoom
            End Get
            Set(ByVal value As Single)
                Me._xml_sngZoom = value
            End Set
        End Property
        Private _xml_sngZoom As Single

        Public Property xml_sngVideoDelay() As Single
            Get
                Return Me._xml_sngVideoDelay
            End Get
            Set(ByVal value As Single)
                Me._xml_sngVideoDelay = value
            End Set
        End Property
        Private _xml_sngVideoDelay As Single

        Public Property xml_strNewsURL() As String
            Get
                Return Me._xml_strNewsURL
            End Get
            Set(ByVal value As String)
                Me._xml_strNewsURL = value
            End Set
        End Property
        Private _xml_strNewsURL As String

        Public Property xml_strWeatherURL() As String
            Get
                Return Me._xml_strWeatherURL
            End Get
            Set(ByVal value As String)
                Me._xml_strWeatherURL = value
            End Set
        End Property
        Private _xml_strWeatherURL As String

        Public Property xml_strPassword() As String
            Get
                Return Me._xml_strPassword
            End Get
            Set(ByVal value As String)
                Me._xml_strPassword = value
            End Set
        End Property
        Private _xml_strPassword As String

        ''' <summary>
        ''' Holds the caption text of the map-units menu item, not a coded value.
        ''' </summary>
        Public Property xml_strUnits() As String
            Get
                Return Me._xml_strUnits
            End Get
            Set(ByVal value As String)
                Me._xml_strUnits = value
            End Set
        End Property
        Private _xml_strUnits As String

        Public Property xml_sngMaxTravel() As Single
            Get
                Return Me._xml_sngMaxTravel
            End Get
            Set(ByVal value As Single)
                Me._xml_sngMaxTravel = value
            End Set
        End Property
        Private _xml_sngMaxTravel As Single

        Public Property xml_tbpBotPose() As typeBotPose
            Get
                Return Me._xml_tbpBotPose
            End Get
            Set(ByVal value As typeBotPose)
                Me._xml_tbpBotPose = value
            End Set
        End Property
        Private _xml_tbpBotPose As typeBotPose

        ''' <summary>
        ''' The getter hands back the backing array itself, so any caller writing into it changes
        ''' this object's data. The setter copies elements 1 to 14 of the incoming array and leaves
        ''' element 0 untouched. The incoming array must therefore reach index 14.
        ''' </summary>
        Public Property xml_trfRangeFinders() As typeRangeFinder()
            Get
                Return Me._xml_trfRangeFinders
            End Get
            Set(ByVal value As typeRangeFinder())
                For intCount = 1 To 14
                    _xml_trfRangeFinders(intCount) = value(intCount)
                Next
            End Set
        End Property
        ''' <summary>
        ''' Fifteen slots, indices 0 to 14; only 1 to 14 are ever filled by the setter and the
        ''' constructor.
        ''' </summary>
        Private _xml_trfRangeFinders(14) As typeRangeFinder

        Public Property xml_intRangeCorrectionFactor() As Integer()
            Get
                Return Me._xml_intRangeCorrectionFactor
            End Get
            Set(ByVal value As Integer())
                ' Copies up to the incoming array's own upper bound. A shorter array leaves the
                ' trailing elements as they were; the incoming array must not be longer than the
                ' backing array.
                For intCount = 0 To UBound(value)
                    _xml_intRangeCorrectionFactor(intCount) = value(intCount)
                Next
            End Set
        End Property
        ''' <summary>
        ''' Sized from the global intRangeCorrectionFactor's upper bound each time an instance is
        ''' created. A global with upper bound 7 gives 8 elements here, so both arrays stay the same
        ''' length as long as the global is not resized in between.
        ''' </summary>
        Private _xml_intRangeCorrectionFactor(UBound(intRangeCorrectionFactor)) As Integer
        Public Property xml_Robot_IPAddress() As String
            Get
                Return Me._xml_Robot_IPAddress
            End Get
            Set(ByVal value As String)
                Me._xml_Robot_IPAddress = value
            End Set
        End Property
        Private _xml_Robot_IPAddress As String
        Public Property xml_Robot_Port() As Integer
            Get
                Return Me._xml_Robot_Port
            End Get
            Set(ByVal value As Integer)
                Me._xml_Robot_Port = value
            End Set
        End Property
        Private _xml_Robot_Port As Integer

        Public Property xml_sngBotDiameter() As Single
            Get
                Return Me._xml_sngBotDiameter
            End Get
            Set(ByVal value As Single)
                Me._xml_sngBotDiameter = value
            End Set
        End Property
        Private _xml_sngBotDiameter As Single

        Public Property xml_sngGridSize() As Single
            Get
                Return Me._xml_sngGridSize
            End Get
            Set(ByVal value As Single)
                Me._xml_sngGridSize = value
            End Set
        End Property
        Private _xml_sngGridSize As Single

        ''' <summary>
        ''' Like the other array getters, this returns the backing array itself, which LoadSettings
        ''' then assigns straight to the global.
        ''' </summary>
        Public Property xml_LandMark() As typeLandMark()
            Get
                Return Me._xml_LandMark
            End Get
            Set(ByVal value As typeLandMark())
                ' The loop bound comes from the global tlmLandMarkArray, not from value. So value
                ' must have at least that many elements, and the global's upper bound must not
                ' exceed 128.
                For intCount = 0 To UBound(tlmLandMarkArray)
                    _xml_LandMark(intCount) = value(intCount)
                Next
            End Set
        End Property
        ''' <summary>
        ''' 129 slots, indices 0 to 128.
        ''' </summary>
        Private _xml_LandMark(128) As typeLandMark

        Public Property xml_RangeLandMark() As typeLandMark()
            Get
                Return Me._xml_RangeLandMark
            End Get
            Set(ByVal value As typeLandMark())
                ' Same rule as the landmark setter, but bounded by the global
                ' tlm2DScanLandMarkArray.
                For intCount = 0 To UBound(tlm2DScanLandMarkArray)
                    _xml_RangeLandMark(intCount) = value(intCount)
                Next
            End Set
        End Property
        Private _xml_RangeLandMark(128) As typeLandMark

#Region "Options"

        Public Property xml_boolPCVoice() As Boolean
            Get
                Return Me._xml_boolPCVoice
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolPCVoice = value
            End Set
        End Property
        Private _xml_boolPCVoice As Boolean

        Public Property xml_boolShowMore() As Boolean
            Get
                Return Me._xml_boolShowMore
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolShowMore = value
            End Set
        End Property
        Private _xml_boolShowMore As Boolean

        Public Property xml_boolVerboseLogFile() As Boolean
            Get
                Return Me._xml_boolVerboseLogFile
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolVerboseLogFile = value
            End Set
        End Property
        Private _xml_boolVerboseLogFile As Boolean

        Public Property xml_boolEnableYRotation() As Boolean
            Get
                Return Me._xml_boolEnableYRotation
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolEnableYRotation = value
            End Set
        End Property
        Private _xml_boolEnableYRotation As Boolean

        Public Property xml_boolSimulatedMovement() As Boolean
            Get
                Return Me._xml_boolSimulatedMovement
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolSimulatedMovement = value
            End Set
        End Property
        Private _xml_boolSimulatedMovement As Boolean

        ''' <summary>
        ''' The mnu-prefixed properties store menu check states directly rather than copies of
        ''' globals.
        ''' </summary>
        Public Property xml_mnuEnableLocalRCC() As Boolean
            Get
                Return Me._xml_mnuEnableLocalRCC
            End Get
            Set(ByVal value As Boolean)
                Me._xml_mnuEnableLocalRCC = value
            End Set
        End Property
        Private _xml_mnuEnableLocalRCC As Boolean

        Public Property xml_mnuEnableGotAGlyph() As Boolean
            Get
                Return Me._xml_mnuEnableGotAGlyph
            End Get
            Set(ByVal value As Boolean)
                Me._xml_mnuEnableGotAGlyph = value
            End Set
        End Property
        Private _xml_mnuEnableGotAGlyph As Boolean

        Public Property xml_mnuEnableAVM() As Boolean
            Get
                Return Me._xml_mnuEnableAVM
            End Get
            Set(ByVal value As Boolean)
                Me._xml_mnuEnableAVM = value
            End Set
        End Property
        Private _xml_mnuEnableAVM As Boolean

        Public Property xml_mnuEnableLocalRR() As Boolean
            Get
                Return Me._xml_mnuEnableLocalRR
            End Get
            Set(ByVal value As Boolean)
                Me._xml_mnuEnableLocalRR = value
            End Set
        End Property
        Private _xml_mnuEnableLocalRR As Boolean

        Public Property xml_mnuEnableBotRCC() As Boolean
            Get
                Return Me._xml_mnuEnableBotRCC
            End Get
            Set(ByVal value As Boolean)
                Me._xml_mnuEnableBotRCC = value
            End Set
        End Property
        Private _xml_mnuEnableBotRCC As Boolean

        Public Property xml_boolViewLM() As Boolean
            Get
                Return Me._xml_boolViewLM
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolViewLM = value
            End Set
        End Property
        Private _xml_boolViewLM As Boolean

        Public Property xml_boolViewDebug() As Boolean
            Get
                Return Me._xml_boolViewDebug
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolViewDebug = value
            End Set
        End Property
        Private _xml_boolViewDebug As Boolean

        Public Property xml_boolEnableLocalizationWhileMoving() As Boolean
            Get
                Return Me._xml_boolEnableLocalizationWhileMoving
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolEnableLocalizationWhileMoving = value
            End Set
        End Property
        Private _xml_boolEnableLocalizationWhileMoving As Boolean

        Public Property xml_boolMute() As Boolean
            Get
                Return Me._xml_boolMute
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolMute = value
            End Set
        End Property
        Private _xml_boolMute As Boolean

        Public Property xml_boolER1Selected() As Boolean
            Get
                Return Me._xml_boolER1Selected
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolER1Selected = value
            End Set
        End Property
        Private _xml_boolER1Selected As Boolean

        Public Property xml_boolEnableBumperSwitches_ER1() As Boolean
            Get
                Return Me._xml_boolEnableBumperSwitches_ER1
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolEnableBumperSwitches_ER1 = value
            End Set
        End Property
        Private _xml_boolEnableBumperSwitches_ER1 As Boolean

        Public Property xml_boolEnableEvolutionIR_ER1() As Boolean
            Get
                Return Me._xml_boolEnableEvolutionIR_ER1
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolEnableEvolutionIR_ER1 = value
            End Set
        End Property
        Private _xml_boolEnableEvolutionIR_ER1 As Boolean


        Public Property xml_intEvolution_IR_Threshold() As Integer
            Get
                Return Me._xml_intEvolution_IR_Threshold
            End Get
            Set(ByVal value As Integer)
                Me._xml_intEvolution_IR_Threshold = value
            End Set
        End Property
        Private _xml_intEvolution_IR_Threshold As Integer

        Public Property xml_boolEnableRangerAveraging() As Boolean
            Get
                Return Me._xml_boolEnableRangerAveraging
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolEnableRangerAveraging = value
            End Set
        End Property
        Private _xml_boolEnableRangerAveraging As Boolean

        Public Property xml_boolRoboRealmBotSelected() As Boolean
            Get
                Return Me._xml_boolRoboRealmBotSelected
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolRoboRealmBotSelected = value
            End Set
        End Property
        Private _xml_boolRoboRealmBotSelected As Boolean

        Public Property xml_boolAllowRoboRealmToControlBot() As Boolean
            Get
                Return Me._xml_boolAllowRoboRealmToControlBot
            End Get
            Set(ByVal value As Boolean)
                Me._xml_boolAllowRoboRealmToControlBot = value
            End Set
        End Property
        Private _xml_boolAllowRoboRealmToControlBot As Boolean
#End Region

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to create the object in
        ''' LoadSettingsXml. The field initializers, which also size the backing arrays, run here as
        ''' well.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds a fully populated instance from explicit values. Array arguments are copied
        ''' element by element into the backing arrays rather than replacing them.
        ''' </summary>
        Public Sub New(ByVal _xml_tmcDock As typeMapCoordinate, ByVal _xml_intDockOrientation As Integer, ByVal _xml_intDockTriggerPC As Integer, ByVal _xml_boolDockBackIn As Boolean, ByVal _xml_sngDockTriggerBot As Single, ByVal _xml_sngKinectCalibrate As Single, ByVal _xml_sngKinectCurveAdjust As Single, ByVal _xml_ipKinectAddress As String, ByVal _xml_Robot_IPAddress As String, ByVal _xml_tmcScanVectorOffset As typeMapCoordinate, ByVal _xml_intNumberOfScanVectors As Integer, ByVal _xml_Robot_Port As Integer, ByVal _xml_sngLocalizationTime As Single, ByVal _xml_sngVelocityCorrectionFactor As Single, ByVal _xml_sngAngularVelocityCorrectionFactor As Single, ByVal _xml_sngBotLinearAcceleration As Single, ByVal _xml_sngBotLinearVelocity As Single, ByVal _xml_sngBotAngularVelocity As Single, ByVal _xml_sngBotAngularAcceleration As Single, ByVal _xml_sngUnusedSavedVariable As Single, ByVal _xml_strNewsURL As String, ByVal _xml_strWeatherURL As String, ByVal _xml_strPassword As String, ByVal _xml_sngBotDiameter As Single, ByVal _xml_sngCameraFOV As Single, ByVal _xml_ticCameraResolution As typeImageCoordinate, ByVal _xml_sngBotMovementAccuracy As Single, ByVal _xml_sngCameraOffset As Single, ByVal _xml_sngMaxTravel As Single, ByVal _xml_sngGridSize As Single, ByVal _xml_sngZoom As Single, ByVal _xml_sngVideoDelay As Single, ByVal _xml_strUnits As String, ByVal _xml_tbpBotPose As typeBotPose, ByVal _xml_intRangeCorrectionFactor() As Integer, ByVal _xml_LandMark() As typeLandMark, ByVal _xml_RangeLandMark() As typeLandMark, ByVal _xml_boolPCVoice As Boolean, ByVal _xml_boolShowMore As Boolean, ByVal _xml_boolVerboseLogFile As Boolean, ByVal _xml_boolEnableYRotation As Boolean, ByVal _xml_boolSimulatedMovement As Boolean, ByVal _xml_mnuEnableLocalRCC As Boolean, ByVal _xml_mnuEnableGotAGlyph As Boolean, ByVal _xml_mnuAVM As Boolean, ByVal _xml_mnuEnableLocalRR As Boolean, ByVal _xml_mnuEnableBotRCC As Boolean, ByVal _xml_boolViewLM As Boolean, ByVal _xml_boolViewDebug As Boolean, ByVal _xml_boolEnableLocalizationWhileMoving As Boolean, ByVal _xml_boolMute As Boolean, ByVal _xml_boolER1Selected As Boolean, ByVal _xml_boolEnableBumperSwitches_ER1 As Boolean, ByVal _xml_boolEnableEvolutionIR_ER1 As Boolean, ByVal _xml_intEvolution_IR_Threshold As Integer, ByVal _xml_boolEnableRangerAveraging As Boolean, ByVal _xml_boolRoboRealmBotSelected As Boolean, ByVal _xml_boolAllowRoboRealmToControlBot As Boolean)
            ' Any failing assignment is skipped, and the matching property keeps its default.
            On Error Resume Next
            xml_tmcDock = _xml_tmcDock
            xml_intDockOrientation = _xml_intDockOrientation
            xml_intDockTriggerPC = _xml_intDockTriggerPC
            xml_boolDockBackIn = _xml_boolDockBackIn
            xml_sngDockTriggerBot = _xml_sngDockTriggerBot
            xml_sngKinectCalibrate = _xml_sngKinectCalibrate
            xml_sngKinectCurveAdjust = _xml_sngKinectCurveAdjust
            xml_ipKinectAddress = _xml_ipKinectAddress
            xml_tmcScanVectorOffset = _xml_tmcScanVectorOffset
            xml_intNumberOfScanVectors = _xml_intNumberOfScanVectors
            xml_Robot_IPAddress = _xml_Robot_IPAddress
            xml_Robot_Port = _xml_Robot_Port
            xml_sngBotLinearAcceleration = _xml_sngBotLinearAcceleration
            xml_sngBotLinearVelocity = _xml_sngBotLinearVelocity
            xml_sngBotAngularVelocity = _xml_sngBotAngularVelocity
            xml_sngBotAngularAcceleration = _xml_sngBotAngularAcceleration
            xml_sngUnusedSavedVariable = _xml_sngUnusedSavedVariable
            xml_sngLocalizationTime = _xml_sngLocalizationTime
            xml_sngVelocityCorrectionFactor = _xml_sngVelocityCorrectionFactor
            xml_sngAngularVelocityCorrectionFactor = _xml_sngAngularVelocityCorrectionFactor
            ' An empty or Nothing URL is not assigned, so the property stays Nothing.
            If _xml_strNewsURL <> "" Then
                xml_strNewsURL = _xml_strNewsURL
            End If
            If _xml_strWeatherURL <> "" Then
                xml_strWeatherURL = _xml_strWeatherURL
            End If
            xml_strPassword = _xml_strPassword
            xml_sngBotDiameter = _xml_sngBotDiameter
            xml_sngCameraFOV = _xml_sngCameraFOV
            xml_ticCameraResolution = _xml_ticCameraResolution
            xml_sngBotMovementAccuracy = _xml_sngBotMovementAccuracy
            xml_sngCameraOffset = _xml_sngCameraOffset
            xml_sngMaxTravel = _xml_sngMaxTravel
            xml_sngZoom = _xml_sngZoom
            xml_sngVideoDelay = _xml_sngVideoDelay
            xml_sngGridSize = _xml_sngGridSize
            xml_strUnits = _xml_strUnits
            ' The pose is written field by field into the backing field, bypassing the property
            ' setter; only these four members are copied from the argument.
            With Me._xml_tbpBotPose
                .Location = _xml_tbpBotPose.Location
                .LocationUncertainty = _xml_tbpBotPose.LocationUncertainty
                .Orientation = _xml_tbpBotPose.Orientation
                .OrientationUncertainty = _xml_tbpBotPose.OrientationUncertainty
            End With
            ' No parameter carries range finders, so elements 1 to 14 are taken from the global
            ' trfRangeFinders.
            For intCount = 1 To 14
                xml_trfRangeFinders(intCount) = trfRangeFinders(intCount)
            Next
            ' Each loop runs to its argument's upper bound. If an argument is longer than its
            ' backing array, the out-of-range writes fail and are skipped, so the extra elements
            ' are dropped.
            For intCount = 0 To UBound(_xml_intRangeCorrectionFactor)
                xml_intRangeCorrectionFactor(intCount) = _xml_intRangeCorrectionFactor(intCount)
            Next
            For intCount = 0 To UBound(_xml_LandMark)
                xml_LandMark(intCount) = _xml_LandMark(intCount)
            Next
            For intCount = 0 To UBound(_xml_RangeLandMark)
                xml_RangeLandMark(intCount) = _xml_RangeLandMark(intCount)
            Next
            xml_boolPCVoice = _xml_boolPCVoice
            xml_boolShowMore = _xml_boolShowMore
            xml_boolVerboseLogFile = _xml_boolVerboseLogFile
            xml_boolEnableYRotation = _xml_boolEnableYRotation
            xml_boolSimulatedMovement = _xml_boolSimulatedMovement
            xml_mnuEnableLocalRCC = _xml_mnuEnableLocalRCC
            xml_mnuEnableGotAGlyph = _xml_mnuEnableGotAGlyph
            ' The AVM flag arrives under the parameter name _xml_mnuAVM, unlike the other menu
            ' flags.
            xml_mnuEnableAVM = _xml_mnuAVM
            xml_mnuEnableLocalRR = _xml_mnuEnableLocalRR
            xml_mnuEnableBotRCC = _xml_mnuEnableBotRCC
            xml_boolViewLM = _xml_boolViewLM
            xml_boolViewDebug = _xml_boolViewDebug
            xml_boolEnableLocalizationWhileMoving = _xml_boolEnableLocalizationWhileMoving
            xml_boolMute = _xml_boolMute
            xml_boolER1Selected = _xml_boolER1Selected
            xml_boolEnableBumperSwitches_ER1 = _xml_boolEnableBumperSwitches_ER1
            xml_boolEnableEvolutionIR_ER1 = _xml_boolEnableEvolutionIR_ER1
            xml_intEvolution_IR_Threshold = _xml_intEvolution_IR_Threshold
            xml_boolEnableRangerAveraging = _xml_boolEnableRangerAveraging
            xml_boolRoboRealmBotSelected = _xml_boolRoboRealmBotSelected
            xml_boolAllowRoboRealmToControlBot = _xml_boolAllowRoboRealmToControlBot
        End Sub

        ''' <summary>
        ''' Writes this object as XML to path. Errors are skipped one statement at a time, so a
        ''' failure is not reported back to SaveSettings.
        ''' </summary>
        Public Sub SaveSettingsXml(ByVal path As String)
            On Error Resume Next
            ' Me.GetType makes the serializer follow the runtime type of the instance.
            Dim serializer As New XmlSerializer(Me.GetType)

            ' FileMode.Create makes a new file or truncates an existing one. The Using block
            ' closes the stream even if serialization stops partway.
            Using writer As New FileStream(path, FileMode.Create)
                serializer.Serialize(writer, Me)
            End Using
        End Sub

        ''' <summary>
        ''' Reads a BotSettings from path. If the file is missing or the XML is malformed, the error
        ''' is skipped and the return value is never assigned, so the function returns Nothing.
        ''' </summary>
        Public Shared Function LoadSettingsXml(ByVal path As String) As BotSettings
            On Error Resume Next
            Dim serializer As New XmlSerializer(GetType(BotSettings))

            ' FileMode.Open requires the file to exist already; otherwise opening fails and the
            ' error is skipped.
            Using reader As New FileStream(path, FileMode.Open)
                ' The function name doubles as the return variable, and this assignment is the
                ' only place a result is set.
                LoadSettingsXml = CType(serializer.Deserialize(reader), BotSettings)
            End Using
        End Function
    End Class

End Module
