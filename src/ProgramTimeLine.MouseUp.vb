' Finishes mouse drags on the timeline graph area and paints the time labels around it. On
' release, a range drag adds the indices of colour objects lying wholly inside the dragged span to
' rangeObjectList. For grabbed objects, it first settles fade values after a length change, then
' compares start, end and fade-in with the before-values in mouseHistoryObject, and only on a
' difference stores after-values, refreshes the property view and hands the record to the undo
' list. Paint draws one of two label layouts chosen by ctrlMode, both built from
' getCircleStartTime and circleTime.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    Private Sub graphAreaPanel_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles graphAreaPanel.MouseUp
        Dim obj As Object
        Dim range As Rectangle
        Dim temp As Rectangle
        Dim i As Integer
        Dim j As Integer
        Dim rstart As Integer
        Dim rend As Integer
        Dim fFadeValueChanged As Boolean

        fFadeValueChanged = False
        ' A pending forced release is consumed once here, and none of the cleanup below runs for
        ' it.
        If fForcingMouseUp Then
            fForcingMouseUp = False
            Exit Sub
        End If

        ' Auto-scroll and cursor confinement are ended first, so they stop even when nothing was
        ' grabbed.
        main.AutoScrollUpTimer.Enabled = False
        main.AutoScrollDownTimer.Enabled = False
        Cursor.Clip = Rectangle.Empty
        Cursor.Current = Cursors.Default

        If fDragging Then
            ' The drag can run right to left, so the two ends are ordered here; -1 on either end
            ' means no range was marked.
            rstart = Math.Min(rangeStart, rangeEnd)
            rend = Math.Max(rangeStart, rangeEnd)
            grabObjectsLength = 0
            If rstart > -1 And rend > -1 Then
                ' Only the X extent matters: the object band (Y 3 to 9) always fits the range
                ' height (0 to 10). For example, a range of 100 to 400 contains an object from 150
                ' to 300 but not one from 350 to 450.
                range = New Rectangle(rstart, 0, rend - rstart, 10)
                For i = 0 To colorObjectList.Count - 1
                    obj = colorObjectList.Item(i)
                    temp = New Rectangle(obj.StartTime, 3, obj.EndTime - obj.StartTime, 6)
                    If range.Contains(temp) Then
                        rangeObjectList.Add(i)
                    End If
                    obj = Nothing
                Next
            End If
        End If
        fDragging = False
        rangeStart = -1
        rangeEnd = -1

        If grabObjectIdList.Count > 0 Then
            If fChangeObjectLength Then
                ' grabObjectFadePercentageList is read by the same index as grabObjectIdList, so
                ' both lists must stay in step.
                For i = 0 To grabObjectFadePercentageList.Count - 1
                    obj = colorObjectList.Item(grabObjectIdList.Item(i))
                    If getEffectType(colorObjectList.Item(grabObjectIdList.Item(i))) = EFFECT_TYPE.CHASE Then
                        obj.updateFadeTime()
                    Else
                        ' For example, a simple object with Duration 200 and a stored percentage
                        ' of 25 gets FadeInTime 50.
                        If grabObjectFadePercentageList.Item(i) > 0 AndAlso (getEffectType(colorObjectList.Item(grabObjectIdList.Item(i))) = EFFECT_TYPE.SIMPLE Or getEffectType(colorObjectList.Item(grabObjectIdList.Item(i))) = EFFECT_TYPE.USER_SIMPLE) Then
                            'fadeinにアクセスすると自動計算されるので、durationを変更する前にフェード率をかけておく
                            obj.FadeInTime = (obj.Duration / 100) * grabObjectFadePercentageList.Item(i)
                        End If
                    End If
                    obj = Nothing
                Next
                fChangeObjectLength = False
            End If

            ' parameterBuffer holds 7 entries per grabbed object. Offsets 1, 3 and 5 are the
            ' before-values of start, end and fade-in, and 2, 4 and 6 take the after-values. The
            ' second object's entries start at j = 7.
            j = 0
            For i = 0 To grabObjectIdList.Count - 1
                obj = colorObjectList.Item(grabObjectIdList.Item(i))
                ' The first difference in any object is enough; all objects then get after-values
                ' below.
                If obj.StartTime <> mouseHistoryObject.parameterBuffer.Item(j + 1) Then
                    fFadeValueChanged = True
                    Exit For
                End If
                If obj.EndTime <> mouseHistoryObject.parameterBuffer.Item(j + 3) Then
                    fFadeValueChanged = True
                    Exit For
                End If
                If obj.FadeInTime <> mouseHistoryObject.parameterBuffer.Item(j + 5) Then
                    fFadeValueChanged = True
                    Exit For
                End If
                obj = Nothing
                j = j + 7
            Next

            ' A click that moved or resized nothing adds no undo entry.
            If fFadeValueChanged Then
                j = 0
                For i = 0 To grabObjectIdList.Count - 1
                    mouseHistoryObject.parameterBuffer(j + 2) = colorObjectList.Item(grabObjectIdList.Item(i)).StartTime
                    mouseHistoryObject.parameterBuffer(j + 4) = colorObjectList.Item(grabObjectIdList.Item(i)).EndTime
                    mouseHistoryObject.parameterBuffer(j + 6) = colorObjectList.Item(grabObjectIdList.Item(i)).FadeInTime
                    j = j + 7
                Next
                ' The property panel shows a lone grabbed object and is cleared for a multi-object
                ' grab.
                If grabObjectIdList.Count = 1 Then
                    setObjectProperty(colorObjectList.Item(grabObjectIdList.Item(0)), Me, grabObjectIdList.Item(0))

                Else
                    Call clearObjectProperty()
                End If

                parrent.addUndoObject(mouseHistoryObject)
            End If
        End If
        ' The grab ends here whether or not an undo record was made.
        grabObjectIdList.Clear()
        If rangeStart = rangeEnd Then
            rangeStart = -1
            rangeEnd = -1
        End If


        ' The graph area's context menu is attached again once the drag is over.
        graphAreaPanel.ContextMenuStrip = graphAreaPanelContextMenuStrip
        Call main.resetProgramPanelOutGrabObjectParam()
        Call updateColorObjectFadeParameter(False)
        Call refreshView()
    End Sub

    Private Sub graphAreaBasePanel_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles graphAreaBasePanel.Paint
        Dim g As Graphics
        Dim timeString As String
        Dim i As Integer
        Dim boxRegion(2) As PointF
        Dim circleTimeString() As String
        Dim boxHeight As Integer
        Dim boxWidth As Integer
        Dim measureFont As Font
        g = e.Graphics
        ' Both fonts are created on every paint and disposed at the end of the handler.
        measureFont = New Font("MS UI Gothic", 12)
        boxRegion(0) = New PointF(0, 0)
        boxRegion(1) = New PointF(0, 0)
        boxRegion(2) = New PointF(0, 0)
        Dim normalFont = New Font("MS UI Gothic", 14)

        timeString = ""

        g.FillRectangle(Brushes.LightGray, New Rectangle(0, 0, graphAreaBasePanel.Width, graphAreaBasePanel.Height))

        ' Mode 1: a top line "end/start" in H:m:s, centred, and a bottom line giving the time at
        ' half of circleTime.
        If ctrlMode = 1 Then
            timeString = timeCodeIntegerToString(getCircleStartTime() + circleTime, main.time_punc, "H:m:s", False)
            timeString = timeString + "/"
            timeString = timeString + timeCodeIntegerToString(getCircleStartTime(), main.time_punc, "H:m:s", False)
            boxWidth = g.MeasureString(timeString, measureFont).Width
            ' Centring subtracts half the measured width from the panel's centre; for width 400
            ' and text 120, x is 140.
            g.DrawString(timeString, measureFont, Brushes.Black, New PointF((graphAreaBasePanel.Width >> 1) - boxWidth / 2, 0))

            timeString = ""
            circleTimeString = getUnitsTimeCodeString(getCircleStartTime() + (circleTime >> 1), main.time_punc, True, "H:m:s:f")
            For i = 0 To circleTimeString.Count - 1
                timeString = timeString + circleTimeString(i)
            Next
            boxWidth = g.MeasureString(timeString, measureFont).Width
            g.DrawString(timeString, measureFont, Brushes.Black, New PointF((graphAreaBasePanel.Width >> 1) - (boxWidth >> 1), graphAreaBasePanel.Height - measureFont.Height))


        ElseIf ctrlMode = 2 Then
            ' The hand rises from the panel centre to 20 (scaled) above the graph's top edge, then
            ' bends 40 left and 40 up. Offsets scale with the window magnification.
            Dim p As New Pen(Color.Black, 5)
            g.DrawLine(p, New Point(graphAreaBasePanel.Width / 2, graphAreaBasePanel.Height / 2), New Point(graphAreaBasePanel.Width / 2, graphAreaBasePanel.Height / 2 - (graphAreaPanel.Height / 2 + 20 * main.windowHeightMag)))
            g.DrawLine(p, New Point(graphAreaBasePanel.Width / 2, graphAreaBasePanel.Height / 2 - (graphAreaPanel.Height / 2 + 20 * main.windowHeightMag)), New Point(graphAreaBasePanel.Width / 2 - 40 * main.windowWidthMag, graphAreaBasePanel.Height / 2 - (graphAreaPanel.Height / 2 + 60 * main.windowHeightMag)))
            p.Dispose()

            '矢印
            boxRegion(0).X = (graphAreaBasePanel.Width >> 1) - 7
            ' Three filled triangles each have their tip on an edge of the graph (bottom, right,
            ' left) and point inward, with a base 12 wide set 15 out.
            boxRegion(0).Y = (graphAreaBasePanel.Height >> 1) + (graphAreaPanel.Height >> 1) + 12
            boxRegion(1).X = boxRegion(0).X + 15
            boxRegion(1).Y = boxRegion(0).Y
            boxRegion(2).X = graphAreaBasePanel.Width >> 1
            boxRegion(2).Y = (graphAreaBasePanel.Height >> 1) + (graphAreaPanel.Height >> 1)
            g.FillPolygon(Brushes.Black, boxRegion)
            boxRegion(0).X = (graphAreaBasePanel.Width >> 1) + (graphAreaPanel.Width >> 1)
            boxRegion(0).Y = (graphAreaBasePanel.Height >> 1)
            boxRegion(1).X = boxRegion(0).X + 15
            boxRegion(1).Y = boxRegion(0).Y - 6
            boxRegion(2).X = boxRegion(1).X
            boxRegion(2).Y = boxRegion(1).Y + 12
            g.FillPolygon(Brushes.Black, boxRegion)
            boxRegion(0).X = (graphAreaBasePanel.Width >> 1) - (graphAreaPanel.Width >> 1)
            boxRegion(0).Y = (graphAreaBasePanel.Height >> 1)
            boxRegion(1).X = boxRegion(0).X - 15
            boxRegion(1).Y = boxRegion(0).Y + 6
            boxRegion(2).X = boxRegion(1).X
            boxRegion(2).Y = boxRegion(1).Y - 12
            g.FillPolygon(Brushes.Black, boxRegion)

            '時間
            timeString = timeCodeIntegerToString(getCircleStartTime() + circleTime, main.time_punc, "H:m:s" + If(circleTime = 30, ".f", ""), False)
            boxWidth = g.MeasureString(timeString, normalFont).Width
            ' The end label ends 25 (scaled) left of centre and the start label begins 5 left of
            ' centre, both 50 above the graph's top.
            g.DrawString(timeString, normalFont, Brushes.Black, New PointF((graphAreaBasePanel.Width >> 1) - (25 * main.windowWidthMag + boxWidth), (graphAreaBasePanel.Height >> 1) - (graphAreaPanel.Height >> 1) - 50 * main.windowHeightMag))

            timeString = timeCodeIntegerToString(getCircleStartTime(), main.time_punc, "H:m:s" + If(circleTime = 30, ".f", ""), False)
            boxWidth = g.MeasureString(timeString, normalFont).Width
            g.DrawString(timeString, normalFont, Brushes.Black, New PointF((graphAreaBasePanel.Width >> 1) - (5 * main.windowWidthMag), (graphAreaBasePanel.Height >> 1) - (graphAreaPanel.Height >> 1) - 50 * main.windowHeightMag))

            timeString = timeCodeIntegerToString(getCircleStartTime() + (circleTime / 4), main.time_punc, "H:m:s" + If(circleTime = 30, ".f", ""), False)
            ' The side labels are stacked one part per line. For example, "1:02:03" becomes " 1",
            ' ":02", ":03", centred vertically on a block of (font height + 3) per line.
            circleTimeString = timeString.Split(":")
            boxHeight = (normalFont.Height + 3) * circleTimeString.Count
            For i = 0 To circleTimeString.Count - 1
                If i = 0 Then
                    circleTimeString(i) = " " + circleTimeString(i)
                Else
                    circleTimeString(i) = ":" + circleTimeString(i)
                End If
                g.DrawString(circleTimeString(i), normalFont, Brushes.Black, New PointF((graphAreaBasePanel.Width >> 1) + (graphAreaPanel.Width >> 1) + 15, (graphAreaBasePanel.Height >> 1) - (boxHeight >> 1) + (normalFont.Height + 3) * i))
            Next

            timeString = timeCodeIntegerToString(getCircleStartTime() + (circleTime >> 1), main.time_punc, "H:m:s" + If(circleTime = 30, ".f", ""), False)
            boxWidth = g.MeasureString(timeString, normalFont).Width
            g.DrawString(timeString, normalFont, Brushes.Black, New PointF((graphAreaBasePanel.Width >> 1) - (boxWidth >> 1), (graphAreaBasePanel.Height >> 1) + (graphAreaPanel.Height >> 1) + 12))

            timeString = timeCodeIntegerToString(getCircleStartTime() + (circleTime / 4) * 3, main.time_punc, "H:m:s" + If(circleTime = 30, ".f", ""), False)
            boxHeight = (normalFont.Height + 3) * circleTimeString.Count
            circleTimeString = timeString.Split(":")
            For i = 0 To circleTimeString.Count - 1
                If i = 0 Then
                    circleTimeString(i) = " " + circleTimeString(i)
                Else
                    circleTimeString(i) = ":" + circleTimeString(i)
                End If
                ' The left stack starts 40 pixels left of the graph's left edge (15 + 25).
                g.DrawString(circleTimeString(i), normalFont, Brushes.Black, New PointF((graphAreaBasePanel.Width >> 1) - (graphAreaPanel.Width >> 1) - 15 - 25, (graphAreaBasePanel.Height >> 1) - (boxHeight >> 1) + (normalFont.Height + 3) * i))
            Next
        End If
        measureFont.Dispose()
        normalFont.Dispose()
    End Sub

End Class
