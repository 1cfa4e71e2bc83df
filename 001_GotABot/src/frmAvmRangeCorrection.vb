''' <summary>
''' Edits the shared intRangeCorrectionFactor array one entry at a time. UpDnAVMNumber picks the
''' index, and updnCorrectionFactor shows that entry and writes changes back. Edits go into the
''' shared array as soon as they are made, so OK only closes the form, while Cancel restores the
''' copy taken at load.
''' </summary>
Public Class frmAvmRangeCorrection
    ''' <summary>
    ''' Stays False until load has taken the snapshot and shown the first factor, so ValueChanged
    ''' events raised while the controls are being set up do not write into the shared array.
    ''' </summary>
    Dim boolFormLoaded As Boolean = False
    ''' <summary>
    ''' Copy of the factors taken when the window loads. Cancel puts them back.
    ''' </summary>
    Dim intRangeCorrectionFactorSaved(UBound(intRangeCorrectionFactor)) As Integer
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The snapshot is taken before boolFormLoaded becomes True, so Cancel restores the values
        ' exactly as they were when the window opened.
        intRangeCorrectionFactor.CopyTo(intRangeCorrectionFactorSaved, 0)
        updnCorrectionFactor.Value = intRangeCorrectionFactor(Me.UpDnAVMNumber.Value)
        boolFormLoaded = True
    End Sub

    Private Sub UpDnAVMNumber_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnAVMNumber.ValueChanged
        If boolFormLoaded Then
            ' Setting the value here raises updnCorrectionFactor's ValueChanged, which only stores
            ' that same value back into the selected entry.
            updnCorrectionFactor.Value = intRangeCorrectionFactor(Me.UpDnAVMNumber.Value)
        End If
    End Sub

    Private Sub updnCorrectionFactor_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updnCorrectionFactor.ValueChanged
        If boolFormLoaded Then
            ' The up-down's value goes straight into the array at the selected index, so the AVM
            ' number's range has to stay within the array's bounds.
            intRangeCorrectionFactor(Me.UpDnAVMNumber.Value) = updnCorrectionFactor.Value
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Copies the load-time snapshot back over every entry, which undoes the edits made for all
        ' AVM numbers in this session.
        intRangeCorrectionFactorSaved.CopyTo(intRangeCorrectionFactor, 0)
        Me.Close()
    End Sub
End Class
