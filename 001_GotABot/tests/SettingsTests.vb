Imports System.IO
Imports Xunit

' Settings saved to a file and loaded back, on the calling thread's main window.
<Collection("GotABot")>
Public Class SettingsTests
    <Fact>
    Public Sub RangeFinderAndLandmarksComeBackWhole()
        subUseProgramFolder()
        ' A GUID in the name keeps separate runs from sharing the file, and the temp folder keeps
        ' it apart from the program's own settings.
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "GotABot_SettingsTest_" & Guid.NewGuid().ToString("N") & ".xml")
        ' The three slots written below are saved here and put back in Finally, since the tables
        ' are shared by all tests.
        Dim trfSaved As typeRangeFinder = trfRangeFinders(3)
        Dim tlmSaved As typeLandMark = tlmLandMarkArray(5)
        Dim tlm2DSaved As typeLandMark = tlm2DScanLandMarkArray(7)
        Dim trfRanger As typeRangeFinder
        ' Every field gets a value other than its default. A field lost in the save or the load
        ' then makes the field-by-field comparison in Assert.Equal fail.
        With trfRanger
            .boolEnable = True
            .intOffset = ftnLocation(4, -3)
            .intOrientation = 45
            .intType = 1
            .sngRange = 12.5
            .sngMaxRange = 80
            .intCalibrate = 270
        End With
        Dim tlmMark As typeLandMark
        With tlmMark
            .LandMarkName = "door"
            .LandMarkLocation = ftnLocation(33, 44)
            .intLandMarkHeight = 20
            .LandMarkValidRegion = New System.Drawing.Rectangle(1, 2, 30, 40)
            .LandMarkRecognized = 6
            .LandMarkValid = 5
        End With
        ' The 2D scan entry copies the landmark but takes another name, so a mix-up between the
        ' two tables would show.
        Dim tlm2DMark As typeLandMark = tlmMark
        tlm2DMark.LandMarkName = "corner"
        Try
            trfRangeFinders(3) = trfRanger
            tlmLandMarkArray(5) = tlmMark
            tlm2DScanLandMarkArray(7) = tlm2DMark
            SaveSettings(strFile)
            ' The slots are cleared before loading, so equal values afterwards can only have come
            ' from the file.
            trfRangeFinders(3) = Nothing
            tlmLandMarkArray(5) = Nothing
            tlm2DScanLandMarkArray(7) = Nothing
            LoadSettings(strFile)
            Assert.Equal(trfRanger, trfRangeFinders(3))
            Assert.Equal(tlmMark, tlmLandMarkArray(5))
            Assert.Equal(tlm2DMark, tlm2DScanLandMarkArray(7))
        Finally
            trfRangeFinders(3) = trfSaved
            tlmLandMarkArray(5) = tlmSaved
            tlm2DScanLandMarkArray(7) = tlm2DSaved
            ' The file is deleted even when an assertion fails.
            File.Delete(strFile)
        End Try
    End Sub
End Class
