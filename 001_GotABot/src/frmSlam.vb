''' <summary>
''' A form for working with a map bitmap. Opening a file hands its path to GotABotClass.subOpenMap,
''' rebuilds bmpSlamMap at the size of GotABotClass.myMap, then calls subLoadSlamMapArray. The four
''' view menu items keep exactly one of them checked and redisplay the map. The save handler uses
''' the checked view to pick a default file name. The Make Map button sets the shared boolStop and
''' boolSlam flags before calling subSlamTop, and the buffer checkbox paints the buffer cells of
''' byteNavigationMap onto bmpSlamMap in red.
''' </summary>
Public Class frmSlam

    Sub mnuOpenSLAMMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenSLAMMap.Click

        Dim Result As Integer

        OpenFD.Title = "Open a New Map"
        OpenFD.Filter = "BitMap Files(*.bmp)|*.bmp"
        Result = OpenFD.ShowDialog()


        ' Any dialog result other than Cancel counts as acceptance.
        If Not Result = DialogResult.Cancel Then

            Call GotABotClass.subOpenMap(OpenFD.FileName)
            ' The previous bitmap is disposed before the field is pointed at the new one, so its
            ' resources are released.
            bmpSlamMap.Dispose()
            ' Image.FromFile keeps the file open until disposed, so the image is copied into a new
            ' Bitmap and released at once.
            Using imgFile As Image = Image.FromFile(OpenFD.FileName)
                ' Scaling to myMap's image size keeps bmpSlamMap's pixel coordinates in line with
                ' the loaded map.
                bmpSlamMap = New Bitmap(imgFile, GotABotClass.myMap.Image.Width, GotABotClass.myMap.Image.Height)
            End Using

            Call subLoadSlamMapArray()
        End If 'result

    End Sub

    Private Sub mnuSaveSLAMMap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveSLAMMap.Click
        Dim SFD As New SaveFileDialog
        Dim Result As Integer

        SFD.Title = "Save a copy of the map"
        SFD.Filter = "BitMap Files(*.bmp)|*.bmp"

        ' The view handlers leave at most one item checked, so the first match is the view shown;
        ' the Else case covers none checked.
        If mnuMapRaw.Checked Then
            SFD.FileName = "SLAM_Map_Raw"
        ElseIf mnuMapSmooth.Checked Then
            SFD.FileName = "SLAM_Map_Smooth"
        ElseIf mnuMapThreshold.Checked Then
            SFD.FileName = "SLAM_Map_Threshold"
        ElseIf mnuMapEdge.Checked Then
            SFD.FileName = "SLAM_Map_Edge"
        Else
            SFD.FileName = "SLAM_Map"
        End If


        Result = SFD.ShowDialog()


        If Not Result = DialogResult.Cancel Then
            ' The file is always written in BMP format, whatever extension the user typed.
            bmpSlamMap.Save(SFD.FileName, Drawing.Imaging.ImageFormat.Bmp)
        End If

    End Sub

    Private Sub mnuExitSLAM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExitSLAM.Click
        Me.Close()
    End Sub

    Private Sub mnuMapRaw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapRaw.Click
        ' Each of the four view handlers clears the other three checks before redisplaying, which
        ' keeps the view choice exclusive.
        mnuMapRaw.Checked = True
        mnuMapThreshold.Checked = False
        mnuMapSmooth.Checked = False
        mnuMapEdge.Checked = False

        Call subDisplaySlamMap()

    End Sub

    Private Sub mnuMapThreshold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapThreshold.Click
        mnuMapRaw.Checked = False
        mnuMapThreshold.Checked = True
        mnuMapSmooth.Checked = False
        mnuMapEdge.Checked = False

        Call subDisplaySlamMap()

    End Sub

    Private Sub mnuMapSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapSmooth.Click
        mnuMapRaw.Checked = False
        mnuMapThreshold.Checked = False
        mnuMapSmooth.Checked = True
        mnuMapEdge.Checked = False

        Call subDisplaySlamMap()

    End Sub

    Private Sub mnuMapEdge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapEdge.Click
        mnuMapRaw.Checked = False
        mnuMapThreshold.Checked = False
        mnuMapSmooth.Checked = False
        mnuMapEdge.Checked = True

        Call subDisplaySlamMap()

    End Sub

    Private Sub butMakeMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMakeMap.Click

        ' The flags are set before subSlamTop runs, and the form repaints only after it returns.
        boolStop = False
        boolSlam = True

        Call subSlamTop(sender, e)

        Me.Refresh()


    End Sub

    Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' This handler fires on Click, not on CheckedChanged; both radio handlers show the wait-time
    ''' controls only while radioWaitForScan is checked.
    ''' </summary>
    Private Sub radioWaitForScan_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioWaitForScan.Click
        updnTime.Visible = radioWaitForScan.Checked
        lblWaitTime.Visible = radioWaitForScan.Checked
        radioNoDelay.Visible = radioWaitForScan.Checked

    End Sub

    Private Sub radioNoDelay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioNoDelay.CheckedChanged
        updnTime.Visible = radioWaitForScan.Checked
        lblWaitTime.Visible = radioWaitForScan.Checked
        radioNoDelay.Visible = radioWaitForScan.Checked

    End Sub

    Private Sub frmSlam_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub chkShowBuffer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowBuffer.CheckedChanged
        If chkShowBuffer.Checked = True Then
            ' Thresholding runs before the buffer is added, and both run before the map is scanned
            ' for painting.
            Call subThresholdSlamRawMapArrayToMapArray()
            Call subAddBufferSpace()

            For x As Integer = 0 To GotABotClass.Map_SizeX - 1
                For Y As Integer = 0 To GotABotClass.Map_SizeY - 1
                    ' A cell turns red only if its cost is from 1 up to constMaxBufferSpaceCost; a
                    ' cost of 0 stays unpainted.
                    If byteNavigationMap(x, Y) > 0 And byteNavigationMap(x, Y) <= constMaxBufferSpaceCost Then
                        bmpSlamMap.SetPixel(x, Y, Color.Red)
                    End If
                Next
            Next
            ' The redraw comes after all pixels are set, so the painted buffer shows in one pass.
            Call GotABotClass.subRedraw(tbpBotPose)
        End If

    End Sub
End Class
