' Hosts the scene editor and its simulation player: a list of EventTimeLine rows, each holding
' event objects that place programs at times of day, drawn under a shared program timeline view
' and scrolled by one horizontal bar. Edits, scrolls and zoom changes push the circle time, width
' factor and scroll value from viewMainProgramTimeLine into each row and then redraw through
' refreshView. Playback takes the one checked scene, points each group's program timeline at the
' program under the play position and advances on timer ticks. When a controller is connected, a
' background worker first runs a numbered handshake that uploads patch, group, color offset and
' effect data. setMain and setTimePunc have to run before the control loads, and findTimeEventList
' and findNormalEventId choose which scenes apply to a given date and area.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Text
Public Class EventControl
    Public main As MainForm
    Public ft As Font
    Private cmnWindow As CommunicationWindow

    ''' <summary>
    ''' Rank used by findTimeEventList: entries are first ordered by ascending value, so SP_DAY (0)
    ''' comes before KIKAN, KIKAN_YOUBI and YOUBI (1, 2, 3). The later start-time sort keeps this
    ''' order only among scenes that start in the same minute.
    ''' </summary>
    Public Enum TIMESCENE_PRIORITY
        SP_DAY = 0      '特殊時刻設定 > 曜日設定 年間定期設定
        KIKAN           '曜日設定     > 年間定期設定
        KIKAN_YOUBI     '             > 年間定期設定
        YOUBI           '             = 年間定期設定
    End Enum
    ''' <summary>
    ''' Maps DayOfWeek (Sunday = 0 through Saturday = 6) to an index into a scene's week flags.
    ''' Sunday gives 6 and Monday gives 0, so week(0) is Monday's flag and week(6) is Sunday's.
    ''' </summary>
    Private DayOfWeekConvertTable() As Integer = {6, 0, 1, 2, 3, 4, 5}
    ''' <summary>
    ''' Timeline range in time units. setTimePunc sets the start to 0 and the end to the last frame
    ''' before midnight, and the zoom handler derives the scroll bar maximum from timeline_end.
    ''' </summary>
    Public timeline_start, timeline_end, timeline_len As Integer
    Private ConnectErrorMessage As String
    ''' <summary>
    ''' indexOfTimeLineList is the row under the cursor during a program drag, or -1 when there is
    ''' none. indexOfTimeLine is the cursor's offset from the left edge of the visible circle, and
    ''' it is added to the scroll offset when the program is dropped.
    ''' </summary>
    Public indexOfTimeLineList, indexOfTimeLine As Integer
    ''' <summary>
    ''' Index into main's program lists of the program being dragged. It is read only while
    ''' isGrabProgram is True.
    ''' </summary>
    Public grabProgramIndex As Integer
    Public isGrabProgram As Boolean
    Private grabObjectId As Integer
    Private grabTime As Integer
    Private grabCheck As Boolean
    'イベントパネルへのドラッグ/ドロップ処理用ハンドラ
    'マウスダウン位置をキャプチャして後でマウスムーブ時に到達したかをチェック
    Private mouseDownPoint As PointF
    Private mouseMovePoint As PointF

    'イベントパネル内でオブジェクトをグラブしている場合にドラッグ開始した時の情報を格納
    Private grabBackUp_StartTime As Integer
    Private grabBackup_Duration As Integer
    Private grabBackup_EndTime As Integer

    ''' <summary>
    ''' Set from outside to make ScrollTimer_Tick move the bar: timerScrollDir 1 moves left and any
    ''' other value moves right.
    ''' </summary>
    Public fTimerScrollRun As Boolean
    Public timerScrollDir As Integer

    Private closeContextMenu As Boolean
    Public copyEventObjectList As List(Of Object) = New List(Of Object)
    Public copyEventObjectLoopList As List(Of List(Of Integer)) = New List(Of List(Of Integer))
    Public copyDuration As Integer

    Public fDragging As Boolean

    ''' <summary>
    ''' Width factor set by the zoom handler as nextCircleTime / 360. Dividing the cursor x by it
    ''' gives the time offset inside the view.
    ''' </summary>
    Public ms_width As Double
    ''' <summary>
    ''' Time units per second of this editor; the code tests for 10 and 30. It scales program
    ''' durations, the simulation update rate and the displayed time code.
    ''' </summary>
    Public time_punc As Integer
    ''' <summary>
    ''' Snap step for the scroll bar. setTimePunc sets it to 1, and at that value the snapping in
    ''' the scroll handlers changes nothing.
    ''' </summary>
    Public num_punc As Integer
    Public activeTimeline As Integer
    ''' <summary>
    ''' Scene rows in display order; a row's position in this list is its scene number. Inserts,
    ''' deletes and swaps reset every row's id and location to match its index.
    ''' </summary>
    Public eventTimeLineList As List(Of EventTimeLine) = New List(Of EventTimeLine)
    ''' <summary>
    ''' Grab indices for a program dragged from the program panel. The overlay panel paints only
    ''' while both of them are other than -1.
    ''' </summary>
    Public programPanelOutGrabObjectIndex As Integer
    Public programPanelOutGrabObjectListIndex As Integer
    Public programPanelOutGrabObjectPanel As customPanel

    Public activeTimePatternButtonName As String
    Public simulateMagnification As Double

    Public drawGraphShape As Integer

    ''' <summary>
    ''' True while playback runs and during the start handshake. toStartButtonClick passes it on to
    ''' decide whether the timer is started again.
    ''' </summary>
    Public isSimulate As Boolean
    ''' <summary>
    ''' Markers used while the A and B buttons are on: A is where playback rewinds to, and B is
    ''' where it stops.
    ''' </summary>
    Public simulate_A_point As Integer
    Public simulate_B_point As Integer
    ''' <summary>
    ''' Playback position in time units. Each tick adds simulateMagnification to it, and it is
    ''' clamped to simulateEndTime.
    ''' </summary>
    Public simulateTotalCounter As Integer
    ''' <summary>
    ''' Status reply buffer for USB polls. The handshake reallocates it before every read.
    ''' </summary>
    Public readData() As Byte
    ''' <summary>
    ''' fSimulateRestart makes the start notice ask the controller to resume rather than start.
    ''' fSimulateCommunication makes each tick send its colors to the controller.
    ''' </summary>
    Public fSimulateRestart, fSimulateCommunication As Boolean
    Public Delegate Sub simulateTickDelegate()
    ''' <summary>
    ''' simulateEndTime is set to timeline_end on each start. simulateStopTime records the position
    ''' at the last stop.
    ''' </summary>
    Public simulateEndTime, simulateStopTime As Integer
    Private simulatePatternList As List(Of ProgramTimeLine)
    ''' <summary>
    ''' Scene being played; it stays -1 until the first play.
    ''' </summary>
    Public simulateSceneId As Integer

    ''' <summary>
    ''' fSimulateStartNoError is set True when the handshake begins and False on a failure.
    ''' closeCommunicationWindow starts playback only if it is still True.
    ''' </summary>
    Private fCreatePattern, fSimulateStartNoError As Boolean
    ''' <summary>
    ''' Created on the first start and reused on later starts, so its Elapsed handler is attached
    ''' only once.
    ''' </summary>
    Public simulationTimer As FdsTimer
    ''' <summary>
    ''' Running totals of effect entries. The handshake recounts each of them before its upload
    ''' phase and sends effects until loopOffset reaches the total.
    ''' </summary>
    Private chaseEffectNum, waveEffectNum, randomEffectNum As Integer
    ''' <summary>
    ''' Index into the played scene's primaryObjectList of the object whose program is currently
    ''' loaded into the groups.
    ''' </summary>
    Private simulateEventObjIndex As Integer
    ''' <summary>
    ''' Number of ticks between color updates, CInt(time_punc / 10): 1 at 10 units per second and 3
    ''' at 30.
    ''' </summary>
    Private simulateUpdateRate As Integer
    Private simulateUpdateCounter As Integer
    Private fSimulateUpdate As Boolean

    ''' <summary>
    ''' Scene limit: 100 when time_punc is 30, otherwise 200. It stays 0 until setTimePunc runs.
    ''' </summary>
    Private sceneMaxNum As Integer

    ''' <summary>
    ''' Day-across mode. Under EIGHT the displayed times run 8 hours ahead of the stored times.
    ''' </summary>
    Public dayAcrossMode As Integer

    ''' <summary>
    ''' Creates the hidden overlay panel that marks a program dragged outside the row area. It is
    ''' added to Controls only here, so later calls just move it and show or hide it.
    ''' </summary>
    Protected Overrides Sub InitLayout()
        MyBase.InitLayout()
        Me.SuspendLayout()
        programPanelOutGrabObjectPanel = New customPanel
        AddHandler programPanelOutGrabObjectPanel.Paint, AddressOf programPanelOutGrabObjectPanel_paint
        programPanelOutGrabObjectPanel.Visible = False
        Controls.Add(programPanelOutGrabObjectPanel)
        Me.ResumeLayout()
    End Sub

    Private Sub EventControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        initEventCtrl()
    End Sub

    ''' <summary>
    ''' Sets defaults only. time_punc is still 0 at this point, so the timeline range, update rate
    ''' and scene limit are not set until setTimePunc runs.
    ''' </summary>
    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ft = New Font("MS UI Gothic", 8)
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        Me.SimulationControlPanel.updateTimeCode(getConsideringDayAcrossDisplayTimeNum(0), time_punc)

        simulateSceneId = -1
        isGrabProgram = False
        grabCheck = False
        Me.fTimerScrollRun = False

        'タイマーでスクロールバー連続移動
        Me.scrollTimer.Interval = 300
        Me.scrollTimer.Enabled = True

        dayAcrossMode = Def.DayAcrossMode.ZERO

        '無限ループリピートチェックは通常選択不可
        Me.SimulationControlPanel.setLoopEnabled(False)

    End Sub

    Public Sub setMain(ByVal _main As MainForm)
        main = _main
    End Sub

    ''' <summary>
    ''' Derives the timeline range, update rate and scene limit from the number of units per second.
    ''' The end is the last frame before midnight: "23:59:59:9" for 10 units per second, or
    ''' "23:59:59:29" for 30.
    ''' </summary>
    Public Sub setTimePunc(ByVal punc As Integer)
        time_punc = punc

        timeline_start = 0
        timeline_end = Common.timeCodeStringToInteger("23:59:59:" & CStr(time_punc - 1), time_punc)
        timeline_len = timeline_end - timeline_start
        Me.SimulationControlPanel.updateTimeCode(getConsideringDayAcrossDisplayTimeNum(0), time_punc)

        ' CInt(10 / 10) = 1, so colors update on every tick at 10 units per second. CInt(30 / 10)
        ' = 3, so they update on every third tick at 30.
        simulateUpdateRate = CInt(time_punc / 10)
        num_punc = 1

        ' At 30 units per second the calendar and day-across buttons are disabled, and the scene
        ' limit is 100 instead of 200.
        If time_punc = 30 Then
            CalendarButton.Enabled = False
            Me.DayAcrossSettingButton.Enabled = False
            sceneMaxNum = 100
        Else
            sceneMaxNum = 200
        End If
    End Sub

    ''' <summary>
    ''' Resets the editor to one empty scene. It runs on Load, so setTimePunc and setMain must have
    ''' run before the control loads. Without setTimePunc, sceneMaxNum is 0 and addNewEventTimeLine
    ''' refuses even the first scene. When time_punc is 10, the first scene's name is sent to main's
    ''' setup window, so main must be set. Checking pattern button 7 selects the default zoom
    ''' through TimePatternButton_CheckedChanged when the check state changes.
    ''' </summary>
    Public Sub initEventCtrl()
        viewMainProgramTimeLine.setMain(main)
        viewMainProgramTimeLine.setCtrlMode(1)
        viewMainProgramTimeLine.eventCtrl = Me

        programPanelOutGrabObjectIndex = -1
        programPanelOutGrabObjectListIndex = -1

        TimePatternButton_7.Checked = True

        eventTimeLineList.Clear()
        clearCanvasControl()

        addNewEventTimeLine()

        dayAcrossMode = Def.DayAcrossMode.ZERO

        refreshView(True)
    End Sub

    Private Sub graphHTrackBar_Scroll(ByVal sender As Object, ByVal e As System.EventArgs)
        updateGraphHtrackBar()
    End Sub

    ''' <summary>
    ''' Snaps the new value down to a multiple of num_punc; for example, 7 with num_punc 2 gives 6.
    ''' Writing to e.NewValue makes the bar settle at the snapped value. The value is then pushed to
    ''' the program view and to every row before the redraw.
    ''' </summary>
    Private Sub graphHScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles graphScrollBar.Scroll
        If e.NewValue Mod num_punc > 0 Then
            e.NewValue -= (CInt(e.NewValue) Mod num_punc)
        End If
        Me.viewMainProgramTimeLine.setGraphScrollBarValue(e.NewValue, Me.graphScrollBar.Maximum)
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setGraphScrollBarValue(e.NewValue, Me.graphScrollBar.Maximum)
        Next

        refreshView()
    End Sub

    Private Sub updateGraphHtrackBar()
    End Sub

    'System functional method
    Public Sub refreshView(Optional ByVal fContentUpdate = False)
        ' main can still be Nothing before setMain runs; in that case only the timelines are
        ' redrawn.
        If Not main Is Nothing Then
            main.refreshView()
        End If
        refreshAllTimeline(fContentUpdate)
    End Sub

    ''' <summary>
    ''' Brings every row in line with the program view's circle time, width factor and scroll value,
    ''' then redraws. With fContentUpdate True, the canvas is emptied and each row is added back
    ''' only if its updateContentsDrawFlag returns True. Rows that return False stay off the canvas
    ''' until a later content update.
    ''' </summary>
    Public Sub refreshAllTimeline(ByVal fContentUpdate As Boolean)

        Me.viewMainProgramTimeLine.setCircleTime(Me.viewMainProgramTimeLine.getCircleTime())
        Me.viewMainProgramTimeLine.setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
        Me.viewMainProgramTimeLine.setContentsDrawFlag(True)
        Me.viewMainProgramTimeLine.refreshView()

        If fContentUpdate Then
            ' Clearing detaches every row from the canvas; the loop below adds back the rows that
            ' pass the content flag.
            Me.eventTimeLineCanvas.Controls.Clear()
            Me.eventTimeLineCanvas.SuspendLayout()
        End If
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setCircleTime(Me.viewMainProgramTimeLine.getCircleTime())
            Me.eventTimeLineList.Item(i).setMs_width(Me.viewMainProgramTimeLine.getMs_width())
            Me.eventTimeLineList.Item(i).setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
            ' And is used, not AndAlso, so updateContentsDrawFlag runs for every row even when
            ' fContentUpdate is False.
            If Me.eventTimeLineList.Item(i).updateContentsDrawFlag() And fContentUpdate Then
                ' The resize handler calls refreshView(True), and this line refits each re-added
                ' row to the current canvas width.
                Me.eventTimeLineList.Item(i).Size = New Size(Me.eventTimeLineCanvas.Width, Me.eventTimeLineList.Item(i).Height)
                Me.eventTimeLineList.Item(i).updateAreaRectangle()
                Me.eventTimeLineCanvas.Controls.Add(Me.eventTimeLineList.Item(i))
            End If
            Me.eventTimeLineList.Item(i).refreshView()

        Next

        If fContentUpdate Then
            Me.eventTimeLineCanvas.ResumeLayout()
        End If

        Me.eventTimeLineCanvas.Refresh()

    End Sub

    ''' <summary>
    ''' Inserts an empty scene at addIndex and moves the later scenes down by one. It returns False
    ''' before touching the list once sceneMaxNum rows exist. The row is not put on the canvas here;
    ''' the caller's refreshView(True) adds it. Unlike addNewEventTimeLine, it inserts a scene name
    ''' into main's setup window whatever time_punc is.
    ''' </summary>
    Public Function insertNewEventTimeLine(ByVal addIndex As Integer) As Boolean
        Dim etl As New EventTimeLine(Me, "NO TITLE", addIndex)
        If eventTimeLineList.Count >= sceneMaxNum Then
            Return False
        End If

        Me.eventTimeLineCanvas.SuspendLayout()

        With etl
            .Size = New Size(Me.eventTimeLineCanvas.Width, etl.Height)
            ' This position is temporary; the loop below rewrites every row's location from its
            ' new index.
            .Location = New Point(0, etl.Height * addIndex)
            .Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            .setCtrlMode(0)
            .setMs_width(Me.ms_width)
            .setNum_punc(Me.num_punc)
            .setCircleTime(Me.viewMainProgramTimeLine.getCircleTime())
            .setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
            .eventTimeLineGraphObject.setDrawGraphShape(Me.drawGraphShape)
            .eventTimeLineGraphObject.eventTimeLine = etl
        End With

        eventTimeLineList.Insert(addIndex, etl)
        main.SetupWindow.insertSceneName(addIndex, etl.Name)

        'シーンの数分パネルの縦幅が増える
        Me.eventTimeLineCanvas.Size = New Size(Me.eventTimeLineCanvas.Width, etl.Height * Me.eventTimeLineList.Count)
        'Add/Remove イベント追加/削除ボタンの有効無効制御
        updateEventCtrlButton()
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setId(i)    '作成時インデックス番号追加
            ' Rows are stacked by index, with row i at Height * i. For example, the fourth row of
            ' height 40 sits at y = 120.
            Me.eventTimeLineList.Item(i).Location = New Point(0, etl.Height * i)
        Next

        Me.eventTimeLineCanvas.ResumeLayout()

        Me.eventTimeLineCanvas.Refresh()

        Return True
    End Function

    ''' <summary>
    ''' Appends an empty scene at the end and returns False when sceneMaxNum rows already exist. The
    ''' new row is put on the canvas by the refreshView(True) call below. Its scene name goes to
    ''' main's setup window only when time_punc is 10, the same condition the remove and swap
    ''' handlers use for port data.
    ''' </summary>
    Public Function addNewEventTimeLine() As Boolean
        Dim addIndex As Integer = eventTimeLineList.Count
        Dim etl As New EventTimeLine(Me, "NO TITLE", addIndex)

        If eventTimeLineList.Count >= sceneMaxNum Then
            Return False
        End If

        Me.eventTimeLineCanvas.SuspendLayout()

        With etl
            .Size = New Size(Me.eventTimeLineCanvas.Width, etl.Height)
            .Location = New Point(0, etl.Height * addIndex)
            .Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            .setCtrlMode(0)
            .setMs_width(Me.ms_width)
            .setNum_punc(Me.num_punc)
            .setCircleTime(Me.viewMainProgramTimeLine.getCircleTime())
            .setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
            .eventTimeLineGraphObject.setDrawGraphShape(Me.drawGraphShape)
            .eventTimeLineGraphObject.eventTimeLine = etl
        End With

        Me.eventTimeLineCanvas.ResumeLayout()

        ' The row joins the list only after its layout is set. Its place on the canvas waits for
        ' refreshView(True).
        eventTimeLineList.Add(etl)

        'シーンの数分パネルの縦幅が増える
        Me.eventTimeLineCanvas.Size = New Size(Me.eventTimeLineCanvas.Width, etl.Height * Me.eventTimeLineList.Count)
        refreshView(True)
        'Add/Remove イベント追加/削除ボタンの有効無効制御
        updateEventCtrlButton()

        'シーン名の更新
        If time_punc = 10 Then
            main.SetupWindow.addSceneName(etl.myTitle)
        End If

        updateEventNoLabel()

        Return True
    End Function

    ''' <summary>
    ''' Removes one row from the canvas and the list, disposes it, shrinks the canvas and renumbers
    ''' the labels. It does not reset the ids and locations of the remaining rows;
    ''' RemoveEventButton_Click does that once, after all removals.
    ''' </summary>
    Private Sub removeEventTimeLine(ByVal index As Integer)
        Dim evl As EventTimeLine
        Dim evlHeight As Integer

        evl = eventTimeLineList(index)
        evlHeight = evl.Height
        Me.eventTimeLineCanvas.SuspendLayout()

        Me.eventTimeLineCanvas.Controls.Remove(evl)
        Me.eventTimeLineCanvas.ResumeLayout()

        eventTimeLineList.Remove(evl)
        evl.Dispose()
        '全体のパネルの大きさを更新
        Me.eventTimeLineCanvas.Size = New Size(Me.eventTimeLineCanvas.Width, evlHeight * Me.eventTimeLineList.Count)
        'シーン名の更新
        updateEventNoLabel()
        'Add/Remove イベント追加/削除ボタンの有効無効制御
        updateEventCtrlButton()

        refreshView(True)

    End Sub

    Private Sub updateEventCtrlButton()
        Dim fEnabled As Boolean

        ' The Remove button is enabled only while more than one scene exists, so the button can
        ' never empty the list.
        fEnabled = Me.eventTimeLineList.Count > 1
        Me.RemoveEventButton.Enabled = fEnabled

    End Sub

    ''' <summary>
    ''' Detaches all rows from the canvas without disposing them; they stay in eventTimeLineList.
    ''' </summary>
    Public Sub clearCanvasControl()
        Me.eventTimeLineCanvas.SuspendLayout()
        Me.eventTimeLineCanvas.Controls.Clear()
        Me.eventTimeLineCanvas.ResumeLayout()
    End Sub

    Public Sub setProgramPanelOutGrabObjectParam(ByVal listIndex As Integer, ByVal objectIndex As Integer)

    End Sub

    'Programパネルからのドラッグ時にカーソルがEventCanvasエリア外だった場合オブジェクトがリサイズ不具合になる為pictureBoxで対応
    Public Sub clearProgramPanelOutGrabObjectPanel()
        programPanelOutGrabObjectPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Shows the overlay at loc. The location is in this control's client coordinates, because the
    ''' panel is one of its Controls.
    ''' </summary>
    Public Sub updateClearProgramPanelOutGrabObjectPanelPosition(ByVal loc As Point)
        programPanelOutGrabObjectPanel.Visible = True
        programPanelOutGrabObjectPanel.Location = loc
    End Sub

    ''' <summary>
    ''' Ends a drag from outside the row area. It clears both indices, which also stops the overlay
    ''' from painting, and then hides the overlay.
    ''' </summary>
    Public Sub resetProgramPanelOutGrabObjectParam()
        programPanelOutGrabObjectListIndex = -1
        programPanelOutGrabObjectIndex = -1
        programPanelOutGrabObjectPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Paints only while a drag is in progress. The fill is blue with alpha 127, about half
    ''' transparent over the area below.
    ''' </summary>
    Private Sub programPanelOutGrabObjectPanel_paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If programPanelOutGrabObjectListIndex = -1 Or programPanelOutGrabObjectIndex = -1 Then Exit Sub

        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, Color.Blue)), e.Graphics.VisibleClipBounds)
    End Sub

    ''' <summary>
    ''' After a successful add, every row's area controls are updated for the current area count
    ''' from the setup window, the new row included.
    ''' </summary>
    Private Sub AddEventButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddEventButton.Click
        'Scene追加
        If Not addNewEventTimeLine() Then
            Common.showOkDialog("", "設定可能な最大数[" & CStr(Me.sceneMaxNum) & "]を超えています。")
        Else
            updateEventTimeLineAreaSelectControlEnabled(Me.main.SetupWindow.getAreaSettingParameter)
        End If
    End Sub

    ''' <summary>
    ''' Walks from the last row to the first, so a removal never shifts a row that has not been
    ''' visited yet. The loop stops once a single row remains, even if more rows are checked, so one
    ''' scene always stays. When time_punc is 10, each removal also clears the input info of ports
    ''' that used that scene; resetInputInfo returns a port bitmask, which is ORed into fChgPort.
    ''' </summary>
    Private Sub RemoveEventButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveEventButton.Click
        'チェックが入っているシーンを削除(複数存在する場合も一度に全て削除)
        Dim fchk As Boolean = False
        Dim i As Integer
        Dim fChgPort As Integer = 0
        Dim msgStr As String = ""

        For i = eventTimeLineList.Count - 1 To 0 Step -1
            If eventTimeLineList(i).isCheck Then
                If eventTimeLineList.Count <= 1 Then
                    Exit For
                Else
                    removeEventTimeLine(i)
                    If Me.time_punc = 10 Then
                        ' resetInputInfo and removeSceneName receive the old index i. Because
                        ' removal runs from the end, i is still the index the setup window has for
                        ' that scene.
                        fChgPort = fChgPort Or Me.main.SetupWindow.resetInputInfo(0, i)
                        Me.main.SetupWindow.removeSceneName(i)
                    End If

                    fchk = True

                End If
            End If
        Next

        ' Ids and locations are reset once, after all removals, so each remaining row's id again
        ' equals its list position.
        If fchk Then
            Me.eventTimeLineCanvas.SuspendLayout()
            For i = 0 To Me.eventTimeLineList.Count - 1
                With Me.eventTimeLineList.Item(i)
                    .setId(i)    '作成時インデックス番号追加
                    .Location = New Point(0, .Height * i)
                End With
            Next
            Me.eventTimeLineCanvas.ResumeLayout()

            If Me.time_punc = 10 And fChgPort > 0 Then
                ' Bits 0 to 8 stand for ports 1 to 9. For example, fChgPort 5 (bits 0 and 2)
                ' builds "1,3,", and the Substring drops the trailing comma.
                For i = 0 To 8
                    If (fChgPort And (1 << i)) <> 0 Then
                        msgStr = msgStr & CStr(i + 1) & ","
                    End If
                Next
                msgStr = msgStr.Substring(0, msgStr.Length - 1)
                Common.showOkDialog("", msgStr & "番目のポートに削除されたシーンが使用されている為ポート情報をクリアします。")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Hit-tests the screen cursor against each row's graph area in list order. It returns the
    ''' first row that contains the cursor, or -1.
    ''' </summary>
    Public Function getOnMouseEventTimeLineIndex() As Integer
        Dim obj As EventTimeLineGraphObject
        Dim pp As Point
        Dim r As Rectangle
        Dim i As Integer

        For i = 0 To eventTimeLineList.Count - 1
            obj = eventTimeLineList(i).eventTimeLineGraphObject
            pp = obj.PointToClient(System.Windows.Forms.Cursor.Position)

            r = New Rectangle(0, 0, obj.Width, obj.Height)
            If r.Contains(pp) Then
                Return i
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Same hit test as getOnMouseEventTimeLineIndex, but the result is stored. -1 is written
    ''' first, so a cursor outside every row leaves -1.
    ''' </summary>
    Public Sub updateIndexOfTimeLineList()
        Dim obj As EventTimeLineGraphObject
        Dim pp As Point
        Dim r As Rectangle
        Dim i As Integer

        indexOfTimeLineList = -1

        For i = 0 To eventTimeLineList.Count - 1
            obj = eventTimeLineList(i).eventTimeLineGraphObject
            pp = obj.PointToClient(System.Windows.Forms.Cursor.Position)

            r = New Rectangle(0, 0, obj.Width, obj.Height)
            If r.Contains(pp) Then
                Me.indexOfTimeLineList = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requires indexOfTimeLineList to point at a valid row; updateMouseParam checks for -1 before
    ''' calling. The offset is updated only while a program is grabbed and the cursor is still
    ''' inside that row.
    ''' </summary>
    Public Sub updateIndexOfTimeLine()
        Dim obj As EventTimeLineGraphObject
        Dim pp As Point
        Dim r As Rectangle

        obj = Me.eventTimeLineList(Me.indexOfTimeLineList).eventTimeLineGraphObject
        pp = obj.PointToClient(System.Windows.Forms.Cursor.Position)
        r = New Rectangle(0, 0, obj.Width, obj.Height)
        If Me.isGrabProgram AndAlso r.Contains(pp) Then
            Dim xw As Double = Me.ms_width
            Dim xw_half As Double = xw / 2
            'マウスカーソル位置の0.05秒のインデックスを算出
            If pp.X < xw_half Then
                Me.indexOfTimeLine = 0
            Else
                Me.indexOfTimeLine = CInt(pp.X / xw)
            End If
            Me.eventTimeLineList(Me.indexOfTimeLineList).refreshView()
        Else
        End If
    End Sub

    ''' <summary>
    ''' Called while a program is dragged. It first finds the row under the cursor, then the offset
    ''' inside it. When nothing is grabbed, both steps are skipped and the previous values stay.
    ''' </summary>
    Public Sub updateMouseParam()
        If Not Me.isGrabProgram Then
            Exit Sub
        End If

        updateIndexOfTimeLineList()
        If Me.indexOfTimeLineList = -1 Then
            Exit Sub
        End If

        updateIndexOfTimeLine()

    End Sub

    ''' <summary>
    ''' Drop handler for a program dragged from the program panel. The object starts at the scroll
    ''' value times a quarter circle plus the step under the cursor: Value 3, circle 40 and step 7
    ''' give 37. It ends one duration later. isGrabProgram is always cleared. If the cursor has
    ''' left the row, nothing is placed.
    ''' </summary>
    Public Sub addEventTimeLineObject()
        If Me.isGrabProgram = False Or Me.indexOfTimeLineList = -1 Then
            Me.isGrabProgram = False
            Exit Sub
        End If

        Dim index As Integer
        Dim startTime, makeDuration As Integer
        Dim makeTitle As String
        Dim eveObj As Object

        Dim evl As EventTimeLine = Me.eventTimeLineList(Me.indexOfTimeLineList)

        Dim pp As Point = evl.eventTimeLineGraphObject.PointToClient(System.Windows.Forms.Cursor.Position)
        Dim r As Rectangle = New Rectangle(0, 0, evl.eventTimeLineGraphObject.Width, evl.eventTimeLineGraphObject.Height)

        index = CInt(Me.graphScrollBar.Value * (Me.viewMainProgramTimeLine.getCircleTime() / 4) + Me.indexOfTimeLine)
        If r.Contains(pp) Then
            makeDuration = Me.main.getProgramTimeLineDuration(Me.grabProgramIndex)
            makeTitle = Me.main.programTimeLineNameList(Me.grabProgramIndex)
            ' -1 from getProgramTimeLineDuration means the program holds no data, so an error
            ' dialog is shown and nothing is placed.
            If makeDuration = -1 Then
                Common.showOkDialog("エラー", "配置しようとしたプログラムにはデータが存在しません。")
            Else
                eveObj = New EventObject(index, index + makeDuration, makeTitle, Me.grabProgramIndex)
                'Add object
                If Not evl.addEventObject(eveObj, True) Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                End If
            End If
        End If

        Me.isGrabProgram = False

    End Sub

    ''' <summary>
    ''' Wheel scrolling moves the canvas vertically, so the rows are re-added and redrawn with a
    ''' content update.
    ''' </summary>
    Private Sub eventTimeLineCanvasBase_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles eventTimeLineCanvasBase.MouseWheel
        refreshView(True)
        'Frameの為値が反映されず一瞬白い所が掴めてしまう為
        Me.eventTimeLineCanvasBase.Select()
    End Sub

    ''' <summary>
    ''' Vertical scrolls are written to AutoScrollPosition explicitly before the full redraw;
    ''' horizontal scrolls only trigger the redraw.
    ''' </summary>
    Private Sub eventTimeLineCanvasBase_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles eventTimeLineCanvasBase.Scroll

        If e.ScrollOrientation = ScrollOrientation.VerticalScroll Then
            Me.eventTimeLineCanvasBase.AutoScrollPosition = New Point(0, e.NewValue)
        End If

        refreshView(True)

    End Sub

    ''' <summary>
    ''' Refreshes every row's content flag without redrawing. refreshAllTimeline reads the same flag
    ''' to decide which rows go on the canvas.
    ''' </summary>
    Public Sub updateContensDrawFlag()
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).updateContentsDrawFlag()
        Next
    End Sub

    ''' <summary>
    ''' Moves the view by SmallChange every 300 ms while fTimerScrollRun is set, then redraws every
    ''' row. Leftward moves are clamped at 0; rightward moves happen only while the value is below
    ''' Maximum.
    ''' </summary>
    Private Sub ScrollTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrollTimer.Tick
        If Me.fTimerScrollRun Then
            Dim index As Integer
            If Me.timerScrollDir = 1 Then
                ' When the value is at or below SmallChange, subtracting would reach or pass 0, so
                ' the value is set to 0 directly.
                If Me.graphScrollBar.Value > 0 And Me.graphScrollBar.Value > Me.graphScrollBar.SmallChange Then
                    Me.graphScrollBar.Value -= Me.graphScrollBar.SmallChange
                Else
                    Me.graphScrollBar.Value = 0
                End If
            Else
                If Me.graphScrollBar.Value < Me.graphScrollBar.Maximum Then
                    Me.graphScrollBar.Value += Me.graphScrollBar.SmallChange
                End If
            End If
            ' Update repaints the bar at once, so the new position shows before the rows redraw.
            Me.graphScrollBar.Update()

            For index = 0 To Me.eventTimeLineList.Count - 1
                Me.eventTimeLineList.Item(index).refreshView()
            Next
            refreshView()
        End If
    End Sub


    Public Sub keyDownEvent(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim f As Boolean = False

        If Me.activeTimeline = -1 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Brings every placed object in line with its program. Objects whose program has no duration
    ''' (-1 or below), or that start before 0, are removed; the rest get a duration scaled to this
    ''' editor's rate. For example, a program length of 50 at time_punc 30 gives 50 * 3 = 150 units,
    ''' and EndTime becomes StartTime + 150.
    ''' </summary>
    Public Sub checkRemoveAndUpdateDurationEvent()
        Dim i, j, l As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            'list内を後ろからdurationチェックを行う(existした場合削除してしまう為)
            For j = Me.eventTimeLineList.Item(i).eventObjectList.Count - 1 To 0 Step -1
                ' The object's Index holds its program number, and main supplies that program's
                ' current duration.
                l = Me.main.getProgramTimeLineDuration(CInt(Me.eventTimeLineList.Item(i).eventObjectList.Item(j).Index))
                If l <= -1 Then
                    Me.eventTimeLineList.Item(i).removeEventObject(j, False, False)
                ElseIf Me.eventTimeLineList.Item(i).eventObjectList.Item(j).StartTime < 0 Then 'time copy miss padding
                    Me.eventTimeLineList.Item(i).removeEventObject(j, False, False)
                Else
                    'end time改定処理
                    With Me.eventTimeLineList.Item(i).eventObjectList.Item(j)
                        .Duration = CInt(l * (Me.time_punc / 10))
                        .EndTime = .StartTime + .Duration
                    End With
                End If
            Next
            'Duration update = sort for carry
            Me.eventTimeLineList.Item(i).fSort = True   'Force sorting
            Me.eventTimeLineList.Item(i).sortEventObjectList()
        Next
        refreshView()
    End Sub

    ''' <summary>
    ''' Passes a color refresh to every row; nothing is redrawn here.
    ''' </summary>
    Public Sub updateEventObjectColor()
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).updateEventObjectColor()
        Next
    End Sub

    ''' <summary>
    ''' Unchecks every row's select box and changes nothing else.
    ''' </summary>
    Private Sub clearSelectButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles clearSelectButton.Click
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).selectCheckBox.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Copies the single checked scene into a new row placed right after it, with _copy added to
    ''' the title. Two or more checked rows are refused. With none checked, nothing is copied but
    ''' the views still refresh. refreshView(True) at the end is what puts the inserted row on the
    ''' canvas.
    ''' </summary>
    Private Sub CopyEventButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyEventButton.Click
        'チェックが入っているシーンに同一内容をシーン名後尾に_copyシーンを追加
        Dim selectedCount As Integer = 0
        Dim i As Integer
        For i = 0 To eventTimeLineList.Count - 1
            Dim evl As EventTimeLine = eventTimeLineList(i)
            If evl.isCheck Then
                selectedCount += 1
            End If
        Next
        If selectedCount > 1 Then
            Common.showOkDialog("", "複数のシーンにチェックが入っています。コピーは1つのみ可能です。")
            Exit Sub
        End If
        For i = 0 To eventTimeLineList.Count - 1
            Dim evl As EventTimeLine = eventTimeLineList(i)
            If evl.isCheck Then
                ' At the scene limit the copy is refused and the list stays unchanged.
                If Not insertNewEventTimeLine(i + 1) Then
                    Common.showOkDialog("", "登録可能な最大数[" & CStr(Me.sceneMaxNum) & "]を超えてしまうためコピーできませんでした。")
                    Exit Sub
                Else

                    ' insertNewEventTimeLine put the new row at i + 1, so the original scene is
                    ' still at i.
                    Dim copyIndex As Integer = i + 1
                    Dim copyEventTimeLine As EventTimeLine = eventTimeLineList(copyIndex)
                    copyEventTimeLine.setTitle(evl.myTitle & "_copy")
                    copyEventTimeLine.copy(eventTimeLineList(i))
                    copyEventTimeLine.refreshView()
                    Exit For
                End If
            End If
        Next
        updateEventTimeLineAreaSelectControlEnabled(Me.main.SetupWindow.getAreaSettingParameter)
        updateEventNoLabel()
        refreshView(True)

    End Sub

    ''' <summary>
    ''' Swaps two scenes in the list, then resets every row's id and location from its index. The
    ''' view then scrolls by one row height: up when numA is greater than numB, down otherwise.
    ''' </summary>
    Public Sub swapEventTimeLine(ByVal numA As Integer, ByVal numB As Integer)
        Dim evtA As EventTimeLine = eventTimeLineList(numA)
        Dim evtB As EventTimeLine = eventTimeLineList(numB)
        eventTimeLineList(numA) = evtB
        eventTimeLineList(numB) = evtA
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Dim eveTime As EventTimeLine = Me.eventTimeLineList(i)
            eveTime.setId(i)    '作成時インデックス番号追加
            eveTime.Location = New Point(0, eveTime.Height * i)
        Next
        Dim offset As Integer
        If numA > numB Then
            offset = evtA.Height
        Else
            offset = -evtA.Height
        End If
        ' AutoScrollPosition reads back as negative numbers but is set with positive ones, hence
        ' the negations. For example, a position read as -200, with numA > numB and row height 30,
        ' gives -(-200 + 30) = 170.
        Me.eventTimeLineCanvasBase.AutoScrollPosition = New Point(0 - Me.eventTimeLineCanvasBase.AutoScrollPosition.X, 0 - (Me.eventTimeLineCanvasBase.AutoScrollPosition.Y + offset))

        ' Port input info follows the swap only when time_punc is 10, the same condition the setup
        ' window's scene names use.
        If Me.time_punc = 10 Then
            Me.main.SetupWindow.replaceInputInfo(0, numA, numB)
        End If

        refreshAllTimeline(True)
    End Sub

    ''' <summary>
    ''' Returns main's shape setting, not this control's drawGraphShape field.
    ''' </summary>
    Public Function getDrawGraphShape() As Integer
        Return Me.main.drawGraphShape
    End Function

    Public Sub setActiveTimelineLabelText(ByVal str As String)
        If Not Me.main Is Nothing Then
            Me.main.activeTimelineLabel.Text = str
        End If
    End Sub

    ''' <summary>
    ''' Changes the zoom. The number after the underscore in the button name picks the pattern; for
    ''' example, TimePatternButton_7 gives 7, which Common.getCircleTime turns into a circle time
    ''' for this rate. Nothing happens if the circle time does not change. The scroll bar is rebuilt
    ''' in quarter-circle steps and set so that the same start time stays at the left edge, clamped
    ''' to the new Maximum.
    ''' </summary>
    Private Sub TimePatternButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimePatternButton_0.CheckedChanged, TimePatternButton_1.CheckedChanged, TimePatternButton_11.CheckedChanged, TimePatternButton_10.CheckedChanged, TimePatternButton_9.CheckedChanged, TimePatternButton_8.CheckedChanged, _
        TimePatternButton_7.CheckedChanged, TimePatternButton_6.CheckedChanged, TimePatternButton_5.CheckedChanged, _
        TimePatternButton_4.CheckedChanged, TimePatternButton_3.CheckedChanged, TimePatternButton_2.CheckedChanged

        Dim buttonName As String = CType(sender, RadioButton).Name
        Dim s As Integer = CInt(buttonName.Split(CChar("_"))(1))
        ' Read before the circle changes, so that the new scroll value can keep the old start
        ' time.
        Dim circleStartTime As Integer = Me.viewMainProgramTimeLine.getCircleStartTime()
        Dim nextCircleTime As Integer = Common.getCircleTime(s, Me.time_punc)
        Dim maximum As Integer
        Dim nextGraphScrollbarValue As Integer

        If Me.viewMainProgramTimeLine.getCircleTime() <> nextCircleTime Then
            activeTimePatternButtonName = CType(sender, RadioButton).Name

            ' For example, a circle of 2400 gives a width factor of 2400 / 360 = 6.67.
            ms_width = nextCircleTime / 360

            Me.viewMainProgramTimeLine.setCircleTime(nextCircleTime)
            Me.viewMainProgramTimeLine.setMs_width(ms_width)
            Me.viewMainProgramTimeLine.setSimulateMagnification(CInt(Me.simulateMagnification))

            ' Maximum counts the quarter-circle steps before the last full circle. With
            ' timeline_end 863999 and circle 2400, it is CInt(861599 / 600) = 1436.
            maximum = CInt((Me.timeline_end - nextCircleTime) / (nextCircleTime / 4))
            Me.graphScrollBar.Maximum = maximum
            ' Keeps the start time at the left edge. For example, a start of 4800 with a new
            ' circle of 1200 gives 4800 / 300 = 16.
            nextGraphScrollbarValue = CInt(circleStartTime / (nextCircleTime / 4))
            Me.graphScrollBar.Value = System.Math.Min(Me.graphScrollBar.Maximum, nextGraphScrollbarValue)
            ' Arrow clicks and page clicks each move one step, which is a quarter circle.
            Me.graphScrollBar.SmallChange = 1
            Me.graphScrollBar.LargeChange = 1
            Me.graphScrollBar.Refresh()

            Me.viewMainProgramTimeLine.setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)


            Dim i As Integer
            For i = 0 To Me.eventTimeLineList.Count - 1
                Dim eventTime As EventTimeLine = Me.eventTimeLineList.Item(i)
                ' Each row gets the same circle time, width factor and scroll value as the program
                ' view.
                eventTime.setCircleTime(Common.getCircleTime(s, Me.time_punc))
                eventTime.setMs_width(Me.ms_width)
                eventTime.setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
            Next
            refreshView()
        End If

    End Sub

    ''' <summary>
    ''' Pushes the graph shape to the program view and to every row. Rows created later read it from
    ''' the drawGraphShape field.
    ''' </summary>
    Public Sub setDrawGraphShape(ByVal value As Integer)
        Me.drawGraphShape = value
        Me.viewMainProgramTimeLine.setDrawGraphShape(value)
        Me.viewMainProgramTimeLine.updatePanelSize()

        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).eventTimeLineGraphObject.setDrawGraphShape(value)
        Next
    End Sub

    Public Sub setEventObjectProperty(ByVal obj As EventObject, ByVal index As Integer)

    End Sub

    ''' <summary>
    ''' Returns the index of the last primary object that starts at or before time, assuming the
    ''' list is sorted by StartTime. For example, starts 0, 100 and 250 with time 120 give 1. If no
    ''' object qualifies, or the list is empty, it returns 0, so playback starts at the first
    ''' object.
    ''' </summary>
    Public Function getNearStartTimeEventObject(ByVal sceneId, ByVal time) As Integer
        Dim i As Integer
        Dim out As Integer = 0

        For i = 0 To eventTimeLineList(sceneId).primaryObjectList.Count - 1
            If eventTimeLineList(sceneId).primaryObjectList(i).StartTime <= time Then
                out = i
            Else
                Exit For
            End If
        Next

        Return out

    End Function

    Private Sub graphScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles graphScrollBar.Scroll

        If e.NewValue Mod num_punc > 0 Then
            e.NewValue -= (CInt(e.NewValue) Mod num_punc)
        End If
        Me.viewMainProgramTimeLine.setGraphScrollBarValue(e.NewValue, Me.graphScrollBar.Maximum)
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setGraphScrollBarValue(e.NewValue, Me.graphScrollBar.Maximum)
        Next
        refreshView()
    End Sub

    ''' <summary>
    ''' Pushes a given scroll value to every view without touching the bar itself. The move buttons
    ''' call it after setting the bar.
    ''' </summary>
    Public Sub updateTimelineTimeView(ByVal setNum As Integer, ByVal max As Integer)
        Me.viewMainProgramTimeLine.setGraphScrollBarValue(setNum, max)
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setGraphScrollBarValue(setNum, max)
        Next

    End Sub

    ''' <summary>
    ''' Same push as updateTimelineTimeView, using the bar's current value and maximum.
    ''' </summary>
    Public Sub updateGraphScrollBarValue()
        Me.viewMainProgramTimeLine.setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
        Next
    End Sub

    ''' <summary>
    ''' Switching A on moves the position to the A point; switching it off moves the position back
    ''' to 0.
    ''' </summary>
    Private Sub SimulationControlPanel_aButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.aButtonClick
        If Me.SimulationControlPanel.getAbuttonStatus Then
            Me.simulateTotalCounter = Me.simulate_A_point
        Else
            Me.simulateTotalCounter = 0
        End If
        refreshView()
    End Sub

    ''' <summary>
    ''' Only redraws; the B point is read again on each tick.
    ''' </summary>
    Private Sub SimulationControlPanel_bButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.bButtonClick
        refreshView()
    End Sub

    ''' <summary>
    ''' Starts or stops playback at normal speed. Exactly one checked scene with at least one object
    ''' is required; otherwise a dialog shows and the button image is switched back. Play button
    ''' state 0 means idle, so a click starts playback; any other state stops it. On start,
    ''' selections are cleared, primary lists are rebuilt, and each group loads the program placed
    ''' at the current position before the timer or the handshake begins.
    ''' </summary>
    Private Sub SimulationControlPanel_playButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.playButtonClick
        Dim ret As Integer = -1
        Dim i As Integer
        Dim groupSelectedCount As Integer = 0
        Dim sceneId As Integer = -1
        For i = 0 To Me.eventTimeLineList.Count - 1
            If Me.eventTimeLineList.Item(i).selectCheckBox.Checked Then
                groupSelectedCount += 1
                sceneId = i
            End If
        Next
        If groupSelectedCount > 1 Then
            Common.showOkDialog("", "シミュレート再生可能なシーンは1つです。選択チェックを1つにして下さい。")
            Me.SimulationControlPanel.changePlayButtonImage()
            Exit Sub
        End If
        If sceneId = -1 Then
            Common.showOkDialog("", "再生するシーンにチェックを入れて再生ボタンを押して下さい。")
            Me.SimulationControlPanel.changePlayButtonImage()
            Exit Sub
        ElseIf Me.eventTimeLineList(sceneId).eventObjectList.Count = 0 Then
            Common.showOkDialog("", "選択されているシーンにパターンデータがセットされていません。")
            Me.SimulationControlPanel.changePlayButtonImage()
            Exit Sub
        End If

        If sceneId = -1 Then
            Common.showOkDialog("", "シミュレート再生するシーンをセットしてプレイボタンを押して下さい。")
            Me.SimulationControlPanel.changePlayButtonImage()
            Exit Sub
        Else
            Me.simulateSceneId = sceneId
        End If

        If Me.SimulationControlPanel.playButtonState = 0 Then
            Me.simulateMagnification = 1

            Dim j As Integer

            For j = 0 To eventTimeLineList.Count - 1
                eventTimeLineList(j).selectObjectId = -1
                eventTimeLineList(j).clearRangeSelectInfo()
            Next

            ' RESTART is sent unless the position is at its start point (the A point when A is on,
            ' otherwise 0). A position left elsewhere by an earlier stop therefore resumes.
            Me.fSimulateRestart = True
            If Me.SimulationControlPanel.getAbuttonStatus Then
                If Me.simulateTotalCounter = Me.simulate_A_point Then
                    Me.fSimulateRestart = False
                End If
            Else
                If Me.simulateTotalCounter = 0 Then
                    Me.fSimulateRestart = False
                End If
            End If

            ' Primary lists are rebuilt in every row, not only in the played one; playback follows
            ' the played scene's list.
            For j = 0 To eventTimeLineList.Count - 1
                eventTimeLineList(j).createPrimaryObjectList()
            Next

            chaseEffectNum = 0
            waveEffectNum = 0
            randomEffectNum = 0

            ' Finds the object at or before the current position, so that playback starts inside
            ' the right program.
            simulateEventObjIndex = getNearStartTimeEventObject(simulateSceneId, simulateTotalCounter)

            Dim pno As Integer = 0
            Dim i2 As Integer
            ' Each group i2 gets that program's own track for the group,
            ' programTimeLineListBase(pno)(i2). The effect counts are passed along, and each
            ' create call returns the running total after its group.
            For i2 = 0 To main.groupProgramTimeLineList.Count - 1
                pno = CInt(eventTimeLineList(simulateSceneId).primaryObjectList.Item(simulateEventObjIndex).Index)
                main.groupProgramTimeLineList.Item(i2).setSimulateMagnification(CInt(Me.simulateMagnification))
                'SetEventObject~をしなければ時間変更された後にGoTransferしてもシミュレート値切り換わり無し
                main.groupProgramTimeLineList.Item(i2).setProgramObject(Me.main.programTimeLineListBase(pno)(i2), -1)
                main.groupProgramTimeLineList.Item(i2).clearSimulateParameter()
                main.groupProgramTimeLineList.Item(i2).createSimulateFixtures()
                main.groupProgramTimeLineList.Item(i2).updateRainbowEffect(Me.simulateMagnification)
                main.groupProgramTimeLineList.Item(i2).updateSimulateLoopList(main.connectLediocVersion)
                'chase effect数取得
                chaseEffectNum = main.groupProgramTimeLineList.Item(i2).createChaseEffectData(chaseEffectNum, Me.simulateMagnification)
                'wave effect数取得
                waveEffectNum = main.groupProgramTimeLineList.Item(i2).createWaveEffectData(waveEffectNum, Me.simulateMagnification)
                'random effect数取得
                randomEffectNum = main.groupProgramTimeLineList.Item(i2).createRandomEffectData(randomEffectNum, Me.simulateMagnification)
                main.groupProgramTimeLineList.Item(i2).simulateLoopIndex = -1
                main.groupProgramTimeLineList.Item(i2).fSimulateCurrentObject = False
            Next


            ' USB needs myDeviceDetected and Ether needs fConnectEther; either way alwaysSimulate
            ' must also be set.
            Me.fSimulateCommunication = (If(main.connectType = Def.CONNECT_TYPE.USB, main.myDeviceDetected, main.fConnectEther)) And main.alwaysSimulate
            ' With a controller, the worker runs the upload handshake, and RunWorkerCompleted
            ' starts playback if it succeeds. Without one, each group sorts its items and playback
            ' starts at once.
            If Me.fSimulateCommunication Then
                Me.ConnectErrorMessage = ""
                Me.openCommunicationWindow()
                Me.backgroundWorker.RunWorkerAsync()
            Else
                For i = 0 To Me.main.groupList.Count - 1
                    Me.main.groupList.Item(i).sortItems()
                Next
                setSimulateStartStatus()
            End If
        Else
            'stop
            Me.stopSimulateTimer()
        End If

        refreshView()
    End Sub

    ''' <summary>
    ''' Same flow as the play handler, at double speed: magnification 2 makes each tick advance the
    ''' position by 2. On a refusal the fast-play button image is switched back instead.
    ''' </summary>
    Private Sub SimulationControlPanel_fastPlayButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.fastPlayButtonClick
        Dim ret As Integer = -1
        Dim i As Integer
        Dim evl As EventTimeLine
        Dim groupSelectedCount As Integer = 0
        Dim sceneId As Integer = -1
        For i = 0 To Me.eventTimeLineList.Count - 1
            evl = Me.eventTimeLineList.Item(i)
            If evl.selectCheckBox.Checked Then
                groupSelectedCount += 1
                sceneId = i
            End If
        Next

        If groupSelectedCount > 1 Then
            Common.showOkDialog("", "シミュレート再生可能なシーンは1つです。選択チェックを1つにして下さい。")
            Me.SimulationControlPanel.changeFastPlayButtonImage()
            Exit Sub
        End If

        If sceneId = -1 Then
            Common.showOkDialog("", "再生するシーンにチェックを入れて再生ボタンを押して下さい。")
            Me.SimulationControlPanel.changeFastPlayButtonImage()
            Exit Sub
        ElseIf Me.eventTimeLineList(sceneId).eventObjectList.Count = 0 Then
            Common.showOkDialog("", "選択されているシーンにパターンデータがセットされていません。")
            Me.SimulationControlPanel.changeFastPlayButtonImage()
            Exit Sub
        End If

        If sceneId = -1 Then
            Common.showOkDialog("", "シミュレート再生するシーンをセットしてプレイボタンを押して下さい。")
            Me.SimulationControlPanel.changeFastPlayButtonImage()
            Exit Sub
        Else
            Me.simulateSceneId = sceneId
        End If

        If Me.SimulationControlPanel.fastPlayButtonState = 0 Then
            Me.simulateMagnification = 2

            Dim j As Integer

            For j = 0 To eventTimeLineList.Count - 1
                eventTimeLineList(j).selectObjectId = -1
                eventTimeLineList(j).clearRangeSelectInfo()
            Next

            Me.fSimulateRestart = True
            If Me.SimulationControlPanel.getAbuttonStatus Then
                If Me.simulateTotalCounter = Me.simulate_A_point Then
                    Me.fSimulateRestart = False
                End If
            Else
                If Me.simulateTotalCounter = 0 Then
                    Me.fSimulateRestart = False
                End If
            End If


            For j = 0 To eventTimeLineList.Count - 1
                eventTimeLineList(j).createPrimaryObjectList()
            Next

            chaseEffectNum = 0
            waveEffectNum = 0
            randomEffectNum = 0

            simulateEventObjIndex = getNearStartTimeEventObject(simulateSceneId, simulateTotalCounter)

            Dim pno As Integer = 0
            Dim i2 As Integer
            For i2 = 0 To main.groupProgramTimeLineList.Count - 1
                pno = CInt(eventTimeLineList(simulateSceneId).primaryObjectList.Item(simulateEventObjIndex).Index)
                main.groupProgramTimeLineList.Item(i2).setSimulateMagnification(CInt(Me.simulateMagnification))
                'SetEventObject~をしなければ時間変更された後にGoTransferしてもシミュレート値切り換わり無し
                main.groupProgramTimeLineList.Item(i2).setProgramObject(Me.main.programTimeLineListBase(pno)(i2), -1)
                main.groupProgramTimeLineList.Item(i2).clearSimulateParameter()
                main.groupProgramTimeLineList.Item(i2).createSimulateFixtures()
                main.groupProgramTimeLineList.Item(i2).updateRainbowEffect(Me.simulateMagnification)
                main.groupProgramTimeLineList.Item(i2).updateSimulateLoopList(main.connectLediocVersion)
                'chase effect数取得
                chaseEffectNum = main.groupProgramTimeLineList.Item(i2).createChaseEffectData(chaseEffectNum, Me.simulateMagnification)
                'wave effect数取得
                waveEffectNum = main.groupProgramTimeLineList.Item(i2).createWaveEffectData(waveEffectNum, Me.simulateMagnification)
                'random effect数取得
                randomEffectNum = main.groupProgramTimeLineList.Item(i2).createRandomEffectData(randomEffectNum, Me.simulateMagnification)
                main.groupProgramTimeLineList.Item(i2).simulateLoopIndex = -1
                main.groupProgramTimeLineList.Item(i2).fSimulateCurrentObject = False
            Next


            Me.fSimulateCommunication = (If(main.connectType = Def.CONNECT_TYPE.USB, main.myDeviceDetected, main.fConnectEther)) And main.alwaysSimulate
            If Me.fSimulateCommunication Then
                Me.ConnectErrorMessage = ""
                Me.openCommunicationWindow()
                Me.backgroundWorker.RunWorkerAsync()
            Else
                For i = 0 To Me.main.groupList.Count - 1
                    Me.main.groupList.Item(i).sortItems()
                Next
                setSimulateStartStatus()
            End If
        Else
            'stop
            Me.stopSimulateTimer()
        End If

        refreshView()

    End Sub

    ''' <summary>
    ''' Runs on each timer tick. Off the UI thread it re-enters itself through Invoke. Each pass
    ''' advances the position, loads the next program when the position reaches its start, pages the
    ''' view, recomputes colors on every simulateUpdateRate-th pass, sends them when a controller is
    ''' in use, and stops at the B point or at the end.
    ''' </summary>
    Private Sub simulateTick()
        If Me.InvokeRequired Then
            ' While main is closing no Invoke is made, so no tick runs during shutdown.
            If Me.main.isFormClosing Then
                Exit Sub
            End If
            Me.Invoke(New simulateTickDelegate(AddressOf simulateTick))
        Else
            Dim updated As Boolean = False
            Dim i As Integer
            Dim data As New List(Of Byte)

            ' Magnification 1 adds 1 per tick and 2 adds 2. The clamp holds the position at
            ' simulateEndTime, so the stop check below fires.
            Me.simulateTotalCounter = CInt(Me.simulateTotalCounter + 1 * Me.simulateMagnification)
            If Me.simulateTotalCounter >= Me.simulateEndTime Then
                Me.simulateTotalCounter = Me.simulateEndTime
            End If

            ' Position on the 10-per-second scale: at time_punc 30, a counter of 90 gives 30; at
            ' time_punc 10 the value is unchanged. Colors and object bounds below use this scale.
            Dim timeCode As Object = Me.simulateTotalCounter / (Me.time_punc / 10)

            'PrimaryListの時間基点変更時/よりend timeを超えた場合NextObjectIndexに更新
            If simulateEventObjIndex < eventTimeLineList(simulateSceneId).primaryObjectList.Count - 1 AndAlso simulateTotalCounter >= eventTimeLineList(simulateSceneId).primaryObjectList.Item(simulateEventObjIndex + 1).StartTime Then
                simulateEventObjIndex += 1

                Dim pno As Integer = 0
                Dim i2 As Integer
                For i2 = 0 To main.groupProgramTimeLineList.Count - 1
                    pno = CInt(eventTimeLineList(simulateSceneId).primaryObjectList.Item(simulateEventObjIndex).Index)
                    main.groupProgramTimeLineList.Item(i2).setSimulateMagnification(CInt(Me.simulateMagnification))
                    'SetEventObject~をしなければ時間変更された後にGoTransferしてもシミュレート値切り換わり無し
                    main.groupProgramTimeLineList.Item(i2).setProgramObject(Me.main.programTimeLineListBase(pno)(i2), -1)
                    main.groupProgramTimeLineList.Item(i2).clearSimulateParameter()
                    main.groupProgramTimeLineList.Item(i2).createSimulateFixtures()
                    main.groupProgramTimeLineList.Item(i2).updateRainbowEffect(Me.simulateMagnification)
                    main.groupProgramTimeLineList.Item(i2).updateSimulateLoopList(main.connectLediocVersion)
                    main.groupProgramTimeLineList.Item(i2).simulateLoopIndex = -1
                    main.groupProgramTimeLineList.Item(i2).fSimulateCurrentObject = False
                Next
            End If

            'タイムライン/1page分進む
            If (Me.graphScrollBar.Value + 4) * (Me.viewMainProgramTimeLine.getCircleTime() / 4) < Me.simulateTotalCounter AndAlso Me.graphScrollBar.Value + 4 < Me.graphScrollBar.Maximum Then
                Me.graphScrollBar.Value = Me.graphScrollBar.Value + 4
                Me.viewMainProgramTimeLine.setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
                For i = 0 To Me.eventTimeLineList.Count - 1
                    Me.eventTimeLineList.Item(i).setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
                Next
            End If

            ' Colors are recomputed only when the update counter has run out.
            ' setSimulateStartStatus sets this flag, so the first tick after a start updates.
            If fSimulateUpdate Then
                fSimulateUpdate = False

                Dim i2 As Integer
                For i2 = 0 To main.groupProgramTimeLineList.Count - 1
                    main.groupProgramTimeLineList.Item(i2).fSimulateCurrentObject = False
                Next
                Dim fail As Boolean = False
                ' Start and end of the current object on the same scale as timeCode. A group is
                ' updated only once timeCode has reached st, with timeCode - st as the offset into
                ' the program.
                Dim st As Integer = CInt(eventTimeLineList(simulateSceneId).primaryObjectList(simulateEventObjIndex).StartTime / (Me.time_punc / 10))
                Dim ed As Integer = CInt(eventTimeLineList(simulateSceneId).primaryObjectList(simulateEventObjIndex).EndTime / (Me.time_punc / 10))

                data.Clear()
                ' The outgoing packet is an ASCII "3" byte, then the data of each group that has
                ' something to send, then main.simulateEndData. It is sent only if at least one
                ' group added data.
                data.Add(CByte(Asc("3")))
                updated = False
                For i2 = 0 To main.groupProgramTimeLineList.Count - 1
                    Dim pl As ProgramTimeLine = main.groupProgramTimeLineList(i2)
                    If timeCode - st >= 0 Then
                        pl.updateSimulateColor(CInt(timeCode - st), Me.fSimulateCommunication, main.connectLediocVersion, st)
                        ' Data is collected only while a controller is in use and the group
                        ' reports, after its update, that it has data to send.
                        If Me.fSimulateCommunication And pl.isSendSimulate Then
                            updated = True
                            data.AddRange(pl.getSendSimulateData)
                        End If
                        fail = True
                    End If
                    pl = Nothing
                Next

            End If

            If Me.fSimulateCommunication And updated Then
                data.AddRange(main.simulateEndData)
                main.sendSimulateData(data.ToArray)
            End If

            ' The time display shows the position converted for the day-across mode.
            Me.SimulationControlPanel.updateTimeCode(getConsideringDayAcrossDisplayTimeNum(Me.simulateTotalCounter), Me.time_punc)
            refreshView()

            ' With B on, playback stops at the B point; otherwise it stops at simulateEndTime,
            ' which is timeline_end.
            If Me.SimulationControlPanel.getBbuttonStatus Then
                If Me.simulateTotalCounter >= Me.simulate_B_point Then
                    stopSimulate()
                End If
            Else
                If Me.simulateTotalCounter >= Me.simulateEndTime Then
                    stopSimulate()
                End If
            End If

            'set update value
            Me.simulateUpdateCounter = Me.simulateUpdateCounter + 1
            If Me.simulateUpdateCounter >= Me.simulateUpdateRate Then
                Me.simulateUpdateCounter = 0
                Me.fSimulateUpdate = True
            End If
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Stops the timer, unlocks the controls and resets the fade state of every group. With flag
    ''' True the play button image is also reset. The position is kept in simulateStopTime, and a
    ''' connected controller is sent STOP together with the group count.
    ''' </summary>
    Public Sub stopSimulateTimer(Optional ByVal flag As Boolean = False)

        ' The timer is created on the first start, so before that there is nothing to stop.
        If Not Me.simulationTimer Is Nothing Then
            'Timer停止
            simulationTimer._Stop()
        End If

        switchSimulateControl(True)
        Me.isSimulate = False

        Dim i As Integer
        For i = 0 To main.groupProgramTimeLineList.Count - 1
            Me.main.groupProgramTimeLineList.Item(i).updateColorObjectFadeParameter(False) 'start status
            Me.main.groupProgramTimeLineList.Item(i).resetFirstFadeColor()
        Next

        If flag Then
            Me.SimulationControlPanel.changePlayButtonImage(0)
        End If

        Me.simulateStopTime = Me.simulateTotalCounter

        If Me.fSimulateCommunication Then
            main.sendSimulateParameter(main.groupList.Count, Def.SimulateStatus.STOP)
        End If
        refreshView()
    End Sub

    ''' <summary>
    ''' Enables or disables the controls that could change the timeline or the view during playback:
    ''' pattern buttons, scroll bar, calendar, main menu, A and B buttons, rows, edit buttons and
    ''' move buttons. The play buttons themselves are not touched.
    ''' </summary>
    Private Sub switchSimulateControl(ByVal flag As Boolean)
        Me.TimePatternButton_0.Enabled = flag
        Me.TimePatternButton_1.Enabled = flag
        Me.TimePatternButton_2.Enabled = flag
        Me.TimePatternButton_3.Enabled = flag
        Me.TimePatternButton_4.Enabled = flag
        Me.TimePatternButton_5.Enabled = flag
        Me.TimePatternButton_6.Enabled = flag
        Me.TimePatternButton_7.Enabled = flag
        Me.TimePatternButton_8.Enabled = flag
        Me.TimePatternButton_9.Enabled = flag
        Me.TimePatternButton_10.Enabled = flag
        Me.TimePatternButton_11.Enabled = flag
        Me.graphScrollBar.Enabled = flag
        Me.CalendarButton.Enabled = flag
        Me.main.applicationMainMenuStrip.Enabled = flag
        Me.SimulationControlPanel.aButton.Enabled = flag
        Me.SimulationControlPanel.bButton.Enabled = flag
        Dim i As Integer
        For i = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(i).Enabled = flag
        Next
        Me.clearSelectButton.Enabled = flag
        Me.AddEventButton.Enabled = flag
        Me.CopyEventButton.Enabled = flag
        Me.RemoveEventButton.Enabled = flag
        Me.rightTimeMoveButton.Enabled = flag
        Me.leftTimeMoveButton.Enabled = flag

    End Sub

    ''' <summary>
    ''' Prepares the groups and the view for the current position. With fStart False it rewinds to
    ''' the A point or 0 without starting. With fStart True it also locks the controls, sets each
    ''' group's starting color and starts the timer. It is called on a direct start, after a
    ''' successful handshake, and by the to-start button.
    ''' </summary>
    Private Sub setSimulateStartStatus(Optional ByVal fStart As Boolean = True)
        If Not fStart Then
            If Me.SimulationControlPanel.getAbuttonStatus Then
                Me.simulateTotalCounter = Me.simulate_A_point
            Else
                Me.simulateTotalCounter = 0
            End If
        End If

        ' Reset so that the first tick after this recomputes colors.
        Me.simulateUpdateCounter = 0
        Me.fSimulateUpdate = True

        ' If the counter is outside the visible circle, the view jumps to the step that holds it.
        ' For example, counter 7000 with circle 2400 gives 7000 \ 600 = 11. In the last circle of
        ' the day the view stops at Maximum.
        If Me.simulateTotalCounter < viewMainProgramTimeLine.getCircleStartTime Or Me.simulateTotalCounter > (Me.graphScrollBar.Value + 4) * (Me.viewMainProgramTimeLine.getCircleTime / 4) Then
            Me.graphScrollBar.Value = System.Math.Min(Me.graphScrollBar.Maximum, CInt(Me.simulateTotalCounter \ CLng(Me.viewMainProgramTimeLine.getCircleTime / 4)))
        End If

        Me.viewMainProgramTimeLine.setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setGraphScrollBarValue(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
        Next

        For i = 0 To main.groupProgramTimeLineList.Count - 1
            With main.groupProgramTimeLineList.Item(i)
                .simulateCurrentColorIndex = -1
                .fSimulateCurrentObject = False
            End With
        Next
        If fStart Then
            For i = 0 To Me.main.groupProgramTimeLineList.Count - 1
                Me.main.groupProgramTimeLineList.Item(i).resetFirstFadeColor() 'start status
            Next

            Me.isSimulate = True
            switchSimulateControl(False)

            ' Each group starts with the BaseColor of the last color object in list order that
            ' ends before the position, or black if none does. A resumed play therefore shows the
            ' color left by earlier objects.
            For i = 0 To main.groupProgramTimeLineList.Count - 1
                Me.main.groupProgramTimeLineList.Item(i).simulateCurrentColor = Color.Black
                Dim j As Integer
                For j = 0 To Me.main.groupProgramTimeLineList.Item(i).colorObjectList.Count - 1
                    Dim co As Object = Me.main.groupProgramTimeLineList.Item(i).colorObjectList.Item(j)
                    If co.EndTime < Me.simulateTotalCounter Then
                        Me.main.groupProgramTimeLineList.Item(i).simulateCurrentColor = co.BaseColor
                    End If
                Next
            Next

            Me.main.initFixtureSimulateParam()

            ' Playback runs to the end of the day unless the B point stops it sooner.
            Me.simulateEndTime = timeline_end

        End If

        For i = 0 To Me.main.groupProgramTimeLineList.Count - 1
            ' A start passes False here, the same value stopSimulateTimer uses; a rewind without a
            ' start passes True.
            Me.main.groupProgramTimeLineList.Item(i).updateColorObjectFadeParameter(Not fStart)
        Next
        If fStart Then
            ' The timer is created and its handler attached only here; later starts reuse the
            ' timer without attaching another handler.
            If Me.simulationTimer Is Nothing Then
                Me.simulationTimer = New FdsTimer(100, True)
                AddHandler simulationTimer.Elapsed, AddressOf Me.simulateTick
            End If

            ' Start also runs again on a restart from toStartButtonClick, using the existing
            ' timer.
            Me.simulationTimer.Start()
        End If

        Me.graphScrollBar.Update()
    End Sub

    ''' <summary>
    ''' Ends playback from within the tick. It stops the timer, resets whichever speed button is
    ''' running (state 1), and re-enables the other one.
    ''' </summary>
    Private Sub stopSimulate()
        Me.stopSimulateTimer()
        If Me.SimulationControlPanel.playButtonState = 1 Then
            Me.SimulationControlPanel.changePlayButtonImage()
            Me.SimulationControlPanel.changeFastPlayButtonEnabled(True)
        End If
        If Me.SimulationControlPanel.fastPlayButtonState = 1 Then
            Me.SimulationControlPanel.changeFastPlayButtonImage()
            Me.SimulationControlPanel.changePlayButtonEnabled(True)
        End If

    End Sub

    ''' <summary>
    ''' Rewinds to the A point. If a scene has been played, its primary list is rebuilt and every
    ''' group reloads the program at the new position. setSimulateStartStatus(isSimulate) then
    ''' restarts the timer if playback is running, or only rewinds if it is stopped.
    ''' </summary>
    Private Sub SimulationControlPanel_toStartButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.toStartButtonClick
        Me.simulateTotalCounter = Me.simulate_A_point

        If Me.simulateSceneId > -1 Then
            eventTimeLineList(simulateSceneId).createPrimaryObjectList()

            simulateEventObjIndex = getNearStartTimeEventObject(simulateSceneId, simulateTotalCounter)

            Dim pno As Integer = 0
            Dim i2 As Integer
            ' Only the chase total is rebuilt here; the wave and random totals keep their values
            ' from the last start.
            chaseEffectNum = 0
            For i2 = 0 To main.groupProgramTimeLineList.Count - 1
                pno = CInt(eventTimeLineList(simulateSceneId).primaryObjectList.Item(simulateEventObjIndex).Index)
                'SetEventObject~をしなければ時間変更された後にGoTransferしてもシミュレート値切り換わり無し
                main.groupProgramTimeLineList.Item(i2).setProgramObject(Me.main.programTimeLineListBase(pno)(i2), -1)
                main.groupProgramTimeLineList.Item(i2).clearSimulateParameter()
                main.groupProgramTimeLineList.Item(i2).createSimulateFixtures()
                main.groupProgramTimeLineList.Item(i2).updateRainbowEffect(Me.simulateMagnification)
                main.groupProgramTimeLineList.Item(i2).updateSimulateLoopList(main.connectLediocVersion)
                'chase effect数取得
                chaseEffectNum = main.groupProgramTimeLineList.Item(i2).createChaseEffectData(chaseEffectNum, Me.simulateMagnification)

                main.groupProgramTimeLineList.Item(i2).simulateLoopIndex = -1
                main.groupProgramTimeLineList.Item(i2).fSimulateCurrentObject = False
            Next
        End If

        setSimulateStartStatus(Me.isSimulate)

        Me.SimulationControlPanel.updateTimeCode(getConsideringDayAcrossDisplayTimeNum(Me.simulateTotalCounter), Me.time_punc)

        refreshView()
    End Sub

    ''' <summary>
    ''' Runs the controller start handshake on the worker thread as a state machine: mode is the
    ''' current state, and each pass of the loop runs one state. USB states poll a six-byte status.
    ''' LAN states wait for a reply whose ASCII header matches the step, and any other reply
    ''' restarts the timeout timer. The order is: version check, address patch, groups one at a
    ''' time, color offsets, controller status, chase effects chunk by chunk, wave and random
    ''' effects one at a time, and the start notice.
    ''' </summary>
    Private Sub backgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles backgroundWorker.DoWork
        Dim ret As Integer = 0
        Dim mode As Integer = 0

        Dim i As Integer
        Dim offset As Integer
        Dim rep As String = ""
        Dim fData As Boolean
        Dim timeOut As Boolean = False
        Dim readEnable As Boolean
        Dim readEnableErrorCount As Integer
        Dim patchBinary As Byte() = Nothing
        Dim sendData() As Byte = Nothing

        Dim chaseEffectCount As Integer
        Dim waveEffectCount As Integer
        Dim randomEffectCount As Integer
        Dim loopOffset As Integer
        Dim set1 As Integer
        Dim groupIndex As Integer
        Dim sceneCounter As Integer
        Dim sendCounter As Integer
        Dim packetSize As Integer
        Dim readEnableCount As Integer

        rep = ""
        timeOut = False
        readEnable = False
        readEnableErrorCount = 0


        ' Maximum number of bytes per chase effect packet.
        Dim patchSize As Integer = main.getLanPacketSize
        ' Scratch program timeline used only for counting effects; it is pointed at each program
        ' track in turn.
        Dim pl As New ProgramTimeLine
        Dim ver As Integer
        Dim programIndex As Integer
        Dim versionstrs As String()

        Dim waveProgramList As List(Of Integer) = New List(Of Integer)

        pl.setMain(main)

        ' Stays True only if no state reports a failure. Most failing exits set it False directly;
        ' the USB not-ready limits only set timeOut, and the check after the loop covers them.
        Me.fSimulateStartNoError = True

        While True

            Try
                Select Case mode
                    Case 0
                        'Check Controller Setting
                        '機器側のシミュレート開始チェック実行実行
                        'LEDIOC VERSION情報から12灯基板を含むかをチェック
                        versionstrs = main.connectLediocVersionStr.Split(CChar("."))
                        ' The first three dotted parts are joined and parsed, so "1.2.3" gives
                        ' 123. State 15 compares this number with 260.
                        ver = Integer.Parse(versionstrs(0) & versionstrs(1) & versionstrs(2))
                        ' This failure sets no message, so closeCommunicationWindow shows no
                        ' dialog for it.
                        If Not main.checkPossibleRunSimulate(ver) Then
                            timeOut = True
                            Me.fSimulateStartNoError = False
                            Exit While
                        End If
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ' ReDim with upper bound 5 gives a 6-byte reply buffer. In every USB
                            ' poll of this loop, byte 1 equal to 0 is the ready answer.
                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                '機器の準備が出来ている場合Pointingデータ通信開始
                                mode = mode + 1
                            Else
                                '機器からNGが帰ってきた場合
                                ConnectErrorMessage = "機器側がシミュレート動作の準備が出来ていません。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            'Etherの場合PatchからSend開始
                            mode = mode + 1
                        End If
                    Case 1
                        'put address packet
                        patchBinary = main.createPatchBinary
                        ' On LAN the received flag is cleared before sending, so state 2 only
                        ' accepts a reply that arrives after this packet.
                        If main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.fEtherReceived = False
                        End If
                        main.sendAddressPatchData(main.setupCanvasObjects.Count, patchBinary)
                        'set patch timer timeout
                        main.startTimeoutTimer()
                        mode = mode + 1
                    Case 2
                        '機器からの通信開始が成功している場合のみ次の通信を実行する
                        'Patchユニットが準備出来ているかをチェック
                        'チェック完了後GROUPデータ転送開始
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                'Applicationに戻りGROUPデータ転送を行う
                                mode = mode + 1
                                readEnableErrorCount = 0
                            Else
                                '機器からNGが帰ってきた場合
                                readEnableErrorCount = readEnableErrorCount + 1
                                ' More than 200 not-ready answers in a row end the loop without a
                                ' message. The check after the loop then adds the failure message,
                                ' because fSimulateStartNoError is still True.
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    Exit While
                                End If
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                ' fData stays True for replies without the expected header, and
                                ' those restart the timeout timer. A *Las reply with another
                                ' status byte neither advances the state nor restarts the timer.
                                fData = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Las") Then
                                        fData = False
                                        If main.tcpReceiveData(4) = &H1 Then
                                            'Next状態へ(データ転送開始)
                                            mode = mode + 1
                                            timeOut = False
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                ' The flag is cleared after each reply, so the next pass waits for
                                ' a new one.
                                main.fEtherReceived = False
                            Else
                                ' A dropped Ether connection while waiting counts as a timeout.
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If

                            If timeOut Or main.fTcpTimeout Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If
                        End If
                    Case 3
                        'GROUPデータ
                        set1 = main.groupList.Count - 1
                        groupIndex = 0
                        mode = mode + 1
                    Case 4
                        sendData = main.createGroupBinary(groupIndex)
                        ' sendGroupData receives the group number counted from 1, so group index 0
                        ' goes out as 1.
                        main.sendGroupData(groupIndex + 1, main.groupList.Item(groupIndex).enableFixtureNum, sendData)
                        groupIndex = groupIndex + 1
                        main.startTimeoutTimer()
                        mode = mode + 1
                    Case 5
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                ' groupIndex was already incremented in state 4. After the third
                                ' of three groups it is 3, which is greater than 2, so the
                                ' handshake moves on; otherwise it goes back to state 4 for the
                                ' next group.
                                If groupIndex > set1 Then
                                    mode = mode + 1
                                Else
                                    mode = mode - 1
                                End If
                                readEnableErrorCount = 0
                            Else
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    Exit While
                                End If
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Lgs") Then
                                        fData = False
                                        If main.tcpReceiveData(4) = &H1 Then
                                            If groupIndex > set1 Then
                                                mode = mode + 1
                                            Else
                                                mode = mode - 1
                                            End If
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If
                            If timeOut Or main.fTcpTimeout Then

                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If
                        End If
                    Case 6
                        'put color on/offset data packet
                        patchBinary = main.createColorOffsetBinary
                        ' Same pattern as the address patch: the LAN flag is cleared, the data is
                        ' sent and the timeout timer is started.
                        If main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.fEtherReceived = False
                        End If
                        main.sendColorOffsetData(main.setupCanvasObjects.Count, patchBinary)
                        'set patch timer timeout
                        main.startTimeoutTimer()
                        mode = mode + 1
                    Case 7
                        ' On USB the color offset data gets no acknowledgement; only Ether waits
                        ' for a reply here.
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            mode = mode + 1

                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Los") Then
                                        fData = False
                                        If main.tcpReceiveData(4) = &H1 Then
                                            'Next状態へ(データ転送開始)
                                            mode = mode + 1
                                            timeOut = False
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If

                            If timeOut Or main.fTcpTimeout Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If
                        End If
                    Case 8
                        ' Resets the counters that the chase upload loop (states 12 to 14) uses.
                        loopOffset = 0
                        chaseEffectNum = 0
                        mode = mode + 1
                    Case 9
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                mode = mode + 1
                                readEnableErrorCount = 0
                            Else
                                readEnableErrorCount = readEnableErrorCount + 1
                                ' USB status polls allow 200 consecutive not-ready answers before
                                ' giving up; a ready answer resets the count.
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    Exit While
                                End If
                            End If
                            If timeOut Then
                                'データ読み取り不能の為エラーで終了
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            ' On LAN the controller status is requested here, and state 10 waits
                            ' for the reply.
                            main.sendEtherGetControllerStatus()
                            main.startTimeoutTimer()
                            mode = mode + 1
                        End If
                    Case 10
                        ' USB already polled the status in state 9, so state 10 moves straight on.
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            mode = mode + 1
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Lsr") Then
                                        fData = False
                                        ' For *Lsr replies, status byte 0 is the good answer; any
                                        ' other value fails the handshake.
                                        If main.tcpReceiveData(4) = 0 Then
                                            timeOut = False
                                            mode = mode + 1
                                        Else
                                            timeOut = True
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If
                            ' A TCP timeout while waiting for this reply fails the handshake.
                            If main.fTcpTimeout Then
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount < 1 Then
                                    mode = mode - 1
                                Else
                                    timeOut = True
                                End If
                            End If

                            If timeOut Then
                                timeOut = True
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If
                        End If
                    ' Counts chase effects over every program and track, not only those of the
                    ' played scene. State 12 walks every program and track in the same nesting
                    ' order.
                    Case 11
                        'プログラムchase effect総数取得
                        Dim j As Integer
                        For i = 0 To Me.main.programTimeLineListBase.Count - 1
                            For j = 0 To Me.main.programTimeLineListBase(i).Count - 1
                                ' setProgramObject points the scratch timeline at track j of
                                ' program i before counting.
                                pl.setProgramObject(Me.main.programTimeLineListBase(i)(j), j)
                                'chase effect数取得
                                chaseEffectNum = pl.createChaseEffectData(chaseEffectNum, Me.simulateMagnification)
                            Next
                        Next
                        mode = mode + 1
                    ' Finds chase effect number loopOffset + 1 in program, track and object order;
                    ' for example, loopOffset 2 picks the third one. sendData is cleared first, so
                    ' a missing effect shows up as Nothing.
                    Case 12
                        chaseEffectCount = 0
                        sendData = Nothing
                        Dim i1, i2, i3 As Integer
                        For i1 = 0 To Me.main.programTimeLineListBase.Count - 1
                            For i2 = 0 To Me.main.programTimeLineListBase(i1).Count - 1
                                For i3 = 0 To Me.main.programTimeLineListBase(i1)(i2).colorObjectList.Count - 1
                                    If Common.getEffectType(Me.main.programTimeLineListBase(i1)(i2).colorObjectList(i3)) = Def.EFFECT_TYPE.CHASE Then
                                        chaseEffectCount = chaseEffectCount + 1
                                        If chaseEffectCount > loopOffset Then
                                            sendData = Me.main.programTimeLineListBase(i1)(i2).colorObjectList(i3).chaseEffectData.toArray
                                            Exit For
                                        End If
                                    End If
                                Next
                                If chaseEffectCount > loopOffset Then
                                    Exit For
                                End If
                            Next
                            If chaseEffectCount > loopOffset Then
                                Exit For
                            End If
                        Next
                        If sendData IsNot Nothing Then
                            offset = 0
                            sceneCounter = 0
                            sendCounter = sendData.Length
                            ' The packet count is the ceiling of size / patchSize. For example,
                            ' 2500 bytes with patchSize 1024 give 2, then 3, because 2 * 1024 =
                            ' 2048 is less than 2500.
                            packetSize = sendCounter \ patchSize
                            If packetSize * patchSize < sendCounter Then
                                packetSize = packetSize + 1
                            End If
                            mode = mode + 1
                        Else
                            ' With no chase effect at this offset, mode + 3 skips states 13 and 14
                            ' and goes to the wave step, state 15.
                            mode = mode + 3
                        End If
                    Case 13
                        'チェイスエフェクトデータ
                        readEnableCount = sendCounter - offset
                        If readEnableCount > patchSize Then
                            readEnableCount = patchSize
                        End If
                        sceneCounter = sceneCounter + 1
                        ' sendChaseEffectData receives the effect number, the whole buffer with
                        ' the chunk's offset and length, and the chunk number out of packetSize.
                        main.sendChaseEffectData(loopOffset, sendData, offset, readEnableCount, sceneCounter, packetSize)
                        offset = offset + readEnableCount
                        If sceneCounter >= packetSize Then loopOffset = loopOffset + 1
                        main.startTimeoutTimer()
                        mode = mode + 1
                    Case 14
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            ' Every USB poll in the effect states pauses 20 ms before reading the
                            ' status.
                            System.Threading.Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                ' After the last chunk, the handshake goes back to state 12 for
                                ' the next effect until loopOffset reaches chaseEffectNum. Before
                                ' the last chunk, it goes back to state 13 for the next chunk.
                                If sceneCounter >= packetSize Then
                                    If loopOffset >= chaseEffectNum Then
                                        mode = mode + 1
                                    Else
                                        mode = mode - 2
                                    End If
                                Else
                                    mode = mode - 1
                                End If
                                timeOut = False
                                readEnableErrorCount = 0
                            Else
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    'データチャンク数を超えた場合エラーとする
                                    Exit While
                                End If
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 5 Then
                                    ' This reply header has five characters, so its status is byte
                                    ' 5 rather than byte 4.
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 5)
                                    If rep.Equals("*Lccs") Then
                                        fData = False
                                        If main.tcpReceiveData(5) = 1 Then
                                            If sceneCounter >= packetSize Then
                                                If loopOffset >= chaseEffectNum Then
                                                    mode = mode + 1
                                                Else
                                                    mode = mode - 2
                                                End If
                                            Else
                                                mode = mode - 1
                                            End If
                                            ' An accepted reply also clears the TCP timeout flag,
                                            ' so a timeout raised while waiting for this reply is
                                            ' not seen by the next state.
                                            main.fTcpTimeout = False
                                            timeOut = False
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If
                            If main.fTcpTimeout Then
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount < 1 Then
                                    mode = mode - 1
                                Else
                                    timeOut = True
                                End If
                            End If
                            If timeOut Then
                                timeOut = True
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If

                        End If
                    Case 15
                        'get wave patternscene
                        If ver >= 260 Then
                            waveProgramList.Clear()
                            waveEffectNum = 0
                            ' Counts wave effects in the programs the played scene uses, each
                            ' program once. waveProgramList records those programs for state 18.
                            For i = 0 To Me.eventTimeLineList(Me.simulateSceneId).primaryObjectList.Count - 1
                                programIndex = CInt(Me.eventTimeLineList(Me.simulateSceneId).primaryObjectList(i).Index)
                                If waveProgramList.IndexOf(programIndex) = -1 Then
                                    'プログラムタイムライン毎にイベントを配置
                                    Dim p As Integer
                                    For p = 0 To Me.main.programTimeLineListBase(programIndex).Count - 1
                                        pl.setProgramObject(Me.main.programTimeLineListBase(programIndex)(p), p)
                                        waveEffectNum = pl.createWaveEffectData(waveEffectNum, Me.simulateMagnification)
                                    Next
                                    waveProgramList.Add(programIndex)
                                End If
                            Next
                            If waveEffectNum > 0 Then
                                loopOffset = 0
                                mode = mode + 1
                            Else
                                ' With no wave effects, mode + 5 skips to the random step, state
                                ' 20.
                                mode = mode + 5
                            End If
                        Else
                            mode = mode + 10
                        End If
                    Case 16
                        'Wav effect総数をセットしたらデータ転送
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            System.Threading.Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                mode = mode + 1
                                readEnableErrorCount = 0
                            Else
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    'データチャンク数を超えた場合エラーとする
                                    Exit While
                                End If
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.sendEtherGetControllerStatus()
                            main.startTimeoutTimer()
                            mode = mode + 1
                        End If
                    Case 17
                        ' As in state 10, USB moves straight on here.
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            mode = mode + 1
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Lsr") Then
                                        fData = False
                                        If main.tcpReceiveData(4) = 0 Then
                                            timeOut = False
                                            mode = mode + 1
                                        Else
                                            timeOut = True
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If
                            If main.fTcpTimeout Then
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount < 1 Then
                                    mode = mode - 1
                                Else
                                    timeOut = True
                                End If

                            End If
                            If timeOut Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If

                        End If
                    Case 18
                        waveEffectCount = 0
                        ' The programs of state 15, each once, so the count matches waveEffectNum.
                        For i = 0 To waveProgramList.Count - 1
                            programIndex = waveProgramList(i)
                            'プログラムタイムライン毎にイベントを配置
                            Dim j, k As Integer
                            For j = 0 To Me.main.programTimeLineListBase(programIndex).Count - 1
                                For k = 0 To Me.main.programTimeLineListBase(programIndex)(j).colorObjectList.Count - 1
                                    If Common.getEffectType(Me.main.programTimeLineListBase(programIndex)(j).colorObjectList(k)) = Def.EFFECT_TYPE.WAVE Then
                                        waveEffectCount = waveEffectCount + 1
                                        If waveEffectCount > loopOffset Then
                                            ' Wave and random entries send EffectData, while chase
                                            ' entries send chaseEffectData.
                                            sendData = Me.main.programTimeLineListBase(programIndex)(j).colorObjectList(k).EffectData.toArray
                                            Exit For
                                        End If
                                    End If
                                Next
                                If waveEffectCount > loopOffset Then
                                    Exit For
                                End If
                            Next
                            If waveEffectCount > loopOffset Then
                                Exit For
                            End If
                        Next


                        System.Threading.Thread.Sleep(10)
                        ' Each wave effect goes out in a single call, so here loopOffset counts
                        ' effects rather than chunks.
                        main.sendSimulateWaveEffectData(sendData, loopOffset, ver)
                        loopOffset = loopOffset + 1
                        main.startTimeoutTimer()
                        mode = mode + 1

                    Case 19
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            System.Threading.Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                If sceneCounter >= packetSize Then
                                    If loopOffset >= waveEffectNum Then
                                        mode = mode + 1
                                    Else
                                        mode = mode - 1
                                    End If
                                Else
                                    mode = mode - 1
                                End If
                                timeOut = False
                                readEnableErrorCount = 0
                            Else
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    'データチャンク数を超えた場合エラーとする
                                    Exit While
                                End If
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 5 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Lsw") Then
                                        fData = False
                                        ' *Lsw replies are accepted with status 1 or 2. After each
                                        ' accepted reply, the handshake returns to state 18 until
                                        ' loopOffset reaches waveEffectNum.
                                        If main.tcpReceiveData(4) = 1 Or main.tcpReceiveData(4) = 2 Then
                                            If loopOffset >= waveEffectNum Then
                                                mode = mode + 1
                                            Else
                                                mode = mode - 1
                                            End If
                                            main.fTcpTimeout = False
                                            timeOut = False
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If
                            If main.fTcpTimeout Then
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount < 1 Then
                                    mode = mode - 1
                                Else
                                    timeOut = True
                                End If
                            End If
                            If timeOut Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If

                        End If
                    Case 20
                        'get random effect
                        waveProgramList.Clear()
                        randomEffectNum = 0
                        For i = 0 To Me.eventTimeLineList(Me.simulateSceneId).primaryObjectList.Count - 1
                            programIndex = CInt(Me.eventTimeLineList(Me.simulateSceneId).primaryObjectList(i).Index)
                            If waveProgramList.IndexOf(programIndex) = -1 Then
                                'プログラムタイムライン毎にイベントを配置
                                Dim p As Integer
                                For p = 0 To Me.main.programTimeLineListBase(programIndex).Count - 1
                                    pl.setProgramObject(Me.main.programTimeLineListBase(programIndex)(p), p)
                                    randomEffectNum = pl.createRandomEffectData(randomEffectNum, Me.simulateMagnification)
                                Next
                                waveProgramList.Add(programIndex)
                            End If
                        Next

                        If randomEffectNum > 0 Then
                            loopOffset = 0
                            mode = mode + 1
                        Else
                            ' With no random effects, mode + 5 goes to the start notice, state 25.
                            mode = mode + 5
                        End If

                    Case 21
                        'set random effect number
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            System.Threading.Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                mode = mode + 1
                                readEnableErrorCount = 0
                            Else
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    'データチャンク数を超えた場合エラーとする
                                    Exit While
                                End If
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.sendEtherGetControllerStatus()
                            main.startTimeoutTimer()
                            mode = mode + 1
                        End If

                    Case 22
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            mode = mode + 1
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Lsr") Then
                                        fData = False
                                        If main.tcpReceiveData(4) = 0 Then
                                            timeOut = False
                                            mode = mode + 1
                                        Else
                                            timeOut = True
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If
                            If main.fTcpTimeout Then
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount < 1 Then
                                    mode = mode - 1
                                Else
                                    timeOut = True
                                End If

                            End If
                            If timeOut Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If

                        End If
                    Case 23
                        randomEffectCount = 0
                        For i = 0 To waveProgramList.Count - 1
                            programIndex = waveProgramList(i)
                            'プログラムタイムライン毎にイベントを配置
                            Dim j, k As Integer
                            For j = 0 To Me.main.programTimeLineListBase(programIndex).Count - 1
                                For k = 0 To Me.main.programTimeLineListBase(programIndex)(j).colorObjectList.Count - 1
                                    If Common.getEffectType(Me.main.programTimeLineListBase(programIndex)(j).colorObjectList(k)) = Def.EFFECT_TYPE.RANDOM Then
                                        randomEffectCount = randomEffectCount + 1
                                        If randomEffectCount > loopOffset Then
                                            sendData = Me.main.programTimeLineListBase(programIndex)(j).colorObjectList(k).EffectData.toArray
                                            Exit For
                                        End If
                                    End If
                                Next
                                If randomEffectCount > loopOffset Then
                                    Exit For
                                End If
                            Next
                            If randomEffectCount > loopOffset Then
                                Exit For
                            End If
                        Next

                        System.Threading.Thread.Sleep(10)
                        ' Like the wave send, each random effect goes out in one call; the version
                        ' is not passed here.
                        main.sendSimulateRandomEffectData(sendData, loopOffset)
                        loopOffset = loopOffset + 1
                        main.startTimeoutTimer()
                        mode = mode + 1

                    Case 24
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            System.Threading.Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CUShort(readData.Length))
                            If readData(1) = &H0 Then
                                If sceneCounter >= packetSize Then
                                    If loopOffset >= randomEffectNum Then
                                        mode = mode + 1
                                    Else
                                        mode = mode - 1
                                    End If
                                Else
                                    mode = mode - 1
                                End If
                                timeOut = False
                                readEnableErrorCount = 0
                            Else
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount > 200 Then
                                    timeOut = True
                                    'データチャンク数を超えた場合エラーとする
                                    Exit While
                                End If
                            End If
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 5 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If rep.Equals("*Lsm") Then
                                        fData = False
                                        If main.tcpReceiveData(4) = 1 Or main.tcpReceiveData(4) = 2 Then
                                            If loopOffset >= randomEffectNum Then
                                                mode = mode + 1
                                            Else
                                                mode = mode - 1
                                            End If
                                            main.fTcpTimeout = False
                                            timeOut = False
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If
                            If main.fTcpTimeout Then
                                readEnableErrorCount = readEnableErrorCount + 1
                                If readEnableErrorCount < 1 Then
                                    mode = mode - 1
                                Else
                                    timeOut = True
                                End If
                            End If
                            If timeOut Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If

                        End If
                    Case 25

                        'シミュレートスタート状態をボードに通知
                        'send prepare simulate
                        If main.connectType = Def.CONNECT_TYPE.LAN Then
                            ' The LAN received flag is cleared before the start notice, so state
                            ' 26 only accepts a later reply.
                            main.fEtherReceived = False
                        End If
                        ' RESTART is sent when play resumes away from the start point, and START
                        ' otherwise; see fSimulateRestart.
                        main.sendSimulateParameter(main.groupList.Count, If(Me.fSimulateRestart, Def.SimulateStatus.RESTART, Def.SimulateStatus.START))

                        main.startTimeoutTimer()
                        mode = mode + 1
                    Case 26
                        If main.connectType = Def.CONNECT_TYPE.USB Then
                            ' USB needs no answer to the start notice, so the handshake ends here
                            ' as a success.
                            Exit While
                        ElseIf main.connectType = Def.CONNECT_TYPE.LAN Then
                            main.updateEtherReceiveData()
                            If main.fEtherReceived Then
                                fData = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    rep = System.Text.Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    ' The handshake succeeds on a *Lsa reply with status 1.
                                    If rep.Equals("*Lsa") Then
                                        fData = False
                                        If main.tcpReceiveData(4) = 1 Then
                                            timeOut = False
                                            Exit While
                                        End If
                                    End If
                                End If
                                If fData Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            Else
                                If Not main.fConnectEther Then
                                    timeOut = True
                                End If
                            End If

                            If timeOut Or main.fTcpTimeout Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                Me.fSimulateStartNoError = False
                                Exit While
                            End If

                        End If


                End Select
                ' This check runs after every state. The handshake ends only when both the Ether
                ' flag and the USB device flag are False.
                If Not main.fConnectEther And Not main.myDeviceDetected Then
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    Me.fSimulateStartNoError = False
                    Exit While
                End If
            Catch ex As Exception
                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                Me.fSimulateStartNoError = False
                Exit While
            End Try
        End While

        ' Exits that only set timeOut, such as the USB not-ready limits, get the general failure
        ' message here.
        If timeOut And Me.fSimulateStartNoError Then
            ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
            Me.fSimulateStartNoError = False
        End If

        ' On failure, the button that started the handshake is reset: play for magnification 1,
        ' fast play otherwise.
        If Not Me.fSimulateStartNoError Then
            If Me.simulateMagnification = 1 Then
                Me.SimulationControlPanel.changePlayButtonImage()
            Else
                Me.SimulationControlPanel.changeFastPlayButtonImage()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs after the worker finishes. Closing with modeCtrl True unlocks the controls, then either
    ''' starts playback or abandons it.
    ''' </summary>
    Private Sub backgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backgroundWorker.RunWorkerCompleted
        Me.closeCommunicationWindow(True)
    End Sub

    ''' <summary>
    ''' Shows a non-modal progress window owned by main. It locks the controls, including the
    ''' simulation panel, and sets main.fStepCommunicate and isSimulate; closeCommunicationWindow
    ''' undoes these when the handshake ends.
    ''' </summary>
    Private Sub openCommunicationWindow()
        Me.cmnWindow = New CommunicationWindow
        Me.cmnWindow.StartPosition = FormStartPosition.CenterScreen
        Me.cmnWindow.TopMost = False
        Me.cmnWindow.Owner = Me.main
        Me.cmnWindow.Show()
        'メッセージキューをクリア
        Me.main.clearEtherReceiveCue()
        Me.main.fStepCommunicate = True
        Me.isSimulate = True

        'simulateController Enable Check
        switchSimulateControl(False)
        Me.SimulationControlPanel.Enabled = False

    End Sub

    Public Delegate Sub closeCommunicationWindowDelegate()
    ''' <summary>
    ''' With modeCtrl True, ends the handshake phase. The controls are unlocked first, so
    ''' setSimulateStartStatus can lock them again when playback starts. On failure, the message is
    ''' shown if there is one, both buttons are reset and enabled, and stopSimulateTimer runs.
    ''' </summary>
    Private Sub closeCommunicationWindow(ByVal modeCtrl As Boolean)
        If Not Me.cmnWindow Is Nothing Then
            Me.cmnWindow.Close()
        End If

        If modeCtrl Then
            Me.isSimulate = False
            switchSimulateControl(True)
            Me.SimulationControlPanel.Enabled = True
            Me.main.fStepCommunicate = False
            If Me.fSimulateStartNoError Then
                setSimulateStartStatus()

            Else
                ' An empty message, as after a failed version check, shows no dialog.
                If Not Me.ConnectErrorMessage.Equals("") Then
                    Common.showOkDialog("", Me.ConnectErrorMessage)
                End If
                Me.SimulationControlPanel.changePlayButtonImage(0)
                Me.SimulationControlPanel.changeFastPlayButtonImage(0)
                Me.SimulationControlPanel.changePlayButtonEnabled(True)
                Me.SimulationControlPanel.changeFastPlayButtonEnabled(True)
                stopSimulateTimer()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resizing changes the row widths, so the rows are re-added with a content update.
    ''' </summary>
    Private Sub EventControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        refreshView(True)
    End Sub

    ''' <summary>
    ''' Moves one full circle (4 steps) to the left, clamped at 0.
    ''' </summary>
    Private Sub leftTimeMoveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles leftTimeMoveButton.Click
        If Me.graphScrollBar.Value > 4 Then
            Me.graphScrollBar.Value -= 4
        Else
            Me.graphScrollBar.Value = 0
        End If
        updateTimelineTimeView(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
        refreshView()
    End Sub


    ''' <summary>
    ''' Moves one full circle (4 steps) to the right, clamped at Maximum.
    ''' </summary>
    Private Sub rightTimeMoveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rightTimeMoveButton.Click
        If Me.graphScrollBar.Value < (Me.graphScrollBar.Maximum - 4) Then
            Me.graphScrollBar.Value += 4
        Else
            Me.graphScrollBar.Value = Me.graphScrollBar.Maximum
        End If
        updateTimelineTimeView(Me.graphScrollBar.Value, Me.graphScrollBar.Maximum)
        refreshView()
    End Sub

    ''' <summary>
    ''' The calendar window gets the 1-second scene type when time_punc is 30 and the 100 ms type
    ''' otherwise, together with the current day-across mode.
    ''' </summary>
    Private Sub CalendarButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CalendarButton.Click
        Using wnd As New EventCalendarWindow
            wnd.StartPosition = FormStartPosition.CenterParent
            wnd.setMain(main, If(time_punc = 30, EventCalendarWindow.TIMESCENE_TYPE.g_1sec, EventCalendarWindow.TIMESCENE_TYPE.o_100msec), Me.dayAcrossMode)
            wnd.setBase(Me)
            wnd.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the indices of the time-controlled scenes that apply to findDate in area showArea,
    ''' ordered by start minute. Scenes whose span lies inside an earlier scene's span are removed.
    ''' Three passes collect single-day calendar scenes (SP_DAY), date-range scenes (KIKAN, or
    ''' KIKAN_YOUBI when weekday flags are set) and weekday-only scenes (YOUBI). The passes test
    ''' conditions that exclude one another, so an index appears at most once.
    ''' </summary>
    Public Function findTimeEventList(ByVal showArea As Integer, ByVal findDate As Date) As List(Of Integer)
        'Check Entry Special Day
        Dim i As Integer
        Dim j As Integer
        Dim evl As EventTimeLine
        Dim startMin As Integer
        Dim areaSetting As Integer
        Dim year As Integer = findDate.Year
        Dim spFindEvl As Boolean = False

        Dim startDay, endDay As Integer
        Dim endDays As Date
        Dim nowDay As Date
        Dim remFlg As Boolean
        Dim existFlg As Boolean
        Dim output As List(Of Integer) = New List(Of Integer)
        Dim pri As List(Of Integer) = New List(Of Integer)

        For i = Me.eventTimeLineList.Count - 1 To 0 Step -1
            evl = Me.eventTimeLineList(i)
            ' With area settings off the mask is 255, which covers every area. Otherwise bit
            ' showArea of the scene's mask must be set; for example, mask 5 covers areas 0 and 2.
            areaSetting = If(main.SetupWindow.isUseAreaSetting, evl.getAreaSetting, 255)
            If (areaSetting And (1 << showArea)) Then
                If Not ((evl.fUseCalender) And (evl.fUseTimeControl)) Then
                    Continue For
                End If
                If Not ((evl.startMonth = evl.endMonth) And (evl.startDay = evl.endDay)) Then   'For function same date
                    Continue For
                End If
                ' Stored months and days count from 0, so startMonth 1 and startDay 13 match
                ' February 14.
                If Not ((findDate.Month = evl.startMonth + 1) And (findDate.Day = evl.startDay + 1)) Then
                    Continue For
                End If

                'Case2:Only Same Date
                '日付,開始時間,終了時間をチェック
                Dim startTime As Integer = evl.startTimeHour * 60 + evl.startTimeMin
                Dim endTime As Integer = startTime + evl.endTimeHour * 60 + evl.endTimeMin
                If startTime = endTime Then
                    Continue For
                End If
                output.Add(i)
                pri.Add(TIMESCENE_PRIORITY.SP_DAY)
                'End Case2:
                evl = Nothing
            End If
        Next

        remFlg = False
        existFlg = False
        Dim remIndex As Integer = -1
        Dim exiIndex As Integer = -1

        Dim st, ed As Integer
        Dim remDay, remMonth As Integer
        Dim exiDay, exiMonth As Integer
        Dim remSt, remEd As Integer
        Dim exiSt, exiEd As Integer
        Dim fDayAcross As Boolean = False
        Dim fDayAcrossRem As Boolean = False
        Dim fDayAcrossExi As Boolean = False


        For i = Me.eventTimeLineList.Count - 1 To 0 Step -1
            evl = Me.eventTimeLineList(i)
            areaSetting = If(main.SetupWindow.isUseAreaSetting, evl.getAreaSetting, 255)
            If (areaSetting And (1 << showArea)) Then
                If Not ((evl.fUseCalender) And (evl.fUseTimeControl)) Then
                    Continue For
                End If
                If (evl.startMonth = evl.endMonth) And (evl.startDay = evl.endDay) Then   'For function same date
                    Continue For
                End If
                '日付,開始時間,終了時間をチェック
                startMin = evl.startTimeHour * 60 + evl.startTimeMin
                Dim endMin As Integer = startMin + evl.endTimeHour * 60 + evl.endTimeMin
                If startMin = endMin Then
                    Continue For
                End If
                'day_spread_check_begin
                st = startDay

                remDay = evl.startDay
                remMonth = evl.startMonth
                remSt = remDay

                exiDay = evl.endDay
                exiMonth = evl.endMonth
                exiEd = exiDay

                ' A range bound on February 29 moves to February 28 in a non-leap year, because
                ' New Date would reject the 29th.
                If ((remMonth + 1 = 2) And (remSt + 1 = 29)) Then
                    If Not DateTime.IsLeapYear(year) Then
                        remSt = remDay - 1
                        st = remSt
                    End If
                End If

                If (exiMonth + 1 = 2) And (exiEd + 1 = 29) Then
                    If Not DateTime.IsLeapYear(year) Then
                        exiEd = exiDay - 1
                    End If
                End If

                'day_spread_check_end

                st = remSt
                ed = exiEd

                ' Both bounds are placed in findDate's year, and the test includes both ends.
                Dim stData As Date = New Date(year, evl.startMonth + 1, st + 1)
                Dim edData As Date = New Date(year, evl.endMonth + 1, ed + 1)
                If Not ((Date.Compare(findDate, stData) >= 0) And (Date.Compare(findDate, edData) <= 0)) Then
                    Continue For
                End If

                ' Any set weekday flag turns the range into a weekday filter (KIKAN_YOUBI). With
                ' no flags set, the range applies on every day of it (KIKAN).
                Dim wfFlg As Boolean = False
                For j = 0 To evl.week.Count - 1
                    If evl.week(j) Then
                        wfFlg = True
                        Exit For
                    End If
                Next

                If wfFlg Then
                    If evl.week(Me.DayOfWeekConvertTable(findDate.DayOfWeek)) Then
                        output.Add(i)
                        pri.Add(TIMESCENE_PRIORITY.KIKAN_YOUBI)
                    End If
                Else
                    output.Add(i)
                    pri.Add(TIMESCENE_PRIORITY.KIKAN)
                End If

                evl = Nothing
            End If
        Next

        'Check full term week
        For i = Me.eventTimeLineList.Count - 1 To 0 Step -1
            evl = Me.eventTimeLineList(i)
            areaSetting = If(main.SetupWindow.isUseAreaSetting, evl.getAreaSetting, 255)
            If (areaSetting And (1 << showArea)) Then

                ' Pass three takes time control without a calendar; only the weekday flag decides.
                If Not (Not (evl.fUseCalender) And (evl.fUseTimeControl)) Then
                    Continue For
                End If
                'Case2:Only Time
                '日付,開始時間,終了時間をチェック
                startMin = evl.startTimeHour * 60 + evl.startTimeMin
                Dim endMin As Integer = startMin + evl.endTimeHour * 60 + evl.endTimeMin
                If startMin = endMin Then
                    Continue For
                End If

                If evl.week(Me.DayOfWeekConvertTable(findDate.DayOfWeek)) Then
                    output.Add(i)
                    pri.Add(TIMESCENE_PRIORITY.YOUBI)
                End If

                evl = Nothing
            End If
        Next

        'Priority拡張時削除処理ブロックで優先順位の低い予約を削除する必要がある

        'Comparison array sort
        Dim tmpOut As Integer
        Dim tmpPri As Integer
        ' Bubble sort by priority, lowest value first. Equal priorities keep their order, because
        ' only a strictly smaller value moves up.
        For i = 0 To output.Count - 1
            For j = output.Count - 1 To i + 1 Step -1
                Dim p0 As Integer = pri.Item(j - 1)
                Dim p1 As Integer = pri.Item(j)
                If p1 < p0 Then
                    tmpOut = output.Item(j - 1)
                    tmpPri = pri.Item(j - 1)
                    output.Item(j - 1) = output.Item(j)
                    output.Item(j) = tmpOut
                    pri.Item(j - 1) = pri.Item(j)
                    pri.Item(j) = tmpPri
                End If
            Next
        Next

        'Prepare Sort
        Dim st0, st1 As Integer
        ' Second stable bubble sort, by start minute. Priority now only orders scenes that start
        ' in the same minute; for example, an SP_DAY scene and a YOUBI scene both at 09:00 keep
        ' SP_DAY first.
        For i = 0 To output.Count - 1
            For j = output.Count - 1 To i + 1 Step -1
                st0 = (Me.eventTimeLineList(output.Item(j - 1)).startTimeHour * 60) + Me.eventTimeLineList(output.Item(j - 1)).startTimeMin
                st1 = (Me.eventTimeLineList(output.Item(j)).startTimeHour * 60) + Me.eventTimeLineList(output.Item(j)).startTimeMin
                If st1 < st0 Then
                    tmpOut = output.Item(j - 1)
                    tmpPri = pri.Item(j - 1)
                    output.Item(j - 1) = output.Item(j)
                    output.Item(j) = tmpOut
                    pri.Item(j - 1) = pri.Item(j)
                    pri.Item(j) = tmpPri
                End If
            Next
        Next


        'スタートタイムがかぶる出力をバッティングとして処理する為作成
        Dim conflictList As List(Of Integer) = New List(Of Integer)
        ' Each entry not yet dropped drops any later entry whose rectangle lies inside its own.
        ' The rectangle runs from the start minute over the scene's length. An entry that is
        ' already dropped cannot drop others.
        For i = 0 To output.Count - 1
            If Not (conflictList.IndexOf(output.Item(i)) <> -1) Then
                st0 = (Me.eventTimeLineList(output.Item(i)).startTimeHour * 60) + Me.eventTimeLineList(output.Item(i)).startTimeMin
                ed = st0 + (Me.eventTimeLineList(output.Item(i)).endTimeHour * 60) + Me.eventTimeLineList(output.Item(i)).endTimeMin
                Dim rec, rec2 As Rectangle
                rec = New Rectangle(st0, 0, ed - st0, 1)
                For j = i To output.Count - 1
                    If i <> j Then
                        If Not (conflictList.IndexOf(output.Item(j)) <> -1) Then
                            st1 = (Me.eventTimeLineList(output.Item(j)).startTimeHour * 60) + Me.eventTimeLineList(output.Item(j)).startTimeMin
                            ed = st1 + (Me.eventTimeLineList(output.Item(j)).endTimeHour * 60) + Me.eventTimeLineList(output.Item(j)).endTimeMin
                            rec2 = New Rectangle(st1, 0, ed - st1, 1)
                            ' Rectangle.Contains includes the edges. A kept span of 60 to 120
                            ' drops spans of 90 to 110 and of 60 to 120, but not 100 to 150, which
                            ' runs past 120.
                            If Not ((rec.Contains(rec2)) Or (rec.Equals(rec2))) Then
                                Continue For
                            End If
                            If conflictList.IndexOf(output.Item(j)) = -1 Then
                                conflictList.Add(output.Item(j))
                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' List.Remove drops the first occurrence of each index, which is enough because each index
        ' appears only once.
        For i = 0 To conflictList.Count - 1
            output.Remove(conflictList.Item(i))
        Next

        Return output

    End Function

    ''' <summary>
    ''' Returns the scene without time control that applies to findDate in area showArea, or -1. A
    ''' single-day calendar match wins at once. Next comes a date range without weekday flags, then
    ''' a range whose flag for that weekday is set; each is searched from the highest index down. If
    ''' no flagged range matches the weekday, ranges give nothing. Last, scenes with neither
    ''' calendar nor time control match by their weekday flag.
    ''' </summary>
    Public Function findNormalEventId(ByVal showArea As Integer, ByVal findDate As Date) As Integer
        'Check Entry Special Day
        Dim i As Integer
        Dim j As Integer
        Dim evl As EventTimeLine
        Dim areaSetting As Integer
        Dim year As Integer = findDate.Year
        Dim spFindEvl As Boolean = False

        Dim startDay, endDay As Integer
        Dim endDays As Date
        Dim nowDay As Date
        Dim remFlg As Boolean
        Dim existFlg As Boolean
        Dim output As Integer = -1

        remFlg = False
        existFlg = False
        Dim remIndex As Integer = -1
        Dim exiIndex As Integer = -1

        For i = Me.eventTimeLineList.Count - 1 To 0 Step -1
            evl = Me.eventTimeLineList(i)
            areaSetting = If(main.SetupWindow.isUseAreaSetting, evl.getAreaSetting, 255)
            If (areaSetting And (1 << showArea)) Then
                If Not ((evl.fUseCalender) And Not (evl.fUseTimeControl)) Then
                    Continue For
                End If
                If Not ((evl.startMonth = evl.endMonth) And (evl.startDay = evl.endDay)) Then   'For function same date
                    Continue For
                End If
                If Not ((findDate.Month = evl.startMonth + 1) And (findDate.Day = evl.startDay + 1)) Then
                    Continue For
                End If

                ' The loop runs from the last scene down, so the highest matching index is
                ' returned.
                Return i
            End If
        Next

        remFlg = False
        existFlg = False
        remIndex = -1
        exiIndex = -1

        Dim st, ed As Integer
        Dim remDay, remMonth As Integer
        Dim exiDay, exiMonth As Integer
        Dim remSt, remEd As Integer
        Dim exiSt, exiEd As Integer
        Dim fDayAcross As Boolean = False
        Dim fDayAcrossRem As Boolean = False
        Dim fDayAcrossExi As Boolean = False


        For i = Me.eventTimeLineList.Count - 1 To 0 Step -1
            evl = Me.eventTimeLineList(i)
            areaSetting = If(main.SetupWindow.isUseAreaSetting, evl.getAreaSetting, 255)
            If (areaSetting And (1 << showArea)) Then
                If Not ((evl.fUseCalender) And Not (evl.fUseTimeControl)) Then
                    Continue For
                End If
                If (evl.startMonth = evl.endMonth) And (evl.startDay = evl.endDay) Then   'For function same date
                    Continue For
                End If

                'day_spread_check_begin
                st = startDay
                remDay = evl.startDay
                remMonth = evl.startMonth
                remSt = remDay

                exiDay = evl.endDay
                exiMonth = evl.endMonth
                exiEd = exiDay

                If ((remMonth + 1 = 2) And (remSt + 1 = 29)) Then
                    If Not DateTime.IsLeapYear(year) Then
                        remSt = remDay - 1
                        st = remSt
                    End If
                End If

                If (exiMonth + 1 = 2) And (exiEd + 1 = 29) Then
                    If Not DateTime.IsLeapYear(year) Then
                        exiEd = exiDay - 1
                    End If
                End If

                'day_spread_check_end

                st = remSt
                ed = exiEd

                Dim stData As Date = New Date(year, evl.startMonth + 1, st + 1)
                Dim edData As Date = New Date(year, evl.endMonth + 1, ed + 1)
                If Not ((Date.Compare(findDate, stData) >= 0) And (Date.Compare(findDate, edData) <= 0)) Then
                    Continue For
                End If

                existFlg = True
                exiIndex = i

                Dim wFullFlg As Boolean = False

                For j = 0 To evl.week.Count - 1
                    If evl.week(j) Then
                        wFullFlg = True
                        Exit For
                    End If
                Next

                ' A range with no weekday flags applies on every day and ends the search. Flagged
                ' ranges are left to the next loop.
                If Not wFullFlg Then
                    fDayAcross = True
                    Exit For
                Else
                    evl = Nothing
                End If
            End If
        Next

        'Check full term week
        If Not fDayAcross Then
            For i = Me.eventTimeLineList.Count - 1 To 0 Step -1
                evl = Me.eventTimeLineList(i)
                areaSetting = If(main.SetupWindow.isUseAreaSetting, evl.getAreaSetting, 255)
                If (areaSetting And (1 << showArea)) Then
                    If Not ((evl.fUseCalender) And Not (evl.fUseTimeControl)) Then
                        Continue For
                    End If
                    If (evl.startMonth = evl.endMonth) And (evl.startDay = evl.endDay) Then   'For function same date
                        Continue For
                    End If

                    'day_spread_check_begin
                    st = startDay
                    remDay = evl.startDay
                    remMonth = evl.startMonth
                    remSt = remDay

                    exiDay = evl.endDay
                    exiMonth = evl.endMonth
                    exiEd = exiDay

                    If ((remMonth + 1 = 2) And (remSt + 1 = 29)) Then
                        If Not DateTime.IsLeapYear(year) Then
                            remSt = remDay - 1
                            st = remSt
                        End If
                    End If

                    If (exiMonth + 1 = 2) And (exiEd + 1 = 29) Then
                        If Not DateTime.IsLeapYear(year) Then
                            exiEd = exiDay - 1
                        End If
                    End If

                    'day_spread_check_end

                    st = remSt
                    ed = exiEd

                    Dim stData As Date = New Date(year, evl.startMonth + 1, st + 1)
                    Dim edData As Date = New Date(year, evl.endMonth + 1, ed + 1)
                    If Not ((Date.Compare(findDate, stData) >= 0) And (Date.Compare(findDate, edData) <= 0)) Then
                        Continue For
                    End If

                    existFlg = True
                    exiIndex = i

                    If evl.week(Me.DayOfWeekConvertTable(findDate.DayOfWeek)) Then
                        remFlg = True
                        remIndex = i
                        Exit For
                    Else
                        fDayAcrossExi = True
                        evl = Nothing
                    End If
                End If
            Next
        End If
        ' A weekday match (remIndex) comes first. Failing that, an all-week range from the first
        ' loop (exiIndex) is used. A range that covered the date only on other weekdays leaves -1.
        If existFlg Then
            If Not remFlg Then
                If Not fDayAcrossExi Then
                    If exiIndex <> -1 Then
                        output = exiIndex
                    End If
                End If
            Else
                If remIndex <> -1 Then
                    output = remIndex
                End If
            End If
        End If
        ' Fallback over scenes that use neither calendar nor time control. The loop runs upward
        ' and overwrites the result, so the highest matching index wins.
        If output = -1 Then
            For i = 0 To Me.eventTimeLineList.Count - 1
                evl = Me.eventTimeLineList(i)
                areaSetting = If(main.SetupWindow.isUseAreaSetting, evl.getAreaSetting, 255)
                If (areaSetting And (1 << showArea)) Then
                    If Not (Not (evl.fUseCalender) And Not (evl.fUseTimeControl)) Then
                        Continue For
                    End If

                    If evl.week(Me.DayOfWeekConvertTable(findDate.DayOfWeek)) Then
                        output = i
                    End If
                    evl = Nothing
                End If
            Next
        End If

        Return output
    End Function

    Public Sub updateEventTimeLineAreaSelectControlEnabled(ByVal areaMax As Integer)
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).updateAreaSettingControl(areaMax)
        Next
    End Sub

    ''' <summary>
    ''' Labels number the scenes from 1 in list order.
    ''' </summary>
    Public Sub updateEventNoLabel()
        Dim i As Integer
        For i = 0 To Me.eventTimeLineList.Count - 1
            Me.eventTimeLineList.Item(i).setEventNoLabel(i + 1)
        Next
    End Sub

    Private Sub CustomPanel2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustomPanel2.Resize

    End Sub

    Private Sub eventTimeLineCanvasBase_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles eventTimeLineCanvasBase.MouseDown
        'Frameの為値が反映されず一瞬白い所が掴めてしまう為
        Me.eventTimeLineCanvasBase.Select()
    End Sub

    Private Sub eventTimeLineCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles eventTimeLineCanvas.MouseDown
        'Frameの為値が反映されず一瞬白い所が掴めてしまう為
        Me.eventTimeLineCanvasBase.Select()
    End Sub

    ''' <summary>
    ''' On OK, the stored times are shifted for the new mode and the time display is redrawn; then a
    ''' confirmation dialog opens.
    ''' </summary>
    Private Sub DayAcrossSettingButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DayAcrossSettingButton.Click
        Using wnd As New DayAcrossSettingWindow
            wnd.setMain(Me.main)
            wnd.setMode(Me.dayAcrossMode)
            If wnd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.dayAcrossMode = wnd.getNewDayAcrossMode
                CreateDayAcrossScene(Me.dayAcrossMode)
                Me.SimulationControlPanel.updateTimeCode(getConsideringDayAcrossDisplayTimeNum(Me.simulateTotalCounter), Me.time_punc)
                My.Forms.OkDialog.setParameter("確認", "基点時間変更処理が完了しました。", 0)
                My.Forms.OkDialog.ShowDialog()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Shifts every object's start by 8 hours so that its displayed clock time stays the same under
    ''' the new mode: plus 8 hours for ZERO, minus 8 hours otherwise, wrapped into one day on the
    ''' 10-per-second scale. For example, switching to EIGHT turns a start at 06:00 into -2 hours
    ''' and then 22:00, which getConsideringDayAcrossDisplayTimeNum shows as 06:00 again. EndTime is
    ''' rebuilt from Duration without wrapping, and each row is re-sorted.
    ''' </summary>
    Private Sub CreateDayAcrossScene(ByVal mode)
        Dim f As Integer = Common.timeCodeStringToInteger("08:00:00.0", 10)
        Dim start As Integer
        Dim vtf As Integer
        Dim cot As Integer
        Dim j As Integer

        Dim i As Integer
        Dim findex As Integer

        If mode = Def.DayAcrossMode.ZERO Then
            start = f
        Else
            start = -f
        End If
        For i = 0 To eventTimeLineList.Count - 1
            For j = 0 To eventTimeLineList(i).eventObjectList.Count - 1
                With eventTimeLineList(i).eventObjectList(j)
                    vtf = .StartTime
                    vtf += start
                    If vtf < 0 Then
                        vtf = Common.timeCodeStringToInteger("24:00:00.0", 10) - Math.Abs(vtf)
                    ElseIf vtf > Common.timeCodeStringToInteger("24:00:00.0", 10) Then
                        vtf = vtf - Common.timeCodeStringToInteger("24:00:00.0", 10)
                    End If
                    ' A start landing exactly on 24:00 is not caught by the greater-than test
                    ' above, so it wraps to 0 here.
                    If vtf = Common.timeCodeStringToInteger("24:00:00.0", 10) Then
                        vtf = 0
                    End If
                    .StartTime = vtf
                    .EndTime = .StartTime + .Duration
                End With
            Next
            'Duration update = sort for carry
            eventTimeLineList(i).fSort = True   'Force sorting
            eventTimeLineList(i).sortEventObjectList()
        Next
        refreshAllTimeline(False)
    End Sub

    ''' <summary>
    ''' Converts an internal time to the displayed clock. Under EIGHT it adds 8 hours and wraps at
    ''' 24 h, so internal 0 shows as 08:00 and internal 18:00 shows as 02:00. In other modes the
    ''' value comes back unchanged.
    ''' </summary>
    Public Function getConsideringDayAcrossDisplayTimeNum(ByVal time) As Object
        Dim localTime As Integer = time

        If Me.dayAcrossMode = Def.DayAcrossMode.EIGHT Then
            ' Both bounds are computed at this editor's rate, so the shift is 8 hours whatever
            ' time_punc is.
            Dim startTime As Integer = Common.timeCodeStringToInteger("08:00:00.0", Me.time_punc)
            Dim endTime As Integer = Common.timeCodeStringToInteger("24:00:00.0", Me.time_punc)
            localTime += startTime
            If localTime >= endTime Then
                localTime = localTime - endTime
            End If
        End If

        Return localTime

    End Function

    ''' <summary>
    ''' Inverse of getConsideringDayAcrossDisplayTimeNum: under EIGHT it subtracts 8 hours and
    ''' wraps below 0, so displayed 02:00 becomes internal 18:00.
    ''' </summary>
    Public Function getConsideringDayAcrossTimeNum(ByVal time) As Object
        Dim localTime As Integer = time

        If Me.dayAcrossMode = Def.DayAcrossMode.EIGHT Then
            Dim startTime As Integer = Common.timeCodeStringToInteger("08:00:00.0", Me.time_punc)
            Dim endTime As Integer = Common.timeCodeStringToInteger("24:00:00.0", Me.time_punc)
            localTime -= startTime
            If localTime < 0 Then
                localTime = endTime - Math.Abs(localTime)
            End If
        End If

        Return localTime

    End Function
End Class
