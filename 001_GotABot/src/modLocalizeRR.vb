''' <summary>
''' Turns comma-separated vision results read through ftnGetVariableFromRR into program data.
''' GetFiducials fills the caller's typeImageRecognized array and leaves an empty Name after each
''' entry it fills. ftnGetAVMResponse builds one text line per detected object. Both methods scale
''' by sngCameraFOV, and On Error Resume Next lets each one carry on past a bad field.
''' </summary>
Module modLocalizeRR

    Public Sub GetFiducials(ByRef tirFiducials() As typeImageRecognized)

        On Error Resume Next

        Dim intPathTextPointer As Integer
        Dim intPathTextLength As Integer
        Dim intFiducialNumber As Integer
        Dim fltRangeDiagsTotal As Single = 1

        Dim strFiducials As String = ftnGetVariableFromRR("FIDUCIALS")
        Dim strPath As String = ftnGetVariableFromRR("FIDUCIALS_PATH")

        ' Each fiducial takes 17 consecutive fields. Fields 15 and 16 give a 1-based start and a
        ' length into the FIDUCIALS_PATH text, which is what Mid expects.
        Dim strarrFiducialsData() As String = strFiducials.Split(",")
        tirFiducials(0).Name = ""

        If strarrFiducialsData.Length > 0 Then
            ' The bound is a floating division rounded to Integer. With 34 fields it is 2 - 1 = 1,
            ' so fiducials 0 and 1 are read. An empty variable still splits into one field, giving
            ' about -0.94, which rounds to -1, so nothing is read.
            For intFiducialNumber = 0 To (strarrFiducialsData.Length / 17) - 1
                subDoEventsIfMainThread()
                intPathTextPointer = strarrFiducialsData(intFiducialNumber * 17 + 15)
                intPathTextLength = strarrFiducialsData(intFiducialNumber * 17 + 16)

                ' A group with a zero start or length is skipped but keeps its index, so the next
                ' valid group still writes to its own slot.
                If intPathTextPointer > 0 And intPathTextLength > 0 Then
                    tirFiducials(intFiducialNumber).Name = Mid(strPath, intPathTextPointer, intPathTextLength)
                    tirFiducials(intFiducialNumber).Name = tirFiducials(intFiducialNumber).Name.Replace("\", "")
                    tirFiducials(intFiducialNumber).Name = tirFiducials(intFiducialNumber).Name.Replace(".gif", "")
                    tirFiducials(intFiducialNumber).Name = tirFiducials(intFiducialNumber).Name.Replace("gif" & Chr(16) & Chr(16), "")
                    ' X is the mean of fields 1, 3, 5 and 7; for 10, 30, 30 and 10 it is 20.
                    tirFiducials(intFiducialNumber).intPixelX = (CShort(strarrFiducialsData(intFiducialNumber * 17 + 1)) +
                                              CShort(strarrFiducialsData(intFiducialNumber * 17 + 3)) +
                                              CShort(strarrFiducialsData(intFiducialNumber * 17 + 5)) +
                                              CShort(strarrFiducialsData(intFiducialNumber * 17 + 7))) / 4

                    ' Range falls as field 11 grows. With field 11 at 100 and sngCameraFOV at 42,
                    ' (2442 / 100) * 42 / 42 = 24.42.
                    tirFiducials(intFiducialNumber).Range = (2442 / CShort(strarrFiducialsData(intFiducialNumber * 17 + 11))) * 42 / sngCameraFOV
                    tirFiducials(intFiducialNumber).sngYRotation = strarrFiducialsData(intFiducialNumber * 17 + 13)
                    ' The caller's array needs one element more than the number of fiducials
                    ' filled.
                    tirFiducials(intFiducialNumber + 1).Name = ""
                    subDoEventsIfMainThread()
                End If

            Next intFiducialNumber

        End If

    End Sub


    Public Function ftnGetAVMResponse() As String

        On Error Resume Next

        Dim intTotal As Integer
        Dim fltRangeDiagsTotal As Single = 1
        Dim fltDistance As Single

        intTotal = Val(ftnGetVariableFromRR("NV_OBJECTS_TOTAL"))
        ftnGetAVMResponse = ""

        If intTotal > 0 Then
            Dim strTest As String = ftnGetVariableFromRR("NV_ARR_OBJ_IDX")
            Dim strarrAVMNumber() As String = strTest.Split(",")
            strTest = ftnGetVariableFromRR("NV_ARR_OBJ_RECT_X")
            Dim strarrDiagX() As String = strTest.Split(",")
            strTest = ftnGetVariableFromRR("NV_ARR_OBJ_RECT_W")
            Dim strarrDiagW() As String = strTest.Split(",")
            strTest = ftnGetVariableFromRR("NV_ARR_OBJ_RECT_H")
            Dim strarrDiagH() As String = strTest.Split(",")
            Dim i As Integer

            For i = 0 To intTotal - 1
                ' & binds looser than +, so the centre X is summed before concatenation. X 100
                ' with width 40 gives 120.
                ftnGetAVMResponse = ftnGetAVMResponse & "object " & Chr(34) & "AVM_" & strarrAVMNumber(i) & Chr(34) & " 10 30 " &
                CShort(strarrDiagX(i)) + Val(strarrDiagW(i)) / 2 & " 100 "

                ' With a correction value of 5000, width 40 and height 60, 5000 / 100 = 50.
                ' Scaling by 1000 / sngCameraFOV with sngCameraFOV at 50 then gives 1000.
                fltDistance = intRangeCorrectionFactor(Val(strarrAVMNumber(i))) / (Val(strarrDiagW(i)) + Val(strarrDiagH(i)))

                fltDistance = fltDistance * 1000 / sngCameraFOV
                ftnGetAVMResponse = ftnGetAVMResponse & fltDistance & vbCrLf
            Next i

        End If

    End Function


End Module
