Module modFaceDetect
    Public boolTargetRecentlyCentered As Boolean = False
    Public intTargetCenteredCounter As Integer = 0

    Public Function ftnCenteredX() As Boolean
        ' this function determines if a detected face is centered left/right.  If it is then 
        ' we can reasonably point the AI cam directly at it.
        '
        ' camera strip left to right are 640 x resoution, 480 y resolution
        '
        '
        On Error Resume Next
        If tfcFaceCoordinate(0).X >= (((intColorHorizontalResolution * 29)) / 64) And tfcFaceCoordinate(0).X <= ((intColorHorizontalResolution * 35) / 64) Then
            Return True
        Else
            Return False
        End If

    End Function
    Public Function ftnCenteredY() As Boolean
        ' this function determines if a detected face is centered up/down.  If it is then 
        ' we can reasonably point the AI cam directly at it.
        '
        On Error Resume Next
        If tfcFaceCoordinate(0).Y >= (((intColorVerticalResolution * 21)) / 48) And tfcFaceCoordinate(0).Y <= ((intColorVerticalResolution * 27) / 48) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function ftnTargetCentered() As Boolean
        '
        '
        On Error Resume Next
        If ftnCenteredX() = True And ftnCenteredY() = True Then
            ftnTargetCentered = True
            boolTargetRecentlyCentered = True
            intTargetCenteredCounter = 1

        Else
            If intTargetCenteredCounter >= 10 Then
                ftnTargetCentered = False
                boolTargetRecentlyCentered = False
                intTargetCenteredCounter = 0

            Else
                If boolTargetRecentlyCentered Then
                    ftnTargetCentered = False
                    intTargetCenteredCounter += 1
                Else
                    ftnTargetCentered = False
                    boolTargetRecentlyCentered = False
                    intTargetCenteredCounter = 0
                End If
            End If
        End If

    End Function

End Module
