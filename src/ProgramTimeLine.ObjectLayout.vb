' Keeps the control's timed color objects ordered by start time and derives from them both the
' fade colors and the segments drawn in the view window. sortColorObjectList drops objects with a
' negative time or a non-positive duration and sorts the rest through quickSort and Swap. It then
' rebuilds colorLoopList so every loop is a run of consecutive indices. Swap keeps selectObjectId,
' rangeObjectList and grabObjectIdList following their objects while positions change.
' updateColorObjectFadeParameter sorts and rebuilds the view lists first, then passes each
' object's closing color on as the next object's fade-in color. updateViewObjectRectList fills
' parallel lists for the window starting at getCircleStartTime, including repeated copies of each
' loop up to the next object.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    ''' <summary>
    ''' Returns True when startTime..endTime overlaps any object whose index is not in
    ''' neglectIndexs, so the object being edited can be left out of the check. Spans are
    ''' one-unit-high rectangles, and IntersectsWith needs strict overlap, so spans that only touch
    ''' do not count: 100..200 against an object at 200..300 gives False.
    ''' </summary>
    Public Function checkColorObjectTimeIntersects(ByVal startTime As Integer, ByVal endTime As Integer, ByVal neglectIndexs() As Integer) As Boolean
        Dim container As Rectangle = New Rectangle(startTime, 0, endTime - startTime, 1)
        Dim movecontainer As Rectangle
        Dim fFindNeglectIndex As Boolean

        For index As Integer = colorObjectList.Count - 1 To 0 Step -1
            fFindNeglectIndex = False
            ' Linear scan of the exclusion list for each object; an empty array excludes nothing.
            For x As Integer = 0 To neglectIndexs.Count - 1
                If neglectIndexs(x) = index Then
                    fFindNeglectIndex = True
                    Exit For
                End If
            Next
            If fFindNeglectIndex Then
                Continue For
            End If
            movecontainer = New Rectangle(colorObjectList(index).StartTime, 0, colorObjectList(index).EndTime - colorObjectList(index).StartTime, 1)
            If container.IntersectsWith(movecontainer) Then
                Return True
            End If
            ' Catches cases IntersectsWith rejects, such as a zero-length object sitting exactly
            ' at startTime.
            If container.Contains(movecontainer) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Wraps one index in an array; passing -1 excludes nothing, since no list index is negative.
    ''' </summary>
    Public Function checkColorObjectTimeIntersects(ByVal startTime As Integer, ByVal endTime As Integer, ByVal neglectIndex As Integer) As Boolean
        Return checkColorObjectTimeIntersects(startTime, endTime, {neglectIndex})
    End Function
    Public Sub updateColorObjectFadeParameter(Optional fLoop As Boolean = False)
        Dim loopDuration As Integer
        Dim loopStartTime As Integer
        Dim findcolorObjectTemp As Object
        Dim fadeColor As Color

        Dim findLoopIndex As Integer
        findLoopIndex = -1
        ' fadeColor carries the closing color of the previous object; the first object fades in
        ' from firstFadeColor.
        fadeColor = firstFadeColor
        ' Sorting first keeps the indices in colorLoopList and the neighbour lookups below
        ' consistent with the list order.
        sortColorObjectList()
        updateViewObjectRectList()
        If colorObjectList.Count <= 0 Then
            Exit Sub
        End If
        For i As Integer = 0 To colorObjectList.Count - 1
            Dim obj As Object
            Dim effectType As Integer
            obj = colorObjectList(i)
            effectType = Common.getEffectType(colorObjectList(i))
            ' findLoopIndex is only set at the end of the previous pass, so i - 1 exists here.
            ' When the previous object closed a loop, the loop is treated as repeating through the
            ' gap, and the color comes from the loop position reached when this object starts.
            If findLoopIndex <> -1 Then
                Dim timeTemp As Integer
                timeTemp = obj.StartTime - colorObjectList(i - 1).EndTime
                loopDuration = colorObjectList(colorLoopList(findLoopIndex)(colorLoopList(findLoopIndex).Count - 1)).EndTime - colorObjectList(colorLoopList(findLoopIndex)(0)).StartTime
                ' Example: a loop from 1000 to 4000 (duration 3000) followed by an object at 7500
                ' gives a gap of 3500; 3500 Mod 3000 is 500, so the lookup time is 1500.
                loopStartTime = colorObjectList(colorLoopList(findLoopIndex)(0)).StartTime + (timeTemp Mod loopDuration)
                ' When no object is found (-1), the color carried from the previous object stays.
                findcolorObjectTemp = getFasterNearObjectIndex(loopStartTime)
                If findcolorObjectTemp <> -1 Then
                    fadeColor = colorObjectList(findcolorObjectTemp).BaseColor
                End If
            End If
            ' Types 0 and 3 fade in from the carried color and pass on their base color. Type 5
            ' hands the carried color to its effect and passes on its last effect color. Type 6
            ' restarts the chain from white. Any other type leaves the carried color unchanged.
            If effectType = 0 Or effectType = 3 Then
                obj.FadeInColor = fadeColor
                fadeColor = obj.BaseColor
            ElseIf effectType = 5 Then
                obj.setTopEffectFadeParam(fadeColor)
                fadeColor = obj.getLastEffectColor
            ElseIf effectType = 6 Then
                fadeColor = Color.White
            End If
            ' Records whether this object is the last index of a loop, which switches the next
            ' pass to the loop-aware lookup; the first matching loop wins.
            findLoopIndex = -1
            For x As Integer = 0 To colorLoopList.Count - 1
                If colorLoopList(x)(colorLoopList(x).Count - 1) = i Then
                    findLoopIndex = x
                    Exit For
                End If
            Next
            obj = Nothing
        Next
    End Sub
    Public Sub sortColorObjectList()
        ' The sort runs only while fSort is set and clears it at the end, so repeated calls do
        ' nothing until fSort is set again.
        If Not fSort Then
            Exit Sub
        End If
        Dim findcolorObjectId As Integer
        Dim findcolorObjectTemp As Object
        findcolorObjectTemp = Nothing
        ' Loop membership is snapshotted as object references, because the indices in
        ' colorLoopList go stale once objects are removed or reordered.
        Dim loopObjectList As List(Of List(Of Object))
        loopObjectList = New List(Of List(Of Object))
        For y As Integer = 0 To colorLoopList.Count - 1
            loopObjectList.Add(New List(Of Object))
            For x As Integer = 0 To colorLoopList(y).Count - 1
                loopObjectList(loopObjectList.Count - 1).Add(colorObjectList(colorLoopList(y)(x)))
            Next
        Next
        ' The selected object is remembered by reference as well, and its new index is looked up
        ' after sorting.
        If selectObjectId <> -1 Then
            If colorObjectList.Count > selectObjectId Then
                findcolorObjectTemp = colorObjectList(selectObjectId)
            End If
        End If
        ' Walks backwards so RemoveAt does not shift indices still to be visited. rangeObjectList
        ' holds indices, so the removed index is taken out by value and every larger index moves
        ' down by one.
        For x As Integer = colorObjectList.Count - 1 To 0 Step -1
            If colorObjectList(x).StartTime < 0 Or colorObjectList(x).EndTime < 0 Or colorObjectList(x).Duration <= 0 Then
                colorObjectList.RemoveAt(x)
                rangeObjectList.Remove(x)
                For i As Integer = 0 To rangeObjectList.Count - 1
                    If rangeObjectList(i) > x Then rangeObjectList(i) -= 1
                Next
            End If
        Next
        Call quickSort(0, colorObjectList.Count - 1)

        ' Rebuilds each loop from the snapshot; members that were removed give IndexOf -1 and are
        ' dropped.
        colorLoopList.Clear()
        For y As Integer = 0 To loopObjectList.Count - 1
            colorLoopList.Add(New List(Of Integer))
            For x As Integer = 0 To loopObjectList(y).Count - 1
                findcolorObjectId = colorObjectList.IndexOf(loopObjectList(y)(x))
                If findcolorObjectId <> -1 Then
                    colorLoopList(y).Add(findcolorObjectId)
                End If
            Next

            Dim xProduct As Integer
            Dim tempxProduct As Integer
            xProduct = 0
            tempxProduct = 0
            ' Fills holes so each loop becomes a run of consecutive indices, walking backwards so
            ' inserts don't disturb pairs still to check. Example: [2, 5] gets 3 and then 4
            ' inserted, giving [2, 3, 4, 5]; insertion stops once the last inserted value plus one
            ' reaches the next member.
            For x As Integer = colorLoopList(y).Count - 2 To 0 Step -1
                If colorLoopList(y)(x) + 1 <> colorLoopList(y)(x + 1) Then
                    tempxProduct = colorLoopList(y)(x + 1)
                    xProduct = 0
                    Do
                        colorLoopList(y).Insert(x + 1 + xProduct, colorLoopList(y)(x) + (1 + xProduct))
                        xProduct += 1
                    Loop While colorLoopList(y)(x + 1) + xProduct < tempxProduct
                End If
            Next
        Next
        ' Empty loops are removed, and any loop that still does not ascend by exactly one, such as
        ' members left in reverse order, is discarded, after which the parent's loop label is
        ' refreshed.
        For y As Integer = colorLoopList.Count - 1 To 0 Step -1
            Dim previousIndex As Integer
            If colorLoopList(y).Count = 0 Then
                colorLoopList.RemoveAt(y)
                Continue For
            End If
            For x As Integer = 0 To colorLoopList(y).Count - 1
                If x = 0 Then
                    previousIndex = colorLoopList(y)(x)
                Else
                    If colorLoopList(y)(x) <> previousIndex + 1 Then
                        colorLoopList.RemoveAt(y)
                        If Not parrent Is Nothing Then
                            parrent.updateLoopSettingLabel()
                        End If
                        Exit For
                    End If
                    previousIndex += 1
                End If
            Next
        Next
        ' If the selected object was removed, IndexOf yields -1.
        If selectObjectId <> -1 And Not findcolorObjectTemp Is Nothing Then
            selectObjectId = colorObjectList.IndexOf(findcolorObjectTemp)
        End If
        If Not parrent Is Nothing Then
            parrent.updateLoopSettingLabel()
        End If

        fSort = False
    End Sub
    ''' <summary>
    ''' Recursive quicksort by StartTime with the first element as pivot. Each later element with a
    ''' strictly smaller start is swapped into a growing left block, then the pivot moves to compId,
    ''' the boundary between smaller and not-smaller starts. Equal starts land right of the pivot,
    ''' and their relative order is not kept. Every move goes through Swap so that the index lists
    ''' follow their objects.
    ''' </summary>
    Private Sub quickSort(ByVal start As Integer, ByVal fine As Integer)
        Dim record As Integer
        Dim compId As Integer
        If fine <= start Then
            Exit Sub
        End If
        record = colorObjectList(start).StartTime
        compId = start
        For x As Integer = start + 1 To fine
            If colorObjectList(x).StartTime < record Then
                compId += 1
                Call Swap(compId, x)
            End If
        Next
        Call Swap(start, compId)
        quickSort(start, compId - 1)
        quickSort(compId + 1, fine)
    End Sub
    ''' <summary>
    ''' Exchanges two objects and remaps stored indices pointing at either position, so the
    ''' selection, rangeObjectList and grabObjectIdList keep referring to the same objects. Only the
    ''' first occurrence of each index in the two lists is remapped.
    ''' </summary>
    Private Sub Swap(ByVal f As Integer, ByVal e As Integer)
        Dim tempObj As Object
        Dim temp1 As Integer
        Dim temp2 As Integer
        tempObj = colorObjectList(f)
        colorObjectList(f) = colorObjectList(e)
        colorObjectList(e) = tempObj
        If selectObjectId > 0 Then
            If selectObjectId = f Then
                selectObjectId = e
            ElseIf selectObjectId = e Then
                selectObjectId = f
            End If
        End If

        If rangeObjectList.Count > 0 Then
            temp1 = rangeObjectList.IndexOf(f)
            temp2 = rangeObjectList.IndexOf(e)
            ' If both positions are stored, their values are exchanged; if only one is, it is
            ' moved to the other position.
            If temp1 >= 0 And temp2 >= 0 Then
                rangeObjectList(temp1) = e
                rangeObjectList(temp2) = f
            ElseIf temp1 >= 0 Then
                rangeObjectList(temp1) = e
            ElseIf temp2 >= 0 Then
                rangeObjectList(temp2) = f
            End If
        End If

        If grabObjectIdList.Count > 0 Then
            temp1 = grabObjectIdList.IndexOf(f)
            temp2 = grabObjectIdList.IndexOf(e)
            If temp1 >= 0 And temp2 >= 0 Then
                grabObjectIdList(temp1) = e
                grabObjectIdList(temp2) = f
            ElseIf temp1 >= 0 Then
                grabObjectIdList(temp1) = e
            ElseIf temp2 >= 0 Then
                grabObjectIdList(temp2) = f
            End If
        End If
    End Sub
    ''' <summary>
    ''' Exchange sort by start time that compares each later object with position x and swaps
    ''' directly, without the index remapping Swap performs.
    ''' </summary>
    Private Sub babbleSort()
        Dim tempObj As Object
        For x As Integer = 0 To colorObjectList.Count - 1
            For y As Integer = colorObjectList.Count - 1 To x Step -1
                If colorObjectList(y).startTime < colorObjectList(x).startTime Then
                    tempObj = colorObjectList(y)
                    colorObjectList(y) = colorObjectList(x)
                    colorObjectList(x) = tempObj
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the first index whose start and end both match exactly, or -1; on a sorted list this
    ''' is the earliest such object.
    ''' </summary>
    Public Function getColorObjectIndex(ByVal startTime As Integer, ByVal endTime As Integer) As Integer
        For x As Integer = 0 To colorObjectList.Count - 1
            If colorObjectList(x).startTime = startTime AndAlso colorObjectList(x).endTime = endTime Then
                Return x
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Rebuilds the view lists for the window from getCircleStartTime to that time plus circleTime;
    ''' offsets are divided by ms_width, and 360 marks the window end. Objects overlapping the
    ''' window add a type-0 entry to the index, pie and type lists only. Repeated loop copies add
    ''' type 1 to all six lists, so the rectangle, start and end lists line up with the type-1
    ''' entries only.
    ''' </summary>
    Public Sub updateViewObjectRectList()
        Dim loopColor As Color
        Dim drawfirstFadeColor As Integer
        Dim addThisObject As Boolean
        Dim findFirst As Boolean
        Dim loopEndTime As Integer
        Dim drawStart As Integer
        Dim drawEnd As Integer
        Dim drawStart2 As Integer
        Dim drawEnd2 As Integer
        Dim drawGap As Integer
        Dim drawDuration As Integer
        Dim drawOffset As Integer
        Dim loopDuration As Integer
        Dim searchStartTime As Integer
        Dim searchStartIndex As Integer
        Dim drawLoopSPos As Integer
        Dim drawLoopEPos As Integer
        Dim drawLoopCount As Integer
        Dim drawLoopIndex As Integer
        Dim loopStep As Integer
        Dim stepCount As Integer
        Dim drawLoopStep As Integer
        Dim circleEndTime As Integer
        Dim piePara As PieParam
        circleEndTime = getCircleStartTime()
        loopEndTime = circleEndTime + circleTime
        piePara = New PieParam(0, 0)

        viewObjectIndexList.Clear()
        viewObjectPieParamList.Clear()
        viewObjectRectList.Clear()
        viewObjectStartList.Clear()
        viewObjectEndList.Clear()
        viewObjectTypeList.Clear()

        For drawfirstFadeColor = 0 To colorObjectList.Count - 1
            Dim obj As Object
            obj = colorObjectList(drawfirstFadeColor)
            addThisObject = False
            ' Covers four overlap cases: fully inside, crossing the window start, crossing the
            ' window end, or covering the whole window. Example: window start 10000, ms_width 100
            ' and an object from 12000 to 15000 give PieParam(20, 50).
            If obj.StartTime >= circleEndTime And obj.EndTime <= loopEndTime Then
                addThisObject = True
                piePara = New PieParam((obj.StartTime - circleEndTime) / ms_width, (obj.EndTime - circleEndTime) / ms_width)
            ElseIf obj.StartTime <= circleEndTime And obj.EndTime >= circleEndTime And obj.EndTime <= loopEndTime Then
                addThisObject = True
                piePara = New PieParam(0, (obj.EndTime - circleEndTime) / ms_width)
            ElseIf obj.StartTime >= circleEndTime And obj.StartTime <= loopEndTime And obj.EndTime >= loopEndTime Then
                addThisObject = True
                piePara = New PieParam((obj.StartTime - circleEndTime) / ms_width, 360)
            ElseIf obj.StartTime <= circleEndTime And obj.EndTime >= loopEndTime Then
                addThisObject = True
                piePara = New PieParam(0, 360)
            End If
            If addThisObject Then
                viewObjectIndexList.Add(drawfirstFadeColor)
                viewObjectPieParamList.Add(piePara)
                viewObjectTypeList.Add(0)
            End If
            ' if object is the last object of a loop, then push the repeated loop objects
            For drawLoopIndex = 0 To colorLoopList.Count - 1
                loopStep = 0
                If colorLoopList(drawLoopIndex)(colorLoopList(drawLoopIndex).Count - 1) = drawfirstFadeColor Then
                    ' calculate object have to found till time (circle end)
                    searchStartTime = colorObjectList(drawfirstFadeColor).EndTime - circleEndTime
                    If searchStartTime < 0 Then searchStartTime = 0
                    ' calculate loop new cycle duration base on last object and first object
                    loopDuration = colorObjectList(colorLoopList(drawLoopIndex)(colorLoopList(drawLoopIndex).Count - 1)).EndTime - colorObjectList(colorLoopList(drawLoopIndex)(0)).StartTime
                    ' calculate find index (find feather to circle end time object)
                    searchStartIndex = circleEndTime + searchStartTime

                    Dim drawLoopEndTime As Integer
                    ' Both branches give the object's EndTime: a negative offset is clamped to 0
                    ' and EndTime is used, otherwise circleEndTime plus (EndTime minus
                    ' circleEndTime) is EndTime again. So repeats begin where the loop's last
                    ' object ends.
                    drawLoopEndTime = If(searchStartTime = 0, colorObjectList(drawfirstFadeColor).EndTime, searchStartIndex)

                    ' the loop repeats until the next object starts, or until the end of the day
                    If drawfirstFadeColor < colorObjectList.Count - 1 Then
                        ' Repeats stop at the next object's start; after the last object they run
                        ' to the end-of-day time code built with main.time_punc.
                        drawLoopEPos = colorObjectList(drawfirstFadeColor + 1).StartTime
                    Else
                        drawLoopEPos = Common.timeCodeStringToInteger("23:59:59:" & (main.time_punc - 1), main.time_punc)
                    End If
                    ' There is no room for even one repeat before the limit.
                    If drawLoopEndTime >= drawLoopEPos Then Continue For

                    ' The loop holds consecutive indices ending at this object, so this is the
                    ' index of its first member.
                    drawLoopCount = drawfirstFadeColor - (colorLoopList(drawLoopIndex).Count - 1)
                    If drawLoopCount < 0 Then Continue For
                    drawLoopSPos = 0
                    drawOffset = 0
                    drawLoopStep = 0
                    findFirst = True
                    stepCount = 0
                    ' Lays copies of the loop members end to end from drawLoopEndTime, cycling
                    ' through the members. Within a cycle the original gaps are kept; a new cycle
                    ' starts with no gap. Example with timeline_start 0: members at 1000-2000 and
                    ' 2500-3000, with the next object at 9000, give copies 3000-4000, 4500-5000,
                    ' 5000-6000, 6500-7000, 7000-8000 and 8500-9000. The last copy reaches the
                    ' limit and ends the walk.
                    Do While findFirst
                        stepCount += 1
                        addThisObject = True
                        If drawLoopSPos <> 0 Then
                            drawGap = colorObjectList(drawLoopCount + loopStep).StartTime - colorObjectList(drawLoopCount + loopStep - 1).EndTime
                        Else
                            drawGap = 0
                        End If
                        drawDuration = colorObjectList(drawLoopCount + loopStep).Duration
                        ' A copy that would reach the limit is shortened to end there and stops
                        ' the walk; a negative remainder becomes zero length.
                        If drawLoopEndTime + drawOffset + (drawDuration + drawGap) >= drawLoopEPos Then
                            drawDuration = drawLoopEPos - (drawLoopEndTime + drawOffset + drawGap)
                            If drawDuration < 0 Then drawDuration = 0
                            findFirst = False
                        End If
                        ' drawStart is shifted by main.timeline_start before it is compared with
                        ' the window bounds.
                        drawStart = drawLoopEndTime + drawOffset + drawGap - main.timeline_start
                        drawEnd = drawStart + drawDuration
                        ' if this object start with last time
                        If drawStart < circleEndTime Then
                            ' Copies starting before the window are clipped to its left edge and
                            ' skipped if they end before it.
                            drawStart2 = 0
                            ' if this object is not avalable in this time
                            If drawEnd < circleEndTime Then
                                addThisObject = False
                            ElseIf drawEnd <= loopEndTime Then
                                drawEnd2 = drawEnd - circleEndTime
                            Else
                                drawEnd2 = 360 * ms_width
                            End If
                        Else
                            drawStart2 = drawStart - circleEndTime
                            ' Exit For leaves the whole loop scan for this object, skipping any
                            ' other loops that end on it.
                            If drawStart >= loopEndTime And drawEnd >= loopEndTime Then
                                addThisObject = False
                                Exit For
                            ElseIf drawEnd < loopEndTime Then
                                drawEnd2 = drawEnd - circleEndTime
                            Else
                                drawEnd2 = 360 * ms_width
                            End If
                        End If
                        If addThisObject Then
                            If viewObjectRectList.Count = 0 Then
                                ' The first rectangle of a rebuild sets drawLoopFadeColor from
                                ' loopColor: the base color of the loop member processed last, or
                                ' the default Color if none has been processed yet.
                                drawLoopFadeColor = loopColor
                            End If
                            viewObjectRectList.Add(New Rectangle(drawStart2, 0, drawEnd2 - drawStart2, graphAreaPanel.Height))
                            viewObjectIndexList.Add(drawLoopCount + loopStep)
                            viewObjectStartList.Add(drawStart)
                            viewObjectEndList.Add(drawEnd)
                            viewObjectPieParamList.Add(New PieParam(drawStart2 / ms_width, drawEnd2 / ms_width))
                            viewObjectTypeList.Add(1)
                        End If
                        loopColor = colorObjectList(drawLoopCount + loopStep).BaseColor
                        drawLoopSPos = colorObjectList(drawLoopCount + loopStep).EndTime
                        drawOffset += drawDuration + drawGap
                        ' Also stops when the accumulated offset alone reaches the limit value.
                        If drawOffset >= drawLoopEPos Then
                            Exit Do
                        End If
                        loopStep += 1
                        ' Wrapping restarts the cycle; clearing drawLoopSPos gives the next copy
                        ' no gap.
                        If loopStep > colorLoopList(drawLoopIndex).Count - 1 Then
                            loopStep = 0
                            drawLoopSPos = 0
                        End If
                        drawLoopStep += 1
                    Loop
                End If
                ' An object covering the whole window ends the loop scan once the first loop index
                ' has been checked.
                If obj.StartTime < circleEndTime And obj.EndTime > loopEndTime Then
                    Exit For
                End If

            Next
            obj = Nothing
        Next
    End Sub
End Class
