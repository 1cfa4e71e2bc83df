''' <summary>
''' Converts the map image into two grids that the path planner reads: byteNavigationMap, holding a
''' traversal cost per cell, and boolOccupiedCell, holding obstacle flags. When SLAM is on, a
''' thresholded SLAM map is used in place of the image. subConvertMapToArray fills both grids and
''' then calls subAddBufferSpace. That pass spreads a falling cost from every occupied cell into
''' nearby free cells, so it must run after the grids exist.
''' </summary>
Module modNavigationArray

    Public Sub subConvertMapToArray()

        strStatusDriving = "Generating Map Array"
        Call GotABotClass.subUpdateStatusLine()

        If boolSlam = False Then

            Dim ShortX As Short
            Dim shortY As Short
            Dim shortMapSizeX As Short
            Dim shortMapSizeY As Short
            Dim MapColor As Color

            shortMapSizeX = GotABotClass.Map_SizeX - 1
            shortMapSizeY = GotABotClass.Map_SizeY - 1

            For ShortX = 0 To shortMapSizeX
                For shortY = 0 To shortMapsizey
                    ' Cost is the inverted green channel: white (G 255) costs 0, black costs 255,
                    ' and a grey with G 200 costs 55.
                    byteNavigationMap(ShortX, shortY) = 255 - GotABotClass.bmpMap.GetPixel(ShortX, shortY).G
                    MapColor = GotABotClass.bmpMap.GetPixel(ShortX, shortY)
                    ' Only pure black counts as occupied; a dark grey cell gets a high cost but
                    ' stays free.
                    boolOccupiedCell(ShortX, shortY) = (MapColor.R = 0) And (MapColor.G = 0) And (MapColor.B = 0)
                Next

                ' Yields once per column so a large map does not stall the calling thread.
                Call subDoEventsIfMainThread()

            Next

        Else

            Call subThresholdSlamRawMapArrayToMapArray()

        End If


        ' Runs for both map sources, so SLAM maps get the same wall buffers.
        Call subAddBufferSpace()

        strStatusDriving = "Map Array Generated "
        Call GotABotClass.subUpdateStatusLine()

    End Sub

    Public Sub subAddBufferSpace()

        Dim shortDistance As Short
        Dim shortX As Short
        Dim shortXMin As Short
        Dim shortXMax As Short
        Dim shortY As Short
        Dim shortyMin As Short
        Dim shortyMax As Short
        Dim shortValue As Short
        Dim tmcLocation As typeMapCoordinate
        Dim tmcNeighborLocation As typeMapCoordinate
        Dim shortMapSizeX As Short
        Dim shortMapSizeY As Short
        Dim intMaxBufferRange As Short

        shortMapSizeX = GotABotClass.Map_SizeX
        shortMapSizeY = GotABotClass.Map_SizeY

        ' Sets the buffer reach in cells to the bot radius plus six inches, over the grid size,
        ' with 0.5 added before storing; it is then capped at 32 and kept at least 1.
        intBufferSpaceMaxSize = ((sngBotRadius + ftnInchesToMapUnits(6)) / sngGridSize) + 0.5
        If intBufferSpaceMaxSize > 32 Then
            intBufferSpaceMaxSize = 32
        End If

        If intBufferSpaceMaxSize = 0 Then
            intBufferSpaceMaxSize = 1
        End If
        ' Scales the cell count by the grid size to give the range that neighbor distances are
        ' tested against below, trimming the square window to a disc.
        intMaxBufferRange = intBufferSpaceMaxSize * sngGridSize

        For shortX = 0 To shortMapSizeX - 1
            For shortY = 0 To shortMapSizeY - 1
                tmcLocation.X = shortX
                tmcLocation.Y = shortY
                If boolOccupiedCell(shortX, shortY) = True Then
                    shortXMin = shortX - intBufferSpaceMaxSize
                    If shortXMin < 0 Then
                        shortXMin = 0
                    End If
                    shortXMax = shortX + intBufferSpaceMaxSize
                    If shortXMax > shortMapSizeX Then
                        shortXMax = shortMapSizeX
                    End If
                    shortyMin = shortY - intBufferSpaceMaxSize
                    If shortyMin < 0 Then
                        shortyMin = 0
                    End If
                    shortyMax = shortY + intBufferSpaceMaxSize
                    If shortyMax > shortMapSizeY Then
                        shortyMax = shortMapSizeY
                    End If
                    For tmcNeighborLocation.X = shortXMin To shortXMax
                        For tmcNeighborLocation.Y = shortyMin To shortyMax
                            If boolOccupiedCell(tmcNeighborLocation.X, tmcNeighborLocation.Y) = False Then
                                shortDistance = ftnDistanceBetweenLocations(tmcLocation, tmcNeighborLocation)
                                If shortDistance <= intMaxBufferRange Then
                                    ' Cost drops one per inch: a free cell 4 inches from an
                                    ' obstacle gets constMaxBufferSpaceCost - 4, floored at
                                    ' constMinimumBufferSpaceCost.
                                    shortValue = constMaxBufferSpaceCost - ftnMapUnitsToInches(shortDistance)
                                    If shortValue < constMinimumBufferSpaceCost Then
                                        shortValue = constMinimumBufferSpaceCost
                                    End If
                                    ' Only raises a cost, so where buffers overlap the nearest
                                    ' obstacle sets the value, and bitmap costs are never lowered.
                                    If shortValue > byteNavigationMap(tmcNeighborLocation.X, tmcNeighborLocation.Y) Then
                                        byteNavigationMap(tmcNeighborLocation.X, tmcNeighborLocation.Y) = shortValue
                                    End If
                                End If
                            End If
                        Next
                        Call subDoEventsIfMainThread()
                    Next
                End If
            Next
        Next

    End Sub

End Module
