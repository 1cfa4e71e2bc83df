' frmKinectConfigure: Kinect settings window of GotABot (Tools > Kinect Configure).
Imports System.Net
Imports System.Windows.Forms

Public Class frmKinectConfigure

#Region "Form Events"

    ''' <summary>
    ''' Each time the window is shown the controls are filled from the shared settings. Nothing is
    ''' written back until OK.
    ''' </summary>
    Private Sub frmKinectConfigure_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        On Error Resume Next
        If Me.Visible = False Then Exit Sub

        txtKinectAddress.Text = Convert.ToString(ipKinectAddress)
        txtKinectCalibrate.Text = sngKinectCalibrate.ToString()
        txtKinectCurveAdjust.Text = sngKinectCurveAdjust.ToString()
        updnScanOffsetX.Value = tmcScanVectorOffset.X
        updnScanOffsetY.Value = tmcScanVectorOffset.Y
        updnNumberOfScanVectors.Value = intNumberOfScanVectors
    End Sub

    ''' <summary>
    ''' Writes the edits to the shared settings. An address that does not parse leaves
    ''' ipKinectAddress as it was, as LoadSettings does. Val reads the leading number of the
    ''' calibration texts, so non-numeric text gives 0 and an empty box keeps the previous value.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        On Error Resume Next
        Dim ipNewAddress As IPAddress = Nothing

        If IPAddress.TryParse(txtKinectAddress.Text.Trim, ipNewAddress) Then ipKinectAddress = ipNewAddress
        If txtKinectCalibrate.Text <> "" Then sngKinectCalibrate = Val(txtKinectCalibrate.Text)
        If txtKinectCurveAdjust.Text <> "" Then sngKinectCurveAdjust = Val(txtKinectCurveAdjust.Text)
        tmcScanVectorOffset.X = updnScanOffsetX.Value
        tmcScanVectorOffset.Y = updnScanOffsetY.Value
        intNumberOfScanVectors = updnNumberOfScanVectors.Value
        boolSettingsChanged = True

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Visible = False
        GotABotClass.subRedraw(tbpBotPose)

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        On Error Resume Next
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Visible = False
        Me.Close()
    End Sub

#End Region

End Class
