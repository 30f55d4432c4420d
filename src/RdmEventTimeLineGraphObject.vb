''' <summary>
''' Draws an event timeline as a circular dial and turns mouse gestures on it into edits of the
''' shared RdmEventTimeLine. One full turn spans circleTime, ms_width converts degrees to time, and
''' the parent scroll value sets the circle's start time in quarter-circle steps.
''' updateViewObjectRectList rebuilds parallel view lists that Paint, hit testing and hover all
''' read, so refreshView rebuilds them before every repaint. MouseDown chooses a gesture; MouseMove
''' shifts grabbed objects or stretches a range, and scrolls a full circle when the pointer crosses
''' the top; MouseUp or graphAreaPanel_ForcingMouseUp ends the gesture and records undo. ctrlMode 0
''' only displays, 1 edits with eventCtrl as host, and 2 edits inside eventSetting.
''' </summary>
Public Class RdmEventTimeLineGraphObject
    Private main As MainForm
    ''' <summary>
    ''' Paint returns at once while this is False, and only setContentsDrawFlag changes it, so the
    ''' dial stays blank until the host turns rendering on.
    ''' </summary>
    Private fContentsRender As Boolean
    Public eventTimeLine As RdmEventTimeLine
    Public eventCtrl As RdmControl
    Public eventSetting As RdmEventTimeLineSetting
    ''' <summary>
    ''' Index into eventTimeLine.eventObjectList of the single selected object, or -1 when none;
    ''' starting a range move or a Ctrl range extension forces it back to -1, so a single selection
    ''' and a grabbed range never coexist.
    ''' </summary>
    Public selectObjectId As Int32
    ''' <summary>
    ''' 0 only displays the dial (a left double-click opens the settings dialog), 1 edits with
    ''' eventCtrl as host, and 2 edits inside eventSetting; layout, pen widths, label routing and
    ''' the context menu all branch on this value.
    ''' </summary>
    Private ctrlMode As Integer
    ''' <summary>
    ''' Time units covered by one full turn of the dial; a quarter of it is one step of the parent
    ''' scroll bar, and it is also the threshold for detecting a pointer jump during a drag.
    ''' </summary>
    Private circleTime As Integer
    ''' <summary>
    ''' Time units per degree: a pointer angle times ms_width gives the offset from the circle
    ''' start, and a time offset divided by ms_width gives a drawing angle, e.g. circleTime 36000
    ''' over 360 degrees gives 100 per degree.
    ''' </summary>
    Private ms_width As Double
    ''' <summary>
    ''' Scroll position counted in quarter-circle steps; getCircleStartTime multiplies it by
    ''' circleTime / 4, and MouseMove compares it with 0 and parrentGraphScrollBarMaxinum to end a
    ''' drag at either end of the timeline.
    ''' </summary>
    Public parrentGraphScrollBarValue As Integer
    Public parrentGraphScrollBarMaxinum As Integer
    Public num_punc As Integer
    Private simulateMagnification As Double
    ''' <summary>
    ''' Set when the context menu closes with the pointer still over the panel, so that the click
    ''' which dismissed the menu is swallowed by the next MouseDown instead of selecting or
    ''' dragging.
    ''' </summary>
    Private closeContextMenu As Boolean
    Private mouseDownPoint, mouseMovePoint As PointF
    ''' <summary>
    ''' Pointer state from the previous MouseMove; MouseLeave sets the index and angle to -1,
    ''' meaning no previous sample, which disables both the jump test and the wrap-scroll test on
    ''' the next move.
    ''' </summary>
    Private beforMousePoint As Point = New Point
    Private beforIndexOfTimeLine As Integer
    Private beforMousePointAngle As Double

    ''' <summary>
    ''' Indices of range-selected objects, always appended in ascending order, so the first and last
    ''' entries give the range's earliest start and latest end for hit testing, copying and drawing.
    ''' </summary>
    Public rangeObjectList As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Pointer position as a time offset from the circle start, refreshed on every MouseMove;
    ''' MouseDown, paste and hit testing read it as the time under the pointer.
    ''' </summary>
    Public indexOfTimeLine As Integer
    ''' <summary>
    ''' True after a drag was ended early by graphAreaPanel_ForcingMouseUp; until the real button
    ''' release clears it, MouseMove only records the pointer and MouseUp does nothing else.
    ''' </summary>
    Private fForcingMouseUp As Boolean

    ''' <summary>
    ''' True while a rubber-band range is being drawn, or after a Ctrl range extension; MouseUp then
    ''' collects the objects lying between rangeStart and rangeEnd and clears it.
    ''' </summary>
    Public fDragging As Boolean
    ''' <summary>
    ''' Rubber-band ends as absolute times, -1 when no band is active; Paint shades the band only
    ''' while both ends are set.
    ''' </summary>
    Public rangeStart As Integer
    Public rangeEnd As Integer
    ''' <summary>
    ''' A value of 1 stretches the dial panel over the available rectangle; any other value keeps
    ''' the dial square, sized from the control's height.
    ''' </summary>
    Public drawGraphShape As Integer

    ''' <summary>
    ''' Indices of the objects being dragged, in ascending order; MouseMove shifts them, and MouseUp
    ''' compares them with mouseHistoryObject before clearing the list.
    ''' </summary>
    Public grabObjectIdList As List(Of Integer) = New List(Of Integer)
    Private grabMoveNum As Double
    ''' <summary>
    ''' Absolute time under the pointer at the last processed move, so each MouseMove shifts the
    ''' grabbed objects only by the change since then rather than by the total distance from the
    ''' press.
    ''' </summary>
    Private grabTime As Integer
    Private fromOutside As Boolean
    Private grabEndTime As Boolean
    Private grabEndDir As Integer
    ''' <summary>
    ''' Span of a grabbed range, summed as durations plus the gaps between neighbours, which equals
    ''' the last object's end minus the first object's start.
    ''' </summary>
    Private grabObjectsLength As Integer


    ''' <summary>
    ''' Parallel view lists rebuilt by updateViewObjectRectList: entry k holds one visible piece
    ''' with its object index, pie angles and type (0 for the object itself, 1 for a repeat drawn
    ''' for a loop group); the rect, start and end lists are filled for type 1 entries only.
    ''' </summary>
    Private viewObjectRectList As List(Of Rectangle) = New List(Of Rectangle)
    Private viewObjectIndexList As List(Of Integer) = New List(Of Integer)
    Private viewObjectStartList As List(Of Integer) = New List(Of Integer)
    Private viewObjectEndList As List(Of Integer) = New List(Of Integer)
    Public viewObjectPieParamList As List(Of PieParam) = New List(Of PieParam)
    Private viewObjectTypeList As List(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Index of the object under the pointer when it differs from the selected one, or -1; Paint
    ''' outlines it in the inverse of its fill colour.
    ''' </summary>
    Private preSelectObjectId As Int32
    ''' <summary>
    ''' Undo record built at MouseDown before any object moves; MouseUp writes the end positions
    ''' into it and hands it to eventSetting only if some start or end actually changed.
    ''' </summary>
    Public mouseHistoryObject As UnRedoObject
    ''' <summary>
    ''' Start times captured at MouseDown, in the same order as the grabbed objects, used by MouseUp
    ''' to put the objects back when the pattern limit check fails.
    ''' </summary>
    Private beforeStartTimeList As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Lets refreshView re-invoke itself on the UI thread through Control.Invoke.
    ''' </summary>
    Delegate Sub refreshViewDelegate()

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        selectObjectId = -1
    End Sub

    ''' <summary>
    ''' Binds the context menu to the dial, clears the tooltip text, and starts with no selection,
    ''' no hover and no forced release pending.
    ''' </summary>
    Private Sub EventTimeLineGraphObject_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.graphAreaPanel.ContextMenuStrip = Me.graphAreaPanelContextMenuStrip
        Me.selectObjectId = -1
        Me.graphAreaToolTip.SetToolTip(Me.graphAreaPanel, "")
        Me.preSelectObjectId = -1
        Me.fForcingMouseUp = False
        Me.selectObjectId = -1
    End Sub
    ''' <summary>
    ''' MainForm supplies the window scale factors and a scroll maximum; graphAreaBasePanel_Paint
    ''' draws nothing until this has been called.
    ''' </summary>
    Public Sub setMain(ByVal _main As MainForm)
        Me.main = _main
    End Sub
    'クラス変数の値取得
    Public Function getMs_width() As Double
        Return ms_width
    End Function

    Public Sub setMs_width(ByVal setNum As Double)
        ms_width = setNum
    End Sub
    Public Sub setNum_punc(ByVal setNum As Integer)
        Me.num_punc = setNum
    End Sub

    Public Sub setSimulateMagnification(ByVal setNum As Integer)
        Me.simulateMagnification = setNum
    End Sub
    ''' <summary>
    ''' The context menu is enabled only in mode 2, and the layout is redone because each mode sizes
    ''' the dial differently; for mode 2, eventSetting must already be set, since updatePanelSize
    ''' calls into it.
    ''' </summary>
    Public Sub setCtrlMode(ByVal setNum As Integer)
        Me.ctrlMode = setNum
        Me.graphAreaPanelContextMenuStrip.Enabled = (Me.ctrlMode = 2)
        updatePanelSize()
    End Sub

    ''' <summary>
    ''' Only records the parent's position and maximum; the caller still needs refreshView for the
    ''' dial to redraw at the new circle start.
    ''' </summary>
    Public Sub setGraphScrollBarValue(ByVal setNum As Integer, ByVal max As Integer)
        Me.parrentGraphScrollBarValue = setNum
        Me.parrentGraphScrollBarMaxinum = max
    End Sub
    Public Function getCircleTime() As Integer
        Return circleTime
    End Function
    Public Sub setCircleTime(ByVal value As Integer)
        Me.circleTime = value
    End Sub
    ''' <summary>
    ''' Decides from the press position and modifier keys between opening the settings dialog (mode
    ''' 0 double-click), moving a whole range, extending the range with Ctrl, grabbing one object,
    ''' or starting a rubber-band range. Each move gesture captures an undo record and loop snapshot
    ''' before anything changes, and clips the cursor to the panel until MouseUp or a forced
    ''' release.
    ''' </summary>
    Private Sub graphAreaPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graphAreaPanel.MouseDown
        ' The press that dismissed the context menu is consumed here and has no other effect.
        If Me.closeContextMenu Then
            Me.closeContextMenu = False
            Return
        End If

        ' The timeline's primary object list is rebuilt before any hit testing so it matches the
        ' current object positions.
        If Me.eventTimeLine IsNot Nothing Then
            Me.eventTimeLine.createPrimaryObjectList()
        End If

        ' In display-only mode a left double-click opens a modal RdmEventTimeLineSetting; inside
        ' the Using block, eventSetting names this new dialog, not the field of the same name.
        If Me.ctrlMode = 0 And e.Button = Windows.Forms.MouseButtons.Left And e.Clicks = 2 Then
            Using eventSetting As RdmEventTimeLineSetting = New RdmEventTimeLineSetting(main, Me.eventCtrl, Me.eventTimeLine)
                ' Checks the radio button named by eventCtrl.activeTimePatternButtonName inside
                ' the dialog; Find searches nested controls, and the first match is cast to
                ' RadioButton.
                Dim rdoBtn() As Control = eventSetting.Controls.Find(Me.eventCtrl.activeTimePatternButtonName, True)
                DirectCast(rdoBtn(0), RadioButton).Checked = True
                ' With Ctrl held, the dialog opens at the quarter step containing the first
                ' object's start, floor(start / (circleTime / 4)); e.g. start 2500 with circleTime
                ' 3600 gives floor(2500 / 900) = 2. Otherwise it mirrors eventCtrl's scroll
                ' position.
                If My.Computer.Keyboard.CtrlKeyDown And Me.eventTimeLine.eventObjectList.Count > 0 Then
                    eventSetting.graphScrollBar.Value = CInt(Math.Floor(Me.eventTimeLine.eventObjectList.Item(0).StartTime / (Me.circleTime / 4)))
                    eventSetting.EventTimeLineGraphObject.setGraphScrollBarValue(eventSetting.graphScrollBar.Value, Me.main.graphHScrollBar.Maximum)
                Else
                    eventSetting.graphScrollBar.Value = Me.eventCtrl.graphScrollBar.Value
                    eventSetting.EventTimeLineGraphObject.setGraphScrollBarValue(Me.eventCtrl.graphScrollBar.Value, Me.eventCtrl.graphScrollBar.Maximum)
                End If
                eventSetting.refreshView()
                eventSetting.ShowDialog()
                ' After the dialog closes, eventCtrl takes over whatever position the user
                ' scrolled to inside it, then redraws.
                Me.eventCtrl.updateTimelineTimeView(eventSetting.graphScrollBar.Value, eventSetting.graphScrollBar.Maximum)
                Me.eventCtrl.refreshView()
            End Using
        Else
            ' Everything below handles the edit modes 1 and 2 only.
            If Me.ctrlMode = 0 Then Return

            Dim fAltKeyDown As Boolean
            Dim value As Object
            value = Nothing
            fAltKeyDown = False
            ' A right press without Alt returns so the context menu can open; with Alt held, a
            ' right press falls through and is handled like a left one.
            If My.Computer.Keyboard.AltKeyDown = False And e.Button = Windows.Forms.MouseButtons.Right Then
                Me.closeContextMenu = False
                Return
            End If

            Dim circleStartTime As Integer = getCircleStartTime()

            Me.mouseDownPoint = e.Location



            ' Alt suppresses hit testing, so value stays Nothing; in mode 1 an Alt press only
            ' redraws, while in mode 2 it goes on to start a rubber band.
            If My.Computer.Keyboard.AltKeyDown = False Then
                value = getContaintsViewObject(indexOfTimeLine)
            Else
                If Me.ctrlMode = 1 Then
                    refreshView()
                    Return
                End If
            End If

            ' eventObjectList.IndexOf maps the hit object back to its list index, and its start
            ' time is kept so MouseUp can restore it if the move has to be undone.
            If value IsNot Nothing Then
                selectObjectId = eventTimeLine.eventObjectList.IndexOf(value)
                Me.beforeStartTimeList.Clear()
                Me.beforeStartTimeList.Add(eventTimeLine.eventObjectList(selectObjectId).StartTime)
                Me.preSelectObjectId = -1
            Else
                selectObjectId = -1
            End If

            ' With a range already selected, a press whose time falls between the first range
            ' object's start and the last one's end grabs the whole range; Rectangle.Contains
            ' treats the end itself as outside.
            If Me.rangeObjectList.Count > 0 Then
                Dim tgtPoint As Point = New Point(getCircleStartTime() + Me.indexOfTimeLine, 5)

                Dim objStart As Integer = Me.eventTimeLine.eventObjectList(Me.rangeObjectList(0)).StartTime
                Dim objEnd As Integer = Me.eventTimeLine.eventObjectList(Me.rangeObjectList(Me.rangeObjectList.Count - 1)).EndTime

                Dim rect As Rectangle = New Rectangle(objStart, 0, objEnd - objStart, 10)
                If rect.Contains(tgtPoint) Then
                    eventSetting.clearObjectProperty()
                    '範囲移動
                    Me.grabObjectsLength = 0
                    Me.grabObjectIdList.Clear()
                    Me.beforeStartTimeList.Clear()
                    ' Each range object becomes a grabbed object; grabObjectsLength adds durations
                    ' and gaps, e.g. objects 100-200 and 250-300 give 100 + 50 + 50 = 200, the
                    ' last end minus the first start.
                    For i = 0 To (Me.rangeObjectList.Count - 1)
                        Me.beforeStartTimeList.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i)).StartTime)
                        Me.grabObjectIdList.Add(Me.rangeObjectList(i))
                        Me.grabObjectsLength += Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i)).Duration
                        If i > 0 Then
                            Me.grabObjectsLength += (Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i)).StartTime - Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i - 1)).EndTime)
                        End If
                    Next
                    ' MouseMove subtracts this absolute press time from the current pointer time
                    ' to get the first shift.
                    Me.grabTime = getCircleStartTime() + Me.indexOfTimeLine
                    Me.fromOutside = False
                    Dim mapPoint As Point = Me.graphAreaPanel.PointToScreen(New Point(0, 0))
                    Dim cursrRect As Rectangle = New Rectangle(mapPoint.X, mapPoint.Y, Me.graphAreaPanel.Width, Me.graphAreaPanel.Height)
                    ' Confines the pointer to the panel's screen rectangle during the drag;
                    ' MouseUp and graphAreaPanel_ForcingMouseUp set Cursor.Clip back to Nothing.
                    Cursor.Clip = cursrRect
                    Cursor.Current = Cursors.Hand
                    Me.selectObjectId = -1

                    ' Undo record type 4 uses seven entries per object: index, old start, new
                    ' start, old end, new end, and two zeros, with the new values left at 0 until
                    ' MouseUp fills them; then the loop-group count and each group's size and
                    ' members follow.
                    Me.mouseHistoryObject = New UnRedoObject()
                    Me.mouseHistoryObject.controlType = 4
                    For i = 0 To (Me.rangeObjectList.Count - 1)
                        Me.mouseHistoryObject.objectBuffer.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i)))
                        Me.mouseHistoryObject.parameterBuffer.Add(Me.rangeObjectList(i))
                        Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i)).StartTime)
                        Me.mouseHistoryObject.parameterBuffer.Add(0)
                        Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i)).EndTime)
                        Me.mouseHistoryObject.parameterBuffer.Add(0)
                        Me.mouseHistoryObject.parameterBuffer.Add(0)
                        Me.mouseHistoryObject.parameterBuffer.Add(0)
                    Next
                    'ループ情報のバックアップ
                    Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count)
                    For i = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                        Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i).Count)
                        For j = 0 To (Me.eventTimeLine.eventLoopList(i).Count - 1)
                            Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i)(j))
                        Next
                    Next

                    ' Returning here skips the single-object handling below, so selectObjectId
                    ' stays -1 and the whole range moves as one block.
                    Return
                Else
                    ' Ctrl on an object outside the range rebuilds the range from that object to
                    ' the far end of the old range: the last range index when the object starts
                    ' before the range, otherwise the first.
                    If (Me.selectObjectId <> -1) And My.Computer.Keyboard.CtrlKeyDown Then
                        '範囲選択
                        Dim focusIndex As Integer
                        If value.StartTime < Me.eventTimeLine.eventObjectList(Me.rangeObjectList(0)).StartTime Then
                            focusIndex = Me.rangeObjectList(Me.rangeObjectList.Count - 1)
                        Else
                            focusIndex = Me.rangeObjectList(0)
                        End If
                        '選択したオブジェクトから選択範囲のオブジェクトを選択状態にする
                        Me.clearRangeSelectInfo()
                        ' clearRangeSelectInfo has just set rangeStart and rangeEnd to -1, so
                        ' MouseUp's sx > -1 test fails and the contiguous run of indices built
                        ' here is kept unchanged as the new range; e.g. selected index 7 with
                        ' focus 3 adds 3 through 7.
                        Me.beforeStartTimeList.Clear()
                        For i = Math.Min(Me.selectObjectId, focusIndex) To Math.Max(Me.selectObjectId, focusIndex)
                            Me.beforeStartTimeList.Add(Me.eventTimeLine.eventObjectList(i).StartTime)
                            Me.rangeObjectList.Add(i)
                        Next
                        Me.fDragging = True
                        'グラブ中のオブジェクトは解除
                        Me.selectObjectId = -1
                    End If
                End If
            End If

            ' A single object was hit: any range is dropped, its properties are shown, and it
            ' becomes the only grabbed object.
            If Me.selectObjectId > -1 Then
                'オブジェクト選択

                'グラブ中のオブジェクトは解除
                clearRangeSelectInfo()

                setObjectProperty(Me.eventTimeLine.eventObjectList(Me.selectObjectId), Me.selectObjectId)

                Me.grabObjectIdList.Clear()
                Me.grabObjectIdList.Add(Me.selectObjectId)
                Me.grabTime = getCircleStartTime() + Me.indexOfTimeLine
                Me.fromOutside = False
                With Me.eventTimeLine.eventObjectList(Me.selectObjectId)
                    Me.grabEndTime = False
                    ' A press within ms_width * 3 time units of the start sets grabEndTime with
                    ' direction 0, and one within that distance before EndTime - 1 sets direction
                    ' 1; e.g. ms_width 10 on an object 1000-2000 marks 1000-1030 and 1969-1999.
                    If Me.grabTime >= .StartTime And Me.grabTime <= .StartTime + Me.ms_width * 3 Then
                        Me.grabEndTime = True
                        Me.grabEndDir = 0
                    ElseIf Me.grabTime <= .EndTime - 1 And Me.grabTime >= .EndTime - 1 - Me.ms_width * 3 Then
                        Me.grabEndTime = True
                        Me.grabEndDir = 1
                    End If
                End With

                ' Same seven-entry layout and loop snapshot as the range move, for a single
                ' object.
                Me.mouseHistoryObject = New UnRedoObject()
                Me.mouseHistoryObject.controlType = 4
                Me.mouseHistoryObject.objectBuffer.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId))
                Me.mouseHistoryObject.parameterBuffer.Add(Me.selectObjectId)
                Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId).StartTime)
                Me.mouseHistoryObject.parameterBuffer.Add(0)
                Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId).EndTime)
                Me.mouseHistoryObject.parameterBuffer.Add(0)
                Me.mouseHistoryObject.parameterBuffer.Add(0)
                Me.mouseHistoryObject.parameterBuffer.Add(0)

                'ループ情報のバックアップ
                Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count)
                For i = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                    Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i).Count)
                    For j = 0 To (Me.eventTimeLine.eventLoopList(i).Count - 1)
                        Me.mouseHistoryObject.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i)(j))
                    Next
                Next

                refreshView()

                Dim mapPoint As Point = Me.graphAreaPanel.PointToScreen(New Point(0, 0))
                Dim cursrRect As Rectangle = New Rectangle(mapPoint.X, mapPoint.Y, Me.graphAreaPanel.Width, Me.graphAreaPanel.Height)
                Cursor.Clip = cursrRect
                Cursor.Current = Cursors.Hand
            Else
                ' A press on empty time starts a new rubber band at the pointer time, unless a
                ' Ctrl range extension above has just set fDragging.
                If Me.fDragging = False Then
                    'オブジェクト未使用＆ドラッグ中でない場合
                    'グラブ中のオブジェクトは解除
                    clearRangeSelectInfo()
                    If Me.eventSetting IsNot Nothing Then
                        eventSetting.clearObjectProperty()
                    End If
                    '範囲選択開始位置の記録
                    Me.rangeStart = getCircleStartTime() + Me.indexOfTimeLine
                    Me.fDragging = True
                End If
            End If
            refreshView()
        End If
    End Sub

    ''' <summary>
    ''' Resetting the previous angle and index to -1 keeps the next entry into the panel from being
    ''' read as a wrap across the top or as a jump. The label shows zero time, with one fraction
    ''' digit when time_punc is 10 and two otherwise.
    ''' </summary>
    Private Sub graphAreaPanel_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanel.MouseLeave
        Me.beforMousePointAngle = -1
        Me.beforIndexOfTimeLine = -1
        Me.fForcingMouseUp = False
        Me.setActiveTimelineLabelText(If(Me.eventCtrl.time_punc = 10, "00:00:00.0", "00:00:00.00"))
    End Sub
    ''' <summary>
    ''' Converts the pointer to a time, then, by state, shifts grabbed objects, stretches the rubber
    ''' band, or updates hover and the tooltip. Crossing the top of the dial during a drag scrolls
    ''' the parent by a full circle; at the first or last scroll position, a jump of more than a
    ''' quarter circle instead ends the drag through graphAreaPanel_ForcingMouseUp.
    ''' </summary>
    Private Sub graphAreaPanel_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graphAreaPanel.MouseMove
        Dim fw As Double = Me.ms_width
        Dim hfw As Double = Me.ms_width / 2
        Dim mp As Point = Me.graphAreaPanel.PointToClient(Cursor.Position)

        Dim fn As Boolean = True
        Dim wortAngle As Double = 0

        ' This local shadows the field of the same name: it only decides whether this move forces
        ' a release, while the field records that a forced release has already happened.
        Dim fForcingMouseUp As Boolean = False
        Me.mouseMovePoint = e.Location
        Dim currentAngle As Double = getGraphAreaPanelMousePointDeglee(Me.mouseMovePoint.X, Me.mouseMovePoint.Y)
        ' E.g. angle 90 with ms_width 10 gives an offset of 900 from the circle start; Truncate
        ' drops any fraction.
        Me.indexOfTimeLine = CInt(Math.Truncate(currentAngle * Me.ms_width))

        ' Display-only mode just tracks the time under the pointer and redraws.
        If Me.ctrlMode = 0 Then
            setActiveTimelineLabelText(timeCodeIntegerToString(Me.getCircleStartTime + Me.indexOfTimeLine, eventCtrl.time_punc, "H:m:s:f", eventCtrl.time_punc = 30))
            Me.refreshView()
            Return
        Else
            '左クリック中かマウスクリック中にMOUSEDOWNが発生し続けている場合時間を進める
            If Me.fForcingMouseUp Then
                Me.beforIndexOfTimeLine = Me.indexOfTimeLine
                Me.beforMousePointAngle = currentAngle
                Me.beforMousePoint.X = e.Location.X
                Me.beforMousePoint.Y = e.Location.Y
                Return
            Else

                If Me.fDragging = True Or Me.grabObjectIdList.Count > 0 Then
                    If Me.beforIndexOfTimeLine > -1 Then
                        ' At scroll position 0 there is no earlier circle, so a forward jump of
                        ' more than a quarter circle means the pointer wrapped backwards past the
                        ' top; e.g. circleTime 3600 and index 100 to 3500 differ by 3400 > 900.
                        ' The point is moved onto the vertical centre line, the time recomputed
                        ' and the drag ended.
                        If Me.parrentGraphScrollBarValue = 0 Then
                            If Me.indexOfTimeLine > Me.beforIndexOfTimeLine Then
                                If Math.Abs(Me.beforIndexOfTimeLine - Me.indexOfTimeLine) > Me.circleTime / 4 Then
                                    Me.mouseMovePoint.X = Me.graphAreaPanel.Width / 2 '一つ目の3と4の間
                                    currentAngle = getGraphAreaPanelMousePointDeglee(Me.mouseMovePoint.X, Me.mouseMovePoint.Y)
                                    Me.indexOfTimeLine = CInt(Math.Truncate(currentAngle * Me.ms_width))
                                    fForcingMouseUp = True
                                End If
                            End If
                        Else
                            ' The mirror case at the last scroll position: a backward jump of more
                            ' than a quarter circle means the pointer wrapped forwards past the
                            ' top, where no later circle exists.
                            If Me.parrentGraphScrollBarValue = Me.parrentGraphScrollBarMaxinum Then
                                If Me.indexOfTimeLine < Me.beforIndexOfTimeLine Then
                                    If Math.Abs(Me.indexOfTimeLine - Me.beforIndexOfTimeLine) > Me.circleTime / 4 Then
                                        Me.mouseMovePoint.X = Me.graphAreaPanel.Width / 2 - 1 '一つ目の4と5の間
                                        currentAngle = getGraphAreaPanelMousePointDeglee(Me.mouseMovePoint.X, Me.mouseMovePoint.Y)
                                        Me.indexOfTimeLine = CInt(Math.Truncate(currentAngle * Me.ms_width))
                                        fForcingMouseUp = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        setActiveTimelineLabelText(timeCodeIntegerToString(Me.getCircleStartTime + Me.indexOfTimeLine, eventCtrl.time_punc, "H:m:s:f", eventCtrl.time_punc = 30))
        ' Hover text shows the command name from Def.RdmCommandName and the start and end time
        ' codes; loop repeats never match because getContaintsViewObject checks type 0 entries
        ' only.
        Dim obj As RdmEventObject = Me.getContaintsViewObject(Me.indexOfTimeLine)
        Dim fToolTip As Boolean = False
        If obj IsNot Nothing Then
            Dim toolTipStr As String
            toolTipStr = "RDMコマンド:" + Def.RdmCommandName(obj.Type) + vbCrLf
            toolTipStr += "スタート:" + timeCodeIntegerToString(obj.StartTime, Me.eventCtrl.time_punc, "H:m:s:f", False) + vbCrLf
            toolTipStr += "　エンド:" + timeCodeIntegerToString(obj.EndTime, Me.eventCtrl.time_punc, "H:m:s:f", False)
            Me.graphAreaToolTip.SetToolTip(Me.graphAreaPanel, toolTipStr)
            fToolTip = True
        End If
        If fToolTip = False Then
            Me.graphAreaToolTip.SetToolTip(Me.graphAreaPanel, "")
        End If

        ' During a drag or with Alt held, a move from the 0-90 quadrant into 270-360 has crossed
        ' the top backwards and scrolls back four quarter steps, one full circle, clamped at 0;
        ' e.g. position 6 becomes 2 and position 3 becomes 0.
        If grabObjectIdList.Count > 0 Or fDragging Or My.Computer.Keyboard.AltKeyDown() Then
            If beforMousePointAngle >= 0 And beforMousePointAngle <= 90 Then
                If currentAngle >= 270 And currentAngle <= 360 Then
                    ' Mode 2 scrolls the dialog's bar and copies the value into
                    ' parrentGraphScrollBarValue directly; mode 1 scrolls eventCtrl's bar and lets
                    ' updateGraphScrollBarValue pass the value on.
                    If ctrlMode = 2 Then
                        If eventSetting IsNot Nothing Then
                            If eventSetting.graphScrollBar.Value > 4 Then
                                eventSetting.graphScrollBar.Value -= 4
                            Else
                                eventSetting.graphScrollBar.Value = 0
                            End If
                            parrentGraphScrollBarValue = eventSetting.graphScrollBar.Value
                            eventSetting.graphScrollBar.Update()
                        End If
                    ElseIf ctrlMode = 1 Then
                        If eventCtrl IsNot Nothing Then
                            If eventCtrl.graphScrollBar.Value > 4 Then
                                eventCtrl.graphScrollBar.Value -= 4
                            Else
                                eventCtrl.graphScrollBar.Value = 0
                            End If
                            eventCtrl.updateGraphScrollBarValue()
                        End If
                    End If
                End If
            ElseIf beforMousePointAngle >= 270 And beforMousePointAngle <= 360 Then
                If currentAngle >= 0 And currentAngle <= 90 Then
                    If ctrlMode = 2 Then
                        If eventSetting IsNot Nothing Then
                            If eventSetting.graphScrollBar.Value < (eventSetting.graphScrollBar.Maximum - 4) Then
                                eventSetting.graphScrollBar.Value += 4
                            Else
                                eventSetting.graphScrollBar.Value = eventSetting.graphScrollBar.Maximum
                            End If
                            parrentGraphScrollBarValue = eventSetting.graphScrollBar.Value
                            eventSetting.graphScrollBar.Update()
                            refreshView()
                        End If
                    ElseIf ctrlMode = 1 Then
                        If eventCtrl IsNot Nothing Then
                            If eventCtrl.graphScrollBar.Value < (eventCtrl.graphScrollBar.Maximum - 4) Then
                                eventCtrl.graphScrollBar.Value += 4
                            Else
                                eventCtrl.graphScrollBar.Value = eventCtrl.graphScrollBar.Maximum
                            End If
                            eventCtrl.updateGraphScrollBarValue()
                        End If
                    End If
                End If
            End If
        End If

        '時間軸編集中で、ALTキーを押している場合コントロール表示最大時間変更操作中
        If My.Computer.Keyboard.AltKeyDown = True Then
            If Me.ctrlMode = 1 Then
                If eventCtrl IsNot Nothing Then
                    With eventCtrl
                    End With
                End If
            End If
        Else
            '時間軸編集中でマウスクリック中の場合
            If grabObjectIdList.Count > 0 Then
                'オブジェクト編集操作中
                Dim pnt As Point = Me.graphAreaPanel.PointToClient(Cursor.Position)
                'ドラッグ中のオブジェクトが操作中のパネルのクライアント領域内にある場合
                Dim rect As Rectangle = New Rectangle(0, 0, Me.graphAreaPanel.Width, Me.graphAreaPanel.Height)
                ' Objects move only while the pointer is inside the panel's client area; the shift
                ' is the time now under the pointer minus grabTime.
                If rect.Contains(pnt) Then
                    Me.grabMoveNum = getCircleStartTime() + Me.indexOfTimeLine - Me.grabTime
                    If Me.fromOutside = False Then
                        ' Every grabbed object is first shifted by the same amount with EndTime
                        ' kept at StartTime + Duration; the block is then pushed back if it
                        ' overlaps a neighbour or leaves the timeline.
                        For i = 0 To (grabObjectIdList.Count - 1)
                            With Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i))
                                .StartTime += CInt(Me.grabMoveNum)
                                .EndTime = .StartTime + .Duration
                            End With
                        Next
                        Dim prevObj As RdmEventObject = Nothing
                        Dim nextObj As RdmEventObject = Nothing
                        ' The neighbours are taken by index, as the entries just before the first
                        ' grabbed index and just after the last one.
                        If Me.grabObjectIdList(0) - 1 >= 0 Then
                            prevObj = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(0) - 1)
                        End If
                        If Me.grabObjectIdList(Me.grabObjectIdList.Count - 1) + 1 <= Me.eventTimeLine.eventObjectList.Count - 1 Then
                            nextObj = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(Me.grabObjectIdList.Count - 1) + 1)
                        End If

                        '前のオブジェクトがある場合
                        If prevObj IsNot Nothing Then
                            ' Overlap with the previous object re-stacks the block to start
                            ' exactly at prevObj.EndTime while keeping each object's offset from
                            ' the first; e.g. previous end 100 and grabbed starts 90 and 130
                            ' become 100 and 140.
                            If Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(0)).StartTime < prevObj.EndTime Then
                                Dim prevStartTime As Integer = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(0)).StartTime
                                Dim nowTime As Integer = prevObj.EndTime
                                Dim betweenTime As Integer = 0
                                For i = 0 To (Me.grabObjectIdList.Count - 1)
                                    With Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i))
                                        If i > 0 Then
                                            betweenTime = .StartTime - prevStartTime
                                        End If
                                        .StartTime = nowTime + betweenTime
                                        .EndTime = .StartTime + .Duration
                                    End With
                                Next
                            End If
                        Else '前のオブジェクトが無く現在の時刻がオブジェクト内に食い込んでいる場合
                            ' With no previous object the block is clamped the same way so its
                            ' first start is 0.
                            If Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(0)).StartTime < 0 Then
                                Dim prevStartTime As Integer = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(0)).StartTime
                                Dim nowTime As Integer = 0
                                Dim betweenTime As Integer = 0
                                For i = 0 To (Me.grabObjectIdList.Count - 1)
                                    With Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i))
                                        If i > 0 Then
                                            betweenTime = .StartTime - prevStartTime
                                        End If
                                        .StartTime = nowTime + betweenTime
                                        .EndTime = .StartTime + .Duration
                                    End With
                                Next
                            End If
                        End If
                        '後のオブジェクトがある場合
                        If nextObj IsNot Nothing Then
                            ' Overlap with the next object re-stacks the block backwards so the
                            ' last grabbed object ends at nextObj.StartTime, keeping each end's
                            ' offset from the last end, floored at 0; e.g. next start 500 and
                            ' grabbed ends 480 and 520 become 460 and 500.
                            If Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(Me.grabObjectIdList.Count - 1)).EndTime > nextObj.StartTime Then
                                Dim nextEndTime As Integer = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(Me.grabObjectIdList.Count - 1)).EndTime
                                Dim nowTime As Integer = nextObj.StartTime
                                Dim betweenTime As Integer = 0
                                For i = (Me.grabObjectIdList.Count - 1) To 0 Step -1
                                    With Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i))
                                        If i < (Me.grabObjectIdList.Count - 1) Then
                                            betweenTime = nextEndTime - .EndTime
                                        End If
                                        .EndTime = Math.Max(0, nowTime - betweenTime)
                                        .StartTime = Math.Max(0, .EndTime - .Duration)
                                    End With
                                Next
                            End If
                        Else '後のオブジェクトが無くタイムラインの終端に食い込んでいる場合
                            ' Without a next object, the block is clamped so its last end equals
                            ' eventCtrl.timeline_len.
                            If Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(Me.grabObjectIdList.Count - 1)).EndTime > Me.eventCtrl.timeline_len Then
                                Dim nextEndTime As Integer = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(Me.grabObjectIdList.Count - 1)).EndTime
                                Dim nowTime As Integer = Me.eventCtrl.timeline_len
                                Dim betweenTime As Integer = 0
                                For i = (Me.grabObjectIdList.Count - 1) To 0 Step -1
                                    With Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i))
                                        If i < (Me.grabObjectIdList.Count - 1) Then
                                            betweenTime = nextEndTime - .EndTime
                                        End If
                                        .EndTime = nowTime - betweenTime
                                        .StartTime = .EndTime - .Duration
                                    End With
                                Next
                            End If
                        End If

                        ' While objects are dragged, the label shows the first grabbed object's
                        ' new start instead of the pointer time.
                        setActiveTimelineLabelText(timeCodeIntegerToString(Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(0)).StartTime, eventCtrl.time_punc, "H:m:s:f", eventCtrl.time_punc = 30))
                    End If
                End If
                ' grabTime advances on every move so the next shift is incremental.
                If fn = True Then
                    Me.grabTime = getCircleStartTime() + Me.indexOfTimeLine
                End If
            Else
                ' Rubber band: its moving end follows the pointer time while the cursor stays
                ' clipped to the panel.
                If Me.fDragging Then
                    Dim mapPoint As PointF = Me.graphAreaPanel.PointToScreen(New Point(0, 0))
                    Dim cursrRect As Rectangle = New Rectangle(CInt(mapPoint.X), CInt(mapPoint.Y), Me.graphAreaPanel.Width, Me.graphAreaPanel.Height)
                    Cursor.Clip = cursrRect
                    Me.rangeEnd = Me.getCircleStartTime() + Me.indexOfTimeLine
                    refreshView()
                End If

                ' Hover: the object under the pointer becomes preSelectObjectId unless it is
                ' already the selected object.
                Dim value = getContaintsViewObject(Me.indexOfTimeLine)

                Me.preSelectObjectId = -1
                If value IsNot Nothing Then
                    Me.preSelectObjectId = eventTimeLine.eventObjectList.IndexOf(value)
                    If preSelectObjectId = selectObjectId Then
                        Me.preSelectObjectId = -1
                    End If
                End If

            End If
        End If

        ' Saved here for the jump and wrap tests of the next move.
        Me.beforIndexOfTimeLine = Me.indexOfTimeLine
        Me.beforMousePointAngle = currentAngle
        Me.beforMousePoint.X = e.Location.X
        Me.beforMousePoint.Y = e.Location.Y

        ' The forced release runs after the previous-sample fields are saved, so later moves
        ' compare against this position.
        If fForcingMouseUp Then
            Me.graphAreaPanel_ForcingMouseUp()
        End If
        If Me.eventSetting IsNot Nothing Then
            Me.eventSetting.EventObjectPropertyControl.updateGridView()
        End If
        ' Mode 2 redraws this control itself; the other modes redraw through eventCtrl.
        If Me.ctrlMode = 2 Then
            refreshView()
        Else
            Me.eventCtrl.refreshView()
        End If
        Me.updateEventSettingActiveTimelineLabel()
    End Sub

    ''' <summary>
    ''' Ends a gesture: a rubber band becomes a range of the objects it fully encloses, and a move
    ''' is compared with the positions saved at MouseDown and, if anything changed, completed as an
    ''' undo record. In mode 2, a release by any button other than the right one that leaves the
    ''' pattern over its limit is rolled back to the saved start times.
    ''' </summary>
    Private Sub graphAreaPanel_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graphAreaPanel.MouseUp
        Dim bln_range As Boolean = False
        Dim bln_obj As Boolean = False
        Dim bln_miss As Boolean = False

        ' The release that follows a forced release has already been handled, so only the flag is
        ' cleared.
        If Me.fForcingMouseUp Then
            Me.fForcingMouseUp = False
            Return
        Else
            Cursor.Clip = Nothing
            Cursor.Current = Cursors.Default
            If Me.eventTimeLine IsNot Nothing Then
                If Me.fDragging Then
                    ' Only objects lying wholly inside the band are taken: with both spans on the
                    ' time axis, Rectangle.Contains needs start >= band start and end <= band end;
                    ' e.g. band 100-500 takes 120-480 but not 90-200.
                    Dim sx As Integer = System.Math.Min(Me.rangeStart, Me.rangeEnd)
                    Dim ex As Integer = System.Math.Max(Me.rangeStart, Me.rangeEnd)
                    Me.grabObjectsLength = 0
                    If sx > -1 And ex > -1 Then
                        Dim rangeRect As Rectangle = New Rectangle(sx, 0, ex - sx, 10)
                        For i = 0 To Me.eventTimeLine.eventObjectList.Count - 1
                            With Me.eventTimeLine.eventObjectList(i)
                                Dim objRect As Rectangle = New Rectangle(.StartTime, 3, .EndTime - .StartTime, 6)
                                If rangeRect.Contains(objRect) Then
                                    Me.rangeObjectList.Add(i)
                                End If
                            End With
                        Next
                    End If
                End If
            End If
        End If
        Me.fDragging = False
        Me.rangeStart = -1
        Me.rangeEnd = -1
        ' One grabbed object is shown in the property grid, while several clear it.
        If Me.grabObjectIdList.Count > 0 Then
            'オブジェクトの移動が確定した場合
            If Me.grabObjectIdList.Count = 1 Then
                Me.eventSetting.setObjectProperty(Me.eventTimeLine.eventObjectList.Item(Me.grabObjectIdList.Item(0)), Me.grabObjectIdList.Item(0))
            Else
                Me.eventSetting.clearObjectProperty()
            End If
            Dim prmIdx As Integer = 0
            ' Walks the grabbed objects at a stride of seven entries; offset +1 holds the old
            ' start and +3 the old end.
            For i = 0 To (Me.grabObjectIdList.Count - 1)
                With Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i))
                    '移動開始時と移動完了時のスタート時間とエンド時間に違いがあるか判定

                    If .StartTime <> Me.mouseHistoryObject.parameterBuffer(prmIdx + 1) Then
                        'スタート時間に違いがある
                        bln_obj = True
                        Exit For
                    End If
                    If .EndTime <> Me.mouseHistoryObject.parameterBuffer(prmIdx + 3) Then
                        'エンド時間に違いがある
                        bln_obj = True
                        Exit For
                    End If
                End With
                prmIdx += (1 + 1 + 1 + 1 + 1 + 1 + 1)
            Next
            If bln_obj = True Then

                prmIdx = 0
                ' Writes the new start at +2 and the new end at +4 of each seven-entry block.
                For i = 0 To (Me.grabObjectIdList.Count - 1)
                    Me.mouseHistoryObject.parameterBuffer(prmIdx + 2) = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i)).StartTime
                    Me.mouseHistoryObject.parameterBuffer(prmIdx + 4) = Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i)).EndTime
                    Me.mouseHistoryObject.parameterBuffer(prmIdx + 6) = 0
                    prmIdx += (1 + 1 + 1 + 1 + 1 + 1 + 1)
                Next
                ' The record is kept unless this is a mode 2 release by a non-right button that
                ' leaves the pattern over its limit, because such a move is rolled back just
                ' below.
                If Not (Me.ctrlMode = 2 And e.Button <> Windows.Forms.MouseButtons.Right) OrElse eventTimeLine.isOverPatternNum(0, Nothing) Then
                    Me.eventSetting.addUndoObject(Me.mouseHistoryObject)
                End If
            End If
        End If

        If Me.rangeStart = Me.rangeEnd Then
            Me.rangeStart = -1
            Me.rangeEnd = -1
        End If

        ' When isOverPatternNum(0, Nothing) returns False the message is shown and the objects get
        ' back the start times saved at MouseDown, with EndTime recomputed from Duration.
        If Me.ctrlMode = 2 And e.Button <> Windows.Forms.MouseButtons.Right Then
            If eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                showOkDialog("", "ループサイズが変更されたことにより設定可能な最大数[" + CStr(512) + "]を超えています。")
                '移動スキャンセル処理
                If Me.grabObjectIdList.Count = 0 And Me.selectObjectId <> -1 Then
                    Me.eventTimeLine.eventObjectList(Me.selectObjectId).StartTime = Me.beforeStartTimeList(0)
                    Me.eventTimeLine.eventObjectList(Me.selectObjectId).EndTime = Me.beforeStartTimeList(0) + Me.eventTimeLine.eventObjectList(Me.selectObjectId).Duration
                Else
                    For i = 0 To (Me.grabObjectIdList.Count - 1)
                        With Me.eventTimeLine.eventObjectList(Me.grabObjectIdList(i))
                            .StartTime = Me.beforeStartTimeList(i)
                            .EndTime = .StartTime + .Duration
                        End With
                    Next
                End If
            End If
        End If

        ' Rebuilt after any edit so the timeline's primary object list matches the new positions.
        If Me.eventTimeLine IsNot Nothing Then
            Me.eventTimeLine.createPrimaryObjectList()
        End If

        If Me.eventSetting IsNot Nothing Then
            Me.eventSetting.updatePatternObjectNumLabel()
        End If
        ' Clearing the grab list ends the move; later moves only track hover or the rubber band.
        Me.grabObjectIdList.Clear()
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Paints the dial from the view lists, layer by layer: face, object wedges, red selection,
    ''' inverse-colour hover and blue range outlines, the translucent rubber band, rim and tick
    ''' wedges, axes, the simulation marker, and finally a centre disc that turns the wedges into a
    ''' ring.
    ''' </summary>
    Private Sub graphAreaPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles graphAreaPanel.Paint
        If Me.fContentsRender = False Then Return

        Dim g As Graphics = e.Graphics
        Dim sa As Single
        Dim sb As SolidBrush
        Dim pn As Pen
        Dim fw As Double = Me.ms_width
        Dim circleStartTime As Integer
        Dim circleEndTime As Integer
        Dim i As Integer
        Dim penWidth As Integer
        Dim afterp As Pen
        Dim obj As RdmEventObject
        Dim objSa As Single
        Dim startAngle As Single
        Dim sweepAngle As Single

        Dim cRect As Rectangle = New Rectangle(0, 0, Me.graphAreaPanel.Width - 1, Me.graphAreaPanel.Height - 1)
        Dim lcRect As Rectangle = New Rectangle(CInt(Me.graphAreaPanel.Width \ 2 - (Me.graphAreaPanel.Width / 4 + 20)), CInt(Me.graphAreaPanel.Height \ 2 - (Me.graphAreaPanel.Height / 4 + 20)), (Me.graphAreaPanel.Width \ 2) + 40, (Me.graphAreaPanel.Height \ 2) + 40)
        Dim lccRect As Rectangle = New Rectangle(CInt(Me.graphAreaPanel.Width \ 2 - (Me.graphAreaPanel.Width / 4 + 15)), CInt(Me.graphAreaPanel.Height \ 2 - (Me.graphAreaPanel.Height / 4 + 13)), (Me.graphAreaPanel.Width \ 2) + 30, (Me.graphAreaPanel.Height \ 2) + 26)

        circleStartTime = Me.getCircleStartTime
        circleEndTime = circleStartTime + Me.circleTime
        If Me.ctrlMode = 2 Then
            penWidth = 20
        Else
            penWidth = 10
        End If

        ' The view lists can be older than the object list, e.g. after a delete; if any cached
        ' index is out of range, nothing is drawn on this pass.
        For i = 0 To (Me.viewObjectIndexList.Count - 1)
            If Me.viewObjectIndexList(i) > Me.eventTimeLine.eventObjectList.Count - 1 Then
                Return
            End If
        Next

        ' The square corners outside the dial are filled first, then a light and a dark ellipse
        ' form the face.
        g.FillRectangle(Brushes.LightGray, 0, 0, Me.graphAreaPanel.Width, Me.graphAreaPanel.Height)

        g.FillEllipse(Brushes.LightGray, 0, 0, Me.graphAreaPanel.Width - 1, Me.graphAreaPanel.Height - 1)
        g.FillEllipse(Brushes.DarkGray, 4, 4, Me.graphAreaPanel.Width - 9, Me.graphAreaPanel.Height - 9)

        For i = 0 To (Me.viewObjectPieParamList.Count - 1)
            obj = Me.eventTimeLine.eventObjectList(Me.viewObjectIndexList(i))
            ' Type 1 entries, the loop repeats, are filled in a rectangle inset by penWidth (20 in
            ' mode 2, 10 otherwise) so they sit inside the rim; type 0 objects fill the full
            ' rectangle.
            If Me.viewObjectTypeList(i) = 1 Then
                Using fillBrush As New SolidBrush(obj.FillColor)
                    g.FillPie(fillBrush, New Rectangle(cRect.X + penWidth, cRect.Y + penWidth, cRect.Width - penWidth * 2, cRect.Height - penWidth * 2), getAngleOfDrawing(Me.viewObjectPieParamList(i).StartAngle), Me.viewObjectPieParamList(i).AngleSize)
                End Using

                If Me.ctrlMode = 2 Then
                    ' In mode 2 each wedge gets a 3-pixel outline in the inverse of its fill
                    ' colour on the outer and the inner ring, e.g. fill (200, 50, 0) gives (55,
                    ' 205, 255).
                    afterp = New Pen(Color.FromArgb(255 - obj.FillColor.R, 255 - obj.FillColor.G, 255 - obj.FillColor.B), 3)
                    g.DrawPie(afterp, New Rectangle(cRect.X + 5, cRect.Y + 5, cRect.Width - 10, cRect.Height - 10), getAngleOfDrawing(Me.viewObjectPieParamList(i).StartAngle), Me.viewObjectPieParamList(i).AngleSize)

                    g.DrawPie(afterp, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4 - 6), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4 - 6), (Me.graphAreaPanel.Width \ 2) + 12, (Me.graphAreaPanel.Height \ 2) + 12), getAngleOfDrawing(Me.viewObjectPieParamList(i).StartAngle), Me.viewObjectPieParamList(i).AngleSize)
                    afterp.Dispose()
                End If

            Else
                Using fillBrush As New SolidBrush(obj.FillColor)
                    g.FillPie(fillBrush, cRect, getAngleOfDrawing(Me.viewObjectPieParamList(i).StartAngle), Me.viewObjectPieParamList(i).AngleSize)
                End Using
                If Me.ctrlMode = 2 Then
                    afterp = New Pen(Color.FromArgb(255 - obj.FillColor.R, 255 - obj.FillColor.G, 255 - obj.FillColor.B), 3)
                    g.DrawPie(afterp, New Rectangle(cRect.X + 5, cRect.Y + 5, cRect.Width - 10, cRect.Height - 10), getAngleOfDrawing(Me.viewObjectPieParamList(i).StartAngle), Me.viewObjectPieParamList(i).AngleSize)

                    g.DrawPie(afterp, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4 - 6), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4 - 6), (Me.graphAreaPanel.Width \ 2) + 12, (Me.graphAreaPanel.Height \ 2) + 12), getAngleOfDrawing(Me.viewObjectPieParamList(i).StartAngle), Me.viewObjectPieParamList(i).AngleSize)
                    afterp.Dispose()
                End If
            End If
            obj = Nothing
        Next

        ' The selection is outlined in red only when it has an entry in the view lists, i.e. when
        ' it is visible on this circle.
        If Me.selectObjectId <> -1 Then
            Dim selectIndex As Integer = Me.viewObjectIndexList.IndexOf(Me.selectObjectId)
            If selectIndex >= 0 Then
                afterp = New Pen(Brushes.Red, 3)
                g.DrawPie(afterp, New Rectangle(cRect.X + 5, cRect.Y + 5, cRect.Width - 10, cRect.Height - 10), getAngleOfDrawing(Me.viewObjectPieParamList(selectIndex).StartAngle), Me.viewObjectPieParamList(selectIndex).AngleSize)

                g.DrawPie(afterp, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4 - 6), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4 - 6), (Me.graphAreaPanel.Width \ 2) + 12, (Me.graphAreaPanel.Height \ 2) + 12), getAngleOfDrawing(Me.viewObjectPieParamList(selectIndex).StartAngle), Me.viewObjectPieParamList(selectIndex).AngleSize)
                afterp.Dispose()
            End If
        End If
        ' The hovered object is outlined in the inverse of its own fill colour on the same two
        ' rings.
        If Me.preSelectObjectId <> -1 Then
            Dim preSelectIndex As Integer = Me.viewObjectIndexList.IndexOf(Me.preSelectObjectId)
            If preSelectIndex > -1 Then
                With Me.eventTimeLine.eventObjectList(Me.viewObjectIndexList(preSelectIndex))
                    afterp = New Pen(Color.FromArgb(255 - .FillColor.R, 255 - .FillColor.G, 255 - .FillColor.B), 3)
                    g.DrawPie(afterp, New Rectangle(cRect.X + 5, cRect.Y + 5, cRect.Width - 10, cRect.Height - 10), getAngleOfDrawing(Me.viewObjectPieParamList(preSelectIndex).StartAngle), Me.viewObjectPieParamList(preSelectIndex).AngleSize)

                    g.DrawPie(afterp, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4 - 6), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4 - 6), (Me.graphAreaPanel.Width \ 2) + 12, (Me.graphAreaPanel.Height \ 2) + 12), getAngleOfDrawing(Me.viewObjectPieParamList(preSelectIndex).StartAngle), Me.viewObjectPieParamList(preSelectIndex).AngleSize)
                    afterp.Dispose()
                End With
            End If
        End If

        ' Range outline: from the first range object's start angle to the last one's end angle; if
        ' the first is not on this circle the wedge starts at 0, if the last is not it runs to
        ' 360, and nothing is drawn when neither is visible.
        If Me.rangeObjectList.Count > 0 Then
            Dim startObj As Object = Me.eventTimeLine.eventObjectList(Me.rangeObjectList(0))
            Dim endObj As Object = Me.eventTimeLine.eventObjectList(Me.rangeObjectList.Count - 1)
            Dim startNum As Integer = Me.viewObjectIndexList.IndexOf(Me.rangeObjectList(0))
            If startNum > -1 Then
                startAngle = Me.viewObjectPieParamList(startNum).StartAngle
            Else
                startAngle = 0
            End If
            Dim endNum = Me.viewObjectIndexList.IndexOf(Me.rangeObjectList(Me.rangeObjectList.Count - 1))
            If endNum > -1 Then
                sweepAngle = Me.viewObjectPieParamList(endNum).EndAngle - startAngle
            Else
                sweepAngle = 360 - startAngle
            End If
            If (startNum = -1 And endNum = -1) = False Then
                afterp = New Pen(Brushes.Blue, 3)
                g.DrawPie(afterp, New Rectangle(cRect.X + 5, cRect.Y + 5, cRect.Width - 10, cRect.Height - 10), getAngleOfDrawing(startAngle), sweepAngle)
                g.DrawPie(afterp, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4 - 6), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4 - 6), (Me.graphAreaPanel.Width \ 2) + 12, (Me.graphAreaPanel.Height \ 2) + 12), getAngleOfDrawing(startAngle), sweepAngle)
                afterp.Dispose()
            End If
        End If

        '範囲選択（ドラッグ中）
        If Me.rangeStart <> -1 And Me.rangeEnd <> -1 Then
            ' Each band end inside the current circle maps to (time - circle start) / ms_width,
            ' and an end outside is pinned to 0 or 360 by drag direction; e.g. circle start 0,
            ' ms_width 10, band 900 to 1800 gives start 90 and sweep 90, while dragging backwards
            ' gives a negative sweep.
            Dim rangeRect As Rectangle = New Rectangle(Math.Min(Me.rangeStart, Me.rangeEnd), 0, Math.Max(Me.rangeStart - Me.rangeEnd, Me.rangeEnd - Me.rangeStart), 1)
            Dim cirRect As Rectangle = New Rectangle(Me.getCircleStartTime(), 0, Me.circleTime, 1)
            If rangeRect.IntersectsWith(cirRect) Then
                If Me.rangeStart > Me.getCircleStartTime() And Me.rangeStart < Me.getCircleStartTime() + Me.circleTime Then
                    startAngle = (Me.rangeStart - Me.getCircleStartTime()) / Me.ms_width
                Else
                    If Me.rangeStart > Me.rangeEnd Then
                        startAngle = 360
                    Else
                        startAngle = 0
                    End If
                End If
                If Me.rangeEnd > Me.getCircleStartTime() And Me.rangeEnd < Me.getCircleStartTime() + Me.circleTime Then
                    sweepAngle = (Me.rangeEnd - Me.getCircleStartTime()) / Me.ms_width - startAngle
                Else
                    If Me.rangeStart > Me.rangeEnd Then
                        sweepAngle = -startAngle
                    Else
                        sweepAngle = 360 - startAngle
                    End If
                End If
                Using rangeBrush As New SolidBrush(Color.FromArgb(48, Color.Blue))
                    g.FillPie(rangeBrush, cRect, getAngleOfDrawing(startAngle), sweepAngle)
                End Using
            End If
        End If

        ' The outer rim is redrawn over the wedge edges and a disc slightly larger than the final
        ' centre disc masks the inner part, leaving the wedges as a ring.
        pn = New Pen(Color.LightGray, If(Me.ctrlMode = 2, 8, 8))

        g.DrawEllipse(pn, cRect)
        pn.Dispose()
        g.FillEllipse(Brushes.LightGray, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4 - 5), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4 - 5), (Me.graphAreaPanel.Width \ 2) + 10, (Me.graphAreaPanel.Height \ 2) + 10))

        ' Mode 2 outlines 15-degree wedges all the way round the rim, while other modes draw a
        ' plain circle.
        If Me.ctrlMode = 2 Then
            sa = 0
            For i = 0 To 24
                g.DrawPie(Pens.Black, New Rectangle(0, 0, Me.graphAreaPanel.Width - 1, Me.graphAreaPanel.Height - 1), sa, 15)
                sa += 15
            Next
        Else
            g.DrawEllipse(Pens.Black, cRect)
        End If

        ' Axes run from the centre to the four edges, heavier in mode 2; small 1-degree wedges
        ' below mark every 30 degrees off the axes.
        pn = New Pen(Color.Black, If(Me.ctrlMode = 2, 5, 2))

        'タイムコード軸
        g.DrawLine(pn, New Point(CInt(Me.graphAreaPanel.Width / 2), CInt(Me.graphAreaPanel.Height / 2)), New Point(CInt(Me.graphAreaPanel.Width / 2), 0))
        g.DrawLine(pn, New Point(CInt(Me.graphAreaPanel.Width / 2), CInt(Me.graphAreaPanel.Height / 2)), New Point(Me.graphAreaPanel.Width, CInt(Me.graphAreaPanel.Height / 2)))
        g.DrawLine(pn, New Point(CInt(Me.graphAreaPanel.Width / 2), CInt(Me.graphAreaPanel.Height / 2)), New Point(CInt(Me.graphAreaPanel.Width / 2), Me.graphAreaPanel.Height))
        g.DrawLine(pn, New Point(CInt(Me.graphAreaPanel.Width / 2), CInt(Me.graphAreaPanel.Height / 2)), New Point(0, CInt(Me.graphAreaPanel.Height / 2)))
        pn.Dispose()

        '4つの目印
        g.FillPie(Brushes.Black, cRect, 30, 1)
        g.FillPie(Brushes.Black, cRect, 60, 1)
        g.FillPie(Brushes.Black, cRect, 120, 1)
        g.FillPie(Brushes.Black, cRect, 150, 1)
        g.FillPie(Brushes.Black, cRect, 210, 1)
        g.FillPie(Brushes.Black, cRect, 240, 1)
        g.FillPie(Brushes.Black, cRect, 300, 1)
        g.FillPie(Brushes.Black, cRect, 330, 1)

        ' シミュレートコードを表示する
        If Me.ctrlMode = 2 AndAlso Me.eventSetting IsNot Nothing Then
            ' The simulation position from eventSetting is drawn as a 1-degree wedge when it falls
            ' in this circle, red over empty time or the inverse of the object's colour over an
            ' object; the counter is passed as an offset because getContaintsViewObject adds the
            ' circle start back.
            With Me.eventSetting
                If .simulateTotalCounter >= circleStartTime And .simulateTotalCounter < circleEndTime Then
                    sb = Brushes.Red
                    obj = getContaintsViewObject(.simulateTotalCounter - circleStartTime)
                    If obj IsNot Nothing Then
                        sb = New SolidBrush(Color.FromArgb(255 - obj.FillColor.R, 255 - obj.FillColor.G, 255 - obj.FillColor.B))
                    End If
                    objSa = (.simulateTotalCounter - Me.getCircleStartTime()) / Me.ms_width

                    g.FillPie(sb, cRect, getAngleOfDrawing(objSa), 1)
                    ' Only a brush created here is disposed; Brushes.Red is a shared system brush.
                    If obj IsNot Nothing Then sb.Dispose()
                End If
            End With
        End If
        '白丸 黒の縁取り
        g.FillEllipse(Brushes.LightGray, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4), Me.graphAreaPanel.Width \ 2, Me.graphAreaPanel.Height \ 2))
        g.DrawEllipse(Pens.Black, New Rectangle(CInt((Me.graphAreaPanel.Width \ 2) - Me.graphAreaPanel.Width / 4), CInt((Me.graphAreaPanel.Height \ 2) - Me.graphAreaPanel.Height / 4), Me.graphAreaPanel.Width \ 2, Me.graphAreaPanel.Height \ 2))
    End Sub

    ''' <summary>
    ''' Draws the time labels around the dial on the surrounding panel. Mode 1 shows the circle's
    ''' end and start above the dial and the half-circle time below it; mode 2 adds a pointer line,
    ''' three triangles and labels for the end and start at the top and the quarter, half and
    ''' three-quarter times at right, bottom and left, scaled by MainForm's windowWidthMag and
    ''' windowHeightMag.
    ''' </summary>
    Private Sub graphAreaBasePanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles graphAreaBasePanel.Paint
        If Me.main Is Nothing Then Return

        ' Both fonts are created on every paint and disposed at the end.
        Dim mojiFont10 As Font = New Font("MS UI Gothic", 12)
        Dim mojiFont12 As Font = New Font("MS UI Gothic", 14)

        Dim g As Graphics = e.Graphics
        Dim ms As String = ""
        g.FillRectangle(Brushes.LightGray, 0, 0, Me.graphAreaBasePanel.Width, Me.graphAreaBasePanel.Height)

        Dim textSize As SizeF
        Dim textWidth As Integer

        If Me.ctrlMode = 1 Then
            ms = timeCodeIntegerToString(Me.getCircleStartTime() + Me.circleTime, Me.eventCtrl.time_punc, "H:m:s", False)
            ms += "/"
            ms += timeCodeIntegerToString(Me.getCircleStartTime(), Me.eventCtrl.time_punc, "H:m:s", False)
            textSize = g.MeasureString(ms, mojiFont10)
            textWidth = textSize.Width
            g.DrawString(ms, mojiFont10, Brushes.Black, (Me.graphAreaBasePanel.Width \ 2) - textWidth / 2, 0)

            ms = ""
            Dim punc_code() As String
            ' getUnitsTimeCodeString returns the time code in parts; here the parts are joined
            ' into one string, while the mode 2 side labels print one part per line.
            punc_code = getUnitsTimeCodeString(Me.getCircleStartTime() + Me.circleTime \ 2, Me.eventCtrl.time_punc, True, "H:m:s:f")
            For i1 As Integer = 0 To (punc_code.Count - 1)
                ms += punc_code(i1)
            Next
            textSize = g.MeasureString(ms, mojiFont10)
            textWidth = textSize.Width
            g.DrawString(ms, mojiFont10, Brushes.Black, (Me.graphAreaBasePanel.Width \ 2) - (textWidth \ 2), Me.graphAreaBasePanel.Height - mojiFont10.Height)

        ElseIf Me.ctrlMode = 2 Then
            Dim pn As Pen = New Pen(Color.Black, 5)

            g.DrawLine(pn, New Point(CInt(Me.graphAreaBasePanel.Width / 2), CInt(Me.graphAreaBasePanel.Height / 2)), New Point(CInt(Me.graphAreaBasePanel.Width / 2), CInt(Me.graphAreaBasePanel.Height / 2 - (Me.graphAreaPanel.Height / 2 + 20 * Me.main.windowHeightMag))))
            g.DrawLine(pn, New Point(CInt(Me.graphAreaBasePanel.Width / 2), CInt(Me.graphAreaBasePanel.Height / 2 - (Me.graphAreaPanel.Height / 2 + 20 * Me.main.windowHeightMag))), New Point(CInt(Me.graphAreaBasePanel.Width / 2 - (40 * Me.main.windowWidthMag)), CInt(Me.graphAreaBasePanel.Height / 2 - (Me.graphAreaPanel.Height / 2 + 60 * Me.main.windowHeightMag))))
            pn.Dispose()
            Dim p(2) As PointF
            p(0).X = (Me.graphAreaBasePanel.Width \ 2) - 7
            p(0).Y = (Me.graphAreaBasePanel.Height \ 2) + (Me.graphAreaPanel.Height \ 2) + 12
            p(1).X = p(0).X + 15
            p(1).Y = p(0).Y
            p(2).X = (Me.graphAreaBasePanel.Width \ 2)
            p(2).Y = (Me.graphAreaBasePanel.Height \ 2) + (Me.graphAreaPanel.Height \ 2)
            g.FillPolygon(Brushes.Black, p)

            p(0).X = (Me.graphAreaBasePanel.Width \ 2) + (Me.graphAreaPanel.Width \ 2)
            p(0).Y = Me.graphAreaBasePanel.Height \ 2
            p(1).X = p(0).X + 15
            p(1).Y = p(0).Y - 6
            p(2).X = p(1).X
            p(2).Y = p(1).Y + 12
            g.FillPolygon(Brushes.Black, p)

            p(0).X = (Me.graphAreaBasePanel.Width \ 2) - (Me.graphAreaPanel.Width \ 2)
            p(0).Y = Me.graphAreaBasePanel.Height \ 2
            p(1).X = p(0).X - 15
            p(1).Y = p(0).Y + 6
            p(2).X = p(1).X
            p(2).Y = p(1).Y - 12
            g.FillPolygon(Brushes.Black, p)

            '4つの目印
            ms = timeCodeIntegerToString(Me.getCircleStartTime() + Me.circleTime, Me.eventCtrl.time_punc, "H:m:s", False)
            textSize = g.MeasureString(ms, mojiFont12)
            textWidth = textSize.Width

            g.DrawString(ms, mojiFont12, Brushes.Black, (Me.graphAreaBasePanel.Width \ 2) - (textWidth + (25 * Me.main.windowWidthMag)), (Me.graphAreaBasePanel.Height \ 2) - ((Me.graphAreaPanel.Height \ 2)) - (50 * Me.main.windowHeightMag))

            ms = timeCodeIntegerToString(Me.getCircleStartTime(), Me.eventCtrl.time_punc, "H:m:s", False)
            textSize = g.MeasureString(ms, mojiFont12)
            textWidth = textSize.Width

            g.DrawString(ms, mojiFont12, Brushes.Black, (Me.graphAreaBasePanel.Width \ 2) - (5 * Me.main.windowWidthMag), (Me.graphAreaBasePanel.Height \ 2) - ((Me.graphAreaPanel.Height \ 2)) - (50 * Me.main.windowHeightMag))

            Dim time_puncStr() As String
            time_puncStr = getUnitsTimeCodeString(CInt(Me.getCircleStartTime() + Me.circleTime / 4), Me.eventCtrl.time_punc, True, "H:m:s:f")

            ' Stacked labels are centred vertically on the dial's horizontal axis, each line
            ' taking the font height plus 3 pixels.
            Dim startStrY As Integer = (mojiFont12.Height + 3) * time_puncStr.Count

            For i = 0 To (time_puncStr.Count - 1)
                g.DrawString(time_puncStr(i), mojiFont12, Brushes.Black, (Me.graphAreaBasePanel.Width \ 2) + (Me.graphAreaPanel.Width \ 2) + 15, (Me.graphAreaBasePanel.Height \ 2) - (startStrY \ 2) + ((mojiFont12.Height + 3) * i))
            Next

            ms = ""
            time_puncStr = getUnitsTimeCodeString(Me.getCircleStartTime() + Me.circleTime \ 2, Me.eventCtrl.time_punc, True, "H:m:s:f")
            For i = 0 To (time_puncStr.Count - 1)
                ms += time_puncStr(i)
            Next
            textSize = g.MeasureString(ms, mojiFont12)
            textWidth = textSize.Width

            g.DrawString(ms, mojiFont12, Brushes.Black, (Me.graphAreaBasePanel.Width \ 2) - (textWidth \ 2), (Me.graphAreaBasePanel.Height \ 2) + (Me.graphAreaPanel.Height \ 2) + 12)

            time_puncStr = getUnitsTimeCodeString(CInt(Me.getCircleStartTime() + Me.circleTime / 4 * 3), Me.eventCtrl.time_punc, True, "H:m:s:f")
            startStrY = (mojiFont12.Height + 3) * time_puncStr.Count
            ' The left label is right-aligned against the dial using the width of its first part.
            textSize = g.MeasureString(time_puncStr(0), mojiFont12)
            textWidth = textSize.Width

            For i = 0 To (time_puncStr.Count - 1)
                g.DrawString(time_puncStr(i), mojiFont12, Brushes.Black, (Me.graphAreaBasePanel.Width \ 2) - (Me.graphAreaPanel.Width \ 2) - 15 - textWidth, (Me.graphAreaBasePanel.Height \ 2) - (startStrY \ 2) + ((mojiFont12.Height + 3) * i))
            Next

        End If

        mojiFont10.Dispose()
        mojiFont12.Dispose()
    End Sub
    ''' <summary>
    ''' Each scroll step is a quarter circle, e.g. position 3 with circleTime 3600 gives 2700. The
    ''' Double product is converted to Integer with rounding to even, so position 3 with circleTime
    ''' 10 gives 7.5 and then 8.
    ''' </summary>
    Public Function getCircleStartTime() As Integer
        Return Me.parrentGraphScrollBarValue * (Me.circleTime / 4)
    End Function
    ''' <summary>
    ''' Same pointer-to-time conversion as MouseMove, for callers that supply their own panel point.
    ''' </summary>
    Public Sub updateIndexOfTimeLine(ByVal pnt As Point)
        Dim currentAngle As Double = getGraphAreaPanelMousePointDeglee(pnt.X, pnt.Y)
        Me.indexOfTimeLine = CInt(Math.Truncate(currentAngle * Me.ms_width))
    End Sub
    ''' <summary>
    ''' Angle of a panel point around the panel centre in degrees: Math.Atan2 with screen y pointing
    ''' down gives radians, and values at or below 0 get 360 added, so a point straight above the
    ''' centre gives -90 + 360 = 270 before ConvAngle is applied with -270. MouseMove treats 0-90
    ''' and 270-360 as the quadrants on either side of the top.
    ''' </summary>
    Public Function getGraphAreaPanelMousePointDeglee(ByVal baseX As Integer, ByVal baseY As Integer)
        Dim randCenterP As Point = New Point(CInt(Me.graphAreaPanel.Width / 2), CInt(Me.graphAreaPanel.Height / 2))
        Dim randCenterX As Integer = CInt(Me.graphAreaPanel.Width / 2)

        Dim p2 As Point = New Point(baseX, baseY)
        Dim randX As Integer = p2.X - randCenterP.X
        Dim randY As Integer = p2.Y - randCenterP.Y
        Dim arcTan As Double = Math.Atan2(randY, randX)

        Dim wortAngle As Double = ConvAngle(arcTan / Math.PI * 180 + If(arcTan <= 0, 360, 0), -270)
        Return wortAngle
    End Function
    '範囲選択情報クリア
    Public Sub clearRangeSelectInfo()
        Me.rangeStart = -1
        Me.rangeEnd = -1
        Me.rangeObjectList.Clear()
    End Sub
    '選択オブジェクト解除
    Public Sub clearSelectInfo()
        Me.selectObjectId = -1
        clearRangeSelectInfo()
    End Sub

    Private Sub EventTimeLineGraphObject_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        updatePanelSize()
    End Sub

    ''' <summary>
    ''' Called from another thread, it re-invokes itself on the UI thread through Invoke. The view
    ''' lists are rebuilt before both panels repaint, so Paint and any hit tests that follow see the
    ''' current object list.
    ''' </summary>
    Public Sub refreshView()
        If Me.InvokeRequired Then
            Dim d As refreshViewDelegate = AddressOf refreshView
            Me.Invoke(d)
        Else
            If Me.eventSetting IsNot Nothing Then
                Me.eventSetting.updatePatternObjectNumLabel()
            End If
            updateViewObjectRectList()
            Me.graphAreaBasePanel.Refresh()
            Me.graphAreaPanel.Refresh()
            '描画処理
        End If
    End Sub

    ''' <summary>
    ''' Mode 2 writes to the dialog's own label, while the other modes go through eventCtrl.
    ''' </summary>
    Private Sub setActiveTimelineLabelText(ByVal str As String)
        If Me.ctrlMode <> 2 Then
            Me.eventCtrl.setActiveTimelineLabelText(str)
        Else
            If Me.eventSetting IsNot Nothing Then
                Me.eventSetting.activeTimelineLabel.Text = str
            End If
        End If
    End Sub
    Private Sub updateEventSettingActiveTimelineLabel()
        If eventSetting IsNot Nothing Then
            eventSetting.activeTimelineLabel.Update()
        End If
    End Sub
    '描画するオブジェクトの中で切り分け表示されるオブジェクトがある場合その情報を作成する
    Public Sub updateViewObjectRectList()
        '現在の周期時間
        Dim startTime As Integer = Me.getCircleStartTime()
        ' Rebuilds the view lists for the circle from getCircleStartTime to that plus circleTime.
        ' Each object gets at most one type 0 entry for its visible part; then, for each loop
        ' group whose last member is this object, repeats of the group are laid end to end after
        ' it up to the next object's start, and the visible repeats become type 1 entries. Angles
        ' are time offsets from the circle start divided by ms_width.
        Dim endTime As Integer = startTime + Me.circleTime

        ' Without a timeline the previous view lists are left as they were.
        If Me.eventTimeLine Is Nothing Then Return

        Dim objStartTime, objEndTime, startOverDurationTime As Integer
        Dim timeRange As Integer
        Dim rect As Rectangle
        Dim drawFlag As Boolean
        Dim drawStartTime As Integer
        Dim drawEndTime As Integer
        Dim objWidth As Integer
        Dim startPos As Integer
        Dim objSa As Integer

        Dim loopList As List(Of List(Of Integer))
        Dim objList As List(Of RdmEventObject)

        Dim i, l As Integer
        Dim d1 As Integer

        Dim pie As PieParam = New PieParam(0, 0)
        loopList = Me.eventTimeLine.eventLoopList
        objList = Me.eventTimeLine.eventObjectList
        Me.viewObjectIndexList.Clear()
        Me.viewObjectPieParamList.Clear()
        Me.viewObjectRectList.Clear()
        Me.viewObjectStartList.Clear()
        Me.viewObjectEndList.Clear()
        Me.viewObjectTypeList.Clear()

        For i = 0 To (Me.eventTimeLine.eventObjectList.Count - 1)
            Dim obj As RdmEventObject = objList(i)
            drawFlag = False

            ' Four visibility cases: inside, entering, leaving, or spanning the circle; e.g.
            ' circle 3600-7200 with ms_width 10 gives 30 to 90 degrees for 3900-4500, 0 to 90 for
            ' 3000-4500, and 300 to 360 for 6600-8000.
            If (obj.StartTime >= startTime) And (obj.EndTime <= endTime) Then
                drawFlag = True
                pie = New PieParam((obj.StartTime - startTime) / Me.ms_width, (obj.EndTime - startTime) / Me.ms_width)
            ElseIf (obj.StartTime <= startTime) And (obj.EndTime >= startTime) And (obj.EndTime <= endTime) Then
                drawFlag = True
                pie = New PieParam(0.0, (obj.EndTime - startTime) / Me.ms_width)
            ElseIf (obj.StartTime >= startTime) And (obj.StartTime <= endTime) And (obj.EndTime >= endTime) Then
                drawFlag = True
                pie = New PieParam((obj.StartTime - startTime) / Me.ms_width, 360)
            ElseIf (obj.StartTime <= startTime) And (obj.EndTime >= endTime) Then
                drawFlag = True
                pie = New PieParam(0, 360)
            Else
                '表示時間外
            End If
            If drawFlag Then
                Me.viewObjectIndexList.Add(i)
                Me.viewObjectPieParamList.Add(pie)
                Me.viewObjectTypeList.Add(0)
            End If

            ' A loop group is handled at its last member. startOverDurationTime is how far the
            ' circle start lies past the group's end, or 0 when the circle starts earlier, and
            ' timeRange is the group's span from the first member's start to the last member's
            ' end.
            For l = 0 To (loopList.Count - 1)
                'オブジェクトがループリストの最後に登録されているか確認
                If loopList(l)(loopList(l).Count - 1) = i Then
                    'ループ開始以前にオブジェクトが表示されなくなるポイントがあるか確認
                    startOverDurationTime = startTime - objList(loopList(l)(loopList(l).Count - 1)).EndTime
                    If startOverDurationTime < 0 Then
                        startOverDurationTime = 0
                    End If

                    timeRange = objList(loopList(l)(loopList(l).Count - 1)).EndTime - objList(loopList(l)(0)).StartTime

                    ' E.g. group end 200, span 200, circle start 1050: overshoot 850, 850 mod 200
                    ' = 50, so drawEndTime is 1000, the start of the repeat containing 1050; when
                    ' the circle starts before the group end, repeats begin at the group's own
                    ' end.
                    drawEndTime = startTime - (startOverDurationTime Mod timeRange)
                    drawStartTime = If(startOverDurationTime = 0, objList(i).EndTime, drawEndTime)

                    ' Repeats stop at the next object's start; after the last object the limit is
                    ' the time code built from 23:59:59 and time_punc - 1.
                    Dim nextEventTime As Integer
                    If i < objList.Count - 1 Then
                        nextEventTime = objList(i + 1).StartTime
                    Else
                        nextEventTime = Common.timeCodeStringToInteger("23:59:59:" & CStr(Me.eventCtrl.time_punc - 1), Me.eventCtrl.time_punc)
                    End If

                    'この時点でループグループの次の周期のオブジェクトを描画する余地が無い場合は次のループグループへ
                    If drawStartTime >= nextEventTime Then Continue For
                    ' d1 is the group's first member, taking the group as the Count consecutive
                    ' indices ending at i; a negative value skips the group.
                    d1 = i - (loopList(l).Count - 1)
                    If d1 <= -1 Then Continue For

                    Dim nowTime As Integer = 0
                    timeRange = 0
                    Dim count1 As Integer = 0
                    Dim betweenEventTime As Integer
                    Dim fn As Boolean = True
                    Dim loopGroupIndex As Integer = 0
                    Dim iCount As Integer = 0
                    ' Each pass places one member, copying its original gap to the previous member
                    ' except for the first member of each cycle, where nowTime is 0; a repeat
                    ' crossing nextEventTime is cut to fit and ends the loop. E.g. members 0-100
                    ' and 150-200, next event 1000, timeline_start 0: repeats at 200-300, 350-400,
                    ' 400-500, 550-600.
                    Do While fn
                        iCount += 1
                        drawFlag = True
                        If nowTime <> 0 Then
                            betweenEventTime = objList(d1 + loopGroupIndex).StartTime - objList(d1 + loopGroupIndex - 1).EndTime
                        Else
                            betweenEventTime = 0
                        End If
                        If (drawStartTime + timeRange + betweenEventTime) >= nextEventTime Then
                            Exit Do
                        End If
                        objWidth = objList(d1 + loopGroupIndex).Duration
                        If (drawStartTime + timeRange + (objWidth + betweenEventTime)) > nextEventTime Then
                            objWidth = nextEventTime - (drawStartTime + timeRange + betweenEventTime)
                            If objWidth < 0 Then objWidth = 0
                            '最後の掃引角を求める
                            fn = False
                        End If
                        ' Repeat times are shifted by eventCtrl.timeline_start before clipping;
                        ' startPos and objSa are offsets from the circle start in time units, and
                        ' 360 * ms_width stands for the circle's end.
                        objStartTime = (drawStartTime + timeRange + betweenEventTime) - Me.eventCtrl.timeline_start
                        objEndTime = objStartTime + objWidth
                        If objStartTime < startTime Then
                            startPos = 0
                            If objEndTime < startTime Then
                                drawFlag = False
                            ElseIf objEndTime < endTime Then
                                objSa = objEndTime - startTime '終了角度の設定をする
                            Else
                                objSa = 360.0 * Me.ms_width
                            End If
                        Else
                            startPos = objStartTime - startTime
                            ' A repeat that starts at or after the circle end stops the loop-group
                            ' scan for this object, since every later repeat starts later still.
                            If objStartTime >= endTime And objEndTime >= endTime Then
                                drawFlag = False
                                Exit For
                            ElseIf objEndTime < endTime Then
                                objSa = objEndTime - startTime '終了角度の設定をする
                            Else
                                objSa = 360.0 * Me.ms_width
                            End If
                        End If
                        If drawFlag = True Then
                            rect = New Rectangle(startPos, 0, objSa - startPos, Me.graphAreaPanel.Height)
                            Me.viewObjectRectList.Add(rect)
                            Me.viewObjectIndexList.Add(d1 + loopGroupIndex)
                            Me.viewObjectStartList.Add(objStartTime)
                            Me.viewObjectEndList.Add(objEndTime)
                            Me.viewObjectPieParamList.Add(New PieParam(startPos / Me.ms_width, objSa / Me.ms_width))
                            Me.viewObjectTypeList.Add(1)
                        End If
                        nowTime = objList(d1 + loopGroupIndex).EndTime
                        timeRange += objWidth + betweenEventTime
                        ' timeRange counts the time used since drawStartTime, so reaching
                        ' nextEventTime also stops the repeats.
                        If timeRange >= nextEventTime Then Exit Do 'ループ閉じ込め
                        loopGroupIndex += 1
                        If loopGroupIndex > loopList(l).Count - 1 Then
                            loopGroupIndex = 0
                            nowTime = 0
                        End If
                        count1 += 1
                    Loop
                End If

                If obj.StartTime < startTime And obj.EndTime > endTime Then
                    '表示範囲を超えて継続されている場合はこれ以上にはなりえないので検証を終了する。
                    Exit For
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Fills the control with the base panel and places the dial inside it: mode 0 uses the full
    ''' height, mode 1 leaves a 20-pixel margin, mode 2 a centred three-quarter-height square (or
    ''' width - 120 by half height when drawGraphShape is 1) to leave room for labels. Mode 2 also
    ''' calls eventSetting.updateContaintsLocation, so eventSetting must be set first.
    ''' </summary>
    Public Sub updatePanelSize()
        Dim sz As Size
        sz = Me.Size

        Select Case Me.ctrlMode
            Case 0
                Me.graphAreaBasePanel.Size = sz
                If Me.drawGraphShape = 1 Then
                    Me.graphAreaPanel.Size = sz
                    Me.graphAreaPanel.Location = New Point(0, 0)
                Else
                    Me.graphAreaPanel.Size = New Size(sz.Height, sz.Height)
                    Me.graphAreaPanel.Location = New Point(CInt((sz.Width / 2) - (Me.graphAreaPanel.Size.Width / 2)), 0)
                End If
                Me.graphAreaBasePanel.Location = New Point(0, 0)
            Case 1
                Me.graphAreaBasePanel.Size = sz
                If Me.drawGraphShape = 1 Then
                    Me.graphAreaPanel.Size = New Size(sz.Width - 40, sz.Height - 40)
                    Me.graphAreaPanel.Location = New Point(20, 20)
                Else
                    Me.graphAreaPanel.Size = New Size(sz.Height - 40, sz.Height - 40)
                    Me.graphAreaPanel.Location = New Point(CInt((sz.Width / 2) - (Me.graphAreaPanel.Size.Width / 2)), 20)
                End If

                Me.graphAreaBasePanel.Location = New Point(0, 0)
            Case 2
                Me.graphAreaBasePanel.Size = sz
                If Me.drawGraphShape = 1 Then
                    Me.graphAreaPanel.Size = New Size(sz.Width - 120, CInt(sz.Height / 2))
                    Me.graphAreaPanel.Location = New Point(CInt((Me.graphAreaBasePanel.Width / 2) - (Me.graphAreaPanel.Width / 2)), CInt((Me.graphAreaBasePanel.Height / 2) - (Me.graphAreaPanel.Height / 2)))
                Else
                    Me.graphAreaPanel.Size = New Size(CInt(sz.Height / 4 * 3), CInt(sz.Height / 4 * 3))
                    Me.graphAreaPanel.Location = New Point(CInt(sz.Width / 2 - Me.graphAreaPanel.Size.Width / 2), CInt((sz.Height / 2) - (Me.graphAreaPanel.Size.Height / 2)))
                End If
                Me.eventSetting.updateContaintsLocation()
        End Select
        Me.refreshView()
    End Sub

    Public Sub setDrawGraphShape(ByVal value As Integer)
        Me.drawGraphShape = value
        updatePanelSize()
    End Sub

    '指定インデックスに表示されているイベントオブジェクトを返す
    Public Function getContaintsViewObject(ByVal index As Integer)
        ' Returns the first type 0 view entry whose object covers circle start + index, using the
        ' half-open span [StartTime, EndTime); loop repeats never match, and Nothing comes back
        ' when no visible object covers the time. The view lists must be current, which
        ' refreshView ensures.
        Dim circleStartTime As Integer
        Dim circleEndTime As Integer
        Dim targetIndex As Integer

        circleStartTime = Me.getCircleStartTime()
        circleEndTime = circleStartTime + Me.circleTime

        targetIndex = Me.getCircleStartTime() + index
        For i = 0 To (Me.viewObjectIndexList.Count - 1)
            With Me.eventTimeLine.eventObjectList(Me.viewObjectIndexList(i))
                If Me.viewObjectTypeList(i) = 0 Then
                    If targetIndex >= .StartTime And targetIndex < .EndTime Then
                        Return Me.eventTimeLine.eventObjectList(Me.viewObjectIndexList(i))
                    End If
                End If
            End With
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only outside mode 2 does this update a property view; mode 2 code calls eventSetting
    ''' directly.
    ''' </summary>
    Public Sub setObjectProperty(ByVal obj As RdmEventObject, ByVal index As Integer)
        If Me.ctrlMode <> 2 Then
            Me.eventCtrl.setEventObjectProperty(obj, index)
        End If

    End Sub
    Public Sub setContentsDrawFlag(ByVal flag As Boolean)
        Me.fContentsRender = flag
    End Sub
    ''' <summary>
    ''' Ends a drag from inside MouseMove as MouseUp would: releases the cursor clip, turns a rubber
    ''' band into a range, and shows or clears properties for grabbed objects. It then sets
    ''' fForcingMouseUp so further moves only track position and the real release returns at once;
    ''' unlike MouseUp it writes no undo record and does no pattern-limit check.
    ''' </summary>
    Private Sub graphAreaPanel_ForcingMouseUp()
        Dim bln_range As Boolean = False
        Dim bln_obj As Boolean = False
        Cursor.Clip = Nothing
        Cursor.Current = Cursors.Default
        If Me.eventTimeLine IsNot Nothing Then
            If Me.fDragging Then
                Dim sx As Integer = System.Math.Min(Me.rangeStart, Me.rangeEnd)
                Dim ex As Integer = System.Math.Max(Me.rangeStart, Me.rangeEnd)
                Me.grabObjectsLength = 0
                If sx > -1 And ex > -1 Then
                    Dim rangeRect As Rectangle = New Rectangle(sx, 0, ex - sx, 10)
                    For i = 0 To Me.eventTimeLine.eventObjectList.Count - 1
                        With Me.eventTimeLine.eventObjectList(i)
                            Dim objRect As Rectangle = New Rectangle(.StartTime, 3, .EndTime - .StartTime, 6)
                            If rangeRect.Contains(objRect) Then
                                Me.rangeObjectList.Add(i)
                            End If
                        End With
                    Next
                End If
            End If
        End If
        Me.fDragging = False
        Me.rangeStart = -1
        Me.rangeEnd = -1
        If Me.grabObjectIdList.Count > 0 Then
            'オブジェクトの移動が確定した場合
            If Me.grabObjectIdList.Count = 1 Then
                Me.eventSetting.setObjectProperty(Me.eventTimeLine.eventObjectList.Item(Me.grabObjectIdList.Item(0)), Me.grabObjectIdList.Item(0))
            Else
                Me.eventSetting.clearObjectProperty()
            End If
        End If
        Me.grabObjectIdList.Clear()
        If Me.rangeStart = Me.rangeEnd Then
            Me.rangeStart = -1
            Me.rangeEnd = -1
        End If
        Me.refreshView()
        Me.fForcingMouseUp = True
    End Sub
    ''' <summary>
    ''' A single selection takes precedence over a range.
    ''' </summary>
    Public Sub runCopyCommand()
        If Me.selectObjectId > -1 Then
            selectCopy() 'オブジェクト単体コピー
        Else
            If Me.rangeObjectList.Count > 0 Then
                rangeCopy() '範囲内コピー
            End If
        End If
    End Sub
    ''' <summary>
    ''' Inserts the clipboard objects at the time under the pointer, circle start plus
    ''' indexOfTimeLine. Nothing is added if any pasted span would overlap an existing object, and
    ''' an insertion that leaves the pattern over its limit is removed again through
    ''' runDeleteCommand without an undo entry. The type 1 undo record holds the new indices, the
    ''' objects, and the loop groups as they were before pasting.
    ''' </summary>
    Public Sub runPasteCommand()
        Dim myIndex As Integer
        Dim eventObject As RdmEventObject
        Dim newObjectIdList As List(Of Int32) = New List(Of Int32)
        Dim newObjList As List(Of Object) = New List(Of Object)
        Dim oldLoopList As List(Of List(Of Integer)) = New List(Of List(Of Integer))
        Dim i As Integer

        If Me.eventCtrl.copyEventObjectList.Count = 0 Then
            '貼り付けするものが無い
            Return
        End If

        'ループ関連自体を復元するUNDO用のオブジェクト作成
        For i = 0 To (eventTimeLine.eventLoopList.Count - 1)
            ' The loop groups are copied list by list into new lists of integers, so the snapshot
            ' does not follow later changes to eventLoopList.
            oldLoopList.Add(New List(Of Integer))
            For ii = 0 To (eventTimeLine.eventLoopList(i).Count - 1)
                oldLoopList(i).Add(eventTimeLine.eventLoopList(i)(ii))
            Next
        Next

        If Me.eventCtrl.copyEventObjectList.Count = 1 Then
            myIndex = Me.getCircleStartTime() + Me.indexOfTimeLine
            ' The single object is placed at the pointer time only if the span from there to there
            ' + Duration is free; the count check with 1 runs before adding, and the one with 0
            ' runs after sorting.
            If Me.eventTimeLine.checkEventObjectTimeIntersects(myIndex, myIndex + Me.eventCtrl.copyEventObjectList.Item(0).Duration, -1) = False Then
                'オブジェクトを移動可能
                eventObject = New RdmEventObject(Me.eventCtrl.copyEventObjectList.Item(0))
                eventObject.StartTime = myIndex
                eventObject.EndTime = myIndex + eventObject.Duration
                If Me.eventTimeLine.isOverPatternNum(1, Nothing) = False Then
                    'オブジェクト数オーバー
                    showOkDialog("", "設定可能な最大数[" + CStr(512) + "]を超えています。")
                    Return
                End If
                Me.eventTimeLine.eventObjectList.Add(eventObject)
                ' After sorting, IndexOf finds the new object's position for the undo record and
                ' for any rollback.
                Me.eventTimeLine.fSort = True
                Me.eventTimeLine.sortEventObjectList()
                newObjectIdList.Add(Me.eventTimeLine.eventObjectList.IndexOf(eventObject))
                If Me.eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                    '貼り付けによる時間軸分割数＞パターン最大設定数
                    showOkDialog("", "設定可能な最大数[" + CStr(512) + "]を超えています。")
                    Me.runDeleteCommand(newObjectIdList, False)
                    Return
                End If

                ' While an undo or redo is running (fRunUnRedo) no new record is added.
                If Me.eventSetting.fRunUnRedo = False Then
                    Dim unredoObj As UnRedoObject = New UnRedoObject()
                    'Undoバッファに削除するオブジェクトの情報を設定する
                    unredoObj.controlType = 1
                    unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventObjectList.IndexOf(eventObject))
                    unredoObj.objectBuffer.Add(eventObject)
                    unredoObj.parameterBuffer.Add(oldLoopList.Count)
                    For i = 0 To (oldLoopList.Count - 1)
                        unredoObj.parameterBuffer.Add(oldLoopList(i).Count)
                        unredoObj.parameterBuffer.AddRange(oldLoopList(i))
                    Next
                    Me.eventSetting.addUndoObject(unredoObj)
                End If
            Else
                showOkDialog("", "貼り付け先にオブジェクトが存在します。")
            End If
        Else
            ' Several objects keep their spacing: each start is the pointer time plus its start
            ' minus the first copied start, e.g. copies at 100, 250 and 400 pasted at 1000 land at
            ' 1000, 1150 and 1300. Every target span is checked before any object is added.
            If Me.eventTimeLine.isOverPatternNum(Me.eventCtrl.copyEventObjectList.Count, Nothing) = False Then
                '貼り付けによる時間軸分割数＞パターン最大設定数
                showOkDialog("", "設定可能な最大数[" + CStr(512) + "]を超えています。")
                Return
            End If

            myIndex = Me.getCircleStartTime() + Me.indexOfTimeLine
            Dim objDuration As Integer = 0
            Dim diffStartTime As Integer = 0
            'オブジェクトが追加されるキャンパス上の領域が既存オブジェクトと重なっていないか確認
            For i = 0 To (Me.eventCtrl.copyEventObjectList.Count - 1)
                diffStartTime += If(i = 0, 0, Me.eventCtrl.copyEventObjectList.Item(i).StartTime - Me.eventCtrl.copyEventObjectList.Item(i - 1).StartTime)
                objDuration = myIndex + diffStartTime
                If Me.eventTimeLine.checkEventObjectTimeIntersects(objDuration, objDuration + Me.eventCtrl.copyEventObjectList.Item(i).Duration, -1) = True Then
                    showOkDialog("", "貼り付け先にオブジェクトが存在します。")
                    Return
                End If
            Next
            diffStartTime = 0
            'オブジェクト追加
            For i = 0 To (Me.eventCtrl.copyEventObjectList.Count - 1)
                diffStartTime += If(i = 0, 0, Me.eventCtrl.copyEventObjectList.Item(i).StartTime - Me.eventCtrl.copyEventObjectList.Item(i - 1).StartTime)
                objDuration = myIndex + diffStartTime
                eventObject = New RdmEventObject(Me.eventCtrl.copyEventObjectList.Item(i))
                eventObject.StartTime = objDuration
                eventObject.EndTime = eventObject.StartTime + eventObject.Duration
                Me.eventTimeLine.eventObjectList.Add(eventObject)
                newObjList.Add(eventObject)
            Next
            Me.eventTimeLine.fSort = True
            Me.eventTimeLine.sortEventObjectList()
            For i = 0 To (newObjList.Count - 1)
                newObjectIdList.Add(Me.eventTimeLine.eventObjectList.IndexOf(newObjList(i)))
            Next
            If Me.eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                '貼り付けによる時間軸分割数＞パターン最大設定数
                showOkDialog("", "設定可能な最大数[" + CStr(512) + "]を超えています。")
                Me.runDeleteCommand(newObjectIdList, False)
                Return
            End If
            If Me.eventSetting.fRunUnRedo = False Then
                Dim unredoObj As UnRedoObject = New UnRedoObject()
                'Undoバッファに削除するオブジェクトの情報を設定する
                unredoObj.controlType = 1
                For i = 0 To (newObjList.Count - 1)
                    unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventObjectList.IndexOf(newObjList(i)))
                Next
                ' For several objects the indices come first, then all the objects, then the loop
                ' snapshot.
                unredoObj.objectBuffer.AddRange(newObjList)
                unredoObj.parameterBuffer.Add(oldLoopList.Count)
                For i = 0 To (oldLoopList.Count - 1)
                    unredoObj.parameterBuffer.Add(oldLoopList(i).Count)
                    unredoObj.parameterBuffer.AddRange(oldLoopList(i))
                Next
                Me.eventSetting.addUndoObject(unredoObj)
            End If
        End If
        ' The list is sorted again and object colours refreshed once the paste is final.
        Me.eventTimeLine.fSort = True
        Me.eventTimeLine.sortEventObjectList()
        Me.eventTimeLine.updateEventObjectColor()
        Me.refreshView()
    End Sub
    '削除対象のオブジェクトが単体か範囲指定の場合で動作が異なる
    Public Sub runDeleteCommand(Optional ByVal removeList As List(Of Integer) = Nothing, Optional ByVal fAddUndo As Boolean = True)
        ' Deletes the objects in removeList, or the current range when it is Nothing; with one
        ' entry or none, a single object (from the list, or selectObjectId) is deleted instead.
        ' The pattern limit is checked with the to-be-removed indices excluded before anything is
        ' removed, and the type 2 undo record holds indices, objects and a loop snapshot; fAddUndo
        ' False lets paste roll back without an entry.
        Dim bln_obj As Boolean = False
        Dim unRedoObj As UnRedoObject
        Dim i As Integer

        Dim removeObjectList As List(Of Int32) = New List(Of Int32)
        If removeList Is Nothing Then
            removeObjectList.AddRange(Me.rangeObjectList)
        Else
            removeObjectList.AddRange(removeList)
        End If

        unRedoObj = New UnRedoObject()
        unRedoObj.controlType = 2

        If removeObjectList.Count > 1 Then
            ' Indices are recorded and removed from highest to lowest so each removal leaves the
            ' lower indices still pointing at the right objects.
            For i = removeObjectList.Count - 1 To 0 Step -1
                unRedoObj.parameterBuffer.Add(removeObjectList.Item(i))
                unRedoObj.objectBuffer.Add(Me.eventTimeLine.eventObjectList.Item(removeObjectList.Item(i)))
            Next

            'ループ情報のバックアップ
            unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count)
            For i = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i).Count)
                unRedoObj.parameterBuffer.AddRange((Me.eventTimeLine.eventLoopList(i)))
            Next
            ' When the check fails, nothing is removed and the method returns before the selection
            ' and range are cleared.
            If Me.eventTimeLine.isOverPatternNum(0, New List(Of Int32)(removeObjectList)) = False Then
                '貼り付けによる時間軸分割数＞パターン最大設定数
                showOkDialog("", "オブジェクトを削除する事により設定可能な最大数[" + CStr(512) + "]を超える為削除出来ませんでした。")
                Return
            End If
            For i = removeObjectList.Count - 1 To 0 Step -1
                Me.eventTimeLine.removeEventObject(removeObjectList.Item(i), False, False)
            Next
            If fAddUndo Then
                Me.eventSetting.addUndoObject(unRedoObj)
            End If
        Else
            ' A list with exactly one index replaces the current selection; with an empty list the
            ' existing selectObjectId, if any, is what gets deleted.
            If removeObjectList.Count = 1 Then
                Me.selectObjectId = removeObjectList.Item(0)
            End If
            If Me.selectObjectId > -1 Then


                unRedoObj.parameterBuffer.Add(Me.selectObjectId)
                unRedoObj.objectBuffer.Add(Me.eventTimeLine.eventObjectList.Item(Me.selectObjectId))

                'ループ情報のバックアップ
                unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count)
                For i = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                    unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i).Count)
                    unRedoObj.parameterBuffer.AddRange((Me.eventTimeLine.eventLoopList(i)))
                Next

                If Me.eventTimeLine.isOverPatternNum(0, New List(Of Int32)(New Int32() {Me.selectObjectId})) = False Then
                    '貼り付けによる時間軸分割数＞パターン最大設定数
                    showOkDialog("", "オブジェクトを削除する事により設定可能な最大数[" + CStr(512) + "]を超える為削除出来ませんでした。")
                    Return
                End If

                Me.eventTimeLine.removeEventObject(Me.selectObjectId, True, False)
                If fAddUndo Then
                    Me.eventSetting.addUndoObject(unRedoObj)
                End If
            End If
        End If
        Me.clearRangeSelectInfo()
        Me.selectObjectId = -1
        Me.preSelectObjectId = -1
        Me.eventSetting.EventObjectPropertyControl.clearObjectProperty()
        Me.eventTimeLine.fSort = True
        Me.eventTimeLine.sortEventObjectList()
        If Me.eventTimeLine IsNot Nothing Then
            Me.eventTimeLine.isOverPatternNum(0, Nothing)
        End If
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' When the menu closes with the pointer still over the panel, the next MouseDown is swallowed
    ''' so the dismissing click does not act on the dial; closing elsewhere leaves the flag unset.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles graphAreaPanelContextMenuStrip.Closed
        Dim con As Control = Me.graphAreaPanel
        '右クリックの途中フォーカスが外れた場合動作を抑制する
        If con.ClientRectangle.Contains(con.PointToClient(Cursor.Position)) Then
            Me.closeContextMenu = True
        End If
    End Sub

    ''' <summary>
    ''' The menu opens only in mode 2. Copy and the start-time item need a selected object or a
    ''' range, and Paste needs a non-empty eventCtrl.copyEventObjectList.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles graphAreaPanelContextMenuStrip.Opening
        If Me.ctrlMode <> 2 Then
            e.Cancel = True
            Return
        End If

        'すべて無効にしておく
        Me.graphAreaPanelContextMenuStrip_Copy.Enabled = False
        Me.graphAreaPanelContextMenuStrip_Copy.Enabled = False
        Me.graphAreaPanelContextMenuStrip_Paste.Enabled = False
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = False


        If Me.selectObjectId >= 0 Then
            Me.graphAreaPanelContextMenuStrip_Copy.Enabled = True
            Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = True
        End If
        If Me.rangeObjectList.Count > 0 Then
            Me.graphAreaPanelContextMenuStrip_Copy.Enabled = True
            Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = True
        End If

        If Me.eventCtrl.copyEventObjectList.Count > 0 Then
            Me.graphAreaPanelContextMenuStrip_Paste.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Without a range the single selection is copied; selectCopy does nothing when nothing is
    ''' selected.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_Copy.Click
        If Me.rangeObjectList.Count = 0 Then
            selectCopy()
        Else
            rangeCopy()
        End If

    End Sub

    ''' <summary>
    ''' Fills eventCtrl's clipboard with the range objects in range order; paste later places them
    ''' by the differences of their start times.
    ''' </summary>
    Private Sub rangeCopy()
        Dim i As Integer
        Dim maxTime As Integer = 0
        Me.eventCtrl.copyEventObjectList.Clear()
        For i = 0 To (Me.rangeObjectList.Count - 1)
            Me.eventCtrl.copyEventObjectList.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i)))
        Next
        ' The copied length spans from the first range object's start to the last one's end.
        Me.eventCtrl.copyDuration = Me.eventTimeLine.eventObjectList(Me.rangeObjectList(Me.rangeObjectList.Count - 1)).EndTime - Me.eventTimeLine.eventObjectList(Me.rangeObjectList(0)).StartTime
    End Sub

    ''' <summary>
    ''' copyDuration is left unchanged when a single object is copied.
    ''' </summary>
    Private Sub selectCopy()
        If Me.selectObjectId = -1 Then
            Return
        End If
        Me.eventCtrl.copyEventObjectList.Clear()
        Me.eventCtrl.copyEventObjectList.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId))
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_Paste.Click
        Me.runPasteCommand()
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_Delete.Click
        runDeleteCommand()
    End Sub

    ''' <summary>
    ''' A range becomes one loop group; without a range, the selected object becomes a one-member
    ''' group.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_ObjectLoop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.rangeObjectList.Count = 0 Then
            selectObjectLoop()
        Else
            rangeObjectLoop()
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, removes the first loop group that contains the selected object. The type
    ''' 6 undo record stores the group's position, size and members; nothing happens when the object
    ''' belongs to no group.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_LoopRelease_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myLoopIndex As Integer
        Dim i As Integer
        Dim unRedoObj As UnRedoObject = New UnRedoObject()
        If Common.showOkCancelDialog("", "選択されているオブジェクトが登録されているループグループを削除します。" + vbCrLf + "宜しいですか？") = DialogResult.Cancel Then
            Return
        End If
        myLoopIndex = -1
        For i = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
            If Me.eventTimeLine.eventLoopList(i).IndexOf(Me.selectObjectId) > -1 Then
                myLoopIndex = i
                Exit For
            End If
        Next
        If myLoopIndex = -1 Then Return
        unRedoObj.controlType = 6
        unRedoObj.parameterBuffer.Add(myLoopIndex)
        unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(myLoopIndex).Count)
        unRedoObj.parameterBuffer.AddRange(Me.eventTimeLine.eventLoopList(myLoopIndex))
        Me.eventSetting.addUndoObject(unRedoObj)

        Me.eventTimeLine.eventLoopList.RemoveAt(myLoopIndex)
        If Me.eventTimeLine IsNot Nothing Then
            Me.eventTimeLine.isOverPatternNum(0, Nothing)
        End If
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Refuses when the selected object already belongs to any group. The new group is appended,
    ''' then removed again if the pattern limit is exceeded; otherwise a type 5 undo record with the
    ''' group's index, size and members is added.
    ''' </summary>
    Private Sub selectObjectLoop()
        Dim registEnabled As Boolean
        Dim unRedoObj As UnRedoObject = New UnRedoObject()
        Dim selectedObjectList As List(Of Int32) = New List(Of Int32)
        Dim i, j As Integer
        registEnabled = True
        selectedObjectList.Add(Me.selectObjectId)

        For i = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
            For j = 0 To (Me.eventTimeLine.eventLoopList(i).Count - 1)
                If selectedObjectList.IndexOf(Me.eventTimeLine.eventLoopList(i)(j)) > -1 Then
                    '既にループ登録されているオブジェクトが含まれている場合未処理
                    registEnabled = False
                    Exit For
                End If
            Next
            If registEnabled = False Then
                Exit For
            End If
        Next
        If registEnabled Then
            Me.eventTimeLine.eventLoopList.Add(New List(Of Int32))
            For i = 0 To (selectedObjectList.Count - 1)
                Me.eventTimeLine.eventLoopList(Me.eventTimeLine.eventLoopList.Count - 1).Add(selectedObjectList(i))
            Next
            unRedoObj.controlType = 5
            unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count - 1)
            unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(Me.eventTimeLine.eventLoopList.Count - 1).Count)
            unRedoObj.parameterBuffer.AddRange(selectedObjectList)
            If Me.eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                '設定可能なループ回数を超えていたら未処理
                showOkDialog("", "設定可能な最大数[" + CStr(512) + "]を超えています。")
                Me.eventTimeLine.eventLoopList.RemoveAt(Me.eventTimeLine.eventLoopList.Count - 1)
                Return
            End If

            Me.eventSetting.addUndoObject(unRedoObj)
        Else
            'すでにループ登録されているオブジェクトが含まれている
            showOkDialog("", "すでにループ登録されているオブジェクトが含まれています。")
        End If
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Same as selectObjectLoop for every range index: a single member already in a group blocks
    ''' the whole range.
    ''' </summary>
    Private Sub rangeObjectLoop()
        Dim focusEnd As Integer
        Dim focusStart As Integer
        Dim i, j As Integer
        Dim registEnabled As Boolean
        focusStart = Math.Min(Me.rangeStart, Me.rangeEnd)
        focusEnd = Math.Max(Me.rangeStart, Me.rangeEnd)
        registEnabled = True

        Dim unRedoObj As UnRedoObject = New UnRedoObject()

        For i = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
            For j = 0 To (Me.eventTimeLine.eventLoopList(i).Count - 1)
                If Me.rangeObjectList.IndexOf(Me.eventTimeLine.eventLoopList(i)(j)) > -1 Then
                    '既にループ登録されているオブジェクトが含まれている場合未処理
                    registEnabled = False
                    Exit For
                End If
            Next
            If registEnabled = False Then
                Exit For
            End If
        Next

        If registEnabled Then
            Me.eventTimeLine.eventLoopList.Add(New List(Of Int32))
            For i = 0 To (Me.rangeObjectList.Count - 1)
                Me.eventTimeLine.eventLoopList(Me.eventTimeLine.eventLoopList.Count - 1).Add(Me.rangeObjectList(i))
            Next
            unRedoObj.controlType = 5
            unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count - 1)
            unRedoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(Me.eventTimeLine.eventLoopList.Count - 1).Count)
            unRedoObj.parameterBuffer.AddRange(Me.rangeObjectList)

            If Me.eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                '設定可能なループ回数を超えていたら未処理
                showOkDialog("", "設定可能な最大数[" + CStr(512) + "]を超えています。")
                Me.eventTimeLine.eventLoopList.RemoveAt(Me.eventTimeLine.eventLoopList.Count - 1)
                Return
            End If
            Me.eventSetting.addUndoObject(unRedoObj)
        Else
            'すでにループ登録されているオブジェクトが含まれている
            showOkDialog("", "すでにループ登録されているオブジェクトが含まれています。")
        End If
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Moves the selection or range to a start time typed into ObjectStartTimeSettingWindow,
    ''' keeping the range's internal spacing. Loop groups made entirely of the moved objects are
    ''' taken out first and rebuilt with post-sort indices, and allObjList translates the undo
    ''' record's indices after sorting. If the result exceeds the pattern limit,
    ''' eventSetting.runUndo(False) is called and the record is not added.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_SetSelectObjectStartTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Click
        Dim gap As Integer = 0
        Dim newStartTime As Integer
        Dim beforStartTimeList As List(Of Integer) = New List(Of Integer)
        Dim allObjList As List(Of Object) = New List(Of Object)

        Dim objectInLoopGroup As List(Of Object) = New List(Of Object)

        Dim objectDuration As Integer
        Dim unredoObj As UnRedoObject = New UnRedoObject()
        Using setTimeCodeDlg As ObjectStartTimeSettingWindow = New ObjectStartTimeSettingWindow()
            setTimeCodeDlg.setTimePunc(Me.eventCtrl.time_punc)

            Dim flag As Boolean
            Dim searchObjectId As Integer
            Dim fn As Boolean
            Dim j1, i1, i2 As Integer
            ' allObjList keeps the pre-move order, so an old index can be mapped back to its
            ' object after the list is re-sorted.
            For i = 0 To (Me.eventTimeLine.eventObjectList.Count - 1)
                allObjList.Add(Me.eventTimeLine.eventObjectList(i))
            Next

            unredoObj.controlType = 4
            If Me.rangeObjectList.Count = 0 Then
                beforStartTimeList.Add(Me.eventTimeLine.eventObjectList.Item(Me.selectObjectId).StartTime)
                unredoObj.objectBuffer.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId))
                unredoObj.parameterBuffer.Add(Me.selectObjectId)
                unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId).StartTime)
                unredoObj.parameterBuffer.Add(0)
                unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId).EndTime)
                unredoObj.parameterBuffer.Add(0)
                unredoObj.parameterBuffer.Add(0)
                unredoObj.parameterBuffer.Add(0)

                'ループ情報のバックアップ
                unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count)
                For i1 = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                    unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i1).Count)
                    For i2 = 0 To (Me.eventTimeLine.eventLoopList(i1).Count - 1)
                        unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i1)(i2))
                    Next
                Next

                setTimeCodeDlg.setTimeCode(Me.eventTimeLine.eventObjectList(Me.selectObjectId).StartTime)
                setTimeCodeDlg.setObjectLength(Me.eventTimeLine.eventObjectList(Me.selectObjectId).Duration)
                If setTimeCodeDlg.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If
                ' A group consisting of only the selected object is taken out during the move; j1
                ' still holds its slot when the overlap check fails, so it is reinserted there.
                For j1 = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                    If Me.eventTimeLine.eventLoopList(j1).Count = 1 _
                        AndAlso Me.eventTimeLine.eventLoopList(j1)(0) = Me.selectObjectId Then

                        objectInLoopGroup.Add(Me.eventTimeLine.eventObjectList(Me.selectObjectId))
                        Me.eventTimeLine.eventLoopList.RemoveAt(j1)
                        Exit For
                    End If
                Next
                ' Passing the object's own index excludes it from the overlap test.
                If Me.eventTimeLine.checkEventObjectTimeIntersects(setTimeCodeDlg.getTimeCode, setTimeCodeDlg.getTimeCode + Me.eventTimeLine.eventObjectList(Me.selectObjectId).Duration, Me.selectObjectId) = True Then
                    '時間が重なっているオブジェクトが存在する場合
                    showOkDialog("", "指定した時間は他のオブジェクトと重なります。")
                    If objectInLoopGroup.Count > 0 Then
                        Me.eventTimeLine.eventLoopList.Insert(j1, New List(Of Integer)(New Integer() {Me.selectObjectId}))
                    End If
                    Return
                End If
                Me.eventTimeLine.eventObjectList.Item(Me.selectObjectId).StartTime = setTimeCodeDlg.getTimeCode
                Me.eventTimeLine.eventObjectList.Item(Me.selectObjectId).EndTime = setTimeCodeDlg.getTimeCode + Me.eventTimeLine.eventObjectList.Item(Me.selectObjectId).Duration
                ' Offsets +2 and +4 of the single seven-entry block receive the new start and end.
                unredoObj.parameterBuffer.Item(2) = Me.eventTimeLine.eventObjectList(Me.selectObjectId).StartTime
                unredoObj.parameterBuffer.Item(4) = Me.eventTimeLine.eventObjectList(Me.selectObjectId).EndTime
            Else
                '範囲移動時のUNDO要求バッファー組み立て
                For i1 = 0 To (Me.rangeObjectList.Count - 1)
                    unredoObj.objectBuffer.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i1)))
                    unredoObj.parameterBuffer.Add(Me.rangeObjectList(i1))
                    unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i1)).StartTime)
                    unredoObj.parameterBuffer.Add(0)
                    unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i1)).EndTime)
                    unredoObj.parameterBuffer.Add(0)
                    unredoObj.parameterBuffer.Add(0)
                    unredoObj.parameterBuffer.Add(0)
                Next

                'ループ情報のバックアップ
                unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList.Count)
                For i1 = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                    unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i1).Count)
                    For i2 = 0 To (Me.eventTimeLine.eventLoopList(i1).Count - 1)
                        unredoObj.parameterBuffer.Add(Me.eventTimeLine.eventLoopList(i1)(i2))
                    Next
                Next

                objectDuration = Me.eventTimeLine.eventObjectList(Me.rangeObjectList(Me.rangeObjectList.Count - 1)).EndTime - Me.eventTimeLine.eventObjectList(Me.rangeObjectList(0)).StartTime
                setTimeCodeDlg.setTimeCode(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(0)).StartTime)
                setTimeCodeDlg.setObjectLength(objectDuration)

                For i1 = 0 To (Me.rangeObjectList.Count - 1)
                    beforStartTimeList.Add(Me.eventTimeLine.eventObjectList(Me.rangeObjectList(i1)).StartTime)
                Next
                If setTimeCodeDlg.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If

                ' The whole block, from the new start to the new start plus the span, is checked
                ' with the range objects themselves excluded.
                If Me.eventTimeLine.checkEventObjectTimeIntersects(setTimeCodeDlg.getTimeCode, setTimeCodeDlg.getTimeCode + objectDuration, Me.rangeObjectList.ToArray) = True Then
                    '時間が重なっているオブジェクトが存在する場合
                    showOkDialog("", "指定した時間は他のオブジェクトと重なります。")
                    Return
                End If

                ' Only the first group whose members all lie in the range is taken out; groups
                ' that overlap the range only partly stay in place.
                For i1 = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                    flag = True
                    For i2 = 0 To (Me.eventTimeLine.eventLoopList(i1).Count - 1)
                        If Me.rangeObjectList.IndexOf(Me.eventTimeLine.eventLoopList(i1)(i2)) = -1 Then
                            flag = False
                        End If
                    Next
                    If flag Then
                        For i2 = 0 To (Me.eventTimeLine.eventLoopList(i1).Count - 1)
                            objectInLoopGroup.Add(Me.eventTimeLine.eventObjectList(Me.eventTimeLine.eventLoopList(i1)(i2)))
                        Next
                        Me.eventTimeLine.eventLoopList.RemoveAt(i1)
                        Exit For
                    End If
                Next


                ' Each object keeps its original offset from the first, as gap sums consecutive
                ' differences of the saved starts; e.g. 100, 180 and 300 moved to 1000 become
                ' 1000, 1080 and 1200. The new values go into the block at 7 * i1.
                gap = 0
                For i1 = 0 To (Me.rangeObjectList.Count - 1)
                    gap += If(i1 = 0, 0, beforStartTimeList(i1) - beforStartTimeList(i1 - 1))
                    newStartTime = setTimeCodeDlg.getTimeCode + gap
                    Me.eventTimeLine.eventObjectList.Item(Me.rangeObjectList(i1)).StartTime = newStartTime
                    Me.eventTimeLine.eventObjectList.Item(Me.rangeObjectList(i1)).EndTime = newStartTime + Me.eventTimeLine.eventObjectList.Item(Me.rangeObjectList(i1)).Duration
                    unredoObj.parameterBuffer.Item(7 * i1 + 2) = Me.eventTimeLine.eventObjectList.Item(Me.rangeObjectList(i1)).StartTime
                    unredoObj.parameterBuffer.Item(7 * i1 + 4) = Me.eventTimeLine.eventObjectList.Item(Me.rangeObjectList(i1)).EndTime
                Next
            End If

            Me.eventTimeLine.fSort = True
            Me.eventTimeLine.sortEventObjectList()
            ' Indices change with the sort: if an existing group already holds all remembered
            ' objects at their new indices, fn stays True; otherwise a new group is built from
            ' those indices. fn is False when nothing was remembered, and the Count test then
            ' skips the rebuild.
            If objectInLoopGroup.Count > 0 Then
                For i1 = 0 To (Me.eventTimeLine.eventLoopList.Count - 1)
                    fn = True
                    For i2 = 0 To (objectInLoopGroup.Count - 1)
                        searchObjectId = Me.eventTimeLine.eventLoopList(i1).IndexOf(Me.eventTimeLine.eventObjectList.IndexOf(objectInLoopGroup(i2)))
                        If searchObjectId = -1 Then
                            fn = False
                            Exit For
                        End If
                    Next
                    If fn Then
                        Exit For
                    End If
                Next
            End If
            If fn = False Then
                If objectInLoopGroup.Count > 0 Then
                    Me.eventTimeLine.eventLoopList.Add(New List(Of Integer))
                    For i1 = 0 To (objectInLoopGroup.Count - 1)
                        Me.eventTimeLine.eventLoopList(Me.eventTimeLine.eventLoopList.Count - 1).Add(Me.eventTimeLine.eventObjectList.IndexOf(objectInLoopGroup(i1)))
                    Next
                End If
            End If
            ' Each block's index entry is rewritten from the pre-move index to the object's index
            ' after sorting.
            If Me.rangeObjectList.Count > 0 Then
                For i1 = 0 To (Me.rangeObjectList.Count - 1)
                    unredoObj.parameterBuffer.Item(7 * i1 + 0) = Me.eventTimeLine.eventObjectList.IndexOf(allObjList(unredoObj.parameterBuffer(7 * i1 + 0)))
                Next
            Else
                unredoObj.parameterBuffer.Item(0) = Me.eventTimeLine.eventObjectList.IndexOf(allObjList(unredoObj.parameterBuffer(0)))
            End If
            ' An over-limit result calls eventSetting.runUndo(False) and returns before unredoObj
            ' is added.
            If Me.eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                '設定可能なループ回数を超えていたら未処理
                showOkDialog("", "オブジェクトが移動する事により設定可能な最大数[" + CStr(512) + "]を超えます。")
                Me.eventSetting.runUndo(False)
                Return
            End If
            Me.eventSetting.addUndoObject(unredoObj)
            Me.refreshView()
        End Using
    End Sub
End Class
