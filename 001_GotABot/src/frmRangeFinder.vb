' frmRangeFinder: range finder window of GotABot (Bot > Range Finders).
Imports System.Math
Imports System.Windows.Forms

Public Class frmRangeFinder

    ''' <summary>
    ''' True while the controls are being filled from trfRangeFinders, so the change handlers do
    ''' not write the values back or mark the settings as changed.
    ''' </summary>
    Dim boolFilling As Boolean = False
    ''' <summary>
    ''' Copy of the rangers and of boolSettingsChanged taken when the window is shown. Cancel puts
    ''' the edited fields back from it.
    ''' </summary>
    Dim trfRangeFindersSaved(UBound(trfRangeFinders)) As typeRangeFinder
    Dim boolSettingsChangedSaved As Boolean = False

    ''' <summary>
    ''' The analog inputs read 0 to 65535 for 0 to 5 V, the scale the battery reading in
    ''' modIF_BotTop uses (input analog 15 divided by 65536).
    ''' </summary>
    Const constAnalogFullScale As Single = 65536
    Const constAnalogVolts As Single = 5
    ''' <summary>
    ''' Used when a ranger's intCalibrate is 0 (never set): an IR ranger of the 10 to 80 cm kind
    ''' gives about 270 V*mm, a linear (sonar) ranger about 2590 mm per volt.
    ''' </summary>
    Const constDefaultCalibrateIR As Short = 270
    Const constDefaultCalibrateLinear As Short = 2590

