Option Strict Off
Option Explicit On 
Module modLocalizeOdometry
#Region "Public Function ftnPoseFromOdometry(tbpEstimatedPose As typeBotPose, ByRef tbpStartingPose as typeBotPose) As typeBotPose"
    ' tbpStartingPose - pose of the bot in map units at the starting point
    ' tbpEstimatedPose - where the software "thinks" the bot should be
    ' return value - a typeBotPose where the odometry "says" the bot is.
    ' returns pose from odometry data.
    Private tmcStartingOdometry As typeMapCoordinate
    ''' <summary>
    ''' Each forward move is measured from tmcStartingOdometry, the reading kept from the previous
    ''' call. A call that is not a forward move sets that base reading before the first forward
    ''' move.
    ''' </summary>
    Public Function ftnPoseFromOdometry(tbpEstimatedPose As typeBotPose, ByRef tbpStartingPose As typeBotPose) As typeBotPose
        On Error Resume Next
        Dim tbpPose As typeBotPose = tbpEstimatedPose ' pose derived from odometry data only.
        Dim tmcOdometry As typeMapCoordinate ' current Odometry Coordinate
        Dim trvVector As typeRangeVector ' odometry vector
        Dim boolValidLocation As Boolean = True ' is the pose derived from odometry data a reasonable value?

        If strTypeOfMove = "Fwd" Then
            tmcOdometry = ftnGetOdometry_ER1(tbpEstimatedPose, tbpStartingPose)
            trvVector.sngRange = ftnDistanceBetweenLocations(tmcStartingOdometry, tmcOdometry)

            ' The distance between two readings is never negative, so only the sign of the move
            ' distance makes the range point backwards along the heading.
            If sngMoveDistanceOrAngle < 0 Then
                trvVector.sngRange = -trvVector.sngRange
            End If

            trvVector.sngAngle = tbpEstimatedPose.Orientation

            ' pose derived from odometry data only.
            tbpPose.Location = ftnLocationFromLocation(tbpStartingPose.Location, trvVector.sngAngle, trvVector.sngRange)
            tbpPose.Orientation = CShort(trvVector.sngAngle)
            If boolDebugOdometry Then frmDebug.WritePose("       Raw Pose Derived From Odometry  ", tbpPose)

            tbpPose = ftnValidatePose(tbpPose, tbpEstimatedPose, boolValidLocation)

            frmDebug.WritePose("       Pose Derived From Odometry Data ", tbpPose)

            If boolDebugOdometry Then subWait(50) ' conditional wait so you can read the debug information.

            ' This must follow the pose calculation, because the range above is measured from the
            ' old reading.
            tmcStartingOdometry = tmcOdometry
            subDoEventsIfMainThread()

            Return tbpPose
        Else
            ' Other moves only refresh the base reading, so the next forward move does not count
            ' them as distance.
            tmcStartingOdometry = ftnGetOdometry_ER1(tbpEstimatedPose, tbpStartingPose)
            tbpPose = tbpEstimatedPose
            Return tbpPose
        End If
    End Function
#End Region
#Region "Public Function ftnGetOdometry_ER1(tbpEstimatedPose as typeBotPose, tbpStartingPose as typeBotPose) As typeMapCoordinate"
    Public Function ftnGetOdometry_ER1(tbpEstimatedPose As typeBotPose, tbpStartingPose As typeBotPose) As typeMapCoordinate
        On Error Resume Next
        ' tbpStartingPose - pose of the bot in map units at the starting point
        ' tbpEstimatedPose - where the software "thinks" the bot should be
        Dim tmcOdometry As typeMapCoordinate = tmcStartingOdometry ' current Odometry Coordinate
        Dim strOdometry As String ' raw string returned by robot
        Dim strArray() As String ' split version of odometry

        strOdometry = ftnSendCommand("position")
        ' A reply containing ERROR is requested again, up to three requests in all.
        If InStr(strOdometry, "ERROR") <> 0 Then
            strOdometry = ftnSendCommand("position")
        End If
        If InStr(strOdometry, "ERROR") <> 0 Then
            strOdometry = ftnSendCommand("position")
        End If
        strArray = strOdometry.Split(" "c)
        ' A usable reply splits on single spaces into exactly three fields and contains OK but not
        ' ERROR. Fields 1 and 2 are X and Y.
        If UBound(strArray) = 2 And InStr(strOdometry, "OK") <> 0 And InStr(strOdometry, "ERROR") = 0 Then

            ' Robot units are divided by sngGridSize to give map cells. With a grid size of 10, a
            ' reading of 123 gives 12.3 + 0.5 = 12.8, stored as 13.
            tmcOdometry.X = CShort(Val(strArray(1)) / sngGridSize + 0.5)
            tmcOdometry.Y = CShort(Val(strArray(2)) / sngGridSize + 0.5)
            If boolDebugOdometry Then
                frmDebug.subWriteLogs(Color.Black, "     ---------   ftnGetOdometry_ER1  : " & tmcOdometry.X & ", " & tmcOdometry.Y)
            End If
            subDoEventsIfMainThread()
        Else
            If boolDebugOdometry Then
                frmDebug.subWriteLogs(Color.Red, Now & " ftnGetOdometry_ER1 error:  " & strOdometry)

            End If
            ' A failed reading gives 9999 in both coordinates, not the previous reading.
            tmcOdometry.X = 9999 ' to show something went wrong.
            tmcOdometry.Y = 9999 ' to show something went wrong.
        End If
        If boolDebugOdometry Then subWait(50) ' conditional wait so you can read the debug information.

        Return tmcOdometry
    End Function
#End Region

End Module
