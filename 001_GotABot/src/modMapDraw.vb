' Draws the robot map overlay straight onto the GotABotClass.myMap control: the bot disc and
' heading, its uncertainty box, destination cross, range vectors, landmark markers, path steps and
' small colored dots. Each routine takes map-grid coordinates, multiplies them by sngZoom to get
' pixels, opens its own Graphics with CreateGraphics, draws, then flushes and disposes it. Because
' nothing is drawn through a Paint handler, everything drawn here is lost when the control
' repaints and must be drawn again by the caller. Most routines draw only when boolShowMore is set
' and only on the UI thread; the red and blue dot routines instead marshal the call onto that
' thread. Every routine runs under On Error Resume Next, so a failing draw call is skipped rather
' than raised.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Threading

Module modMapDraw

    ''' <summary>
    ''' Delegate types that let the dot routines below re-invoke themselves on the UI thread through
    ''' GotABotClass.Invoke; the signature must match the Sub passed to AddressOf.
    ''' </summary>
    Delegate Sub DelegateDrawSmallRedCircle(ByVal tmcMapLocation As typeMapCoordinate)
    Delegate Sub DelegateDrawSmallBlueCircle(ByVal tmcMapLocation As typeMapCoordinate)

    ''' <summary>
    ''' Draws the bot as a filled green disc with a yellow heading line, then its uncertainty
    ''' outline, then the landmark overlay if that editor is open. Unlike most routines here it does
    ''' not check boolShowMore, and it tests InvokeRequired on myMap rather than on GotABotClass.
    ''' </summary>
    Sub subDrawBot(ByVal tbpBotPose As typeBotPose)

        On Error Resume Next

        ' A call from a worker thread returns without drawing; nothing is marshaled here.
        If GotABotClass.myMap.InvokeRequired = True Then Exit Sub

        Dim intBotRadius As Integer
        Dim intPixelX As Integer
        Dim intPixelY As Integer

        'Update Pose within boundaries
        tbpBotPose.Location = ftnCheckMapArrayLimits(tbpBotPose.Location)
        ' The pose is a ByVal copy, so clamping and converting it changes only what is drawn, not
        ' the caller's pose.
        tbpBotPose.Orientation = ftnConvertTo360(tbpBotPose.Orientation)


        'Convert to display screen coordinates
        If tbpBotPose.Location.X = 0 And tbpBotPose.Location.Y = 0 Then
            'Bot not initialized yet
        Else
            ' Bot diameter is in physical units; dividing by sngGridSize gives grid cells and
            ' multiplying by sngZoom gives pixels. Example: diameter 30, grid 5, zoom 2 gives a
            ' radius of 6 px; a bot at cell (10,20) is centred at pixel (20,40) and its disc box
            ' starts at (14,34), 12 px wide.
            intBotRadius = CInt(Int(sngBotDiameter / sngGridSize * sngZoom / 2))
            intPixelX = CInt(Int(tbpBotPose.Location.X * sngZoom))
            intPixelY = CInt(Int(tbpBotPose.Location.Y * sngZoom))

            Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
            'Draw bot
            grfMap.DrawArc(Pens.Green, intPixelX - intBotRadius, intPixelY - intBotRadius, sngBotDiameter / sngGridSize * sngZoom, sngBotDiameter / sngGridSize * sngZoom, 0, 360)
            ' Bounding box is offset by the radius so the disc is centred on the bot's pixel
            ' position.
            grfMap.FillEllipse(Brushes.Green, intPixelX - intBotRadius, intPixelY - intBotRadius, sngBotDiameter / sngGridSize * sngZoom, sngBotDiameter / sngGridSize * sngZoom)

            ' Heading line is one radius long. Sine is subtracted because screen Y grows downward,
            ' so with orientation 90 and the example above the end point is (20,34), straight up
            ' from the centre.
            grfMap.DrawLine(Pens.Yellow, intPixelX, intPixelY, CInt(intPixelX + intBotRadius * Math.Cos(ftnDegreeToRadian(tbpBotPose.Orientation))), CInt(intPixelY - intBotRadius * Math.Sin(ftnDegreeToRadian(tbpBotPose.Orientation))))

            ' This call reads the shared tbpBotPose, not the clamped parameter copy used above,
            ' and opens its own Graphics.
            Call subDrawBotUncertaintyOutline()

            grfMap.Flush()
            grfMap.Dispose()
        End If


        ' The landmark marker is redrawn so the bot disc cannot hide it while the landmark editor
        ' is showing.
        If frmLandMarkEdit.Visible = True Then
            Call subDrawLandMark()

            frmLandMarkEdit.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Covers the disc drawn by subDrawBot with a white disc of the same size, so the bot can be
    ''' drawn again elsewhere without leaving a trail. It does nothing unless boolShowMore is set.
    ''' </summary>
    Sub subEraseOldBotLocation(ByVal tmcOldBotLocation As typeMapCoordinate)

        On Error Resume Next

        Dim intBotRadius As Integer
        Dim intPixelX As Integer
        Dim intPixelY As Integer

        If GotABotClass.InvokeRequired = True Then Exit Sub

        ' Pixel position is taken from the location as passed in; the clamped value below is used
        ' only for the uninitialized test.
        intPixelX = CInt(Int(tmcOldBotLocation.X * sngZoom))
        intPixelY = CInt(Int(tmcOldBotLocation.Y * sngZoom))

        ' With boolShowMore off nothing is erased.
        If boolShowMore = True Then
            intBotRadius = CInt(Int(sngBotDiameter / sngGridSize * sngZoom / 2))

            'Update Pose within boundaries
            tmcOldBotLocation = ftnCheckMapArrayLimits(tmcOldBotLocation)

            'Convert to display screen coordinates
            If tmcOldBotLocation.X = 0 And tmcOldBotLocation.Y = 0 Then
                'Bot not initialized yet
            Else
                ' A location of exactly (0,0) is taken as an uninitialized bot and left untouched.
                Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
                'Erase Bot
                grfMap.DrawArc(Pens.White, intPixelX - intBotRadius, intPixelY - intBotRadius, sngBotDiameter / sngGridSize * sngZoom, sngBotDiameter / sngGridSize * sngZoom, 0, 360)
                grfMap.FillEllipse(Brushes.White, intPixelX - intBotRadius, intPixelY - intBotRadius, sngBotDiameter / sngGridSize * sngZoom, sngBotDiameter / sngGridSize * sngZoom)

                grfMap.Flush()
                grfMap.Dispose()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws a yellow-green rectangle spanning location plus and minus LocationUncertainty and two
    ''' lines fanning out to orientation plus and minus OrientationUncertainty, all read from the
    ''' shared tbpBotPose.
    ''' </summary>
    Sub subDrawBotUncertaintyOutline()

        'This routine draws the bots outline with the region of uncertainty

        Dim sngX1 As Single, sngY1 As Single
        Dim sngX2 As Single, sngY2 As Single
        Dim shtX As Int16, shtY As Int16

        On Error Resume Next

        ' Or does not short-circuit, so InvokeRequired is evaluated even when boolShowMore is
        ' already False.
        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        ' The corner then passes through subCheckMapArrayLimits as Int16 and is read back.
        sngX1 = tbpBotPose.Location.X - tbpBotPose.LocationUncertainty.X
        sngY1 = tbpBotPose.Location.Y - tbpBotPose.LocationUncertainty.Y

        ' CShort rounds to the nearest whole cell (halves go to the even value) before the limit
        ' check. Example: location (50,40) with uncertainty (3,2) gives the near corner (47,38).
        shtX = CShort(sngX1)
        shtY = CShort(sngY1)

        ' The corner goes in as Int16 and its clamped value is read back into the Single
        ' variables.
        Call subCheckMapArrayLimits(shtX, shtY)

        sngY1 = shtY
        sngX1 = shtX

        ' The far corner is clamped the same way, so the rectangle stays inside the
        ' map area.
        sngX2 = tbpBotPose.Location.X + tbpBotPose.LocationUncertainty.X
        sngY2 = tbpBotPose.Location.Y + tbpBotPose.LocationUncertainty.Y

        ' Example continued: far corner (53,42); with zoom 2 the rectangle is drawn at (94,76), 12
        ' px by 8 px.
        shtX = CShort(sngX2)
        shtY = CShort(sngY2)

        Call subCheckMapArrayLimits(shtX, shtY)

        sngY2 = shtY
        sngX2 = shtX

        ' The rectangle width and height come from the clamped corners, so a box cut by the map
        ' edge shrinks rather than shifting.
        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        'DrawBotOutline
        grfMap.DrawRectangle(Pens.YellowGreen, _
            (sngX1) * sngZoom, (sngY1) * sngZoom, (sngX2 - sngX1) * sngZoom, (sngY2 - sngY1) * sngZoom)

        'Draw left orientation arrow of region of uncertainty
        grfMap.DrawLine(Pens.YellowGreen, _
                                              tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, _
                                              CInt(tbpBotPose.Location.X * sngZoom + sngBotDiameter / sngGridSize * sngZoom / 2 * Math.Cos(ftnDegreeToRadian(tbpBotPose.Orientation + tbpBotPose.OrientationUncertainty))), _
                                              CInt(tbpBotPose.Location.Y * sngZoom - sngBotDiameter / sngGridSize * sngZoom / 2 * Math.Sin(ftnDegreeToRadian(tbpBotPose.Orientation + tbpBotPose.OrientationUncertainty))))

        'Draw right orientation arrow of region of uncertainty
        grfMap.DrawLine(Pens.YellowGreen, _
                                              tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, _
                                              CInt(tbpBotPose.Location.X * sngZoom + sngBotDiameter / sngGridSize * sngZoom / 2 * Math.Cos(ftnDegreeToRadian(tbpBotPose.Orientation - tbpBotPose.OrientationUncertainty))), _
                                              CInt(tbpBotPose.Location.Y * sngZoom - sngBotDiameter / sngGridSize * sngZoom / 2 * Math.Sin(ftnDegreeToRadian(tbpBotPose.Orientation - tbpBotPose.OrientationUncertainty))))

        ' Each arrow is half a bot diameter long in pixels, the same length as the heading line
        ' from subDrawBot.
        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Marks the destination with a thick red X whose arms span one bot diameter, centred on the
    ''' clamped destination cell. It ignores boolShowMore.
    ''' </summary>
    Sub subDrawDestination(ByVal tmcDestination As typeMapCoordinate)

        On Error Resume Next

        If GotABotClass.InvokeRequired = True Then Exit Sub

        'Draw destination

        Dim intBotRadius As Integer

        ' The pen is created per call and disposed below; the stock Brushes.Red it wraps is shared
        ' and not disposed.
        Dim p As New Pen(Brushes.Red)

        intBotRadius = CInt(Int(sngBotDiameter / sngGridSize * sngZoom / 2))

        'Update Pose within boundaries
        tmcDestination = ftnCheckMapArrayLimits(tmcDestination)

        ' An 8 px width with bevel joins makes the cross stand out over path highlights.
        p.Width = 8.0F
        p.LineJoin = Drawing2D.LineJoin.Bevel

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        ' First diagonal runs top-left to bottom-right and the second bottom-left to top-right;
        ' each is 2 × intBotRadius along both axes. Example: radius 6 at cell (30,30) with zoom 2
        ' gives (54,54)-(66,66) and (54,66)-(66,54).
        grfMap.DrawLine(p, (tmcDestination.X * sngZoom - intBotRadius), (tmcDestination.Y * sngZoom - intBotRadius), (tmcDestination.X * sngZoom + intBotRadius), (tmcDestination.Y * sngZoom + intBotRadius))
        grfMap.DrawLine(p, (tmcDestination.X * sngZoom - intBotRadius), (tmcDestination.Y * sngZoom + intBotRadius), (tmcDestination.X * sngZoom + intBotRadius), (tmcDestination.Y * sngZoom - intBotRadius))

        'Cleanup
        p.Dispose()

        grfMap.Flush()
        grfMap.Dispose()

        ' Lets the UI process pending messages so the cross appears while a long operation is
        ' still running.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Draws a line from the bot out to the point at sngRange along sngRelativeAngle, as worked out
    ''' by ftnLocationFromBot, and marks the end with a small dot of the same color: lime when
    ''' boolGreen is set, red otherwise.
    ''' </summary>
    Sub subDrawVectorFromBot(ByVal sngRange As Single, ByVal sngRelativeAngle As Single, ByVal boolGreen As Boolean)

        'This routine only draws the vector on the map.  No information is stored elsewhere.

        Dim typCoordinate As typeMapCoordinate

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        ' The end point is not clamped here; only the end dot is clamped, inside the dot routines.
        typCoordinate = ftnLocationFromBot(sngRelativeAngle, sngRange)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        If boolGreen Then
            grfMap.DrawLine(Pens.Lime, tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, (typCoordinate.X) * sngZoom, (typCoordinate.Y) * sngZoom)
            Call subDrawSmallLimeCircle(typCoordinate)
        Else
            grfMap.DrawLine(Pens.Red, tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, (typCoordinate.X) * sngZoom, (typCoordinate.Y) * sngZoom)
            ' The red dot goes through subDrawSmallRedCircle, which can marshal itself; here the
            ' call is already on the UI thread, so it draws directly.
            Call subDrawSmallRedCircle(typCoordinate)
        End If


        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Same drawing as subDrawVectorFromBot but starts from any map location, with angle and range
    ''' carried in a typeRangeVector.
    ''' </summary>
    Sub subDrawVector(ByVal tmcStartLocation As typeMapCoordinate, ByVal trvVector As typeRangeVector, ByVal boolGreen As Boolean)

        'This routine only draws the vector on the map.  No information is stored elsewhere.

        Dim typCoordinate As typeMapCoordinate

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        ' ftnLocationFromLocation takes the angle before the range, matching the other overload
        ' below.
        typCoordinate = ftnLocationFromLocation(tmcStartLocation, trvVector.sngAngle, trvVector.sngRange)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        If boolGreen Then
            grfMap.DrawLine(Pens.Lime, tmcStartLocation.X * sngZoom, tmcStartLocation.Y * sngZoom, (typCoordinate.X) * sngZoom, (typCoordinate.Y) * sngZoom)
            Call subDrawSmallLimeCircle(typCoordinate)
        Else
            grfMap.DrawLine(Pens.Red, tmcStartLocation.X * sngZoom, tmcStartLocation.Y * sngZoom, (typCoordinate.X) * sngZoom, (typCoordinate.Y) * sngZoom)
            Call subDrawSmallRedCircle(typCoordinate)
        End If


        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Overload taking range and orientation as separate values; note that range comes before
    ''' orientation in this signature but after it in the call to ftnLocationFromLocation.
    ''' </summary>
    Sub subDrawVector(ByVal tmcStartLocation As typeMapCoordinate, ByVal sngRange As Single, ByVal sngOrientation As Single, ByVal boolGreen As Boolean)

        'This routine only draws the vector on the map.  No information is stored elsewhere.

        Dim typCoordinate As typeMapCoordinate

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        typCoordinate = ftnLocationFromLocation(tmcStartLocation, sngOrientation, sngRange)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        If boolGreen Then
            grfMap.DrawLine(Pens.Lime, tmcStartLocation.X * sngZoom, tmcStartLocation.Y * sngZoom, (typCoordinate.X) * sngZoom, (typCoordinate.Y) * sngZoom)
            Call subDrawSmallLimeCircle(typCoordinate)
        Else
            grfMap.DrawLine(Pens.Red, tmcStartLocation.X * sngZoom, tmcStartLocation.Y * sngZoom, (typCoordinate.X) * sngZoom, (typCoordinate.Y) * sngZoom)
            Call subDrawSmallRedCircle(typCoordinate)
        End If


        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a line from the shared bot pose to a clamped landmark cell, then redraws the landmark
    ''' overlay if the editor is open.
    ''' </summary>
    Sub subDrawBotToLM(ByVal tmcLM As typeMapCoordinate, ByVal colColor As System.Drawing.Color)

        'This routine only draws a line on the map connecting the bot and a landmark
        'No information is stored elsewhere.

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        'Update Pose within boundaries
        tmcLM = ftnCheckMapArrayLimits(tmcLM)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        ' Only green, yellow, gray and blue have their own pens; any other color is drawn red.
        ' Color = also compares whether the color is named, so a color built from ARGB values does
        ' not match the named constant and is drawn red.
        If colColor = Color.Green Then
            grfMap.DrawLine(Pens.Green, tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, (tmcLM.X) * sngZoom, (tmcLM.Y) * sngZoom)
        ElseIf colColor = Color.Yellow Then
            grfMap.DrawLine(Pens.Yellow, tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, (tmcLM.X) * sngZoom, (tmcLM.Y) * sngZoom)
        ElseIf colColor = Color.Gray Then
            grfMap.DrawLine(Pens.Gray, tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, (tmcLM.X) * sngZoom, (tmcLM.Y) * sngZoom)
        ElseIf colColor = Color.Blue Then
            grfMap.DrawLine(Pens.Blue, tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, (tmcLM.X) * sngZoom, (tmcLM.Y) * sngZoom)
        Else
            grfMap.DrawLine(Pens.Red, tbpBotPose.Location.X * sngZoom, tbpBotPose.Location.Y * sngZoom, (tmcLM.X) * sngZoom, (tmcLM.Y) * sngZoom)
        End If

        ' The landmark redraw opens its own Graphics before this one is flushed, so its marker is
        ' drawn on top of the line.
        If frmLandMarkEdit.Visible Then
            Call subDrawLandMark()

            frmLandMarkEdit.Refresh()
        End If

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the landmark being edited: a small CornflowerBlue dot at its location and a
    ''' CornflowerBlue outline of its valid area, both read from the editor's up-down controls.
    ''' </summary>
    Sub subDrawLandMark()

        On Error Resume Next

        Dim sngLMValidAreaX As Single, sngLMValidAreaY As Single, sngLMValidAreaWidth As Single, sngLMValidAreaHeight As Single
        Dim sngLMX As Single, sngLMY As Single
        Dim sngLMRadius As Single
        Dim shtX As Int16, shtY As Int16

        If GotABotClass.InvokeRequired = True Then Exit Sub

        'Draw Valid Area
        sngLMX = CSng(frmLandMarkEdit.UpDnLocX.Value)
        sngLMY = CSng(frmLandMarkEdit.UpDnLocY.Value)

        ' The location is rounded to Int16 cells and clamped to the map, like the uncertainty
        ' corners above.
        shtX = CShort(sngLMX)
        shtY = CShort(sngLMY)

        Call subCheckMapArrayLimits(shtX, shtY)

        sngLMY = shtY
        sngLMX = shtX

        sngLMValidAreaX = CSng(frmLandMarkEdit.UpDnValidX.Value)
        sngLMValidAreaY = CSng(frmLandMarkEdit.UpDnValidY.Value)

        ' Only the valid-area origin is clamped; width and height below are used as entered, so
        ' the outline can run past the map edge.
        shtX = CShort(sngLMValidAreaX)
        shtY = CShort(sngLMValidAreaY)

        Call subCheckMapArrayLimits(shtX, shtY)

        sngLMValidAreaY = shtY
        sngLMValidAreaX = shtX

        sngLMValidAreaWidth = CSng(frmLandMarkEdit.UpDnValidWidth.Value)
        sngLMValidAreaHeight = CSng(frmLandMarkEdit.UpDnValidHeight.Value)

        'Draw center of Landmark
        sngLMRadius = 4 * sngZoom
        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        grfMap.DrawArc(Pens.CornflowerBlue, sngLMX * sngZoom - sngLMRadius / 2, sngLMY * sngZoom - sngLMRadius / 2, sngLMRadius, sngLMRadius, 0, 360)
        grfMap.FillEllipse(Brushes.CornflowerBlue, sngLMX * sngZoom - sngLMRadius / 2, sngLMY * sngZoom - sngLMRadius / 2, sngLMRadius, sngLMRadius)

        'Draw Bounding Rectangle
        grfMap.DrawRectangle(Pens.CornflowerBlue, (sngLMValidAreaX) * sngZoom, (sngLMValidAreaY) * sngZoom, (sngLMValidAreaWidth) * sngZoom, (sngLMValidAreaHeight) * sngZoom)

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Fills one map cell with a dot sngZoom pixels across in one of five named colors; any other
    ''' color is drawn green. Coordinates are cells, not pixels.
    ''' </summary>
    Sub subDrawMapPixel(ByVal intPixelX As Int16, ByVal intPixelY As Int16, ByVal colPixel As System.Drawing.Color)

        On Error Resume Next

        If GotABotClass.InvokeRequired = True Then Exit Sub

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        If colPixel = Color.Red Then
            ' The box starts one zoom step up and left of the cell's pixel position. Example: cell
            ' (10,5) at zoom 3 is drawn as a 3 px dot with its box at (27,12).
            grfMap.DrawArc(Pens.Red, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Red, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom)
        ElseIf colPixel = Color.Yellow Then
            grfMap.DrawArc(Pens.Yellow, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Yellow, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom)
        ElseIf colPixel = Color.Black Then
            grfMap.DrawArc(Pens.Black, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Black, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom)
        ElseIf colPixel = Color.White Then
            grfMap.DrawArc(Pens.White, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.White, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom)
        ElseIf colPixel = Color.CornflowerBlue Then
            grfMap.DrawArc(Pens.CornflowerBlue, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.CornflowerBlue, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom)
        Else
            grfMap.DrawArc(Pens.Green, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Green, intPixelX * sngZoom - sngZoom, intPixelY * sngZoom - sngZoom, sngZoom, sngZoom)
        End If

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Shows the planned route by walking from the bot's cell to the cheapest neighbouring cell of
    ''' intPathArray, step after step, highlighting each step in yellow, then drawing the bot and
    ''' destination again on top.
    ''' </summary>
    Sub subShowPath(ByVal tmcDestination As typeMapCoordinate)

        On Error Resume Next

        Dim boolCloseToWall As Boolean
        Dim typPoint As typeMapCoordinate
        Dim typNextStep As typeMapCoordinate

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        On Error Resume Next


        'Determine path by identifying path step with lowest cost
        boolCloseToWall = False

        ' Both the walk start and the previous-point marker begin at the bot's own location.
        typNextStep.X = tbpBotPose.Location.X
        typNextStep.Y = tbpBotPose.Location.Y
        typPoint = tbpBotPose.Location

        ' boolCloseToWall is passed into the neighbour search and then handed to the highlight for
        ' that step.
        typNextStep = ftnFindLowestCostNeighbor(typNextStep, boolCloseToWall)

        subHighLightPathStep(typNextStep.X, typNextStep.Y, boolCloseToWall)

        ' The walk goes on while the step has not reached constDestinationCost or has moved from
        ' the previous point, and stops at once if boolStop or boolShutDown is set. And binds
        ' tighter than Or in this condition.
        Do While (intPathArray(typNextStep.X, typNextStep.Y) <> constDestinationCost And typNextStep.X <> typPoint.X Or typNextStep.Y <> typPoint.Y) And Not boolStop And Not boolShutDown
            'Still a point in the path

            typPoint = typNextStep
            typNextStep = ftnFindLowestCostNeighbor(typNextStep, boolCloseToWall)

            subHighLightPathStep(typNextStep.X, typNextStep.Y, boolCloseToWall)
        Loop

        ' The yellow step discs cover the bot and the destination, so both are drawn again last.
        Call subDrawBot(tbpBotPose)
        Call subDrawDestination(tmcDestination)

    End Sub

    ''' <summary>
    ''' Draws a yellow disc the size of the bot centred on a path cell; both branches draw the same
    ''' shape and color.
    ''' </summary>
    Sub subHighLightPathStep(ByVal intPathX As Int16, ByVal intPathY As Int16, ByVal boolNearWall As Boolean)

        On Error Resume Next

        Dim intBotRadius As Integer

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        intBotRadius = CInt(Int(sngBotDiameter / sngGridSize * sngZoom / 2))

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        If boolNearWall Then
            grfMap.DrawArc(Pens.Yellow, intPathX * sngZoom - intBotRadius, intPathY * sngZoom - intBotRadius, sngBotDiameter / sngGridSize * sngZoom, sngBotDiameter / sngGridSize * sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Yellow, intPathX * sngZoom - intBotRadius, intPathY * sngZoom - intBotRadius, sngBotDiameter / sngGridSize * sngZoom, sngBotDiameter / sngGridSize * sngZoom)
        Else
            grfMap.DrawArc(Pens.Yellow, intPathX * sngZoom - intBotRadius, intPathY * sngZoom - intBotRadius, (sngBotDiameter / sngGridSize) * sngZoom, (sngBotDiameter / sngGridSize) * sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Yellow, intPathX * sngZoom - intBotRadius, intPathY * sngZoom - intBotRadius, sngBotDiameter / sngGridSize * sngZoom, sngBotDiameter / sngGridSize * sngZoom)
        End If

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a lime dot 5 × sngZoom pixels across, centred on the clamped cell; a cell of (0,0) is
    ''' skipped. Example: cell (10,10) at zoom 2 gives a 10 px dot with its box at (15,15).
    ''' </summary>
    Sub subDrawSmallLimeCircle(ByVal tmcMapLocation As typeMapCoordinate)

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        'Update Pose within boundaries
        tmcMapLocation = ftnCheckMapArrayLimits(tmcMapLocation)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        'Convert to display screen coordinates
        If tmcMapLocation.X = 0 And tmcMapLocation.Y = 0 Then
            'Bot not initialized yet
        Else
            grfMap.DrawArc(Pens.Lime, (tmcMapLocation.X) * sngZoom - 5 * sngZoom / 2, (tmcMapLocation.Y) * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Lime, (tmcMapLocation.X) * sngZoom - 5 * sngZoom / 2, (tmcMapLocation.Y) * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom)
        End If

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Red dot routine that can be called from any thread. Off the UI thread, while not shutting
    ''' down and with boolShowMore set, it calls itself on the UI thread through
    ''' GotABotClass.Invoke, which blocks until the draw is done.
    ''' </summary>
    Sub subDrawSmallRedCircle(ByVal tmcMapLocation As typeMapCoordinate)

        On Error Resume Next

        If GotABotClass.InvokeRequired And Not boolShutDown And boolShowMore Then
            Dim p As New DelegateDrawSmallRedCircle(AddressOf subDrawSmallRedCircle)

            GotABotClass.Invoke(p, New Object() {tmcMapLocation})

            GotABotClass.Invoke(p)

            ' Slows the calling worker thread by 50 ms after each marshaled draw.
            Thread.Sleep(50)

        ElseIf boolShowMore = False Or GotABotClass.InvokeRequired = True Then
            'Do nothing
        Else
            'Update Pose within boundaries
            tmcMapLocation = ftnCheckMapArrayLimits(tmcMapLocation)

            ' Reached only on the UI thread with boolShowMore set; draws the same 5 × sngZoom dot
            ' as the lime routine, in red.
            Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
            'Convert to display screen coordinates
            If tmcMapLocation.X = 0 And tmcMapLocation.Y = 0 Then
                'Bot not initialized yet
            Else
                grfMap.DrawArc(Pens.Red, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom, 0, 360)
                grfMap.FillEllipse(Brushes.Red, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom)
            End If

            grfMap.Flush()
            grfMap.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Purple form of the small dot: UI thread only, boolShowMore required, (0,0) skipped.
    ''' </summary>
    Sub subDrawSmallPurpleCircle(ByVal tmcMapLocation As typeMapCoordinate)

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        'Update Pose within boundaries
        tmcMapLocation = ftnCheckMapArrayLimits(tmcMapLocation)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        'Convert to display screen coordinates
        If tmcMapLocation.X = 0 And tmcMapLocation.Y = 0 Then
            'Bot not initialized yet
        Else
            grfMap.DrawArc(Pens.Purple, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Purple, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom)
        End If

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Yellow form of the small dot, with the same checks as the purple one.
    ''' </summary>
    Sub subDrawSmallyellowCircle(ByVal tmcMapLocation As typeMapCoordinate)

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        'Update Pose within boundaries
        tmcMapLocation = ftnCheckMapArrayLimits(tmcMapLocation)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        'Convert to display screen coordinates
        If tmcMapLocation.X = 0 And tmcMapLocation.Y = 0 Then
            'Bot not initialized yet
        Else
            grfMap.DrawArc(Pens.Yellow, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom, 0, 360)
            grfMap.FillEllipse(Brushes.Yellow, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom)
        End If

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

    ''' <summary>
    ''' Blue dot that marshals itself onto the UI thread like the red one, passing the coordinate
    ''' through Invoke, then sleeping 50 ms and returning.
    ''' </summary>
    Sub subDrawSmallBlueCircle(ByVal tmcMapLocation As typeMapCoordinate)

        On Error Resume Next

        If GotABotClass.InvokeRequired And Not boolShutDown And boolShowMore Then
            Dim p As New DelegateDrawSmallBlueCircle(AddressOf subDrawSmallBlueCircle)

            GotABotClass.Invoke(p, New Object() {tmcMapLocation})

            Thread.Sleep(50)
            Exit Sub

        ElseIf boolShowMore = False Or GotABotClass.InvokeRequired = True Then
            Exit Sub
        Else
            'Update Pose within boundaries
            tmcMapLocation = ftnCheckMapArrayLimits(tmcMapLocation)

            Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
            'Convert to display screen coordinates
            If tmcMapLocation.X = 0 And tmcMapLocation.Y = 0 Then
                'Bot not initialized yet
            Else
                grfMap.DrawArc(Pens.Blue, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom, 0, 360)
                grfMap.FillEllipse(Brushes.Blue, tmcMapLocation.X * sngZoom - 5 * sngZoom / 2, tmcMapLocation.Y * sngZoom - 5 * sngZoom / 2, 5 * sngZoom, 5 * sngZoom)
            End If

            grfMap.Flush()
            grfMap.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Marks a bumper as a red dot on the bot's rim at the given angle relative to the bot, placed
    ''' by ftnLocationFromBot at half a bot diameter.
    ''' </summary>
    Sub subDrawBumperSwitch(ByVal sngRelativeAngle As Single)

        'This routine draws the location of each bumper.

        Dim sngBumperD As Single
        Dim tmcBumperLocation As typeMapCoordinate

        On Error Resume Next

        If boolShowMore = False Or GotABotClass.InvokeRequired = True Then Exit Sub

        ' The dot is a quarter of the bot's pixel diameter. Example: diameter 30, grid 5, zoom 2
        ' gives 3 px.
        sngBumperD = sngBotDiameter / sngGridSize / 4 * sngZoom

        tmcBumperLocation = ftnLocationFromBot(sngRelativeAngle, sngBotDiameter / 2)

        Dim grfMap As Graphics = GotABotClass.myMap.CreateGraphics
        'Convert to display screen coordinates
        If tmcBumperLocation.X = 0 And tmcBumperLocation.Y = 0 Then
            'Bot not initialized yet
        Else
            grfMap.DrawArc(Pens.Red, tmcBumperLocation.X * sngZoom - sngBumperD / 2, tmcBumperLocation.Y * sngZoom - sngBumperD / 2, sngBumperD, sngBumperD, 0, 360)
            grfMap.FillEllipse(Brushes.Red, tmcBumperLocation.X * sngZoom - sngBumperD / 2, tmcBumperLocation.Y * sngZoom - sngBumperD / 2, sngBumperD, sngBumperD)
        End If

        grfMap.Flush()
        grfMap.Dispose()

    End Sub

End Module
