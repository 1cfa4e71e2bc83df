''' <summary>
''' Estimates the pose during a move from elapsed time alone. ftnLocalizeUsingDeadReckoning takes
''' the time since the move command minus the sensor delay. An acceleration-then-constant-velocity
''' profile turns that time into a distance or angle, clamped to the commanded move. The result is
''' applied to the global tbpStartingPose, and the pose's uncertainty grows with the motion, scaled
''' by sngBotMovementAccuracy.
''' </summary>
Module modLocalizeDeadReckoning

    Function ftnLocalizeUsingDeadReckoning(ByVal tbpEstimatedPose As typeBotPose, ByVal sngSensorDelay_seconds As Single) As typeBotPose
        ' On Error Resume Next
        Dim sngElapsedTime, sngElapsedAngle, sngElapsedDistance As Single
        ' Subtracting the sensor delay dates the estimate to when the sensor data was taken; the
        ' result is floored at 0.
        sngElapsedTime = ftnElapsedTime() - sngSensorDelay_seconds
        sngElapsedTime = ftnMaxValue(sngElapsedTime, 0)
        If strTypeOfMove = "Turn" Then
            sngElapsedAngle = ftnElapsedAngle(sngElapsedTime)
            Return ftnTurnDR(sngElapsedAngle)
        ElseIf strTypeOfMove = "Fwd" Then
            sngElapsedDistance = ftnElapsedDistance(sngElapsedTime)
            Return ftnFwdDR(sngElapsedDistance)
        Else
            ' Any move type other than "Turn" or "Fwd" leaves the estimate unchanged.
            Return tbpEstimatedPose
        End If
    End Function

    Function ftnFwdDR(ByVal sngDistanceTraveled As Single) As typeBotPose
        ' On Error Resume Next
        Dim tbpEstimatedPose As typeBotPose
        Dim intDeltaX, intDeltaY As Integer
        ' Integer deltas round to whole map units before division by sngGridSize turns them into
        ' grid cells. The negated heading makes 90 degrees move toward smaller Y: a distance of
        ' 100 at 90 degrees gives deltaX 0 and deltaY -100.
        intDeltaX = sngDistanceTraveled * Math.Cos(ftnDegreeToRadian(tbpStartingPose.Orientation))
        intDeltaY = sngDistanceTraveled * Math.Sin(ftnDegreeToRadian(-tbpStartingPose.Orientation))
        tbpEstimatedPose.Orientation = ftnConvertTo360(tbpStartingPose.Orientation)
        tbpEstimatedPose = tbpStartingPose
        tbpEstimatedPose.Location.X += intDeltaX / sngGridSize
        tbpEstimatedPose.Location.Y += intDeltaY / sngGridSize
        ' Location uncertainty grows with the distance covered on each axis, scaled down by
        ' movement accuracy.
        tbpEstimatedPose.LocationUncertainty.X += Math.Abs(intDeltaX / sngBotMovementAccuracy / ftnInchesToMapUnits(10) / sngGridSize)
        tbpEstimatedPose.LocationUncertainty.Y += Math.Abs(intDeltaY / sngBotMovementAccuracy / ftnInchesToMapUnits(10) / sngGridSize)
        tbpEstimatedPose.OrientationUncertainty += Math.Abs(ftnMapUnitsToInches(sngDistanceTraveled) / sngBotMovementAccuracy / 20)
        Return tbpEstimatedPose
    End Function

    Function ftnTurnDR(ByVal sngTurnAngle As Single) As typeBotPose
        ' On Error Resume Next
        Dim tbpEstimatedPose As typeBotPose
        tbpEstimatedPose = tbpStartingPose
        tbpEstimatedPose.Orientation = ftnConvertTo360(tbpStartingPose.Orientation + sngTurnAngle)
        ' Orientation uncertainty grows by the turn folded to ±180, divided by accuracy and by 20,
        ' then is clamped between 6/accuracy and 170. Example: with accuracy 1, start 0 and a 90
        ' degree turn, the step adds 4.5, which is raised to 6.
        tbpEstimatedPose.OrientationUncertainty += Math.Abs(ftnConvertTo180(sngTurnAngle) / sngBotMovementAccuracy / 20)
        If tbpEstimatedPose.OrientationUncertainty > 170 Then tbpEstimatedPose.OrientationUncertainty = 170
        If tbpEstimatedPose.OrientationUncertainty < 6 / sngBotMovementAccuracy Then tbpEstimatedPose.OrientationUncertainty = 6 / sngBotMovementAccuracy
        ' A turn also adds one inch of location uncertainty on each axis.
        tbpEstimatedPose.LocationUncertainty.X += ftnInchesToMapUnits(1) / sngGridSize
        tbpEstimatedPose.LocationUncertainty.Y += ftnInchesToMapUnits(1) / sngGridSize
        Return tbpEstimatedPose
    End Function

    Function ftnElapsedTime() As Single
        ' On Error Resume Next
        Dim sngElapsedTime As Single
        Dim sngElapsedTime_milliseconds As Double
        sngElapsedTime_milliseconds = Now.Subtract(timeMoveCommandSent).TotalMilliseconds
        ' sngStartOfMoveDelay is subtracted in milliseconds before the conversion to seconds.
        sngElapsedTime = (System.Convert.ToSingle(sngElapsedTime_milliseconds.ToString) - sngStartOfMoveDelay) / 1000
        If sngElapsedTime < 0 Then sngElapsedTime = 0
        Return sngElapsedTime
    End Function
    Function ftnElapsedDistance(ByVal sngElapsedTime As Single) As Single
        ' On Error Resume Next
        Dim sngElapsedDistance As Single
        ' Before the acceleration time the distance is a·t²/2; after it, the acceleration distance
        ' plus constant velocity over the remaining time. The result is capped at the commanded
        ' magnitude and takes its sign.
        If sngElapsedTime > sngBotLinearAccelerationTime Then
            sngElapsedDistance = sngBotLinearAccelerationDistance + ftnCmToMapUnits((sngElapsedTime - sngBotLinearAccelerationTime) * sngBotLinearVelocity)
        Else
            sngElapsedDistance = ftnCmToMapUnits(sngBotLinearAcceleration * sngElapsedTime * sngElapsedTime / 2)
        End If
        If sngElapsedDistance < 0 Then sngElapsedDistance = 0
        If sngElapsedDistance > Math.Abs(sngMoveDistanceOrAngle) Then sngElapsedDistance = Math.Abs(sngMoveDistanceOrAngle)
        If sngMoveDistanceOrAngle < 0 Then sngElapsedDistance = -sngElapsedDistance
        Return sngElapsedDistance
    End Function
    Function ftnElapsedAngle(ByVal sngElapsedTime As Single) As Single
        ' On Error Resume Next
        Dim sngElapsedAngle As Single
        ' Same profile as ftnElapsedDistance, in angular units with no unit conversion.
        If sngElapsedTime > sngBotAngularAccelerationTime Then
            sngElapsedAngle = sngBotAngularAccelerationDistance + (sngElapsedTime - sngBotAngularAccelerationTime) * sngBotAngularVelocity
        Else
            sngElapsedAngle = sngBotAngularAcceleration * sngElapsedTime * sngElapsedTime / 2
        End If
        If sngElapsedAngle < 0 Then sngElapsedAngle = 0
        If sngElapsedAngle > Math.Abs(sngMoveDistanceOrAngle) Then sngElapsedAngle = Math.Abs(sngMoveDistanceOrAngle)
        If sngMoveDistanceOrAngle < 0 Then sngElapsedAngle = -sngElapsedAngle
        Return sngElapsedAngle
    End Function

End Module
