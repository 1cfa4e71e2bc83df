''' <summary>
''' Lets the user edit the robot's pose and its uncertainty through six up-down controls, each
''' feeding one field of tbpBotPose. A handler acts only while its own control has focus, so a value
''' set from code while that control lacks focus is not written back. On a user edit it stores the
''' value via Convert.ToInt16 (12.5 becomes 12, 13.5 becomes 14, and a value outside Int16 range
''' throws), copies it to the matching frmDebug control and refreshes that form. The pose is then
''' redrawn through GotABotClass.subRedraw unless boolDrivingToDestination is True. The OK button
''' hides the form, redraws the pose once more and closes it.
''' </summary>
Public Class frmPose
    Private Sub updnPositionX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnLocationX.ValueChanged
        If updnLocationX.Focused = True Then
            tbpBotPose.Location.X = Convert.ToInt16(updnLocationX.Value)
            frmDebug.updnLocationX.Value = updnLocationX.Value
            frmDebug.Refresh()
            If boolDrivingToDestination = False Then
                GotABotClass.subRedraw(tbpBotPose)
            End If
            Me.Refresh()
            Focus()
        End If
        If Visible = True Then
            Me.Refresh()
        End If
    End Sub
    Private Sub updnPositionY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnLocationY.ValueChanged
        If updnLocationY.Focused = True Then
            tbpBotPose.Location.Y = Convert.ToInt16(updnLocationY.Value)
            frmDebug.updnLocationY.Value = updnLocationY.Value
            frmDebug.Refresh()
            If boolDrivingToDestination = False Then
                GotABotClass.subRedraw(tbpBotPose)
            End If
            Focus()
        End If
        If Visible = True Then
            Me.Refresh()
        End If
    End Sub
    Private Sub updnOrientation_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnOrientation.ValueChanged
        If updnOrientation.Focused = True Then
            tbpBotPose.Orientation = Convert.ToInt16(updnOrientation.Value)
            frmDebug.updnOrientation.Value = updnOrientation.Value
            sngExpectedOrientationAfterMove = tbpBotPose.Orientation 'To prevent nasty warning in DoMove
            frmDebug.Refresh()
            If boolDrivingToDestination = False Then
                GotABotClass.subRedraw(tbpBotPose)
            End If
            Focus()
        End If
        If Visible = True Then
            Me.Refresh()
        End If
    End Sub
    Private Sub updnUncertaintyX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnUncertaintyX.ValueChanged
        If updnUncertaintyX.Focused = True Then
            tbpBotPose.LocationUncertainty.X = Convert.ToInt16(updnUncertaintyX.Value)
            frmDebug.updnUncertaintyX.Value = updnUncertaintyX.Value
            frmDebug.Refresh()
            If boolDrivingToDestination = False Then
                GotABotClass.subRedraw(tbpBotPose)
            End If
            Focus()
        End If
        If Visible = True Then
            Me.Refresh()
        End If
    End Sub
    Private Sub updnUncertaintyY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnUncertaintyY.ValueChanged
        If updnUncertaintyY.Focused = True Then
            tbpBotPose.LocationUncertainty.Y = Convert.ToInt16(updnUncertaintyY.Value)
            frmDebug.updnUncertaintyY.Value = updnUncertaintyY.Value
            frmDebug.Refresh()
            If boolDrivingToDestination = False Then
                GotABotClass.subRedraw(tbpBotPose)
            End If
            Focus()
        End If
        If Visible = True Then
            Me.Refresh()
        End If
    End Sub
    Private Sub updnOrientationUncertainty_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnOrientationUncertainty.ValueChanged
        If updnOrientationUncertainty.Focused = True Then
            tbpBotPose.OrientationUncertainty = Convert.ToInt16(updnOrientationUncertainty.Value)
            frmDebug.updnOrientationUncertainty.Value = updnOrientationUncertainty.Value
            frmDebug.Refresh()
            If boolDrivingToDestination = False Then
                GotABotClass.subRedraw(tbpBotPose)
            End If
            Focus()
        End If
        If Visible = True Then
            Me.Refresh()
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Visible = False
        GotABotClass.subRedraw(tbpBotPose)
        Me.Close()
    End Sub
End Class
