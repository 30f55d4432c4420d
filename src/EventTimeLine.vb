' Holds one row of a timeline editor: a list of timed event objects, groups of their indices that
' repeat as loops, and the row's calendar, weekday, time-of-day and area settings, mirrored
' between fields and the row's combo boxes and check boxes. Objects enter and leave through
' addEventObject and removeEventObject, which record undo entries carrying a snapshot of the loop
' lists. sortEventObjectList then re-sorts by start time. Every swap rewrites the loop, range and
' grab index lists so that each stored index keeps pointing at the same object. The embedded graph
' object gets the owning EventControl and this row in the constructor, and the set* methods pass
' it scale, scroll and mode values. isOverPatternNum and createPrimaryObjectList both expand loops
' across the gap up to the next object, or up to the 23:59:59 time code, to count or build the
' flattened object list, which is capped at 512 objects.
Partial Public Class EventTimeLine
    ''' <summary>
    ''' Day count per month, indexed by the month combo's SelectedIndex (0 to 11). The month
    ''' handlers rebuild the day combo from it, and the second month always offers 29 days.
    ''' </summary>
    Dim dayTable() As Integer = {31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

    ''' <summary>
    ''' Owning EventControl. It supplies timeline_len, time_punc, main, the shared copy buffer and
    ''' the row list used when rows are swapped.
    ''' </summary>
    Dim base As EventControl
    ''' <summary>
    ''' Position of this row in base.eventTimeLineList. The up and down buttons check it against 0
    ''' and Count - 1 before asking base to swap.
    ''' </summary>
    Dim myId As Integer
    ''' <summary>
    ''' Kept equal to nameTextBox.Text by setTitle and by the text box handlers.
    ''' </summary>
    Public myTitle As String

    ''' <summary>
    ''' Mirrors selectCheckBox through its CheckedChanged handler.
    ''' </summary>
    Public isCheck As Boolean
    Public fUseCalender As Boolean
    ''' <summary>
    ''' Month and day values are combo SelectedIndex values, so they are zero-based: month 0 is the
    ''' first month and day 0 is day 1.
    ''' </summary>
    Public startMonth As Integer
    Public startDay As Integer
    Public endMonth As Integer
    Public endDay As Integer

    Public fUseTimeControl As Boolean
    ''' <summary>
    ''' Hours and minutes are stored as the SelectedIndex of their combo boxes, not as parsed item
    ''' text.
    ''' </summary>
    Public startTimeHour As Integer
    Public startTimeMin As Integer
    Public endTimeHour As Integer
    Public endTimeMin As Integer

    '' <summary>
    '' イベントのアサインエリア。4bitで表現。
    '' 論理AND演算子を使う
    '' 例 targetArea = targetArea AND 1 or targetArea AND 2
    '' 　上記はエリア1，エリア2をアサインする場合です
    '' </summary>
    Public targetArea As Integer
    ''' <summary>
    ''' Seven flags, one for each of WeekCheckBox_0 to WeekCheckBox_6. WeekCheckBox_CheckedChanged
    ''' sets them from the last character of the box's name.
    ''' </summary>
    Public week(6) As Boolean
    ''' <summary>
    ''' True while this row's rectangle overlaps the visible canvas. updateContentsDrawFlag computes
    ''' it and passes it on to the graph object.
    ''' </summary>
    Dim fContentsRender As Boolean
    ''' <summary>
    ''' Set when the context menu closes; apart from the constructor, nothing here resets it.
    ''' </summary>
    Dim closeContextMenu As Boolean
    Dim graphAreaRect As Rectangle
    Dim beforGraphAreaRect As Rectangle

    ''' <summary>
    ''' Lets refreshView re-invoke itself on the control's own thread.
    ''' </summary>
    Delegate Sub refreshViewDelegate()

    ''' <summary>
    ''' Sorted by StartTime after sortEventObjectList runs. Every index held in the loop, selection,
    ''' range and grab lists is a position in this list.
    ''' </summary>
    Public eventObjectList As New List(Of EventObject)
    ''' <summary>
    ''' Each inner list holds indices of objects that repeat together as a loop. After sorting, each
    ''' surviving inner list is a run of consecutive indices such as {3, 4, 5}.
    ''' </summary>
    Public eventLoopList As New List(Of List(Of Integer))

    ''' <summary>
    ''' Parallel lists with one entry per drawn object. getContaintsViewObject reads the index and
    ''' type lists at the same position.
    ''' </summary>
    Dim viewObjectRectList As New List(Of Rectangle)
    Dim viewObjectIndexList As New List(Of Integer)
    Dim viewObjectStartList As New List(Of Integer)
    Dim viewObjectEndList As New List(Of Integer)
    Dim viewObjectTypeList As New List(Of Integer)
    ''' <summary>
    ''' -1 means no single object is selected. In that case runKeyMove moves the range selection
    ''' instead.
    ''' </summary>
    Public selectObjectId As Integer

    ''' <summary>
    ''' Set whenever the list changes. sortEventObjectList does nothing unless it is True, and
    ''' clears it when done.
    ''' </summary>
    Public fSort As Boolean

    Dim mouseDownPoint As PointF
    Dim mouseMovePoint As PointF

    Dim grabObjectIdList As New List(Of Integer)
    Dim grabTime As Integer
    Public fDragging As Boolean

    ''' <summary>
    ''' Time positions of a range selection, or -1 when there is none. They may be in either order;
    ''' callers take Min and Max.
    ''' </summary>
    Public rangeStart As Integer
    Public rangeEnd As Integer
    ''' <summary>
    ''' Indices into eventObjectList for the objects inside the range selection.
    ''' </summary>
    Public rangeObjectList As New List(Of Integer)

    Dim grabMoveNum As Double
    Dim fromOutside As Boolean
    Dim outsideStartIndex As Integer
    Dim grabObjectsLength As Integer

    Dim ctrlMode As Integer
    ''' <summary>
    ''' Visible span of the graph. getCircleStartTime advances by a quarter of it per scroll step.
    ''' </summary>
    Dim circleTime As Integer

    Dim ms_width As Double
    Public parrentGraphScrollBarValue As Integer
    Public parrentGraphScrollBarMaxinum As Integer

    Public num_punc As Integer
    Dim simulateMagnification As Double

    Public fUpdate As Boolean

    ''' <summary>
    ''' Flattened list built by createPrimaryObjectList: each real object followed by the copies its
    ''' loops generate.
    ''' </summary>
    Public primaryObjectList As New List(Of EventObject)
    ''' <summary>
    ''' Last total from isOverPatternNum that fitted within 512. A total over the cap leaves it
    ''' unchanged.
    ''' </summary>
    Public objectTotalNum As Integer

    Public Sub New(setBase As EventControl, setTitle As String, _setId As Integer)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加してください。
        eventObjectList.Clear()

        ' base must be assigned before updateContentsDrawFlag, which reads
        ' base.eventTimeLineCanvasBase, and before setMain, which reads base.main.
        base = setBase
        myTitle = setTitle
        isCheck = False
        fUseCalender = False
        fUseTimeControl = False
        fUpdate = True

        setId(_setId)
        eventTimeLineGraphObject.eventCtrl = base
        eventTimeLineGraphObject.eventTimeLine = Me
        grabObjectIdList.Clear()
        closeContextMenu = False
        selectObjectId = -1
        rangeStart = -1
        rangeEnd = -1
        targetArea = 0
        ' Decides whether the graph draws its contents, based on whether this row is on screen
        ' yet.
        updateContentsDrawFlag()
        selectCheckBox.Checked = isCheck
        useCalenderCheckBox.Checked = fUseCalender
        nameTextBox.Text = myTitle

        eventTimeLineGraphObject.setMain(base.main)
        ' Pushes the stored month, day and time values (all zero here) into the combos. A change
        ' of month index runs the month handler, which fills the day list before the day index is
        ' set.
        updateCalender()
        switchCalenderControlState()
        ' Called only for its side effect of setting objectTotalNum; for an empty row it is 0.
        isOverPatternNum(0)
        changeWeekButtonState(True)

        ' When base.time_punc is 30, the calendar, time-control and weekday controls are disabled
        ' for this row.
        If setBase.time_punc = 30 Then
            useCalenderCheckBox.Enabled = False
            useTimeControlCheckBox.Enabled = False
            changeWeekButtonState(False)
        End If


    End Sub

    ''' <summary>
    ''' Copies another row's settings into this one and appends that row's objects and loops after
    ''' whatever this row already holds. The loop indices are copied into new lists, so editing
    ''' either row's loops does not touch the other.
    ''' </summary>
    Public Sub copy(obj As EventTimeLine)
        With obj

            Me.useCalenderCheckBox.Checked = .useCalenderCheckBox.Checked

            ' Setting a month index runs the month handler, which rebuilds the day items and
            ' selects day 0. The day index is therefore set after the month, and the fields are
            ' assigned again afterwards from the source.
            Me.startMonthComboBox.SelectedIndex = .startMonthComboBox.SelectedIndex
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
                week(i) = .week(i)
            Next

            ' The field is assigned directly here. Setting the check box also runs its handler,
            ' which sets the same field and refreshes the enabled states.
            fUseTimeControl = .fUseTimeControl
            Me.useTimeControlCheckBox.Checked = .useTimeControlCheckBox.Checked

            Me.StartTimeHourComboBox.SelectedIndex = .StartTimeHourComboBox.SelectedIndex
            Me.StartTimeMinComboBox.SelectedIndex = .StartTimeMinComboBox.SelectedIndex
            Me.PlayTimeHourComboBox.SelectedIndex = .PlayTimeHourComboBox.SelectedIndex
            Me.PlayTimeMinComboBox.SelectedIndex = .PlayTimeMinComboBox.SelectedIndex

            Me.startTimeHour = .startTimeHour
            Me.startTimeMin = .startTimeMin
            Me.endTimeHour = .endTimeHour
            Me.endTimeMin = .endTimeMin

            Me.AreaSelectCheckBox_1.Checked = .AreaSelectCheckBox_1.Checked
            Me.AreaSelectCheckBox_2.Checked = .AreaSelectCheckBox_2.Checked
            Me.AreaSelectCheckBox_3.Checked = .AreaSelectCheckBox_3.Checked
            Me.AreaSelectCheckBox_4.Checked = .AreaSelectCheckBox_4.Checked
            targetArea = .targetArea

            For a As Integer = 0 To .eventObjectList.Count - 1
                ' Each source object is passed to the EventObject constructor, and the result is
                ' appended in source order.
                Me.eventObjectList.Add(New EventObject(.eventObjectList(a)))
            Next

            For a As Integer = 0 To .eventLoopList.Count - 1
                Me.eventLoopList.Add(New List(Of Integer))
                For b As Integer = 0 To .eventLoopList(a).Count - 1
                    Me.eventLoopList(Me.eventLoopList.Count - 1).Add(.eventLoopList(a)(b))
                Next
            Next
        End With
    End Sub

    Public Sub setId(setId As Integer)
        myId = setId
    End Sub

    Private Sub EventTimeLine_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub

    Private Sub EventTimeLine_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the stored graph bounds current whenever the row changes size.
        updateAreaRectangle()
    End Sub

    ''' <summary>
    ''' Keeps the graph's bounds in this row and the previous ones.
    ''' </summary>
    Public Sub updateAreaRectangle()
        beforGraphAreaRect = graphAreaRect
        graphAreaRect = eventTimeLineGraphObject.Bounds
    End Sub

    Public Sub setTitle(setTitle As String)
        myTitle = setTitle
        nameTextBox.Text = myTitle
    End Sub

    Public Sub refreshView()
        ' Graph refreshes can be requested from other threads. This call moves the work onto the
        ' control's thread before touching the graph object.
        If InvokeRequired Then
            Invoke(New refreshViewDelegate(AddressOf refreshView))
            Exit Sub
        End If
        eventTimeLineGraphObject.refreshView()
    End Sub

    ''' <summary>
    ''' Treats each span as a rectangle 1 high with x = start and width = end - start, so
    ''' IntersectsWith becomes an interval overlap test. Touching spans do not overlap: 10-20
    ''' against an object at 20-30 gives False, against 15-25 gives True. Indices in neglectIndexs
    ''' are skipped, which lets a moved object ignore itself.
    ''' </summary>
    Public Function checkEventObjectTimeIntersects(startTime As Integer, endTime As Integer, neglectIndexs() As Integer) As Boolean
        Dim checkRect As New Rectangle(startTime, 0, endTime - startTime, 1)
        Dim objectRect As Rectangle
        Dim isNeglect As Boolean
        isNeglect = False
        For a As Integer = eventObjectList.Count - 1 To 0 Step -1

            isNeglect = False
            For b As Integer = 0 To Linq.Enumerable.Count(neglectIndexs) - 1
                If neglectIndexs(b) = a Then
                    isNeglect = True
                    Exit For
                End If
            Next
            If isNeglect Then Continue For
            objectRect = New Rectangle(eventObjectList(a).StartTime, 0, eventObjectList(a).EndTime - eventObjectList(a).StartTime, 1)

            If checkRect.IntersectsWith(objectRect) Then Return True
            ' Also reports a zero-length object lying exactly at either end of the checked span,
            ' for example an object at 10-10 or 20-20 against 10-20, which IntersectsWith misses.
            If checkRect.Contains(objectRect) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Order of steps: capture loop members and the selected object as references, quickSort the
    ''' list, rebuild the loops by looking those references up again, fill index gaps, drop loops
    ''' that are still not consecutive, then restore the selection. Nothing happens unless fSort is
    ''' True.
    ''' </summary>
    Public Sub sortEventObjectList()
        If fSort = False Then Exit Sub
        Dim tempSelectIndexList() As Integer
        Dim tempSelectTimeList() As Integer
        Dim tempSelectObject As Object = Nothing
        Dim newIndex As Integer

        'loop別にデータを格納
        Dim loopedEventObjectList As New List(Of List(Of Object))
        ' References survive the reordering while indices do not, so loop membership is saved as
        ' objects first.
        For e As Integer = 0 To eventLoopList.Count - 1
            loopedEventObjectList.Add(New List(Of Object))
            For i As Integer = 0 To eventLoopList(e).Count - 1
                loopedEventObjectList(loopedEventObjectList.Count - 1).Add(eventObjectList(eventLoopList(e)(i)))
            Next
        Next

        ' The selection is held by reference across the sort. An out-of-range index clears the
        ' range selection instead.
        If eventTimeLineGraphObject.selectObjectId > -1 Then
            If eventTimeLineGraphObject.selectObjectId < eventObjectList.Count Then
                tempSelectObject = eventObjectList(eventTimeLineGraphObject.selectObjectId)
            Else
                clearRangeSelectInfo()
            End If
        End If

        quickSort(0, eventObjectList.Count - 1)
        ' The loops are rebuilt from the captured references. This discards the index rewrites
        ' that Swap made during quickSort.
        eventLoopList.Clear()

        For e As Integer = 0 To loopedEventObjectList.Count - 1
            eventLoopList.Add(New List(Of Integer))
            For i As Integer = 0 To loopedEventObjectList(e).Count - 1
                newIndex = eventObjectList.IndexOf(loopedEventObjectList(e)(i))
                ' Objects no longer in the list (IndexOf returns -1) are left out of their loop.
                If newIndex <> -1 Then
                    'ソートされた連番のループ情報を生成
                    eventLoopList(e).Add(newIndex)
                End If
            Next
            Dim diffNum As Integer = 0
            Dim nearIndex As Integer = 0
            'ループ情報内で欠損しているオブジェクトを補充
            For i As Integer = eventLoopList(e).Count - 2 To 0 Step -1
                If eventLoopList(e)(i) + 1 <> eventLoopList(e)(i + 1) Then
                    nearIndex = eventLoopList(e)(i + 1)
                    diffNum = 0
                    Do
                        eventLoopList(e).Insert(i + 1 + diffNum, eventLoopList(e)(i) + (1 + diffNum))
                        diffNum += 1
                    Loop While eventLoopList(e)(i + 1) + diffNum < nearIndex
                End If
            Next
        Next


        ' A loop whose indices are still not a strictly increasing consecutive run is removed
        ' whole. The walk goes backward so that RemoveAt does not shift loops not yet checked.
        For e As Integer = eventLoopList.Count - 1 To 0 Step -1
            For i As Integer = 0 To eventLoopList(e).Count - 1
                If i = 0 Then
                    newIndex = eventLoopList(e)(i)
                Else
                    If eventLoopList(e)(i) <> newIndex + 1 Then
                        eventLoopList.RemoveAt(e)
                        Exit For
                    Else
                        newIndex += 1
                    End If
                End If
            Next
        Next

        If tempSelectObject IsNot Nothing Then
            ' Puts the selection back on the same object at its new position.
            eventTimeLineGraphObject.selectObjectId = eventObjectList.IndexOf(tempSelectObject)
        End If
        fSort = False

    End Sub

    ''' <summary>
    ''' Partition sort on StartTime that uses the first element as the pivot. fp marks the end of
    ''' the part smaller than the pivot, and equal start times stay on the right. Trace for [5, 3,
    ''' 8, 1]: pivot 5; 3 stays at position 1; 1 swaps into position 2, giving [5, 3, 1, 8]; the
    ''' pivot then swaps with position 2, giving [1, 3, 5, 8] with fp = 2. The sort then recurses on
    ''' (0, 1) and (3, 3).
    ''' </summary>
    Private Sub quickSort(start As Integer, fine As Integer)
        If fine <= start Then Return
        Dim ms As Integer = eventObjectList(start).StartTime
        Dim fp As Integer = start

        For i As Integer = start + 1 To fine
            If eventObjectList(i).StartTime < ms Then
                fp += 1
                Swap(fp, i)
            End If
        Next
        '基準点をスワップ。これで小さい数字は左側に大きい数字は右側にすべて入った。
        Swap(start, fp)
        '以下再帰的に大小に分けて同じことをする
        'この条件でS側がstart以下のものだけ。
        quickSort(start, fp - 1)
        'この条件でL側がfine以上（または-1以下）のものだけ。
        quickSort(fp + 1, fine)
    End Sub


    ''' <summary>
    ''' Exchanges two list entries, then rewrites every stored index that named either position so
    ''' it still names the same object. This covers the loops and the graph object's range and grab
    ''' lists. If f equals e, nothing changes.
    ''' </summary>
    Private Sub Swap(f As Integer, e As Integer)
        Dim tempObject As Object = eventObjectList(f)
        eventObjectList(f) = eventObjectList(e)
        eventObjectList(e) = tempObject
        '' オブジェクトのIndexを更新（交換）
        For a As Integer = 0 To eventLoopList.Count - 1
            For b As Integer = 0 To eventLoopList(a).Count - 1
                ' ElseIf ensures an entry already changed from f to e is not turned back within
                ' the same check.
                If eventLoopList(a)(b) = f Then
                    eventLoopList(a)(b) = e
                ElseIf eventLoopList(a)(b) = e Then
                    eventLoopList(a)(b) = f
                End If
            Next
        Next
        If eventTimeLineGraphObject IsNot Nothing Then
            With eventTimeLineGraphObject
                Dim tempIndex As Integer
                Dim tempIndex1 As Integer
                Dim tempIndex2 As Integer
                ' IndexOf finds only the first occurrence, so each range or grab list is assumed
                ' to hold an index at most once.
                If .rangeObjectList.Count > 0 Then
                    tempIndex1 = .rangeObjectList.IndexOf(f)
                    tempIndex2 = .rangeObjectList.IndexOf(e)
                    If tempIndex1 >= 0 And tempIndex2 >= 0 Then
                        .rangeObjectList(tempIndex1) = e
                        .rangeObjectList(tempIndex2) = f
                    ElseIf tempIndex1 >= 0 Then
                        .rangeObjectList(tempIndex1) = e
                    ElseIf tempIndex2 >= 0 Then
                        .rangeObjectList(tempIndex2) = f
                    End If
                End If
                If .grabObjectIdList.Count > 0 Then
                    tempIndex1 = .grabObjectIdList.IndexOf(f)
                    tempIndex2 = .grabObjectIdList.IndexOf(e)
                    If tempIndex1 >= 0 And tempIndex2 >= 0 Then
                        .grabObjectIdList(tempIndex1) = e
                        .grabObjectIdList(tempIndex2) = f
                    ElseIf tempIndex1 >= 0 Then
                        .grabObjectIdList(tempIndex1) = e
                    ElseIf tempIndex2 >= 0 Then
                        .grabObjectIdList(tempIndex2) = f
                    End If
                End If
            End With
        End If
    End Sub


    Private Sub babbleSort()
        For i As Integer = 0 To eventObjectList.Count - 1

            For j As Integer = eventObjectList.Count - 1 To i Step -1

                If eventObjectList(j).StartTime < eventObjectList(i).StartTime Then
                    Dim tempObject As Object
                    tempObject = eventObjectList(j)

                    eventObjectList(j) = eventObjectList(i)
                    eventObjectList(i) = tempObject

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the first index whose start and end both match exactly, or -1.
    ''' </summary>
    Public Function getColorObjectIndex(startTime As Integer, endTime As Integer) As Integer
        For i As Integer = 0 To eventObjectList.Count - 1
            If eventObjectList(i).StartTime = startTime AndAlso
                eventObjectList(i).EndTime = endTime Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Sub updateViewObjectRectList()

    End Sub

    ''' <summary>
    ''' Turns an offset within the visible window into an absolute time by adding
    ''' getCircleStartTime. It returns the first drawn object of type 0 whose [StartTime, EndTime)
    ''' contains that time, or Nothing. For example, scroll value 2 and circleTime 400 give a start
    ''' of 200, so index 30 checks time 230.
    ''' </summary>
    Public Function getContaintsViewObject(index As Integer)
        Dim viewObjectIndex As Integer
        Dim startTime As Integer
        Dim endTime As Integer
        startTime = getCircleStartTime()
        endTime = getCircleStartTime() + circleTime
        viewObjectIndex = getCircleStartTime() + index
        For i As Integer = 0 To viewObjectIndexList.Count - 1
            With eventObjectList(viewObjectIndexList(i))
                If viewObjectTypeList(i) = 0 Then
                    If viewObjectIndex >= .StartTime And viewObjectIndex < .EndTime Then
                        Return eventObjectList(viewObjectIndexList(i))
                    End If
                End If
            End With
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Relies on the sorted order: the scan stops at the first object starting at or after index.
    ''' It returns the object with the nearest earlier start, or -1 if none is closer than
    ''' timeline_len. Starts of 0, 50 and 120 with index 100 return 1.
    ''' </summary>
    Private Function getFasterNearObjectIndex(index As Integer) As Integer
        Dim nearTime As Integer
        Dim fasterNearIndex As Integer
        nearTime = base.timeline_len
        fasterNearIndex = -1
        For i As Integer = 0 To eventObjectList.Count - 1
            If eventObjectList(i).StartTime >= index Then
                Exit For
            Else
                If index - eventObjectList(i).StartTime < nearTime Then
                    nearTime = index - eventObjectList(i).StartTime
                    fasterNearIndex = i
                End If
            End If
        Next
        Return fasterNearIndex
    End Function

    ''' <summary>
    ''' Contains with a 1-wide probe means StartTime &lt;= t &lt; StartTime + Duration. An object
    ''' starting at 10 with Duration 5 covers 10 to 14. Returns the first such object, or Nothing.
    ''' </summary>
    Public Function indexAtColorObject(timelineIndex As Integer)
        For i As Integer = 0 To eventObjectList.Count - 1
            Dim colorRect As New Rectangle(eventObjectList(i).StartTime, 0, eventObjectList(i).Duration, 1)
            Dim objectRect As New Rectangle(timelineIndex, 0, 1, 1)
            If colorRect.Contains(objectRect) Then
                Return eventObjectList(i)
            End If
        Next
        Return Nothing
    End Function


    Public Sub clearRangeSelectInfo()
        rangeStart = -1
        rangeEnd = -1
        rangeObjectList.Clear()
    End Sub


    ''' <summary>
    ''' Clears both this row's selection and the graph object's own copy of it.
    ''' </summary>
    Public Sub clearSelectInfo()
        selectObjectId = -1
        clearRangeSelectInfo()
        eventTimeLineGraphObject.clearSelectInfo()
    End Sub

    ''' <summary>
    ''' Scans from id toward the end of the list for a non-negative moveNum, or toward the start for
    ''' a negative one. Because the list is sorted, the first overlap found is the nearest neighbour
    ''' in the direction of movement. Widths come from Duration.
    ''' </summary>
    Public Function getIntersectObject(id As Integer, moveNum As Double)
        Dim checkRect As Rectangle
        checkRect = New Rectangle(eventObjectList(id).StartTime, 0, eventObjectList(id).Duration, 1)

        Dim specifiedRect As Rectangle
        Dim add As Integer
        Dim far As Integer
        add = 1
        far = eventObjectList.Count - 1
        If moveNum < 0 Then
            add = -1
            far = 0
        End If

        For a As Integer = id To far Step add
            If a <> id Then

                specifiedRect = New Rectangle(eventObjectList(a).StartTime, 0, eventObjectList(a).Duration, 1)

                If checkRect.IntersectsWith(specifiedRect) Then Return eventObjectList(a)
                If checkRect.Contains(specifiedRect) Then Return eventObjectList(a)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' In the sorted list this is the end time of the latest-starting object. The list must not be
    ''' empty.
    ''' </summary>
    Public Function getLastObjectTime() As Integer
        Return eventObjectList(eventObjectList.Count - 1).EndTime
    End Function

    ''' <summary>
    ''' Returns 2 when the expanded total would exceed 512, 1 when the new span overlaps an existing
    ''' object, 6 when it ends past timeline_len, and 0 when the object was added. The first three
    ''' checks return before anything changes.
    ''' </summary>
    Public Function addEventObject(obj As Object, Optional flag As Boolean = True) As Integer
        Dim returnNum As Integer
        Dim result As Integer
        Dim addIndex As Integer

        returnNum = -1
        result = 0

        Dim beforLoopList As New List(Of List(Of Integer))
        Dim addLoopList As New List(Of Integer)

        '' 追加された後のオブジェクト数が512以内に収まるか確認
        If isOverPatternNum(1) = False Then
            ' isOverPatternNum(1) counts the current expanded total plus the one object being
            ' added.
            Return 2
        End If

        '' 時間重複チェック
        If checkEventObjectTimeIntersects(obj.StartTime, obj.EndTime, -1) Then Return 1

        '' 時間オーバーチェック
        If obj.EndTime > base.timeline_len Then Return 6


        ' ループ状態のバックアップ
        For i As Integer = 0 To eventLoopList.Count - 1
            ' 追加
            beforLoopList.Add(New List(Of Integer))
            For j As Integer = 0 To eventLoopList(i).Count - 1
                ' 追加
                beforLoopList(i).Add(eventLoopList(i)(j))
            Next
        Next
        ' オブジェクトを追加
        eventObjectList.Add(obj)
        fSort = True
        ' オブジェクトのソート処理
        sortEventObjectList()
        updateEventObjectColor()

        ' アンドゥバッファ設定
        If flag AndAlso eventTimeLineGraphObject.eventSetting.fRunUnRedo = False Then
            Dim newUnRedoObject As New UnRedoObject
            newUnRedoObject.controlType = 1
            newUnRedoObject.objectBuffer.Add(obj)
            newUnRedoObject.parameterBuffer.Add(eventObjectList.IndexOf(obj))
            newUnRedoObject.parameterBuffer.Add(beforLoopList.Count)
            For i As Integer = 0 To beforLoopList.Count - 1
                newUnRedoObject.parameterBuffer.Add(beforLoopList(i).Count)
                newUnRedoObject.parameterBuffer.AddRange(beforLoopList(i))
            Next
            eventTimeLineGraphObject.eventSetting.addUndoObject(newUnRedoObject)
        End If

        ' A new object can shorten the gap after a loop and so change how many repeats are
        ' counted. The total is therefore checked again after the add, and an undo is run when it
        ' exceeds 512.
        If isOverPatternNum(0) = False Then
            If eventTimeLineGraphObject.eventSetting IsNot Nothing Then
                eventTimeLineGraphObject.eventSetting.runUndo(False)
            End If
            result = 2
        End If

        ' Does work only if something since the first sort has set fSort again.
        sortEventObjectList()
        updateEventObjectColor()
        refreshView()
        Return result
    End Function

    ''' <summary>
    ''' Undo layout for controlType 2: [index, loop count, then each loop's count and indices], with
    ''' the removed object in objectBuffer. The list is not re-sorted here; fSort is only flagged.
    ''' The fUpdate parameter shadows the field of the same name.
    ''' </summary>
    Public Sub removeEventObject(index As Integer, fAddUndo As Boolean, Optional fUpdate As Boolean = True)

        Dim removeAbleObject As EventObject
        removeAbleObject = eventObjectList(index)
        If fAddUndo AndAlso eventTimeLineGraphObject.eventSetting.fRunUnRedo = False Then
            Dim undoObject As New UnRedoObject
            undoObject.controlType = 2
            undoObject.parameterBuffer.Add(eventObjectList.IndexOf(removeAbleObject))
            undoObject.objectBuffer.Add(removeAbleObject)

            undoObject.parameterBuffer.Add(eventLoopList.Count)
            For k As Integer = 0 To eventLoopList.Count - 1
                undoObject.parameterBuffer.Add(eventLoopList(k).Count)
                undoObject.parameterBuffer.AddRange(eventLoopList(k))
            Next
            eventTimeLineGraphObject.eventSetting.addUndoObject(undoObject)
        End If
        eventObjectList.RemoveAt(index)

        ' Removes the deleted index from each loop that holds it, and drops a loop left empty. The
        ' loops are walked backward so RemoveAt is safe.
        For k As Integer = eventLoopList.Count - 1 To 0 Step -1
            For j As Integer = 0 To eventLoopList(k).Count - 1

                If eventLoopList(k).IndexOf(index) > -1 Then
                    eventLoopList(k).RemoveAt(eventLoopList(k).IndexOf(index))
                    If eventLoopList(k).Count = 0 Then
                        eventLoopList.RemoveAt(k)
                    End If
                    Exit For
                End If
            Next
        Next

        ' Indices above the removed one shift down by 1 so they still name the same objects.
        ' Removing 3 turns {2, 3, 4} into {2, 3} and {6} into {5}.
        For k As Integer = eventLoopList.Count - 1 To 0 Step -1
            For j As Integer = 0 To eventLoopList(k).Count - 1

                If eventLoopList(k)(j) > index Then
                    eventLoopList(k)(j) -= 1
                End If
            Next
        Next
        fSort = True


        If fUpdate Then
            refreshView()
        End If
        Return
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles graphAreaPanelContextMenuStrip.Closed
        closeContextMenu = True
    End Sub


    ''' <summary>
    ''' Enables each item only when it has something to act on. The paste buffer lives on base, so
    ''' it is shared by all rows.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles graphAreaPanelContextMenuStrip.Opening
        Me.graphAreaPanelContextMenuStrip_SelectCopy.Enabled = False
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Enabled = False
        Me.graphAreaPanelContextMenuStrip_Paste.Enabled = False
        If selectObjectId >= 0 Then Me.graphAreaPanelContextMenuStrip_SelectCopy.Enabled = True
        If rangeObjectList.Count > 0 Then Me.graphAreaPanelContextMenuStrip_RangeCopy.Enabled = True
        If base.copyEventObjectList.Count > 0 Then Me.graphAreaPanelContextMenuStrip_Paste.Enabled = True

    End Sub

    ''' <summary>
    ''' Fills base's shared buffer with the range's objects and sets copyDuration to the range
    ''' width. A range from 40 to 10 gives 30.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_RangeCopy_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_RangeCopy.Click
        Dim min, max As Integer
        min = Math.Min(rangeStart, rangeEnd)
        max = Math.Max(rangeStart, rangeEnd)
        base.copyEventObjectList.Clear()
        For a As Integer = 0 To rangeObjectList.Count - 1
            base.copyEventObjectList.Add(eventObjectList(rangeObjectList(a)))
        Next
        base.copyDuration = Math.Max(rangeStart, rangeEnd) - Math.Min(rangeStart, rangeEnd)

    End Sub

    ''' <summary>
    ''' The menu enables this item only when selectObjectId is 0 or more.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_SelectCopy_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_SelectCopy.Click
        base.copyEventObjectList.Clear()
        base.copyEventObjectList.Add(eventObjectList(selectObjectId))
    End Sub

    ''' <summary>
    ''' Shifts the row by the canvas's AutoScrollPosition.Y, which is 0 or negative, and tests it
    ''' against the canvas area so rows off screen skip drawing. A row at Y 500 and 60 high,
    ''' scrolled by 480, lands at 20 and is visible in a 300-high canvas.
    ''' </summary>
    Public Function updateContentsDrawFlag() As Boolean
        Dim parentRect As New Rectangle(0, 0, base.eventTimeLineCanvasBase.Width, base.eventTimeLineCanvasBase.Height)
        Dim thisRect As New Rectangle(Me.Location.X, Me.Location.Y + base.eventTimeLineCanvasBase.AutoScrollPosition.Y, Me.Width, Me.Height)
        fContentsRender = parentRect.IntersectsWith(thisRect)
        eventTimeLineGraphObject.setContentsDrawFlag(fContentsRender)
        Return fContentsRender
    End Function


    Private Sub selectCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles selectCheckBox.CheckedChanged
        isCheck = Me.selectCheckBox.Checked
    End Sub

    Private Sub WeekCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles WeekCheckBox_4.CheckedChanged, WeekCheckBox_3.CheckedChanged, WeekCheckBox_2.CheckedChanged, WeekCheckBox_1.CheckedChanged, WeekCheckBox_6.CheckedChanged, WeekCheckBox_0.CheckedChanged, WeekCheckBox_5.CheckedChanged
        Dim index As Integer
        Dim chk As CheckBox = sender
        ' Relies on each box's name ending in its weekday digit, 0 to 6.
        index = CType(chk.Name.Substring(chk.Name.Length - 1, 1), Integer)
        week(index) = chk.Checked
    End Sub

    ''' <summary>
    ''' Keeps only characters that are 1 byte in Shift_JIS after narrow conversion, so full-width
    ''' letters become half-width and other wide characters are dropped. The cursor moves back by
    ''' the number of characters dropped at or before it. With "aＢ漢c" and the cursor at 3, the
    ''' result is "aBc" with the cursor at 2.
    ''' </summary>
    Private Sub nameTextBox_TextChanged(sender As Object, e As EventArgs) Handles nameTextBox.TextChanged

        'SJISだと半角1byte 全角2byte とか勝手に決まっているので、そこから割り出す感じ
        Dim sjisEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        Dim retStr As String = String.Empty 'リターンする文字列
        Dim TargetString As String = Me.nameTextBox.Text '対象となる文字列
        Dim position As Integer = Me.nameTextBox.SelectionStart '今のカーソル位置
        Dim cnt As Integer = 0 '対象文字列から除去される文字数
        Dim addstr As String 'for文の中でこれ書くとアホみたいにnew しまくるので外評価

        ' Modified is False after Text is set from code, including the assignment below, so only
        ' typed input is filtered and the handler does not loop on itself.
        If Not nameTextBox.Modified Then Exit Sub

        '文字ずつ処理
        For i As Integer = 1 To TargetString.Length
            '文字列を1文字1文字に分解
            addstr = Microsoft.VisualBasic.Mid(TargetString, i, 1)
            '全角2byte半角1文字を処理
            addstr = Microsoft.VisualBasic.StrConv(addstr, VbStrConv.Narrow)
            '半角文字だけ結合
            If sjisEnc.GetByteCount(addstr) = 1 Then
                retStr += addstr
            ElseIf i <= position Then
                cnt = cnt + 1 '取り除かれた文字
            End If
        Next

        '値を格納
        Me.nameTextBox.Text = retStr
        '除去分カーソルを戻す
        Me.nameTextBox.SelectionStart = position - cnt

        myTitle = nameTextBox.Text
    End Sub

    Private Sub nameTextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles nameTextBox.KeyUp
        myTitle = nameTextBox.Text

    End Sub

    ''' <summary>
    ''' Convenience overload that ignores a single index; -1 ignores none.
    ''' </summary>
    Public Function checkEventObjectTimeIntersects(startTime As Integer, endTime As Integer, neglectIndex As Integer) As Boolean
        Return checkEventObjectTimeIntersects(startTime, endTime, New Integer() {neglectIndex})
    End Function

    ''' <summary>
    ''' Date combos follow fUseCalender, and time combos and labels follow fUseTimeControl. Each
    ''' area box is then checked from bit a of targetArea, so box 1 is bit 0. Controls.Find searches
    ''' nested containers by name.
    ''' </summary>
    Public Sub switchCalenderControlState()
        startMonthComboBox.Enabled = fUseCalender
        startDayComboBox.Enabled = fUseCalender
        endMonthComboBox.Enabled = fUseCalender
        endDayComboBox.Enabled = fUseCalender
        StartTimeHourComboBox.Enabled = fUseTimeControl
        StartTimeMinComboBox.Enabled = fUseTimeControl
        PlayTimeHourComboBox.Enabled = fUseTimeControl
        PlayTimeMinComboBox.Enabled = fUseTimeControl

        StartTimeLabel.ForeColor = If(fUseTimeControl, Color.Black, Color.Gray)
        EndTimeLabel.ForeColor = If(fUseTimeControl, Color.Black, Color.Gray)

        Dim controls() As System.Windows.Forms.Control
        For a As Integer = 0 To 3
            controls = Me.Controls.Find("AreaSelectCheckBox_" & CStr(a + 1), True)
            If controls.Length > 0 Then
                CType(controls(0), CheckBox).Checked = If((targetArea And (1 << a)) = 0, False, True)
            End If
        Next
    End Sub

    Private Sub useTimeControlCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles useTimeControlCheckBox.CheckedChanged
        fUseTimeControl = Me.useTimeControlCheckBox.Checked
        switchCalenderControlState()
    End Sub

    Private Sub StartTimeHourComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StartTimeHourComboBox.SelectedIndexChanged
        startTimeHour = Me.StartTimeHourComboBox.SelectedIndex
    End Sub

    Private Sub StartTimeMinComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StartTimeMinComboBox.SelectedIndexChanged
        startTimeMin = Me.StartTimeMinComboBox.SelectedIndex
    End Sub

    Private Sub EndTimeHourComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PlayTimeHourComboBox.SelectedIndexChanged
        endTimeHour = Me.PlayTimeHourComboBox.SelectedIndex
    End Sub

    Private Sub EndTimeMinComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PlayTimeMinComboBox.SelectedIndexChanged
        endTimeMin = Me.PlayTimeMinComboBox.SelectedIndex
    End Sub

    Private Sub useCalenderCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles useCalenderCheckBox.CheckedChanged
        fUseCalender = useCalenderCheckBox.Checked
        switchCalenderControlState()
        If fUseCalender = False Then
            changeWeekButtonState(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the day list for the chosen month from dayTable and selects the first day, so
    ''' changing the month always resets startDay to 0.
    ''' </summary>
    Private Sub startMonthComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles startMonthComboBox.SelectedIndexChanged
        startMonth = startMonthComboBox.SelectedIndex

        Me.startDayComboBox.Items.Clear()
        For a As Integer = 0 To dayTable(startMonth) - 1
            Me.startDayComboBox.Items.Add(CStr(a + 1) & "日")
        Next
        Me.startDayComboBox.SelectedIndex = 0
    End Sub

    Private Sub startDayComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles startDayComboBox.SelectedIndexChanged
        startDay = startDayComboBox.SelectedIndex
    End Sub

    ''' <summary>
    ''' Same rebuild as the start month, applied to the end month and day.
    ''' </summary>
    Private Sub endMonthComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles endMonthComboBox.SelectedIndexChanged
        endMonth = endMonthComboBox.SelectedIndex

        Me.endDayComboBox.Items.Clear()
        For a As Integer = 0 To dayTable(endMonth) - 1
            Me.endDayComboBox.Items.Add(CStr(a + 1) & "日")
        Next
        Me.endDayComboBox.SelectedIndex = 0
    End Sub

    Private Sub endDayComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles endDayComboBox.SelectedIndexChanged
        endDay = endDayComboBox.SelectedIndex
    End Sub

    ''' <summary>
    ''' The day values are saved first because setting a month index runs its handler, which resets
    ''' the day to 0. For example, startDay 14 would become 0 without the saved copy being restored.
    ''' </summary>
    Public Sub updateCalender()
        Dim tempStartDay As Integer
        Dim tempEndDay As Integer

        tempStartDay = startDay
        tempEndDay = endDay

        Me.startMonthComboBox.SelectedIndex = startMonth
        Me.endMonthComboBox.SelectedIndex = endMonth
        Me.startDayComboBox.SelectedIndex = tempStartDay
        Me.endDayComboBox.SelectedIndex = tempEndDay

        Me.StartTimeHourComboBox.SelectedIndex = startTimeHour
        Me.StartTimeMinComboBox.SelectedIndex = startTimeMin
        Me.PlayTimeHourComboBox.SelectedIndex = endTimeHour
        Me.PlayTimeMinComboBox.SelectedIndex = endTimeMin

        Me.startMonthComboBox.Refresh()
        Me.startDayComboBox.Refresh()
        Me.endMonthComboBox.Refresh()
        Me.endDayComboBox.Refresh()

        Me.StartTimeHourComboBox.Refresh()
        Me.StartTimeMinComboBox.Refresh()
        Me.PlayTimeHourComboBox.Refresh()
        Me.PlayTimeMinComboBox.Refresh()

    End Sub

    ''' <summary>
    ''' Works only while base.main.fInputpropertyCtrl is False. With a range, it removes the objects
    ''' whose StartTime lies within [min, max] after a confirmation and records one combined undo
    ''' entry. Without a range, the selected object is removed with its own undo entry. The list is
    ''' flagged for sorting but not sorted here.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Delete_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_Delete.Click
        Dim max As Integer
        Dim fDeleteable As Boolean
        fDeleteable = False
        If base.main.fInputpropertyCtrl = False Then
            If rangeStart > -1 AndAlso rangeEnd > -1 Then

                Dim min As Integer
                min = Math.Min(rangeStart, rangeEnd)
                max = Math.Max(rangeStart, rangeEnd)

                ' Checks every time value from max down to min to see whether any object starts
                ' inside the range at all. The cost grows with range width times object count.
                For a As Integer = max To min Step -1

                    For b As Integer = eventObjectList.Count - 1 To 0 Step -1

                        If eventObjectList(b).StartTime = a Then
                            fDeleteable = True
                            Exit For
                        End If
                    Next
                Next

                If fDeleteable Then

                    If Common.showOkCancelDialog("", "[" & myTitle & "]の[" & Common.timeCodeIntegerToString(min, base.time_punc, "H:m:s:f", False) & "]から[" & Common.timeCodeIntegerToString(max, base.time_punc, "H:m:s:f", False) & "]に含まれるオブジェクトを削除します。" & vbCrLf & "よろしいですか？") = DialogResult.Cancel Then
                        Exit Sub
                    End If

                    Dim newUnRedoObject As New UnRedoObject
                    newUnRedoObject.controlType = 2
                    For a As Integer = max To min Step -1
                        For b As Integer = eventObjectList.Count - 1 To 0 Step -1

                            If eventObjectList(b).StartTime = a Then
                                ' Index and object pairs are recorded from the highest time down,
                                ' matching the removal order below. The loop snapshot follows the
                                ' indices in the same buffer.
                                newUnRedoObject.parameterBuffer.Add(b)
                                newUnRedoObject.objectBuffer.Add(eventObjectList(b))
                            End If
                        Next
                    Next

                    newUnRedoObject.parameterBuffer.Add(eventLoopList.Count)
                    For k As Integer = 0 To eventLoopList.Count - 1
                        newUnRedoObject.parameterBuffer.Add(eventLoopList(k).Count)
                        newUnRedoObject.parameterBuffer.AddRange(eventLoopList(k))
                    Next

                    For a As Integer = max To min Step -1

                        ' Indices are walked downward so a removal does not shift entries not yet
                        ' visited. Passing False keeps removeEventObject from adding entries of
                        ' its own beside the combined one.
                        For b As Integer = eventObjectList.Count - 1 To 0 Step -1

                            If eventObjectList(b).StartTime = a Then
                                removeEventObject(b, False)
                            End If
                        Next
                    Next

                    eventTimeLineGraphObject.eventSetting.addUndoObject(newUnRedoObject)
                End If
            Else
                If selectObjectId > -1 Then
                    removeEventObject(selectObjectId, True)
                End If
            End If
            fSort = True
            selectObjectId = -1
        End If

    End Sub

    ''' <summary>
    ''' Recolours every object from base.main using the object's Index converted to Integer.
    ''' </summary>
    Public Sub updateEventObjectColor()
        Dim firstColor As Color
        Dim thisObject As EventObject
        For a As Integer = 0 To eventObjectList.Count - 1
            thisObject = eventObjectList(a)
            firstColor = base.main.getProgramTimelineFirstColor(CType(thisObject.Index, Integer))
            thisObject.FillColor = firstColor
            thisObject = Nothing
        Next
    End Sub

    Private Sub upButton_Click(sender As Object, e As EventArgs) Handles upButton.Click
        ' At either end of the list the swap is skipped, but the numbering labels are still
        ' refreshed.
        If myId > 0 Then
            base.swapEventTimeLine(myId, myId - 1)
        End If
        base.updateEventNoLabel()
    End Sub

    Private Sub downButton_Click(sender As Object, e As EventArgs) Handles downButton.Click
        If myId < base.eventTimeLineList.Count - 1 Then
            base.swapEventTimeLine(myId, myId + 1)
        End If
        base.updateEventNoLabel()

    End Sub

    ''' <summary>
    ''' Shifts the selected object, or the range objects when nothing is selected, by num while
    ''' keeping Duration. An object pushed past an edge is moved back whole: with timeline_len 1000,
    ''' an object at 980-995 moved by +10 ends at 985-1000.
    ''' </summary>
    Public Sub runKeyMove(num As Integer)
        Dim moveIndex As New List(Of Integer)
        If selectObjectId = -1 Then
            moveIndex.AddRange(rangeObjectList)
        Else
            moveIndex.Add(selectObjectId)
        End If
        For a As Integer = 0 To moveIndex.Count - 1
            With eventObjectList(moveIndex(a))
                .StartTime += num
                .EndTime = .StartTime + .Duration
                If .StartTime < 0 Then
                    .StartTime = 0
                    .EndTime = .StartTime + .Duration
                ElseIf .EndTime > base.timeline_len Then
                    .EndTime = base.timeline_len
                    .StartTime = .EndTime - .Duration
                End If
            End With
        Next
        refreshView()
    End Sub


    ''' <summary>
    ''' circleTime / 4 is Double division, and the Integer return rounds half to even. Scroll value
    ''' 3 with circleTime 10 gives 7.5, returned as 8.
    ''' </summary>
    Public Function getCircleStartTime() As Integer
        Return parrentGraphScrollBarValue * (circleTime / 4)
    End Function

    Public Function getMs_width() As Double
        Return Me.ms_width
    End Function

    ''' <summary>
    ''' Each setter from here on stores its value and forwards it to the graph object, so the two
    ''' copies stay in step.
    ''' </summary>
    Public Sub setMs_width(setNum As Double)
        ms_width = setNum
        eventTimeLineGraphObject.setMs_width(setNum)
    End Sub

    Public Sub setNum_punc(setNum As Integer)
        num_punc = setNum
        eventTimeLineGraphObject.setNum_punc(setNum)
    End Sub

    ''' <summary>
    ''' An Integer argument is stored in a Double field.
    ''' </summary>
    Public Sub setSimulateMagnification(setNum As Integer)
        simulateMagnification = setNum
        eventTimeLineGraphObject.setSimulateMagnification(setNum)
    End Sub

    Public Sub setCtrlMode(setNum As Integer)
        ctrlMode = setNum
        eventTimeLineGraphObject.setCtrlMode(ctrlMode)
        ' The context menu works only in mode 2.
        If ctrlMode = 2 Then
            Me.graphAreaPanelContextMenuStrip.Enabled = True
        Else
            Me.graphAreaPanelContextMenuStrip.Enabled = False

        End If
    End Sub
    Public Function getCircleTime() As Integer
        Return Me.circleTime
    End Function

    Public Sub setCircleTime(value As Integer)
        Me.circleTime = value
        eventTimeLineGraphObject.setCircleTime(value)
    End Sub

    Public Sub setGraphScrollBarValue(setNum As Integer, max As Integer)
        parrentGraphScrollBarValue = setNum
        parrentGraphScrollBarMaxinum = max
        eventTimeLineGraphObject.setGraphScrollBarValue(setNum, max)
    End Sub


    Public Sub updateSimulateColor(counter As Integer, fCom As Boolean)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Copies each object into primaryObjectList. After the last member of a loop, it fills the gap
    ''' up to the next object's start (or the 23:59:59 time code) with repeated copies of the loop's
    ''' members, keeping the original spacing within each cycle. Loop {0-10, 15-20} with the next
    ''' object at 60 adds copies at 20-30, 35-40, 40-50 and 55-60.
    ''' </summary>
    Public Sub createPrimaryObjectList()

        clearPrimaryObjectList()
        For i As Integer = 0 To eventObjectList.Count - 1
            primaryObjectList.Add(eventObjectList(i))
            '各ループリストの中にeventObjectListのlastIndexが含まれていた場合
            For j As Integer = 0 To eventLoopList.Count - 1
                '* 各eventLoopListの0は最初、Count-1は最後
                If eventLoopList(j)(eventLoopList(j).Count - 1) = i Then

                    Dim loopAllPlayTime As Integer
                    Dim loopStartTime As Integer
                    Dim objectStartTime As Integer
                    Dim objectEndTime As Integer
                    Dim loopEndTime As Integer
                    Dim nextObjectStartTime As Integer
                    Dim interval As Integer
                    Dim currentPlayTime As Integer
                    loopAllPlayTime = eventObjectList(eventLoopList(j)(eventLoopList(j).Count - 1)).EndTime - eventObjectList(eventLoopList(j)(0)).StartTime

                    loopStartTime = eventObjectList(i).EndTime
                    If i < eventObjectList.Count - 1 Then
                        loopEndTime = eventObjectList(i + 1).StartTime
                    Else
                        ' The same end-of-day value that isOverPatternNum uses, so the count and
                        ' the built list agree.
                        loopEndTime = Common.timeCodeStringToInteger("23:59:59:" & CStr(base.time_punc - 1), base.time_punc)
                    End If

                    If loopStartTime < loopEndTime Then
                        Dim objectIndex As Integer
                        ' Loops are consecutive runs, so this is the index of the loop's first
                        ' member.
                        objectIndex = i - (eventLoopList(j).Count - 1)
                        If objectIndex <> -1 Then
                            Dim counter As Integer
                            Dim objectPlayTime As Integer
                            Dim loopLastObjectEndTime As Integer
                            Dim objectEnd As Boolean
                            Dim dataAddFlag As Boolean
                            Dim adjustPlayTime As Integer
                            Dim adjustStartTime As Integer
                            Dim updatePrimaryObject As EventObject
                            loopLastObjectEndTime = 0
                            currentPlayTime = 0
                            adjustStartTime = 0
                            objectEnd = True

                            counter = 0
                            Do While objectEnd
                                dataAddFlag = True
                                ' loopLastObjectEndTime is 0 at the start of every cycle, so the
                                ' first member of a cycle follows the previous copy with no gap.
                                If loopLastObjectEndTime <> 0 Then
                                    interval = eventObjectList(objectIndex + counter).StartTime - eventObjectList(objectIndex + counter - 1).EndTime
                                Else
                                    interval = 0
                                End If
                                If loopStartTime + currentPlayTime + interval >= loopEndTime Then

                                    '全体の時間がベースオブジェクトの時間を越えた場合
                                    Exit Do
                                End If

                                objectPlayTime = eventObjectList(objectIndex + counter).Duration
                                '各オブジェクトの再生時間がx分を超える場合
                                If loopStartTime + currentPlayTime + (objectPlayTime + interval) >= loopEndTime Then
                                    objectPlayTime = loopEndTime - (loopStartTime + currentPlayTime + interval)
                                    If objectPlayTime < 0 Then objectPlayTime = 0
                                    objectEnd = False
                                End If
                                If dataAddFlag Then
                                    updatePrimaryObject = New EventObject(eventObjectList(objectIndex + counter))

                                    updatePrimaryObject.StartTime = loopStartTime + currentPlayTime + interval
                                    updatePrimaryObject.EndTime = updatePrimaryObject.StartTime + updatePrimaryObject.Duration
                                    primaryObjectList.Add(updatePrimaryObject)
                                End If
                                loopLastObjectEndTime = eventObjectList(objectIndex + counter).EndTime
                                currentPlayTime += objectPlayTime + interval

                                If currentPlayTime >= loopEndTime Then Exit Do

                                counter += 1
                                ' Wraps back to the loop's first member and starts a new cycle.
                                If counter > eventLoopList(j).Count - 1 Then
                                    counter = 0
                                    loopLastObjectEndTime = 0
                                End If
                                adjustStartTime += 1
                            Loop
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    Public Sub clearPrimaryObjectList()
        primaryObjectList.Clear()
    End Sub


    ''' <summary>
    ''' Returns whether the expanded total fits within 512. The total is the object count plus
    ''' addNum minus the neglected count, plus the extra copies each loop produces in its gap. Loops
    ''' containing a neglected index are skipped.
    ''' </summary>
    Public Function isOverPatternNum(addNum As Integer, Optional _neglectList As List(Of Integer) = Nothing) As Boolean
        Dim count As Integer
        Dim num As Integer
        num = addNum
        Dim neglectList As New List(Of Integer)
        If _neglectList IsNot Nothing Then
            neglectList.AddRange(_neglectList.ToArray())
        End If
        num += eventObjectList.Count - neglectList.Count
        'loopの中で、baseにならない場合
        For j As Integer = 0 To eventLoopList.Count - 1
            Dim isIntercept As Boolean
            isIntercept = False
            For k As Integer = 0 To eventLoopList(j).Count - 1
                If neglectList.IndexOf(eventLoopList(j)(k)) <> -1 Then
                    isIntercept = True
                    Exit For
                End If
            Next
            If isIntercept Then Continue For
            Dim loopStartIndex As Integer
            Dim loopEndIndex As Integer
            Dim thisLoopObjectsTime As Integer
            Dim thisLoopTime As Integer
            Dim thisLoopCycleNum As Integer
            Dim thisLoopCycleRem As Integer
            Dim updateNum As Integer
            Dim baseNum As Integer
            loopStartIndex = eventLoopList(j)(0)
            count = 0
            ' The loop's gap ends at the first object after its last member that is not neglected.
            Do
                loopEndIndex = eventLoopList(j)(eventLoopList(j).Count - 1) + 1 + count
                If neglectList.IndexOf(loopEndIndex) = -1 Then
                    Exit Do
                End If
                count += 1
            Loop
            thisLoopObjectsTime = eventObjectList(eventLoopList(j)(eventLoopList(j).Count - 1)).EndTime - eventObjectList(loopStartIndex).StartTime
            ' Available time runs from the loop's first start to the next object's start, or to
            ' the 23:59:59 time code when no object follows.
            thisLoopTime = If(eventObjectList.Count <= loopEndIndex, Common.timeCodeStringToInteger("23:59:59:" & CStr(base.time_punc - 1), base.time_punc), eventObjectList(loopEndIndex).StartTime) - eventObjectList(loopStartIndex).StartTime
            thisLoopCycleNum = thisLoopTime \ thisLoopObjectsTime
            thisLoopCycleRem = thisLoopTime Mod thisLoopObjectsTime
            ' The first cycle is the real objects, so only cycles beyond it add copies. Loop
            ' {0-10, 15-20} with the next object at 60 has span 20 and 60 available: 3 cycles and
            ' remainder 0, so 4 copies are added, matching createPrimaryObjectList.
            If thisLoopCycleNum > 1 Then
                num += ((thisLoopCycleNum - 1) * eventLoopList(j).Count)
            End If
            ' A partial cycle counts members, gaps included, until the remainder is covered. With
            ' the next object at 70 there are 3 cycles and remainder 10; the first member's
            ' Duration of 10 covers it, adding 1 for 5 extra in all.
            If thisLoopCycleRem > 0 Then
                updateNum = 0
                For m As Integer = 0 To eventLoopList(j).Count - 1
                    If m <> 0 Then
                        updateNum += (eventObjectList(eventLoopList(j)(m)).StartTime - eventObjectList(eventLoopList(j)(m - 1)).EndTime)
                        If updateNum >= thisLoopCycleRem Then Exit For
                    End If
                    updateNum += eventObjectList(eventLoopList(j)(m)).Duration
                    num += 1
                    If updateNum >= thisLoopCycleRem Then Exit For
                Next
            End If
        Next
        If num <= 512 Then
            objectTotalNum = num
        End If
        Return num <= 512
    End Function

    Public Sub changeWeekButtonState(flag As Boolean)
        WeekCheckBox_0.Enabled = flag
        WeekCheckBox_1.Enabled = flag
        WeekCheckBox_2.Enabled = flag
        WeekCheckBox_3.Enabled = flag
        WeekCheckBox_4.Enabled = flag
        WeekCheckBox_5.Enabled = flag
        WeekCheckBox_6.Enabled = flag

    End Sub

    ''' <summary>
    ''' Weekday boxes are disabled when the start and end month and day are equal, and enabled
    ''' otherwise.
    ''' </summary>
    Public Sub checkMonthDaySettingAndChangeWeekButtonState()
        changeWeekButtonState(If((startMonth = endMonth And startDay = endDay), False, True))
    End Sub


    Private Sub AreaSelectCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles AreaSelectCheckBox_1.CheckedChanged, AreaSelectCheckBox_2.CheckedChanged, AreaSelectCheckBox_3.CheckedChanged, AreaSelectCheckBox_4.CheckedChanged
        ' Rebuilds the mask from the boxes: box n sets bit n - 1, so boxes 1 and 3 give 1 + 4 = 5.
        targetArea = 0
        Dim controls() As System.Windows.Forms.Control
        For a As Integer = 0 To 3
            controls = Me.Controls.Find("AreaSelectCheckBox_" & CStr(a + 1), True)
            If controls.Length > 0 Then
                If CType(controls(0), CheckBox).Checked Then targetArea = (targetArea Or (1 << a))
            End If
        Next


    End Sub

    Public Sub updateAreaSettingControl(area As Integer)
        ' Box n is enabled only when bit n - 1 of area is set. Area 3 enables boxes 1 and 2.
        AreaSelectCheckBox_1.Enabled = If((area And 1) = 0, False, True)
        AreaSelectCheckBox_2.Enabled = If((area And 2) = 0, False, True)
        AreaSelectCheckBox_3.Enabled = If((area And 4) = 0, False, True)
        AreaSelectCheckBox_4.Enabled = If((area And 8) = 0, False, True)
    End Sub

    Public Sub setEventNoLabel(num As Integer)
        ' Zero-pads to at least 3 digits: 7 shows as 007.
        EventNoLabel.Text = num.ToString.PadLeft(3, "0"c)
    End Sub


    Public Function getAreaSetting() As Integer
        Return targetArea
    End Function

    Public Sub setAreaSetting(area As Integer)
        Me.AreaSelectCheckBox_1.Checked = If((area And 1) = 0, False, True)
        Me.AreaSelectCheckBox_2.Checked = If((area And 2) = 0, False, True)
        Me.AreaSelectCheckBox_3.Checked = If((area And 4) = 0, False, True)
        Me.AreaSelectCheckBox_4.Checked = If((area And 8) = 0, False, True)
        ' Each Checked change above rebuilds targetArea from the boxes. This final assignment
        ' makes it equal area exactly, including bits that no box represents.
        targetArea = area
    End Sub
End Class
