' Provides the editor for one event timeline. The user picks a visible time span with the pattern
' radio buttons and scrolls through it. Dragging a program row from the side list onto the
' embedded graph control creates an event object, and keyboard shortcuts copy, paste, delete and
' undo. While the form is open, its own graph control is swapped into the timeline, and the
' previous one is put back when the form closes. Each edit is an UnRedoObject whose controlType
' picks a replay routine, and replaying returns the inverse entry, which moves between undoList
' and redoList. Deep copies taken in the constructor let Cancel restore the timeline.
Imports System.Threading
Public Class EventTimeLineSetting

#Region "クラス宣言"
    ''' <summary>
    ''' Base row height in pixels for the program list. The constructor scales it by the window
    ''' height factor into LIST_HEIGHT, and both painting and click hit testing use LIST_HEIGHT, so
    ''' drawn rows and clicked rows line up.
    ''' </summary>
    Private Const DEF_LIST_HEIGHT As Integer = 12

    Dim LIST_HEIGHT As Integer
    Dim main As MainForm
    Dim eventCtrl As EventControl
    Dim eventTimeline As EventTimeLine
    ''' <summary>
    ''' Font created once in the constructor and used by grabProgramPanel_paint to draw the name of
    ''' the dragged program.
    ''' </summary>
    Public ft As Font

    'program List
    Private programNameList As List(Of String) = New List(Of String)

    ''' <summary>
    ''' Row drawn highlighted in the program list. Mouse down sets it, and it is reset to 0 whenever
    ''' the list is rebuilt.
    ''' </summary>
    Private programListSelectedIndex As Integer


    'library関連
    Dim palette_icon As Image
    Dim palette_bmp As Bitmap
    Dim grabColor As Color
    Dim isGrabEffect As Boolean

    Dim setupLibraryItemSelectIndex As Integer
    Dim setupLibraryItemGrabIndex As Integer
    Dim setupCanvasItemGrabIndex As Integer

    ''' <summary>
    ''' Copied from the controller once in the constructor. timeline_end also bounds the scroll bar
    ''' maximum whenever the displayed span changes.
    ''' </summary>
    Public timeline_start As Integer
    Public timeline_end As Integer
    Public timeline_len As Integer
    ''' <summary>
    ''' Passed to Common.getCircleTime and to time formatting. It also scales program durations on
    ''' drop, as duration * time_punc / 10.
    ''' </summary>
    Public time_punc As Integer

    ''' <summary>
    ''' Width of the visible span in timeline units. It is set only in
    ''' TimePatternButton_CheckedChanged, and one scroll bar unit is a quarter of it.
    ''' </summary>
    Public circleTime As Integer

    ''' <summary>
    ''' Derived as circleTime / 24 on each span change. For example, 2400 gives 100.
    ''' </summary>
    Private newObjectLength As Integer

    ''' <summary>
    ''' Equals circleTime / 360 and is handed to the graph control, and on close to the main program
    ''' view. For example, 2400 gives about 6.67.
    ''' </summary>
    Private ms_width As Double

#End Region

