''' <summary>
''' Edits one entry of the shared landmark table tlmLandMarkArray, chosen by the UpDnLM spinner, and
''' draws it on the main map. Each field's TextChanged and MouseUp handler writes straight into the
''' table entry, marks boolSettingsChanged, and calls subLM_Refresh. subLM_Refresh reloads every
''' control from the table, redraws the map and validity rectangle, and loads a matching picture
''' through picLmLoad. Because reloading the controls fires those same handlers again, the
''' boolJust_Refreshed flag stops the nested refreshes, and the saved boolSettingsChanged value is
''' put back at the end. Delete, search and clear-statistics actions work on the whole table, whose
''' indexes run 0 to 127.
''' </summary>
Public Class frmLandMarkEdit
    ''' <summary>
    ''' Shows or hides the search label, find box and next button; it starts off, so Load hides
    ''' them.
    ''' </summary>
    Dim boolLmSearchMode As Boolean = False
    ''' <summary>
    ''' Set True by the validity-region field handlers and False by most other actions. It is Public
    ''' so code outside this form can read which kind of field was last edited.
    ''' </summary>
    Public boolValidtyRegionFocused As Boolean = False
    ''' <summary>
    ''' Set True by the location and height field handlers, and cleared in the same places as
    ''' boolValidtyRegionFocused.
    ''' </summary>
    Public boolLocationFocused As Boolean = False
    ''' <summary>
    ''' Holds the picture found by picLmLoad. It is replaced only when a file matches, so it can
    ''' still hold an earlier landmark's picture, and it is also handed to frmLM_Image.
    ''' </summary>
    Private LmImage As Image
    Private boolRefreshFinished As Boolean = True
    ''' <summary>
    ''' Re-entry guard for subLM_Refresh. While it is True, the TextChanged handlers fired by
    ''' subLM_Refresh's own control writes call subLM_Refresh, and those calls return at once
    ''' instead of recursing.
    ''' </summary>
    Private boolJust_Refreshed As Boolean = False

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label4.Visible = boolLmSearchMode
        txtBoxFind.Visible = boolLmSearchMode
        picNext.Visible = boolLmSearchMode
        boolValidtyRegionFocused = False
        boolLocationFocused = False
    End Sub

    ''' <summary>
    ''' Handles FormClosing rather than a button, so it also runs when OK and Cancel call Close. It
    ''' hides the form, clears boolViewLM and redraws the bot pose so the landmark overlay goes
    ''' away.
    ''' </summary>
    Private Sub Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosing
        Visible = False
        boolViewLM = False
        boolValidtyRegionFocused = False
        boolLocationFocused = False
        GotABotClass.subRedraw(tbpBotPose)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Copies every control back into the selected entry. There is no On Error here, so CShort
        ' or CInt on non-numeric text such as an empty height box raises an exception before
        ' DialogResult is set.
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.X = CShort(UpDnLocX.Value)
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.Y = CShort(UpDnLocY.Value)
        tlmLandMarkArray(CInt(UpDnLM.Value)).intLandMarkHeight = CShort(UpDnHeight.Text)
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkName = TextBoxName.Text
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.X = CInt(UpDnValidX.Value)
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Y = CInt(UpDnValidY.Value)
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Height = CInt(UpDnValidHeight.Value)
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Width = CInt(UpDnValidWidth.Value)
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkRecognized = CInt(TextBoxRecognized.Text)
        tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValid = CInt(TextBoxValid.Text)
        ' Close below fires the FormClosing handler, which repeats the hide and the redraw.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Visible = False
        boolViewLM = False
        GotABotClass.subRedraw(tbpBotPose)
        boolValidtyRegionFocused = False
        boolLocationFocused = False
        Close()
    End Sub

    ''' <summary>
    ''' The TextChanged handlers have already written each edit into tlmLandMarkArray, so this
    ''' handler does not undo them. After closing, it passes the array as the sender to the main
    ''' form's load-settings menu handler.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
        boolValidtyRegionFocused = False
        boolLocationFocused = False
        GotABotClass.mnuLoadSettings_Click(tlmLandMarkArray, e)


    End Sub

    ''' <summary>
    ''' Any mouse release on the form's own surface reloads the current entry and redraws the map
    ''' overlay.
    ''' </summary>
    Public Sub LM_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseUp
        subLM_Refresh()
    End Sub
    Private Sub UpDnLM_KeyUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnLM.KeyUp
        ' Skips the call while a refresh is running. Typing a number into UpDnLM also fires
        ' ValueChanged, which does the real reload.
        If Not boolJust_Refreshed Then subLM_Refresh()
        boolValidtyRegionFocused = False
        boolLocationFocused = False
    End Sub

    Private Sub UpDnLM_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnLM.ValueChanged
        ' Errors are ignored, so a failure such as an index outside the table leaves the form as
        ' it was instead of raising.
        On Error Resume Next
        boolValidtyRegionFocused = False
        boolLocationFocused = False
        subLM_Refresh()
    End Sub

    ''' <summary>
    ''' Reloads every control from the selected entry, then redraws. On Error Resume Next skips any
    ''' failing statement, so boolJust_Refreshed is still cleared at the end.
    ''' </summary>
    Public Sub subLM_Refresh()
        On Error Resume Next
        If boolJust_Refreshed Then Exit Sub
        ' Each control write below fires a ValueChanged or TextChanged handler that sets
        ' boolSettingsChanged, even though nothing was edited. The value is saved here and
        ' restored on the last line so that simply viewing a landmark does not mark the settings
        ' dirty.
        Dim boolSaveSettingsFlag As Boolean = boolSettingsChanged
        boolJust_Refreshed = True
        UpDnLocX.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.X
        UpDnLocY.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.Y
        UpDnHeight.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).intLandMarkHeight
        TextBoxName.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkName
        UpDnValidX.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.X
        UpDnValidY.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Y
        UpDnValidHeight.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Height
        UpDnValidWidth.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Width
        TextBoxRecognized.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkRecognized
        TextBoxValid.Text = tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValid
        ' Runs after TextBoxName is filled, because the picture is looked up by that name.
        picLmLoad()
        ' In SLAM mode the map is not refreshed first, so whatever the SLAM drawing has put on it
        ' stays. Otherwise Refresh repaints the map before the overlays are drawn.
        If Not boolSlam Then
            GotABotClass.myMap.Refresh()
        End If
        GotABotClass.subRedraw(tbpBotPose)
        subDrawLandMark()
        ' Draws the validity rectangle scaled by sngZoom. For example, X 10, Y 20, width 30,
        ' height 40 at zoom 2 gives a rectangle at pixel (20,40) with size 60 by 80.
        ' CreateGraphics output is not kept, so the next repaint of myMap erases it until the next
        ' refresh.
        GotABotClass.myMap.CreateGraphics.DrawRectangle(Pens.CornflowerBlue, CSng(Val(UpDnValidX.Text) * sngZoom), CSng(UpDnValidY.Text) * sngZoom, CSng(UpDnValidWidth.Text) * sngZoom, CSng(UpDnValidHeight.Text) * sngZoom)
        Refresh()
        ' The guard stays set through this wait, so handlers fired while the form repaints do not
        ' start another refresh.
        subWait(1)
        boolJust_Refreshed = False
        Focus()
        boolSettingsChanged = boolSaveSettingsFlag
    End Sub

    ''' <summary>
    ''' Looks for a picture file named after TextBoxName in up to three sources, in this order: ER1
    ''' objects, RoboRealm Fiducials, then the GotAGlyph glyph folder. Each source is tried only
    ''' when its enable flag is set. Within a source, Program Files is tried before Program Files
    ''' (x86), and the extensions in the order bmp, gif, jpeg, tiff, png; the first existing file
    ''' wins. A later source that matches replaces an earlier one's picture.
    ''' </summary>
    Public Sub picLmLoad()
        ' Hidden until a file is found, so a name with no matching file shows no picture.
        picLandMark.Visible = False
        If boolEnableLocalRCC = True Then
            ' Dir returns an empty string when no file matches the path.
            If Dir("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".bmp") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".bmp")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".gif") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".gif")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".jpeg") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".jpeg")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".tiff") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".tiff")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".png") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\ER1\objects\" & TextBoxName.Text & ".png")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".bmp") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".bmp")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".gif") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".gif")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".jpeg") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".jpeg")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".tiff") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".tiff")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".png") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\ER1\objects\" & TextBoxName.Text & ".png")
                picLandMark.Image = LmImage
            End If
        End If

        ' Runs after the ER1 block, so a fiducial with the same name replaces an ER1 picture.
        If boolEnableLocalRR = True Then
            If Dir("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".bmp") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".bmp")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".gif") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".gif")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".jpeg") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".jpeg")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".tiff") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".tiff")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".png") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files\RoboRealm\Fiducials\" & TextBoxName.Text & ".png")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".bmp") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".bmp")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".gif") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".gif")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".jpeg") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".jpeg")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".tiff") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".tiff")
                picLandMark.Image = LmImage
            ElseIf Dir("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".png") <> "" Then
                picLandMark.Visible = True
                LmImage = Image.FromFile("c:\Program Files (x86)\RoboRealm\Fiducials\" & TextBoxName.Text & ".png")
                picLandMark.Image = LmImage
            End If
        End If

        ' This lookup is relative to the current working directory, not a fixed install path.
        If boolEnableGotAGlyph Then
            If Dir(".\GotAGlyph\Glyphs\" & TextBoxName.Text & ".gif") <> "" Then
                picLandMark.Visible = True
                ' Image.FromFile gets no help from MONO_IOMAP, so this path is built for the running system.
                LmImage = Image.FromFile(IO.Path.Combine("GotAGlyph", "Glyphs", TextBoxName.Text & ".gif"))
                picLandMark.Image = LmImage
            End If
        End If
        ' The large view gets LmImage even when nothing matched, in which case it keeps the last
        ' picture loaded.
        frmLM_Image.picLM_Large.Image = LmImage
    End Sub

    ''' <summary>
    ''' Fills the controls for the entry UpDnLM shows when the form first loads.
    ''' </summary>
    Private Sub frmLandMarkEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        boolValidtyRegionFocused = False
        boolLocationFocused = False
        subLM_Refresh()
    End Sub

    ''' <summary>
    ''' Writes the recognized count through and redraws. Int(Val()) keeps the leading number and
    ''' drops the fraction, so "12.7x" stores 12.
    ''' </summary>
    Private Sub UpDnRecognized_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxRecognized.TextChanged
        If ftnCheckText(TextBoxRecognized.Text) Then
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkRecognized = CInt(Int(Val(TextBoxRecognized.Text)))
            boolSettingsChanged = True
            boolValidtyRegionFocused = False
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Val of a plain name like "Door" is 0, so it passes ftnCheckText, but a name starting with
    ''' "-" or a negative number is rejected. The name is stored without a refresh, so the picture
    ''' is reloaded only on the next refresh.
    ''' </summary>
    Private Sub TextBoxnName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxName.TextChanged
        If ftnCheckText(TextBoxName.Text) Then
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkName = TextBoxName.Text
            boolSettingsChanged = True
            boolValidtyRegionFocused = False
            boolLocationFocused = False
        End If
    End Sub

    Private Sub UpDnLocX_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnLocX.TextChanged
        ' Setting Value outside the spinner's Minimum and Maximum throws; On Error Resume Next
        ' skips that statement and the old Value is used. CShort overflow above 32767 is skipped
        ' the same way, leaving the stored X unchanged.
        On Error Resume Next
        If ftnCheckText(UpDnLocX.Text) Then
            UpDnLocX.Value = CInt(Val(UpDnLocX.Text))
            subCheckMapArrayLimits(UpDnLocX.Value, UpDnLocY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.X = CShort(UpDnLocX.Value)
            boolSettingsChanged = True
            boolValidtyRegionFocused = False
            boolLocationFocused = True
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Bound to MouseUp, so releasing the mouse on the spinner commits its text and redraws, the
    ''' same as typing.
    ''' </summary>
    Private Sub UpDnLocX_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnLocX.MouseUp
        On Error Resume Next
        If ftnCheckText(UpDnLocX.Text) Then
            UpDnLocX.Value = CInt(Val(UpDnLocX.Text))
            subCheckMapArrayLimits(UpDnLocX.Value, UpDnLocY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.X = CShort(UpDnLocX.Value)
            boolSettingsChanged = True
            boolValidtyRegionFocused = False
            boolLocationFocused = True
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same write-through as the X handler, for the Y coordinate.
    ''' </summary>
    Private Sub UpDnLocY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnLocY.TextChanged
        On Error Resume Next
        If ftnCheckText(UpDnLocY.Text) Then
            UpDnLocY.Value = CInt(Val(UpDnLocY.Text))
            subCheckMapArrayLimits(UpDnLocX.Value, UpDnLocY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.Y = CShort(UpDnLocY.Value)
            boolValidtyRegionFocused = False
            boolSettingsChanged = True
            boolLocationFocused = True
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' MouseUp counterpart of the Y TextChanged handler.
    ''' </summary>
    Private Sub UpDnLocY_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnLocY.MouseUp
        On Error Resume Next
        If ftnCheckText(UpDnLocY.Text) Then
            UpDnLocY.Value = CInt(Val(UpDnLocY.Text))
            subCheckMapArrayLimits(UpDnLocX.Value, UpDnLocY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkLocation.Y = CShort(UpDnLocY.Value)
            boolValidtyRegionFocused = False
            boolSettingsChanged = True
            boolLocationFocused = True
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Height edits are flagged as location edits. The check is given the control's Value turned
    ''' into a string, not the typed text.
    ''' </summary>
    Private Sub UpDnHeight_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnHeight.TextChanged
        On Error Resume Next
        If ftnCheckText(UpDnHeight.Value) Then
            UpDnHeight.Value = CInt(Val(UpDnHeight.Text))
            tlmLandMarkArray(CInt(UpDnLM.Value)).intLandMarkHeight = UpDnHeight.Value
            boolValidtyRegionFocused = False
            boolSettingsChanged = True
            boolLocationFocused = True
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' MouseUp counterpart of the height TextChanged handler.
    ''' </summary>
    Private Sub UpDnHeight_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnHeight.MouseUp
        On Error Resume Next
        If ftnCheckText(UpDnHeight.Value) Then
            UpDnHeight.Value = CInt(Val(UpDnHeight.Text))
            tlmLandMarkArray(CInt(UpDnLM.Value)).intLandMarkHeight = UpDnHeight.Value
            boolValidtyRegionFocused = False
            boolSettingsChanged = True
            boolLocationFocused = True
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Validity-region edits set boolValidtyRegionFocused instead of boolLocationFocused. The
    ''' region is stored as Integer, with no Short conversion.
    ''' </summary>
    Private Sub UpDnValidX_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidX.TextChanged
        On Error Resume Next
        If ftnCheckText(UpDnValidX.Text) Then
            UpDnValidX.Value = CInt(Val(UpDnValidX.Text))
            subCheckMapArrayLimits(UpDnValidX.Value, UpDnValidY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.X = CInt(UpDnValidX.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' MouseUp counterpart of the validity X handler.
    ''' </summary>
    Private Sub UpDnValidX_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidX.MouseUp
        On Error Resume Next
        If ftnCheckText(UpDnValidX.Text) Then
            UpDnValidX.Value = CInt(Val(UpDnValidX.Text))
            subCheckMapArrayLimits(UpDnValidX.Value, UpDnValidY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.X = CInt(UpDnValidX.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same write-through as validity X, for the region's Y.
    ''' </summary>
    Private Sub UpDnValidY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidY.TextChanged
        On Error Resume Next
        If ftnCheckText(UpDnValidY.Text) Then
            UpDnValidY.Value = CInt(Val(UpDnValidY.Text))
            subCheckMapArrayLimits(UpDnValidX.Value, UpDnValidY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Y = CInt(UpDnValidY.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' MouseUp counterpart of the validity Y handler.
    ''' </summary>
    Private Sub UpDnValidY_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidY.MouseUp
        On Error Resume Next
        If ftnCheckText(UpDnValidY.Text) Then
            UpDnValidY.Value = CInt(Val(UpDnValidY.Text))
            subCheckMapArrayLimits(UpDnValidX.Value, UpDnValidY.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Y = CInt(UpDnValidY.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' For the region's size, the width and height pair is passed to subCheckMapArrayLimits instead
    ''' of an X,Y position.
    ''' </summary>
    Private Sub UpDnValidHeight_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidHeight.TextChanged
        On Error Resume Next
        If ftnCheckText(UpDnValidHeight.Text) Then
            UpDnValidHeight.Value = CInt(Val(UpDnValidHeight.Text))
            subCheckMapArrayLimits(UpDnValidWidth.Value, UpDnValidHeight.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Height = CInt(UpDnValidHeight.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' MouseUp counterpart of the validity height handler.
    ''' </summary>
    Private Sub UpDnValidHeigh_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidHeight.MouseUp
        On Error Resume Next
        If ftnCheckText(UpDnValidHeight.Text) Then
            UpDnValidHeight.Value = CInt(Val(UpDnValidHeight.Text))
            subCheckMapArrayLimits(UpDnValidWidth.Value, UpDnValidHeight.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Height = CInt(UpDnValidHeight.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same write-through as the validity height handler, for the region's width.
    ''' </summary>
    Private Sub UpDnValidWidth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidWidth.TextChanged
        On Error Resume Next
        If ftnCheckText(UpDnValidWidth.Text) Then
            UpDnValidWidth.Value = CInt(Val(UpDnValidWidth.Text))
            subCheckMapArrayLimits(UpDnValidWidth.Value, UpDnValidHeight.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Width = CInt(UpDnValidWidth.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' MouseUp counterpart of the validity width handler.
    ''' </summary>
    Private Sub UpDnValidWidth_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDnValidWidth.MouseUp
        On Error Resume Next
        If ftnCheckText(UpDnValidWidth.Text) Then
            UpDnValidWidth.Value = CInt(Val(UpDnValidWidth.Text))
            subCheckMapArrayLimits(UpDnValidWidth.Value, UpDnValidHeight.Value)
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValidRegion.Width = CInt(UpDnValidWidth.Value)
            boolValidtyRegionFocused = True
            boolSettingsChanged = True
            boolLocationFocused = False
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The ValueChanged handlers only mark settings dirty. They also fire during subLM_Refresh,
    ''' which is why that method restores the flag.
    ''' </summary>
    Private Sub UpDnValidWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnValidWidth.ValueChanged
        boolSettingsChanged = True
    End Sub

    ''' <summary>
    ''' Unlike the other field handlers, this one calls subLM_Refresh even when the text fails the
    ''' check, such as an empty box.
    ''' </summary>
    Private Sub UpDnValid_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxValid.TextChanged
        If ftnCheckText(TextBoxValid.Text) Then
            tlmLandMarkArray(CInt(UpDnLM.Value)).LandMarkValid = CInt(Int(Val(TextBoxValid.Text)))
            boolSettingsChanged = True
        End If
        subLM_Refresh()
    End Sub

    ''' <summary>
    ''' Wheel scrolling steps the landmark number only while UpDnLM has focus. A negative Delta,
    ''' such as -120 at value 5, steps down to 4, and the value is held within 0 and Maximum.
    ''' </summary>
    Private Sub me_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If (e.Delta <> 0) And UpDnLM.Focused Then
            If e.Delta <= 0 Then
                If UpDnLM.Value > 0 Then UpDnLM.Value -= 1
            ElseIf UpDnLM.Value < UpDnLM.Maximum Then
                UpDnLM.Value += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zeroes the recognized and valid counts of all 128 entries, 0 to 127. Writing "0" into the
    ''' two boxes fires their TextChanged handlers, which store 0 again for the current entry.
    ''' </summary>
    Private Sub butClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butClearStat.Click
        Dim intIndex As Integer
        For intIndex = 0 To 127
            tlmLandMarkArray(intIndex).LandMarkRecognized = 0
            tlmLandMarkArray(intIndex).LandMarkValid = 0
        Next
        TextBoxRecognized.Text = "0"
        TextBoxValid.Text = "0"
        boolValidtyRegionFocused = False
        boolLocationFocused = False
        Refresh()
        ' Lets the repaint requested by Refresh be processed.
        subDoEventsIfMainThread()
    End Sub

    ''' <summary>
    ''' Accepts text whose leading number is zero or more, and rejects an empty string or a lone
    ''' "-". For example, "" and "-3" fail, while "abc" passes because Val gives 0.
    ''' </summary>
    Private Function ftnCheckText(ByVal strTextToCheck As String) As Boolean
        If Val(strTextToCheck) >= 0 And strTextToCheck <> "-" And strTextToCheck <> "" Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Inclusive range test: (5, 5) and (0, 5) pass, while (-0.1, 5) fails.
    ''' </summary>
    Private Function ftnRangeCheck(ByVal sngValueToCheck As Single, ByVal sngMaxValue As Single) As Boolean
        If sngValueToCheck >= 0 And sngValueToCheck <= sngMaxValue Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Closes the gap by shifting each later entry down one slot, then blanks slot 127. For
    ''' example, deleting entry 3 moves old 4 into 3, and so on up to old 127 into 126. At entry 127
    ''' the loop does not run and only the clearing happens.
    ''' </summary>
    Private Sub butDeleteLM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butDeleteLM.Click
        Dim intIndex As Integer
        For intIndex = CInt(UpDnLM.Value) To 126
            tlmLandMarkArray(intIndex) = tlmLandMarkArray(intIndex + 1)
        Next
        tlmLandMarkArray(127).LandMarkName = ""
        tlmLandMarkArray(127).LandMarkLocation.X = 0
        tlmLandMarkArray(127).LandMarkLocation.Y = 0
        tlmLandMarkArray(127).intLandMarkHeight = 0
        tlmLandMarkArray(127).LandMarkValidRegion.Height = 0
        tlmLandMarkArray(127).LandMarkValidRegion.Width = 0
        tlmLandMarkArray(127).LandMarkValidRegion.X = 0
        tlmLandMarkArray(127).LandMarkValidRegion.Y = 0
        tlmLandMarkArray(127).LandMarkRecognized = 0
        tlmLandMarkArray(127).LandMarkValid = 0
        ' Shows the entry that has moved into the current slot.
        subLM_Refresh()
        boolValidtyRegionFocused = False
        boolSettingsChanged = True
    End Sub

    ''' <summary>
    ''' Toggles the search controls. Turning search off clears the find text, which also runs
    ''' txtBoxFind_TextChanged.
    ''' </summary>
    Private Sub PicSearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicSearchButton.Click
        boolLmSearchMode = Not boolLmSearchMode
        Label4.Visible = boolLmSearchMode
        txtBoxFind.Visible = boolLmSearchMode
        picNext.Visible = boolLmSearchMode
        If boolLmSearchMode Then

        Else
            txtBoxFind.Text = ""
        End If
        boolValidtyRegionFocused = False
        boolLocationFocused = False
        subLM_Refresh()
    End Sub

    ''' <summary>
    ''' Scans forward from entry 0 and stops at the first name containing the find text, or at
    ''' UpDnLM.Maximum. The match is tested again after the loop because it can end at Maximum
    ''' without a hit. For example, with names "Door" then "Desk", "es" selects entry 1. If nothing
    ''' matches, the selection is left alone.
    ''' </summary>
    Private Sub txtBoxFind_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBoxFind.TextChanged
        Dim intIndex As Integer = -1

        Do
            intIndex += 1
        Loop Until intIndex = UpDnLM.Maximum Or InStr(tlmLandMarkArray(intIndex).LandMarkName, txtBoxFind.Text) <> 0
        If InStr(tlmLandMarkArray(intIndex).LandMarkName, txtBoxFind.Text) <> 0 Then
            UpDnLM.Value = intIndex
            subLM_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Cyclic search that starts after the current entry and wraps past Maximum to 0. For example,
    ''' from 127 with Maximum 127 the next entry checked is 0. If no other entry matches, the loop
    ''' ends back at the current entry, which is selected again only if it matches itself.
    ''' </summary>
    Private Sub picNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picNext.Click
        Dim intCurrentLM As Integer = CInt(UpDnLM.Value)
        Dim intIndex As Integer = CInt(UpDnLM.Value)
        Do
            intIndex += 1
            If intIndex > UpDnLM.Maximum Then intIndex = 0
        Loop Until intIndex = intCurrentLM Or InStr(tlmLandMarkArray(intIndex).LandMarkName, txtBoxFind.Text) <> 0
        If InStr(tlmLandMarkArray(intIndex).LandMarkName, txtBoxFind.Text) <> 0 Then
            UpDnLM.Value = intIndex
            boolValidtyRegionFocused = False
            subLM_Refresh()
        End If
    End Sub

    Private Sub UpDnValidHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnValidHeight.ValueChanged
        boolSettingsChanged = True
    End Sub

    Private Sub UpDnValidX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnValidX.ValueChanged
        boolSettingsChanged = True
    End Sub

    Private Sub UpDnValidY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnValidY.ValueChanged
        boolSettingsChanged = True
    End Sub

    Private Sub UpDnLocX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnLocX.ValueChanged
        boolSettingsChanged = True
    End Sub

    Private Sub UpDnLocY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnLocY.ValueChanged
        boolSettingsChanged = True
    End Sub

    Private Sub UpDnHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpDnHeight.ValueChanged
        boolSettingsChanged = True
    End Sub

    ''' <summary>
    ''' Toggles the large picture window, giving it the picture picLmLoad last loaded.
    ''' </summary>
    Private Sub picLandMark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picLandMark.Click
        frmLM_Image.picLM_Large.Image = LmImage
        frmLM_Image.Visible = Not frmLM_Image.Visible
        boolValidtyRegionFocused = False
    End Sub
End Class
