' Holds one row of an event timeline editor: a list of event objects kept in StartTime order,
' groups of consecutive object indices that repeat as loops, and the row's calendar, week and
' title settings. Edits such as add, remove, key move and range delete change eventObjectList,
' then sortEventObjectList and Swap keep eventLoopList, the selection and the graph's range and
' grab lists pointing at the same objects. Each edit that records undo pushes an UnRedoObject to
' eventSetting, and refreshView redraws the child graph. isOverPatternNum counts how many objects
' the row expands to once loops repeat up to the next object and rejects totals over 512;
' createPrimaryObjectList builds that expanded list. The parent RdmControl supplies timeline
' length, time_punc, the shared clipboard list and row reordering, and the setters forward scale
' and scroll values to eventTimeLineGraphObject.
Imports System.Text

Public Class RdmEventTimeLine
    ''' <summary>
    ''' Days per month, indexed by the month combo box SelectedIndex 0..11; February has 29 so every
    ''' day up to 29 can be chosen. The month handlers fill the day combo boxes from this table.
    ''' </summary>
    Private dayTable As Integer() = New Integer() {31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
    ''' <summary>
    ''' Owning control; supplies timeline_len, time_punc, the canvas used for visibility, the copy
    ''' list and the row list.
    ''' </summary>
    Private base As RdmControl

    ''' <summary>
    ''' This row's position in base.eventTimeLineList; the up and down buttons pass it to
    ''' swapEventTimeLine, so it must match that list.
    ''' </summary>
    Private myId As Integer
    Public myTitle As String
    Public isCheck As Boolean

    Public fUseCalender As Boolean
    ''' <summary>
    ''' Month and day values are zero-based combo box indices, not calendar numbers (startMonth 0 is
    ''' the first month item, startDay 0 is day 1).
    ''' </summary>
    Public startMonth As Integer
    Public startDay As Integer
    Public endMonth As Integer
    Public endDay As Integer
    Public fUseTimeControl As Boolean
    Public startTimeHour As Integer
    Public startTimeMin As Integer
    Public endTimeHour As Integer
    Public endTimeMin As Integer
    ''' <summary>
    ''' Seven flags, indexed 0..6 by the trailing digit of the WeekCheckBox_N control names.
    ''' </summary>
    Public week(6) As Boolean

    ''' <summary>
    ''' True when this row overlaps the visible area of the parent canvas; set by
    ''' updateContentsDrawFlag and passed to the graph.
    ''' </summary>
    Private fContentsRender As Boolean
    Private closeContextMenu As Boolean

    ''' <summary>
    ''' Current graph bounds and the bounds from before the last resize.
    ''' </summary>
    Private graphAreaRect, beforGraphAreaRect As Rectangle

    ''' <summary>
    ''' Indices into this list are stored in eventLoopList, selectObjectId, rangeObjectList and the
    ''' graph's grab list, so any reordering has to go through Swap or a rebuild in
    ''' sortEventObjectList to keep them valid.
    ''' </summary>
    Public eventObjectList As List(Of RdmEventObject) = New List(Of RdmEventObject)
    ''' <summary>
    ''' Each inner list holds ascending, consecutive indices into eventObjectList, e.g. {3,4,5};
    ''' loop code reads the first and last entry as the group's bounds.
    ''' </summary>
    Public eventLoopList As List(Of List(Of Integer)) = New List(Of List(Of Integer))
    Private viewObjectRectList As List(Of Rectangle) = New List(Of Rectangle)
    Private viewObjectIndexList, viewObjectStartList As New List(Of Integer)
    Private viewObjectEndList, viewObjectTypeList As New List(Of Integer)

    ''' <summary>
    ''' -1 when no single object is selected.
    ''' </summary>
    Public selectObjectId As Integer
    ''' <summary>
    ''' Marks the object list as possibly out of order; sortEventObjectList returns at once while it
    ''' is False and clears it when done.
    ''' </summary>
    Public fSort As Boolean

    Private mouseDownPoint, mouseMovePoint As PointF

    Private grabObjectIdList As List(Of Integer) = New List(Of Integer)
    Private grabTime As Integer

    Public fDragging As Boolean

    Private grabMoveNum As Double


    ''' <summary>
    ''' Time range of a drag selection, -1 when unset; start may be greater than end.
    ''' </summary>
    Public rangeStart, rangeEnd As Integer
    Public rangeObjectList As List(Of Integer) = New List(Of Integer)

    Private fromOutside As Boolean
    Private outsideStartIndex As Integer
    Private grabObjectsLength As Integer

    Private ctrlMode As Integer

    ''' <summary>
    ''' Length of the visible time window; scroll bar steps are a quarter of it (see
    ''' getCircleStartTime).
    ''' </summary>
    Private circleTime As Integer
    Private ms_width As Double
    Public parrentGraphScrollBarValue As Integer
    Public parrentGraphScrollBarMaxinum As Integer
    Public num_punc As Integer
    Private simulateMagnification As Double

    Public fUpdate As Boolean
    ''' <summary>
    ''' Expanded list built by createPrimaryObjectList: every object plus the generated loop
    ''' repetitions.
    ''' </summary>
    Public primaryObjectList As List(Of RdmEventObject) = New List(Of RdmEventObject)
    ''' <summary>
    ''' Last total accepted by isOverPatternNum; only updated when the total is within the limit.
    ''' </summary>
    Public objectTotalNum As Integer

    ''' <summary>
    ''' Order matters here: base must be set before updateContentsDrawFlag reads its canvas, and the
    ''' graph needs its back references before the calls that forward into it.
    ''' </summary>
    Public Sub New(ByVal setBase As RdmControl, ByVal setTitle As String, ByVal _setId As Integer)

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()
        eventObjectList.Clear()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        base = setBase

        myTitle = setTitle
        isCheck = False
        fUseCalender = False
        fUseTimeControl = False
        fUpdate = True
        setId(_setId)

        ' Give the graph control references to the parent and to this row before any call below
        ' reaches it.
        eventTimeLineGraphObject.eventCtrl = base
        eventTimeLineGraphObject.eventTimeLine = Me

        grabObjectIdList.Clear()

        closeContextMenu = False

        Me.selectObjectId = -1
        Me.rangeStart = -1
        Me.rangeEnd = -1

        ' Needs base and the graph wiring set above, because it measures this row against the
        ' parent canvas.
        updateContentsDrawFlag()

        Me.selectCheckBox.Checked = Me.isCheck
        Me.useCalenderCheckBox.Checked = Me.fUseCalender
        Me.nameTextBox.Text = Me.myTitle
        Me.eventTimeLineGraphObject.setMain(base.main)

        ' Selecting the month items refills the day combo boxes through their handlers;
        ' updateCalender then restores the saved day indices.
        updateCalender()

        ' fUseCalender is False at this point, so the four month and day combo boxes start
        ' disabled.
        switchCalenderControlState()
        ' With no objects yet this sets objectTotalNum to 0.
        isOverPatternNum(0)
        changeWeekButtonState(True)

        ' When the parent works at a time_punc of 30, both the calendar checkbox and the week
        ' checkboxes are disabled for this row.
        If setBase.time_punc = 30 Then Me.useCalenderCheckBox.Enabled = False : changeWeekButtonState(False)


    End Sub

    ''' <summary>
    ''' Copies the calendar and week settings and deep-copies each object through the RdmEventObject
    ''' copy constructor. Objects and loop groups are appended, and loop indices are copied
    ''' unchanged, so they only line up when this row's lists start empty.
    ''' </summary>
    Public Sub copy(ByVal obj As RdmEventTimeLine)

        With obj
            ' Setting Checked and SelectedIndex raises the same change handlers as user input, so
            ' fUseCalender, the combo enable states and the day item lists follow along.
            Me.useCalenderCheckBox.Checked = .useCalenderCheckBox.Checked
            Me.startMonthComboBox.SelectedIndex = .startMonthComboBox.SelectedIndex
            ' Day indices are set after the month ones because a month change refills its day list
            ' and resets the day to the first item.
            Me.startDayComboBox.SelectedIndex = .startDayComboBox.SelectedIndex
            Me.endMonthComboBox.SelectedIndex = .endMonthComboBox.SelectedIndex
            Me.endDayComboBox.SelectedIndex = .endDayComboBox.SelectedIndex
            Me.startMonth = .startMonth
            Me.startDay = .startDay
            Me.endMonth = .endMonth
            Me.endDay = .endDay
            Me.WeekCheckBox_0.Checked = .WeekCheckBox_0.Checked
            Me.WeekCheckBox_1.Checked = .WeekCheckBox_1.Checked
            Me.WeekCheckBox_2.Checked = .WeekCheckBox_2.Checked
            Me.WeekCheckBox_3.Checked = .WeekCheckBox_3.Checked
            Me.WeekCheckBox_4.Checked = .WeekCheckBox_4.Checked
            Me.WeekCheckBox_5.Checked = .WeekCheckBox_5.Checked
            Me.WeekCheckBox_6.Checked = .WeekCheckBox_6.Checked

            For i As Integer = 0 To 5
                Me.week(i) = .week(i)
            Next

            ' Each object is rebuilt from the source object, so edits to one row's objects do not
            ' show in the other.
            For i As Integer = 0 To .eventObjectList.Count - 1
                Me.eventObjectList.Add(New RdmEventObject(.eventObjectList(i)))
            Next

            For i As Integer = 0 To .eventLoopList.Count - 1

                Me.eventLoopList.Add(New List(Of Integer))

                For j As Integer = 0 To .eventLoopList(i).Count - 1
                    Me.eventLoopList(Me.eventLoopList.Count - 1).Add(.eventLoopList(i)(j))
                Next
            Next
        End With

    End Sub

    ''' <summary>
    ''' Called with the row's index in the parent list; the up and down buttons rely on this value.
    ''' </summary>
    Public Sub setId(ByVal setId As Integer)
        Me.myId = setId
    End Sub

    Private Sub EventTimeLine_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub EventTimeLine_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.updateAreaRectangle()
    End Sub

    ''' <summary>
    ''' Keeps the graph's bounds in this row and the previous ones.
    ''' </summary>
    Public Sub updateAreaRectangle()
        ' The old bounds are saved before they are overwritten, so beforGraphAreaRect always holds
        ' the value from the previous call.
        Me.beforGraphAreaRect = Me.graphAreaRect
        Me.graphAreaRect = Me.eventTimeLineGraphObject.Bounds
    End Sub


    ''' <summary>
    ''' Setting Text in code clears the text box's Modified flag, so nameTextBox_TextChanged returns
    ''' early and this title is not filtered.
    ''' </summary>
    Public Sub setTitle(ByVal setTitle As String)
        Me.myTitle = setTitle
        Me.nameTextBox.Text = Me.myTitle
    End Sub

    Delegate Sub refreshViewDelegate()

    ''' <summary>
    ''' Can be called from any thread: off the UI thread it re-enters itself through a synchronous
    ''' Invoke, and only the UI-thread pass redraws the graph.
    ''' </summary>
    Public Sub refreshView()

        If Me.InvokeRequired Then
            Me.Invoke(New refreshViewDelegate(AddressOf refreshView))
            Exit Sub
        End If


        Me.eventTimeLineGraphObject.refreshView()

    End Sub

    ''' <summary>
    ''' Treats each time span as a one-unit-tall rectangle on the x axis and returns True as soon as
    ''' any object whose index is not in neglectIndexs overlaps startTime..endTime. Spans that only
    ''' touch are allowed: checking 10..20 against an object at 20..30 gives X 20 not less than
    ''' right edge 20, so no intersection.
    ''' </summary>
    Public Function checkEventObjectTimeIntersects(ByVal startTime As Integer, ByVal endTime As Integer, ByVal neglectIndexs As Integer()) As Boolean

        Dim checkRect As Rectangle = New Rectangle(startTime, 0, endTime - startTime, 1)
        Dim eventRect As Rectangle
        Dim ret As Boolean = False

        For i As Integer = Me.eventObjectList.Count - 1 To 0 Step -1

            ret = False
            For j As Integer = 0 To neglectIndexs.Count - 1
                If neglectIndexs(j) = i Then
                    ret = True
                    Exit For
                End If
            Next

            If ret Then Continue For

            eventRect = New Rectangle(eventObjectList(i).StartTime, 0, eventObjectList(i).EndTime - eventObjectList(i).StartTime, 1)

            If checkRect.IntersectsWith(eventRect) Then Return True
            If checkRect.Contains(eventRect) Then Return True

        Next

        Return False

    End Function

    ''' <summary>
    ''' Re-sorts objects by StartTime and rebuilds the loop groups. Groups are first captured as
    ''' object references because indices change during the sort; afterwards each reference is
    ''' looked up again and objects no longer in the list are dropped.
    ''' </summary>
    Public Sub sortEventObjectList()

        If Me.fSort = False Then Exit Sub

        Dim lastId As Integer
        Dim tempList As List(Of List(Of Object)) = New List(Of List(Of Object))
        Dim tempObject As Object = Nothing

        For i As Integer = 0 To Me.eventLoopList.Count - 1
            tempList.Add(New List(Of Object))
            For j As Integer = 0 To Me.eventLoopList(i).Count - 1
                tempList(tempList.Count - 1).Add(Me.eventObjectList(Me.eventLoopList(i)(j)))
            Next
        Next


        ' Remember the selected object itself so its new index can be restored after sorting; an
        ' out-of-range id clears the range selection instead.
        If Me.eventTimeLineGraphObject.selectObjectId > -1 Then
            If Me.eventTimeLineGraphObject.selectObjectId < Me.eventObjectList.Count Then
                tempObject = Me.eventObjectList(Me.eventTimeLineGraphObject.selectObjectId)
            Else
                clearRangeSelectInfo()
            End If
        End If

        ' Swap updates eventLoopList as it goes, but the groups are rebuilt from the captured
        ' references below anyway.
        quickSort(0, Me.eventObjectList.Count - 1)

        Me.eventLoopList.Clear()
        Dim tempNum As Integer, firstNum As Integer = 0

        For i As Integer = 0 To tempList.Count - 1
            Me.eventLoopList.Add(New List(Of Integer))
            For j As Integer = 0 To tempList(i).Count - 1
                lastId = Me.eventObjectList.IndexOf(DirectCast(tempList(i)(j), RdmEventObject))
                If lastId <> -1 Then
                    Me.eventLoopList(i).Add(lastId)
                End If
            Next

            tempNum = 0 : firstNum = 0

            ' Fills gaps so a group becomes one unbroken run. For {2,5}: 3 is inserted after 2,
            ' then 4, and the loop stops once 3 + 2 reaches 5, giving {2,3,4,5}.
            For j As Integer = Me.eventLoopList(i).Count - 2 To 0 Step -1
                If Me.eventLoopList(i)(j) + 1 <> Me.eventLoopList(i)(j + 1) Then
                    firstNum = Me.eventLoopList(i)(j + 1)
                    tempNum = 0
                    Do
                        Me.eventLoopList(i).Insert(j + 1 + tempNum, Me.eventLoopList(i)(j) + (1 + tempNum))
                        tempNum += 1
                    Loop Until Me.eventLoopList(i)(j + 1) + tempNum >= firstNum
                End If
            Next

        Next

        Dim before As Integer


        ' Drops any group that is still not an ascending run. For {5,2} the gap fill makes
        ' {5,6,2}, and 2 is not 6 + 1, so the whole group is removed.
        For i As Integer = Me.eventLoopList.Count - 1 To 0 Step -1
            For j As Integer = 0 To Me.eventLoopList(i).Count - 1
                If j = 0 Then
                    before = Me.eventLoopList(i)(j)
                Else
                    If Me.eventLoopList(i)(j) <> before + 1 Then
                        Me.eventLoopList.RemoveAt(i)
                        Exit For
                    End If

                    before = before + 1

                End If
            Next
        Next

        ' Restore the graph's selection to the same object at its new position.
        If tempObject IsNot Nothing Then
            Me.eventTimeLineGraphObject.selectObjectId = Me.eventObjectList.IndexOf(DirectCast(tempObject, RdmEventObject))
        End If
        Me.fSort = False
    End Sub

    ''' <summary>
    ''' Recursive quicksort on StartTime using the first element as pivot: smaller items are swapped
    ''' in behind the pivot, then the pivot moves to offset. Every exchange goes through Swap so the
    ''' index lists follow the objects.
    ''' </summary>
    Private Sub quickSort(ByVal start As Integer, ByVal fine As Integer)

        If fine <= start Then Return

        Dim hc As Integer = Me.eventObjectList(start).StartTime
        Dim offset As Integer = start

        For index As Integer = start + 1 To fine
            If Me.eventObjectList(index).StartTime < hc Then
                offset += 1
                Swap(offset, index)
            End If
        Next
        Swap(start, offset)
        quickSort(start, offset - 1)
        quickSort(offset + 1, fine)

    End Sub

    ''' <summary>
    ''' Exchanges two objects and renames every stored index f to e and e to f in eventLoopList and
    ''' in the graph's range and grab lists, so each list still points at the same objects after the
    ''' move.
    ''' </summary>
    Private Sub Swap(ByVal f As Integer, ByVal e As Integer)

        Dim tempData As Object = Me.eventObjectList(f)
        Me.eventObjectList(f) = Me.eventObjectList(e)
        Me.eventObjectList(e) = CType(tempData, RdmEventObject)

        Dim i As Integer, j As Integer

        For i = 0 To Me.eventLoopList.Count - 1
            For j = 0 To Me.eventLoopList(i).Count - 1
                If Me.eventLoopList(i)(j) = f Then
                    Me.eventLoopList(i)(j) = e
                ElseIf Me.eventLoopList(i)(j) = e Then
                    Me.eventLoopList(i)(j) = f
                End If
            Next
        Next

        If Me.eventTimeLineGraphObject IsNot Nothing Then
            With Me.eventTimeLineGraphObject
                Dim i1 As Integer, i2 As Integer
                If .rangeObjectList.Count > 0 Then
                    i1 = .rangeObjectList.IndexOf(f) : i2 = .rangeObjectList.IndexOf(e)

                    ' When both indices are present their positions trade values; when only one is
                    ' present that entry alone is renamed.
                    If i1 >= 0 And i2 >= 0 Then
                        .rangeObjectList(i1) = e : .rangeObjectList(i2) = f
                    ElseIf i1 >= 0 Then
                        .rangeObjectList(i1) = e
                    ElseIf i2 >= 0 Then
                        .rangeObjectList(i2) = f
                    End If
                End If

                If .grabObjectIdList.Count > 0 Then
                    i1 = .grabObjectIdList.IndexOf(f) : i2 = .grabObjectIdList.IndexOf(e)

                    If i1 >= 0 And i2 >= 0 Then
                        .grabObjectIdList(i1) = e : .grabObjectIdList(i2) = f
                    ElseIf i1 >= 0 Then
                        .grabObjectIdList(i1) = e
                    ElseIf i2 >= 0 Then
                        .grabObjectIdList(i2) = f
                    End If
                End If

            End With
        End If

    End Sub

    ''' <summary>
    ''' Exchange sort on StartTime; unlike Swap it moves objects without remapping eventLoopList or
    ''' any selection index.
    ''' </summary>
    Private Sub babbleSort()
        Dim i As Integer, j As Integer
        Dim tempData As Object

        For i = 0 To Me.eventObjectList.Count - 1
            For j = Me.eventObjectList.Count - 1 To i Step -1
                If Me.eventObjectList(j).StartTime < Me.eventObjectList(i).StartTime Then
                    tempData = Me.eventObjectList(j)
                    Me.eventObjectList(j) = Me.eventObjectList(i)
                    Me.eventObjectList(i) = CType(tempData, RdmEventObject)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the first object whose start and end both match exactly, or -1.
    ''' </summary>
    Public Function getColorObjectIndex(ByVal startTime As Integer, ByVal endTime As Integer) As Integer

        For i As Integer = 0 To Me.eventObjectList.Count - 1
            If Me.eventObjectList(i).StartTime = startTime AndAlso Me.eventObjectList(i).EndTime = endTime Then
                Return i
            End If
        Next


        Return -1

    End Function

    Public Sub updateViewObjectRectList()

    End Sub

    ''' <summary>
    ''' Turns a view offset into an absolute time by adding getCircleStartTime, then returns the
    ''' first view entry of type 0 whose object covers that time, with StartTime inclusive and
    ''' EndTime exclusive; Nothing if none does.
    ''' </summary>
    Public Function getContaintsViewObject(ByVal index As Integer)
        Dim tempTime As Integer
        Dim startTime, endTime As Integer
        Dim ed As RdmEventObject

        tempTime = getCircleStartTime()
        endTime = tempTime + Me.circleTime

        startTime = getCircleStartTime() + index


        For i As Integer = 0 To Me.viewObjectIndexList.Count - 1
            ed = Me.eventObjectList(viewObjectIndexList(i))
            If Me.viewObjectTypeList(i) = 0 AndAlso
                startTime >= ed.StartTime And startTime < ed.EndTime Then
                Return Me.eventObjectList(viewObjectIndexList(i))
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Finds the object that starts closest before index. It relies on StartTime order: the scan
    ''' stops at the first object starting at or after index, and distances start at timeline_len.
    ''' With starts 0, 10, 30 and index 25, distances 25 and 15 give 1, and the scan stops at 30.
    ''' Returns -1 when no object starts earlier.
    ''' </summary>
    Private Function getFasterNearObjectIndex(ByVal index As Integer) As Integer

        Dim idx As Integer = Me.base.timeline_len
        Dim ret As Integer = -1

        For i As Integer = 0 To Me.eventObjectList.Count - 1

            If Me.eventObjectList(i).StartTime >= index Then
                Exit For
            End If

            If index - Me.eventObjectList(i).StartTime < idx Then
                idx = index - Me.eventObjectList(i).StartTime
                ret = i
            End If

        Next

        Return ret

    End Function

    ''' <summary>
    ''' Returns the object covering timelineIndex, using StartTime + Duration as the end: with start
    ''' 10 and duration 5, indexes 10 to 14 match and 15 does not. Nothing when no object covers it.
    ''' </summary>
    Public Function indexAtColorObject(ByVal timelineIndex As Integer)

        Dim eventRect As Rectangle

        For i As Integer = 0 To Me.eventObjectList.Count - 1
            eventRect = New Rectangle(eventObjectList(i).StartTime, 0, eventObjectList(i).Duration, 1)
            If eventRect.Contains(New Rectangle(timelineIndex, 0, 1, 1)) Then
                Return Me.eventObjectList(i)
            End If
        Next

        Return Nothing

    End Function

    Public Sub clearRangeSelectInfo()
        Me.rangeStart = -1
        Me.rangeEnd = -1
        Me.rangeObjectList.Clear()
    End Sub

    ''' <summary>
    ''' Clears this row's single and range selection and the graph's own selection state.
    ''' </summary>
    Public Sub clearSelectInfo()
        Me.selectObjectId = -1
        clearRangeSelectInfo()
        eventTimeLineGraphObject.clearSelectInfo()
    End Sub

    ''' <summary>
    ''' Looks for the first other object that overlaps object id, scanning from id toward the end
    ''' when moveNum is zero or positive and toward index 0 when negative. Because the list is
    ''' sorted by start time, this finds the neighbour in the direction of a move.
    ''' </summary>
    Public Function getIntersectObject(ByVal id As Integer, ByVal moveNum As Double)

        Dim target1Rect, rect2 As Rectangle
        Dim roopStart, roopEnd, roopPlus As Integer

        target1Rect = New Rectangle(eventObjectList(id).StartTime, 0, eventObjectList(id).Duration, 1)

        roopPlus = If(moveNum >= 0, 1, -1)
        roopEnd = If(moveNum >= 0, Me.eventObjectList.Count - 1, 0)
        roopStart = id

        For i As Integer = roopStart To roopEnd Step roopPlus

            If i <> id Then
                rect2 = New Rectangle(Me.eventObjectList(i).StartTime, 0, Me.eventObjectList(i).Duration, 1)

                If target1Rect.IntersectsWith(rect2) Then Return Me.eventObjectList(i)
                If target1Rect.Contains(rect2) Then Return Me.eventObjectList(i)
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' The list must not be empty; on a sorted list this is the end time of the latest-starting
    ''' object.
    ''' </summary>
    Public Function getLastObjectTime() As Integer
        Return Me.eventObjectList(Me.eventObjectList.Count - 1).EndTime
    End Function

    ''' <summary>
    ''' Returns 0 when the object was added, 1 when it overlaps an existing object, and 2 when the
    ''' expanded object count would pass the limit. obj is late-bound: it must be an RdmEventObject
    ''' for the DirectCast below.
    ''' </summary>
    Public Function addEventObject(ByVal obj As Object, Optional ByVal flag As Boolean = True) As Integer
        Dim ret As Integer, cnt As Integer = -1
        Dim q2 As New List(Of List(Of Integer))
        Dim q3 As New List(Of Integer)

        ' Checks the current count plus one object before anything changes.
        If Not Me.isOverPatternNum(1) Then Return 2

        ' -1 matches no index, so no object is skipped in the overlap check.
        If checkEventObjectTimeIntersects(obj.StartTime, obj.EndTime, -1) Then Return 1

        ' Loop groups are captured before sorting rewrites their indices, so the undo record
        ' stores the grouping as it was before the add.
        For i As Integer = 0 To Me.eventLoopList.Count - 1

            q2.Add(New List(Of Integer))
            For j As Integer = 0 To Me.eventLoopList(i).Count - 1
                q2(i).Add(Me.eventLoopList(i)(j))
            Next
        Next

        Me.eventObjectList.Add(DirectCast(obj, RdmEventObject))
        Me.fSort = True
        Me.sortEventObjectList()

        Me.updateEventObjectColor()

        If flag AndAlso Not Me.eventTimeLineGraphObject.eventSetting.fRunUnRedo Then
            Dim undoObject As New UnRedoObject
            undoObject.controlType = 1
            undoObject.objectBuffer.Add(obj)

            ' Undo layout for controlType 1: the new object's index, the group count, then for
            ' each group its length followed by its indices.
            undoObject.parameterBuffer.Add(Me.eventObjectList.IndexOf(DirectCast(obj, RdmEventObject)))

            undoObject.parameterBuffer.Add(q2.Count)

            For i As Integer = 0 To q2.Count - 1
                undoObject.parameterBuffer.Add(q2(i).Count)
                undoObject.parameterBuffer.AddRange(q2(i))
            Next

            Me.eventTimeLineGraphObject.eventSetting.addUndoObject(undoObject)
        End If

        ' Inserting an object can change where a loop stops repeating, so the total is counted
        ' again after the insert; if it is now too high, the last undo step is run and 2 is
        ' returned.
        If Not Me.isOverPatternNum(0) Then
            If Me.eventTimeLineGraphObject.eventSetting IsNot Nothing Then
                Me.eventTimeLineGraphObject.eventSetting.runUndo(False)
            End If
            ret = 2
        End If

        Me.sortEventObjectList()
        Me.updateEventObjectColor()
        Me.refreshView()

        Return ret

    End Function

    ''' <summary>
    ''' Removes the object at index and keeps loop groups valid: the index is taken out of its
    ''' group, emptied groups are deleted, and every larger index is lowered by one. For groups
    ''' {2,3,4} and {6,7}, removing 3 gives {2,4},{6,7}, then {2,3},{5,6}.
    ''' </summary>
    Public Sub removeEventObject(ByVal index As Integer, ByVal fAddUndo As Boolean, Optional ByVal fUpdate As Boolean = True)
        Dim eventObject As RdmEventObject = Me.eventObjectList(index)

        If fAddUndo AndAlso Not Me.eventTimeLineGraphObject.eventSetting.fRunUnRedo Then
            Dim undoObject As New UnRedoObject
            undoObject.controlType = 2

            ' Undo layout for controlType 2: the removed index, the group count, then for each
            ' group its length followed by its indices, recorded before the removal.
            undoObject.parameterBuffer.Add(Me.eventObjectList.IndexOf(eventObject))
            undoObject.objectBuffer.Add(eventObject)

            undoObject.parameterBuffer.Add(Me.eventLoopList.Count)

            For i As Integer = 0 To Me.eventLoopList.Count - 1
                undoObject.parameterBuffer.Add(Me.eventLoopList(i).Count)
                undoObject.parameterBuffer.AddRange(Me.eventLoopList(i))
            Next

            Me.eventTimeLineGraphObject.eventSetting.addUndoObject(undoObject)
        End If


        Me.eventObjectList.RemoveAt(index)

        For i As Integer = Me.eventLoopList.Count - 1 To 0 Step -1
            For j As Integer = 0 To Me.eventLoopList(i).Count - 1
                If Me.eventLoopList(i).IndexOf(index) > -1 Then
                    Me.eventLoopList(i).RemoveAt(Me.eventLoopList(i).IndexOf(index))
                    If Me.eventLoopList(i).Count = 0 Then
                        Me.eventLoopList.RemoveAt(i)
                    End If
                    Exit For
                End If
            Next
        Next

        For i As Integer = Me.eventLoopList.Count - 1 To 0 Step -1
            For j As Integer = 0 To Me.eventLoopList(i).Count - 1
                If Me.eventLoopList(i)(j) > index Then
                    Me.eventLoopList(i)(j) -= 1
                End If
            Next
        Next

        ' Marks the list for re-sorting; the groups may now need their gaps filled by
        ' sortEventObjectList.
        Me.fSort = True

        If fUpdate Then
            Me.refreshView()
        End If

    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles graphAreaPanelContextMenuStrip.Closed

        ' Records that the context menu has closed.
        Me.closeContextMenu = True

    End Sub

    ''' <summary>
    ''' Each item is disabled first and then enabled only when it has something to act on: a
    ''' selected object, a range selection, or objects in the parent's copy list.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles graphAreaPanelContextMenuStrip.Opening

        Me.graphAreaPanelContextMenuStrip_SelectCopy.Enabled = False
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Enabled = False
        Me.graphAreaPanelContextMenuStrip_Paste.Enabled = False

        If Me.selectObjectId >= 0 Then
            Me.graphAreaPanelContextMenuStrip_SelectCopy.Enabled = True
        End If
        If Me.rangeObjectList.Count > 0 Then
            Me.graphAreaPanelContextMenuStrip_RangeCopy.Enabled = True
        End If

        If Me.base.copyEventObjectList.Count > 0 Then
            Me.graphAreaPanelContextMenuStrip_Paste.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the parent's copy list with the objects in the range selection and records the
    ''' range length, which is the same whichever end of the range came first.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_RangeCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_RangeCopy.Click
        Dim tempStart, tempEnd As Integer


        tempStart = Math.Min(Me.rangeStart, Me.rangeEnd) : tempEnd = Math.Max(Me.rangeStart, Me.rangeEnd)

        Me.base.copyEventObjectList.Clear()
        For i As Integer = 0 To rangeObjectList.Count - 1
            Me.base.copyEventObjectList.Add(Me.eventObjectList(Me.rangeObjectList(i)))
        Next

        Me.base.copyDuration = Math.Max(Me.rangeStart, Me.rangeEnd) - Math.Min(Me.rangeStart, Me.rangeEnd)

    End Sub

    ''' <summary>
    ''' Only reachable with a valid selectObjectId, because the Opening handler enables this item
    ''' only when it is 0 or more.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_SelectCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_SelectCopy.Click

        Me.base.copyEventObjectList.Clear()
        Me.base.copyEventObjectList.Add(Me.eventObjectList(Me.selectObjectId))

    End Sub

    ''' <summary>
    ''' Decides whether this row is on screen. The row's Y is shifted by the canvas
    ''' AutoScrollPosition.Y, which is zero or negative: a row at 500 with the canvas scrolled to
    ''' -400 lands at 100 and intersects a 300-high canvas.
    ''' </summary>
    Public Sub updateContentsDrawFlag()

        Dim baseRect, timeLineRect As Rectangle

        baseRect = New Rectangle(0, 0, base.rdmEventTimeLineCanvasBase.Width, base.rdmEventTimeLineCanvasBase.Height)
        timeLineRect = New Rectangle(Me.Location.X, Me.Location.Y + base.rdmEventTimeLineCanvasBase.AutoScrollPosition.Y, Me.Width, Me.Height)

        Me.fContentsRender = baseRect.IntersectsWith(timeLineRect)
        Me.eventTimeLineGraphObject.setContentsDrawFlag(Me.fContentsRender)
    End Sub

    Private Sub selectCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles selectCheckBox.CheckedChanged
        Me.isCheck = Me.selectCheckBox.Checked
    End Sub

    ''' <summary>
    ''' Takes the index from the last character of the sender's name, so each checkbox name must end
    ''' in its digit 0..6.
    ''' </summary>
    Private Sub WeekCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        WeekCheckBox_0.CheckedChanged, WeekCheckBox_1.CheckedChanged, WeekCheckBox_2.CheckedChanged, _
        WeekCheckBox_3.CheckedChanged, WeekCheckBox_4.CheckedChanged, WeekCheckBox_5.CheckedChanged, _
        WeekCheckBox_6.CheckedChanged

        Dim c As CheckBox = DirectCast(sender, CheckBox)
        Dim index As Integer = CType(c.Name.Substring(c.Name.Length - 1, 1), Integer)

        Me.week(index) = c.Checked

    End Sub

    ''' <summary>
    ''' Filters user-typed titles down to characters that fit in one Shift_JIS byte after full-width
    ''' characters are narrowed, then moves the caret back by the number of removed characters
    ''' before it. For "ab漢c" with the caret at 3, the kanji stays two bytes and is dropped, giving
    ''' "abc" with the caret at 2.
    ''' </summary>
    Private Sub nameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nameTextBox.TextChanged
        Dim ret As String = String.Empty
        Dim targetString As String = Me.nameTextBox.Text
        Dim encord As Encoding = Encoding.GetEncoding("Shift_JIS")

        Dim selectStart As Integer = Me.nameTextBox.SelectionStart, beforCount As Integer = 0

        ' Changes made by code leave Modified False, so the text assignment below does not filter
        ' again.
        If Me.nameTextBox.Modified = False Then Exit Sub

        Dim temp, t2 As String

        For i As Integer = 1 To targetString.Length
            t2 = Mid(targetString, i, 1)
            temp = StrConv(t2, VbStrConv.Narrow)
            If encord.GetByteCount(temp) = 1 Then
                ret = ret & temp
            ElseIf i <= selectStart Then
                beforCount += 1
            End If
        Next
        Me.nameTextBox.Text = ret

        Me.nameTextBox.SelectionStart = selectStart - beforCount

        Me.myTitle = Me.nameTextBox.Text
    End Sub

    Private Sub nameTextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles nameTextBox.KeyUp
        Me.myTitle = Me.nameTextBox.Text
    End Sub

    ''' <summary>
    ''' Single-index form; passing -1 skips nothing because no object has that index.
    ''' </summary>
    Public Function checkEventObjectTimeIntersects(ByVal startTime As Integer, ByVal endTime As Integer, ByVal neglectIndex As Integer) As Boolean

        Return Me.checkEventObjectTimeIntersects(startTime, endTime, New Integer() {neglectIndex})

    End Function

    Public Sub switchCalenderControlState()

        Me.startMonthComboBox.Enabled = fUseCalender
        Me.startDayComboBox.Enabled = fUseCalender
        Me.endMonthComboBox.Enabled = fUseCalender
        Me.endDayComboBox.Enabled = fUseCalender

    End Sub

    ''' <summary>
    ''' Turning the calendar off re-enables the week checkboxes; turning it on leaves their state as
    ''' it was.
    ''' </summary>
    Private Sub useCalenderCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles useCalenderCheckBox.CheckedChanged
        Me.fUseCalender = useCalenderCheckBox.Checked

        Me.switchCalenderControlState()
        If fUseCalender = False Then Me.changeWeekButtonState(True)

    End Sub

    ''' <summary>
    ''' Picking a month refills the day list with that month's day count, labelled "N日", and selects
    ''' the first day, which resets startDay to 0 through its handler.
    ''' </summary>
    Private Sub startMonthComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles startMonthComboBox.SelectedIndexChanged
        Me.startMonth = Me.startMonthComboBox.SelectedIndex

        Me.startDayComboBox.Items.Clear()
        For i As Integer = 0 To Me.dayTable(Me.startMonth) - 1
            Me.startDayComboBox.Items.Add(CStr(i + 1) & "日")
        Next
        Me.startDayComboBox.SelectedIndex = 0

    End Sub

    Private Sub startDayComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles startDayComboBox.SelectedIndexChanged
        Me.startDay = Me.startDayComboBox.SelectedIndex

    End Sub

    Private Sub endMonthComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles endMonthComboBox.SelectedIndexChanged
        Me.endMonth = Me.endMonthComboBox.SelectedIndex

        Me.endDayComboBox.Items.Clear()
        For i As Integer = 0 To Me.dayTable(Me.endMonth) - 1
            Me.endDayComboBox.Items.Add(CStr(i + 1) & "日")
        Next
        Me.endDayComboBox.SelectedIndex = 0

    End Sub

    Private Sub endDayComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles endDayComboBox.SelectedIndexChanged
        Me.endDay = Me.endDayComboBox.SelectedIndex

    End Sub


    ''' <summary>
    ''' The saved days are read first because setting the month indices fires handlers that refill
    ''' the day lists and reset both days to 0. For startMonth 1 and startDay 27, the month step
    ''' leaves day 0 and the restore puts back 27.
    ''' </summary>
    Public Sub updateCalender()
        Dim tempDay1, tempDay2 As Integer

        tempDay1 = Me.startDay : tempDay2 = Me.endDay

        Me.startMonthComboBox.SelectedIndex = Me.startMonth
        Me.endMonthComboBox.SelectedIndex = Me.endMonth

        Me.startDayComboBox.SelectedIndex = tempDay1
        Me.endDayComboBox.SelectedIndex = tempDay2

        Me.startMonthComboBox.Refresh()
        Me.startDayComboBox.Refresh()
        Me.endMonthComboBox.Refresh()
        Me.endDayComboBox.Refresh()
    End Sub

    ''' <summary>
    ''' Deletes the objects whose start time lies in the range selection, after the user confirms,
    ''' or else the single selected object. Does nothing while the main window is editing
    ''' properties.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_Delete.Click

        Dim timeIndex As Integer
        Dim objectIndex As Integer

        Dim selectStartTime As Integer
        Dim selectEndTime As Integer

        Dim selectFlag As Boolean = False

        If Me.base.main.fInputpropertyCtrl Then Exit Sub

        If rangeStart > -1 AndAlso rangeEnd > -1 Then

            'rangeのstartとendが逆のパターンもあり。
            selectStartTime = Math.Min(rangeStart, rangeEnd)
            selectEndTime = Math.Max(rangeStart, rangeEnd)

            ' First pass only finds out whether any object starts inside the range, so the
            ' confirmation is shown only when something would be deleted.
            For timeIndex = selectEndTime To selectStartTime Step -1

                For objectIndex = Me.eventObjectList.Count - 1 To 0 Step -1
                    If Me.eventObjectList(objectIndex).StartTime = timeIndex Then
                        selectFlag = True
                        Exit For
                    End If
                Next

            Next

            If selectFlag Then

                If Common.showOkCancelDialog("",
                                              "[" & myTitle & "]の[" & Common.timeCodeIntegerToString(selectStartTime, Me.base.time_punc, "H:m:s:f", False) & "]から[" & Common.timeCodeIntegerToString(selectEndTime, base.time_punc, "H:m:s:f", False) & "]に含まれるオブジェクトを削除します。" & vbCrLf &
                                              "よろしいですか？") = Windows.Forms.DialogResult.Cancel Then

                    Return

                Else
                    ' One undo record covers the whole batch: each removed index and object in
                    ' deletion order, then the group count and groups as they were before
                    ' deletion.
                    Dim undoObject As New UnRedoObject
                    undoObject.controlType = 2

                    For timeIndex = selectEndTime To selectStartTime Step -1

                        For objectIndex = Me.eventObjectList.Count - 1 To 0 Step -1
                            If Me.eventObjectList(objectIndex).StartTime = timeIndex Then

                                undoObject.parameterBuffer.Add(objectIndex)
                                undoObject.objectBuffer.Add(Me.eventObjectList(objectIndex))
                            End If
                        Next
                    Next
                    undoObject.parameterBuffer.Add(Me.eventLoopList.Count)
                    For i As Integer = 0 To Me.eventLoopList.Count - 1
                        undoObject.parameterBuffer.Add(Me.eventLoopList(i).Count)
                        undoObject.parameterBuffer.AddRange(Me.eventLoopList(i))
                    Next

                    ' Indices are walked downward so removing an object never shifts an index this
                    ' pass has yet to visit; removal passes False so no extra undo record is made
                    ' per object.
                    For timeIndex = selectEndTime To selectStartTime Step -1

                        For objectIndex = Me.eventObjectList.Count - 1 To 0 Step -1
                            If Me.eventObjectList(objectIndex).StartTime = timeIndex Then
                                removeEventObject(objectIndex, False)
                            End If
                        Next

                    Next
                    Me.eventTimeLineGraphObject.eventSetting.addUndoObject(undoObject)
                End If

            End If

        ElseIf Me.selectObjectId > -1 Then
            removeEventObject(Me.selectObjectId, True)

        End If

        ' Any deletion path may leave the list needing a re-sort, and the single selection is
        ' cleared in either case.
        Me.fSort = True

        Me.selectObjectId = -1

    End Sub

    ''' <summary>
    ''' Sets each object's fill colour from its type; objects of any other type keep their colour.
    ''' </summary>
    Public Sub updateEventObjectColor()
        For i As Integer = 0 To Me.eventObjectList.Count - 1
            With Me.eventObjectList(i)
                Select Case .Type
                    Case RdmEvent.MESSAGE
                        .FillColor = Color.White
                    Case RdmEvent.VALUE
                        .FillColor = Color.Black
                    Case RdmEvent.BOTH
                        .FillColor = Color.Gray
                End Select
            End With
        Next
    End Sub

    Private Sub upButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upButton.Click

        ' The top row has nothing above it; numbering labels are refreshed whether or not a swap
        ' happened.
        If Me.myId > 0 Then

            Me.base.swapEventTimeLine(myId, Me.myId - 1)

        End If

        Me.base.updateEventNoLabel()

    End Sub

    Private Sub downButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles downButton.Click

        ' The last row has nothing below it.
        If Me.myId < Me.base.eventTimeLineList.Count - 1 Then

            Me.base.swapEventTimeLine(myId, Me.myId + 1)

        End If

        Me.base.updateEventNoLabel()
    End Sub


    ''' <summary>
    ''' Shifts the selected object, or else every range-selected object, by num time units while
    ''' keeping each Duration, then clamps to 0..timeline_len. Start 5 with duration 10 moved by -8
    ''' becomes start 0, end 10. Overlaps and list order are not checked here.
    ''' </summary>
    Public Sub runKeyMove(ByVal num As Integer)

        Dim indexList As List(Of Integer) = New List(Of Integer)

        If Me.selectObjectId <> -1 Then
            indexList.Add(Me.selectObjectId)
        Else
            indexList.AddRange(Me.rangeObjectList)
        End If

        For j As Integer = 0 To indexList.Count - 1

            With Me.eventObjectList(indexList(j))

                .StartTime += num
                .EndTime = .StartTime + .Duration

                If .StartTime < 0 Then
                    .StartTime = 0 : .EndTime = .StartTime + .Duration
                ElseIf .EndTime > Me.base.timeline_len Then
                    .EndTime = Me.base.timeline_len : .StartTime = .EndTime - .Duration
                End If

            End With

        Next

        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Each scroll bar step is a quarter of circleTime: with circleTime 400 and value 3 the window
    ''' starts at 300. The division is floating point and the product is rounded on conversion to
    ''' Integer.
    ''' </summary>
    Public Function getCircleStartTime() As Integer
        Return Me.parrentGraphScrollBarValue * (Me.circleTime / 4)
    End Function

    Public Function getMs_width() As Double
        Return Me.ms_width
    End Function

    ''' <summary>
    ''' Each setter stores the value here and forwards it to the graph, so both stay equal.
    ''' </summary>
    Public Sub setMs_width(ByVal setNum As Double)
        Me.ms_width = setNum
        Me.eventTimeLineGraphObject.setMs_width(setNum)
    End Sub

    Public Sub setNum_punc(ByVal setNum As Integer)
        Me.num_punc = setNum
        Me.eventTimeLineGraphObject.setNum_punc(setNum)
    End Sub

    Public Sub setSimulateMagnification(ByVal setNum As Integer)
        Me.simulateMagnification = setNum
        Me.eventTimeLineGraphObject.setSimulateMagnification(setNum)
    End Sub

    Public Sub setCtrlMode(ByVal setNum As Integer)
        Me.ctrlMode = setNum
        Me.eventTimeLineGraphObject.setCtrlMode(setNum)

        ' The graph's context menu works only in mode 2.
        Me.graphAreaPanelContextMenuStrip.Enabled = CBool(Me.ctrlMode = 2)
    End Sub

    Public Function getCircleTime() As Integer
        Return Me.circleTime
    End Function

    Public Sub setCircleTime(ByVal value As Integer)
        Me.circleTime = value
        Me.eventTimeLineGraphObject.setCircleTime(value)
    End Sub

    Public Sub setGraphScrollBarValue(ByVal setNum As Integer, ByVal max As Integer)
        Me.parrentGraphScrollBarValue = setNum
        Me.parrentGraphScrollBarMaxinum = max
        Me.eventTimeLineGraphObject.setGraphScrollBarValue(setNum, max)
    End Sub

    Public Sub updateSimulateColor(ByVal counter As Integer, ByVal fCom As Boolean)

    End Sub

    ''' <summary>
    ''' Rebuilds primaryObjectList from each object plus, after the last member of each loop group,
    ''' copies of the group that repeat back to back until the next object's start, or the 23:59:59
    ''' time code of the last frame for the last object. Gaps between members are kept and each
    ''' repetition starts with no gap.
    ''' </summary>
    Public Sub createPrimaryObjectList()

        clearPrimaryObjectList()
        Dim ted As RdmEventObject
        Dim bf, baseLoopIntervalTime, duration, tempDuration, loopNum As Integer
        Dim f1 As Boolean


        For i As Integer = 0 To Me.eventObjectList.Count - 1
            Me.primaryObjectList.Add(Me.eventObjectList(i))

            For j As Integer = 0 To Me.eventLoopList.Count - 1

                If Me.eventLoopList(j)(Me.eventLoopList(j).Count - 1) = i Then

                    duration = eventObjectList(eventLoopList(j)(eventLoopList(j).Count - 1)).EndTime - eventObjectList(eventLoopList(j)(0)).StartTime
                    bf = eventObjectList(i).EndTime

                    If i < eventObjectList.Count - 1 Then
                        loopNum = Me.eventObjectList(i + 1).StartTime
                    Else
                        loopNum = Common.timeCodeStringToInteger("23:59:59:" & CStr(base.time_punc - 1), base.time_punc)
                    End If


                    ' Example: group objects at 0..10 and 15..20 with the next object at 50. From
                    ' 20, the copies start at 20, 35 (gap 5) and 40; the third would reach 50, so
                    ' its length is cut to 10 and the loop ends.
                    If bf < loopNum Then
                        Dim startId As Integer
                        ' The group is assumed contiguous, so its first index is the last one
                        ' minus its length minus one.
                        startId = i - (Me.eventLoopList(j).Count - 1)
                        Dim t1 As Integer, t2 As Integer, t3 As Integer
                        If startId = -1 Then Continue For
                        Dim flag As Boolean

                        t1 = 0 : duration = 0 : t3 = 0
                        flag = True
                        t2 = 0
                        Do Until flag = False
                            f1 = True
                            If t1 <> 0 Then
                                baseLoopIntervalTime = Me.eventObjectList(startId + t2).StartTime - Me.eventObjectList(startId + t2 - 1).EndTime
                            Else
                                baseLoopIntervalTime = 0
                            End If

                            ' Stop before placing a copy whose start would already reach the next
                            ' object.
                            If bf + duration + baseLoopIntervalTime >= loopNum Then Exit Do

                            tempDuration = Me.eventObjectList(startId + t2).Duration

                            ' When a copy would run past the limit, only the running offset is
                            ' clipped to reach the limit exactly and the loop ends; the copy
                            ' itself is still built with ted.Duration.
                            If bf + duration + (tempDuration + baseLoopIntervalTime) >= loopNum Then
                                tempDuration = loopNum - (bf + duration + baseLoopIntervalTime)
                                If tempDuration < 0 Then tempDuration = 0

                                flag = False
                            End If

                            If f1 Then
                                ted = New RdmEventObject(Me.eventObjectList(startId + t2))
                                ted.StartTime = bf + duration + baseLoopIntervalTime
                                ted.EndTime = ted.StartTime + ted.Duration
                                Me.primaryObjectList.Add(ted)
                            End If

                            t1 = Me.eventObjectList(startId + t2).EndTime
                            duration += tempDuration + baseLoopIntervalTime

                            If duration >= loopNum Then Exit Do

                            t2 += 1
                            ' After the last member, go back to the first member and reset t1 so
                            ' the next repetition starts with no gap.
                            If t2 > Me.eventLoopList(j).Count - 1 Then t2 = 0 : t1 = 0

                            t3 += 1

                        Loop

                    End If
                End If

            Next
        Next

    End Sub

    Public Sub clearPrimaryObjectList()
        Me.primaryObjectList.Clear()
    End Sub

    ''' <summary>
    ''' Counts the objects createPrimaryObjectList would produce, plus addNum, skipping neglected
    ''' indices and any group that contains one. Returns True when the total is 512 or less and only
    ''' then stores it in objectTotalNum.
    ''' </summary>
    Public Function isOverPatternNum(ByVal addNum As Integer, Optional ByVal _neglectList As List(Of Integer) = Nothing) As Boolean

        Dim totalNum As Integer = addNum
        Dim startId, endId, baseLoopIntervalTime, loopDurationTime, baseLoopNum, fineLoopNum As Integer
        Dim loopIntervalTime As Integer
        Dim calcFalg As Boolean
        Dim neglectList As List(Of Integer) = New List(Of Integer)

        If _neglectList IsNot Nothing Then neglectList.AddRange(_neglectList.ToArray)

        totalNum += (Me.eventObjectList.Count - neglectList.Count)

        For j As Integer = 0 To Me.eventLoopList.Count - 1

            calcFalg = False

            For p As Integer = 0 To Me.eventLoopList(j).Count - 1
                If neglectList.IndexOf(Me.eventLoopList(j)(p)) <> -1 Then calcFalg = True : Exit For
            Next

            If calcFalg Then Continue For

            startId = Me.eventLoopList(j)(0)

            Dim idx As Integer = 0

            ' The loop's end bound is the first index after the group that is not neglected.
            Do
                endId = Me.eventLoopList(j)(Me.eventLoopList(j).Count - 1) + 1 + idx
                If neglectList.IndexOf(endId) = -1 Then Exit Do

                idx += 1
            Loop

            loopDurationTime = Me.eventObjectList(Me.eventLoopList(j)(Me.eventLoopList(j).Count - 1)).EndTime - Me.eventObjectList(startId).StartTime

            ' Span from the group's first start to the next kept object's start, or to the time
            ' code of the day's last frame when no object follows.
            baseLoopNum = If(Me.eventObjectList.Count <= endId, Common.timeCodeStringToInteger("23:59:59:" & CStr(base.time_punc - 1), base.time_punc), Me.eventObjectList(endId).StartTime) - Me.eventObjectList(startId).StartTime

            ' Integer division by the group's own span; a group whose span is zero makes this
            ' throw.
            loopIntervalTime = baseLoopNum \ loopDurationTime
            fineLoopNum = baseLoopNum Mod loopDurationTime


            ' The original group fills one span, so each further whole span adds one copy of every
            ' member. Group 0..10, 15..20 with the next object at 50: span 20, whole 2, remainder
            ' 10, adds 2.
            If loopIntervalTime > 1 Then

                totalNum += (loopIntervalTime - 1) * Me.eventLoopList(j).Count

            End If

            ' The remainder adds members one by one, counting gaps and durations, until they cover
            ' it; in the example the first member's 10 covers 10, so one more is added, three in
            ' all, matching createPrimaryObjectList.
            If fineLoopNum > 0 Then

                baseLoopIntervalTime = 0
                For i As Integer = 0 To Me.eventLoopList(j).Count - 1
                    If i <> 0 Then
                        baseLoopIntervalTime += Me.eventObjectList(Me.eventLoopList(j)(i)).StartTime - Me.eventObjectList(Me.eventLoopList(j)(i - 1)).EndTime
                        If baseLoopIntervalTime >= fineLoopNum Then Exit For
                    End If

                    baseLoopIntervalTime += Me.eventObjectList(Me.eventLoopList(j)(i)).Duration

                    totalNum += 1

                    If baseLoopIntervalTime >= fineLoopNum Then Exit For

                Next

            End If
        Next


        If totalNum <= 512 Then
            Me.objectTotalNum = totalNum
        End If

        Return totalNum <= 512

    End Function

    Public Sub changeWeekButtonState(ByVal flag As Boolean)

        Me.WeekCheckBox_0.Enabled = flag
        Me.WeekCheckBox_1.Enabled = flag
        Me.WeekCheckBox_2.Enabled = flag
        Me.WeekCheckBox_3.Enabled = flag
        Me.WeekCheckBox_4.Enabled = flag
        Me.WeekCheckBox_5.Enabled = flag
        Me.WeekCheckBox_6.Enabled = flag

    End Sub

    ''' <summary>
    ''' Week checkboxes are enabled unless start and end month and day are the same.
    ''' </summary>
    Public Sub checkMonthDaySettingAndChangeWeekButtonState()
        changeWeekButtonState(Not (startMonth = endMonth And startDay = endDay))
    End Sub

    Public Sub setEventNoLabel(ByVal num As Integer)
        ' Zero-pads to three digits, so 7 shows as "007"; values above 999 keep all their digits.
        Me.EventNoLabel.Text = num.ToString.PadLeft(3, "0"c)
    End Sub
End Class