#Region "シュミレート"
    ''' <summary>
    ''' stopSimulateTimer disposes this timer, sets it to Nothing and clears isSimulate.
    ''' </summary>
    Public simulationTimer As System.Threading.Timer
    Public simulateMagnification As Double
    Public isSimulate As Boolean

    Public simulate_A_point As Integer
    Public simulate_B_point As Integer
    Public readData() As Byte
    Public simulateTotalCounter As Integer
    Public simulateDrawAdjust As Integer

    Public firstFadeColor As Color
    Public simulateCurrentColor As Color

    Public fSimulateRestart As Boolean
    Public fSimulateCommunication As Boolean
    ''' <summary>
    ''' Read in closeCommunicationWindow to choose between setSimulateStartStatus and
    ''' stopSimulateTimer.
    ''' </summary>
    Private fSimulateStartNoError As Boolean
    Public simulateCurrentColorIndex As Integer

    Public simulateCurrentColorBitmap As Bitmap
    Public Delegate Sub simulateTickDelegate()

#End Region

#Region "UndoRedo関連"
    Private userEffectSelectIndex As Integer
    Public simulateEndTime As Integer

    '選択された時間ボタン
    Public activeTimePatternButtonName As String
#End Region


    ''' <summary>
    ''' Set to True as the last step of the FormClosing handler.
    ''' </summary>
    Private isFormClosing As Boolean
    ''' <summary>
    ''' While True, the KeyDown handler skips every shortcut and only refreshes the view.
    ''' </summary>
    Public fInputpropertyCtrl As Boolean

    ''' <summary>
    ''' True from mouse down on the program list until addEventTimeLineObject finishes. MouseMove
    ''' does nothing while it is False.
    ''' </summary>
    Private isGrabProgram As Boolean
    ''' <summary>
    ''' Row under the pointer at mouse down. It serves as the program index for the main form's name
    ''' list and duration lookup.
    ''' </summary>
    Private grabProgramId As Integer

    Private indexOfEventTimeLineList As Integer
    Private grabProgramPanel As Panel

    ''' <summary>
    ''' Deep copies made in the constructor through the EventObject copy constructor.
    ''' editCancelButton_Click copies them back, so edits to the live objects do not reach these
    ''' copies.
    ''' </summary>
    Private eventTimeLineEventObjectBackUp As List(Of EventObject) = New List(Of EventObject)
    ''' <summary>
    ''' Copy of the timeline's loop lists taken in the constructor, with empty lists left out.
    ''' Cancel restores it.
    ''' </summary>
    Public eventLoopListBackup As List(Of List(Of Integer)) = New List(Of List(Of Integer))

    ''' <summary>
    ''' Held True by runUndo and runRedo for the span of a replay. When a replay checks a pattern
    ''' button, TimePatternButton_CheckedChanged sees this flag and records no new undo entry.
    ''' </summary>
    Public fRunUnRedo As Boolean
    ''' <summary>
    ''' The newest entry is last in each list. addUndoObject caps undoList at 30 entries and clears
    ''' redoList.
    ''' </summary>
    Public undoList As List(Of UnRedoObject) = New List(Of UnRedoObject)
    Public redoList As List(Of UnRedoObject) = New List(Of UnRedoObject)

    Public listScrollPosition As Integer


    ''' <summary>
    ''' The graph object the timeline held before the constructor replaced it with this form's
    ''' control. FormClosing puts it back.
    ''' </summary>
    Public graphObjectBuffer As EventTimeLineGraphObject

    ''' <summary>
    ''' Every scaled size below reads main.windowWidthMag or windowHeightMag, so main is assigned
    ''' first. The graph control is wired, swapped into the timeline, sized and added before
    ''' TimePatternButton_6 is checked. That check runs TimePatternButton_CheckedChanged, which
    ''' pushes circleTime, ms_width and the scroll range into the graph control.
    ''' </summary>
    Public Sub New(ByVal _main As MainForm, ByVal _evtCtrl As EventControl, ByVal evTl As EventTimeLine)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        main = _main

        ' The product is converted to Integer. For example, a height factor of 1.5 gives rows of
        ' 18 pixels.
        LIST_HEIGHT = DEF_LIST_HEIGHT * main.windowHeightMag

        eventCtrl = _evtCtrl
        eventTimeline = evTl

        timeline_start = eventCtrl.timeline_start
        timeline_end = eventCtrl.timeline_end
        timeline_len = timeline_end - timeline_start
        time_punc = eventCtrl.time_punc
        simulateCurrentColor = Color.Black
        firstFadeColor = Color.Black
        isSimulate = False

        setSimulateColor(simulateCurrentColor)

        setupLibraryItemSelectIndex = -1
        setupLibraryItemGrabIndex = -1
        setupCanvasItemGrabIndex = -1

        ' These assignments let the embedded graph control draw and edit this timeline. The
        ' timeline's previous graph object is kept in graphObjectBuffer so that FormClosing can
        ' restore it.
        EventTimeLineGraphObject.eventCtrl = eventCtrl
        EventTimeLineGraphObject.eventSetting = Me
        EventTimeLineGraphObject.eventTimeLine = evTl
        graphObjectBuffer = eventTimeline.eventTimeLineGraphObject
        eventTimeline.eventTimeLineGraphObject = EventTimeLineGraphObject

        '描画するタイムラインの選択
        updateEventProgramListBox()

        EventTimeLineGraphObject.setSimulateMagnification(eventCtrl.simulateMagnification)
        EventObjectPropertyControl.setParam(eventCtrl.main, Me)

        activeTimelineLabel.Text = "00:00:00.00"

        EventTimeLineGraphObject.setDrawGraphShape(eventCtrl.drawGraphShape)

        ' Starting scale values. TimePatternButton_CheckedChanged overwrites ms_width and the span
        ' once a pattern is checked.
        EventTimeLineGraphObject.setMs_width(2400)
        EventTimeLineGraphObject.setNum_punc(10)
        EventTimeLineGraphObject.Size = New Size(710 * main.windowWidthMag, 530 * main.windowHeightMag)
        EventTimeLineGraphObject.MinimumSize = EventTimeLineGraphObject.Size
        EventTimeLineGraphObject.Location = New Point(268 * main.windowWidthMag, 72 * main.windowHeightMag)
        EventTimeLineGraphObject.setCtrlMode(2)

        EventTimeLineGraphObject.setMain(main)

        groupNameLabel.Text = evTl.myTitle

        rightTimeMoveButton.Location = New Point(565 * main.windowWidthMag, 175 * main.windowHeightMag)
        leftTimeMoveButton.Location = New Point(532 * main.windowWidthMag, 175 * main.windowHeightMag)


        ' Small floating label shown under the pointer while a program is dragged. It stays hidden
        ' until MouseMove makes it visible.
        grabProgramPanel = New customPanel
        grabProgramPanel.Size = New Size(20 * main.windowWidthMag, 20 * main.windowHeightMag)

        AddHandler grabProgramPanel.Paint, AddressOf grabProgramPanel_paint
        grabProgramPanel.Visible = False

        ' Layout is suspended so that both controls are added in one layout pass.
        Me.SuspendLayout()
        Me.Controls.Add(EventTimeLineGraphObject)
        Me.Controls.Add(grabProgramPanel)
        Me.ResumeLayout()


        ft = New Font("MS UI Gothic", 8)

        ' Raises TimePatternButton_CheckedChanged, which sets circleTime and the scroll range. No
        ' undo entry is made, because activeTimePatternButtonName is still Nothing at this point.
        TimePatternButton_6.Checked = True

        EventTimeLineGraphObject.updatePanelSize()

        Dim eObj As EventObject

        ''*** undo/redo用Listへコピーする ***
        eventTimeLineEventObjectBackUp.Clear()
        ' Each object is copied rather than referenced, so Cancel can restore the objects as they
        ' were when the form opened.
        For i As Integer = 0 To eventTimeline.eventObjectList.Count - 1
            eObj = New EventObject(eventTimeline.eventObjectList.Item(i))
            If eObj IsNot Nothing Then
                eventTimeLineEventObjectBackUp.Add(eObj)
            End If

        Next


        eventLoopListBackup.Clear()
        Dim loopObjectList As List(Of Integer)
        ' Loop lists are copied item by item. An empty loop list is not copied, so Cancel restores
        ' only the non-empty ones.
        For l As Integer = 0 To eventTimeline.eventLoopList.Count - 1
            loopObjectList = New List(Of Integer)

            For m As Integer = 0 To eventTimeline.eventLoopList.Item(l).Count - 1
                loopObjectList.Add(eventTimeline.eventLoopList.Item(l).Item(m))
            Next
            If loopObjectList.Count > 0 Then
                eventLoopListBackup.Add(loopObjectList)
            End If
        Next


        ' Refreshes each object's Name from its program Index, so the names match the current
        ' program list before anything is drawn.
        Call updateEventObjectName()
        Call updatePatternObjectNumLabel()

    End Sub

    ''' <summary>
    ''' クローズ処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EventTimeLineSetting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Checks the radio button of the same name on the controller, so the main view adopts the
        ' span chosen here. Controls.Find searches nested controls, and the first match is used.
        Dim cArray() As Control = eventCtrl.Controls.Find(activeTimePatternButtonName, True)
        CType(cArray(0), RadioButton).Checked = True

        ' Scroll position, span and scale are handed to the main program view before refreshView,
        ' so it redraws at the same place.
        eventCtrl.graphScrollBar.Value = graphScrollBar.Value

        'パラメータセッティング
        eventCtrl.viewMainProgramTimeLine.setCircleTime(circleTime)
        eventCtrl.viewMainProgramTimeLine.setMs_width(ms_width)
        eventCtrl.viewMainProgramTimeLine.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)

        eventCtrl.refreshView(False)
        ' Restores the graph object swapped out in the constructor. This handler also runs when
        ' Cancel closes the form after restoring the data.
        eventTimeline.eventTimeLineGraphObject = graphObjectBuffer
        isFormClosing = True
    End Sub

    '' <summary>
    '' キーボードが押されたとき
    '' </summary>
    '' <param name="e"></param>
    '' <remarks></remarks>
    Private Sub EventTimeLineSetting_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+C, Ctrl+V, Ctrl+Z, Ctrl+Y, Delete, Backspace and Escape are all skipped while
        ' fInputpropertyCtrl is set. The refresh at the end runs either way.
        If Not fInputpropertyCtrl Then
            With EventTimeLineGraphObject
                If e.Control Then
                    If e.KeyCode = Keys.C Then
                        '' コピー機能
                        .runCopyCommand()
                    ElseIf e.KeyCode = Keys.V Then
                        '' 貼り付け機能
                        .runPasteCommand()
                    ElseIf e.KeyCode = Keys.Z Then
                        ' canUndo guards runUndo, because runUndo reads the last undo entry
                        ' without checking the list; canRedo plays the same role for runRedo.
                        If canUndo() Then
                            '' アンドゥ
                            runUndo()
                        End If
                    ElseIf e.KeyCode = Keys.Y Then
                        '' リドゥ
                        If canRedo() Then
                            runRedo()
                        End If
                    End If
                ElseIf e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
                    '' 削除
                    .runDeleteCommand(Nothing, True)

                ElseIf e.KeyCode = Keys.Escape Then
                    ''選択解除
                    .selectObjectId = -1
                    ' Escape clears both the single selection (selectObjectId -1) and the range
                    ' selection, then empties the property panel.
                    .clearRangeSelectInfo()
                    EventObjectPropertyControl.clearObjectProperty()

                End If
            End With
        End If
        ' Besides redrawing, this updates the object count label, so a paste or delete shows the
        ' new total.
        refreshView()
    End Sub

    Private Sub EventTimeLineSetting_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        EventTimeLineGraphObject.Refresh()
        ' Keeps the time step buttons just above the graph area after the size changes.
        updateContaintsLocation()
    End Sub


    ''' <summary>
    ''' シュミレートトッピングの色
    ''' </summary>
    ''' <param name="col"></param>
    ''' <remarks></remarks>
    Private Sub setSimulateColor(ByVal col As Color)
        simulateCurrentColor = col
    End Sub

    Private Sub grabProgramPanel_paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        If grabProgramPanel.Visible Then
            g.FillRectangle(Brushes.Black, g.VisibleClipBounds)
            ' Only the name of the dragged program is drawn, white on a black fill, at a scaled
            ' offset inside the label.
            g.DrawString(programNameList(grabProgramId), ft, Brushes.White, 50 * main.windowWidthMag, 10 * main.windowHeightMag)
        End If

    End Sub

    ''' <summary>
    ''' Updates the object count label, then sets the graph control's contents draw flag before
    ''' asking it to refresh, so the next redraw includes the contents.
    ''' </summary>
    Public Sub refreshView()

        updatePatternObjectNumLabel()
        EventTimeLineGraphObject.setContentsDrawFlag(True)
        EventTimeLineGraphObject.refreshView()

    End Sub

    ''' <summary>
    ''' Closing runs the FormClosing handler, which hands the span and scroll position back to the
    ''' main view.
    ''' </summary>
    Private Sub editEndButton_Click(sender As System.Object, e As System.EventArgs) Handles editEndButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' スクロールバーのスクロールイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub graphScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles graphScrollBar.Scroll
        ' The new position goes to both the timeline and the embedded graph control, so they stay
        ' in step. e.NewValue is the position the bar is moving to, and the bar's Value is set
        ' from it after the handler returns.
        eventTimeline.setGraphScrollBarValue(e.NewValue, graphScrollBar.Maximum)
        EventTimeLineGraphObject.setGraphScrollBarValue(e.NewValue, graphScrollBar.Maximum)

        refreshView()
    End Sub

    ''' <summary>
    ''' 表示時間のボタンが押されたとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TimePatternButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles TimePatternButton_0.CheckedChanged, TimePatternButton_1.CheckedChanged,
                    TimePatternButton_2.CheckedChanged, TimePatternButton_3.CheckedChanged,
                    TimePatternButton_4.CheckedChanged, TimePatternButton_5.CheckedChanged,
                    TimePatternButton_6.CheckedChanged, TimePatternButton_7.CheckedChanged,
                    TimePatternButton_8.CheckedChanged, TimePatternButton_9.CheckedChanged,
                    TimePatternButton_10.CheckedChanged, TimePatternButton_11.CheckedChanged


        ' Every pattern button routes here, and the number after the underscore in the control's
        ' name is the pattern index (TimePatternButton_6 gives 6). The handler fires for the
        ' button being unchecked as well. For a button whose span already equals circleTime,
        ' nothing happens.
        Dim btnName As String = CType(sender, RadioButton).Name
        Dim val As Integer = btnName.Split("_"c)(1)
        Dim undoBtnVal As Integer = -1
        ' Read before circleTime changes, so it is the left edge of the old view. Mode 0 below
        ' keeps this time in view.
        Dim circleStartTime As Integer = getCircleStartTime()
        Dim nextCircleTime As Integer = Common.getCircleTime(val, time_punc)

        Dim t As Integer = 0
        Dim scrollVal As Integer = 0
        Dim unredoObj As New UnRedoObject

        Dim startTimeSelect As Integer = 0
        Dim endTimeSelect As Integer = 0

        If activeTimePatternButtonName IsNot Nothing Then
            undoBtnVal = activeTimePatternButtonName.Split("_"c)(1)
        End If

        If circleTime <> nextCircleTime Then
            ' With a selection, a dialog asks where to scroll. getOptionMode 1 aims at the
            ' selection start, 2 at its end, and 0 keeps the old start. A range selection uses the
            ' first entry's start and the last entry's end.
            If EventTimeLineGraphObject.selectObjectId > -1 Or EventTimeLineGraphObject.rangeObjectList.Count > 0 Then
                Using optionWindow As New TimePatternOptionWindow
                    optionWindow.StartPosition = FormStartPosition.CenterParent
                    optionWindow.ShowDialog()

                    scrollVal = optionWindow.getOptionMode

                    With eventTimeline
                        If EventTimeLineGraphObject.selectObjectId > -1 Then
                            startTimeSelect = .eventObjectList(EventTimeLineGraphObject.selectObjectId).StartTime
                            endTimeSelect = .eventObjectList(EventTimeLineGraphObject.selectObjectId).EndTime
                        Else
                            startTimeSelect = .eventObjectList(EventTimeLineGraphObject.rangeObjectList(0)).StartTime
                            endTimeSelect = .eventObjectList(EventTimeLineGraphObject.rangeObjectList(EventTimeLineGraphObject.rangeObjectList.Count - 1)).EndTime
                        End If
                    End With
                End Using
            End If


            ' Remembered both for the next undo entry and for FormClosing, which checks the
            ' same-named button on the controller.
            activeTimePatternButtonName = CType(sender, RadioButton).Name
            circleTime = Common.getCircleTime(val, time_punc)
            ' For example, circleTime 2400 gives an object length of 100 and an ms_width of about
            ' 6.67.
            newObjectLength = circleTime / 24

            ms_width = circleTime / 360

            ' Scroll units are quarters of the span. For example, timeline_end 24000 and
            ' circleTime 2400 give (24000 - 2400) / 600 = 36.
            graphScrollBar.Maximum = (timeline_end - circleTime) / (circleTime / 4)

            Select Case scrollVal
                Case 1
                    ' Converting the quotient to Integer rounds half to even, so t can land one
                    ' unit past the start, and the check steps it back. With a 600 unit, start
                    ' 2100 gives 3.5, which rounds to 4. Since 4 * 600 = 2400 exceeds 2100, t
                    ' becomes 3.
                    t = startTimeSelect / (circleTime / 4)
                    If t * (circleTime / 4) > startTimeSelect Then
                        t -= 1
                    End If

                    If t < 0 Then
                        t = 0
                    End If

                    ' Clamped so the bar is never set past its new maximum.
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, t)
                Case 2
                    ' Same rounding correction as mode 1, applied to the selection's end time.
                    t = endTimeSelect / (circleTime / 4)
                    If t * (circleTime / 4) > endTimeSelect Then
                        t -= 1
                    End If

                    If t < 0 Then
                        t = 0
                    End If

                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, t)
                Case 0
                    ' Keeps the old left edge. For example, an old value of 4 with circleTime 2400
                    ' gives 2400, and a new circleTime of 4800 has a unit of 1200, so the value
                    ' becomes 2.
                    t = circleStartTime / (circleTime / 4)
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, t)
            End Select

            ' One click on the bar moves one quarter of the span.
            graphScrollBar.SmallChange = 1
            graphScrollBar.LargeChange = 1

            graphScrollBar.Refresh()

            ' The graph control receives the new scale, span and scroll position before the
            ' redraw.
            EventTimeLineGraphObject.setMs_width(ms_width)
            EventTimeLineGraphObject.setCircleTime(circleTime)
            EventTimeLineGraphObject.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)

            refreshView()

            ' Records the old and new pattern indices as a controlType 0 entry. Nothing is
            ' recorded on the first selection (undoBtnVal -1) or while an undo or redo replay
            ' checks a button itself.
            If undoBtnVal <> -1 And fRunUnRedo = False Then
                unredoObj.controlType = 0
                unredoObj.parameterBuffer.Add(undoBtnVal)
                unredoObj.parameterBuffer.Add(val)
                Call addUndoObject(unredoObj)

            End If
        End If

    End Sub

    ''' <summary>
    ''' 表示時間を開始時間にしたときの開始時間を取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCircleStartTime() As Integer
        ' Start time of the view. For example, scroll value 3 with circleTime 2400 gives 3 * 600 =
        ' 1800.
        Return graphScrollBar.Value * (circleTime / 4)
    End Function

    ''' <summary>
    ''' プロパティの中身をすべて削除する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub clearObjectProperty()
        EventObjectPropertyControl.clearObjectProperty()
    End Sub

    ''' <summary>
    ''' listboxのアップデート
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateEventProgramListBox()
        Dim i As Integer
        ' Names are copied by index for each entry of programTimeLineListBase, so a row number
        ' equals the program id used by drag and drop. The panel height is set to fit every row.
        programNameList.Clear()
        For i = 0 To eventCtrl.main.programTimeLineListBase.Count - 1
            programNameList.Add(eventCtrl.main.programTimeLineNameList(i))
        Next
        programListSelectedIndex = 0

        EventProgramListPanel.Height = programNameList.Count * LIST_HEIGHT

    End Sub

    ''' <summary>
    ''' LIBRARY内のリスト描画
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EventProgramListPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles EventProgramListPanel.Paint
        Dim g As Graphics = e.Graphics
        ' A fresh font is created on each paint and disposed at the end of the handler.
        Dim f As Font = New Font("MS UI Gothic", 9)
        Dim i As Integer

        ' Row i occupies y from i * LIST_HEIGHT. The selected row gets a blue bar with white text,
        ' and the other rows get black text on light gray.
        g.FillRectangle(Brushes.LightGray, 0, 0, g.ClipBounds.Width, g.ClipBounds.Height)
        If programListSelectedIndex <> -1 Then
            Using selBrush As New SolidBrush(Color.FromArgb(51, 153, 255))
                g.FillRectangle(selBrush, 0, programListSelectedIndex * LIST_HEIGHT, g.ClipBounds.Width, LIST_HEIGHT)
            End Using
        End If


        For i = 0 To programNameList.Count - 1
            If i = programListSelectedIndex Then
                g.DrawString(programNameList(i), f, Brushes.White, 3, 1 + i * LIST_HEIGHT)
            Else
                g.DrawString(programNameList(i), f, Brushes.Black, 3, 1 + i * LIST_HEIGHT)
            End If

        Next i
        f.Dispose()


    End Sub

    Private Sub EventProgramListPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles EventProgramListPanel.MouseDown

        ' Integer division maps the pointer to a row. For example, e.Y 30 with 12-pixel rows is
        ' row 2, and that row becomes the dragged program and the highlighted row.
        grabProgramId = e.Y \ LIST_HEIGHT
        If grabProgramId = -1 Then
            Exit Sub
        End If

        programListSelectedIndex = grabProgramId

        System.Windows.Forms.Cursor.Current = Cursors.Hand
        isGrabProgram = True
        ' A negative duration is shown as 0. The value is divided by 10 before it is formatted as
        ' H:m:s for the read-only property panel.
        Dim time_len As Integer = eventCtrl.main.getProgramTimeLineDuration(grabProgramId)
        If time_len < 0 Then
            time_len = 0
        End If
        time_len \= 10

        EventObjectPropertyControl.setReadOnlyObjectProperty("-", "-", Common.eventTimeCodeIntegerToString(time_len, "H:m:s"), eventCtrl.main.programTimeLineNameList(grabProgramId))
        EventProgramListPanel.Refresh()

    End Sub

    Private Sub EventProgramListPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles EventProgramListPanel.MouseMove
        If Not isGrabProgram Then
            Exit Sub
        End If

        Dim mp As Point
        Dim rec As Rectangle

        ' The position is read from Cursor and mapped into the graph area. During a drag, mouse
        ' messages keep arriving at the list panel, which captured the mouse when the button was
        ' pressed.
        mp = EventTimeLineGraphObject.graphAreaPanel.PointToClient(Cursor.Position)
        rec = New Rectangle(0, 0, EventTimeLineGraphObject.graphAreaPanel.Width, EventTimeLineGraphObject.graphAreaPanel.Height)

        'CanvasObjectが判定対象
        If isGrabProgram Then
            ' Inside the graph area, the graph control updates indexOfTimeLine from the pointer.
            ' Outside, the index falls back to 0, so the label then shows the view's start.
            If (rec.Contains(mp)) Then
                '接触処理

                Dim dotToSpace_height As Double = ms_width
                Dim dotToSpace_center As Double = dotToSpace_height / 2
                EventTimeLineGraphObject.updateIndexOfTimeLine(mp)
                refreshView()
            Else
                EventTimeLineGraphObject.indexOfTimeLine = 0
            End If
        End If

        ' Shows the prospective drop time (view start plus index), converted by the controller for
        ' display and formatted with time_punc.
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(eventCtrl.getConsideringDayAcrossDisplayTimeNum(EventTimeLineGraphObject.getCircleStartTime() + EventTimeLineGraphObject.indexOfTimeLine), time_punc, "H:m:s:f", False)

        If isGrabProgram Then
            grabProgramPanel.Visible = True
            ' The drag label follows the pointer in form coordinates and is raised above the graph
            ' control.
            grabProgramPanel.Location = Me.PointToClient(Cursor.Position)
            grabProgramPanel.BringToFront()
        End If

    End Sub


    Private Sub EventProgramListPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles EventProgramListPanel.MouseUp
        ' The label and cursor are reset on every release, whether or not a drag began.
        grabProgramPanel.Visible = False
        System.Windows.Forms.Cursor.Current = Cursors.Default

        Dim mp As Point
        Dim rec As Rectangle

        mp = EventTimeLineGraphObject.graphAreaPanel.PointToClient(Cursor.Position)
        rec = New Rectangle(0, 0, EventTimeLineGraphObject.graphAreaPanel.Width, EventTimeLineGraphObject.graphAreaPanel.Height)

        ' The drop itself, including the hit test and the reset of isGrabProgram, happens in
        ' addEventTimeLineObject.
        addEventTimeLineObject()

    End Sub

    ''' <summary>
    ''' Creates an event object where a dragged program is released, and only if the pointer is
    ''' inside the graph area. The start is the view start plus indexOfTimeLine. The length is the
    ''' program duration scaled by time_punc / 10, so 300 with time_punc 100 gives 3000.
    ''' isGrabProgram is cleared in every path.
    ''' </summary>
    Public Sub addEventTimeLineObject()
        If Not isGrabProgram Then
            isGrabProgram = False
            Exit Sub
        End If

        Dim tmpEvtObj As Object
        Dim rtn As Integer

        Dim mp As Point = EventTimeLineGraphObject.graphAreaPanel.PointToClient(Cursor.Position)
        Dim rec As Rectangle = New Rectangle(0, 0, EventTimeLineGraphObject.graphAreaPanel.Width, EventTimeLineGraphObject.graphAreaPanel.Height)

        Dim startTime As Integer = EventTimeLineGraphObject.getCircleStartTime() + EventTimeLineGraphObject.indexOfTimeLine

        If rec.Contains(mp) Then
            Dim duration As Integer = eventCtrl.main.getProgramTimeLineDuration(grabProgramId) * (time_punc / 10)
            Dim programName As String = eventCtrl.main.programTimeLineNameList(grabProgramId)

            ' A program whose duration is zero or less is refused with an error dialog, and no
            ' object is added.
            If duration <= 0 Then
                'ダイアログ表示
                Common.showOkDialog("エラー", "配置しようとしたパターンにはパターンデータが存在しません。")
            Else
                ''出力用PortのEventPanelへEventTimeLineを適用
                tmpEvtObj = New EventObject(startTime, startTime + duration, programName, grabProgramId)
                ' Per the messages below, addEventObject returns 1 when the place is taken, 2 when
                ' the 512-object limit is exceeded, and 6 when the time cannot take an object.
                ' Other codes show no dialog.
                rtn = eventTimeline.addEventObject(tmpEvtObj, True)
                If rtn = 1 Then
                    'ダイアログ表示
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")

                ElseIf rtn = 2 Then
                    'ダイアログ表示
                    Common.showOkDialog("エラー", "設定可能な最大数[" & 512 & "]を超えています。")

                ElseIf rtn = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
        End If

        isGrabProgram = False
    End Sub


    Public Sub setObjectProperty(ByVal obj As EventObject, index As Integer)
        ' The display name is looked up from the Index of the object at the given position in the
        ' live list, not from obj.
        EventObjectPropertyControl.setObjectProperty(obj, eventTimeline, index, main.programTimeLineNameList(eventTimeline.eventObjectList(index).Index))

    End Sub

    Public Sub updateContaintsLocation()
        ' Resize can be raised before the constructor assigns main, and the scaled arithmetic
        ' below needs main.
        If main Is Nothing Then
            Exit Sub
        End If

        Dim x As Integer = EventTimeLineGraphObject.Location.X
        Dim sPoint As Point = EventTimeLineGraphObject.Location
        Dim ePoint As New Point
        ePoint = New Point(x, sPoint.Y)
        ePoint.X += EventTimeLineGraphObject.graphAreaPanel.Location.X
        ePoint.Y += EventTimeLineGraphObject.graphAreaPanel.Location.Y

        ' Both buttons keep their X position and sit just above the graph area: graph top plus
        ' area top, minus button height, minus 2 scaled pixels. For example, at a factor of 1, 72
        ' + 30 - (23 + 2) = 77.
        rightTimeMoveButton.Location = New Point(rightTimeMoveButton.Location.X, ePoint.Y - (rightTimeMoveButton.Height + (2 * main.windowHeightMag)))
        leftTimeMoveButton.Location = New Point(leftTimeMoveButton.Location.X, ePoint.Y - (rightTimeMoveButton.Height + (2 * main.windowHeightMag)))

    End Sub

    Private Sub rightTimeMoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rightTimeMoveButton.Click
        ' Four scroll units make one full span, so this pages right by one view, clamped to the
        ' maximum.
        If graphScrollBar.Value < graphScrollBar.Maximum - 4 Then
            graphScrollBar.Value += 4
        Else
            graphScrollBar.Value = graphScrollBar.Maximum
        End If

        EventTimeLineGraphObject.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)


        refreshView()
    End Sub

    Private Sub leftTimeMoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles leftTimeMoveButton.Click
        ' Pages left by one span, clamped at 0.
        If graphScrollBar.Value > 4 Then
            graphScrollBar.Value -= 4
        Else
            graphScrollBar.Value = 0
        End If

        EventTimeLineGraphObject.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)

        refreshView()
    End Sub

    Private Sub SimulationControlPanel_bButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        refreshView()
    End Sub

    Private Sub stopSimulateTimer(Optional flag As Boolean = False)
        ' The timer is disposed and set to Nothing, so a second call skips this block. The
        ' controls are then re-enabled and the fade state of each group program timeline is reset
        ' before the redraw.
        If (Not simulationTimer Is Nothing) Then
            simulationTimer.Dispose()
            simulationTimer = Nothing
        End If

        switchSimulateControl(True)
        isSimulate = False

        Dim i As Integer

        For i = 0 To eventCtrl.main.groupProgramTimeLineList.Count - 1
            eventCtrl.main.groupProgramTimeLineList(i).updateColorObjectFadeParameter(False)
            eventCtrl.main.groupProgramTimeLineList(i).resetFirstFadeColor()
        Next i

        refreshView()
    End Sub

    ''' <summary>
    ''' Turns the time pattern buttons, the scroll bar and the finish button on or off together.
    ''' stopSimulateTimer passes True to re-enable them.
    ''' </summary>
    Private Sub switchSimulateControl(ByVal flag As Boolean)
        TimePatternButton_0.Enabled = flag
        TimePatternButton_1.Enabled = flag
        TimePatternButton_2.Enabled = flag
        TimePatternButton_3.Enabled = flag
        TimePatternButton_4.Enabled = flag
        TimePatternButton_5.Enabled = flag
        TimePatternButton_6.Enabled = flag
        TimePatternButton_7.Enabled = flag
        TimePatternButton_8.Enabled = flag
        TimePatternButton_9.Enabled = flag
        graphScrollBar.Enabled = flag
        editEndButton.Enabled = flag

    End Sub

    Private Sub setSimulateStartStatus(Optional fStart As Boolean = True)

    End Sub

    Private Sub SimulationControlPanel_toStartButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub backgroundWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles backgroundWorker.DoWork

    End Sub

    ''' <summary>
    ''' Runs once the background worker ends and hands off to closeCommunicationWindow.
    ''' </summary>
    Private Sub backgroundWorker_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backgroundWorker.RunWorkerCompleted
        'スレッドが終了した時に呼び出される
        Call closeCommunicationWindow()

    End Sub

    ''' <summary>
    ''' ShowDialog blocks the caller until the window is closed. The window is stored in My.Forms,
    ''' so closeCommunicationWindow can reach it from the worker's completion handler.
    ''' </summary>
    Private Sub openCommunicationWindow()
        My.Forms.CommunicationWindow = New CommunicationWindow
        My.Forms.CommunicationWindow.StartPosition = FormStartPosition.CenterParent
        My.Forms.CommunicationWindow.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Disposes the window and clears its My.Forms entry. fSimulateStartNoError then decides
    ''' whether the simulation is marked as started or the timer is stopped and the controls are
    ''' re-enabled.
    ''' </summary>
    Private Sub closeCommunicationWindow()
        My.Forms.CommunicationWindow.Dispose()
        My.Forms.CommunicationWindow.Close()
        My.Forms.CommunicationWindow = Nothing



        If fSimulateStartNoError Then
            setSimulateStartStatus(True)
        Else
            stopSimulateTimer()
        End If

    End Sub

    Private Sub simulateResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub editCancelButton_Click(sender As System.Object, e As System.EventArgs) Handles editCancelButton.Click

        ' On OK, the live lists are refilled with fresh copies of the constructor's backups, so
        ' the backups themselves stay intact. The form then closes, and FormClosing still runs its
        ' handoff to the main view.
        If Common.showOkCancelDialog("", "編集した内容をキャンセルします。宜しいですか？") = Windows.Forms.DialogResult.OK Then
            eventTimeline.clearSelectInfo()
            eventTimeline.eventObjectList.Clear()

            Dim eObj As Object

            For i As Integer = 0 To eventTimeLineEventObjectBackUp.Count - 1
                eObj = Nothing
                eObj = New EventObject(eventTimeLineEventObjectBackUp.Item(i))

                If eObj IsNot Nothing Then
                    eventTimeline.eventObjectList.Add(eObj)
                End If
            Next

            ' Loop lists are rebuilt item by item from the backup, leaving out empty ones, as the
            ' constructor did.
            eventTimeline.eventLoopList.Clear()
            Dim loopObjectList As List(Of Integer)


            For l As Integer = 0 To eventLoopListBackup.Count - 1
                loopObjectList = New List(Of Integer)

                For m As Integer = 0 To eventLoopListBackup.Item(l).Count - 1
                    loopObjectList.Add(eventLoopListBackup.Item(l).Item(m))
                Next
                If loopObjectList.Count > 0 Then
                    eventTimeline.eventLoopList.Add(loopObjectList)
                End If
            Next

            Close()
        End If

    End Sub


#Region "アンドゥ/リドゥ機能"
    ''' <summary>
    ''' Replays the newest undo entry, and the caller must ensure undoList is not empty. The routine
    ''' for each controlType applies the entry and returns its inverse. Type 0 is a span change.
    ''' Types 1 and 2 invert each other, as do 5 and 6, while 3 and 4 return their own type. With
    ''' fAddRedo False, the inverse is discarded.
    ''' </summary>
    Public Sub runUndo(Optional fAddRedo As Boolean = True)
        Dim targetUndo As UnRedoObject = undoList(undoList.Count - 1)
        Dim redoObj As UnRedoObject = Nothing

        fRunUnRedo = True

        ' Selection and the property panel are cleared first, since replay can move, add or remove
        ' objects and change their indices.
        eventTimeline.clearSelectInfo()
        clearObjectProperty()

        Select Case targetUndo.controlType
            Case 0
                redoObj = runChangeCircleTimeUnRedoCommand(targetUndo)
            Case 1
                redoObj = runEventSetObjectUnRedoCommand(targetUndo)
            Case 2
                redoObj = runEventRemoveObjectUnRedoCommand(targetUndo)
            Case 3
                redoObj = runEventChangePropertyUnRedoCommand(targetUndo)
            Case 4
                redoObj = runEventMouseCtrlUnRedoCommand(targetUndo)
            Case 5
                redoObj = runAddLoopUnRedoCommand(targetUndo)
            Case 6
                redoObj = runRemoveLoopUnRedoCommand(targetUndo)
        End Select

        ' The replayed entry leaves undoList, and its inverse goes to redoList unless fAddRedo is
        ' False or the routine returned Nothing.
        undoList.Remove(targetUndo)
        If fAddRedo Then
            If redoObj IsNot Nothing Then
                redoList.Add(redoObj)
            End If
        End If
        fRunUnRedo = False

    End Sub

    ''' <summary>
    ''' Mirror of runUndo over redoList. The inverse goes straight onto undoList without
    ''' addUndoObject, so redoList is kept and the 30-entry cap is not applied here. Unlike runUndo,
    ''' it also redraws.
    ''' </summary>
    Public Sub runRedo()
        Dim targetRedo As UnRedoObject = redoList(redoList.Count - 1)
        Dim undoObj As New UnRedoObject

        fRunUnRedo = True

        eventTimeline.clearSelectInfo()
        clearObjectProperty()

        Select Case targetRedo.controlType
            Case 0
                undoObj = runChangeCircleTimeUnRedoCommand(targetRedo)
            Case 1
                undoObj = runEventSetObjectUnRedoCommand(targetRedo)
            Case 2
                undoObj = runEventRemoveObjectUnRedoCommand(targetRedo)
            Case 3
                undoObj = runEventChangePropertyUnRedoCommand(targetRedo)
            Case 4
                undoObj = runEventMouseCtrlUnRedoCommand(targetRedo)
            Case 5
                undoObj = runAddLoopUnRedoCommand(targetRedo)
            Case 6
                undoObj = runRemoveLoopUnRedoCommand(targetRedo)
        End Select

        redoList.Remove(targetRedo)
        If undoObj IsNot Nothing Then
            undoList.Add(undoObj)
        End If

        fRunUnRedo = False
        refreshView()
    End Sub

    ''' <summary>
    ''' Appends a new user action and drops the oldest entry once more than 30 remain. redoList is
    ''' cleared, because a new action starts a new history.
    ''' </summary>
    Public Sub addUndoObject(ByVal obj As UnRedoObject)
        Dim undoCount As Integer

        undoList.Add(obj)
        undoCount = undoList.Count

        If undoCount > 30 Then
            undoList.RemoveAt(0)
        End If

        redoList.Clear()

    End Sub

    Public Function canUndo() As Boolean
        Return undoList.Count > 0
    End Function

    Public Function canRedo() As Boolean
        Return redoList.Count > 0
    End Function

    ''' <summary>
    ''' 表示時間が変更された時のアンドゥ/Redoコマンド
    ''' </summary>
    ''' <param name="unredoObj"></param>
    ''' <remarks></remarks>
    Public Function runChangeCircleTimeUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        ' parameterBuffer holds the old and new pattern indices. Checking the old button runs
        ' TimePatternButton_CheckedChanged, which applies the span, and fRunUnRedo stops it from
        ' recording. The returned entry swaps the pair, so [6, 3] returns [3, 6].
        Dim controlArr() As Control
        Dim tmpVal As Integer
        Dim tmpOldVal As Integer
        Dim unredoObjSub As New UnRedoObject

        tmpOldVal = unredoObj.parameterBuffer(0)
        tmpVal = unredoObj.parameterBuffer(1)
        unredoObjSub.controlType = 0
        unredoObjSub.parameterBuffer.Add(tmpVal)
        unredoObjSub.parameterBuffer.Add(tmpOldVal)

        controlArr = Me.Controls.Find("TimePatternButton_" & tmpOldVal, True)
        CType(controlArr(0), RadioButton).Checked = True

        refreshView()

        Return unredoObjSub
    End Function

    ''' <summary>
    ''' オブジェクトごとUnDeleteするコマンド
    ''' </summary>
    ''' <param name="unredoObj"></param>
    ''' <remarks></remarks>
    Public Function runEventSetObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        ' Reverses a type 1 entry by removing its objects. parameterBuffer starts with one
        ' timeline index per buffered object, then holds the loop lists as a count followed by
        ' each list's length and items, so [[3,4],[7]] becomes 2, 2, 3, 4, 1, 7. The returned type
        ' 2 entry keeps the same objects and indices plus the current loop lists.
        Dim i As Integer = 0
        Dim listCount As Integer
        Dim loopObjectList As Integer

        Dim unredoObjSub As New UnRedoObject
        unredoObjSub.controlType = 2
        unredoObjSub.objectBuffer.AddRange(unredoObj.objectBuffer)

        With eventTimeline
            For objIndex As Integer = 0 To unredoObj.objectBuffer.Count - 1
                unredoObjSub.parameterBuffer.Add(unredoObj.parameterBuffer(objIndex))

            Next
            unredoObjSub.parameterBuffer.Add(.eventLoopList.Count)
            For j = 0 To .eventLoopList.Count - 1
                unredoObjSub.parameterBuffer.Add(.eventLoopList.Item(j).Count)

                For k = 0 To .eventLoopList.Item(j).Count - 1
                    unredoObjSub.parameterBuffer.Add(.eventLoopList.Item(j).Item(k))
                Next


            Next
        End With

        ' Removal runs from the last buffered index back to the first, so with ascending indices
        ' each removal leaves the lower indices valid. i ends at the object count, which is where
        ' the loop section starts.
        For objIndex As Integer = unredoObj.objectBuffer.Count - 1 To 0 Step -1
            eventTimeline.removeEventObject(unredoObj.parameterBuffer(objIndex), False, True)
            i += 1
        Next

        ' The current loop lists are replaced by the entry's serialized section, read from
        ' position i onward.
        eventTimeline.eventLoopList.Clear()
        listCount = unredoObj.parameterBuffer(i)
        i += 1

        For j = 0 To listCount - 1
            loopObjectList = unredoObj.parameterBuffer(i)
            i += 1

            eventTimeline.eventLoopList.Add(New List(Of Integer))

            For k = 0 To loopObjectList - 1
                eventTimeline.eventLoopList.Item(j).Add(unredoObj.parameterBuffer(i))
                i += 1

            Next k
        Next
        ' The object list is re-sorted with fSort set after the removals, as every replay routine
        ' that changes objects does.
        eventTimeline.fSort = True
        eventTimeline.sortEventObjectList()

        Return unredoObjSub
    End Function

    ''' <summary>
    ''' オブジェクトごとDeleteするコマンド
    ''' </summary>
    ''' <param name="unredoObj"></param>
    ''' <remarks></remarks>
    Public Function runEventRemoveObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        ' Reverses a type 2 entry by re-adding each buffered object through addEventObject,
        ' ignoring its result code. It then restores the serialized loop lists and returns a type
        ' 1 entry with the same indices plus the loop lists that were current before the change.
        Dim i As Integer = 0
        Dim listCount As Integer
        Dim loopObjectList As Integer


        Dim unredoObjSub As New UnRedoObject
        unredoObjSub.controlType = 1
        unredoObjSub.objectBuffer.AddRange(unredoObj.objectBuffer)


        With eventTimeline
            For objIndex As Integer = 0 To unredoObj.objectBuffer.Count - 1
                unredoObjSub.parameterBuffer.Add(unredoObj.parameterBuffer(objIndex))
            Next
            unredoObjSub.parameterBuffer.Add(.eventLoopList.Count)

            For j = 0 To .eventLoopList.Count - 1
                unredoObjSub.parameterBuffer.Add(.eventLoopList.Item(j).Count)

                For k = 0 To .eventLoopList.Item(j).Count - 1
                    unredoObjSub.parameterBuffer.Add(.eventLoopList.Item(j).Item(k))
                Next
            Next
        End With


        ' i counts the objects, so it ends at the start of the loop section that follows the index
        ' list.
        For objIndex As Integer = 0 To unredoObj.objectBuffer.Count - 1
            eventTimeline.addEventObject(unredoObj.objectBuffer(objIndex), True)
            i += 1
        Next

        eventTimeline.eventLoopList.Clear()
        listCount = unredoObj.parameterBuffer(i)
        i += 1

        For j = 0 To listCount - 1
            loopObjectList = unredoObj.parameterBuffer(i)
            i += 1

            eventTimeline.eventLoopList.Add(New List(Of Integer))

            For k = 0 To loopObjectList - 1
                eventTimeline.eventLoopList.Item(j).Add(unredoObj.parameterBuffer(i))
                i += 1
            Next k
        Next

        eventTimeline.fSort = True
        eventTimeline.sortEventObjectList()


        Return unredoObjSub
    End Function

    ''' <summary>
    ''' オブジェクトのプロパティが変更された時のアンドゥ/リドゥコマンド
    ''' </summary>
    ''' <param name="unredoObj"></param>
    ''' <remarks></remarks>
    Public Function runEventChangePropertyUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        ' Each object has a six-value group, followed by the serialized loop lists. The second
        ' value selects the move: 1 sets StartTime to the third value and keeps Duration, 3 sets
        ' EndTime to it and keeps Duration, and other values leave the object unchanged. The
        ' returned group moves the input's fifth and sixth values into third and fourth place, so
        ' replaying it applies the other stored time.
        Dim obj As Object = Nothing
        Dim listCount As Integer
        Dim oldStartTime As Integer
        Dim startTime As Integer
        Dim oldEndTime As Integer
        Dim endTime As Integer
        Dim loopObjectList As Integer


        Dim tmpLoopList As New List(Of List(Of Integer))
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim unredoObjSub As New UnRedoObject


        unredoObjSub.controlType = 3
        unredoObjSub.objectBuffer.AddRange(unredoObj.objectBuffer)

        i = 0

        For j = 0 To unredoObj.objectBuffer.Count - 1
            oldStartTime = unredoObj.parameterBuffer(i + 0)
            oldEndTime = unredoObj.parameterBuffer(i + 1)
            startTime = unredoObj.parameterBuffer(i + 2)
            endTime = unredoObj.parameterBuffer(i + 3)
            listCount = unredoObj.parameterBuffer(i + 4)
            loopObjectList = unredoObj.parameterBuffer(i + 5)

            i += 6

            unredoObjSub.parameterBuffer.Add(oldStartTime)
            unredoObjSub.parameterBuffer.Add(oldEndTime)
            unredoObjSub.parameterBuffer.Add(listCount)
            unredoObjSub.parameterBuffer.Add(loopObjectList)
            unredoObjSub.parameterBuffer.Add(startTime)
            unredoObjSub.parameterBuffer.Add(endTime)


            ' The buffered object is changed in place through late binding, since obj is declared
            ' As Object.
            obj = unredoObj.objectBuffer(j)
            '' とりあえず元に戻す
            With obj
                Select Case oldEndTime
                    Case 1
                        .StartTime = startTime
                        .EndTime = .StartTime + .Duration
                    Case 3
                        .EndTime = startTime
                        .StartTime = .EndTime - .Duration
                End Select
            End With
        Next


        ' The current loop lists are saved into the returned entry before they are replaced.
        unredoObjSub.parameterBuffer.Add(eventTimeline.eventLoopList.Count)
        For k = 0 To eventTimeline.eventLoopList.Count - 1
            unredoObjSub.parameterBuffer.Add(eventTimeline.eventLoopList.Item(k).Count)
            For l As Integer = 0 To eventTimeline.eventLoopList.Item(k).Count - 1
                unredoObjSub.parameterBuffer.Add(eventTimeline.eventLoopList.Item(k).Item(l))
            Next

        Next


        ' The entry's loop section begins right after the last six-value group.
        listCount = unredoObj.parameterBuffer(i)
        i += 1


        ''現在のlooplist情報をコピーしておく
        For j = 0 To listCount - 1
            tmpLoopList.Add(New List(Of Integer))
            loopObjectList = unredoObj.parameterBuffer(i)
            i += 1

            For k = 0 To loopObjectList - 1
                tmpLoopList(j).Add(unredoObj.parameterBuffer(i))
                i += 1

            Next


        Next

        ' After sorting, the first value of each returned group is overwritten with the object's
        ' new position from IndexOf. Groups are six long, so group j = 2 starts at position 12.
        If Not eventTimeline Is Nothing Then
            eventTimeline.fSort = True
            eventTimeline.sortEventObjectList()
        End If

        For j = 0 To unredoObj.objectBuffer.Count - 1
            unredoObjSub.parameterBuffer(0 + j * 6) = eventTimeline.eventObjectList.IndexOf(unredoObj.objectBuffer(j))
        Next

        ' The loop lists read from the entry are applied only after sorting, replacing the current
        ' ones.
        eventTimeline.eventLoopList.Clear()

        For k = 0 To tmpLoopList.Count - 1
            eventTimeline.eventLoopList.Add(New List(Of Integer))

            For l As Integer = 0 To tmpLoopList.Item(k).Count - 1
                eventTimeline.eventLoopList.Item(k).Add(tmpLoopList.Item(k).Item(l))
            Next

        Next


        Return unredoObjSub
    End Function

    ''' <summary>
    ''' マウスコントロールによりオブジェクトのプロパティが変更された時のアンドゥ/リドゥコマンド
    ''' </summary>
    ''' <param name="unredoObj"></param>
    ''' <remarks></remarks>
    Public Function runEventMouseCtrlUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        ' Each object has a seven-value group (index, old start, new start, old end, new end and
        ' two more values), followed by the serialized loop lists. The object at the stored index
        ' gets the old times, and Duration becomes their difference, so 1000 to 1600 gives 600.
        ' The returned group swaps old with new and the last two values with each other.
        Dim listCount As Integer
        Dim oldStartTime As Integer
        Dim oldEndTime As Integer
        Dim startTime As Integer
        Dim endTime As Integer
        Dim loopObjectList As Integer

        Dim tmpLoopList As New List(Of List(Of Integer))


        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim tmpObjectBuffer As New List(Of Object)
        Dim tmpIndexArr As New List(Of Integer)
        Dim unredoObjSub As New UnRedoObject
        Dim tmpIndex As Integer

        unredoObjSub.controlType = 4
        unredoObjSub.objectBuffer.AddRange(unredoObj.objectBuffer)

        i = 0
        For j = 0 To unredoObj.objectBuffer.Count - 1
            tmpIndex = unredoObj.parameterBuffer(i + 0)
            oldStartTime = unredoObj.parameterBuffer(i + 1)
            startTime = unredoObj.parameterBuffer(i + 2)
            oldEndTime = unredoObj.parameterBuffer(i + 3)
            endTime = unredoObj.parameterBuffer(i + 4)
            listCount = unredoObj.parameterBuffer(i + 5)
            loopObjectList = unredoObj.parameterBuffer(i + 6)

            i += 7

            unredoObjSub.parameterBuffer.Add(tmpIndex)
            unredoObjSub.parameterBuffer.Add(startTime)
            unredoObjSub.parameterBuffer.Add(oldStartTime)
            unredoObjSub.parameterBuffer.Add(endTime)
            unredoObjSub.parameterBuffer.Add(oldEndTime)
            unredoObjSub.parameterBuffer.Add(loopObjectList)
            unredoObjSub.parameterBuffer.Add(listCount)


            '' とりあえず元に戻す
            With eventTimeline.eventObjectList.Item(tmpIndex)
                .StartTime = oldStartTime
                .EndTime = oldEndTime
                .Duration = .EndTime - .StartTime
            End With

        Next


        ' The current loop lists are appended to the returned entry before the entry's own lists
        ' replace them.
        unredoObjSub.parameterBuffer.Add(eventTimeline.eventLoopList.Count)
        For k = 0 To eventTimeline.eventLoopList.Count - 1
            unredoObjSub.parameterBuffer.Add(eventTimeline.eventLoopList.Item(k).Count)

            For l As Integer = 0 To eventTimeline.eventLoopList.Item(k).Count - 1
                unredoObjSub.parameterBuffer.Add(eventTimeline.eventLoopList.Item(k).Item(l))
            Next

        Next


        ' The entry's loop section begins right after the last seven-value group.
        listCount = unredoObj.parameterBuffer(i)
        i += 1


        ''現在のlooplist情報をコピーしておく
        For j = 0 To listCount - 1
            tmpLoopList.Add(New List(Of Integer))
            loopObjectList = unredoObj.parameterBuffer(i)
            i += 1

            For k = 0 To loopObjectList - 1
                tmpLoopList(j).Add(unredoObj.parameterBuffer(i))
                i += 1

            Next


        Next

        ' After sorting, each returned group's index is replaced by the object's new position.
        ' Groups are seven long, so group j starts at j * 7.
        With eventTimeline
            eventTimeline.fSort = True
            eventTimeline.sortEventObjectList()


            For j = 0 To unredoObj.objectBuffer.Count - 1
                tmpIndexArr.Add(eventTimeline.eventObjectList.IndexOf(unredoObj.objectBuffer(j)))
            Next

            For j = 0 To unredoObj.objectBuffer.Count - 1
                unredoObjSub.parameterBuffer(0 + j * 7) = tmpIndexArr(j)
            Next
        End With


        ' The loop lists read from the entry are applied only after the index update.
        eventTimeline.eventLoopList.Clear()

        For k = 0 To tmpLoopList.Count - 1
            eventTimeline.eventLoopList.Add(New List(Of Integer))

            For l As Integer = 0 To tmpLoopList.Item(k).Count - 1
                eventTimeline.eventLoopList.Item(k).Add(tmpLoopList.Item(k).Item(l))
            Next

        Next

        Return unredoObjSub
    End Function

    ''' <summary>
    ''' Reverses an added loop list by removing the list at the index held in the first parameter.
    ''' The returned type 6 entry keeps all the parameters, so replaying it reinserts the list.
    ''' </summary>
    Public Function runAddLoopUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        Dim i As Integer
        Dim unredoObjSub As New UnRedoObject

        unredoObjSub.controlType = 6
        unredoObjSub.parameterBuffer.AddRange(unredoObj.parameterBuffer)

        i = unredoObjSub.parameterBuffer(0)
        eventTimeline.eventLoopList.RemoveAt(i)

        Return unredoObjSub
    End Function

    ''' <summary>
    ''' Reinserts a loop list at the index in the first parameter. The second parameter gives how
    ''' many values it holds, and they are read from the third parameter onward, so [1, 2, 5, 8]
    ''' inserts [5, 8] at position 1. The returned type 5 entry removes the list again.
    ''' </summary>
    Public Function runRemoveLoopUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        Dim i As Integer
        Dim unredoObjSub As New UnRedoObject
        Dim listCount As Integer

        unredoObjSub.controlType = 5
        unredoObjSub.parameterBuffer.AddRange(unredoObj.parameterBuffer)

        i = unredoObj.parameterBuffer(0)
        eventTimeline.eventLoopList.Insert(i, New List(Of Integer))

        listCount = unredoObjSub.parameterBuffer(1)

        For j = 0 To listCount - 1
            eventTimeline.eventLoopList.Item(i).Add(unredoObj.parameterBuffer(2 + j))
        Next

        Return unredoObjSub
    End Function
