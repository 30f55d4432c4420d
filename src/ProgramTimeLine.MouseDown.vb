' Shows one fixture group's timeline of color objects on a user control and turns mouse presses on
' its graph panel into editing, selection and simulation actions. The constructor and setId read
' the group's types from main.groupList, and createSimulateFixtures sizes per-fixture simulation
' lists to that group's item count. setProgramObject binds the color object and loop lists that
' the handlers read. refreshView repaints from any thread, recomputing fade parameters once main
' reports loadComp. In mode 0 a double-click opens a ProgramTimeLineSetting dialog. In other modes
' a press sets A/B simulation points, grabs a range or a single object with an undo snapshot, or
' starts a new range selection.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    ''' <summary>
    ''' main must be set and setId must be a valid index into main.groupList before the group types
    ''' are read. createSimulateFixtures runs last because it reads that group's item count.
    ''' setCtrlMode(0) also disables the context menu and runs updatePanelSize.
    ''' </summary>
    Public Sub New(ByVal _main As MainForm, ByVal setName As String, ByVal setId As Integer)
        InitializeComponent()
        main = _main
        myName = setName
        myId = setId
        groupType = main.groupList(myId).groupType
        anotherType = main.groupList(myId).anotherType
        nameLabel.Text = myName
        setCtrlMode(0)
        testCounter = 0
        fSimulateCurrentObject = False
        fSimulatePatternStart = False
        selectObjectId = -1
        fRunChase = False
        fRunChaseEntity = False
        fRunRainbow = False
        fRunRainbowEntity = False
        createSimulateFixtures()

    End Sub

    ''' <summary>
    ''' Only myId and the two types change here; createSimulateFixtures is not called, so the
    ''' per-fixture lists keep their old length until it is.
    ''' </summary>
    Public Sub setId(ByVal setId As Integer)
        myId = setId
        groupType = main.groupList(myId).groupType
        anotherType = main.groupList(myId).anotherType
    End Sub

    Public Sub setGroupType(ByVal setType As Integer)
        groupType = setType
    End Sub

    Public Sub setanothertype(ByVal setAnother As Integer)
        anotherType = setAnother
    End Sub

    ''' <summary>
    ''' Rebuilds four parallel lists with one entry per group item: color White, another value 0,
    ''' and fade color and fade another lists seeded with one entry each. Example: a group of 3
    ''' items gives 3 entries in every list, each fade list holding [White] or [0]. Clearing first
    ''' stops a repeated call from appending a second set.
    ''' </summary>
    Public Sub createSimulateFixtures()
        simulateFixtureColors.Clear()
        simulateFixtureAnothers.Clear()
        simulateFixtureFadeColorArrays.Clear()
        simulateFixtureFadeColorAnotherArrays.Clear()
        For i As Integer = 0 To main.groupList(myId).items.Count - 1
            simulateFixtureColors.Add(Color.White)
            simulateFixtureAnothers.Add(0)
            simulateFixtureFadeColorArrays.Add(New List(Of Color))
            simulateFixtureFadeColorArrays(simulateFixtureFadeColorArrays.Count - 1).Add(Color.White)
            simulateFixtureFadeColorAnotherArrays.Add(New List(Of Integer))
            simulateFixtureFadeColorAnotherArrays(simulateFixtureFadeColorAnotherArrays.Count - 1).Add(0)
        Next

    End Sub

    ''' <summary>
    ''' Resets selection, grab, range, simulation and tooltip state, using -1 to mean "none" for
    ''' indices and range bounds. The context menu is attached here; the mouse handler later swaps
    ''' it for an empty strip when a B point is set.
    ''' </summary>
    Private Sub ProgramTimeLine_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'contextMenuをセット
        graphAreaPanel.ContextMenuStrip = graphAreaPanelContextMenuStrip

        grabObjectIdList.Clear()
        closeContextMenu = False
        selectObjectId = -1
        simulateCurrentColor = Color.Black
        simulateCurrentAnother = 0
        simulateCurrentColorIndex = -1
        simulateCurrentColorType = -1
        rangeStart = -1
        rangeEnd = -1
        resetFirstFadeColor()
        updateContentsDrawFlag()
        simulateLoopIndex = -1
        fForcingMouseUp = False
        beforIndexOfTimeLine = -1
        preSelectObjectId = -1
        preSetToolTipStr = ""
        setToolTipStr = ""
        graphAreaToolTip.SetToolTip(graphAreaPanel, "")
    End Sub


    ''' <summary>
    ''' Panel size is recomputed before the bounds are captured, so the stored rectangle reflects
    ''' the new size.
    ''' </summary>
    Private Sub ProgramTimeLine_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        updatePanelSize()
        updateAreaRectangle()
    End Sub

    ''' <summary>
    ''' Keeps the graph panel's bounds, as updatePanelSize left them, and the previous ones.
    ''' </summary>
    Public Sub updateAreaRectangle()
        beforGraphAreaRect = graphAreaRect
        graphAreaRect = graphAreaPanel.Bounds
    End Sub


    Public Sub setName(ByVal setName As String)
        myName = setName
        nameLabel.Text = myName
    End Sub

    Public Sub setMain(ByVal _main As MainForm)
        main = _main
    End Sub

    Public Function getMs_width() As Double
        Return ms_width
    End Function
    Public Sub setMs_width(ByVal setNum As Double)
        ms_width = setNum
    End Sub


    Public Sub setNum_punc(ByVal setNum As Integer)
        num_punc = setNum
    End Sub


    Public Sub setSimulateMagnification(ByVal setNum As Integer)
        simulateMagnification = setNum
    End Sub


    ''' <summary>
    ''' The context menu is usable only in mode 2, the mode in which the mouse handler reads
    ''' simulation state from parrent. updatePanelSize runs after every mode change.
    ''' </summary>
    Public Sub setCtrlMode(ByVal setNum As Integer)
        ctrlMode = setNum
        graphAreaPanelContextMenuStrip.Enabled = (ctrlMode = 2)
        updatePanelSize()
    End Sub


    ''' <summary>
    ''' The owner's scroll position and maximum are stored, then the view repaints at once.
    ''' </summary>
    Public Sub setGraphScrollBarValue(ByVal setNum As Integer, ByVal max As Integer)
        parrentGraphScrollBarValue = setNum
        parrentGraphScrollBarMaxinum = max
        refreshView()
    End Sub


    Public Function getCircleTime() As Integer
        Return circleTime
    End Function


    Public Sub setCircleTime(ByVal value As Integer)
        circleTime = value
    End Sub


    Public Sub setParrentObject(ByVal _parrent As ProgramTimeLineSetting)
        parrent = _parrent
    End Sub


    ''' <summary>
    ''' The default of -1 leaves myId unchanged. Group types are not re-read here, so call setId
    ''' when they must follow a new group.
    ''' </summary>
    Public Sub setProgramObject(ByVal obj As ProgramObject, Optional ByVal groupId As Integer = -1)
        colorObjectList = obj.colorObjectList
        colorLoopList = obj.colorLoopList
        If (groupId <> -1) Then
            myId = groupId
        End If

    End Sub


    ''' <summary>
    ''' The last entry's EndTime is taken as the pattern end; an empty list gives 0.
    ''' </summary>
    Public Function getPatternEndTime() As Integer
        Return If(colorObjectList.Count > 0, colorObjectList(colorObjectList.Count - 1).EndTime, 0)
    End Function

    ''' <summary>
    ''' A call from another thread re-runs itself synchronously on the UI thread through Invoke and
    ''' returns, so the steps below only run on the UI thread.
    ''' </summary>
    Public Sub refreshView()
        If (Me.InvokeRequired) Then
            'スレッドセーフにする
            Me.Invoke(New refreshViewDelegate(AddressOf refreshView))
            Return
        End If

        ' Fade parameters are recomputed only when main is set and has finished loading. Both
        ' panels are redrawn in every case.
        If (Not (main Is Nothing)) Then
            If (main.loadComp) Then
                updateColorObjectFadeParameter(False)
            End If
        End If

        graphAreaPanel.Refresh()
        graphAreaBasePanel.Refresh()

    End Sub

    Private Sub graphAreaPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graphAreaPanel.MouseDown
        Dim mouseHistoryObjectTmp As New UnRedoObject
        ' The first press after the context menu closes only clears the flag and does nothing
        ' else.
        If (closeContextMenu) Then
            closeContextMenu = False
            Return
        End If

        fChangeObjectLength = False

        ' In mode 2 the simulation state comes from the parrent dialog. Other modes take it from
        ' main and move focus to main's timeline base panel even when a simulation is running.
        If (ctrlMode = 2) Then
            If (Not (parrent Is Nothing)) Then
                If (parrent.isSimulate) Then
                    Return
                End If

            End If
        Else
            If (Not (main Is Nothing)) Then
                main.timeLineBasePanel.Select()
                If (main.isSimulate) Then
                    Return
                End If

            End If
        End If


        ' Only a left double-click in mode 0 opens the editor. Here main.isSimulate is read
        ' directly, so main must be set in mode 0.
        If (ctrlMode = 0) AndAlso Not (main.isSimulate) AndAlso (e.Button = MouseButtons.Left And e.Clicks = 2) Then  'Editモードならパターン編集ではない場合
            If (groupType = -1) Then  'グループにフィクスチャ未割り当てならエラーダイアログを表示
                Common.showOkDialog("", "グループにフィクスチャがセットされていません。")
                Return
            End If

            '編集ダイアログを開く
            Using programTimeLineSetting As ProgramTimeLineSetting = New ProgramTimeLineSetting(main, main.activeProgramIndex, Me)
                mouseHistoryObjectTmp.controlType = 3
                'ダブルクリックしたタイミングはEditタブの表示に合わせる
                Dim realTimeButton() As Control = programTimeLineSetting.Controls.Find(main.activeTimePatternButtonName, True)
                Dim rb As RadioButton = CType(realTimeButton(0), RadioButton)
                rb.Checked = True
                'Ctrl キーを押しながらダブルクリックした場合は、編集ダイアログを開いた時にスクロールを前パターン次頭にする
                If My.Computer.Keyboard.CtrlKeyDown And colorObjectList.Count > 0 Then

                    ' One scroll step is a quarter cycle. Example: circleTime 960 and StartTime
                    ' 1200 give 1200 / 240 = 5. The quotient is rounded down to a whole step, and
                    ' the value must lie within the scrollbar's range.
                    programTimeLineSetting.graphScrollBar.Value = CInt(Math.Floor(colorObjectList(0).StartTime / (circleTime / 4)))
                    ' The dialog's inner timeline gets the same step and main's maximum, so the
                    ' scrollbar and the drawing agree.
                    programTimeLineSetting.programTimeLine.setGraphScrollBarValue(programTimeLineSetting.graphScrollBar.Value, main.graphHScrollBar.Maximum)
                Else
                    ' Without Ctrl, the dialog opens at main's current scroll position.
                    programTimeLineSetting.graphScrollBar.Value = main.graphHScrollBar.Value
                    programTimeLineSetting.programTimeLine.setGraphScrollBarValue(main.graphHScrollBar.Value, main.graphHScrollBar.Maximum)

                End If
                programTimeLineSetting.refreshView()
                programTimeLineSetting.ShowDialog()
                ' After the dialog closes, its final scroll position is pushed back to main, and
                ' main and this panel are redrawn and resized to match.
                main.updateTimelineTimeView(programTimeLineSetting.graphScrollBar.Value, programTimeLineSetting.graphScrollBar.Maximum)
                main.refreshView()
                updatePanelSize()

            End Using
        ElseIf (ctrlMode <> 0) Then  '編集処理/パターン処理/シミュレート処理 
            Dim selectTimeItem As Object = Nothing
            Dim grabEndTimeTmp As Boolean = False
            Dim circleStartTime As Integer = getCircleStartTime()
            mouseDownPoint = e.Location

            ' With Alt, a press sets simulation points instead of picking an object.
            ' selectTimeItem stays Nothing, so the code below clears the single selection.
            If My.Computer.Keyboard.AltKeyDown Then
                If (ctrlMode = 2) Then
                    If (Not (parrent Is Nothing)) Then
                        Dim _parrent As ProgramTimeLineSetting = parrent
                        If (e.Button = MouseButtons.Left) Then
                            If (_parrent.simulationControlPanel.getAbuttonStatus()) Then
                                ' The A point is an absolute time: the visible cycle start plus
                                ' the cursor's timeline index. The simulation counter is moved to
                                ' it, and this happens only while the panel's A button status is
                                ' true.
                                _parrent.simulate_A_point = getCircleStartTime() + indexOfTimeLine
                                _parrent.simulateTotalCounter = _parrent.simulate_A_point
                            End If
                        ElseIf (e.Button = MouseButtons.Right) Then
                            If (_parrent.simulationControlPanel.getBbuttonStatus()) Then
                                ' Replacing the menu with an empty strip keeps the graph menu from
                                ' opening on this right-click that sets the B point.
                                graphAreaPanel.ContextMenuStrip = New ContextMenuStrip
                                _parrent.simulate_B_point = getCircleStartTime() + indexOfTimeLine
                            End If
                        End If
                        _parrent = Nothing
                    End If
                ElseIf (ctrlMode = 1) Then
                    If (Not (main Is Nothing)) Then
                        Dim _main As MainForm = main
                        If (e.Button = MouseButtons.Left) Then
                            If (_main.SimulationControlPanel.getAbuttonStatus()) Then
                                _main.simulate_A_point = getCircleStartTime() + indexOfTimeLine
                                _main.simulateTotalCounter = _main.simulate_A_point
                                main.refreshView()
                            End If
                        ElseIf (e.Button = MouseButtons.Right) Then
                            If (_main.SimulationControlPanel.getBbuttonStatus()) Then
                                graphAreaPanel.ContextMenuStrip = New ContextMenuStrip
                                _main.simulate_B_point = getCircleStartTime() + indexOfTimeLine
                                main.refreshView()
                            End If
                        End If
                        _main = Nothing
                    End If
                End If
            Else
                ' Without Alt, the object under the cursor is looked up by its timeline index.
                selectTimeItem = getContaintsViewObject(indexOfTimeLine)
            End If

            If Not selectTimeItem Is Nothing Then

                selectObjectId = colorObjectList.IndexOf(selectTimeItem)
                preSelectObjectId = -1

                ' For effect type 3 the object's user effect index is sent to parrent, so parrent
                ' has to be set when such an object is clicked.
                If Common.getEffectType(colorObjectList(selectObjectId)) = 3 Then
                    parrent.setUserEffectSelectIndex(colorObjectList(selectObjectId).UserEffectIndex)
                End If

            Else
                selectObjectId = -1
            End If

            ' A range exists, so its span runs from the first range object's StartTime to the last
            ' one's EndTime. The probe point sits at y 5 in a 10-high rectangle, so only time
            ' decides the hit. Example: rs 1000 and re 1500 accept 1200; 1500 itself falls outside
            ' because Contains excludes the right edge.
            If (rangeObjectList.Count > 0) Then
                Dim c As Point = New Point(getCircleStartTime() + indexOfTimeLine, 5)
                Dim rs As Integer = colorObjectList(rangeObjectList(0)).StartTime
                Dim re As Integer = colorObjectList(rangeObjectList(rangeObjectList.Count - 1)).EndTime
                Dim r As Rectangle = New Rectangle(rs, 0, re - rs, 10)
                If r.Contains(c) Then
                    clearObjectProperty()
                    grabObjectsLength = 0
                    grabObjectIdList.Clear()

                    ' Grab length is the sum of durations plus the gaps between neighbours.
                    ' Example: objects 0 to 100 and 150 to 300 give 100 + 150 + 50 = 300.
                    For i As Integer = 0 To rangeObjectList.Count - 1
                        grabObjectIdList.Add(rangeObjectList(i))
                        grabObjectsLength += colorObjectList(rangeObjectList(i)).Duration
                        If (i > 0) Then
                            grabObjectsLength += colorObjectList(rangeObjectList(i)).StartTime - colorObjectList(rangeObjectList(i - 1)).EndTime
                        End If

                    Next

                    ' Shares are percent of the grab length, with a gap entry before each later
                    ' object. Using the example above, percent is 3 and the list becomes [33.3,
                    ' 16.7, 50].
                    Dim percent As Double = grabObjectsLength / 100
                    Dim totalStartTime As Integer = 0
                    grabObjectPercentageList.Clear()
                    For i As Integer = 0 To grabObjectIdList.Count - 1
                        If (i > 0) Then
                            grabObjectPercentageList.Add((colorObjectList(grabObjectIdList(i)).StartTime - totalStartTime) / percent)
                        End If
                        grabObjectPercentageList.Add(colorObjectList(grabObjectIdList(i)).Duration / percent)
                        totalStartTime = colorObjectList(grabObjectIdList(i)).EndTime

                    Next

                    ' Each object's fade is stored as a percent of its own duration: FadeInTime
                    ' for types 0 and 3, FadeTime for type 6, and 0 otherwise. Example: duration
                    ' 200 and FadeInTime 50 give 25.
                    grabObjectFadePercentageList.Clear()
                    For i As Integer = 0 To grabObjectIdList.Count - 1
                        Dim timeobjects = colorObjectList(grabObjectIdList(i))
                        Select Case Common.getEffectType(colorObjectList(grabObjectIdList(i)))
                            Case 0, 3
                                percent = timeobjects.Duration / 100
                                grabObjectFadePercentageList.Add(timeobjects.FadeInTime / percent)
                            Case 6
                                percent = timeobjects.Duration / 100
                                grabObjectFadePercentageList.Add(timeobjects.FadeTime / percent)
                            Case Else
                                grabObjectFadePercentageList.Add(0)
                        End Select
                        timeobjects = Nothing
                    Next

                    grabTime = getCircleStartTime() + indexOfTimeLine
                    grabTimeDouble = getCircleStartTime() + indexOfTimeLineDouble
                    fromOutside = False
                    outsideStartIndexList.Clear()

                    grabEndTime = False
                    ' The edge band is 30% of the grab length, capped at circleTime / 24. Example:
                    ' length 300 gives 90, and circleTime 960 caps it at 40. The start edge is
                    ' tested first, so it wins when both bands cover the press. Outside both bands
                    ' the whole block is moved.
                    Dim grabGuardTime As Double = grabObjectsLength / 10 * 3
                    If grabGuardTime > circleTime / 24 Then
                        grabGuardTime = circleTime / 24
                    End If

                    If (grabTimeDouble >= rs And grabTimeDouble <= rs + grabGuardTime) Then
                        grabEndTime = True
                        grabEndDir = 0
                    ElseIf (grabTimeDouble <= re And grabTimeDouble >= re - grabGuardTime) Then
                        grabEndTime = True
                        grabEndDir = 1
                    End If

                    ' The cursor is confined to the panel's screen rectangle for the drag and
                    ' shows a hand.
                    Dim pos1 As Point = graphAreaPanel.PointToScreen(New Point(0, 0))
                    Dim r1 As Rectangle = New Rectangle(pos1.X, pos1.Y, graphAreaPanel.Width, graphAreaPanel.Height)
                    Cursor.Clip = r1
                    Cursor.Current = System.Windows.Forms.Cursors.Hand

                    selectObjectId = -1
                    ' Undo snapshot, type 5. Each range object goes into objectBuffer, and seven
                    ' parameters are added: index, StartTime, 0, EndTime, 0, FadeInTime, 0. The
                    ' loop count follows, then each loop's count and its entries. Example: two
                    ' objects and one loop of 3 give 14 + 1 + 1 + 3 = 19 parameters.
                    mouseHistoryObject = New UnRedoObject()
                    mouseHistoryObject.controlType = 5
                    For i As Integer = 0 To rangeObjectList.Count - 1
                        mouseHistoryObject.objectBuffer.Add(colorObjectList(rangeObjectList(i)))
                        mouseHistoryObject.parameterBuffer.Add(rangeObjectList(i))
                        mouseHistoryObject.parameterBuffer.Add(colorObjectList(rangeObjectList(i)).StartTime)
                        mouseHistoryObject.parameterBuffer.Add(0)
                        mouseHistoryObject.parameterBuffer.Add(colorObjectList(rangeObjectList(i)).EndTime)
                        mouseHistoryObject.parameterBuffer.Add(0)
                        mouseHistoryObject.parameterBuffer.Add(colorObjectList(rangeObjectList(i)).FadeInTime)
                        mouseHistoryObject.parameterBuffer.Add(0)

                    Next

                    mouseHistoryObject.parameterBuffer.Add(colorLoopList.Count)
                    For i As Integer = 0 To colorLoopList.Count - 1
                        mouseHistoryObject.parameterBuffer.Add(colorLoopList(i).Count)
                        For j As Integer = 0 To colorLoopList(i).Count - 1
                            mouseHistoryObject.parameterBuffer.Add(colorLoopList(i)(j))
                        Next

                    Next

                    ' Returning here skips the single-object grab and the start of a new range.
                    Return
                End If

                ' Ctrl+click extends the range. The anchor is the range's far end when the clicked
                ' object starts before the range, or its first object otherwise. Example: with
                ' range [4,5,6], clicking 2 gives 2 to 6 and clicking 9 gives 4 to 9. Setting
                ' fDragging and clearing selectObjectId keeps the blocks below from acting.
                If (selectObjectId > -1) And My.Computer.Keyboard.CtrlKeyDown Then
                    Dim toRangeStartIndex As Integer
                    If (selectTimeItem.StartTime < colorObjectList(rangeObjectList(0)).StartTime) Then
                        toRangeStartIndex = rangeObjectList(rangeObjectList.Count - 1)
                    Else
                        toRangeStartIndex = rangeObjectList(0)
                    End If

                    clearRangeSelectInfo()
                    For i As Integer = Math.Min(selectObjectId, toRangeStartIndex) To Math.Max(selectObjectId, toRangeStartIndex)
                        rangeObjectList.Add(i)
                    Next

                    fDragging = True
                    selectObjectId = -1
                End If
            End If

            ' A single object becomes the whole grab: one id, share 100, and its fade percent
            ' worked out as in the range case.
            If selectObjectId > -1 Then
                'Objectが選択された場合、範囲選択を解除
                clearRangeSelectInfo()

                setObjectProperty(colorObjectList(selectObjectId), Me, selectObjectId)
                'Object選択した場合、選択されたObjectをgrabObjectIdに追加して、Percentageを100にする
                grabObjectIdList.Clear()
                grabObjectIdList.Add(selectObjectId)
                grabObjectPercentageList.Clear()
                grabObjectPercentageList.Add(100)

                '重複を解除するため一度clearを通す


                grabObjectFadePercentageList.Clear()

                Select Case Common.getEffectType(colorObjectList(selectObjectId))
                    Case 0, 3
                        grabObjectFadePercentageList.Add(colorObjectList(selectObjectId).FadeInTime / (colorObjectList(selectObjectId).Duration / 100))
                    Case 6
                        grabObjectFadePercentageList.Add(colorObjectList(selectObjectId).FadeTime / (colorObjectList(selectObjectId).Duration / 100))
                    Case Else
                        grabObjectFadePercentageList.Add(0)
                End Select


                ' The edge bands use the same rule on this object. Example: duration 100 gives 30,
                ' below the cap of 40 when circleTime is 960.
                grabObjectsLength = colorObjectList(selectObjectId).Duration

                grabTime = getCircleStartTime() + indexOfTimeLine
                grabTimeDouble = getCircleStartTime() + indexOfTimeLineDouble
                fromOutside = False
                outsideStartIndexList.Clear()

                With colorObjectList(selectObjectId)

                    grabEndTime = False
                    Dim grabGuardTime As Double = .Duration / 10 * 3
                    If grabGuardTime > circleTime / 24 Then
                        grabGuardTime = circleTime / 24
                    End If
                    If (grabTimeDouble >= CDbl(.StartTime) And grabTimeDouble <= CDbl(.StartTime) + grabGuardTime) Then
                        grabEndTime = True
                        grabEndDir = 0
                    ElseIf (grabTimeDouble <= CDbl(.EndTime) And grabTimeDouble >= CDbl(.EndTime) - grabGuardTime) Then
                        grabEndTime = True
                        grabEndDir = 1
                    End If
                End With


                ' The snapshot has the same layout as the range case, with one object and seven
                ' parameters before the loop data.
                mouseHistoryObject = New UnRedoObject
                mouseHistoryObject.controlType = 5
                mouseHistoryObject.objectBuffer.Add(colorObjectList(selectObjectId))
                mouseHistoryObject.parameterBuffer.Add(selectObjectId)
                mouseHistoryObject.parameterBuffer.Add(colorObjectList(selectObjectId).StartTime)
                mouseHistoryObject.parameterBuffer.Add(0)
                mouseHistoryObject.parameterBuffer.Add(colorObjectList(selectObjectId).EndTime)
                mouseHistoryObject.parameterBuffer.Add(0)

                mouseHistoryObject.parameterBuffer.Add(colorObjectList(selectObjectId).FadeInTime)
                mouseHistoryObject.parameterBuffer.Add(0)
                mouseHistoryObject.parameterBuffer.Add(colorLoopList.Count)
                For i As Integer = 0 To colorLoopList.Count - 1
                    mouseHistoryObject.parameterBuffer.Add(colorLoopList(i).Count)
                    For j As Integer = 0 To colorLoopList(i).Count - 1
                        mouseHistoryObject.parameterBuffer.Add(colorLoopList(i)(j))
                    Next

                Next

                refreshView()

                Dim pos1 As Point = graphAreaPanel.PointToScreen(New Point(0, 0))
                Dim r As Rectangle = New Rectangle(pos1.X, pos1.Y, graphAreaPanel.Width, graphAreaPanel.Height)
                Cursor.Clip = r
                Cursor.Current = System.Windows.Forms.Cursors.Hand
            ElseIf Not fDragging Then  '範囲選択中でない場合
                clearRangeSelectInfo()
                clearObjectProperty()
                rangeStart = getCircleStartTime() + indexOfTimeLine
                fDragging = True
            End If
            ' Every path that reaches here repaints; the range grab returned earlier without doing
            ' so.
            refreshView()

        End If
    End Sub

End Class
