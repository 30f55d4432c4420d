''' <summary>
''' Draws an event timeline as a circular dial and lets the user select, drag, copy, paste, delete
''' and loop its event objects with the mouse and a context menu. One turn of the dial covers
''' circleTime time units starting at getCircleStartTime, and a pointer angle in degrees times
''' ms_width gives a time offset. updateViewObjectRectList rebuilds parallel view lists from
''' eventTimeLine, which the Paint handlers and hit tests then read, and refreshView always rebuilds
''' them before repainting. MouseDown starts a grab or range drag, MouseMove moves or extends it,
''' and MouseUp or graphAreaPanel_ForcingMouseUp ends it and records undo data; ctrlMode decides
''' whether eventCtrl or eventSetting receives labels, scroll changes and property updates.
''' </summary>
Public Class EventTimeLineGraphObject

    ''' <summary>
    ''' Host form set through setMain. graphAreaBasePanel_Paint returns early while it is Nothing,
    ''' and the mode-0 double-click passes it and its scroll bar maximum to the settings dialog.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Gate for graphAreaPanel_Paint: while False the dial panel is left unpainted. It is set only
    ''' through setContentsDrawFlag.
    ''' </summary>
    Private fContentsRender As Boolean

    Public eventTimeLine As EventTimeLine
    Public eventCtrl As EventControl
    Public eventSetting As EventTimeLineSetting

    ''' <summary>
    ''' Index into eventTimeLine.eventObjectList of the single selected object, or -1 for none. It
    ''' gets the red outline on paint and is what copy, loop, delete and start-time commands act on
    ''' when no range is picked.
    ''' </summary>
    Public selectObjectId As Integer

    ''' <summary>
    ''' Display mode set by the host. 2 enables the context menu and routes labels, scrolling and
    ''' markers to eventSetting; 1 and 0 route them to eventCtrl, and 0 only tracks the pointer and
    ''' opens the settings dialog on a double-click.
    ''' </summary>
    Private ctrlMode As Integer
    ''' <summary>
    ''' Time units covered by one full turn of the dial; one scroll step is a quarter of it.
    ''' </summary>
    Private circleTime As Integer
    ''' <summary>
    ''' Time units per degree of dial angle: angle * ms_width gives a time offset, and time /
    ''' ms_width gives a drawing angle.
    ''' </summary>
    Private ms_width As Double

    ''' <summary>
    ''' Scroll position in quarter-turn steps, copied from the owning scroll bar; getCircleStartTime
    ''' multiplies it by circleTime / 4.
    ''' </summary>
    Public parrentGraphScrollBarValue As Integer
    ''' <summary>
    ''' Maximum of the owning scroll bar, used by MouseMove to stop a drag from wrapping forward
    ''' past the last page.
    ''' </summary>
    Public parrentGraphScrollBarMaxinum As Integer

    Public num_punc As Integer
    Private simulateMagnification As Double

    Public Sub New()

        InitializeComponent()
        selectObjectId = -1

    End Sub
    ''' <summary>
    ''' Set when the context menu closes with the pointer still over the panel, so that the click
    ''' which dismissed the menu is ignored by the next MouseDown, which also resets it.
    ''' </summary>
    Private closeContextMenu As Boolean
    ''' <summary>
    ''' Attaches the context menu and clears the tooltip, the hover index, the selection and the
    ''' forced-mouse-up flag, so the first MouseMove starts from a clean state.
    ''' </summary>
    Private Sub EventTimeLineGraphObject_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        graphAreaPanel.ContextMenuStrip = graphAreaPanelContextMenuStrip
        selectObjectId = -1

        graphAreaToolTip.SetToolTip(graphAreaPanel, "")
        preSelectObjectId = -1
        fForcingMouseUp = False
        selectObjectId = -1
    End Sub

    Public Sub setMain(_main As MainForm)
        main = _main
    End Sub

    Public Function getMs_width() As Double
        Return ms_width
    End Function

    Public Sub setMs_width(setNum As Double)
        ms_width = setNum
    End Sub

    Public Sub setNum_punc(setNum As Integer)
        num_punc = setNum
    End Sub

    Public Sub setSimulateMagnification(setNum As Integer)
        simulateMagnification = setNum
    End Sub

    ''' <summary>
    ''' A mode change also lays the panels out again, because each mode sizes and places the dial
    ''' differently.
    ''' </summary>
    Public Sub setCtrlMode(setNum As Integer)
        ctrlMode = setNum
        ' The menu is enabled only in mode 2; the Opening handler also cancels it in every other
        ' mode.
        graphAreaPanelContextMenuStrip.Enabled = (ctrlMode = 2)

        updatePanelSize()
    End Sub

    ''' <summary>
    ''' Stores the page and its maximum without repainting; callers follow with refreshView, as the
    ''' settings-dialog path in MouseDown does.
    ''' </summary>
    Public Sub setGraphScrollBarValue(setNum As Integer, max As Integer)

        parrentGraphScrollBarValue = setNum
        parrentGraphScrollBarMaxinum = max

    End Sub

    Public Function getCircleTime() As Integer
        Return circleTime
    End Function

    Public Sub setCircleTime(value As Integer)
        Me.circleTime = value
    End Sub

    Private mouseDownPoint As PointF
    ''' <summary>
    ''' Pointer position of the current move. MouseMove may overwrite its X with the panel centre to
    ''' pin the angle while handling a wrap.
    ''' </summary>
    Private mouseMovePoint As PointF

    Dim beforMousePoint As Point = New Point()

    ''' <summary>
    ''' Time offset and angle from the previous MouseMove. A value of -1, set on MouseLeave, keeps
    ''' the wrap and paging checks from treating a re-entry at another point as a crossing.
    ''' </summary>
    Dim beforIndexOfTimeLine As Integer
    Dim beforMousePointAngle As Double

    ''' <summary>
    ''' Indexes of objects picked by a rubber band or a Ctrl-click, in ascending list order. Paint,
    ''' copy, loop, start-time and delete treat the first and last entries as the ends of the range.
    ''' </summary>
    Public rangeObjectList As New List(Of Integer)
    ''' <summary>
    ''' Pointer time as an offset from the circle start, refreshed by every MouseMove. MouseDown and
    ''' runPasteCommand read this stored value instead of recomputing it from their own event
    ''' location.
    ''' </summary>
    Public indexOfTimeLine As Integer

    ''' <summary>
    ''' Set after a forced mouse-up ends a drag in the middle of a move. Until the next real MouseUp
    ''' clears it, moves only record the pointer position, so the ended drag cannot resume.
    ''' </summary>
    Dim fForcingMouseUp As Boolean
    ''' <summary>
    ''' True while a rubber band is being drawn; MouseUp turns rangeStart..rangeEnd into
    ''' rangeObjectList and clears it.
    ''' </summary>
    Public fDragging As Boolean
    ''' <summary>
    ''' Absolute times of the rubber-band anchor and its moving end, -1 when inactive. They may be
    ''' in either order, so readers take Math.Min and Math.Max.
    ''' </summary>
    Public rangeStart As Integer
    Public rangeEnd As Integer

    ''' <summary>
    ''' With 1 the dial panel fills the control's rectangle; any other value keeps it square and
    ''' centred.
    ''' </summary>
    Public drawGraphShape As Integer

    ''' <summary>
    ''' Indexes of the objects moved by the current grab, in list order; empty when no grab is
    ''' active.
    ''' </summary>
    Public grabObjectIdList As New List(Of Integer)
    ''' <summary>
    ''' Time the pointer moved since the previous MouseMove, added to every grabbed object's start.
    ''' </summary>
    Dim grabMoveNum As Double
    ''' <summary>
    ''' Absolute pointer time at the last grab update; it is reset on every move so grabMoveNum
    ''' stays a per-move delta.
    ''' </summary>
    Dim grabTime As Integer
    Dim fromOutside As Boolean
    Dim grabEndTime As Boolean
    Dim grabEndDir As Integer
    Dim grabObjectsLength As Integer

    ''' <summary>
    ''' View cache rebuilt by updateViewObjectRectList. viewObjectIndexList, viewObjectPieParamList
    ''' and viewObjectTypeList get one entry per drawn piece and stay index-aligned (type 0 is an
    ''' object itself, type 1 a loop repetition); the rect, start and end lists get entries only for
    ''' type 1 pieces, so their indexes do not line up with the other three.
    ''' </summary>
    Private viewObjectRectList As New List(Of Rectangle)
    Private viewObjectIndexList As New List(Of Integer)
    Private viewObjectStartList As New List(Of Integer)
    Private viewObjectEndList As New List(Of Integer)
    Public viewObjectPieParamList As New List(Of PieParam)

    Private viewObjectTypeList As New List(Of Integer)
    ''' <summary>
    ''' Object under the pointer, outlined on paint, or -1. It is cleared when it equals the
    ''' selected object so that object is not outlined twice.
    ''' </summary>
    Private preSelectObjectId As Integer

    ''' <summary>
    ''' Undo record built at MouseDown with the grabbed objects' times before the move; MouseUp
    ''' fills in the after-values and submits it only when a time actually changed.
    ''' </summary>
    Public mouseHistoryObject As UnRedoObject
    ''' <summary>
    ''' Start times of the grabbed or selected objects at MouseDown, in grab order, used by MouseUp
    ''' to restore them when a mode-2 move is rejected.
    ''' </summary>
    Private beforeStartTimeList As New List(Of Integer)

    ''' <summary>
    ''' Resets the tracking values to -1 so re-entering the panel at another point is not read as a
    ''' wrap or page crossing, and shows a zero time in the active-timeline label.
    ''' </summary>
    Private Sub graphAreaPanel_MouseLeave(sender As Object, e As EventArgs) Handles graphAreaPanel.MouseLeave
        beforMousePointAngle = -1
        beforIndexOfTimeLine = -1
        fForcingMouseUp = False

        Dim fEightMode As Boolean = False
        If eventCtrl IsNot Nothing Then
            fEightMode = (eventCtrl.dayAcrossMode = DayAcrossMode.EIGHT)
        End If

        ' A time precision of 10 gives a one-digit fraction, with a different zero text in EIGHT
        ' day-across mode; any other precision uses a two-digit fraction.
        setActiveTimelineLabelText(If(eventCtrl.time_punc = 10, If(fEightMode, "08:00:00.0", "00:00:00.0"), "00:00:00.00"))
    End Sub

    ''' <summary>
    ''' Converts the pointer to a time offset. Outside mode 0 it then guards against wrapping past
    ''' the first or last page while dragging, updates the hover tooltip, pages the scroll bar a
    ''' full turn when the pointer jumps between the first and last quarter of the dial, and either
    ''' sets Alt simulation points, moves grabbed objects or extends the rubber band. The end saves
    ''' this position for the next call and repaints through the host for the mode.
    ''' </summary>
    Private Sub graphAreaPanel_MouseMove(sender As Object, e As MouseEventArgs) Handles graphAreaPanel.MouseMove
        Dim nextObject As Object
        Dim baseTime As Integer
        Dim firstTime As Integer
        Dim prevObject As Object
        Dim timeDiff As Integer
        Dim moveNum As Double
        Dim fForcing As Boolean
        Dim fToolTip As Boolean
        Dim fUpdateGrabTime As Boolean
        Dim angle As Double
        Dim cursorPoint As Point
        Dim panelRect As Rectangle
        Dim hoverObject As EventObject
        Dim msWidth As Double = ms_width
        Dim halfMsWidth As Double = ms_width / 2

        cursorPoint = graphAreaPanel.PointToClient(Cursor.Position)
        fUpdateGrabTime = True
        moveNum = 0
        fForcing = False

        mouseMovePoint = e.Location
        ' Example: an angle of 90.75 degrees with ms_width 10 gives an offset of 907 after
        ' truncation.
        angle = getGraphAreaPanelMousePointDeglee(CInt(mouseMovePoint.X), CInt(mouseMovePoint.Y))
        indexOfTimeLine = CInt(Math.Truncate(angle * ms_width))

        ' Mode 0 only shows the time under the pointer; it never hovers, drags or pages.
        If ctrlMode = 0 Then
            setActiveTimelineLabelText(Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + indexOfTimeLine), eventCtrl.time_punc, "H:m:s:f", eventCtrl.time_punc = 30))
            refreshView()
            Return
        End If

        Dim toolTipText As String
        Dim containsObject As Object
        Dim screenPoint As PointF
        Dim clipRect As Rectangle

        ' After a forced mouse-up, moves only record the position until the real MouseUp clears
        ' the flag.
        If fForcingMouseUp Then
            beforIndexOfTimeLine = indexOfTimeLine
            beforMousePointAngle = angle
            beforMousePoint.X = e.Location.X
            beforMousePoint.Y = e.Location.Y
            Return
        End If

        ' Wrap guard while dragging or grabbing. On page 0 a forward jump of more than a quarter
        ' turn has no earlier page to go to, and on the last page a backward jump of that size has
        ' no later page; in either case the angle is recomputed with X on the panel's vertical
        ' centre line and fForcing ends the drag after this move. Example: circleTime 3600 on page
        ' 0, an offset jumping from 50 to 3500 exceeds 900.
        If (fDragging Or grabObjectIdList.Count > 0) AndAlso beforIndexOfTimeLine > -1 Then
            If parrentGraphScrollBarValue = 0 Then
                If indexOfTimeLine > beforIndexOfTimeLine Then
                    If Math.Abs(beforIndexOfTimeLine - indexOfTimeLine) > circleTime / 4 Then
                        mouseMovePoint.X = graphAreaPanel.Width / 2
                        angle = getGraphAreaPanelMousePointDeglee(CInt(mouseMovePoint.X), CInt(mouseMovePoint.Y))
                        indexOfTimeLine = CInt(Math.Truncate(angle * ms_width))
                        fForcing = True
                    End If
                End If
            ElseIf parrentGraphScrollBarValue = parrentGraphScrollBarMaxinum AndAlso indexOfTimeLine < beforIndexOfTimeLine AndAlso Math.Abs(indexOfTimeLine - beforIndexOfTimeLine) > circleTime / 4 Then
                mouseMovePoint.X = graphAreaPanel.Width / 2 - 1
                angle = getGraphAreaPanelMousePointDeglee(CInt(mouseMovePoint.X), CInt(mouseMovePoint.Y))
                indexOfTimeLine = CInt(Math.Truncate(angle * ms_width))
                fForcing = True
            End If
        End If

        setActiveTimelineLabelText(Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + indexOfTimeLine), eventCtrl.time_punc, "H:m:s:f", eventCtrl.time_punc = 30))

        ' Hover lookup only finds objects' own pieces (type 0), never loop repetitions; the
        ' tooltip shows the object's name and its start and end in display time.
        hoverObject = getContaintsViewObject(indexOfTimeLine)
        fToolTip = False

        If hoverObject IsNot Nothing Then
            toolTipText = "パターン名:" & hoverObject.Name & vbCrLf
            toolTipText = toolTipText & "スタート:" & Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(hoverObject.StartTime), eventCtrl.time_punc, "H:m:s:f", False) & vbCrLf
            toolTipText = toolTipText & "　エンド:" & Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(hoverObject.EndTime), eventCtrl.time_punc, "H:m:s:f", False)
            graphAreaToolTip.SetToolTip(graphAreaPanel, toolTipText)
            fToolTip = True
        End If

        If Not fToolTip Then
            graphAreaToolTip.SetToolTip(graphAreaPanel, "")
        End If

        ' Paging by four quarter-turn steps moves one whole circle. Going from the 0-90 degree
        ' band to the 270-360 band steps back, the reverse steps forward, clamped to 0 and to the
        ' bar's Maximum. Example: value 10 going back becomes 6, value 3 becomes 0.
        If grabObjectIdList.Count > 0 Or fDragging Or My.Computer.Keyboard.AltKeyDown Then
            If beforMousePointAngle >= 0 And beforMousePointAngle <= 90 Then
                If angle >= 270 And angle <= 360 Then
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
                    ElseIf ctrlMode = 1 AndAlso eventCtrl IsNot Nothing Then
                        ' In mode 1 eventCtrl owns the scroll bar, and its
                        ' updateGraphScrollBarValue is called to apply the new value;
                        ' parrentGraphScrollBarValue is not written in this branch.
                        If eventCtrl.graphScrollBar.Value > 4 Then
                            eventCtrl.graphScrollBar.Value -= 4
                        Else
                            eventCtrl.graphScrollBar.Value = 0
                        End If
                        eventCtrl.updateGraphScrollBarValue()
                    End If
                End If
            ElseIf (beforMousePointAngle >= 270 And beforMousePointAngle <= 360) AndAlso (angle >= 0 And angle <= 90) Then
                If ctrlMode = 2 Then
                    If eventSetting IsNot Nothing Then
                        If eventSetting.graphScrollBar.Value < eventSetting.graphScrollBar.Maximum - 4 Then
                            eventSetting.graphScrollBar.Value += 4
                        Else
                            eventSetting.graphScrollBar.Value = eventSetting.graphScrollBar.Maximum
                        End If
                        parrentGraphScrollBarValue = eventSetting.graphScrollBar.Value
                        eventSetting.graphScrollBar.Update()
                        refreshView()
                    End If
                ElseIf ctrlMode = 1 AndAlso eventCtrl IsNot Nothing Then
                    If eventCtrl.graphScrollBar.Value < eventCtrl.graphScrollBar.Maximum - 4 Then
                        eventCtrl.graphScrollBar.Value += 4
                    Else
                        eventCtrl.graphScrollBar.Value = eventCtrl.graphScrollBar.Maximum
                    End If
                    eventCtrl.updateGraphScrollBarValue()
                End If
            End If
        End If

        ' With Alt held in mode 1, moving with the left button keeps placing the simulation A
        ' point at the pointer time (and resets the running counter to it), and with the right
        ' button the B point, provided the matching panel button is on; no objects are moved.
        If My.Computer.Keyboard.AltKeyDown Then
            If ctrlMode = 1 Then
                If eventCtrl IsNot Nothing Then
                    Dim eventCtrlObj As EventControl = eventCtrl

                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        If eventCtrlObj.SimulationControlPanel.getAbuttonStatus() Then
                            eventCtrlObj.simulate_A_point = getCircleStartTime() + indexOfTimeLine
                            eventCtrlObj.simulateTotalCounter = eventCtrlObj.simulate_A_point
                        End If
                    ElseIf e.Button = Windows.Forms.MouseButtons.Right AndAlso eventCtrlObj.SimulationControlPanel.getBbuttonStatus() Then
                        ' The panel's own context menu is replaced by an empty strip so releasing
                        ' the right button does not open it; MouseDown does the same.
                        If graphAreaPanel.ContextMenuStrip Is graphAreaPanelContextMenuStrip Then graphAreaPanel.ContextMenuStrip = New ContextMenuStrip()
                        eventCtrlObj.simulate_B_point = getCircleStartTime() + indexOfTimeLine
                    End If

                    eventCtrlObj = Nothing
                End If
            End If
        Else
            ' Grab move, applied only while the pointer is inside the panel. Each grabbed object
            ' is shifted by grabMoveNum, then the group is pushed back so it overlaps neither the
            ' object before the first grabbed index nor the one after the last, and stays within
            ' 0..eventCtrl.timeline_len where there is no such neighbour.
            If grabObjectIdList.Count > 0 Then
                cursorPoint = graphAreaPanel.PointToClient(Cursor.Position)
                panelRect = New Rectangle(0, 0, graphAreaPanel.Width, graphAreaPanel.Height)

                If panelRect.Contains(cursorPoint) Then
                    ' Delta since the previous move. Example: grabTime 1000 and pointer time 1030
                    ' give 30.
                    grabMoveNum = getCircleStartTime() + indexOfTimeLine - grabTime

                    If Not fromOutside Then
                        For i As Integer = 0 To grabObjectIdList.Count - 1
                            With eventTimeLine.eventObjectList(grabObjectIdList(i))
                                .StartTime = .StartTime + grabMoveNum
                                .EndTime = .StartTime + .Duration
                            End With
                        Next

                        prevObject = Nothing
                        nextObject = Nothing

                        ' The neighbours are the objects at the index just before the first
                        ' grabbed entry and just after the last grabbed entry.
                        If grabObjectIdList(0) - 1 >= 0 Then
                            prevObject = eventTimeLine.eventObjectList(grabObjectIdList(0) - 1)
                        End If

                        If grabObjectIdList(grabObjectIdList.Count - 1) + 1 <= eventTimeLine.eventObjectList.Count - 1 Then
                            nextObject = eventTimeLine.eventObjectList(grabObjectIdList(grabObjectIdList.Count - 1) + 1)
                        End If

                        ' Overlap with the previous object: the first grabbed object snaps to
                        ' prevObject.EndTime and each later one keeps its offset from the first
                        ' object's moved start. Example: moved starts 90 and 140 with the previous
                        ' end at 120 become 120 and 170.
                        If prevObject IsNot Nothing Then
                            If eventTimeLine.eventObjectList(grabObjectIdList(0)).StartTime < prevObject.EndTime Then
                                firstTime = eventTimeLine.eventObjectList(grabObjectIdList(0)).StartTime
                                baseTime = prevObject.EndTime
                                timeDiff = 0

                                For i As Integer = 0 To grabObjectIdList.Count - 1
                                    With eventTimeLine.eventObjectList(grabObjectIdList(i))
                                        If i > 0 Then
                                            timeDiff = .StartTime - firstTime
                                        End If
                                        .StartTime = baseTime + timeDiff
                                        .EndTime = .StartTime + .Duration
                                    End With
                                Next
                            End If
                        ElseIf eventTimeLine.eventObjectList(grabObjectIdList(0)).StartTime < 0 Then
                            ' With no previous object the same snap uses 0, so the group cannot
                            ' start before time 0.
                            firstTime = eventTimeLine.eventObjectList(grabObjectIdList(0)).StartTime
                            baseTime = 0
                            timeDiff = 0

                            For i As Integer = 0 To grabObjectIdList.Count - 1
                                With eventTimeLine.eventObjectList(grabObjectIdList(i))
                                    If i > 0 Then
                                        timeDiff = .StartTime - firstTime
                                    End If
                                    .StartTime = baseTime + timeDiff
                                    .EndTime = .StartTime + .Duration
                                End With
                            Next
                        End If

                        ' Overlap with the next object is resolved from the last grabbed object
                        ' backwards: its end snaps to nextObject.StartTime and earlier ones keep
                        ' their distance from the last object's moved end, floored at 0. Example:
                        ' moved ends 400 and 520 with the next start at 500 become 380 and 500.
                        If nextObject IsNot Nothing Then
                            If eventTimeLine.eventObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime > nextObject.StartTime Then
                                firstTime = eventTimeLine.eventObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime
                                baseTime = nextObject.StartTime
                                timeDiff = 0

                                For i As Integer = grabObjectIdList.Count - 1 To 0 Step -1
                                    With eventTimeLine.eventObjectList(grabObjectIdList(i))
                                        If i < grabObjectIdList.Count - 1 Then
                                            timeDiff = firstTime - .EndTime
                                        End If
                                        .EndTime = Math.Max(0, baseTime - timeDiff)
                                        .StartTime = Math.Max(0, .EndTime - .Duration)
                                    End With
                                Next
                            End If
                        ElseIf eventTimeLine.eventObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime > eventCtrl.timeline_len Then
                            ' With no next object, the last end is held at eventCtrl.timeline_len
                            ' the same way, without the floor at 0.
                            firstTime = eventTimeLine.eventObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime
                            baseTime = eventCtrl.timeline_len
                            timeDiff = 0

                            For i As Integer = grabObjectIdList.Count - 1 To 0 Step -1
                                With eventTimeLine.eventObjectList(grabObjectIdList(i))
                                    If i < grabObjectIdList.Count - 1 Then
                                        timeDiff = firstTime - .EndTime
                                    End If
                                    .EndTime = baseTime - timeDiff
                                    .StartTime = .EndTime - .Duration
                                End With
                            Next
                        End If

                        ' While a group moves, the label shows the first grabbed object's start
                        ' instead of the pointer time.
                        setActiveTimelineLabelText(Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(eventTimeLine.eventObjectList(grabObjectIdList(0)).StartTime), eventCtrl.time_punc, "H:m:s:f", eventCtrl.time_punc = 30))
                    End If
                End If

                ' Resetting grabTime on every move, even outside the panel, keeps grabMoveNum a
                ' per-move delta, so motion made outside the panel is not replayed when the
                ' pointer comes back.
                If fUpdateGrabTime Then
                    grabTime = getCircleStartTime() + indexOfTimeLine
                End If
            Else
                ' Rubber band: the cursor is confined to the panel's screen rectangle and rangeEnd
                ' follows the pointer time; rangeStart was set at MouseDown.
                If fDragging Then
                    screenPoint = graphAreaPanel.PointToScreen(New Point(0, 0))
                    clipRect = New Rectangle(CInt(screenPoint.X), CInt(screenPoint.Y), graphAreaPanel.Width, graphAreaPanel.Height)
                    Me.Cursor.Clip = clipRect

                    rangeEnd = getCircleStartTime() + indexOfTimeLine
                    refreshView()
                End If

                ' Hover index for paint; it stays -1 over empty space and when the hovered object
                ' is already selected.
                containsObject = getContaintsViewObject(indexOfTimeLine)
                preSelectObjectId = -1

                If containsObject IsNot Nothing Then
                    preSelectObjectId = eventTimeLine.eventObjectList.IndexOf(DirectCast(containsObject, EventObject))
                    If preSelectObjectId = selectObjectId Then
                        preSelectObjectId = -1
                    End If
                End If
            End If
        End If

        ' Saved for the next call's wrap and paging checks.
        beforIndexOfTimeLine = indexOfTimeLine
        beforMousePointAngle = angle
        beforMousePoint.X = e.Location.X
        beforMousePoint.Y = e.Location.Y

        ' The forced mouse-up runs only after the position is saved, so later moves compare
        ' against the pinned position.
        If fForcing Then
            graphAreaPanel_ForcingMouseUp()
        End If

        ' The property grid is refreshed on each move so it follows the times being dragged.
        If eventSetting IsNot Nothing Then
            eventSetting.EventObjectPropertyControl.updateGridView()
        End If

        ' Mode 2 repaints itself directly; other modes ask eventCtrl.refreshView(False) instead.
        If ctrlMode = 2 Then
            refreshView()
        Else
            eventCtrl.refreshView(False)
        End If

        updateEventSettingActiveTimelineLabel()
    End Sub

    ''' <summary>
    ''' Ends a grab or rubber band. It releases the cursor clip, turns the band into
    ''' rangeObjectList, passes property and undo data to eventSetting, rolls back a mode-2
    ''' non-right-button move that fails isOverPatternNum, then rebuilds the primary object list and
    ''' repaints. A pending forced mouse-up absorbs this call instead.
    ''' </summary>
    Private Sub graphAreaPanel_MouseUp(sender As Object, e As MouseEventArgs) Handles graphAreaPanel.MouseUp
        Dim fChangeValue As Boolean = False
        Dim fObjectTimeChange As Boolean
        Dim fIntersects As Boolean = False
        fObjectTimeChange = False

        If fForcingMouseUp Then
            fForcingMouseUp = False
            Return
        End If

        ' The clip set at MouseDown or during the rubber band is released first, so an early
        ' return later cannot leave the cursor trapped.
        Me.Cursor.Clip = Nothing
        Me.Cursor.Current = Cursors.Default

        Dim bufferIndex As Integer
        Dim selectRect As Rectangle
        Dim start As Integer
        Dim ends As Integer

        If eventTimeLine IsNot Nothing Then
            If fDragging Then
                start = Math.Min(rangeStart, rangeEnd)
                ends = Math.Max(rangeStart, rangeEnd)

                grabObjectsLength = 0

                If start > -1 And ends > -1 Then
                    ' Band and objects are compared as rectangles with fixed vertical extents
                    ' (0-10 and 3-9), so Contains reduces to a time-interval test: an object is
                    ' picked only when it lies wholly inside [start, ends]. Example: a band
                    ' 100-300 picks an object 120-300 but not one at 90-150.
                    selectRect = New Rectangle(start, 0, ends - start, 10)
                    Dim objectRect As Rectangle

                    For i As Integer = 0 To eventTimeLine.eventObjectList.Count - 1
                        With eventTimeLine.eventObjectList(i)
                            objectRect = New Rectangle(.StartTime, 3, .EndTime - .StartTime, 6)
                            If selectRect.Contains(objectRect) Then
                                ' Indexes are appended to what rangeObjectList already holds;
                                ' MouseDown clears it when a new band starts.
                                rangeObjectList.Add(i)
                            End If
                        End With
                    Next
                End If
            End If
        End If

        fDragging = False
        rangeStart = -1
        rangeEnd = -1

        ' The property panel shows a lone grabbed object and is cleared for a group.
        If grabObjectIdList.Count > 0 Then
            If grabObjectIdList.Count = 1 Then
                eventSetting.setObjectProperty(eventTimeLine.eventObjectList(grabObjectIdList(0)), grabObjectIdList(0))
            Else
                eventSetting.clearObjectProperty()
            End If

            ' Each grabbed object has a seven-slot record in parameterBuffer, written at MouseDown
            ' in grab order: index, start before, start after, end before, end after, then two
            ' zeros. Slots +1 and +3 hold the before-values compared here.
            bufferIndex = 0
            For i As Integer = 0 To grabObjectIdList.Count - 1
                With eventTimeLine.eventObjectList(grabObjectIdList(i))
                    If .StartTime <> mouseHistoryObject.parameterBuffer(bufferIndex + 1) Then
                        fObjectTimeChange = True
                        Exit For
                    End If
                    If .EndTime <> mouseHistoryObject.parameterBuffer(bufferIndex + 3) Then
                        fObjectTimeChange = True
                        Exit For
                    End If
                End With
                bufferIndex += 7
            Next

            ' Slots +2 and +4 receive the after-values and +6 is reset to 0 before the record is
            ' submitted.
            If fObjectTimeChange Then
                bufferIndex = 0
                For i As Integer = 0 To grabObjectIdList.Count - 1
                    mouseHistoryObject.parameterBuffer(bufferIndex + 2) = eventTimeLine.eventObjectList(grabObjectIdList(i)).StartTime
                    mouseHistoryObject.parameterBuffer(bufferIndex + 4) = eventTimeLine.eventObjectList(grabObjectIdList(i)).EndTime
                    mouseHistoryObject.parameterBuffer(bufferIndex + 6) = 0
                    bufferIndex += 7
                Next

                ' The record is submitted unless this is a mode-2 release with a button other than
                ' Right; in that case it is submitted only when isOverPatternNum(0, Nothing)
                ' returns True.
                If Not (ctrlMode = 2 And Not (e.Button = Windows.Forms.MouseButtons.Right)) OrElse eventTimeLine.isOverPatternNum(0, Nothing) Then
                    eventSetting.addUndoObject(mouseHistoryObject)
                End If
            End If
        End If

        If rangeStart = rangeEnd Then
            rangeStart = -1
            rangeEnd = -1
        End If

        ' A mode-2 non-right release that fails isOverPatternNum shows a warning quoting 512 and
        ' is rolled back: the selected object, or each grabbed object, gets its start from
        ' beforeStartTimeList and its end from that start plus Duration.
        If (ctrlMode = 2 And Not (e.Button = Windows.Forms.MouseButtons.Right)) AndAlso eventTimeLine.isOverPatternNum(0, Nothing) = False Then
            Common.showOkDialog("", "ループサイズが変更されたことにより設定可能な最大数[" & CStr(512) & "]を超えています。")

            If grabObjectIdList.Count = 0 And Not (selectObjectId = -1) Then
                eventTimeLine.eventObjectList(selectObjectId).StartTime = beforeStartTimeList(0)
                eventTimeLine.eventObjectList(selectObjectId).EndTime = beforeStartTimeList(0) + eventTimeLine.eventObjectList(selectObjectId).Duration
            Else
                For i As Integer = 0 To grabObjectIdList.Count - 1
                    With eventTimeLine.eventObjectList(grabObjectIdList(i))
                        .StartTime = beforeStartTimeList(i)
                        .EndTime = .StartTime + .Duration
                    End With
                Next
            End If
        End If

        ' The primary object list is rebuilt after every release, as it is at the start of
        ' MouseDown.
        If eventTimeLine IsNot Nothing Then
            eventTimeLine.createPrimaryObjectList()
        End If

        If eventSetting IsNot Nothing Then
            eventSetting.updatePatternObjectNumLabel()
        End If

        ' Clearing the grab list ends the move, so later MouseMove calls take the hover or
        ' rubber-band path.
        grabObjectIdList.Clear()
        refreshView()
    End Sub

    ''' <summary>
    ''' Paints in layers: background disc, one pie per cached view piece, selection, hover and range
    ''' outlines, the translucent rubber band, frame, sector and axis marks, simulation markers, and
    ''' last a light-grey disc over the centre that leaves a ring. Cached angles pass through
    ''' Common.getAngleOfDrawing before each GDI+ call.
    ''' </summary>
    Private Sub graphAreaPanel_Paint(sender As Object, e As PaintEventArgs) Handles graphAreaPanel.Paint
        If Not fContentsRender Then
            Return
        End If

        Dim sweepAngle As Single
        Dim markBrush As SolidBrush
        Dim framePen As Pen
        Dim outerRect As Rectangle
        Dim innerRect As Rectangle
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        Dim viewIndex As Integer
        Dim pieMargin As Integer
        Dim edgePen As Pen
        Dim startAngle As Single
        Dim axisPen As Pen
        Dim graphEndTime As Integer
        Dim graphRect As Rectangle
        Dim graphStartTime As Integer
        Dim msWidth As Double = ms_width

        graphRect = New Rectangle(0, 0, graphAreaPanel.Width - 1, graphAreaPanel.Height - 1)
        outerRect = New Rectangle(CInt((graphAreaPanel.Width >> 1) - (graphAreaPanel.Width / 4 + 20)), CInt((graphAreaPanel.Height >> 1) - (graphAreaPanel.Height / 4 + 20)), (graphAreaPanel.Width >> 1) + 40, (graphAreaPanel.Height >> 1) + 40)
        innerRect = New Rectangle(CInt((graphAreaPanel.Width >> 1) - (graphAreaPanel.Width / 4 + 15)), CInt((graphAreaPanel.Height >> 1) - (graphAreaPanel.Height / 4 + 13)), (graphAreaPanel.Width >> 1) + 30, (graphAreaPanel.Height >> 1) + 26)

        graphStartTime = getCircleStartTime()
        graphEndTime = graphStartTime + circleTime

        ' Loop repetitions (type 1) are inset by this margin, so they draw as a narrower ring than
        ' the objects themselves.
        pieMargin = If(ctrlMode = 2, 20, 10)

        Dim lastObject As Object
        Dim lastViewIndex As Integer
        Dim firstObject As Object
        Dim firstViewIndex As Integer
        Dim rangeRect As Rectangle
        Dim circleRect As Rectangle

        ' If the cache names an index past the end of the object list, as after objects are
        ' removed before the next rebuild, this paint draws nothing.
        For i = 0 To viewObjectIndexList.Count - 1
            If viewObjectIndexList(i) > eventTimeLine.eventObjectList.Count - 1 Then
                Return
            End If
        Next

        g.FillRectangle(Brushes.LightGray, 0, 0, graphAreaPanel.Width, graphAreaPanel.Height)
        g.FillEllipse(Brushes.LightGray, 0, 0, graphAreaPanel.Width - 1, graphAreaPanel.Height - 1)
        g.FillEllipse(Brushes.DarkGray, 4, 4, graphAreaPanel.Width - 9, graphAreaPanel.Height - 9)

        Dim currentObject As EventObject

        ' The loop runs over viewObjectPieParamList but also indexes viewObjectIndexList and
        ' viewObjectTypeList, relying on the three being appended together.
        For i = 0 To viewObjectPieParamList.Count - 1
            currentObject = eventTimeLine.eventObjectList(viewObjectIndexList(i))

            If viewObjectTypeList(i) = 1 Then
                Using pieBrush As New SolidBrush(currentObject.FillColor)
                    g.FillPie(pieBrush, New Rectangle(graphRect.X + pieMargin, graphRect.Y + pieMargin, graphRect.Width - (pieMargin << 1), graphRect.Height - (pieMargin << 1)), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                End Using

                If ctrlMode = 2 Then
                    ' In mode 2 each piece gets a 3-pixel outline in the inverse of its fill
                    ' colour, on an outer and an inner ring around the band. Example: fill (200,
                    ' 50, 0) gives an outline of (55, 205, 255).
                    edgePen = New Pen(Color.FromArgb(255 - currentObject.FillColor.R, 255 - currentObject.FillColor.G, 255 - currentObject.FillColor.B), 3.0F)
                    g.DrawPie(edgePen, New Rectangle(graphRect.X + 5, graphRect.Y + 5, graphRect.Width - 10, graphRect.Height - 10), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    g.DrawPie(edgePen, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4 - 6), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4 - 6), (graphAreaPanel.Width >> 1) + 12, (graphAreaPanel.Height >> 1) + 12), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    edgePen.Dispose()
                End If
            Else
                Using pieBrush As New SolidBrush(currentObject.FillColor)
                    g.FillPie(pieBrush, graphRect, Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                End Using

                If ctrlMode = 2 Then
                    edgePen = New Pen(Color.FromArgb(255 - currentObject.FillColor.R, 255 - currentObject.FillColor.G, 255 - currentObject.FillColor.B), 3.0F)
                    g.DrawPie(edgePen, New Rectangle(graphRect.X + 5, graphRect.Y + 5, graphRect.Width - 10, graphRect.Height - 10), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    g.DrawPie(edgePen, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4 - 6), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4 - 6), (graphAreaPanel.Width >> 1) + 12, (graphAreaPanel.Height >> 1) + 12), Common.getAngleOfDrawing(viewObjectPieParamList(i).StartAngle), viewObjectPieParamList(i).AngleSize)
                    edgePen.Dispose()
                End If
            End If

            currentObject = Nothing
        Next

        ' Selection and hover outlines need a cached piece for the index on this page; IndexOf
        ' returns the first one, which is the object's own piece when it is visible and otherwise
        ' its first repetition.
        If selectObjectId <> -1 Then
            viewIndex = viewObjectIndexList.IndexOf(selectObjectId)

            If viewIndex >= 0 Then
                edgePen = New Pen(Brushes.Red, 3.0F)
                g.DrawPie(edgePen, New Rectangle(graphRect.X + 5, graphRect.Y + 5, graphRect.Width - 10, graphRect.Height - 10), Common.getAngleOfDrawing(viewObjectPieParamList(viewIndex).StartAngle), viewObjectPieParamList(viewIndex).AngleSize)
                g.DrawPie(edgePen, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4 - 6), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4 - 6), (graphAreaPanel.Width >> 1) + 12, (graphAreaPanel.Height >> 1) + 12), Common.getAngleOfDrawing(viewObjectPieParamList(viewIndex).StartAngle), viewObjectPieParamList(viewIndex).AngleSize)
                edgePen.Dispose()
            End If
        End If

        If preSelectObjectId <> -1 Then
            viewIndex = viewObjectIndexList.IndexOf(preSelectObjectId)

            If viewIndex > -1 Then
                Dim preSelectObject As EventObject = eventTimeLine.eventObjectList(viewObjectIndexList(viewIndex))
                edgePen = New Pen(Color.FromArgb(255 - preSelectObject.FillColor.R, 255 - preSelectObject.FillColor.G, 255 - preSelectObject.FillColor.B), 3.0F)
                g.DrawPie(edgePen, New Rectangle(graphRect.X + 5, graphRect.Y + 5, graphRect.Width - 10, graphRect.Height - 10), Common.getAngleOfDrawing(viewObjectPieParamList(viewIndex).StartAngle), viewObjectPieParamList(viewIndex).AngleSize)
                g.DrawPie(edgePen, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4 - 6), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4 - 6), (graphAreaPanel.Width >> 1) + 12, (graphAreaPanel.Height >> 1) + 12), Common.getAngleOfDrawing(viewObjectPieParamList(viewIndex).StartAngle), viewObjectPieParamList(viewIndex).AngleSize)
                edgePen.Dispose()
                preSelectObject = Nothing
            End If
        End If

        ' The range outline runs from the first range object's start angle to the last one's end
        ' angle; an end without a cached piece on this page is drawn from 0 or up to 360, and
        ' nothing is drawn when both ends lack one.
        If rangeObjectList.Count > 0 Then
            firstObject = eventTimeLine.eventObjectList(rangeObjectList(0))
            lastObject = eventTimeLine.eventObjectList(rangeObjectList.Count - 1)

            firstViewIndex = viewObjectIndexList.IndexOf(rangeObjectList(0))

            If firstViewIndex > -1 Then
                startAngle = viewObjectPieParamList(firstViewIndex).StartAngle
            Else
                startAngle = 0
            End If

            lastViewIndex = viewObjectIndexList.IndexOf(rangeObjectList(rangeObjectList.Count - 1))

            If lastViewIndex > -1 Then
                sweepAngle = viewObjectPieParamList(lastViewIndex).EndAngle - startAngle
            Else
                sweepAngle = 360 - startAngle
            End If

            If Not (firstViewIndex = -1 And lastViewIndex = -1) Then
                edgePen = New Pen(Brushes.Blue, 3.0F)
                g.DrawPie(edgePen, New Rectangle(graphRect.X + 5, graphRect.Y + 5, graphRect.Width - 10, graphRect.Height - 10), Common.getAngleOfDrawing(startAngle), sweepAngle)
                g.DrawPie(edgePen, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4 - 6), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4 - 6), (graphAreaPanel.Width >> 1) + 12, (graphAreaPanel.Height >> 1) + 12), Common.getAngleOfDrawing(startAngle), sweepAngle)
                edgePen.Dispose()
            End If
        End If

        ' The rubber band is tested against the visible circle as two 1-pixel-high rectangles,
        ' which is an interval overlap test in time units. An end inside the circle becomes an
        ' angle; an end outside is drawn at 0 or 360 depending on drag direction. Example: circle
        ' 3600-7200, ms_width 10, a band from 4000 dragged to 8000 is filled from 40 to 360
        ' degrees.
        If Not (rangeStart = -1) And Not (rangeEnd = -1) Then
            rangeRect = New Rectangle(Math.Min(rangeStart, rangeEnd), 0, Math.Max(rangeStart - rangeEnd, rangeEnd - rangeStart), 1)
            circleRect = New Rectangle(getCircleStartTime(), 0, circleTime, 1)

            If rangeRect.IntersectsWith(circleRect) Then
                If rangeStart > getCircleStartTime() And rangeStart < getCircleStartTime() + circleTime Then
                    startAngle = (rangeStart - getCircleStartTime()) / ms_width
                ElseIf rangeStart > rangeEnd Then
                    startAngle = 360
                Else
                    startAngle = 0
                End If

                If rangeEnd > getCircleStartTime() And rangeEnd < getCircleStartTime() + circleTime Then
                    sweepAngle = (rangeEnd - getCircleStartTime()) / ms_width - startAngle
                ElseIf rangeStart > rangeEnd Then
                    sweepAngle = -startAngle
                Else
                    sweepAngle = 360 - startAngle
                End If

                Using rangeBrush As New SolidBrush(Color.FromArgb(48, Color.Blue))
                    g.FillPie(rangeBrush, graphRect, Common.getAngleOfDrawing(startAngle), sweepAngle)
                End Using
            End If
        End If

        ' The thick grey frame hides the ragged outer edge of the pies.
        framePen = New Pen(Color.LightGray, If(ctrlMode = 2, 8, 8))
        g.DrawEllipse(framePen, graphRect)
        framePen.Dispose()

        ' This grey disc covers the inner part of the pies before the marks are drawn, leaving the
        ' coloured band between it and the frame.
        g.FillEllipse(Brushes.LightGray, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4 - 5), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4 - 5), (graphAreaPanel.Width >> 1) + 10, (graphAreaPanel.Height >> 1) + 10))

        ' Mode 2 outlines 15-degree sectors; the loop runs 25 times, so the last sector coincides
        ' with the first.
        If ctrlMode = 2 Then
            sweepAngle = 0
            For i = 0 To 24
                g.DrawPie(Pens.Black, New Rectangle(0, 0, graphAreaPanel.Width - 1, graphAreaPanel.Height - 1), sweepAngle, 15.0F)
                sweepAngle = sweepAngle + 15.0
            Next
        Else
            g.DrawEllipse(Pens.Black, graphRect)
        End If

        axisPen = New Pen(Color.Black, If(ctrlMode = 2, 5, 2))

        g.DrawLine(axisPen, New Point(CInt(graphAreaPanel.Width / 2), CInt(graphAreaPanel.Height / 2)), New Point(CInt(graphAreaPanel.Width / 2), 0))
        g.DrawLine(axisPen, New Point(CInt(graphAreaPanel.Width / 2), CInt(graphAreaPanel.Height / 2)), New Point(graphAreaPanel.Width, CInt(graphAreaPanel.Height / 2)))
        g.DrawLine(axisPen, New Point(CInt(graphAreaPanel.Width / 2), CInt(graphAreaPanel.Height / 2)), New Point(CInt(graphAreaPanel.Width / 2), graphAreaPanel.Height))
        g.DrawLine(axisPen, New Point(CInt(graphAreaPanel.Width / 2), CInt(graphAreaPanel.Height / 2)), New Point(0, CInt(graphAreaPanel.Height / 2)))
        axisPen.Dispose()

        ' One-degree marks every 30 degrees, skipping the four directions already drawn as axes.
        g.FillPie(Brushes.Black, graphRect, 30.0F, 1.0F)
        g.FillPie(Brushes.Black, graphRect, 60.0F, 1.0F)
        g.FillPie(Brushes.Black, graphRect, 120.0F, 1.0F)
        g.FillPie(Brushes.Black, graphRect, 150.0F, 1.0F)
        g.FillPie(Brushes.Black, graphRect, 210.0F, 1.0F)
        g.FillPie(Brushes.Black, graphRect, 240.0F, 1.0F)
        g.FillPie(Brushes.Black, graphRect, 300.0F, 1.0F)
        g.FillPie(Brushes.Black, graphRect, 330.0F, 1.0F)

        ' The simulation counter is drawn only when it falls on this page, as a wedge in the
        ' inverse colour of the object under it or red over empty space. The brush is disposed
        ' only when it was created here; the stock red brush is not disposed.
        If ctrlMode = 2 Then
            If eventSetting IsNot Nothing Then
                With eventSetting
                    If .simulateTotalCounter >= graphStartTime And .simulateTotalCounter < graphEndTime Then
                        markBrush = Brushes.Red
                        ' getContaintsViewObject takes an offset from the circle start, so the
                        ' counter is passed relative to graphStartTime.
                        Dim settingSimObject As EventObject = getContaintsViewObject(.simulateTotalCounter - graphStartTime)
                        If settingSimObject IsNot Nothing Then
                            markBrush = New SolidBrush(Color.FromArgb(255 - settingSimObject.FillColor.R, 255 - settingSimObject.FillColor.G, 255 - settingSimObject.FillColor.B))
                        End If
                        startAngle = (.simulateTotalCounter - getCircleStartTime()) / ms_width
                        g.FillPie(markBrush, graphRect, Common.getAngleOfDrawing(startAngle), 1.0F)
                        If settingSimObject IsNot Nothing Then markBrush.Dispose()
                    End If
                End With
            End If
        ElseIf ctrlMode = 1 Then
            ' Mode 1 also shows the simulation A point in blue and the B point in green, two
            ' degrees wide, while their panel buttons are on and they fall on this page.
            With eventCtrl
                If .simulateTotalCounter >= graphStartTime And .simulateTotalCounter < graphEndTime Then
                    markBrush = Brushes.Red
                    Dim ctrlSimObject As EventObject = getContaintsViewObject(.simulateTotalCounter - graphStartTime)
                    If ctrlSimObject IsNot Nothing Then
                        markBrush = New SolidBrush(Color.FromArgb(255 - ctrlSimObject.FillColor.R, 255 - ctrlSimObject.FillColor.G, 255 - ctrlSimObject.FillColor.B))
                    End If
                    startAngle = (.simulateTotalCounter - getCircleStartTime()) / ms_width
                    g.FillPie(markBrush, graphRect, Common.getAngleOfDrawing(startAngle), 1.0F)
                    If ctrlSimObject IsNot Nothing Then markBrush.Dispose()
                End If

                If .SimulationControlPanel.getAbuttonStatus() AndAlso (.simulate_A_point >= graphStartTime And .simulate_A_point < graphEndTime) Then
                    startAngle = (.simulate_A_point - getCircleStartTime()) / ms_width
                    g.FillPie(Brushes.Blue, graphRect, Common.getAngleOfDrawing(startAngle), 2.0F)
                End If

                If .SimulationControlPanel.getBbuttonStatus() AndAlso (.simulate_B_point >= graphStartTime And .simulate_B_point < graphEndTime) Then
                    startAngle = (.simulate_B_point - getCircleStartTime()) / ms_width
                    g.FillPie(Brushes.Green, graphRect, Common.getAngleOfDrawing(startAngle), 2.0F)
                End If
            End With
        ElseIf ctrlMode = 0 AndAlso eventCtrl IsNot Nothing Then
            ' Mode 0 draws the same A and B points, then the counter two degrees wide instead of
            ' one.
            With eventCtrl
                If .SimulationControlPanel.getAbuttonStatus() AndAlso (.simulate_A_point >= graphStartTime And .simulate_A_point < graphEndTime) Then
                    startAngle = (.simulate_A_point - getCircleStartTime()) / ms_width
                    g.FillPie(Brushes.Blue, graphRect, Common.getAngleOfDrawing(startAngle), 2.0F)
                End If

                If .SimulationControlPanel.getBbuttonStatus() AndAlso (.simulate_B_point >= graphStartTime And .simulate_B_point < graphEndTime) Then
                    startAngle = (.simulate_B_point - getCircleStartTime()) / ms_width
                    g.FillPie(Brushes.Green, graphRect, Common.getAngleOfDrawing(startAngle), 2.0F)
                End If

                If .simulateTotalCounter >= graphStartTime And .simulateTotalCounter < graphEndTime Then
                    markBrush = Brushes.Red
                    Dim viewSimObject As EventObject = getContaintsViewObject(.simulateTotalCounter - graphStartTime)
                    If viewSimObject IsNot Nothing Then
                        markBrush = New SolidBrush(Color.FromArgb(255 - viewSimObject.FillColor.R, 255 - viewSimObject.FillColor.G, 255 - viewSimObject.FillColor.B))
                    End If
                    startAngle = (.simulateTotalCounter - getCircleStartTime()) / ms_width
                    g.FillPie(markBrush, graphRect, Common.getAngleOfDrawing(startAngle), 2.0F)
                    If viewSimObject IsNot Nothing Then markBrush.Dispose()
                End If
            End With
        End If

        ' The last disc, half the panel size and outlined in black, covers everything near the
        ' centre.
        g.FillEllipse(Brushes.LightGray, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4), graphAreaPanel.Width >> 1, graphAreaPanel.Height >> 1))
        g.DrawEllipse(Pens.Black, New Rectangle(CInt((graphAreaPanel.Width >> 1) - graphAreaPanel.Width / 4), CInt((graphAreaPanel.Height >> 1) - graphAreaPanel.Height / 4), graphAreaPanel.Width >> 1, graphAreaPanel.Height >> 1))
    End Sub

    ''' <summary>
    ''' Draws the time labels around the dial. Mode 1 puts the circle's end and start times,
    ''' slash-separated, at the top and the half-way time at the bottom. Mode 2 draws a pointer
    ''' line, three arrowheads, the end and start times left and right of the top, the quarter time
    ''' on the right, the half time below and the three-quarter time on the left. Fonts are created
    ''' on each paint and disposed at the end.
    ''' </summary>
    Private Sub graphAreaBasePanel_Paint(sender As Object, e As PaintEventArgs) Handles graphAreaBasePanel.Paint
        If main Is Nothing Then
            Return
        End If

        Dim fnt As Font = New System.Drawing.Font("MS UI Gothic", 12)

        Dim fntLarge As Font = New System.Drawing.Font("MS UI Gothic", 14)


        Dim g As Graphics = e.Graphics

        Dim tempText As String = ""

        g.FillRectangle(Brushes.LightGray, 0, 0, graphAreaBasePanel.Width, graphAreaBasePanel.Height)

        If ctrlMode = 1 Then

            tempText = Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + circleTime), eventCtrl.time_punc, "H:m:s", False)
            tempText &= "/"
            tempText &= Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime()), eventCtrl.time_punc, "H:m:s", False)

            Dim textSize As System.Drawing.SizeF = g.MeasureString(tempText, fnt)
            Dim textWidth As Integer = CInt(textSize.Width)

            g.DrawString(tempText, fnt, Brushes.Black, (graphAreaBasePanel.Width >> 1) - textWidth / 2, 0)

            tempText = ""

            Dim timeUnits As String() = Common.getUnitsTimeCodeString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + (circleTime >> 1)), eventCtrl.time_punc, True, "H:m:s:f")

            For i As Integer = 0 To timeUnits.Count - 1
                tempText &= timeUnits(i)
            Next i

            textSize = g.MeasureString(tempText, fnt)
            textWidth = CInt(textSize.Width)
            g.DrawString(tempText, fnt, Brushes.Black, (graphAreaBasePanel.Width >> 1) - (textWidth >> 1), graphAreaBasePanel.Height - fnt.Height)

        ElseIf ctrlMode = 2 Then

            Dim linePen As Pen = New Pen(Color.Black, 5.0F)
            ' Offsets for the pointer line and labels are multiplied by main.windowWidthMag and
            ' main.windowHeightMag, so main must be set before a mode-2 paint.
            g.DrawLine(linePen, New Point(graphAreaBasePanel.Width / 2, graphAreaBasePanel.Height / 2), New Point(graphAreaBasePanel.Width / 2, graphAreaBasePanel.Height / 2 - (graphAreaPanel.Height / 2 + 20 * main.windowHeightMag)))
            g.DrawLine(linePen, New Point(graphAreaBasePanel.Width / 2, graphAreaBasePanel.Height / 2 - (graphAreaPanel.Height / 2 + 20 * main.windowHeightMag)), New Point(graphAreaBasePanel.Width / 2 - 40 * main.windowWidthMag, graphAreaBasePanel.Height / 2 - (graphAreaPanel.Height / 2 + 60 * main.windowHeightMag)))
            linePen.Dispose()

            ' Each of the three triangles has its tip on the dial's edge: below the dial pointing
            ' up, on the right pointing left, and on the left pointing right.
            Dim pnts(2) As PointF
            pnts(0).X = (graphAreaBasePanel.Width >> 1) - 7
            pnts(0).Y = (graphAreaBasePanel.Height >> 1) + (graphAreaPanel.Height >> 1) + 12

            pnts(1).X = pnts(0).X + 15
            pnts(1).Y = pnts(0).Y

            pnts(2).X = graphAreaBasePanel.Width >> 1
            pnts(2).Y = (graphAreaBasePanel.Height >> 1) + (graphAreaPanel.Height >> 1)

            g.FillPolygon(Brushes.Black, pnts)

            pnts(0).X = (graphAreaBasePanel.Width >> 1) + (graphAreaPanel.Width >> 1)
            pnts(0).Y = graphAreaBasePanel.Height >> 1

            pnts(1).X = pnts(0).X + 15
            pnts(1).Y = pnts(0).Y - 6

            pnts(2).X = pnts(1).X
            pnts(2).Y = pnts(1).Y + 12

            g.FillPolygon(Brushes.Black, pnts)

            pnts(0).X = (graphAreaBasePanel.Width >> 1) - (graphAreaPanel.Width >> 1)
            pnts(0).Y = graphAreaBasePanel.Height >> 1

            pnts(1).X = pnts(0).X - 15
            pnts(1).Y = pnts(0).Y + 6

            pnts(2).X = pnts(1).X
            pnts(2).Y = pnts(1).Y - 12

            g.FillPolygon(Brushes.Black, pnts)

            tempText = Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + circleTime), eventCtrl.time_punc, "H:m:s", False)

            Dim textSize As System.Drawing.SizeF = g.MeasureString(tempText, fntLarge)
            Dim textWidth As Integer = CInt(textSize.Width)

            ' The end time is right-aligned to a point left of the top, the start time starts just
            ' right of it, so the two sit on either side of the vertical axis.
            g.DrawString(tempText, fntLarge, Brushes.Black, (graphAreaBasePanel.Width >> 1) - ((25 * main.windowWidthMag) + textWidth), (graphAreaBasePanel.Height >> 1) - (graphAreaPanel.Height >> 1) - (50 * main.windowHeightMag))

            tempText = Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime()), eventCtrl.time_punc, "H:m:s", False)

            textSize = g.MeasureString(tempText, fntLarge)
            textWidth = CInt(textSize.Width)
            g.DrawString(tempText, fntLarge, Brushes.Black, (graphAreaBasePanel.Width >> 1) - (5 * main.windowWidthMag), (graphAreaBasePanel.Height >> 1) - (graphAreaPanel.Height >> 1) - (50 * main.windowHeightMag))

            Dim timeUnits As String() = Common.getUnitsTimeCodeString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + circleTime / 4), eventCtrl.time_punc, False, "H:m:s")
            ' Multi-part labels are stacked one part per row, fntLarge.Height + 3 pixels apart,
            ' and the stack is centred on the horizontal axis.
            Dim timeUnitsHeight As Integer = (fntLarge.Height + 3) * timeUnits.Count

            For i As Integer = 0 To timeUnits.Count - 1
                g.DrawString(timeUnits(i), fntLarge, Brushes.Black, (graphAreaBasePanel.Width >> 1) + (graphAreaPanel.Width >> 1) + 15, (graphAreaBasePanel.Height >> 1) - (timeUnitsHeight >> 1) + ((fntLarge.Height + 3) * i))
            Next

            tempText = ""

            timeUnits = Common.getUnitsTimeCodeString((getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + (circleTime >> 1))), eventCtrl.time_punc, False, "H:m:s")

            For i As Integer = 0 To timeUnits.Count - 1
                tempText &= timeUnits(i)
            Next i

            tempText = Common.timeCodeIntegerToString(getConsideringDayAcrossDisplayTimeNum(getCircleStartTime() + (circleTime >> 1)), eventCtrl.time_punc, "H:m:s", False)

            textSize = g.MeasureString(tempText, fntLarge)
            textWidth = CInt(textSize.Width)
            g.DrawString(tempText, fntLarge, Brushes.Black, (graphAreaBasePanel.Width >> 1) - (textWidth >> 1), (graphAreaBasePanel.Height >> 1) + (graphAreaPanel.Height >> 1) + 12)

            timeUnits = Common.getUnitsTimeCodeString(getConsideringDayAcrossDisplayTimeNum((getCircleStartTime() + (circleTime / 4 * 3))), eventCtrl.time_punc, False, "H:m:s")

            timeUnitsHeight = (fntLarge.Height + 3) * timeUnits.Count

            ' The left label is right-aligned against the dial using the width of its first part
            ' only.
            textSize = g.MeasureString(timeUnits(0), fntLarge)
            textWidth = CInt(textSize.Width)

            For i As Integer = 0 To timeUnits.Count - 1
                g.DrawString(timeUnits(i), fntLarge, Brushes.Black, (graphAreaBasePanel.Width >> 1) - (graphAreaPanel.Width >> 1) - 15 - textWidth, (graphAreaBasePanel.Height >> 1) - (timeUnitsHeight >> 1) + ((fntLarge.Height + 3) * i))
            Next
        End If

        fnt.Dispose()
        fntLarge.Dispose()

    End Sub

    ''' <summary>
    ''' Example: circleTime 3600 and a scroll value of 5 give 5 * 900 = 4500. Four steps advance one
    ''' full circle.
    ''' </summary>
    Public Function getCircleStartTime() As Integer
        Return CInt(Me.parrentGraphScrollBarValue * (circleTime / 4))
    End Function

    ''' <summary>
    ''' Sets the pointer time offset from a point without a MouseMove, using the same angle-to-time
    ''' conversion.
    ''' </summary>
    Public Sub updateIndexOfTimeLine(pnt As Point)
        Dim angle As Double = getGraphAreaPanelMousePointDeglee(pnt.X, pnt.Y)

        indexOfTimeLine = Math.Truncate(angle * ms_width)


    End Sub

    ''' <summary>
    ''' Angle of a panel point around the panel centre. Atan2 on screen coordinates, where Y grows
    ''' downward, gives radians that increase clockwise; zero and negative results get 360 added, so
    ''' the value lies in (0, 360] before Common.ConvAngle applies the -270 offset. Example: a point
    ''' straight below the centre gives 90 before the offset, and one straight to the right gives
    ''' 360, not 0.
    ''' </summary>
    Public Function getGraphAreaPanelMousePointDeglee(baseX As Integer, baseY As Integer)
        Dim centerPoint As Point = New Point(graphAreaPanel.Width / 2, graphAreaPanel.Height / 2)
        Dim basePoint As Point
        Dim radian As Double
        Dim radius As Integer = graphAreaPanel.Width / 2

        basePoint = New Point(baseX, baseY)

        Dim dx As Integer = basePoint.X - centerPoint.X
        Dim dy As Integer = basePoint.Y - centerPoint.Y

        radian = Math.Atan2(dy, dx)

        Return Common.ConvAngle(radian / Math.PI * 180 + If(radian > 0, 0, 360), -270)
    End Function

    ''' <summary>
    ''' Clears both the rubber band and the picked range; selectObjectId is left as it is.
    ''' </summary>
    Public Sub clearRangeSelectInfo()
        rangeStart = -1
        rangeEnd = -1

        rangeObjectList.Clear()
    End Sub

    ''' <summary>
    ''' Clears the single selection and the whole range selection.
    ''' </summary>
    Public Sub clearSelectInfo()
        selectObjectId = -1
        clearRangeSelectInfo()
    End Sub

    ''' <summary>
    ''' Relayout on resize keeps the dial sized for the current mode.
    ''' </summary>
    Private Sub EventTimeLineGraphObject_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        updatePanelSize()
    End Sub

    Public Delegate Sub refreshViewDelegate()

    ''' <summary>
    ''' Can be called from another thread: it re-invokes itself on the control's thread and returns.
    ''' The view cache is rebuilt before both panels are redrawn, so paint never reads lists from an
    ''' earlier page or object list.
    ''' </summary>
    Public Sub refreshView()
        If InvokeRequired Then
            Invoke(New refreshViewDelegate(AddressOf Me.refreshView))
            Return
        End If

        If eventSetting IsNot Nothing Then
            eventSetting.updatePatternObjectNumLabel()
        End If

        ' Must run before the Refresh calls below, because paint and hit tests read only the
        ' cached lists.
        updateViewObjectRectList()

        graphAreaBasePanel.Refresh()
        graphAreaPanel.Refresh()

    End Sub

    ''' <summary>
    ''' Mode 2 writes the label on eventSetting (if set); every other mode passes the text to
    ''' eventCtrl.
    ''' </summary>
    Private Sub setActiveTimelineLabelText(str As String)

        If ctrlMode = 2 Then
            If eventSetting IsNot Nothing Then
                eventSetting.activeTimelineLabel.Text = str
            End If

        Else
            eventCtrl.setActiveTimelineLabelText(str)
        End If

    End Sub

    Private Sub updateEventSettingActiveTimelineLabel()

        If eventSetting IsNot Nothing Then
            eventSetting.activeTimelineLabel.Update()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the view cache for the current page. For each object in list order it adds the
    ''' object's own piece (type 0) when any part lies on the page, then, for each loop whose last
    ''' member is that object, lays the loop's members out again and again after it, keeping their
    ''' gaps, until the next object's start or the end of the day, adding every repetition that
    ''' reaches the page as a type 1 piece.
    ''' </summary>
    Public Sub updateViewObjectRectList()

        Dim str As String
        Dim angle As Double
        Dim startTime As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        Dim eventTimeCounter As Integer
        Dim timeViewRange As Integer
        Dim loopStartTimeCode As Integer
        Dim loopDurationTime As Integer
        Dim loopTimeOffset As Integer
        Dim loopEndTime As Integer

        Dim fViewInCircle As Boolean
        Dim fBreak As Boolean

        Dim viewFromTime As Integer
        Dim viewToTime As Integer

        Dim viewStartX As Integer
        Dim viewWidth As Integer

        Dim viewStartTime As Integer
        Dim viewEndTime As Integer


        Dim eventObjectIndex As Integer

        Dim graphEndTime As Integer

        Dim viewAngle As Single

        Dim currentEventObject As EventObject
        Dim endJ As Integer

        Dim graphStartTime As Integer = getCircleStartTime()
        Dim graphEndTim = graphStartTime + circleTime

        If eventTimeLine Is Nothing Then
            Return
        End If

        Dim viewPieParam As PieParam = New PieParam(0.0F, 0.0F)

        Dim eventLoopList As List(Of List(Of Integer)) = eventTimeLine.eventLoopList
        Dim eventObjectList As List(Of EventObject) = eventTimeLine.eventObjectList

        ' All six lists are cleared together so their alignment rules hold after the rebuild.
        viewObjectIndexList.Clear()
        viewObjectPieParamList.Clear()
        viewObjectRectList.Clear()
        viewObjectStartList.Clear()
        viewObjectEndList.Clear()
        viewObjectTypeList.Clear()

        For i = 0 To eventTimeLine.eventObjectList.Count - 1
            currentEventObject = eventObjectList(i)

            fViewInCircle = False
            ' Four overlap cases, in degrees from the circle start: wholly inside, starting before
            ' the page, running past its end, or covering the whole circle. Example: page start
            ' 3600, ms_width 10, an object 3700-4000 gives 10 and 40, and one at 3500-4000 gives 0
            ' and 40.
            If currentEventObject.StartTime >= graphStartTime And currentEventObject.EndTime <= graphEndTim Then
                fViewInCircle = True
                viewPieParam = New PieParam((currentEventObject.StartTime - graphStartTime) / ms_width, (currentEventObject.EndTime - graphStartTime) / ms_width)

            ElseIf currentEventObject.StartTime <= graphStartTime And currentEventObject.EndTime >= graphStartTime And currentEventObject.EndTime <= graphEndTim Then
                fViewInCircle = True
                viewPieParam = New PieParam(0, (currentEventObject.EndTime - graphStartTime) / ms_width)

            ElseIf currentEventObject.StartTime >= graphStartTime And currentEventObject.StartTime <= graphEndTim And currentEventObject.EndTime >= graphEndTim Then
                fViewInCircle = True
                viewPieParam = New PieParam((currentEventObject.StartTime - graphStartTime) / ms_width, 360)

            ElseIf currentEventObject.StartTime <= graphStartTime And currentEventObject.EndTime >= graphEndTim Then
                fViewInCircle = True
                viewPieParam = New PieParam(0, 360)

            End If

            If fViewInCircle Then
                viewObjectIndexList.Add(i)
                viewObjectPieParamList.Add(viewPieParam)
                viewObjectTypeList.Add(0)
            End If

            ' A loop is expanded only while handling its last member, so each loop is laid out
            ' once. Loops that end elsewhere are skipped, and the scan stops early when the
            ' current object covers the whole page.
            For j = 0 To eventLoopList.Count - 1

                If eventLoopList(j)(eventLoopList(j).Count - 1) <> i Then
                    If currentEventObject.StartTime < graphStartTime And currentEventObject.EndTime > graphEndTim Then
                        Exit For
                    End If
                    Continue For
                End If

                ' Time from the loop's end to the page start, floored at 0. loopStartTimeCode is
                ' then the last repetition boundary at or before the page start. Example: a loop
                ' from 700 to 1000 (duration 300) with page start 1700 gives 700, 700 Mod 300 =
                ' 100, and a boundary at 1600 = 1000 + 2 * 300.
                eventTimeCounter = graphStartTime - eventObjectList(eventLoopList(j)(eventLoopList(j).Count - 1)).EndTime

                If eventTimeCounter < 0 Then
                    eventTimeCounter = 0
                End If

                loopDurationTime = eventObjectList(eventLoopList(j)(eventLoopList(j).Count - 1)).EndTime - eventObjectList(eventLoopList(j)(0)).StartTime
                loopStartTimeCode = graphStartTime - (eventTimeCounter Mod loopDurationTime)

                ' When the page starts before the loop ends, repetitions are laid out from the
                ' object's own end.
                If eventTimeCounter = 0 Then
                    loopEndTime = eventObjectList(i).EndTime
                Else
                    loopEndTime = loopStartTimeCode
                End If

                ' Repetitions stop at the next object's start; after the last object they run to
                ' 23:59:59 with the largest fraction that eventCtrl.time_punc allows.
                If i < eventObjectList.Count - 1 Then
                    endJ = eventObjectList(i + 1).StartTime
                Else
                    endJ = Common.timeCodeStringToInteger("23:59:59:" & CStr(eventCtrl.time_punc - 1), eventCtrl.time_punc)
                End If

                ' No room for any repetition before the limit.
                If loopEndTime >= endJ Then
                    Continue For
                End If

                ' Index of the loop's first member, taking the loop as the run of list indexes
                ' ending at i; a loop with more members than objects before it is skipped.
                Dim eventIndex As Integer = i - (eventLoopList(j).Count - 1)

                If eventIndex <= -1 Then
                    Continue For
                End If

                Dim eventOffset As Integer = 0
                Dim beforEndTime As Integer = 0
                Dim progressDurationTime As Integer = 0

                Dim fEventProgress As Boolean = True

                Dim eventProgressCounter As Integer = 0
                Dim fIntersects As Boolean


                Dim timeOffset As Integer = 0

                fBreak = False
                eventObjectIndex = 0
                ' Walks the loop's members cyclically. loopTimeOffset is the gap between a member
                ' and the one before it; it is 0 for the first member of each cycle because
                ' eventOffset is reset when the member index wraps.
                Do While fEventProgress
                    eventProgressCounter += 1
                    fViewInCircle = True

                    If eventOffset <> 0 Then
                        loopTimeOffset = eventObjectList(eventIndex + eventObjectIndex).StartTime - eventObjectList(eventIndex + eventObjectIndex - 1).EndTime
                    Else
                        loopTimeOffset = 0
                    End If

                    ' Stops before a piece that would start at or after the limit.
                    If loopEndTime + progressDurationTime + loopTimeOffset >= endJ Then
                        Exit Do
                    End If

                    timeViewRange = eventObjectList(eventIndex + eventObjectIndex).Duration

                    ' The piece that crosses the limit is shortened to end exactly at it, and it
                    ' is the last one laid out.
                    If loopEndTime + progressDurationTime + (timeViewRange + loopTimeOffset) > endJ Then
                        timeViewRange = endJ - (loopEndTime + progressDurationTime + loopTimeOffset)

                        If timeViewRange < 0 Then
                            timeViewRange = 0
                        End If

                        fEventProgress = False
                    End If

                    ' Piece times are shifted back by eventCtrl.timeline_start before they are
                    ' clipped to the page.
                    viewFromTime = loopEndTime + progressDurationTime + loopTimeOffset - eventCtrl.timeline_start
                    viewToTime = viewFromTime + timeViewRange

                    ' Clipping: viewStartX is the piece's start offset from the page start (0 when
                    ' it begins before the page) and viewWidth is its end offset, capped at 360 *
                    ' ms_width for a full turn; the rectangle width and the pie's end angle are
                    ' derived from these. A piece wholly before the page is not added.
                    If viewFromTime < graphStartTime Then
                        viewStartX = 0
                        If viewToTime < graphStartTime Then
                            fViewInCircle = False
                        ElseIf viewToTime < graphEndTim Then
                            viewWidth = viewToTime - graphStartTime

                        Else
                            viewWidth = 360 * ms_width
                        End If
                    Else
                        viewStartX = viewFromTime - graphStartTime

                        ' A piece wholly past the page end stops the loop expansion for this
                        ' object, since later pieces are later still.
                        If viewFromTime >= graphEndTim And viewToTime >= graphEndTim Then
                            fViewInCircle = False
                            Exit For

                        ElseIf viewToTime < graphEndTim Then
                            viewWidth = viewToTime - graphStartTime

                        Else
                            viewWidth = 360 * ms_width
                        End If
                    End If

                    If fViewInCircle Then
                        viewObjectRectList.Add(New Rectangle(viewStartX, 0, viewWidth - viewStartX, graphAreaPanel.Height))
                        viewObjectIndexList.Add(eventIndex + eventObjectIndex)
                        viewObjectStartList.Add(viewFromTime)
                        viewObjectEndList.Add(viewToTime)
                        viewObjectPieParamList.Add(New PieParam(viewStartX / ms_width, viewWidth / ms_width))
                        viewObjectTypeList.Add(1)
                    End If

                    ' A non-zero eventOffset makes the next step add the gap before the following
                    ' member.
                    eventOffset = eventObjectList(eventIndex + eventObjectIndex).EndTime

                    ' Advances the layout by the piece length plus its leading gap, so the next
                    ' piece starts where this one ended plus the next gap.
                    progressDurationTime += timeViewRange + loopTimeOffset

                    If progressDurationTime >= endJ Then
                        Exit Do
                    End If

                    eventObjectIndex += 1

                    If eventObjectIndex > eventLoopList(j).Count - 1 Then
                        eventObjectIndex = 0
                        eventOffset = 0
                    End If

                    timeOffset += 1
                Loop
                If currentEventObject.StartTime < graphStartTime And currentEventObject.EndTime > graphEndTim Then
                    Exit For
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Lays out the dial panel inside the control for the current mode and shape, then repaints.
    ''' Example in mode 1 with a square dial: a 600x400 control gives a 360x360 panel at (120, 20);
    ''' mode 2 uses three quarters of the height and centres it both ways.
    ''' </summary>
    Public Sub updatePanelSize()

        Dim ctrlSize As Size = Me.Size

        Select Case ctrlMode
            Case 0
                graphAreaBasePanel.Size = ctrlSize

                If drawGraphShape = 1 Then
                    graphAreaPanel.Size = ctrlSize
                    graphAreaPanel.Location = New Point(0, 0)

                Else
                    graphAreaPanel.Size = New Size(ctrlSize.Height, ctrlSize.Height)
                    graphAreaPanel.Location = New Point((ctrlSize.Width / 2) - (graphAreaPanel.Size.Width / 2), 0)

                End If

                graphAreaBasePanel.Location = New Point(0, 0)

            Case 1
                graphAreaBasePanel.Size = ctrlSize
                If drawGraphShape = 1 Then
                    graphAreaPanel.Size = New Size(ctrlSize.Width - 40, ctrlSize.Height - 40)
                    graphAreaPanel.Location = New Point(20, 20)

                Else
                    graphAreaPanel.Size = New Size(ctrlSize.Height - 40, ctrlSize.Height - 40)
                    graphAreaPanel.Location = New Point((ctrlSize.Width / 2) - (graphAreaPanel.Size.Width / 2), 20)

                End If
                graphAreaBasePanel.Location = New Point(0, 0)

            Case 2
                graphAreaBasePanel.Size = ctrlSize

                If drawGraphShape = 1 Then
                    graphAreaPanel.Size = New Size(ctrlSize.Width - 120, ctrlSize.Height / 2)
                    graphAreaPanel.Location = New Point((graphAreaBasePanel.Width / 2) - (graphAreaPanel.Width / 2), (graphAreaBasePanel.Height / 2) - (graphAreaPanel.Height / 2))

                Else
                    graphAreaPanel.Size = New Size(ctrlSize.Height / 4 * 3, ctrlSize.Height / 4 * 3)
                    graphAreaPanel.Location = New Point((ctrlSize.Width / 2) - (graphAreaPanel.Size.Width / 2), (ctrlSize.Height / 2) - (graphAreaPanel.Size.Height / 2))

                End If

                ' Mode 2 also asks eventSetting to reposition its other controls, so eventSetting
                ' must be set before a mode-2 layout.
                eventSetting.updateContaintsLocation()

        End Select


        Call refreshView()

    End Sub

    ''' <summary>
    ''' Changing the shape takes effect at once through a relayout.
    ''' </summary>
    Public Sub setDrawGraphShape(value As Integer)
        drawGraphShape = value
        updatePanelSize()
    End Sub

    ''' <summary>
    ''' index is an offset from the circle start. Returns the first object whose own cached piece
    ''' (type 0) contains the absolute time, start inclusive and end exclusive, or Nothing; loop
    ''' repetitions never match. Example: page start 3600 and index 150 give 3750, which misses an
    ''' object at 3700-3750 but hits one at 3750-3800.
    ''' </summary>
    Public Function getContaintsViewObject(index As Integer)
        Dim graphStartTime As Integer = getCircleStartTime()
        Dim graphEndTim As Integer = graphStartTime + circleTime
        Dim tmpIndex As Integer = getCircleStartTime() + index

        Dim currentEventObject As EventObject

        For i As Integer = 0 To viewObjectIndexList.Count - 1
            currentEventObject = eventTimeLine.eventObjectList(viewObjectIndexList(i))

            If viewObjectTypeList(i) = 0 Then
                If tmpIndex >= currentEventObject.StartTime And tmpIndex < currentEventObject.EndTime Then
                    Return eventTimeLine.eventObjectList(viewObjectIndexList(i))
                End If
            End If

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Only modes other than 2 push the property to eventCtrl; mode 2 uses eventSetting directly
    ''' elsewhere.
    ''' </summary>
    Public Sub setObjectProperty(obj As EventObject, index As Integer)
        If ctrlMode <> 2 Then
            eventCtrl.setEventObjectProperty(obj, index)
        End If
    End Sub

    Public Sub setContentsDrawFlag(flag As Boolean)
        Me.fContentsRender = flag
    End Sub

    ''' <summary>
    ''' Ends a drag from inside MouseMove when the pointer wraps past the first or last page. It
    ''' does what MouseUp does for the rubber band and the property panel, but records no undo and
    ''' does no rollback; fForcingMouseUp is set last so the following real MouseUp only clears it.
    ''' </summary>
    Private Sub graphAreaPanel_ForcingMouseUp()

        Dim fChangeValue As Boolean = False
        Dim fObjectTimeChange As Boolean = False
        Me.Cursor.Clip = Nothing
        Me.Cursor.Current = Cursors.Default

        If eventTimeLine IsNot Nothing Then
            If fDragging Then
                Dim start As Integer
                Dim ends As Integer

                start = Math.Min(rangeStart, rangeEnd)
                ends = Math.Max(rangeStart, rangeEnd)

                grabObjectsLength = 0

                If start > -1 And ends > -1 Then
                    Dim selectRect As Rectangle = New Rectangle(start, 0, ends - start, 10)
                    Dim objectRect As Rectangle

                    For i As Integer = 0 To eventTimeLine.eventObjectList.Count - 1
                        Dim checkObject As EventObject = eventTimeLine.eventObjectList(i)
                        objectRect = New Rectangle(checkObject.StartTime, 3, checkObject.EndTime - checkObject.StartTime, 6)
                        If selectRect.Contains(objectRect) Then
                            rangeObjectList.Add(i)
                        End If
                    Next i
                End If
            End If
        End If

        fDragging = False
        rangeStart = -1
        rangeEnd = -1

        If grabObjectIdList.Count > 0 Then
            If grabObjectIdList.Count = 1 Then
                eventSetting.setObjectProperty(eventTimeLine.eventObjectList(grabObjectIdList(0)), grabObjectIdList(0))
            Else
                eventSetting.clearObjectProperty()
            End If
        End If

        ' Clearing the grab list here means later moves cannot keep shifting objects after the
        ' drag was ended.
        grabObjectIdList.Clear()

        If rangeStart = rangeEnd Then
            rangeStart = -1
            rangeEnd = -1
        End If

        refreshView()
        fForcingMouseUp = True

    End Sub

    ''' <summary>
    ''' Starts an interaction. A click that closed the context menu is ignored, and nothing happens
    ''' while the host is simulating. In mode 0 a left double-click opens the settings dialog; in
    ''' other modes an Alt-click in mode 1 sets a simulation point, a press inside the picked range
    ''' grabs the whole range, a Ctrl-click on an object extends the range to it, a press on an
    ''' object grabs it, and a press on empty space starts a rubber band. The pointer time used is
    ''' indexOfTimeLine from the last MouseMove.
    ''' </summary>
    Private Sub graphAreaPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles graphAreaPanel.MouseDown

        If closeContextMenu Then
            closeContextMenu = False
            Return
        End If

        If eventTimeLine IsNot Nothing Then
            eventTimeLine.createPrimaryObjectList()
        End If

        If ctrlMode = 2 Then
            If eventSetting IsNot Nothing Then
                If eventSetting.isSimulate Then
                    Return
                End If
            End If
        Else
            If eventCtrl IsNot Nothing Then
                If eventCtrl.isSimulate Then
                    Return
                End If
            End If
        End If

        If ctrlMode = 0 Then

            If eventCtrl.isSimulate Or Not (e.Button = Windows.Forms.MouseButtons.Left And e.Clicks = 2) Then
                Return
            End If

            eventTimeLine.isOverPatternNum(0, Nothing)

            ' The settings dialog is modal. After it closes, eventCtrl takes the dialog's scroll
            ' position and repaints, so the main view shows the page the user ended on.
            Using tmpForm As EventTimeLineSetting = New EventTimeLineSetting(main, eventCtrl, eventTimeLine)
                ' The dialog's radio button named like eventCtrl.activeTimePatternButtonName is
                ' checked; Find searches nested controls too.
                Dim fndButton() As Control = tmpForm.Controls.Find(eventCtrl.activeTimePatternButtonName, True)
                DirectCast(fndButton(0), RadioButton).Checked = True

                If My.Computer.Keyboard.CtrlKeyDown And eventTimeLine.eventObjectList.Count > 0 Then
                    ' With Ctrl held, the dialog opens at the page holding the first object,
                    ' measured in quarter-circle steps. The quotient is rounded down to a whole
                    ' step.
                    tmpForm.graphScrollBar.Value = CInt(Math.Floor(eventTimeLine.eventObjectList(0).StartTime / (circleTime / 4)))
                    tmpForm.EventTimeLineGraphObject.setGraphScrollBarValue(tmpForm.graphScrollBar.Value, main.graphHScrollBar.Maximum)
                Else
                    ' Without Ctrl, the dialog opens on the page currently shown by eventCtrl.
                    tmpForm.graphScrollBar.Value = eventCtrl.graphScrollBar.Value
                    tmpForm.EventTimeLineGraphObject.setGraphScrollBarValue(eventCtrl.graphScrollBar.Value, eventCtrl.graphScrollBar.Maximum)
                End If

                tmpForm.refreshView()

                tmpForm.ShowDialog()

                eventCtrl.updateTimelineTimeView(tmpForm.graphScrollBar.Value, tmpForm.graphScrollBar.Maximum)
                eventCtrl.refreshView(False)

            End Using

        Else

            Dim fSelect As Boolean
            Dim grabObject As Object

            Dim i As Integer
            Dim tmpSelectId As Integer
            Dim start As Integer
            Dim ends As Integer

            Dim selectRect As Rectangle
            Dim objectRect As Rectangle

            grabObject = Nothing
            fSelect = False

            ' A right press without Alt is left to the context menu.
            If My.Computer.Keyboard.AltKeyDown = False And e.Button = Windows.Forms.MouseButtons.Right Then
                closeContextMenu = False
                Return
            End If

            Dim graphStartTime = getCircleStartTime()
            mouseDownPoint = e.Location

            ' Alt presses are handled as simulation points only in mode 1, which always returns;
            ' in mode 2 Alt just skips the object hit test, so the press continues with no object
            ' under it.
            If My.Computer.Keyboard.AltKeyDown Then
                Dim eventCtrlObj As EventControl

                If ctrlMode = 1 Then
                    If eventCtrl IsNot Nothing Then
                        eventCtrlObj = eventCtrl

                        If e.Button = Windows.Forms.MouseButtons.Left Then
                            If eventCtrlObj.SimulationControlPanel.getAbuttonStatus() Then
                                eventCtrlObj.simulate_A_point = (getCircleStartTime() + indexOfTimeLine)
                                eventCtrlObj.simulateTotalCounter = eventCtrlObj.simulate_A_point

                                eventCtrl.refreshView(False)
                                refreshView()
                            End If

                        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                            If eventCtrlObj.SimulationControlPanel.getBbuttonStatus() Then
                                graphAreaPanel.ContextMenuStrip = New ContextMenuStrip()
                                eventCtrlObj.simulate_B_point = (getCircleStartTime() + indexOfTimeLine)

                                eventCtrl.refreshView(False)
                            End If
                        End If

                        eventCtrlObj = Nothing
                    End If

                    refreshView()

                    Return
                End If

            Else
                grabObject = getContaintsViewObject(indexOfTimeLine)
            End If

            ' A hit selects the object and saves its start for rollback; a miss clears the
            ' selection.
            If grabObject IsNot Nothing Then
                selectObjectId = eventTimeLine.eventObjectList.IndexOf(DirectCast(grabObject, EventObject))
                beforeStartTimeList.Clear()
                beforeStartTimeList.Add(eventTimeLine.eventObjectList(selectObjectId).StartTime)

                preSelectObjectId = -1
            Else
                selectObjectId = -1
            End If

            Dim startTime As Integer
            Dim endTime As Integer
            Dim grabPoint As Point

            Dim j As Integer

            ' With a range present, a press between the first range object's start and the last
            ' one's end grabs the whole range. The rectangle is 0-10 high and the grab point has Y
            ' 5, so this is a time interval test.
            If rangeObjectList.Count > 0 Then
                grabPoint = New Point(getCircleStartTime() + indexOfTimeLine, 5)
                startTime = eventTimeLine.eventObjectList(rangeObjectList(0)).StartTime
                endTime = eventTimeLine.eventObjectList(rangeObjectList(rangeObjectList.Count - 1)).EndTime

                selectRect = New Rectangle(startTime, 0, endTime - startTime, 10)

                If selectRect.Contains(grabPoint) Then
                    eventSetting.clearObjectProperty()

                    grabObjectsLength = 0
                    grabObjectIdList.Clear()
                    beforeStartTimeList.Clear()

                    For i = 0 To rangeObjectList.Count - 1
                        beforeStartTimeList.Add(eventTimeLine.eventObjectList(rangeObjectList(i)).StartTime)

                        grabObjectIdList.Add(rangeObjectList(i))
                        grabObjectsLength += eventTimeLine.eventObjectList(rangeObjectList(i)).Duration

                        If i > 0 Then
                            grabObjectsLength += eventTimeLine.eventObjectList(rangeObjectList(i)).StartTime - eventTimeLine.eventObjectList(rangeObjectList(i - 1)).EndTime
                        End If
                    Next

                    grabTime = getCircleStartTime() + indexOfTimeLine
                    fromOutside = False

                    Dim pnt As Point = graphAreaPanel.PointToScreen(New Point(0, 0))
                    Dim selectRange As Rectangle = New Rectangle(pnt.X, pnt.Y, graphAreaPanel.Width, graphAreaPanel.Height)

                    Me.Cursor.Clip = selectRange
                    Me.Cursor.Current = Cursors.Hand

                    ' A group grab leaves no single selection, so no red outline or single
                    ' property is shown.
                    selectObjectId = -1

                    mouseHistoryObject = New UnRedoObject()
                    Me.mouseHistoryObject.controlType = EVENT_UNREDO_CTRL_TYPE.MOUSE_CTRL

                    '''ActionEventObjectTime!parameterBuffer(0)はobjectBufferのIndexとeventObjectListのIndexを対応させる配列

                    For i = 0 To rangeObjectList.Count - 1
                        ' Seven slots per object in range order (index, start, new start, end, new
                        ' end, two zeros), then the loop table: loop count, followed by each
                        ' loop's size and member indexes. MouseUp fills the new-start and new-end
                        ' slots.
                        mouseHistoryObject.objectBuffer.Add(eventTimeLine.eventObjectList(rangeObjectList(i)))
                        mouseHistoryObject.parameterBuffer.Add(rangeObjectList(i))
                        mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventObjectList(rangeObjectList(i)).StartTime)
                        mouseHistoryObject.parameterBuffer.Add(0)
                        mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventObjectList(rangeObjectList(i)).EndTime)
                        mouseHistoryObject.parameterBuffer.Add(0)
                        mouseHistoryObject.parameterBuffer.Add(0)
                        mouseHistoryObject.parameterBuffer.Add(0)
                    Next

                    Dim loopCount As Integer = eventTimeLine.eventLoopList.Count
                    mouseHistoryObject.parameterBuffer.Add(loopCount)

                    For i = 0 To loopCount - 1
                        mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i).Count)
                        For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                            mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i)(j))
                        Next j
                    Next i

                    Return

                ElseIf selectObjectId <> -1 And My.Computer.Keyboard.CtrlKeyDown Then

                    ' Ctrl-click on an object while a range exists: the new range runs from the
                    ' clicked object to the range end farthest from it. Example: with range 5-7, a
                    ' click on 2 gives 2-7 and a click on 9 gives 5-9.
                    If grabObject.StartTime < eventTimeLine.eventObjectList(rangeObjectList(0)).StartTime Then
                        tmpSelectId = rangeObjectList(rangeObjectList.Count - 1)
                    Else
                        tmpSelectId = rangeObjectList(0)
                    End If

                    clearRangeSelectInfo()

                    beforeStartTimeList.Clear()

                    For i = Math.Min(selectObjectId, tmpSelectId) To Math.Max(selectObjectId, tmpSelectId)
                        beforeStartTimeList.Add(eventTimeLine.eventObjectList(i).StartTime)
                        rangeObjectList.Add(i)
                    Next
                    ' fDragging is set while rangeStart and rangeEnd stay -1, so MouseUp skips its
                    ' rubber-band rebuild and keeps the index list built here.
                    fDragging = True
                    selectObjectId = -1

                End If

            End If

            ' Single-object grab: the property panel shows the object, and an undo record with one
            ' seven-slot entry plus the loop table is prepared as for a group.
            If selectObjectId > -1 Then
                Dim grabObject2 As EventObject

                clearRangeSelectInfo()
                setObjectProperty(eventTimeLine.eventObjectList(selectObjectId), selectObjectId)

                grabObjectIdList.Clear()
                grabObjectIdList.Add(selectObjectId)
                grabTime = getCircleStartTime() + indexOfTimeLine
                fromOutside = False

                grabObject2 = eventTimeLine.eventObjectList(selectObjectId)
                grabEndTime = False

                If grabTime >= grabObject2.StartTime And grabTime <=
                    (grabObject2.StartTime + (ms_width * 3)) Then
                    grabEndTime = True
                    grabEndDir = 0

                ElseIf (grabTime <= (grabObject2.EndTime - 1)) And
                    (grabTime >= (grabObject2.EndTime - 1 - (ms_width * 3))) Then
                    grabEndTime = True
                    grabEndDir = 1

                End If

                grabObject2 = Nothing

                mouseHistoryObject = New UnRedoObject()
                Me.mouseHistoryObject.controlType = EVENT_UNREDO_CTRL_TYPE.MOUSE_CTRL

                mouseHistoryObject.objectBuffer.Add(eventTimeLine.eventObjectList(selectObjectId))
                mouseHistoryObject.parameterBuffer.Add(selectObjectId)
                mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventObjectList(selectObjectId).StartTime)
                mouseHistoryObject.parameterBuffer.Add(0)
                mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventObjectList(selectObjectId).EndTime)
                mouseHistoryObject.parameterBuffer.Add(0)
                mouseHistoryObject.parameterBuffer.Add(0)
                mouseHistoryObject.parameterBuffer.Add(0)

                Dim loopCount As Integer = eventTimeLine.eventLoopList.Count
                mouseHistoryObject.parameterBuffer.Add(loopCount)

                For i = 0 To loopCount - 1
                    mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i).Count)
                    For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                        mouseHistoryObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i)(j))
                    Next j
                Next i

                refreshView()

                Dim pnt As Point = graphAreaPanel.PointToScreen(New Point(0, 0))
                Dim selectRange As Rectangle = New Rectangle(pnt.X, pnt.Y, graphAreaPanel.Width, graphAreaPanel.Height)

                ' The cursor stays confined to the panel's screen rectangle until MouseUp or a
                ' forced mouse-up clears the clip.
                Me.Cursor.Clip = selectRange
                Me.Cursor.Current = Cursors.Hand

            Else
                ' An empty-space press starts a rubber band at the pointer time and clears any
                ' range and property. The Ctrl-click path above sets fDragging in this same press,
                ' so the range it just built is not cleared here.
                If fDragging = False Then
                    clearRangeSelectInfo()

                    If eventSetting IsNot Nothing Then
                        eventSetting.clearObjectProperty()
                    End If

                    rangeStart = getCircleStartTime() + indexOfTimeLine
                    fDragging = True
                End If
            End If

            refreshView()
        End If
    End Sub


    ''' <summary>
    ''' When the menu closes with the pointer over the panel, the click that closed it also reaches
    ''' MouseDown; the flag makes MouseDown ignore it.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles graphAreaPanelContextMenuStrip.Closed
        With graphAreaPanel
            If .ClientRectangle.Contains(.PointToClient(Cursor.Position)) Then
                closeContextMenu = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Items are disabled first and then enabled by state: a selected object enables copy, loop and
    ''' start-time setting, plus loop release when it belongs to a loop; a range enables the same
    ''' three; paste needs a non-empty eventCtrl.copyEventObjectList. Delete is left as it is.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles graphAreaPanelContextMenuStrip.Opening

        If ctrlMode <> 2 Then
            e.Cancel = True
            Return
        End If

        graphAreaPanelContextMenuStrip_Copy.Enabled = False
        graphAreaPanelContextMenuStrip_Copy.Enabled = False
        graphAreaPanelContextMenuStrip_Paste.Enabled = False
        graphAreaPanelContextMenuStrip_ObjectLoop.Enabled = False
        graphAreaPanelContextMenuStrip_LoopRelease.Enabled = False
        graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = False

        If selectObjectId >= 0 Then
            graphAreaPanelContextMenuStrip_Copy.Enabled = True
            graphAreaPanelContextMenuStrip_ObjectLoop.Enabled = True
            graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = True
            For i As Integer = 0 To eventTimeLine.eventLoopList.Count - 1
                If eventTimeLine.eventLoopList(i).IndexOf(selectObjectId) > -1 Then
                    graphAreaPanelContextMenuStrip_LoopRelease.Enabled = True
                    Exit For
                End If
            Next
        End If

        If rangeObjectList.Count > 0 Then
            graphAreaPanelContextMenuStrip_Copy.Enabled = True
            graphAreaPanelContextMenuStrip_ObjectLoop.Enabled = True
            graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = True
        End If

        If eventCtrl.copyEventObjectList.Count > 0 Then
            graphAreaPanelContextMenuStrip_Paste.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' The menu copy uses the single selection when no range exists; runCopyCommand below checks
    ''' the single selection first instead.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_Copy_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_Copy.Click

        If rangeObjectList.Count = 0 Then
            selectCopy()
        Else
            rangeCopy()
        End If

    End Sub

    Public Sub runCopyCommand()
        If selectObjectId > -1 Then
            selectCopy()
        ElseIf rangeObjectList.Count > 0 Then
            rangeCopy()
        End If
    End Sub

    ''' <summary>
    ''' Fills eventCtrl's copy buffer with the range's objects and with every loop lying wholly
    ''' inside the range, rewritten as positions within the range. A loop counts as inside when the
    ''' number of its members found in the range equals its size. Example: range [4, 5, 6] with loop
    ''' [5, 6] copies the loop as [1, 2].
    ''' </summary>
    Private Sub rangeCopy()

        Dim rangeObjectCount As Integer = 0
        eventCtrl.copyEventObjectList.Clear()

        For i As Integer = 0 To rangeObjectList.Count - 1
            eventCtrl.copyEventObjectList.Add(eventTimeLine.eventObjectList(rangeObjectList(i)))
        Next

        eventCtrl.copyEventObjectLoopList.Clear()

        For i As Integer = 0 To eventTimeLine.eventLoopList.Count - 1
            rangeObjectCount = 0

            For j As Integer = 0 To rangeObjectList.Count - 1
                If eventTimeLine.eventLoopList(i).IndexOf(rangeObjectList(j)) > -1 Then
                    rangeObjectCount += 1
                End If
            Next

            If eventTimeLine.eventLoopList(i).Count = rangeObjectCount Then
                eventCtrl.copyEventObjectLoopList.Add(New List(Of Integer))

                For j As Integer = 0 To eventTimeLine.eventLoopList(i).Count - 1
                    eventCtrl.copyEventObjectLoopList(eventCtrl.copyEventObjectLoopList.Count - 1).Add(rangeObjectList.IndexOf(eventTimeLine.eventLoopList(i)(j)))
                Next
            End If
        Next

        ' Span of the copied range, from the first object's start to the last one's end.
        eventCtrl.copyDuration = eventTimeLine.eventObjectList(rangeObjectList(rangeObjectList.Count - 1)).EndTime - eventTimeLine.eventObjectList(rangeObjectList(0)).StartTime

    End Sub

    ''' <summary>
    ''' Copies only the selected object; a loop goes along only when it consists of that object
    ''' alone, stored as position 0.
    ''' </summary>
    Private Sub selectCopy()
        If selectObjectId = -1 Then
            Return
        End If

        eventCtrl.copyEventObjectList.Clear()

        eventCtrl.copyEventObjectList.Add(eventTimeLine.eventObjectList(selectObjectId))

        eventCtrl.copyEventObjectLoopList.Clear()

        For i As Integer = 0 To eventTimeLine.eventLoopList.Count - 1
            If eventTimeLine.eventLoopList(i).IndexOf(selectObjectId) > -1 Then
                If eventTimeLine.eventLoopList(i).Count = 1 Then
                    eventCtrl.copyEventObjectLoopList.Add(New List(Of Integer))
                    eventCtrl.copyEventObjectLoopList(eventCtrl.copyEventObjectLoopList.Count - 1).Add(0)
                End If
            End If
        Next

    End Sub


    Private Sub graphAreaPanelContextMenuStrip_Paste_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_Paste.Click

        runPasteCommand()
    End Sub

    ''' <summary>
    ''' Pastes eventCtrl's copy buffer at the pointer time (circle start plus indexOfTimeLine). The
    ''' loop table is copied first so the undo record can restore the loops as they were. Each
    ''' pasted object is a new EventObject built from the copy, and copied loops are recreated over
    ''' the new indexes. Running past timeline_len, overlapping an object, or failing
    ''' isOverPatternNum shows a dialog; the last case after insertion is rolled back through
    ''' runDeleteCommand without undo.
    ''' </summary>
    Public Sub runPasteCommand()
        Dim startTime As Integer
        Dim newTime As Integer
        Dim timeOffset As Integer
        Dim counter As Integer
        Dim loopCounter As Integer
        Dim eventObjectIdList As List(Of Integer)
        Dim newEventObject As EventObject
        Dim eventObjectList As List(Of Object) = New List(Of Object)()
        Dim newLoop As List(Of Integer) = New List(Of Integer)()
        Dim fNewLoopRecord As Boolean
        Dim newLoopList As List(Of List(Of Integer)) = New List(Of List(Of Integer))()
        Dim eventObjectIndex As Integer
        Dim findIndex As Integer
        Dim fRegistedLoop As Boolean
        Dim undoObject As UnRedoObject

        Dim loopConvIndex As Integer
        Dim loopConvc As Integer
        Dim loopConvLoopindex As Integer
        Dim undoParamObject As UnRedoObject

        If eventCtrl.copyEventObjectList.Count = 0 Then
            Return
        End If

        For i As Integer = 0 To eventTimeLine.eventLoopList.Count - 1
            newLoopList.Add(New List(Of Integer))
            For j As Integer = 0 To eventTimeLine.eventLoopList(i).Count - 1
                newLoopList(i).Add(eventTimeLine.eventLoopList(i)(j))
            Next
        Next

        ' Single object: its start is the pointer time and its end is start plus Duration.
        If eventCtrl.copyEventObjectList.Count = 1 Then
            startTime = getCircleStartTime() + indexOfTimeLine

            If startTime + eventCtrl.copyEventObjectList(0).Duration > eventCtrl.timeline_len Then
                Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                Return
            End If

            If eventTimeLine.checkEventObjectTimeIntersects(startTime, startTime + eventCtrl.copyEventObjectList(0).Duration, -1) = False Then
                newEventObject = New EventObject(DirectCast(eventCtrl.copyEventObjectList(0), EventObject))
                newEventObject.StartTime = startTime
                newEventObject.EndTime = startTime + newEventObject.Duration

                ' Pre-check with one extra object before anything is inserted.
                If eventTimeLine.isOverPatternNum(1, Nothing) = False Then
                    Common.showOkDialog("", "設定可能な最大数[" & CStr(512) & "]を超えています。")
                    Return
                End If

                eventTimeLine.eventObjectList.Add(newEventObject)

                ' After sorting, the new object's index is found with IndexOf, because its
                ' position depends on its start time.
                eventTimeLine.fSort = True
                eventTimeLine.sortEventObjectList()

                eventObjectIdList = New List(Of Integer)
                eventObjectIdList.Add(eventTimeLine.eventObjectList.IndexOf(newEventObject))

                ' copyEventObjectLoopList holds positions within the pasted set, and
                ' eventObjectIdList maps them to list indexes. A copied loop is added only if none
                ' of its mapped members already belongs to a loop.
                fRegistedLoop = False
                With eventCtrl
                    If .copyEventObjectLoopList.Count > 0 Then
                        For i As Integer = 0 To .copyEventObjectLoopList.Count - 1
                            fRegistedLoop = False
                            For j As Integer = 0 To .copyEventObjectLoopList(i).Count - 1
                                For k As Integer = 0 To eventTimeLine.eventLoopList.Count - 1
                                    If eventTimeLine.eventLoopList(k).IndexOf(eventObjectIdList(.copyEventObjectLoopList(i)(j))) <> -1 Then
                                        fRegistedLoop = True
                                    End If
                                Next
                                If fRegistedLoop Then
                                    Exit For
                                End If
                            Next
                            If fRegistedLoop = False Then
                                eventTimeLine.eventLoopList.Add(New List(Of Integer))
                                For j As Integer = 0 To .copyEventObjectLoopList(i).Count - 1
                                    eventTimeLine.eventLoopList(eventTimeLine.eventLoopList.Count - 1).Add(eventObjectIdList(.copyEventObjectLoopList(i)(j)))
                                Next
                            End If
                        Next
                    End If
                End With

                If eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                    Common.showOkDialog("", "設定可能な最大数[" & CStr(512) & "]を超えています。")
                    runDeleteCommand(eventObjectIdList, False)
                    Return
                End If

                ' Unless an undo or redo is running, a SET_OBJECT record is stored: the new index,
                ' the object, then the loop table from before the paste.
                If eventSetting.fRunUnRedo = False Then
                    undoObject = New UnRedoObject()
                    undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.SET_OBJECT
                    undoObject.parameterBuffer.Add(eventTimeLine.eventObjectList.IndexOf(newEventObject))
                    undoObject.objectBuffer.Add(newEventObject)

                    undoObject.parameterBuffer.Add(newLoopList.Count)

                    For j As Integer = 0 To newLoopList.Count - 1
                        undoObject.parameterBuffer.Add(newLoopList(j).Count)
                        undoObject.parameterBuffer.AddRange(newLoopList(j))
                    Next

                    eventSetting.addUndoObject(undoObject)
                End If

            Else
                Call Common.showOkDialog("", "貼り付け先にオブジェクトが存在します。")
            End If

        Else
            ' Pre-check with the full number of copied objects.
            If eventTimeLine.isOverPatternNum(eventCtrl.copyEventObjectList.Count, Nothing) = False Then
                Common.showOkDialog("", "設定可能な最大数[" & CStr(512) & "]を超えています。")
                Return
            End If

            startTime = getCircleStartTime() + indexOfTimeLine

            timeOffset = eventCtrl.copyEventObjectList(eventCtrl.copyEventObjectList.Count - 1).EndTime - eventCtrl.copyEventObjectList(0).StartTime

            newTime = 0
            counter = 0

            If startTime + timeOffset > eventCtrl.timeline_len Then
                Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                Return
            End If

            ' Starts keep the copied start-to-start spacing. Example: copied starts 100, 250 and
            ' 400 pasted at 1000 become 1000, 1150 and 1300. Every target is checked before any
            ' object is added, so a conflict leaves the list unchanged.
            For i As Integer = 0 To eventCtrl.copyEventObjectList.Count - 1
                counter += If((i = 0), 0, eventCtrl.copyEventObjectList(i).StartTime - eventCtrl.copyEventObjectList(i - 1).StartTime)
                newTime = startTime + counter

                If eventTimeLine.checkEventObjectTimeIntersects(newTime, newTime + eventCtrl.copyEventObjectList(i).Duration, -1) Then
                    Common.showOkDialog("", "貼り付け先にオブジェクトが存在します。")
                    Return
                End If

            Next

            counter = 0
            For i As Integer = 0 To eventCtrl.copyEventObjectList.Count - 1
                counter += If((i = 0), 0, eventCtrl.copyEventObjectList(i).StartTime - eventCtrl.copyEventObjectList(i - 1).StartTime)
                newTime = startTime + counter
                newEventObject = New EventObject(DirectCast(eventCtrl.copyEventObjectList(i), EventObject))
                newEventObject.StartTime = newTime
                newEventObject.EndTime = newEventObject.StartTime + newEventObject.Duration
                eventTimeLine.eventObjectList.Add(newEventObject)
                eventObjectList.Add(newEventObject)
            Next

            eventTimeLine.fSort = True
            eventTimeLine.sortEventObjectList()

            eventObjectIdList = New List(Of Integer)

            For i As Integer = 0 To eventObjectList.Count - 1
                eventObjectIdList.Add(eventTimeLine.eventObjectList.IndexOf(DirectCast(eventObjectList(i), EventObject)))
            Next

            fRegistedLoop = False
            With eventCtrl
                If .copyEventObjectLoopList.Count > 0 Then
                    For i As Integer = 0 To .copyEventObjectLoopList.Count - 1
                        fRegistedLoop = False
                        For j As Integer = 0 To .copyEventObjectLoopList(i).Count - 1
                            For k As Integer = 0 To eventTimeLine.eventLoopList.Count - 1
                                If eventTimeLine.eventLoopList(k).IndexOf(eventObjectIdList(.copyEventObjectLoopList(i)(j))) <> -1 Then
                                    fRegistedLoop = True
                                End If
                            Next
                            If fRegistedLoop Then
                                Exit For
                            End If
                        Next
                        If fRegistedLoop = False Then
                            eventTimeLine.eventLoopList.Add(New List(Of Integer))
                            For j As Integer = 0 To .copyEventObjectLoopList(i).Count - 1
                                eventTimeLine.eventLoopList(eventTimeLine.eventLoopList.Count - 1).Add(eventObjectIdList(.copyEventObjectLoopList(i)(j)))
                            Next
                        End If
                    Next
                End If
            End With

            If eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                Common.showOkDialog("", "設定可能な最大数[" & CStr(512) & "]を超えています。")
                runDeleteCommand(eventObjectIdList, False)
                Return
            End If

            If eventSetting.fRunUnRedo = False Then
                undoObject = New UnRedoObject()
                undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.SET_OBJECT
                ' The record lists the new indexes in paste order, then the pasted objects, then
                ' the loop table from before the paste.
                For i As Integer = 0 To eventObjectList.Count - 1
                    undoObject.parameterBuffer.Add(eventTimeLine.eventObjectList.IndexOf(DirectCast(eventObjectList(i), EventObject)))
                Next
                undoObject.objectBuffer.AddRange(eventObjectList)

                undoObject.parameterBuffer.Add(newLoopList.Count)

                For j As Integer = 0 To newLoopList.Count - 1
                    undoObject.parameterBuffer.Add(newLoopList(j).Count)
                    undoObject.parameterBuffer.AddRange(newLoopList(j))
                Next

                eventSetting.addUndoObject(undoObject)
            End If
        End If


        ' Sorting again and recolouring after either path keeps list order and colours consistent
        ' with the new objects.
        eventTimeLine.fSort = True
        eventTimeLine.sortEventObjectList()
        eventTimeLine.updateEventObjectColor()
        refreshView()
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Delete_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_Delete.Click

        runDeleteCommand(Nothing, True)

    End Sub

    ''' <summary>
    ''' Deletes the given indexes, or the range when removeList is Nothing; with one index, or with
    ''' none, the single selection is deleted instead. A REMOVE_OBJECT record (indexes and objects,
    ''' then the loop table) is built first, and if isOverPatternNum fails for the indexes to be
    ''' removed nothing is deleted. fAddUndo False is used by the paste rollback.
    ''' </summary>
    Public Sub runDeleteCommand(Optional removeList As List(Of Integer) = Nothing, Optional fAddUndo As Boolean = True)

        Dim ff As Boolean = False
        Dim undoObject As UnRedoObject
        Dim i As Integer
        Dim removeObjectList = New List(Of Integer)

        If removeList Is Nothing Then
            removeObjectList.AddRange(rangeObjectList)
        Else
            removeObjectList.AddRange(removeList)
        End If

        undoObject = New UnRedoObject()
        undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.REMOVE_OBJECT

        If removeObjectList.Count > 1 Then

            ' Descending order keeps lower indexes valid while higher ones are removed. Example:
            ' removing [3, 4, 7] takes 7, then 4, then 3.
            For i = removeObjectList.Count - 1 To 0 Step -1
                undoObject.parameterBuffer.Add(removeObjectList(i))
                undoObject.objectBuffer.Add(eventTimeLine.eventObjectList(removeObjectList(i)))
            Next

            undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList.Count)

            For i = 0 To eventTimeLine.eventLoopList.Count - 1
                undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i).Count)
                undoObject.parameterBuffer.AddRange(eventTimeLine.eventLoopList(i))
            Next

            If eventTimeLine.isOverPatternNum(0, New List(Of Integer)(removeObjectList)) = False Then
                Common.showOkDialog("", "オブジェクトを削除する事により設定可能な最大数[" & CStr(512) & "]を超える為削除出来ませんでした。")
                Return
            End If

            For i = removeObjectList.Count - 1 To 0 Step -1
                eventTimeLine.removeEventObject(removeObjectList.Item(i), False, False)
            Next
            If fAddUndo Then
                eventSetting.addUndoObject(undoObject)
            End If

        Else

            ' A single index becomes the selection so the single-object path removes it; with an
            ' empty list the current selection, if any, is deleted.
            If removeObjectList.Count = 1 Then
                selectObjectId = removeObjectList(0)
            End If

            If selectObjectId > -1 Then
                undoObject.parameterBuffer.Add(selectObjectId)
                undoObject.objectBuffer.Add(eventTimeLine.eventObjectList(selectObjectId))

                undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList.Count)

                For i = 0 To eventTimeLine.eventLoopList.Count - 1
                    undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i).Count)
                    undoObject.parameterBuffer.AddRange(eventTimeLine.eventLoopList(i))
                Next

                If eventTimeLine.isOverPatternNum(0, New List(Of Integer)({selectObjectId})) = False Then
                    Common.showOkDialog("", "オブジェクトを削除する事により設定可能な最大数[" & CStr(512) & "]を超える為削除出来ませんでした。")
                    Return
                End If

                eventTimeLine.removeEventObject(selectObjectId, True, False)
                If fAddUndo Then
                    eventSetting.addUndoObject(undoObject)
                End If
            End If

        End If

        ' Selection, range, hover and property panel are cleared after a delete because stored
        ' indexes no longer match the list.
        clearRangeSelectInfo()

        selectObjectId = -1
        preSelectObjectId = -1
        eventSetting.EventObjectPropertyControl.clearObjectProperty()
        eventTimeLine.fSort = True
        eventTimeLine.sortEventObjectList()
        If eventTimeLine IsNot Nothing Then
            eventTimeLine.isOverPatternNum(0, Nothing)
        End If

        refreshView()

    End Sub


    Private Sub graphAreaPanelContextMenuStrip_ObjectLoop_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_ObjectLoop.Click


        If rangeObjectList.Count = 0 Then
            selectObjectLoop()
        Else
            rangeObjectLoop()
        End If

    End Sub

    ''' <summary>
    ''' After confirmation, removes the first loop containing the selected object, recording a
    ''' REMOVE_LOOP entry with the loop's index, size and members before the removal.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_LoopRelease_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_LoopRelease.Click

        Dim undoObject As UnRedoObject = New UnRedoObject()

        If Common.showOkCancelDialog("", "選択されているオブジェクトが登録されているループグループを削除します。" & vbCrLf & "宜しいですか？") = Windows.Forms.DialogResult.Cancel Then
            Return
        End If

        Dim loopCounter As Integer
        Dim delLoopIndex As Integer

        For loopCounter = 0 To eventTimeLine.eventLoopList.Count - 1
            If eventTimeLine.eventLoopList(loopCounter).IndexOf(selectObjectId) > -1 Then
                delLoopIndex = loopCounter
                Exit For
            End If
        Next

        If delLoopIndex = -1 Then
            Return
        End If

        undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.REMOVE_LOOP

        undoObject.parameterBuffer.Add(delLoopIndex)
        undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(delLoopIndex).Count)
        undoObject.parameterBuffer.AddRange(eventTimeLine.eventLoopList(delLoopIndex))

        eventSetting.addUndoObject(undoObject)

        eventTimeLine.eventLoopList.RemoveAt(delLoopIndex)
        If eventTimeLine IsNot Nothing Then
            eventTimeLine.isOverPatternNum(0, Nothing)
        End If
        refreshView()

    End Sub

    ''' <summary>
    ''' Makes a one-member loop of the selected object unless it already belongs to a loop. The
    ''' ADD_LOOP record holds the new loop's index, size and members; if isOverPatternNum then
    ''' fails, the new loop is removed and nothing is recorded.
    ''' </summary>
    Private Sub selectObjectLoop()
        Dim i As Integer
        Dim j As Integer
        Dim undoObject As UnRedoObject = New UnRedoObject()
        Dim selectIndecis As List(Of Integer) = New List(Of Integer)
        Dim start As Integer
        Dim ends As Integer
        Dim notInLoop As Boolean = True
        Dim loopCounter As Integer
        Dim registListCounter As Integer

        selectIndecis.Add(selectObjectId)

        For i = 0 To eventTimeLine.eventLoopList.Count - 1
            For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                If selectIndecis.IndexOf(eventTimeLine.eventLoopList(i)(j)) > -1 Then
                    notInLoop = False
                    Exit For
                End If
            Next

            If notInLoop = False Then
                Exit For
            End If
        Next

        If notInLoop Then
            eventTimeLine.eventLoopList.Add(New List(Of Integer))

            For registListCounter = 0 To selectIndecis.Count - 1
                eventTimeLine.eventLoopList(eventTimeLine.eventLoopList.Count - 1).Add(selectIndecis(registListCounter))
            Next

            undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.ADD_LOOP
            undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList.Count - 1)
            undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(eventTimeLine.eventLoopList.Count - 1).Count)
            undoObject.parameterBuffer.AddRange(selectIndecis)

            If eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                Common.showOkDialog("", "設定可能な最大数[" & CStr(512) & "]を超えています。")
                eventTimeLine.eventLoopList.RemoveAt(eventTimeLine.eventLoopList.Count - 1)
                Return
            End If

            eventSetting.addUndoObject(undoObject)

        Else
            Call Common.showOkDialog("", "すでにループ登録されているオブジェクトが含まれています。")

        End If

        refreshView()
    End Sub

    ''' <summary>
    ''' Same as selectObjectLoop for the whole range: the loop is refused if any range member
    ''' already belongs to a loop.
    ''' </summary>
    Private Sub rangeObjectLoop()
        Dim i As Integer
        Dim j As Integer

        Dim start As Integer = Math.Min(rangeStart, rangeEnd)
        Dim ends As Integer = Math.Max(rangeStart, rangeEnd)
        Dim notInLoop As Boolean = True
        Dim loopCounter As Integer
        Dim registListCounter As Integer
        Dim undoObject As UnRedoObject = New UnRedoObject()

        For i = 0 To eventTimeLine.eventLoopList.Count - 1
            For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                If rangeObjectList.IndexOf(eventTimeLine.eventLoopList(i)(j)) > -1 Then
                    notInLoop = False
                    Exit For
                End If
            Next
            If notInLoop = False Then
                Exit For
            End If
        Next

        If notInLoop Then
            eventTimeLine.eventLoopList.Add(New List(Of Integer))

            For registListCounter = 0 To rangeObjectList.Count - 1
                eventTimeLine.eventLoopList(eventTimeLine.eventLoopList.Count - 1).Add(rangeObjectList(registListCounter))
            Next

            undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.ADD_LOOP
            undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList.Count - 1)
            undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(eventTimeLine.eventLoopList.Count - 1).Count)
            undoObject.parameterBuffer.AddRange(rangeObjectList)

            If eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                Call Common.showOkDialog("", "設定可能な最大数[" & CStr(512) & "]を超えています。")
                eventTimeLine.eventLoopList.RemoveAt(eventTimeLine.eventLoopList.Count - 1)
                Return
            End If

            eventSetting.addUndoObject(undoObject)

        Else
            Call Common.showOkDialog("", "すでにループ登録されているオブジェクトが含まれています。")

        End If

        refreshView()
    End Sub

    ''' <summary>
    ''' Moves the selection or the range to a start time chosen in ObjectStartTimeSettingWindow. The
    ''' object order is captured first because sorting after the move changes indexes; loops tied to
    ''' the moved objects are removed and rebuilt under the new indexes, and the record's index
    ''' slots are remapped through that captured order. Cancelling the dialog or hitting an overlap
    ''' leaves everything as it was.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_SetSelectObjectStartTime_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Click

        Dim startTime As Integer = 0
        Dim timeCode As Integer
        Dim i As Integer
        Dim j As Integer

        Dim loopObjectList = New List(Of Integer)()
        Dim loopList = New List(Of Object)()
        Dim totalLength As Integer
        Dim undoObject As UnRedoObject = New UnRedoObject()
        Dim doDelLoop As Boolean
        Dim beforIndexOfObjectList As List(Of Object) = New List(Of Object)()
        Dim loopIndex As Integer
        Dim fLoopFound As Boolean

        Using tmpWindow As ObjectStartTimeSettingWindow = New ObjectStartTimeSettingWindow()
            tmpWindow.setTimePunc(eventCtrl.time_punc)
            tmpWindow.setDayAcrossEightMode(eventCtrl.dayAcrossMode = DayAcrossMode.EIGHT)

            For i = 0 To eventTimeLine.eventObjectList.Count - 1
                beforIndexOfObjectList.Add(eventTimeLine.eventObjectList(i))
            Next
            undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.MOUSE_CTRL

            If rangeObjectList.Count = 0 Then
                ' loopObjectList holds the original start times of the moved objects, not loops.
                loopObjectList.Add(eventTimeLine.eventObjectList(selectObjectId).StartTime)
                undoObject.objectBuffer.Add(eventTimeLine.eventObjectList(selectObjectId))

                undoObject.parameterBuffer.Add(selectObjectId)
                undoObject.parameterBuffer.Add(eventTimeLine.eventObjectList(selectObjectId).StartTime)
                undoObject.parameterBuffer.Add(0)
                undoObject.parameterBuffer.Add(eventTimeLine.eventObjectList(selectObjectId).EndTime)
                undoObject.parameterBuffer.Add(0)
                undoObject.parameterBuffer.Add(0)
                undoObject.parameterBuffer.Add(0)

                undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList.Count)

                For i = 0 To eventTimeLine.eventLoopList.Count - 1
                    undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i).Count)
                    For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                        undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i)(j))
                    Next j
                Next i

                tmpWindow.setTimeCode(eventTimeLine.eventObjectList(selectObjectId).StartTime)
                tmpWindow.setObjectLength(eventTimeLine.eventObjectList(selectObjectId).Duration)
                If tmpWindow.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                    Return
                End If

                ' The overlap check excludes the object being moved.
                If eventTimeLine.checkEventObjectTimeIntersects(tmpWindow.getTimeCode(), tmpWindow.getTimeCode() + eventTimeLine.eventObjectList(selectObjectId).Duration, selectObjectId) Then
                    Common.showOkDialog("", "指定した時間は他のオブジェクトと重なります。")
                    Return
                End If

                ' A one-member loop on the object is removed and its object remembered, so the
                ' loop can be added again under the object's index after sorting.
                For i = 0 To eventTimeLine.eventLoopList.Count - 1
                    If eventTimeLine.eventLoopList(i).Count = 1 Then
                        If eventTimeLine.eventLoopList(i).Item(0) = selectObjectId Then
                            loopList.Add(eventTimeLine.eventObjectList(selectObjectId))
                            eventTimeLine.eventLoopList.RemoveAt(i)
                            Exit For
                        End If
                    End If
                Next

                eventTimeLine.eventObjectList(selectObjectId).StartTime = tmpWindow.getTimeCode()
                eventTimeLine.eventObjectList(selectObjectId).EndTime = tmpWindow.getTimeCode() + eventTimeLine.eventObjectList(selectObjectId).Duration


                ' Slots 2 and 4 take the new start and end.
                undoObject.parameterBuffer(2) = eventTimeLine.eventObjectList(selectObjectId).StartTime
                undoObject.parameterBuffer(4) = eventTimeLine.eventObjectList(selectObjectId).EndTime

            Else
                For i = 0 To rangeObjectList.Count - 1
                    undoObject.objectBuffer.Add(eventTimeLine.eventObjectList(rangeObjectList(i)))

                    undoObject.parameterBuffer.Add(rangeObjectList(i))
                    undoObject.parameterBuffer.Add(eventTimeLine.eventObjectList(rangeObjectList(i)).StartTime)
                    undoObject.parameterBuffer.Add(0)
                    undoObject.parameterBuffer.Add(eventTimeLine.eventObjectList(rangeObjectList(i)).EndTime)
                    undoObject.parameterBuffer.Add(0)
                    undoObject.parameterBuffer.Add(0)
                    undoObject.parameterBuffer.Add(0)
                Next

                undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList.Count)

                For i = 0 To eventTimeLine.eventLoopList.Count - 1
                    undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i).Count)
                    For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                        undoObject.parameterBuffer.Add(eventTimeLine.eventLoopList(i)(j))
                    Next j
                Next i

                ' The dialog shows the range's first start and its whole span, from the first
                ' start to the last end.
                totalLength = eventTimeLine.eventObjectList(rangeObjectList(rangeObjectList.Count - 1)).EndTime - eventTimeLine.eventObjectList(rangeObjectList(0)).StartTime

                tmpWindow.setTimeCode(eventTimeLine.eventObjectList(rangeObjectList(0)).StartTime)
                tmpWindow.setObjectLength(totalLength)

                For i = 0 To rangeObjectList.Count - 1
                    loopObjectList.Add(eventTimeLine.eventObjectList(rangeObjectList(i)).StartTime)
                Next

                If tmpWindow.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                    Return
                End If

                ' The overlap check covers the whole span and excludes the range's own objects.
                If eventTimeLine.checkEventObjectTimeIntersects(tmpWindow.getTimeCode(), tmpWindow.getTimeCode() + totalLength, rangeObjectList.ToArray()) Then
                    Common.showOkDialog("", "指定した時間は他のオブジェクトと重なります。")
                    Return
                End If

                ' Only the first loop made entirely of range members is removed and remembered for
                ' rebuilding.
                For i = 0 To eventTimeLine.eventLoopList.Count - 1
                    doDelLoop = True
                    For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                        If rangeObjectList.IndexOf(eventTimeLine.eventLoopList(i)(j)) = -1 Then
                            doDelLoop = False
                        End If
                    Next

                    If doDelLoop Then
                        For j = 0 To eventTimeLine.eventLoopList(i).Count - 1
                            loopList.Add(eventTimeLine.eventObjectList(eventTimeLine.eventLoopList(i)(j)))
                        Next
                        eventTimeLine.eventLoopList.RemoveAt(i)
                        Exit For
                    End If
                Next

                startTime = 0

                ' New starts keep the original spacing. Example: starts 500, 620 and 800 moved to
                ' 2000 become 2000, 2120 and 2300.
                For i = 0 To rangeObjectList.Count - 1
                    startTime += If((i = 0), 0, loopObjectList(i) - loopObjectList(i - 1))
                    timeCode = tmpWindow.getTimeCode() + startTime

                    eventTimeLine.eventObjectList(rangeObjectList(i)).StartTime = timeCode
                    eventTimeLine.eventObjectList(rangeObjectList(i)).EndTime = timeCode + eventTimeLine.eventObjectList(rangeObjectList(i)).Duration

                    ' Slots 7 * i + 2 and 7 * i + 4 take each object's new start and end.
                    undoObject.parameterBuffer(7 * i + 2) = eventTimeLine.eventObjectList(rangeObjectList(i)).StartTime
                    undoObject.parameterBuffer(7 * i + 4) = eventTimeLine.eventObjectList(rangeObjectList(i)).EndTime
                Next
            End If

            eventTimeLine.fSort = True
            eventTimeLine.sortEventObjectList()

            ' After sorting, the remembered loop is added again unless an existing loop already
            ' contains all its objects at their new indexes.
            If loopList.Count > 0 Then
                For i = 0 To eventTimeLine.eventLoopList.Count - 1
                    fLoopFound = True
                    For j = 0 To loopList.Count - 1
                        loopIndex = eventTimeLine.eventLoopList(i).IndexOf(eventTimeLine.eventObjectList.IndexOf(DirectCast(loopList(j), EventObject)))

                        If loopIndex = -1 Then
                            fLoopFound = False
                            Exit For
                        End If
                    Next
                    If fLoopFound Then
                        Exit For
                    End If
                Next
            End If

            If fLoopFound = False AndAlso loopList.Count > 0 Then
                eventTimeLine.eventLoopList.Add(New List(Of Integer))

                For j = 0 To loopList.Count - 1
                    eventTimeLine.eventLoopList(eventTimeLine.eventLoopList.Count - 1).Add(eventTimeLine.eventObjectList.IndexOf(DirectCast(loopList(j), EventObject)))
                Next
            End If

            ' Slot 0 of each record still holds the index from before the move; it is mapped to
            ' the object through the captured order and then to that object's index after sorting.
            If rangeObjectList.Count > 0 Then
                For loopIndex = 0 To rangeObjectList.Count - 1
                    undoObject.parameterBuffer(7 * loopIndex + 0) = eventTimeLine.eventObjectList.IndexOf(DirectCast(beforIndexOfObjectList(undoObject.parameterBuffer(7 * loopIndex + 0)), EventObject))
                Next
            Else
                undoObject.parameterBuffer(0) = eventTimeLine.eventObjectList.IndexOf(DirectCast(beforIndexOfObjectList(undoObject.parameterBuffer(0)), EventObject))
            End If

            ' If the count check fails after the move, eventSetting.runUndo(False) is called and
            ' this record is not added.
            If eventTimeLine.isOverPatternNum(0, Nothing) = False Then
                Common.showOkDialog("", "オブジェクトが移動する事により設定可能な最大数[" & CStr(512) & "]を超えます。")
                eventSetting.runUndo(False)
                Return
            End If

            eventSetting.addUndoObject(undoObject)

            refreshView()
        End Using


    End Sub
    ''' <summary>
    ''' Returns the time as an Integer display time, converted by eventCtrl's day-across rule when
    ''' eventCtrl is set and left unchanged otherwise.
    ''' </summary>
    Public Function getConsideringDayAcrossDisplayTimeNum(time) As Object
        getConsideringDayAcrossDisplayTimeNum = CInt(time)

        If eventCtrl IsNot Nothing Then
            getConsideringDayAcrossDisplayTimeNum = CInt(eventCtrl.getConsideringDayAcrossDisplayTimeNum(time))
        End If
    End Function

End Class