#Region "Form Events"

    ''' <summary>
    ''' Each time the window is shown the controls are filled from the shared settings and a copy is
    ''' kept for Cancel.
    ''' </summary>
    Private Sub frmRangeFinder_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        On Error Resume Next
        If Me.Visible = False Then Exit Sub

        trfRangeFinders.CopyTo(trfRangeFindersSaved, 0)
        boolSettingsChangedSaved = boolSettingsChanged

        boolFilling = True
        If intHighestEnabledRangerNumber >= 1 Then updnFinderNumber.Maximum = intHighestEnabledRangerNumber
        boolFilling = False
        subFillRanger()
    End Sub

    Private Sub updnFinderNumber_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnFinderNumber.ValueChanged
        On Error Resume Next
        If boolFilling Then Exit Sub
        subFillRanger()
    End Sub

    Private Sub chkEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnable.CheckedChanged
        On Error Resume Next
        If boolFilling Then Exit Sub
        trfRangeFinders(updnFinderNumber.Value).boolEnable = chkEnable.Checked
        boolRangersAreEnabled = ftnRangersAreEnabled()
        boolSettingsChanged = True
    End Sub

    Private Sub updnOffsetX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnOffsetX.ValueChanged
        On Error Resume Next
        If boolFilling Then Exit Sub
        trfRangeFinders(updnFinderNumber.Value).intOffset.X = updnOffsetX.Value
        boolSettingsChanged = True
    End Sub

    Private Sub updnOffsetY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnOffsetY.ValueChanged
        On Error Resume Next
        If boolFilling Then Exit Sub
        trfRangeFinders(updnFinderNumber.Value).intOffset.Y = updnOffsetY.Value
        boolSettingsChanged = True
    End Sub

    Private Sub updnOrientation_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnOrientation.ValueChanged
        On Error Resume Next
        If boolFilling Then Exit Sub
        trfRangeFinders(updnFinderNumber.Value).intOrientation = updnOrientation.Value
        boolSettingsChanged = True
    End Sub

    Private Sub cmbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        On Error Resume Next
        If boolFilling Or cmbType.SelectedIndex < 0 Then Exit Sub
        trfRangeFinders(updnFinderNumber.Value).intType = cmbType.SelectedIndex
        boolSettingsChanged = True
    End Sub

    Private Sub updnMaxRange_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnMaxRange.ValueChanged
        On Error Resume Next
        If boolFilling Then Exit Sub
        trfRangeFinders(updnFinderNumber.Value).sngMaxRange = updnMaxRange.Value
        boolSettingsChanged = True
    End Sub

    Private Sub updnCalibrate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnCalibrate.ValueChanged
        On Error Resume Next
        If boolFilling Then Exit Sub
        trfRangeFinders(updnFinderNumber.Value).intCalibrate = updnCalibrate.Value
        boolSettingsChanged = True
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        On Error Resume Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Visible = False
        GotABotClass.subRedraw(tbpBotPose)

        Me.Close()
    End Sub

    ''' <summary>
    ''' The change handlers already wrote each edit to trfRangeFinders, so Cancel puts back the
    ''' settings kept when the window was shown. The latest readings (sngRange) are kept.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        On Error Resume Next
        Dim intCount As Integer
        Dim sngRange As Single
        For intCount = 0 To UBound(trfRangeFinders)
            sngRange = trfRangeFinders(intCount).sngRange
            trfRangeFinders(intCount) = trfRangeFindersSaved(intCount)
            trfRangeFinders(intCount).sngRange = sngRange
        Next
        boolRangersAreEnabled = ftnRangersAreEnabled()
        boolSettingsChanged = boolSettingsChangedSaved

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Visible = False
        Me.Close()
    End Sub

#End Region

#Region "Procedures"

    ''' <summary>
    ''' Shows the settings and last reading of the ranger picked in updnFinderNumber.
    ''' </summary>
    Sub subFillRanger()
        On Error Resume Next
        Dim intNumber As Integer = updnFinderNumber.Value

        boolFilling = True
        With trfRangeFinders(intNumber)
            chkEnable.Checked = .boolEnable
            updnOffsetX.Value = .intOffset.X
            updnOffsetY.Value = .intOffset.Y
            updnOrientation.Value = .intOrientation
            cmbType.SelectedIndex = .intType
            updnMaxRange.Value = CDec(.sngMaxRange)
            updnCalibrate.Value = .intCalibrate
        End With
        subShowRange()
        boolFilling = False
    End Sub

    Sub subShowRange()
        On Error Resume Next
        lblRange.Text = trfRangeFinders(updnFinderNumber.Value).sngRange.ToString("0.0") & " " & strUnits
    End Sub

    ''' <summary>
    ''' True when any ranger from 1 to intHighestEnabledRangerNumber is enabled. The count of
    ''' enabled rangers is kept in intNumberOfEnabledRangers, which sets the localization search
    ''' radius.
    ''' </summary>
    Function ftnRangersAreEnabled() As Boolean
        On Error Resume Next
        Dim intCount As Integer
        Dim shtEnabled As Short = 0

        For intCount = 1 To intHighestEnabledRangerNumber
            If trfRangeFinders(intCount).boolEnable Then shtEnabled = shtEnabled + 1
        Next
        intNumberOfEnabledRangers = shtEnabled
        ftnRangersAreEnabled = (shtEnabled > 0)
    End Function

    ''' <summary>
    ''' Returns ranger intRangerNumber's current range in map units. With an ER1 it reads analog
    ''' input intRangerNumber; otherwise (simulation, or a bot whose readings arrive through the API
    ''' "set ranger" command) or when no reading comes back, the last stored range is returned.
    ''' </summary>
    Function ftnRangeFinderRange(ByVal intRangerNumber As Integer) As Single
        On Error Resume Next
        ftnRangeFinderRange = trfRangeFinders(intRangerNumber).sngRange

        If boolER1Selected = False Or boolSimulatedMovement = True Then Exit Function

        ' ftnSendCommand hands back the values of the reply "OK <value>", each followed by a
        ' space, or "" when nothing came back.
        Dim strValues() As String = ftnSendCommand("input analog " & CStr(intRangerNumber)).Trim.Split(CChar(" "))
        If strValues(0) <> "" Then
            ftnRangeFinderRange = ftnAnalogToRange(intRangerNumber, CInt(Val(strValues(0))))
        End If
    End Function

    ''' <summary>
    ''' Converts a raw analog value (0 to 65535 for 0 to 5 V) to a range in map units.
    ''' intType 0 (IR): the voltage falls as the range grows, range in mm = intCalibrate / volts.
    ''' intType 1 (linear, e.g. sonar): range in mm = intCalibrate * volts.
    ''' A result beyond sngMaxRange (cm), or a zero IR voltage, gives sngMaxRange, which the callers
    ''' read as "nothing seen".
    ''' </summary>
    Function ftnAnalogToRange(ByVal intRangerNumber As Integer, ByVal intAnalog As Integer) As Single
        On Error Resume Next
        Dim sngVolts As Single = intAnalog / constAnalogFullScale * constAnalogVolts
        Dim sngCalibrate As Single = trfRangeFinders(intRangerNumber).intCalibrate
        Dim sngMaxRangeCm As Single = trfRangeFinders(intRangerNumber).sngMaxRange
        Dim sngRangeCm As Single = sngMaxRangeCm

        If trfRangeFinders(intRangerNumber).intType = 1 Then
            If sngCalibrate <= 0 Then sngCalibrate = constDefaultCalibrateLinear
            sngRangeCm = sngCalibrate * sngVolts / 10
        Else
            If sngCalibrate <= 0 Then sngCalibrate = constDefaultCalibrateIR
            If sngVolts > 0 Then sngRangeCm = sngCalibrate / sngVolts / 10
        End If

        If sngRangeCm > sngMaxRangeCm Or sngRangeCm < 0 Then sngRangeCm = sngMaxRangeCm
        ftnAnalogToRange = ftnCmToMapUnits(sngRangeCm)
    End Function

    ''' <summary>
    ''' Refreshes sngRange of every enabled ranger. An ER1 is read through its analog inputs; other
    ''' bots hand in their readings through the API "set ranger" command, so nothing is read here.
    ''' </summary>
    Sub subGetRangerReadings()
        On Error Resume Next
        If boolER1Selected Then subGetAllRangerReadingsER1()
        If Me.Visible Then subShowRange()
    End Sub

    ''' <summary>
    ''' Reads analog input n of the ER1 for every enabled ranger n from 1 to
    ''' intHighestEnabledRangerNumber into trfRangeFinders(n).sngRange.
    ''' </summary>
    Sub subGetAllRangerReadingsER1()
        On Error Resume Next
        Dim intRangerNumber As Integer

        For intRangerNumber = 1 To intHighestEnabledRangerNumber
            If trfRangeFinders(intRangerNumber).boolEnable Then
                trfRangeFinders(intRangerNumber).sngRange = ftnRangeFinderRange(intRangerNumber)
            End If
        Next intRangerNumber
    End Sub

    ''' <summary>
    ''' Turns a reading of ranger shtRangerNumber into a vector from the bot's centre, in the bot's
    ''' frame: angle 0 straight ahead, positive to the left (counter-clockwise), as
    ''' ftnLocationFromBot and ftnRangeVectoMatchesMap add it to the bot orientation. The ranger
    ''' sits at intOffset (map units, X ahead, Y to the left, as ftnBotOffsetLocation reads it) and
    ''' looks along sngOrientation. sngRange and the result's range are in map units.
    ''' Example: offset X 8, Y 0, orientation 90 and range 6 give a point 8 ahead and 6 to the left,
    ''' so range 10 at 36.9 degrees.
    ''' </summary>
    Function ftnRangeFinderVector(ByVal shtRangerNumber As Short, ByVal sngRange As Single, ByVal sngOrientation As Single) As typeRangeVector
        On Error Resume Next
        Dim sngX As Single
        Dim sngY As Single

        sngX = trfRangeFinders(shtRangerNumber).intOffset.X + sngRange * CSng(Cos(ftnDegreeToRadian(sngOrientation)))
        sngY = trfRangeFinders(shtRangerNumber).intOffset.Y + sngRange * CSng(Sin(ftnDegreeToRadian(sngOrientation)))

        ftnRangeFinderVector.sngRange = CSng(Sqrt(sngX ^ 2 + sngY ^ 2))
        ftnRangeFinderVector.sngAngle = ftnConvertTo180(ftnRadianToDegree(CSng(Atan2(sngY, sngX))))
    End Function

#End Region

End Class