#End Region

    ''' <summary>
    ''' Each object's Name is re-read from the main form's name list, using the object's Index as
    ''' the program id.
    ''' </summary>
    Public Sub updateEventObjectName()
        For i As Integer = 0 To eventTimeline.eventObjectList.Count - 1
            eventTimeline.eventObjectList(i).Name = main.programTimeLineNameList(eventTimeline.eventObjectList(i).Index)
        Next

    End Sub


    Public Sub updatePatternObjectNumLabel()
        If eventTimeline IsNot Nothing Then
            ' 512 is the same limit that the drop error for result code 2 cites.
            PatternObjectNumLabel.Text = "シーン内オブジェクト情報 " & eventTimeline.objectTotalNum & "/" & 512
        Else
            PatternObjectNumLabel.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns the time unchanged when no controller is set; otherwise the controller converts it.
    ''' No return type is declared, so the result is an Object.
    ''' </summary>
    Public Function getConsideringDayAcrossDisplayTimeNum(ByVal time As Integer)
        Dim returnVal As Integer = time
        If eventCtrl IsNot Nothing Then
            returnVal = eventCtrl.getConsideringDayAcrossDisplayTimeNum(time)
        End If

        Return returnVal
    End Function

    ''' <summary>
    ''' Same fallback as the display variant, but delegates to the controller's
    ''' getConsideringDayAcrossTimeNum.
    ''' </summary>
    Public Function getConsideringDayAcrossTimeNum(ByVal time As Integer)
        Dim returnVal As Integer = time
        If eventCtrl IsNot Nothing Then
            returnVal = eventCtrl.getConsideringDayAcrossTimeNum(time)
        End If

        Return returnVal
    End Function

End Class
