Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' Menu items that open a submenu, a map click that starts a drive, the Landmark editor's location
' box and its glyph image, as a user reaches them under Mono, and the Open Map shortcut.
<Collection("GotABot")>
Public Class MenuTests
    Public Sub New()
        subOpenShippedMap()
    End Sub

    ''' <summary>
    ''' Mono raises only Click (no MouseUp) for a menu item that has a submenu.
    ''' </summary>
    <Fact>
    Public Sub MenuItemsWithASubmenuReactToAClick()
        Dim frm As GotABotClass = GotABot.My.MyProject.Forms.GotABotClass
        frm.mnuEnableAVM.Checked = False
        boolEnableAVM = False
        frm.mnuEnableAVM.PerformClick()
        Assert.True(boolEnableAVM)

        frm.mnuEnableLocalRR.Checked = False
        frm.mnuEnableLocalRR.PerformClick()
        Assert.True(boolEnableLocalRR)
        frm.mnuEnableLocalRR.PerformClick()
        Assert.False(boolEnableLocalRR)

        frm.mnuER1Selected.Checked = False
        boolER1Selected = False
        frm.mnuER1Selected.PerformClick()
        Assert.True(boolER1Selected)

        frm.mnuEnableEvolutionIRs.Checked = True
        boolEnableEvolutionIR_ER1 = True
        frm.mnuEnableEvolutionIRs.PerformClick()
        Assert.False(boolEnableEvolutionIR_ER1)

        ' Turning docking off only clears the flag.
        frm.mnuDock.Checked = True
        boolDock = True
        frm.mnuDock.PerformClick()
        Assert.False(boolDock)
    End Sub

    ''' <summary>
    ''' The Tools menu keeps Mono's mouse capture while Dock's Click runs; docking must let it go
    ''' for Stop and Pause to get the next click.
    ''' </summary>
    <Fact>
    Public Sub DockingLetsGoOfTheMouseHeldByTheMenu()
        Dim frm As GotABotClass = GotABot.My.MyProject.Forms.GotABotClass
        boolSimulatedMovement = True
        ' With the shut-down flag set, docking ends at once.
        boolShutDown = True
        frm.mnuDock.Checked = False
        frm.mnuTools.DropDown.Capture = True
        Try
            frm.mnuDock.PerformClick()
            Assert.False(frm.mnuTools.DropDown.Capture)
        Finally
            frm.mnuTools.DropDown.Capture = False
            frm.mnuDock.Checked = False
            boolDock = False
            boolShutDown = False
            boolSimulatedMovement = False
        End Try
    End Sub

    ''' <summary>
    ''' Mono holds the map's mouse capture while the handler of the click runs, so a drive started
    ''' there must let it go for Stop and Pause to get the next click.
    ''' </summary>
    <Fact>
    Public Sub MapClickThatStartsADriveLetsGoOfTheMouse()
        Dim frm As GotABotClass = GotABot.My.MyProject.Forms.GotABotClass
        boolSimulatedMovement = True
        tbpBotPose = ftnPose(60, 45, 0)
        ' The pointer is put where ftnMouseToMapPosition reads the bot's own cell, so the drive is short.
        subPointAtCell(frm, 60, 45)
        frm.mnuPlaceDestination.Checked = True
        frm.myMap.Capture = True
        Try
            frm.myMap_Click(frm.myMap, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Assert.False(frm.myMap.Capture)
        Finally
            frm.myMap.Capture = False
            boolSimulatedMovement = False
        End Try
    End Sub

    ''' <summary>
    ''' A click on a map cell places the bot on that cell, whatever frame the window has.
    ''' </summary>
    <Fact>
    Public Sub MapClickPlacesTheBotOnTheCellUnderThePointer()
        Dim frm As GotABotClass = GotABot.My.MyProject.Forms.GotABotClass
        tbpBotPose = ftnPose(60, 45, 0)
        subPointAtCell(frm, 64, 52)
        frm.mnuPlaceBot.Checked = True
        Try
            frm.myMap_Click(frm.myMap, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Assert.Equal(ftnLocation(64, 52), tbpBotPose.Location)
        Finally
            frm.mnuPlaceBot.Checked = False
        End Try
    End Sub

    Private Sub subPointAtCell(ByVal frm As GotABotClass, ByVal intX As Integer, ByVal intY As Integer)
        Cursor.Position = frm.myMap.PointToScreen(New Drawing.Point(frm.myMap.Padding.Left + CInt(intX * sngZoom),
                                                                    frm.myMap.Padding.Top + CInt(intY * sngZoom)))
    End Sub

    ''' <summary>
    ''' Ctrl+O, shown next to Open Map, belongs to Open Map alone (Load Settings held it too, hidden,
    ''' and got the key).
    ''' </summary>
    <Fact>
    Public Sub OpenMapShortcutIsOpenMapsAlone()
        Dim frm As GotABotClass = GotABot.My.MyProject.Forms.GotABotClass
        Assert.Equal(Keys.Control Or Keys.O, frm.mnuOpen.ShortcutKeys)
        Assert.NotEqual(Keys.Control Or Keys.O, frm.mnuLoadSettings.ShortcutKeys)
    End Sub

    ''' <summary>
    ''' A click in a NumericUpDown's text gives Mono's MouseDown and MouseUp but no MouseClick.
    ''' </summary>
    <Fact>
    Public Sub ClickInTheLocationBoxLetsTheMapSetTheLandmark()
        Dim frmLM As frmLandMarkEdit = GotABot.My.MyProject.Forms.frmLandMarkEdit
        frmLM.UpDnLocX.Value = 10
        frmLM.boolLocationFocused = False
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic) _
            .Invoke(frmLM.UpDnLocX, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
        Assert.True(frmLM.boolLocationFocused)
    End Sub

    <Fact>
    Public Sub GlyphImageIsShownForTheLandmark()
        Dim strFolder As String = IO.Path.Combine("GotAGlyph", "Glyphs")
        IO.Directory.CreateDirectory(strFolder)
        Using bmpGlyph As New Drawing.Bitmap(8, 8)
            bmpGlyph.Save(IO.Path.Combine(strFolder, "TestGlyph.gif"), Drawing.Imaging.ImageFormat.Gif)
        End Using
        Dim frmLM As frmLandMarkEdit = GotABot.My.MyProject.Forms.frmLandMarkEdit
        boolEnableLocalRCC = False
        boolEnableLocalRR = False
        boolEnableGotAGlyph = True
        Try
            frmLM.TextBoxName.Text = "TestGlyph"
            frmLM.picLmLoad()
            Assert.NotNull(frmLM.picLandMark.Image)
            Assert.NotNull(GotABot.My.MyProject.Forms.frmLM_Image.picLM_Large.Image)
        Finally
            boolEnableGotAGlyph = False
        End Try
    End Sub
End Class
