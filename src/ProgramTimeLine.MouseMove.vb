' Handles pointer motion over the graph panel by turning the pointer's angle into a timeline
' position and acting on it according to ctrlMode and the current drag state. The possible actions
' are updating the time label and tooltip, scrolling when the pointer crosses the 0/360 degree
' seam, setting the simulation A/B points while Alt is held, moving or resizing the grabbed color
' objects, extending a range selection, or choosing the hover cursor and hover highlight.
' beforIndexOfTimeLine, beforMousePointAngle and beforMousePoint are written at the end of each
' call and read on the next one to detect wrap-around and seam crossings. grabTime is refreshed
' after each grab move, so grabMoveNum is always the step since the previous event rather than
' since the grab began. Mode 1 routes scrolling and simulation through main, and mode 2 routes
' them through parrent.
Partial Public Class ProgramTimeLine
    Inherits System.Windows.Forms.UserControl


    Private Sub graphAreaPanel_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles graphAreaPanel.MouseMove
        Dim insertPoint As Integer
        Dim insertLength As Integer

        Dim i, j, k As Integer
        Dim beforeObject As Object
        Dim nextObject As Object
        Dim sumObjectLength As Integer
        Dim sumInsertTime As Integer
        Dim getPos As Double
        Dim checkInsertFull As Boolean
        Dim flgShortObjectExist As Boolean
        Dim fForcingTimerProc As Boolean
        Dim forcingMouseMove As Boolean
        Dim moveStartPoint, moveEndPoint As Integer
        Dim grabObjectTotalTime As Integer
        Dim insertPointEnd_double As Double
        Dim deg, devideRange As Double
        Dim edgeWidth As Double
        Dim getContaintsViewObjectRet As Object
        Dim localMousePoint As Point
        Dim rect As Drawing.Rectangle
        Dim getContainteColorObjectRet As Object
        Dim getContaintePreObjectRet As Object


        devideRange = ms_width / 2
        ' devideHeight starts at ms_width but is overwritten with one percent of the grabbed
        ' group's length before either resize branch reads it.
        Dim devideHeight As Double = ms_width

        localMousePoint = Me.graphAreaPanel.PointToClient(Cursor.Position)

        ' Nothing in this handler sets the flag back to False, so grabTime is re-based after every
        ' grab move.
        fForcingTimerProc = True
        getPos = 0
        forcingMouseMove = False
        mouseMovePoint = e.Location
        ' deg is compared against 0–90 and 270–360 further down, so it is an angle in degrees.
        ' With ms_width 10, deg 90.37 gives indexOfTimeLine 903 and indexOfTimeLineDouble 903.7.
        deg = getGraphAreaPanelMousePointDeglee(mouseMovePoint.X, mouseMovePoint.Y)
        indexOfTimeLine = Math.Truncate(deg * ms_width)
        indexOfTimeLineDouble = deg * ms_width

        ' In mode 0 the label shows the raw index without the circle start time. The handler then
        ' only tells main which group is active, refreshes the program view and returns, so none
        ' of the drag logic runs.
        If ctrlMode = 0 Then
            setActiveTimelineLabelText(timeCodeIntegerToString(indexOfTimeLine, main.time_punc, "H:m:s:f", False))
            If ctrlMode = 0 Then
                main.setupPatternViewGroupIndex = myId
                main.refreshProgramView()
                Exit Sub
            End If
        Else
            ' While a forced mouse-up is pending, only the previous-position fields are refreshed.
            ' This keeps the next event from seeing a large jump and treating it as another wrap
            ' or seam crossing.
            If fForcingMouseUp Then
                Me.beforIndexOfTimeLine = Me.indexOfTimeLine
                Me.beforMousePointAngle = deg
                Me.beforMousePoint = e.Location
                Exit Sub
            End If

            'ドラッグ中にスクロールする処理
            If fDragging Or grabObjectIdList.Count > 0 Then
                ' A value of -1 means there is no earlier sample, so wrap detection is skipped.
                If beforIndexOfTimeLine > -1 Then
                    ' At either scroll end, a jump in index larger than a quarter of circleTime
                    ' against the expected direction is treated as the pointer going round the
                    ' circle. Example: with circleTime 3600, moving from index 100 to 3500 differs
                    ' by 3400, which is more than 900, so it counts as a wrap at the left end.
                    If parrentGraphScrollBarValue = 0 Then
                        '一番左にいる場合
                        If indexOfTimeLine > beforIndexOfTimeLine Then
                            '右に移動している
                            If Math.Abs(beforIndexOfTimeLine - indexOfTimeLine) > Me.circleTime / 4 Then
                                '１周たどった場合
                                mouseMovePoint.X = Me.graphAreaPanel.Width / 2
                                ' The pointer X is pinned to the panel's horizontal centre (one
                                ' pixel left of it at the right end), and the angle and index are
                                ' recomputed from there. forcingMouseMove then makes the handler
                                ' call graphAreaPanel_ForcingMouseUp at the end.
                                deg = getGraphAreaPanelMousePointDeglee(mouseMovePoint.X, mouseMovePoint.Y)
                                indexOfTimeLine = Math.Truncate(deg * ms_width)
                                indexOfTimeLineDouble = deg * ms_width
                                forcingMouseMove = True
                            End If
                        End If
                    ElseIf parrentGraphScrollBarValue = parrentGraphScrollBarMaxinum Then
                        '一番右にいる場合
                        If indexOfTimeLine < beforIndexOfTimeLine Then
                            '左に移動している
                            If Math.Abs(indexOfTimeLine - beforIndexOfTimeLine) > Me.circleTime / 4 Then
                                '１周たどった場合
                                mouseMovePoint.X = Me.graphAreaPanel.Width / 2 - 1
                                deg = getGraphAreaPanelMousePointDeglee(mouseMovePoint.X, mouseMovePoint.Y)
                                indexOfTimeLine = Math.Truncate(deg * ms_width)
                                indexOfTimeLineDouble = deg * ms_width
                                forcingMouseMove = True
                            End If
                        End If
                    End If
                End If
            End If
            ' From here on, times are absolute: the circle's start time plus the index within the
            ' circle.
            setActiveTimelineLabelText(timeCodeIntegerToString(getCircleStartTime() + indexOfTimeLine, main.time_punc, "H:m:s:f", False))
            getContaintsViewObjectRet = getContaintsViewObject(indexOfTimeLine)

            preSetToolTipStr = ""

            ' The tooltip text is rebuilt on every move from the object under the pointer and
            ' stays empty when there is none.
            If getContaintsViewObjectRet IsNot Nothing Then
                '現在表示されているカラーオブジェクトの場合
                'ここでToolTipに設定
                '20130123
                '-----------------------------------------------------------------------------
                'エフェクト属性の振り分け
                Select Case getEffectType(getContaintsViewObjectRet)
                    ' Simple effects get a line only when they have a positive fade-in time. Each
                    ' other listed effect type gets a fixed name, and types not listed here leave
                    ' the text empty.
                    Case EFFECT_TYPE.SIMPLE, EFFECT_TYPE.USER_SIMPLE
                        If getContaintsViewObjectRet.FadeInTime > 0 Then
                            preSetToolTipStr = "フェードイン:" & timeCodeIntegerToString(getContaintsViewObjectRet.FadeInTime, main.time_punc, "H:m:s:f", False)
                        End If
                    Case EFFECT_TYPE.RANDOM_FLASH
                        preSetToolTipStr = "ランダムフラッシュエフェクト"
                    Case EFFECT_TYPE.COLOR_FLASH
                        preSetToolTipStr = "カラーフラッシュエフェクト"
                    Case EFFECT_TYPE.RAINBOW
                        preSetToolTipStr = "レインボーエフェクト"
                    Case EFFECT_TYPE.CHASE
                        preSetToolTipStr = "チェイスエフェクト"
                    Case EFFECT_TYPE.WAVE
                        preSetToolTipStr = "ウェーブエフェクト"
                    Case EFFECT_TYPE.RANDOM
                        preSetToolTipStr = "ランダムエフェクト"
                End Select
                '-----------------------------------------------------------------------------
                'ループ属性の振り分け
                For i = 0 To colorLoopList.Count - 1
                    ' A line with the loop's object count is added for every loop list that holds
                    ' this object's index. A line break is placed first only when text already
                    ' exists; String.Count counts characters here.
                    If colorLoopList(i).IndexOf(colorObjectList.IndexOf(getContaintsViewObjectRet)) > -1 Then
                        preSetToolTipStr &= If(preSetToolTipStr.Count <> 0, vbCrLf, "") & "ループ内オブジェクト数:" & colorLoopList(i).Count
                    End If
                Next
            End If


            ' SetToolTip is called only when the text differs from what is shown, so an unchanged
            ' tooltip is not reassigned on every mouse event.
            If preSetToolTipStr.Equals(setToolTipStr) = False Then
                '現在と違う場合、ToolTip書き換え
                setToolTipStr = preSetToolTipStr
                graphAreaToolTip.SetToolTip(Me.graphAreaPanel, setToolTipStr)
            End If


            ' Seam scrolling applies while grabbing, range-dragging or holding Alt. Going from the
            ' 0–90 quadrant straight into 270–360 scrolls back, and the opposite crossing scrolls
            ' forward.
            If grabObjectIdList.Count > 0 Or fDragging Or My.Computer.Keyboard.AltKeyDown Then
                'ドラッグ中のスクロール処理
                If beforMousePointAngle >= 0 And beforMousePointAngle <= 90 Then
                    If deg >= 270 And deg <= 360 Then
                        'プレビュー範囲が囲まれている場合はスクロール

                        If ctrlMode = 2 Then
                            '---->-------------------------------------------------------------------------------------------------------------<----
                            'ここは、ProgramTimeLineSettingのプロパティに代入しないと反応しない。20130526
                            '---->-------------------------------------------------------------------------------------------------------------<----
                            If parrent IsNot Nothing Then
                                ' The scroll position moves by 4 and is clamped at 0. A value of
                                ' 10 becomes 6, while a value of 4 or less becomes 0.
                                ' parrentGraphScrollBarValue is then copied from the bar so the
                                ' wrap checks above see the new position.
                                If parrent.graphScrollBar.Value > 4 Then
                                    parrent.graphScrollBar.Value -= 4
                                Else
                                    parrent.graphScrollBar.Value = 0
                                End If
                                parrentGraphScrollBarValue = parrent.graphScrollBar.Value
                                parrent.graphScrollBar.Update()
                            End If
                        ElseIf ctrlMode = 1 Then
                            If main IsNot Nothing Then
                                If main.graphHScrollBar.Value > 4 Then
                                    main.graphHScrollBar.Value -= 4
                                Else
                                    main.graphHScrollBar.Value = 0
                                End If
                                parrentGraphScrollBarValue = main.graphHScrollBar.Value
                                main.graphHScrollBar.Update()
                                ' In mode 1, main's time view is also told the new scroll value
                                ' and maximum, because only main's scrollbar was moved.
                                main.updateTimelineTimeView(parrentGraphScrollBarValue, parrentGraphScrollBarMaxinum)
                            End If
                        End If
                    End If
                ElseIf beforMousePointAngle >= 270 And beforMousePointAngle <= 360 Then
                    If deg >= 0 And deg <= 90 Then
                        'プレビュー範囲が囲まれている場合はスクロール

                        If ctrlMode = 2 Then
                            '---->-------------------------------------------------------------------------------------------------------------<----
                            'ここは、ProgramTimeLineSettingのプロパティに代入しないと反応しない。20130526
                            '---->-------------------------------------------------------------------------------------------------------------<----
                            If parrent IsNot Nothing Then
                                ' Forward scrolling is clamped at Maximum. With Maximum 100, a
                                ' value of 90 becomes 94, while 97 becomes 100 because 97 is not
                                ' below 96.
                                If parrent.graphScrollBar.Value < parrent.graphScrollBar.Maximum - 4 Then
                                    parrent.graphScrollBar.Value += 4
                                Else
                                    parrent.graphScrollBar.Value = parrent.graphScrollBar.Maximum
                                End If
                                parrentGraphScrollBarValue = parrent.graphScrollBar.Value
                                parrent.graphScrollBar.Update()
                            End If
                        ElseIf ctrlMode = 1 Then
                            If main IsNot Nothing Then
                                If main.graphHScrollBar.Value < main.graphHScrollBar.Maximum - 4 Then
                                    main.graphHScrollBar.Value += 4
                                Else
                                    main.graphHScrollBar.Value = main.graphHScrollBar.Maximum
                                End If
                                parrentGraphScrollBarValue = main.graphHScrollBar.Value
                                main.graphHScrollBar.Update()
                                main.updateTimelineTimeView(parrentGraphScrollBarValue, parrentGraphScrollBarMaxinum)
                            End If
                        End If
                    End If
                End If
            End If

            ' While Alt is held, the move sets the simulation range instead of editing objects, so
            ' grabbed objects and range selection are left untouched.
            If My.Computer.Keyboard.AltKeyDown Then
                '簡易シミュレーション範囲設定中の場合
                If ctrlMode = 2 Then
                    If parrent IsNot Nothing Then
                        With parrent
                            If e.Button = MouseButtons.Left Then
                                ' The left button sets point A, but only when the A button is
                                ' active. The simulation counter is restarted at the same time.
                                If .simulationControlPanel.getAbuttonStatus() Then
                                    '20130629
                                    .simulate_A_point = getCircleStartTime() + indexOfTimeLine
                                    .simulateTotalCounter = .simulate_A_point
                                    '-------------------------------
                                End If
                            ElseIf e.Button = MouseButtons.Right Then
                                ' An empty menu replaces the panel's own context menu so releasing
                                ' the right button does not pop it up. The identity check stops a
                                ' new empty menu from being created on every move.
                                If .simulationControlPanel.getBbuttonStatus() Then
                                    'ドラッグ中にポップアップ表示させない
                                    If Me.graphAreaPanel.ContextMenuStrip Is Me.graphAreaPanelContextMenuStrip Then Me.graphAreaPanel.ContextMenuStrip = New ContextMenuStrip()
                                    .simulate_B_point = getCircleStartTime() + indexOfTimeLine
                                End If
                            End If
                        End With
                    End If
                ElseIf ctrlMode = 1 Then
                    If main IsNot Nothing Then
                        With main
                            If e.Button = MouseButtons.Left Then
                                If .SimulationControlPanel.getAbuttonStatus() Then
                                    '20130629
                                    .simulate_A_point = getCircleStartTime() + indexOfTimeLine
                                    .simulateTotalCounter = .simulate_A_point
                                    '-------------------------------
                                End If
                            ElseIf e.Button = MouseButtons.Right Then
                                If .SimulationControlPanel.getBbuttonStatus() Then
                                    'ドラッグ中にポップアップ表示させない
                                    If Me.graphAreaPanel.ContextMenuStrip Is Me.graphAreaPanelContextMenuStrip Then Me.graphAreaPanel.ContextMenuStrip = New ContextMenuStrip()
                                    .simulate_B_point = getCircleStartTime() + indexOfTimeLine
                                End If
                            End If
                        End With
                    End If
                End If
            Else
                ' The grab branch runs when objects are held. Otherwise it is a range drag, and
                ' otherwise plain hover.
                If grabObjectIdList.Count > 0 Then

                    localMousePoint = Me.graphAreaPanel.PointToClient(Cursor.Position)
                    rect = New Rectangle(0, 0, Me.graphAreaPanel.Width, Me.graphAreaPanel.Height)
                    ' Moves with the cursor outside the panel are ignored. grabTime is still
                    ' re-based below, so that motion is dropped rather than applied later.
                    If rect.Contains(localMousePoint) Then
                        ' This is the step since the last processed event. Example: with grabTime
                        ' 1200 and the pointer now at 1215, each grabbed object shifts by 15.
                        grabMoveNum = getCircleStartTime() + indexOfTimeLine - grabTime

                        ' If grabEndTime is False the whole group is moved. Otherwise grabEndDir
                        ' picks which edge is resized.
                        If grabEndTime = False Then
                            'オブジェクト時間移動
                            For i = 0 To grabObjectIdList.Count - 1
                                With colorObjectList(grabObjectIdList(i))
                                    .StartTime += grabMoveNum
                                    .EndTime = .StartTime + .Duration
                                End With
                            Next
                            beforeObject = Nothing
                            nextObject = Nothing
                            ' The neighbours are taken as the list entries just before the first
                            ' grabbed id and just after the last one. This relies on
                            ' grabObjectIdList holding ascending ids.
                            If grabObjectIdList(0) - 1 >= 0 Then
                                beforeObject = colorObjectList(grabObjectIdList(0) - 1)
                            End If
                            If grabObjectIdList(grabObjectIdList.Count - 1) + 1 <= colorObjectList.Count - 1 Then
                                nextObject = colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1) + 1)
                            End If

                            If beforeObject IsNot Nothing Then
                                ' On overlap with the previous object, the block is snapped so the
                                ' first object starts at that object's end, and every other object
                                ' keeps its offset from the first. Example: previous end 100,
                                ' grabbed starts 90 and 130 give new starts 100 and 140.
                                If colorObjectList(grabObjectIdList(0)).StartTime < beforeObject.EndTime Then
                                    moveEndPoint = colorObjectList(grabObjectIdList(0)).StartTime
                                    moveStartPoint = beforeObject.EndTime
                                    sumInsertTime = 0

                                    For j = 0 To grabObjectIdList.Count - 1
                                        With colorObjectList(grabObjectIdList(j))
                                            If j > 0 Then
                                                sumInsertTime = .StartTime - moveEndPoint
                                            End If
                                            .StartTime = moveStartPoint + sumInsertTime
                                            .EndTime = .StartTime + .Duration
                                        End With
                                    Next
                                End If
                            ElseIf colorObjectList(grabObjectIdList(0)).StartTime < 0 Then
                                ' Without a previous object, the same snap uses 0 as the earliest
                                ' allowed start.
                                moveEndPoint = colorObjectList(grabObjectIdList(0)).StartTime
                                moveStartPoint = 0
                                sumInsertTime = 0

                                For j = 0 To grabObjectIdList.Count - 1
                                    With colorObjectList(grabObjectIdList(j))
                                        If j > 0 Then
                                            sumInsertTime = .StartTime - moveEndPoint
                                        End If
                                        .StartTime = moveStartPoint + sumInsertTime
                                        .EndTime = .StartTime + .Duration
                                    End With
                                Next
                            End If

                            'ループ終端で重なる場合
                            If nextObject IsNot Nothing Then
                                ' On overlap with the next object, the block is pushed back so the
                                ' last object ends at the next object's start, with offsets taken
                                ' from the last end. Example: next start 500, grabbed ends 520 and
                                ' 480 give new ends 500 and 460.
                                If colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime > nextObject.StartTime Then
                                    moveEndPoint = colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime
                                    moveStartPoint = nextObject.StartTime
                                    sumInsertTime = 0

                                    For j = grabObjectIdList.Count - 1 To 0 Step -1
                                        With colorObjectList(grabObjectIdList(j))
                                            If j < grabObjectIdList.Count - 1 Then
                                                sumInsertTime = moveEndPoint - .EndTime
                                            End If
                                            .EndTime = moveStartPoint - sumInsertTime
                                            .StartTime = .EndTime - .Duration
                                        End With
                                    Next
                                End If
                            ElseIf colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime > main.timeline_len Then
                                ' Without a next object, main.timeline_len is the end limit. This
                                ' end clamp runs after the start clamp, so when both apply the end
                                ' limit decides the final position.
                                moveEndPoint = colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime
                                moveStartPoint = main.timeline_len
                                sumInsertTime = 0

                                For j = grabObjectIdList.Count - 1 To 0 Step -1
                                    With colorObjectList(grabObjectIdList(j))
                                        If j < grabObjectIdList.Count - 1 Then
                                            sumInsertTime = moveEndPoint - .EndTime
                                        End If
                                        .EndTime = moveStartPoint - sumInsertTime
                                        .StartTime = .EndTime - .Duration
                                    End With
                                Next
                            End If

                            setActiveTimelineLabelText(timeCodeIntegerToString(colorObjectList(grabObjectIdList(0)).StartTime, main.time_punc, "H:m:s:f", False))
                        ElseIf grabEndDir = 0 Then
                            '後方を掴んでいる
                            Me.grabObjectsLength += -grabMoveNum
                            ' The last object's EndTime stays fixed and the group's start moves,
                            ' so dragging left lengthens the group. grabObjectsLength changes
                            ' before this check, so it keeps following the pointer even when the
                            ' resize is refused. The change is accepted only if the new start is
                            ' at least 0 and no other object intersects the new span.
                            If colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime - grabObjectsLength >= 0 And _
                                checkColorObjectTimeIntersects(colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime - grabObjectsLength, _
                                colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime - grabObjectsLength + grabObjectsLength, grabObjectIdList.ToArray()) = False Then

                                '## 20130131
                                'エフェクトの全長を変えるところ
                                '#############################################################################
                                devideHeight = Me.grabObjectsLength / 100

                                ' Entries in grabObjectPercentageList alternate between an
                                ' object's share and the gap share beside it, as the two k steps
                                ' per object show. The first pass only checks that each new length
                                ' is valid.
                                k = grabObjectPercentageList.Count - 1
                                flgShortObjectExist = True
                                For j = grabObjectIdList.Count - 1 To 0 Step -1
                                    With colorObjectList(grabObjectIdList(j))
                                        If j < grabObjectIdList.Count - 1 Then
                                            k -= 1
                                        End If

                                        If grabObjectPercentageList(k) = 0 Then
                                            k = k - 1
                                            Continue For
                                        End If
                                        Dim beforDevideHeight = devideHeight * grabObjectPercentageList(k)
                                        ' The implicit Double-to-Integer conversion rounds rather
                                        ' than truncates, so 0.4 fails the check below while 0.6
                                        ' passes.
                                        Dim getLoopNum As Integer = beforDevideHeight
                                        If getLoopNum < 1 Then
                                            '手前のオブジェクトが短くなりすぎている場合
                                            flgShortObjectExist = False
                                        End If
                                        '色列を超える長さに拡張できない場合
                                        If getEffectType(colorObjectList(grabObjectIdList(j))) = EFFECT_TYPE.RAINBOW _
                                            AndAlso getLoopNum < colorObjectList(grabObjectIdList(j)).ColorTable.Count Then
                                            ' A rainbow object must keep at least as many units as
                                            ' it has colors in ColorTable.
                                            flgShortObjectExist = False
                                        End If
                                        k -= 1
                                    End With
                                Next
                                ' All lengths are written only when every object passed. Example:
                                ' length 1000 gives one percent 10, and shares 40, 20, 40 with the
                                ' end fixed at 2000 give the last object 1600–2000 and the first
                                ' 1000–1400.
                                If flgShortObjectExist Then

                                    fChangeObjectLength = True
                                    k = grabObjectPercentageList.Count - 1
                                    For j = grabObjectIdList.Count - 1 To 0 Step -1
                                        With colorObjectList(grabObjectIdList(j))
                                            If j < grabObjectIdList.Count - 1 Then
                                                Dim beforDevideHeight = devideHeight * grabObjectPercentageList(k)
                                                insertLength = beforDevideHeight
                                                .EndTime = insertPoint - insertLength
                                                k -= 1
                                            End If

                                            ' Each duration is the object's percentage of the new
                                            ' group length.
                                            .Duration = _
                                            devideHeight * grabObjectPercentageList(CType(k, Global.System.Int32))
                                            .StartTime = .EndTime - .Duration
                                            insertPoint = .StartTime
                                            k -= 1
                                        End With
                                    Next
                                End If
                                '#############################################################################
                            End If
                            setActiveTimelineLabelText(timeCodeIntegerToString(colorObjectList(grabObjectIdList(0)).StartTime, main.time_punc, "H:m:s:f", False))
                        Else
                            '前方を掴んでいる
                            Me.grabObjectsLength += grabMoveNum
                            ' Here the first object's start stays fixed and the group's end moves.
                            ' The new end must not pass main.timeline_len. Holding Shift skips the
                            ' intersection check, because later objects are pushed along instead.
                            If colorObjectList(grabObjectIdList(0)).StartTime + grabObjectsLength <= main.timeline_len And _
                                (My.Computer.Keyboard.ShiftKeyDown Or _
                                checkColorObjectTimeIntersects(colorObjectList(grabObjectIdList(0)).StartTime, _
                                colorObjectList(grabObjectIdList(0)).StartTime + grabObjectsLength, grabObjectIdList.ToArray()) = False) Then

                                '## 20130131
                                'エフェクトの全長を変えるところ
                                '#############################################################################
                                devideHeight = Me.grabObjectsLength / 100

                                k = 0
                                flgShortObjectExist = True
                                For j = 0 To grabObjectIdList.Count - 1
                                    With colorObjectList(grabObjectIdList(j))
                                        If j > 0 Then
                                            k += 1
                                        End If

                                        If grabObjectPercentageList(k) = 0 Then
                                            k = k + 1
                                            Continue For
                                        End If
                                        Dim beforDevideHeight = devideHeight * grabObjectPercentageList(k)
                                        Dim getLoopNum As Integer = beforDevideHeight
                                        If getLoopNum < 1 Then
                                            '手前のオブジェクトが短くなりすぎている場合
                                            flgShortObjectExist = False
                                        End If
                                        '色列を超える長さに拡張できない場合
                                        If getEffectType(colorObjectList(grabObjectIdList(j))) = EFFECT_TYPE.RAINBOW _
                                            AndAlso getLoopNum < colorObjectList(grabObjectIdList(j)).ColorTable.Count Then
                                            flgShortObjectExist = False
                                        End If
                                        k += 1
                                    End With
                                Next

                                If flgShortObjectExist Then

                                    fChangeObjectLength = True
                                    k = 0
                                    ' This mirrors the backward pass. Each object starts after the
                                    ' previous end plus its gap share, and insertPoint carries the
                                    ' running end.
                                    For j = 0 To grabObjectIdList.Count - 1
                                        With colorObjectList(grabObjectIdList(j))
                                            If j > 0 Then
                                                Dim beforDevideHeight = devideHeight * grabObjectPercentageList(k)
                                                insertLength = beforDevideHeight
                                                .StartTime = insertPoint + insertLength
                                                k += 1
                                            End If
                                            .Duration = _
                                            devideHeight * grabObjectPercentageList(CType(k, Global.System.Int32))
                                            .EndTime = .StartTime + .Duration
                                            insertPoint = .EndTime

                                            k += 1
                                        End With
                                    Next

                                    'シフトキーが押されている場合、選択オブジェクトより右側のオブジェクトも移動する
                                    If grabMoveNum > 0 And My.Computer.Keyboard.ShiftKeyDown Then
                                        ' When lengthening with Shift held, every object after the
                                        ' last grabbed id shifts right by the same step, keeping
                                        ' them clear of the longer group.
                                        For j = grabObjectIdList(grabObjectIdList.Count - 1) + 1 To colorObjectList.Count - 1
                                            With colorObjectList(j)
                                                .StartTime += grabMoveNum
                                                .EndTime = .StartTime + .Duration
                                            End With
                                        Next
                                    End If
                                End If
                                '#############################################################################
                            End If
                            ' While the front edge is being dragged, the label follows the group's
                            ' end time.
                            setActiveTimelineLabelText(timeCodeIntegerToString(colorObjectList(grabObjectIdList(grabObjectIdList.Count - 1)).EndTime, main.time_punc, "H:m:s:f", False))
                        End If

                    End If

                    ' Re-basing grabTime to the current absolute position makes the next
                    ' grabMoveNum the step from this event.
                    If fForcingTimerProc Then
                        grabTime = CType(getCircleStartTime() + indexOfTimeLine, Integer)

                        grabTimeDouble = CType(getCircleStartTime() + indexOfTimeLineDouble, Double)
                    End If

                ElseIf fDragging Then
                    ' The cursor is confined to the panel's screen rectangle while a range is
                    ' dragged, and rangeEnd follows the pointer.
                    Dim clientScreenPoint As PointF = Me.graphAreaPanel.PointToScreen(New Point(0, 0))
                    rect = New Rectangle(clientScreenPoint.X, clientScreenPoint.Y, Me.graphAreaPanel.Width, Me.graphAreaPanel.Height)
                    Cursor.Clip = rect

                    rangeEnd = getCircleStartTime() + indexOfTimeLine
                    refreshView()
                Else
                    ' In hover, the cursor resets to the default on each move and becomes VSplit
                    ' only near the start or end of the current range or of the selected object.
                    Cursor.Current = Cursors.Default
                    If rangeObjectList.Count > 0 Then

                        insertPointEnd_double = getCircleStartTime() + indexOfTimeLineDouble
                        Dim afterObj = colorObjectList(rangeObjectList(0))
                        Dim beforObj = colorObjectList(rangeObjectList(rangeObjectList.Count - 1))
                        ' The edge zone is 30% of the span, capped at circleTime/24. Example: a
                        ' span from 1000 to 1200 gives 60, which is under a cap of 150 for
                        ' circleTime 3600, so 1000–1060 and 1140–1200 show VSplit.
                        edgeWidth = (beforObj.EndTime - afterObj.StartTime) / 10 * 3
                        If edgeWidth > circleTime / 24 Then edgeWidth = circleTime / 24


                        ' VB gives And higher precedence than Or, so this tests the start zone or
                        ' the end zone. afterObj is the first range entry and beforObj the last.
                        If insertPointEnd_double >= CDbl(afterObj.StartTime) And insertPointEnd_double <= CDbl(afterObj.StartTime) + edgeWidth _
                            Or insertPointEnd_double <= CDbl(beforObj.EndTime) And insertPointEnd_double >= CDbl(beforObj.EndTime) - edgeWidth Then
                            Cursor.Current = Cursors.VSplit
                        End If
                    ElseIf Me.selectObjectId > -1 Then
                        insertPointEnd_double = getCircleStartTime() + indexOfTimeLineDouble
                        edgeWidth = colorObjectList(selectObjectId).Duration / 10 * 3
                        If edgeWidth > circleTime / 24 Then edgeWidth = circleTime / 24
                        With colorObjectList(selectObjectId)
                            If insertPointEnd_double >= CDbl(.StartTime) And insertPointEnd_double <= CDbl(.StartTime) + edgeWidth _
                                Or insertPointEnd_double <= CDbl(.EndTime) And insertPointEnd_double >= CDbl(.EndTime) - edgeWidth Then
                                Cursor.Current = Cursors.VSplit
                            End If
                        End With
                    End If
                    ' The object under the pointer becomes the hover candidate unless it is
                    ' already the selected one, in which case the candidate stays at -1.
                    getContaintePreObjectRet = getContaintsViewObject(indexOfTimeLine)
                    preSelectObjectId = -1
                    If getContaintePreObjectRet IsNot Nothing Then
                        '現在表示されている場合
                        preSelectObjectId = colorObjectList.IndexOf(getContaintePreObjectRet)
                        If preSelectObjectId = Me.selectObjectId Then
                            preSelectObjectId = -1
                        End If
                    End If
                End If
            End If

            '前アンドルに設定
            beforIndexOfTimeLine = indexOfTimeLine
            ' These values become the reference for the next event's wrap and seam-crossing
            ' checks.
            beforMousePointAngle = deg
            Me.beforMousePoint = e.Location


            ' The pinned position from the wrap check is passed on to
            ' graphAreaPanel_ForcingMouseUp only after the previous-position fields have been
            ' stored.
            If forcingMouseMove Then
                '20130203
                'マウスの移動が発生している場合
                Me.graphAreaPanel_ForcingMouseUp()

            End If


            ' When a parrent exists, its property grid is refreshed so it shows times changed by
            ' this move.
            If Me.parrent IsNot Nothing Then
                parrent.SimpleColorObjectPropertyControl.updateGridView()
            End If

            ' Mode 2 repaints this control. Mode 1 repaints through main.
            If ctrlMode = 2 Then
                refreshView()
            Else
                main.refreshView()
            End If
        End If
    End Sub

End Class
