Imports System.Math
Imports Emgu.CV.Util

''' <summary>
''' Most routines here read program-wide settings such as sngGridSize, strUnits, tbpBotPose and
''' byteNavigationMap, so their results change with those values. Under On Error Resume Next, a
''' runtime error is skipped and the routine returns whatever was last assigned.
''' </summary>
Public Module modUtilities

    'delegate used to access sub on main thread
    Public Delegate Sub DelegateSubMainThread()

    ''' <summary>
    ''' These are running averages shared with ftnFindAvgPose across calls. They are kept as Double
    ''' so that rounding to whole grid cells only happens on the returned pose.
    ''' </summary>
    Private dblAvgPoseX As Double
    Private dblAvgPoseY As Double

    ''' <summary>
    ''' This function convert an angle to an equivalent angle of between 0 and 359.
    ''' For example, it converts 385 to 25.
    ''' </summary>
    Public Function ftnConvertTo360(ByVal intAngle As Int16) As Int16
        On Error Resume Next

        ' The result lies in 0..359. For example, 385 becomes 25 and -30 becomes 330. The number
        ' of loop passes grows with the size of the angle.
        Do While intAngle >= 360
            intAngle = intAngle - 360
        Loop
        Do While intAngle < 0
            intAngle = intAngle + 360
        Loop
        ftnConvertTo360 = intAngle

    End Function
    Public Function ftnConvertTo360(ByVal sngAngle As Single) As Single
        On Error Resume Next

        Do While sngAngle >= 360
            sngAngle = sngAngle - 360
        Loop
        Do While sngAngle < 0
            sngAngle = sngAngle + 360
        Loop
        ftnConvertTo360 = sngAngle

    End Function
    ''' <summary>
    ''' This function convert an angle to an equivalent angle of between -180 and 179.
    ''' For example, it converts 340 to -20.
    ''' </summary>
    Public Function ftnConvertTo180(ByVal intAngle As Int16) As Int16
        On Error Resume Next

        'ensure that angle lies between -180 and 179
        Do While intAngle >= 180
            ' The result lies in -180..179. For example, 180 becomes -180 and -181 becomes 179.
            intAngle = intAngle - 360
        Loop
        Do While intAngle < -180
            intAngle = intAngle + 360
        Loop
        If intAngle = 360 Then intAngle = 0
        ftnConvertTo180 = intAngle

    End Function
    Public Function ftnConvertTo180(ByVal sngAngle As Single) As Single
        On Error Resume Next

        'ensure that angle lies between -180 and 179
        Do While sngAngle >= 180
            sngAngle = sngAngle - 360
        Loop
        Do While sngAngle < -180
            sngAngle = sngAngle + 360
        Loop
        If sngAngle = 360 Then sngAngle = 0
        ftnConvertTo180 = sngAngle

    End Function
    ''' <summary>
    ''' This function calculates the distance in map units between two map locations.
    ''' </summary>
    Public Function ftnDistanceBetweenLocations(ByVal tmcLocation1 As typeMapCoordinate, ByVal tmcLocation2 As typeMapCoordinate) As Single

        'return distance between locations
        ftnDistanceBetweenLocations = CSng(Sqrt((tmcLocation2.X - tmcLocation1.X) ^ 2 _
            + (tmcLocation2.Y - tmcLocation1.Y) ^ 2) * sngGridSize)

    End Function
    ''' <summary>
    ''' This functions converts a distance measured in map unit to inches or cm.
    ''' </summary>
    Public Function ftnMapUnitsToInches(ByVal sngDistanceInMapUnits As Single) As Single
        On Error Resume Next
        ' Only "inch" means map units are inches here. Any other value treats them as centimetres,
        ' so 254 becomes 100.
        If strUnits = "inch" Then
            ftnMapUnitsToInches = sngDistanceInMapUnits
        Else
            ftnMapUnitsToInches = sngDistanceInMapUnits / 2.54
        End If
    End Function
    Public Function ftnMapUnitsToCm(ByVal sngDistanceInMapUnits As Single) As Single
        On Error Resume Next
        ' Only "cm" means map units are centimetres here. Any other value treats them as inches,
        ' so 10 becomes 25.4.
        If strUnits = "cm" Then
            ftnMapUnitsToCm = sngDistanceInMapUnits
        Else
            ftnMapUnitsToCm = sngDistanceInMapUnits * 2.54
        End If
    End Function
    ''' <summary>
    ''' This function converts a distance in inches or cm to map units.
    ''' </summary>
    Public Function ftnInchesToMapUnits(ByVal sngDistanceInInches As Single) As Single
        On Error Resume Next
        ' The argument is in inches. In cm mode, 10 inches becomes 25.4 map units.
        If strUnits = "cm" Then
            ftnInchesToMapUnits = sngDistanceInInches * 2.54
        Else
            ftnInchesToMapUnits = sngDistanceInInches
        End If
    End Function
    Public Function ftnCmToMapUnits(ByVal sngDistanceInCm As Single) As Single
        On Error Resume Next
        ' The argument is in centimetres. In inch mode, 25.4 cm becomes 10 map units.
        If strUnits = "cm" Then
            ftnCmToMapUnits = sngDistanceInCm
        Else
            ftnCmToMapUnits = sngDistanceInCm / 2.54
        End If
    End Function
    ''' <summary>
    ''' This sub is used to pause program execution for a number of millseconds using
    ''' DoEvents to allow processing of pending events.
    ''' </summary>
    Public Sub subWait(ByVal intMillseconds As Integer)
        On Error Resume Next

        ' Being local, the end time belongs to this call alone.
        Dim dtEndTime As DateTime

        ' The deadline is fixed once per call. Because the loop tests at its end, a zero or
        ' negative wait still pumps events once.
        dtEndTime = Now
        dtEndTime = dtEndTime.AddMilliseconds(intMillseconds)
        ' On the main thread this loop polls without sleeping. The wait ends early when
        ' boolShutDown is set.
        Do
            If GotABotClass.InvokeRequired Then
                Call subDoEventsOnMainThread()
            Else
                Call subDoEventsIfMainThread()
            End If
        Loop Until Now > dtEndTime Or boolShutDown


    End Sub
    ''' <summary>
    ''' This sub modifies a map coordinates to remove the possibility of array bounds exceptions.
    ''' </summary>
    Public Sub subCheckMapArrayLimits(ByRef intX As Int16, ByRef intY As Int16)
        On Error Resume Next

        ' Coordinates are clamped to LBound..UBound-1 in each dimension, so the last index is
        ' never returned. For example, on a 0..500 map an X of 600 becomes 499. Dimension 1 is X
        ' and dimension 2 is Y.
        If intY < LBound(byteNavigationMap, 2) Then intY = LBound(byteNavigationMap, 2)
        If intY >= UBound(byteNavigationMap, 2) Then intY = UBound(byteNavigationMap, 2) - 1
        If intX < LBound(byteNavigationMap, 1) Then intX = LBound(byteNavigationMap, 1)
        If intX >= UBound(byteNavigationMap, 1) Then intX = UBound(byteNavigationMap, 1) - 1

    End Sub
    Public Function ftnCheckMapArrayLimits(ByVal tmcMapCoordinate As typeMapCoordinate) As typeMapCoordinate
        On Error Resume Next

        ' This works on a copy of the coordinate, so the caller's value is unchanged.
        ftnCheckMapArrayLimits = tmcMapCoordinate
        With ftnCheckMapArrayLimits
            If .Y < LBound(byteNavigationMap, 2) Then .Y = LBound(byteNavigationMap, 2)
            If .Y >= UBound(byteNavigationMap, 2) Then .Y = UBound(byteNavigationMap, 2) - 1
            If .X < LBound(byteNavigationMap, 1) Then .X = LBound(byteNavigationMap, 1)
            If .X >= UBound(byteNavigationMap, 1) Then .X = UBound(byteNavigationMap, 1) - 1
        End With

    End Function
    ''' <summary>
    ''' This function returns the local IP Address as a string.
    ''' </summary>
    Public Function ftnGetLocalIPAddress() As String
        Dim objHostEntry As System.Net.IPHostEntry

        ' There is no error trap here, so a DNS failure or an empty address list raises to the
        ' caller. The first address may be IPv6.
        objHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
        ftnGetLocalIPAddress = CType(objHostEntry.AddressList.GetValue(0), System.Net.IPAddress).ToString

    End Function
    ''' <summary>
    ''' These functions test whether two angles are within a given uncertainty of each other.
    ''' </summary>
    Public Function ftnAnglesWithinUncertainty(ByVal intAngle1 As Int16, _
            ByVal intAngle2 As Int16, ByVal intMaxDifference As Int16) As Boolean
        On Error Resume Next

        ' Both angles are wrapped and their difference is brought into -180..179 before comparing.
        ' For example, 350 and 10 differ by 20.
        If Abs(ftnConvertTo180(ftnConvertTo360(intAngle1) - ftnConvertTo360(intAngle2))) <= intMaxDifference _
            Then Return True
        If Abs(ftnConvertTo180(Abs(ftnConvertTo180(intAngle1)) - ftnConvertTo180(intAngle2))) <= intMaxDifference _
            Then Return True
        Return False

    End Function
    Public Function ftnAnglesWithinUncertainty(ByVal sngAngle1 As Single, _
            ByVal sngAngle2 As Single, ByVal sngMaxDifference As Single) As Boolean
        On Error Resume Next

        ' Fractional degrees are rounded to whole degrees before the first test.
        If Abs(ftnConvertTo180(ftnConvertTo360(CType(sngAngle1, Int16)) - ftnConvertTo360(CType(sngAngle2, Int16)))) <= sngMaxDifference _
            Then Return True
        If Abs(ftnConvertTo180(CType(Abs(ftnConvertTo180(sngAngle1)), Int16) - ftnConvertTo180(CType(sngAngle2, Int16)))) <= sngMaxDifference _
            Then Return True
        Return False

    End Function
    ''' <summary>
    ''' This function tests whether an orientation is pointing to the right of the field of view.
    ''' </summary>
    Public Function ftnOrientationPointsRight(ByVal intAngle As Int16) As Boolean

        intAngle = ftnConvertTo360(intAngle)
        ' Exactly 90 and 270 count as not pointing right.
        Return intAngle < 90 Or intAngle > 270

    End Function
    Public Function ftnOrientationPointsRight(ByVal sngAngle As Single) As Boolean

        sngAngle = ftnConvertTo360(sngAngle)
        Return sngAngle < 90 Or sngAngle > 270

    End Function
    ''' <summary>
    ''' This function returns the angle of a line from p1 to p2.
    ''' In other words, if you are at point p1 and are given a compass pointing in the same direction
    ''' as the x axis of you coordinates frame, and you hold the compass in the palm of your hand
    ''' and rotate it until it is pointing at point p2, you know the angle between p1 and p2.
    ''' </summary>
    Public Function ftnP1ToP2Angle(ByVal tmcP1 As typeMapCoordinate, ByVal tmcP2 As typeMapCoordinate) As Single
        On Error Resume Next

        ' A vertical line gives 90 before the Y test, so a point straight below becomes 270. A
        ' point equal to P1 gives 90.
        If tmcP1.X = tmcP2.X Then
            ftnP1ToP2Angle = 90
        Else
            ' The arctangent of the absolute slope gives a 0..90 angle, which is then mirrored
            ' into the right quadrant. Map Y points down, so a P2 above P1 gives 0..180. For
            ' example, P2 one cell left and one cell up gives 135.
            ftnP1ToP2Angle = ftnRadianToDegree(Atan(Abs(tmcP1.Y - tmcP2.Y) _
                    / Abs(tmcP1.X - tmcP2.X)))
            If tmcP1.X > tmcP2.X Then
                ftnP1ToP2Angle = 180 - ftnP1ToP2Angle
            End If
        End If
        If tmcP1.Y < tmcP2.Y Then
            ftnP1ToP2Angle = 360 - ftnP1ToP2Angle
        End If
        ' Adding 0.01 before wrapping means a line due right returns 0.01 rather than 0.
        ftnP1ToP2Angle = ftnConvertTo360(CSng(ftnP1ToP2Angle + 0.01))

    End Function
    ''' <summary>
    ''' This functions returns the angle the bot must turn to move from one location to its neighbor.
    ''' </summary>
    Public Function ftnAngleOfTurn(ByVal tmcCurrentLocation As typeMapCoordinate, _
            ByVal tmcNextLocation As typeMapCoordinate) As Int16
        On Error Resume Next

        Dim boolBotMoveLimited As Boolean = False

        ' When the bot is not moving, it is turned toward the lowest-cost neighbour instead.
        If tmcCurrentLocation.X = tmcNextLocation.X And tmcCurrentLocation.Y = tmcNextLocation.Y Then
            'if current and next locations are the same, the bot isn't moving, and just needs to face the NextPoint
            '   Find the best neighbor and face him so that the Bot is oriented in the best direction for
            '   starting out.
            ftnAngleOfTurn = CShort(ftnP1ToP2Angle(tmcCurrentLocation, _
                ftnFindLowestCostNeighbor(tmcCurrentLocation, boolBotMoveLimited)) - tbpBotPose.Orientation)
        Else
            ftnAngleOfTurn = CShort(ftnP1ToP2Angle(tmcCurrentLocation, tmcNextLocation) - tbpBotPose.Orientation)
        End If
        ' The turn is returned in 0..359. For example, a heading of 10 from an orientation of 350
        ' gives -340, which becomes 20.
        ftnAngleOfTurn = ftnConvertTo360(ftnAngleOfTurn)

    End Function
    ''' <summary>
    ''' This function calculates the difference between two angles and correctly adjusts it so
    ''' that it is between -180 and + 179 degrees.
    ''' </summary>
    Public Function ftnAngleDifference(ByVal intAngle1 As Int16, ByVal intAngle2 As Int16) As Int16

        ftnAngleDifference = intAngle1 - intAngle2
        ftnAngleDifference = ftnConvertTo180(ftnAngleDifference)

    End Function
    Public Function ftnAngleDifference(ByVal sngAngle1 As Single, ByVal sngAngle2 As Single) As Single

        ftnAngleDifference = sngAngle1 - sngAngle2
        ftnAngleDifference = ftnConvertTo180(ftnAngleDifference)

    End Function
    Public Function ftnDegreeToRadian(ByVal sngDegress As Single) As Single

        ' 57.29578 is 180 / π.
        ftnDegreeToRadian = CSng(sngDegress / 57.29578)

    End Function
    Public Function ftnRadianToDegree(ByVal sngRadians As Single) As Single

        ftnRadianToDegree = CSng(sngRadians * 57.29578)

    End Function
    ''' <summary>
    ''' This function uses trignometry to calculate the location of a point given the starting point,
    ''' the angle, and the distance.
    ''' </summary>
    ''' <param name="tmcStartingLocation">The tmc coordinates of the starting point.</param>
    ''' <param name="sngAngle">The angle to the new point.</param>
    ''' <param name="sngDistance">The distance to the point.</param>
    ''' <returns>Returns tmc which is a Structure typeMapCoordinate 
    ''' which is the x and y coordinate of the point.</returns>
    ''' <remarks>The angle is measured assuming the map x axis points to the right and the y axis
    ''' points down.  So 0 degrees is to the right, 90 degrees is up, etc.</remarks>
    Public Function ftnLocationFromLocation(ByVal tmcStartingLocation As typeMapCoordinate, _
            ByVal sngAngle As Single, _
            ByVal sngDistance As Single) As typeMapCoordinate
        On Error Resume Next

        ' Map Y grows downward, so the sine is negated and 90 degrees moves up the map. Dividing
        ' by sngGridSize converts map units to cells, with rounding. For example, 30 units at 0
        ' degrees on a grid of 6 moves X by 5.
        ftnLocationFromLocation.X = CShort(sngDistance * Cos(ftnDegreeToRadian(sngAngle)) / sngGridSize)
        ftnLocationFromLocation.Y = CShort(sngDistance * -Sin(ftnDegreeToRadian(sngAngle)) / sngGridSize)
        ftnLocationFromLocation.X = ftnLocationFromLocation.X + tmcStartingLocation.X
        ftnLocationFromLocation.Y = ftnLocationFromLocation.Y + tmcStartingLocation.Y
        ftnLocationFromLocation = ftnCheckMapArrayLimits(ftnLocationFromLocation)

    End Function
    Public Function ftnLocationFromBot(ByVal sngRelativeAngle As Single, ByVal sngDistance As Single _
            ) As typeMapCoordinate
        On Error Resume Next

        'This function returns the map point given the coordinates of the current point, the relative
        'angle, and the distance.

        Static sngAbsoluteAngle As Single
        ' The relative angle is added to the current bot orientation, and the sum is wrapped to
        ' -180..179.
        sngAbsoluteAngle = ftnConvertTo180(tbpBotPose.Orientation + sngRelativeAngle)
        ftnLocationFromBot.X = CShort(sngDistance * Cos(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromBot.Y = CShort(sngDistance * -Sin(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromBot.X = ftnLocationFromBot.X + tbpBotPose.Location.X
        ftnLocationFromBot.Y = ftnLocationFromBot.Y + tbpBotPose.Location.Y
        ftnLocationFromBot = ftnCheckMapArrayLimits(ftnLocationFromBot)

    End Function

    Public Function ftnLocationFromPossibleBotPose(ByVal tbpEstimatedPose As typeBotPose, _
            ByVal tmcOffset As typeMapCoordinate) As typeMapCoordinate
        On Error Resume Next

        ftnLocationFromPossibleBotPose.X = CShort(tbpEstimatedPose.Location.X _
            + tmcOffset.X * Cos(ftnDegreeToRadian(tbpEstimatedPose.Orientation)) / sngGridSize _
            - tmcOffset.Y * Sin(ftnDegreeToRadian(tbpEstimatedPose.Orientation)) / sngGridSize)
        ftnLocationFromPossibleBotPose.Y = CShort(tbpEstimatedPose.Location.Y _
            - tmcOffset.Y * Cos(ftnDegreeToRadian(tbpEstimatedPose.Orientation)) / sngGridSize _
            - tmcOffset.X * Sin(ftnDegreeToRadian(tbpEstimatedPose.Orientation)) / sngGridSize)
        ftnLocationFromPossibleBotPose = ftnCheckMapArrayLimits(ftnLocationFromPossibleBotPose)

    End Function
    Public Function ftnLocationFromPossibleBotPose(ByVal tbpEstimatedPose As typeBotPose, _
            ByVal trvRangeVector As typeRangeVector) As typeMapCoordinate
        On Error Resume Next

        'This function returns the map point given a bots pose and a range and angle.

        Static sngAbsoluteAngle As Single
        sngAbsoluteAngle = ftnConvertTo180(tbpEstimatedPose.Orientation + trvRangeVector.sngAngle)
        ftnLocationFromPossibleBotPose.X = CShort(trvRangeVector.sngRange * Cos(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotPose.Y = CShort(trvRangeVector.sngRange * -Sin(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotPose.X = ftnLocationFromPossibleBotPose.X + tbpEstimatedPose.Location.X
        ftnLocationFromPossibleBotPose.Y = ftnLocationFromPossibleBotPose.Y + tbpEstimatedPose.Location.Y
        ftnLocationFromPossibleBotPose = ftnCheckMapArrayLimits(ftnLocationFromPossibleBotPose)

    End Function
    Public Function ftnLocationFromPossibleBotPose(ByVal tbpEstimatedPose As typeBotPose, _
            ByVal sngRelativeAngle As Single, ByVal sngDistance As Single) As typeMapCoordinate
        On Error Resume Next

        'This function returns the map point given a bots pose given a range and angle.

        Static sngAbsoluteAngle As Single
        sngAbsoluteAngle = ftnConvertTo180(tbpEstimatedPose.Orientation + sngRelativeAngle)
        ftnLocationFromPossibleBotPose.X = CShort(sngDistance * Cos(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotPose.Y = CShort(sngDistance * -Sin(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotPose.X = ftnLocationFromPossibleBotPose.X + tbpEstimatedPose.Location.X
        ftnLocationFromPossibleBotPose.Y = ftnLocationFromPossibleBotPose.Y + tbpEstimatedPose.Location.Y
        ftnLocationFromPossibleBotPose = ftnCheckMapArrayLimits(ftnLocationFromPossibleBotPose)

    End Function

    Public Function ftnLocationFromPossibleBotLocation(ByVal tmcMapLocation As typeMapCoordinate, _
            ByVal tmcOffset As typeMapCoordinate) As typeMapCoordinate
        On Error Resume Next

        ftnLocationFromPossibleBotLocation.X = CShort(tmcMapLocation.X _
            + tmcOffset.X * Cos(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize _
            - tmcOffset.Y * Sin(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize)
        ftnLocationFromPossibleBotLocation.Y = CShort(tmcMapLocation.Y _
            - tmcOffset.Y * Cos(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize _
            - tmcOffset.X * Sin(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize)
        ftnLocationFromPossibleBotLocation = ftnCheckMapArrayLimits(ftnLocationFromPossibleBotLocation)

    End Function
    Public Function ftnLocationFromPossibleBotLocation(ByVal tmcMapLocation As typeMapCoordinate, _
            ByVal trvRangeVector As typeRangeVector) As typeMapCoordinate
        On Error Resume Next

        'This function returns the map point given a bots pose and a range and angle.

        Static sngAbsoluteAngle As Single
        sngAbsoluteAngle = ftnConvertTo180(tbpBotPose.Orientation + trvRangeVector.sngAngle)
        ftnLocationFromPossibleBotLocation.X = CShort(trvRangeVector.sngRange _
            * Cos(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotLocation.Y = CShort(trvRangeVector.sngRange _
            * -Sin(ftnDegreeToRadian(sngAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotLocation.X = ftnLocationFromPossibleBotLocation.X + tmcMapLocation.X
        ftnLocationFromPossibleBotLocation.Y = ftnLocationFromPossibleBotLocation.Y + tmcMapLocation.Y
        ftnLocationFromPossibleBotLocation = ftnCheckMapArrayLimits(ftnLocationFromPossibleBotLocation)

    End Function
    Public Function ftnLocationFromPossibleBotLocation(ByVal tmcMapLocation As typeMapCoordinate, _
            ByVal trvRangeVector As typeRangeVector, ByVal intBotOrientation As Int16) As typeMapCoordinate
        On Error Resume Next

        'This function returns the map point given a bots pose and a range and angle.

        Static intAbsoluteAngle As Int16
        ' The absolute angle is stored in an Int16, so it is rounded to whole degrees.
        intAbsoluteAngle = ftnConvertTo180(intBotOrientation + trvRangeVector.sngAngle)
        ftnLocationFromPossibleBotLocation.X = CShort(trvRangeVector.sngRange _
            * Cos(ftnDegreeToRadian(intAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotLocation.Y = CShort(trvRangeVector.sngRange _
            * -Sin(ftnDegreeToRadian(intAbsoluteAngle)) / sngGridSize)
        ftnLocationFromPossibleBotLocation.X = ftnLocationFromPossibleBotLocation.X + tmcMapLocation.X
        ftnLocationFromPossibleBotLocation.Y = ftnLocationFromPossibleBotLocation.Y + tmcMapLocation.Y
        ftnLocationFromPossibleBotLocation = ftnCheckMapArrayLimits(ftnLocationFromPossibleBotLocation)

    End Function
    ''' <summary>
    ''' With equal values the first is returned. With NaN in either value, the comparison is false
    ''' and the first is returned.
    ''' </summary>
    Public Function ftnMinValue(ByVal sngVariable1 As Single, ByVal sngVariable2 As Single) As Single

        'Returns the minimum of two values
        If sngVariable1 > sngVariable2 Then
            Return sngVariable2
        Else
            Return sngVariable1
        End If

    End Function
    Public Function ftnMaxValue(ByVal sngVariable1 As Single, ByVal sngVariable2 As Single) As Single
        On Error Resume Next

        'Returns the maximum of two values
        If sngVariable1 > sngVariable2 Then
            ftnMaxValue = sngVariable1
        Else
            ftnMaxValue = sngVariable2
        End If

    End Function
    ''' <summary>
    ''' This function uses the current bot pose and the offset of a point, measured in coordinates relative
    ''' to the bot to calculate its map location.
    ''' </summary>
    Public Function ftnBotOffsetLocation(ByVal tmcOffset As typeMapCoordinate) As typeMapCoordinate
        On Error Resume Next

        ' The offset is in map units relative to the bot: X is ahead of the bot and Y is to its
        ' left. It is rotated by the orientation and then scaled to cells.
        ftnBotOffsetLocation.X = CShort(tbpBotPose.Location.X _
            + tmcOffset.X * Cos(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize _
            - tmcOffset.Y * Sin(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize)
        ftnBotOffsetLocation.Y = CShort(tbpBotPose.Location.Y _
            - tmcOffset.Y * Cos(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize _
            - tmcOffset.X * Sin(ftnDegreeToRadian(tbpBotPose.Orientation)) / sngGridSize)
        ftnBotOffsetLocation = ftnCheckMapArrayLimits(ftnBotOffsetLocation)

    End Function
    ''' <summary>
    ''' This function returns true if two map locations are equal, false otherwise.
    ''' </summary>
    Public Function ftnMapLocationsEqual(ByVal tmcLocation1 As typeMapCoordinate, _
            ByVal tmcLocation2 As typeMapCoordinate) As Boolean
        'check if the two locations have the same coordinates.

        If tmcLocation1.X = tmcLocation2.X And tmcLocation1.Y = tmcLocation2.Y Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function ftnConvertToTMC(ByVal intX As Int16, ByVal intY As Int16) As typeMapCoordinate

        ftnConvertToTMC.X = intX
        ftnConvertToTMC.Y = intY

    End Function
    Public Function ftnConvertToTMC(ByVal intX As Integer, ByVal intY As Integer) As typeMapCoordinate

        ftnConvertToTMC.X = intX
        ftnConvertToTMC.Y = intY

    End Function

    Public Function ftnGreyToColor(byteIntensity As Byte) As System.Drawing.Color
        On Error Resume Next

        ' Equal red, green and blue give grey: 0 is black and 255 is white.
        Return System.Drawing.ColorTranslator.FromOle(RGB(byteIntensity, byteIntensity, byteIntensity))

    End Function
    ''' <summary>
    ''' This function returns an estimate the uncertainty of a botpose in square inches.
    ''' </summary>
    Public Function ftnPoseUncertaintyFactor(ByVal tbpPose As typeBotPose) As Int32
        On Error Resume Next

        ' For example, uncertainties of 2 and 3 cells in inch mode, a grid size of 6 and 10
        ' degrees give 5 × 6 × 10 = 300.
        ftnPoseUncertaintyFactor = CInt(ftnMapUnitsToInches(tbpPose.LocationUncertainty.X _
            + tbpPose.LocationUncertainty.Y) * sngGridSize * tbpPose.OrientationUncertainty)

    End Function
    ''' <summary>
    ''' This function forces the uncertainties in a pose to be no smaller tha a specific value.
    ''' </summary>
    Public Function ftnMinPoseUncertainty(ByVal tbpPoseIn As typeBotPose) As typeBotPose
        On Error Resume Next

        ftnMinPoseUncertainty = tbpPoseIn

        With ftnMinPoseUncertainty
            ' The floor is 10 degrees and 10 inches, converted to cells. For example, in inch mode
            ' with a grid size of 2, the floor is 5 cells.
            If tbpPoseIn.OrientationUncertainty < 10 Then .OrientationUncertainty = 10
            If tbpPoseIn.LocationUncertainty.Y < ftnInchesToMapUnits(10) / sngGridSize _
                    Then .LocationUncertainty.Y = ftnInchesToMapUnits(10) / sngGridSize
            If tbpPoseIn.LocationUncertainty.X < ftnInchesToMapUnits(10) / sngGridSize _
                    Then .LocationUncertainty.X = ftnInchesToMapUnits(10) / sngGridSize
        End With

    End Function
    ''' <summary>
    ''' This function calculates the range between a landmark and the bot correcting the pose
    ''' for the height of the object above the floor.
    ''' </summary>
    ''' <param name="tlmLandMark">The landmark type in the landmark database.</param>
    ''' <param name="tirLandMark">The recognized landmark.</param>
    ''' <returns>The corrected range.</returns>
    Public Function ftnRangeCorrectForHeight(ByVal tlmLandMark As typeLandMark, _
            ByVal tirLandMark As typeImageRecognized) As Single
        On Error Resume Next

        ftnRangeCorrectForHeight = tirLandMark.Range
        ' A height of zero leaves the range unchanged. Otherwise the floor distance follows from
        ' Pythagoras: a range of 50 and a height of 30 give 40. A height greater than the range
        ' makes Sqrt return NaN.
        If tlmLandMark.intLandMarkHeight <> 0 Then
            ftnRangeCorrectForHeight = CSng(Sqrt(tirLandMark.Range * tirLandMark.Range _
                    - tlmLandMark.intLandMarkHeight * tlmLandMark.intLandMarkHeight))
        End If

    End Function
    ''' <summary>
    ''' This function averages a newly estimated Bot Pose with and existing averaged pose.
    ''' </summary>
    Public Function ftnFindAvgPose(ByVal tbpAveragePose As typeBotPose, _
                                   ByVal tbpNewEstimatedPose As typeBotPose, _
                                   ByRef intPosesAveraged As Int16) As typeBotPose
        On Error Resume Next

        Static tbpAvgPose As typeBotPose
        Static sngPrevWeight As Single, sngNewWeight As Single

        'find the relative weights for the new and old pose
        sngNewWeight = (tbpAveragePose.LocationUncertainty.X + tbpAveragePose.LocationUncertainty.Y) _
                       / (tbpNewEstimatedPose.LocationUncertainty.X + tbpNewEstimatedPose.LocationUncertainty.Y)
        'never give more than a weight of one
        If sngNewWeight > 1 Then sngNewWeight = 1

        'The first pose is the average pose
        intPosesAveraged += 1
        ' The counter is passed ByRef and goes up by one on every call. The caller starts a fresh
        ' average by resetting it to 0; only the first call seeds the running sums from
        ' tbpAveragePose.
        If intPosesAveraged = 1 Then
            dblAvgPoseX = tbpAveragePose.Location.X
            dblAvgPoseY = tbpAveragePose.Location.Y
        End If

        ' sngPrevWeight is chosen so that the two weights add up to intPosesAveraged + 1, which is
        ' the divisor used below. For example, with one earlier pose and a new weight of 0.5, the
        ' old value gets 1.5 and the new one 0.5: an average X of 10 and a new X of 14 give (15 +
        ' 7) / 2 = 11.
        sngPrevWeight = intPosesAveraged + 1 - sngNewWeight

        'average the two estimates
        dblAvgPoseX = ((dblAvgPoseX * sngPrevWeight) + (tbpNewEstimatedPose.Location.X * sngNewWeight)) _
                     / (intPosesAveraged + 1)
        dblAvgPoseY = ((dblAvgPoseY * sngPrevWeight) + (tbpNewEstimatedPose.Location.Y * sngNewWeight)) _
                     / (intPosesAveraged + 1)

        'don't let the decimal place go to the output pose
        tbpAvgPose.Location.X = CShort(Int(dblAvgPoseX + 0.5))
        ' Adding 0.5 before Int rounds halves upward, so 10.5 becomes 11.
        tbpAvgPose.Location.Y = CShort(Int(dblAvgPoseY + 0.5))
        ' The location is clamped before ftnInWall so that the map lookup stays inside the array.
        tbpAvgPose.Location = ftnCheckMapArrayLimits(tbpAvgPose.Location)
        ' If the rounded average lands in a wall, the location of the old average pose is
        ' returned. The running sums above still include the new pose.
        If ftnInWall(tbpAvgPose.Location) Then
            tbpAvgPose.Location = tbpAveragePose.Location
        End If

        'average the two orientations
        tbpAveragePose.Orientation = ftnConvertTo360(tbpAveragePose.Orientation)
        tbpNewEstimatedPose.Orientation = ftnConvertTo360(tbpNewEstimatedPose.Orientation)
        ' When the average points right, both angles are averaged in the -180..179 range so the
        ' wrap at 0 does no harm. For example, 350 and 10 with equal weights become -10 and 10,
        ' which average to 0 and not to 180.
        If ftnOrientationPointsRight(tbpAveragePose.Orientation) Then
            tbpAvgPose.Orientation = CShort(ftnConvertTo360(((ftnConvertTo180(tbpAveragePose.Orientation) * sngPrevWeight) _
                    + (ftnConvertTo180(tbpNewEstimatedPose.Orientation) * sngNewWeight)) _
                    / (intPosesAveraged + 1)))
        Else
            ' When the average points left, angles near 180 do not straddle the wrap, so averaging
            ' in 0..359 works. For example, 170 and 190 give 180.
            tbpAvgPose.Orientation = CShort(ftnConvertTo360(((tbpAveragePose.Orientation * sngPrevWeight) _
                    + (ftnConvertTo360(tbpNewEstimatedPose.Orientation) * sngNewWeight)) _
                    / (intPosesAveraged + 1)))
        End If

        'average the two orientation uncertainties
        tbpAvgPose.OrientationUncertainty = CShort(ftnConvertTo360(((tbpAveragePose.OrientationUncertainty * sngPrevWeight) _
                + (tbpNewEstimatedPose.OrientationUncertainty * sngNewWeight)) _
                / (intPosesAveraged + 1)))

        'average the two distance uncertainties
        tbpAvgPose.LocationUncertainty.X = CShort(((tbpAveragePose.LocationUncertainty.X * sngPrevWeight) + _
                (tbpNewEstimatedPose.LocationUncertainty.X * sngNewWeight)) / (intPosesAveraged + 1))
        tbpAvgPose.LocationUncertainty.Y = CShort(((tbpAveragePose.LocationUncertainty.Y * sngPrevWeight) + _
                (tbpNewEstimatedPose.LocationUncertainty.Y * sngNewWeight)) / (intPosesAveraged + 1))

        ' The minimum uncertainties are applied last, after all averaging.
        ftnFindAvgPose = ftnMinPoseUncertainty(tbpAvgPose)

    End Function
    ''' <summary>
    ''' This function checks to see if  a string contains a valid IP Address.
    ''' </summary>
    Public Function ftnIsValidIP(ByVal addr As String) As Boolean
        On Error Resume Next

        ftnIsValidIP = False

        'create our match pattern
        Dim pattern As String = _
            "^([1-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])(\.([0-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])){3}$"
        'create our Regular Expression object
        Dim check As New System.Text.RegularExpressions.Regex(pattern)
        'check to make sure an ip address was provided
        If addr = "" Then
            'no address provided so return false
            ftnIsValidIP = False
        Else
            'address provided so use the IsMatch Method
            '    of the Regular Expression object
            ftnIsValidIP = check.IsMatch(addr, 0)
            'if not valid IP then return false to the calling 
            '   method
            If Not ftnIsValidIP Then MsgBox("invalid IP address")
        End If

    End Function
    ''' <summary>
    ''' This function returns True if any of the visual recognizers (other than text or sound) are
    ''' enabled.
    ''' </summary>
    Public Function ftnVisualRecognizerEnabled() As Boolean

        Return boolEnableBotRCC Or boolEnableLocalRCC Or boolEnableLocalRR _
            Or boolEnableGotAGlyph Or boolEnableAVM

    End Function
    Public Sub subFindStartEndAngles(ByVal tbpEstimatedPose As typeBotPose, _
                                     ByRef intStartAngle As Int16, ByRef intEndAngle As Int16)
        On Error Resume Next

        'find the start and end angle for mapping a feature
        'Find the angle limits of the feature, using range limits

        'Estimate start and end of feature.  Put them between -180 and +179 if the orientation
        'points to the right of the bot and 0 to 359 if it points left.
        If ftnOrientationPointsRight(tbpEstimatedPose.Orientation) Then
            'if orientation of field of view points right, force the angles to fall between
            '-180 and + 180
            intStartAngle = ftnConvertTo180(tbpEstimatedPose.Orientation - tbpEstimatedPose.OrientationUncertainty)
            ' For example, an orientation of 10 with an uncertainty of 30 gives -20 and 40 on the
            ' right-hand branch.
            intEndAngle = ftnConvertTo180(tbpEstimatedPose.Orientation + tbpEstimatedPose.OrientationUncertainty)
        Else
            'if orientation of field of view points left, force the angles to fall between
            '0 and + 359
            intStartAngle = ftnConvertTo360(tbpEstimatedPose.Orientation - tbpEstimatedPose.OrientationUncertainty)
            ' For example, an orientation of 180 with an uncertainty of 30 gives 150 and 210 here.
            intEndAngle = ftnConvertTo360(tbpEstimatedPose.Orientation + tbpEstimatedPose.OrientationUncertainty)
        End If

        'if the starting angle is less than the end angle but the uncertainty width is greater
        'than the difference, the startAngle must be on the right side of the uncertainty range.
        'In this case, subtract 360 from startAngle to put it negative, where it can be more
        'easily compared
        If intStartAngle > intEndAngle _
                And intStartAngle - intEndAngle + 1 < tbpEstimatedPose.OrientationUncertainty Then _
                intStartAngle = intStartAngle - 360

    End Sub
    ''' <summary>
    ''' This sub is used to pause a process if boolPause is set to true.
    ''' </summary>
    Public Sub subCheckForPause()
        On Error Resume Next

        'if not on main thread, delegate to main thread then return
        If GotABotClass.InvokeRequired And Not boolShutDown Then
            ' Invoke blocks this worker thread until the pause loop on the main thread has
            ' finished. During shutdown the call is not marshalled, and the loop below then exits
            ' at once.
            Dim d As New DelegateSubMainThread(AddressOf subCheckForPause)
            GotABotClass.Invoke(d)
            Threading.Thread.Sleep(50)
            Exit Sub
        End If

        'You are on the main thread, so go into a pause loop

        Do While boolPause And Not boolStop And Not boolShutDown
            strStatusDriving = " PAUSED"
            GotABotClass.subUpdateStatusLine()
            ' DoEvents keeps the form responsive while paused, so clearing boolPause or setting
            ' boolStop from the user interface ends this loop.
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(250)
        Loop

        ' The status text is cleared even when no pause took place.
        strStatusDriving = " "

    End Sub
    ''' <summary>
    ''' Given a starting point and an end point, this function uses Bresnham's algorithm to find the x of the
    ''' next point on the line.
    ''' </summary>
    Public Function ftnNextPointOnLine(ByVal tmcStartingPoint As typeMapCoordinate, _
            ByVal tmcEndPoint As typeMapCoordinate) As typeMapCoordinate
        On Error Resume Next

        ' Each call takes exactly one Bresenham step. The error term is rebuilt from the current
        ' point to the end point every time, so no state is carried between calls.
        Dim Err_IntDX As Int16, Err_IntDY As Int16, Err_dX As Int16, Err_dY As Int16
        Dim Err_E1 As Int16, Err_E2 As Int16

        '  Conclude that the line dont have zero length, but can be one point
        Err_IntDX = Abs(tmcEndPoint.X - tmcStartingPoint.X)
        Err_IntDY = Abs(tmcEndPoint.Y - tmcStartingPoint.Y)
        If tmcStartingPoint.X < tmcEndPoint.X Then Err_dX = 1 Else Err_dX = -1
        If tmcStartingPoint.Y < tmcEndPoint.Y Then Err_dY = 1 Else Err_dY = -1
        Err_E1 = Err_IntDX - Err_IntDY

        '  Not at the end of the line yet
        If tmcStartingPoint.X <> tmcEndPoint.X Or tmcStartingPoint.Y <> tmcEndPoint.Y Then
            ' Stepping from (0,0) toward (4,2) gives (1,0) and then (2,1).
            Err_E2 = 2 * Err_E1
            '   Then alternate steps in X and Y direction
            If Err_E2 > -Err_IntDY Then
                Err_E1 = Err_E1 - Err_IntDY
                tmcStartingPoint.X = tmcStartingPoint.X + Err_dX
            End If
            ' The Y step is skipped when the X step has already reached the end point.
            If tmcStartingPoint.X <> tmcEndPoint.X Or tmcStartingPoint.Y <> tmcEndPoint.Y Then
                If Err_E2 < Err_IntDX Then
                    Err_E1 = Err_E1 + Err_IntDX
                    tmcStartingPoint.Y = tmcStartingPoint.Y + Err_dY
                End If
            End If
        End If

        ' When the start equals the end, the point comes back unchanged. That is why callers stop
        ' looping on equality.
        Return tmcStartingPoint

    End Function
    ''' <summary>
    ''' This function finds the location of the first wall in a map when given an origin and relative
    ''' vector.
    ''' </summary>
    ''' <param name="tmcVectorOrigin">The origin of the vector.</param>
    ''' <param name="trvVector">The vector.</param>
    ''' <param name="sngDistanceError">The difference between the current range and the range to the first
    ''' wall struck.</param>
    ''' <returns>A map coordinate at or just beyond any wall struck by the vector.</returns>
    ''' <remarks>The typeRangeVector structure contains sngRange and sngAngle where sngAngle is relative to
    ''' the front of the bot.</remarks>
    Public Function ftnWallLocationOnVectorHeading(ByVal tmcVectorOrigin As typeMapCoordinate, _
            ByVal trvVector As typeRangeVector, ByRef sngDistanceError As Single) As typeMapCoordinate
        On Error Resume Next

        Static sngDistanceToWall As Single, sngCheckDistance As Single
        Static tmcFoundWall As typeMapCoordinate, tmcFarEndOfVector As typeMapCoordinate

        tmcFoundWall = tmcVectorOrigin
        ' The search runs 8 inches past the measured range so that a wall slightly farther than
        ' the reading is still found.
        sngCheckDistance = trvVector.sngRange + ftnInchesToMapUnits(8)
        ' The end point is clamped into the map. This lets the stepping loop below always reach
        ' it.
        tmcFarEndOfVector = ftnLocationFromLocation(tmcVectorOrigin, trvVector.sngAngle, sngCheckDistance)

        'keep extending the vector until either:
        '   the NextPoint is the same as the end of the vector
        '   you hit something other than an open field
        '   the grid cell is occupied, or
        '   the nav map range is above 63

        Do While Not ftnMapLocationsEqual(tmcFoundWall, tmcFarEndOfVector) _
                And Not boolOccupiedCell(tmcFoundWall.X, tmcFoundWall.Y) _
                And Not byteNavigationMap(tmcFoundWall.X, tmcFoundWall.Y) > 63 And Not boolStop _
                And Not boolShutDown
            tmcFoundWall = ftnNextPointOnLine(tmcFoundWall, tmcFarEndOfVector)
        Loop

        'convert the length of the found vector to inches
        sngDistanceToWall = ftnDistanceBetweenLocations(tmcFoundWall, tmcVectorOrigin)
        ' A positive error means the first wall is beyond the measured range. If nothing is
        ' struck, the error is roughly the 8-inch extension, after grid rounding.
        sngDistanceError = sngDistanceToWall - trvVector.sngRange

        'Just to be sure, check the array limits of the found point before returning it (this
        'shouldn't be necessary
        ftnWallLocationOnVectorHeading = ftnCheckMapArrayLimits(tmcFoundWall)

    End Function
    ''' <summary>
    ''' This fucntion looks for a wall along a given range vector in a navigational map.
    ''' </summary>
    Public Function ftnClosestMapWallOnVector(ByVal tmcVectorOrigin As typeMapCoordinate, _
                                              ByVal trvVector As typeRangeVector, _
                                              ByRef sngDistanceError As Single, _
                                              ByVal boolQuickCheck As Boolean) As typeMapCoordinate
        On Error Resume Next

        Static sngDistanceToWall As Single, sngCheckDistance As Single
        Static tmcFoundWall As typeMapCoordinate, tmcFarEndOfVector As typeMapCoordinate

        'check is made for wall slightly bigger then the range given
        sngCheckDistance = ftnInchesToMapUnits(6)
        'If quick check is enabled the search starts just short of the given range
        If boolQuickCheck Then
            ' A quick check starts 6 inches short of the given range, so any occupied cell nearer
            ' than that is never examined.
            tmcFoundWall = ftnLocationFromLocation(tmcVectorOrigin, trvVector.sngAngle, trvVector.sngRange - sngCheckDistance)
        Else
            tmcFoundWall = tmcVectorOrigin
        End If
        tmcFarEndOfVector = ftnLocationFromLocation(tmcVectorOrigin, _
        trvVector.sngAngle, trvVector.sngRange + sngCheckDistance)

        'keep extending the vector until:
        '   the NextPoint is the same as the end of the vector -OR-
        '   you hit something other than an open field -OR-
        '   the grid cell is occupied.

        Do While Not ftnMapLocationsEqual(tmcFoundWall, tmcFarEndOfVector) _
                And Not boolOccupiedCell(tmcFoundWall.X, tmcFoundWall.Y) _
                And Not boolStop And Not boolShutDown
            tmcFoundWall = ftnNextPointOnLine(tmcFoundWall, tmcFarEndOfVector)
        Loop

        ' The result is the sentinel 25555 when the scan never moved (the first cell is already
        ' occupied) or ran to the far end without hitting anything.
        If ftnMapLocationsEqual(tmcFoundWall, tmcVectorOrigin) _
                Or ftnMapLocationsEqual(tmcFoundWall, tmcFarEndOfVector) Then
            sngDistanceError = 25555
        Else
            'convert the length of the found vector to mapUnits
            sngDistanceToWall = ftnDistanceBetweenLocations(tmcFoundWall, tmcVectorOrigin)
            sngDistanceError = sngDistanceToWall - trvVector.sngRange
        End If

        'Just to be sure, check the array limits of the found point before returning it (this
        'shouldn't be necessary
        ftnClosestMapWallOnVector = ftnCheckMapArrayLimits(tmcFoundWall)

    End Function
    Public Sub subDoEventsIfMainThread()

        ' Off the main thread this does nothing.
        If Not GotABotClass.InvokeRequired Then
            System.Windows.Forms.Application.DoEvents()
        End If

    End Sub
    ''' <summary>
    ''' This sub calls DoEevents only on the main thread.
    ''' </summary>
    Public Sub subDoEventsOnMainThread()
        On Error Resume Next
        'if not on main thread, delegate to main thread then return
        If GotABotClass.InvokeRequired And Not boolShutDown Then
            ' Invoke blocks until DoEvents has run on the main thread, and the 50 ms sleep follows
            ' that. A subWait on a worker thread therefore advances in steps of at least 50 ms.
            Dim d As New DelegateSubMainThread(AddressOf subDoEventsOnMainThread)
            GotABotClass.Invoke(d)
            Threading.Thread.Sleep(50)
            Exit Sub
        End If

        System.Windows.Forms.Application.DoEvents()

    End Sub
    Public Sub subInitializeKinectBeams()
        On Error Resume Next

        Static intI As Int16
        Static sngStep As Single

        'In normal kinect mode, KinectRange data only is collected along
        'a one dimensional line through the middle of the field of vision of the kinect.
        'You fool it  into scanning in more angles by giving bot a fake list of scan vectors.
        'These are the vectors actually scanned by the kinect.

        'Initialize the scan angles
        sngStep = 58.5 / intNumberOfScanVectors
        ' The beams cover 58.5 degrees centred on the front, starting at +29.25. With 10 vectors
        ' the step is 5.85 and the angles run 29.25, 23.4, ... down to -23.4. If there are no
        ' vectors, the loop body does not run.
        For intI = 0 To intNumberOfScanVectors - 1
            trvScanVectors(intI).sngAngle = 29.25 - sngStep * intI
        Next intI

        'collect the Kinect range data along the first line of the data to initialize everything.
        ftnGetKinectRangeData()

    End Sub

End Module
