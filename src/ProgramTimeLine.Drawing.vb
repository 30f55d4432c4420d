' Paints a circular timeline onto graphAreaPanel: the background goes down first, then one pie
' wedge for each visible object, coloured by the palette type and the effect type, with inner
' bands for fades. Selection, pre-selection and range overlays come next, then the rim, the hub
' and the tick marks, then the simulation markers, and last the grey centre disc. The handler
' reads state shared across the class: the parallel lists viewObjectIndexList, viewObjectTypeList
' and viewObjectPieParamList (read at the same index), colorObjectList, the selection and range
' ids, and ctrlMode, groupType and anotherType. A time value becomes an angle by subtracting
' getCircleStartTime() and dividing by ms_width, and Common.getAngleOfDrawing turns that angle
' into the one passed to GDI+. Each layer overdraws the ones before it, so the order of the steps
' sets what stays visible.
Partial Public Class ProgramTimeLine
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Nothing is drawn unless fContentsRender is True.
    ''' </summary>
    Private Sub graphAreaPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles graphAreaPanel.Paint
        If fContentsRender = False Then Exit Sub
        Dim watch As New Stopwatch()

        Dim g As Graphics
        Dim camera_input As Rectangle
        Dim viejo_pen As Pen
        Dim preSelectPen As Pen
        Dim currentLineColor As Color
        Dim nextLineColor As Color
        Dim inList As Integer
        Dim mainCircle As Rectangle
        Dim subCircle As Rectangle
        Dim uzuCircle As Rectangle
        Dim handrChr As Rectangle
        Dim eachObject As Integer
        Dim selectedPos As Integer
        Dim preSelectedPos As Integer
        Dim currentStartPos As Integer
        Dim startAngleSize As Single
        Dim tmpAngleSize As Single
        Dim rangeStartObject As Object
        Dim rangeEndObject As Object
        Dim tmpColor As Color
        Dim wpvp As Integer
        Dim ratio As Double
        Dim simAbrush As SolidBrush
        ' Declared As Object, so BaseColor, FadeInTime and Another are resolved late-bound at run
        ' time, which needs Option Strict Off.
        Dim refObject As Object = Nothing


        g = e.Graphics

        ratio = ms_width
        ' Panel bounds shrunk by one pixel so outlines drawn on this rectangle stay inside the
        ' client area; a 400x300 panel gives 0,0,399,299.
        camera_input = New Rectangle(0, 0, graphAreaPanel.Width - 1, graphAreaPanel.Height - 1)
        ' Centred ellipse whose half-size is Width/4+36 ("/" gives a Double, then CInt rounds).
        ' For 399x299 this gives X = CInt(199 - 135.75) = 63, width = 136 << 1 = 272, Y = 38,
        ' height = 222.
        mainCircle = New Rectangle(CInt((camera_input.Width >> 1) - (camera_input.Width / 4 + 36)), CInt((camera_input.Height >> 1) - (camera_input.Height / 4 + 36)), CInt(camera_input.Width / 4 + 36) << 1, CInt(camera_input.Height / 4 + 36) << 1)
        ' Same centring as mainCircle with an offset of 20, so this ellipse is smaller.
        subCircle = New Rectangle(CInt((camera_input.Width >> 1) - (camera_input.Width / 4 + 20)), CInt((camera_input.Height >> 1) - (camera_input.Height / 4 + 20)), CInt(camera_input.Width / 4 + 20) << 1, CInt(camera_input.Height / 4 + 20) << 1)
        ' Built with the same offset of 20 as subCircle, so it is the same rectangle; which of the
        ' two is used depends on ctrlMode and the palette branch.
        uzuCircle = New Rectangle(CInt((camera_input.Width >> 1) - (camera_input.Width / 4 + 20)), CInt((camera_input.Height >> 1) - (camera_input.Height / 4 + 20)), CInt(camera_input.Width / 4 + 20) << 1, CInt(camera_input.Height / 4 + 20) << 1)
        ' Smallest of the four rings, with offset 12. Because the centre disc is later filled out
        ' to Width/4+5, a wedge filled into these rectangles shows only as a band between that
        ' disc and the ring's edge.
        handrChr = New Rectangle(CInt((camera_input.Width >> 1) - (camera_input.Width / 4 + 12)), CInt((camera_input.Height >> 1) - (camera_input.Height / 4 + 12)), CInt(camera_input.Width / 4 + 12) << 1, CInt(camera_input.Height / 4 + 12) << 1)

        ' Time that maps to angle 0, the start of the visible cycle.
        currentStartPos = getCircleStartTime()
        ' Exclusive end of the visible window; the simulation markers are drawn only for times in
        ' [currentStartPos, wpvp).
        wpvp = currentStartPos + circleTime
        ' Inset in pixels for type-1 entries: their wedges are drawn inside a rectangle shrunk by
        ' inList on each side, so the outer rim of the ring around them stays visible.
        If ctrlMode = 2 Then
            inList = 20
        Else
            inList = 10
        End If
        ' Every view entry must index a valid colorObjectList item. If any does not (for example
        ' index 5 with 5 colour objects), the whole paint is abandoned, background included.
        For eachObject = 0 To viewObjectIndexList.Count - 1
            If viewObjectIndexList(eachObject) > colorObjectList.Count - 1 Then
                Exit Sub
            End If
        Next

        '背景を描画
        g.FillRectangle(Brushes.LightGray, 0, 0, graphAreaPanel.Width, graphAreaPanel.Height)
        ' Light grey fill, then a dark grey ellipse inset by 4 pixels, giving the empty dial with
        ' a light rim.
        g.FillEllipse(Brushes.LightGray, 0, 0, graphAreaPanel.Width - 1, graphAreaPanel.Height - 1)
        g.FillEllipse(Brushes.DarkGray, 4, 4, graphAreaPanel.Width - 9, graphAreaPanel.Height - 9)

        ' Draws the entries in list order, so later wedges cover earlier ones where they overlap.
        ' currentLineColor carries the previous entry's BaseColor, and the inner fade band is
        ' painted with it, showing the colour being faded from.
        For i As Integer = 0 To viewObjectIndexList.Count - 1
            ' A type-1 entry at position 0 has no predecessor, so its fade colour comes from
            ' drawLoopFadeColor. "And" does not short-circuit, but only i = 0 can make the test
            ' true.
            If i = 0 And viewObjectTypeList(i) = 1 Then currentLineColor = drawLoopFadeColor
            refObject = colorObjectList(viewObjectIndexList(i))
            ' Palette type picks the colouring scheme. For a palette type not listed, no wedge is
            ' drawn for the entry, but currentLineColor is still advanced.
            Select Case (Common.getPaletteType(groupType))
                Case 1
                    If viewObjectTypeList(i) = 1 Then
                        ' Type-1 entries use the inset rectangle; other entries fill the full
                        ' camera_input.
                        fillPieWithColor(g, refObject.BaseColor, New Rectangle(camera_input.X + inList, camera_input.Y + inList, camera_input.Width - (inList << 1), camera_input.Height - (inList << 1)), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    Else
                        fillPieWithColor(g, refObject.BaseColor, camera_input, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    End If
                    ' Only effect types 0, 2, 3 and 8 get inner bands; any other effect shows just
                    ' the base wedge.
                    Select Case (Common.getEffectType(colorObjectList(viewObjectIndexList(i))))
                        Case 0, 2, 3, 8
                            ' For groupType 0 only the fade band is drawn, in the small ring
                            ' (subCircle in mode 2, handrChr otherwise), and only when FadeInTime
                            ' is positive.
                            If groupType = 0 Then
                                If refObject.FadeInTime > 0 Then
                                    If ctrlMode = 2 Then
                                        fillPieWithColor(g, currentLineColor, subCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    Else
                                        fillPieWithColor(g, currentLineColor, handrChr, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    End If
                                End If
                            Else
                                ' Here the fade band uses the larger ring (mainCircle in mode 2,
                                ' uzuCircle otherwise). The "another" band drawn after it in a
                                ' smaller ring then covers its inner part, leaving two concentric
                                ' bands.
                                If refObject.FadeInTime > 0 Then
                                    If ctrlMode = 2 Then
                                        fillPieWithColor(g, currentLineColor, mainCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    Else
                                        fillPieWithColor(g, currentLineColor, uzuCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    End If
                                End If
                                ' An anotherType of -1 turns off the extra band; any other value
                                ' is passed with the object's Another value to
                                ' Common.getAnotherColor.
                                If anotherType <> -1 Then
                                    If ctrlMode = 2 Then
                                        fillPieWithColor(g, Common.getAnotherColor(anotherType, refObject.Another), subCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    Else
                                        fillPieWithColor(g, Common.getAnotherColor(anotherType, refObject.Another), handrChr, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    End If
                                End If
                            End If
                    End Select
                Case 2
                    ' This palette keeps only red and green: blue is forced to 0, and FromArgb
                    ' with three arguments makes the colour opaque. For example, (200,120,80)
                    ' becomes (200,120,0).
                    tmpColor = Color.FromArgb(refObject.BaseColor.R, refObject.BaseColor.G, 0)
                    ' The previous colour is reduced the same way so the fade band matches the
                    ' scheme.
                    nextLineColor = Color.FromArgb(currentLineColor.R, currentLineColor.G, 0)
                    If viewObjectTypeList(i) = 1 Then
                        fillPieWithColor(g, tmpColor, New Rectangle(camera_input.X + inList, camera_input.Y + inList, camera_input.Width - (inList << 1), camera_input.Height - (inList << 1)), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    Else
                        fillPieWithColor(g, tmpColor, camera_input, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    End If

                    Select Case (Common.getEffectType(colorObjectList(viewObjectIndexList(i))))
                        Case 0, 2, 3, 8
                            If groupType = 0 Then
                                If refObject.FadeInTime > 0 Then
                                    If ctrlMode = 2 Then
                                        fillPieWithColor(g, nextLineColor, subCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    Else
                                        fillPieWithColor(g, nextLineColor, handrChr, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    End If
                                End If
                            Else
                                If refObject.FadeInTime > 0 Then
                                    If ctrlMode = 2 Then
                                        fillPieWithColor(g, nextLineColor, mainCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    Else
                                        fillPieWithColor(g, nextLineColor, uzuCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    End If
                                End If
                                If anotherType <> -1 Then
                                    If ctrlMode = 2 Then
                                        fillPieWithColor(g, Common.getAnotherColor(anotherType, refObject.Another), subCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    Else
                                        fillPieWithColor(g, Common.getAnotherColor(anotherType, refObject.Another), handrChr, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                    End If
                                End If
                            End If
                    End Select
                Case 4
                    ' Base wedge colour is Common.getColorFromLavel applied to the umber colour,
                    ' with the object's red channel used as the level.
                    tmpColor = Common.getColorFromLavel(Common.getUmberColor(), refObject.BaseColor.R)
                    If viewObjectTypeList(i) = 1 Then
                        fillPieWithColor(g, tmpColor, New Rectangle(camera_input.X + inList, camera_input.Y + inList, camera_input.Width - (inList << 1), camera_input.Height - (inList << 1)), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    Else
                        fillPieWithColor(g, tmpColor, camera_input, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    End If

                    Select Case (Common.getEffectType(colorObjectList(viewObjectIndexList(i))))
                        Case 0, 2, 3, 8
                            If refObject.FadeInTime > 0 Then
                                ' The fade band uses the same umber scaling, with the previous
                                ' entry's red channel as the level.
                                tmpColor = Common.getColorFromLavel(Common.getUmberColor(), currentLineColor.R)
                                If ctrlMode = 2 Then
                                    fillPieWithColor(g, tmpColor, mainCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                Else
                                    fillPieWithColor(g, tmpColor, uzuCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                End If
                            End If
                            ' A second band of white, scaled by the object's green channel, is
                            ' drawn whatever FadeInTime is, and sits inside the fade band because
                            ' its ring is smaller.
                            nextLineColor = Common.getColorFromLavel(Color.White, refObject.BaseColor.G)
                            If ctrlMode = 2 Then
                                fillPieWithColor(g, nextLineColor, subCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                            Else
                                fillPieWithColor(g, nextLineColor, handrChr, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                            End If
                    End Select
                ' Palette types 0 and 3 draw the base colour plus, for effects 0 and 3 only, a
                ' fade band in the larger ring.
                Case 0, 3
                    If viewObjectTypeList(i) = 1 Then
                        fillPieWithColor(g, refObject.BaseColor, New Rectangle(camera_input.X + inList, camera_input.Y + inList, camera_input.Width - (inList << 1), camera_input.Height - (inList << 1)), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    Else
                        fillPieWithColor(g, refObject.BaseColor, camera_input, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    End If

                    ' Effects 2 and 8 get no band in this palette, unlike the palettes above.
                    Select Case (Common.getEffectType(refObject))
                        Case 0, 3
                            If refObject.FadeInTime > 0 Then
                                If ctrlMode = 2 Then
                                    fillPieWithColor(g, currentLineColor, mainCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                Else
                                    fillPieWithColor(g, currentLineColor, uzuCircle, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                                End If
                            End If
                    End Select
            End Select
            ' Becomes the fade colour for the next entry.
            currentLineColor = refObject.BaseColor
            refObject = Nothing
        Next

        '選択オブジェクトを描画
        If selectObjectId <> -1 Then
            ' IndexOf returns the first position holding the selected id. If that position is type
            ' 1, no outline is drawn, even if a later position holds the same id.
            eachObject = viewObjectIndexList.IndexOf(selectObjectId)
            If eachObject > -1 Then
                If viewObjectTypeList(eachObject) <> 1 Then
                    viejo_pen = New Pen(Brushes.Red, 3)
                    g.DrawPie(viejo_pen, New Rectangle(camera_input.X + 5, camera_input.Y + 5, camera_input.Width - 10, camera_input.Height - 10), Common.getAngleOfDrawing(viewObjectPieParamList(eachObject).StartAngle), viewObjectPieParamList(eachObject).AngleSize)
                    ' The two red pies trace the wedge at the outer edge (inset 5) and at radius
                    ' Width/4+6 just outside the hub. DrawPie also draws both radii to the centre,
                    ' and the grey disc filled later hides their inner part. For a 400-wide panel:
                    ' X = 200 - 100 - 6 = 94, size 212.
                    g.DrawPie(viejo_pen, New Rectangle((graphAreaPanel.Width >> 1) - ((graphAreaPanel.Width / 4)) - 6, (graphAreaPanel.Height >> 1) - ((graphAreaPanel.Height / 4)) - 6, ((graphAreaPanel.Width >> 1) + 12), ((graphAreaPanel.Height >> 1) + 12)), Common.getAngleOfDrawing(viewObjectPieParamList(eachObject).StartAngle), viewObjectPieParamList(eachObject).AngleSize)
                    viejo_pen.Dispose()
                End If
            End If
        End If
        ' Pre-selection is outlined the same way, but in a colour derived from the object.
        If preSelectObjectId <> -1 Then
            eachObject = viewObjectIndexList.IndexOf(preSelectObjectId)
            If eachObject > -1 Then
                If viewObjectTypeList(eachObject) <> 1 Then
                    refObject = colorObjectList(viewObjectIndexList(eachObject))
                    ' Pen colour is the RGB inverse of the base colour, so it contrasts with the
                    ' wedge; (200,50,0) gives (55,205,255).
                    preSelectPen = New Pen(Color.FromArgb(255 - refObject.BaseColor.R, 255 - refObject.BaseColor.G, 255 - refObject.BaseColor.B), 3)
                    g.DrawPie(preSelectPen, New Rectangle(camera_input.X + 5, camera_input.Y + 5, camera_input.Width - 10, camera_input.Height - 10), Common.getAngleOfDrawing(viewObjectPieParamList(eachObject).StartAngle), viewObjectPieParamList(eachObject).AngleSize)
                    g.DrawPie(preSelectPen, New Rectangle((graphAreaPanel.Width >> 1) - ((graphAreaPanel.Width / 4)) - 6, (graphAreaPanel.Height >> 1) - ((graphAreaPanel.Height / 4)) - 6, ((graphAreaPanel.Width >> 1) + 12), ((graphAreaPanel.Height >> 1) + 12)), Common.getAngleOfDrawing(viewObjectPieParamList(eachObject).StartAngle), viewObjectPieParamList(eachObject).AngleSize)
                    preSelectPen.Dispose()
                    refObject = Nothing
                End If
            End If
        End If


        ' Outlines in blue the span from the first to the last object of rangeObjectList, using
        ' their wedge angles when they are visible.
        If rangeObjectList.Count > 0 Then
            rangeStartObject = colorObjectList(rangeObjectList(0))
            rangeEndObject = colorObjectList(rangeObjectList.Count - 1)
            selectedPos = -1
            ' Start comes from the first non-type-1 position of the first range object; if there
            ' is none, the span starts at angle 0.
            For eachObject = 0 To viewObjectIndexList.Count - 1
                If viewObjectIndexList(eachObject) = rangeObjectList(0) Then
                    If Not viewObjectTypeList(eachObject) = 1 Then
                        selectedPos = eachObject
                        Exit For
                    End If
                End If
            Next
            ' If the first range object is not visible, the span starts at angle 0.
            If selectedPos > -1 Then
                startAngleSize = viewObjectPieParamList(selectedPos).StartAngle
            Else
                startAngleSize = 0
            End If
            preSelectedPos = -1
            ' End comes from the last range object. Sweep = its EndAngle minus the start, or up to
            ' 360 when it is not visible; for example start 90 with no visible end gives a sweep
            ' of 270.
            For eachObject = 0 To viewObjectIndexList.Count - 1
                If viewObjectIndexList(eachObject) = rangeObjectList(rangeObjectList.Count - 1) Then
                    If Not viewObjectTypeList(eachObject) = 1 Then
                        preSelectedPos = eachObject
                        Exit For
                    End If
                End If
            Next
            ' If the last range object is not visible, the sweep runs from the start up to 360.
            If preSelectedPos > -1 Then
                tmpAngleSize = viewObjectPieParamList(preSelectedPos).EndAngle - startAngleSize
            Else
                tmpAngleSize = 360 - startAngleSize
            End If
            ' Drawn only when at least one end is visible, so a range that spans past both sides
            ' of the window shows no outline.
            If selectedPos <> -1 Or preSelectedPos <> -1 Then
                viejo_pen = New Pen(Brushes.Blue, 3)
                g.DrawPie(viejo_pen, New Rectangle(camera_input.X + 5, camera_input.Y + 5, camera_input.Width - 10, camera_input.Height - 10), Common.getAngleOfDrawing(startAngleSize), tmpAngleSize)
                g.DrawPie(viejo_pen, New Rectangle((graphAreaPanel.Width >> 1) - ((graphAreaPanel.Width / 4)) - 6, (graphAreaPanel.Height >> 1) - ((graphAreaPanel.Height / 4)) - 6, ((graphAreaPanel.Width >> 1) + 12), ((graphAreaPanel.Height >> 1) + 12)), Common.getAngleOfDrawing(startAngleSize), tmpAngleSize)
                viejo_pen.Dispose()

            End If
        End If

        'rangeSelect
        If (rangeStart <> -1) And (rangeEnd <> -1) Then
            ' Height-1 rectangles let IntersectsWith act as a one-dimensional overlap test on the
            ' time axis. rangeStart 5000 and rangeEnd 2000 give X 2000 and width 3000, so drag
            ' direction doesn't matter here.
            Dim rangeArea As New Rectangle(Math.Min(rangeStart, rangeEnd), 0, Math.Max(rangeStart - rangeEnd, rangeEnd - rangeStart), 1)
            ' The visible time window, from the circle's start time, circleTime long.
            Dim viewablr As New Rectangle(getCircleStartTime(), 0, circleTime, 1)
            If rangeArea.IntersectsWith(viewablr) Then
                ' Start angle is the offset from the circle start divided by ms_width when
                ' rangeStart lies strictly inside the window. Otherwise it is pinned to 360 for a
                ' backward drag (start > end) or to 0 for a forward one.
                If (rangeStart > getCircleStartTime()) And (rangeStart < (getCircleStartTime() + circleTime)) Then
                    startAngleSize = (rangeStart - getCircleStartTime()) / ms_width
                Else
                    If rangeStart > rangeEnd Then
                        startAngleSize = 360
                    Else
                        startAngleSize = 0
                    End If
                End If
                ' Sweep is measured from startAngleSize, so it is negative for a backward drag and
                ' GDI+ then fills counter-clockwise. With start time 0, ms_width 10, circleTime
                ' 3600, rangeStart 1200 and rangeEnd 2400, the start is 120 and the sweep 120.
                If (rangeEnd > getCircleStartTime()) And (rangeEnd < (getCircleStartTime() + circleTime)) Then
                    tmpAngleSize = ((rangeEnd - getCircleStartTime()) / ms_width) - startAngleSize
                Else
                    ' An end outside the window runs the shading to the window edge: back to 0 for
                    ' a backward drag, on to 360 for a forward one.
                    If rangeStart > rangeEnd Then
                        tmpAngleSize = -startAngleSize
                    Else
                        tmpAngleSize = 360 - startAngleSize
                    End If
                End If
                ' Alpha 48 keeps the wedges visible under the blue range shading.
                fillPieWithColor(g, Color.FromArgb(48, Color.Blue), camera_input, Common.getAngleOfDrawing(startAngleSize), tmpAngleSize)
            End If
        End If

        '終端を描画
        viejo_pen = New Pen(Color.LightGray, If(ctrlMode = 2, 8, 8))
        ' Thick light grey rim (the pen is 8 wide in either mode) covering the ragged outer edges
        ' of the wedges.
        g.DrawEllipse(viejo_pen, camera_input)
        viejo_pen.Dispose()
        ' Grey hub at radius Width/4+5. It covers the inner ends of the wedges and of the outline
        ' radii, leaving the coloured ring between it and the rim.
        g.FillEllipse(Brushes.LightGray, New Rectangle((graphAreaPanel.Width >> 1) - ((graphAreaPanel.Width / 4)) - 5, (graphAreaPanel.Height >> 1) - ((graphAreaPanel.Height / 4)) - 5 _
                                                       , (graphAreaPanel.Width >> 1) + 10, (graphAreaPanel.Height >> 1) + 10))
        ' Mode 2 draws 15-degree pie outlines around the dial, giving a radial line every 15
        ' degrees. The loop runs 25 times, so the last outline starts at 360, where the first did.
        If ctrlMode = 2 Then
            tmpAngleSize = 0
            For eachObject = 0 To 24
                g.DrawPie(Pens.Black, New Rectangle(0, 0, graphAreaPanel.Width - 1, graphAreaPanel.Height - 1), tmpAngleSize, 15)

                tmpAngleSize += 15
            Next
        Else
            g.DrawEllipse(Pens.Black, camera_input)
        End If

        '終端の分割線を描画
        viejo_pen = New Pen(Color.Black, If(ctrlMode = 2, 5, 2))
        ' The four lines from the centre to the top, right, bottom and left mark the quarters; the
        ' pen is thicker in mode 2. Width/2 is a Double and is converted to Integer by Point.
        g.DrawLine(viejo_pen, New Point(graphAreaPanel.Width / 2, graphAreaPanel.Height / 2), New Point(graphAreaPanel.Width / 2, 0))
        g.DrawLine(viejo_pen, New Point(graphAreaPanel.Width / 2, graphAreaPanel.Height / 2), New Point(graphAreaPanel.Width, graphAreaPanel.Height / 2))
        g.DrawLine(viejo_pen, New Point(graphAreaPanel.Width / 2, graphAreaPanel.Height / 2), New Point(graphAreaPanel.Width / 2, graphAreaPanel.Height))
        g.DrawLine(viejo_pen, New Point(graphAreaPanel.Width / 2, graphAreaPanel.Height / 2), New Point(0, graphAreaPanel.Height / 2))
        viejo_pen.Dispose()


        ' One-degree black wedges at each 30-degree step between the quarter lines. GDI+ measures
        ' these raw angles clockwise from the positive x axis, without Common.getAngleOfDrawing.
        g.FillPie(Brushes.Black, camera_input, 30, 1)
        g.FillPie(Brushes.Black, camera_input, 60, 1)
        g.FillPie(Brushes.Black, camera_input, 120, 1)
        g.FillPie(Brushes.Black, camera_input, 150, 1)
        g.FillPie(Brushes.Black, camera_input, 210, 1)
        g.FillPie(Brushes.Black, camera_input, 240, 1)
        g.FillPie(Brushes.Black, camera_input, 300, 1)
        g.FillPie(Brushes.Black, camera_input, 330, 1)
        ' Simulation markers: mode 2 reads them from parrent, modes 1 and 0 from main. The A point
        ' (blue) and the B point (green) are drawn only while their buttons are on and their time
        ' is in [currentStartPos, wpvp).
        If ctrlMode = 2 Then
            If parrent IsNot Nothing Then
                With parrent
                    If (.simulationControlPanel.getAbuttonStatus() = True) Then
                        ' A marker's angle comes from the same formula as the wedges: (time -
                        ' circle start) / ms_width, then Common.getAngleOfDrawing.
                        If (.simulate_A_point >= currentStartPos) And (.simulate_A_point < wpvp) Then
                            startAngleSize = (.simulate_A_point - getCircleStartTime()) / ms_width
                            g.FillPie(Brushes.Blue, camera_input, Common.getAngleOfDrawing(startAngleSize), 1)
                        End If
                    End If
                    If (.simulationControlPanel.getBbuttonStatus() = True) Then
                        If (.simulate_B_point >= currentStartPos) And (.simulate_B_point < wpvp) Then
                            startAngleSize = (.simulate_B_point - getCircleStartTime()) / ms_width
                            g.FillPie(Brushes.Green, camera_input, Common.getAngleOfDrawing(startAngleSize), 1)
                        End If
                    End If
                    ' Current simulation time is drawn in red, or in the inverse of the colour of
                    ' the object found at that offset, so the marker stands out against that
                    ' wedge.
                    If (.simulateTotalCounter >= currentStartPos) And (.simulateTotalCounter < wpvp) Then
                        simAbrush = Brushes.Red
                        refObject = getContaintsViewObject(.simulateTotalCounter - currentStartPos)
                        If (refObject IsNot Nothing) Then
                            ' getContaintsViewObject is given the offset from the circle start,
                            ' not the absolute time.
                            simAbrush = New SolidBrush(Color.FromArgb(255 - refObject.BaseColor.R, 255 - refObject.BaseColor.G, 255 - refObject.BaseColor.B))
                        End If
                        startAngleSize = (.simulateTotalCounter - getCircleStartTime()) / ms_width
                        g.FillPie(simAbrush, camera_input, Common.getAngleOfDrawing(startAngleSize), 1)
                        ' Only a brush created here is disposed: Brushes.Red is a shared system
                        ' brush and must not be disposed.
                        If (refObject IsNot Nothing) Then simAbrush.Dispose()
                    End If
                End With
            End If

        Else
            ' Mode 1 uses main without a Nothing check, and draws the A and B markers two degrees
            ' wide.
            If ctrlMode = 1 Then
                With main
                    If (.SimulationControlPanel.getAbuttonStatus() = True) Then
                        If (.simulate_A_point >= currentStartPos) And (.simulate_A_point < wpvp) Then
                            startAngleSize = (.simulate_A_point - getCircleStartTime()) / ms_width
                            g.FillPie(Brushes.Blue, camera_input, Common.getAngleOfDrawing(startAngleSize), 2)
                        End If
                    End If
                    If (.SimulationControlPanel.getBbuttonStatus() = True) Then
                        If (.simulate_B_point >= currentStartPos) And (.simulate_B_point < wpvp) Then
                            startAngleSize = (.simulate_B_point - getCircleStartTime()) / ms_width
                            g.FillPie(Brushes.Green, camera_input, Common.getAngleOfDrawing(startAngleSize), 2)
                        End If
                    End If
                    If (.simulateTotalCounter >= currentStartPos) And (.simulateTotalCounter < wpvp) Then
                        simAbrush = Brushes.Red
                        refObject = getContaintsViewObject(.simulateTotalCounter - currentStartPos)
                        If (refObject IsNot Nothing) Then
                            simAbrush = New SolidBrush(Color.FromArgb(255 - refObject.BaseColor.R, 255 - refObject.BaseColor.G, 255 - refObject.BaseColor.B))
                        End If
                        startAngleSize = (.simulateTotalCounter - getCircleStartTime()) / ms_width
                        g.FillPie(simAbrush, camera_input, Common.getAngleOfDrawing(startAngleSize), 1)
                        If (refObject IsNot Nothing) Then simAbrush.Dispose()
                    End If
                End With
            Else
                ' Mode 0 does the same as mode 1, but checks main for Nothing first and draws all
                ' three markers two degrees wide.
                If ctrlMode = 0 Then
                    If main IsNot Nothing Then
                        With main
                            If (.SimulationControlPanel.getAbuttonStatus() = True) Then
                                If (.simulate_A_point >= currentStartPos) And (.simulate_A_point < wpvp) Then
                                    startAngleSize = (.simulate_A_point - getCircleStartTime()) / ms_width
                                    g.FillPie(Brushes.Blue, camera_input, Common.getAngleOfDrawing(startAngleSize), 2)
                                End If
                            End If
                            If (.SimulationControlPanel.getBbuttonStatus() = True) Then
                                If (.simulate_B_point >= currentStartPos) And (.simulate_B_point < wpvp) Then
                                    startAngleSize = (.simulate_B_point - getCircleStartTime()) / ms_width
                                    g.FillPie(Brushes.Green, camera_input, Common.getAngleOfDrawing(startAngleSize), 2)
                                End If
                            End If
                            If (.simulateTotalCounter >= currentStartPos) And (.simulateTotalCounter < wpvp) Then
                                simAbrush = Brushes.Red
                                refObject = getContaintsViewObject(.simulateTotalCounter - currentStartPos)
                                If (refObject IsNot Nothing) Then
                                    simAbrush = New SolidBrush(Color.FromArgb(255 - refObject.BaseColor.R, 255 - refObject.BaseColor.G, 255 - refObject.BaseColor.B))
                                End If
                                startAngleSize = (.simulateTotalCounter - getCircleStartTime()) / ms_width
                                g.FillPie(simAbrush, camera_input, Common.getAngleOfDrawing(startAngleSize), 2)
                                If (refObject IsNot Nothing) Then simAbrush.Dispose()
                            End If
                        End With
                    End If
                End If
            End If
        End If

        '消す
        g.FillEllipse(Brushes.LightGray, New Rectangle((graphAreaPanel.Width >> 1) - ((graphAreaPanel.Width / 4)), (graphAreaPanel.Height >> 1) - ((graphAreaPanel.Height / 4)), (graphAreaPanel.Width >> 1), (graphAreaPanel.Height >> 1)))
        ' Drawn last, the centre disc just above and its black outline at radius Width/4 hide the
        ' radii that the marker and tick pies draw into the centre. The band out to Width/4+5
        ' stays grey from the earlier hub fill.
        g.DrawEllipse(Pens.Black, New Rectangle((graphAreaPanel.Width >> 1) - ((graphAreaPanel.Width / 4)), (graphAreaPanel.Height >> 1) - ((graphAreaPanel.Height / 4)), (graphAreaPanel.Width >> 1), (graphAreaPanel.Height >> 1)))

    End Sub

    ''' <summary>
    ''' Fills one wedge with a temporary brush released by Using, so callers can pass any colour
    ''' without managing brushes; a negative sweep fills counter-clockwise.
    ''' </summary>
    Private Shared Sub fillPieWithColor(ByVal g As Graphics, ByVal c As Color, ByVal rect As Rectangle, ByVal startAngle As Single, ByVal sweepAngle As Single)
        Using brush As New SolidBrush(c)
            g.FillPie(brush, rect, startAngle, sweepAngle)
        End Using
    End Sub

End Class
