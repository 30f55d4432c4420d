' Keeps two related views in one user control: a vertical stack of at most 50 timeline rows
' (RdmEventTimeLine) drawn on a scrolling canvas, and two grids that list the RDM devices held in
' main.RdmDeviceList for universe 1 and universe 2. The timeline rows share zoom and scroll state
' kept here (circleTime, ms_width, num_punc, drawGraphShape and graphScrollBar). That state is
' pushed into each row when the row is created, when the time pattern changes and on every
' refreshAllTimeline. Row order in eventTimeLineList defines each row's id, number label and
' vertical position, so every add, insert, remove and swap reassigns all three. The grid handlers
' all pick their grid and their device list through activeUnivList, which mirrors the selected
' tab. Edits made in the grids are written back to the shared RdmDeviceObject instances, so
' setMain and setTimePunc must run before the grids, the time pattern buttons or
' insertNewEventTimeLine are used.
Imports System.ComponentModel

Public Class RdmControl
    ''' <summary>
    ''' Column indexes of both device grids, in display order; MAX equals the column count (8).
    ''' Several handlers below use the literal indexes 1 to 7 for these same columns, so reordering
    ''' the enum means updating those literals too.
    ''' </summary>
    Public Enum CELLS
        NO = 0
        UID
        NAME
        DMX_START
        DMX_CH
        IN_TU_ADDR
        CONNECT_STATUS
        IN_TU_STATUS
        MAX
    End Enum

    ''' <summary>
    ''' Set only through setMain. Only refreshView and setActiveTimelineLabelText check it for
    ''' Nothing; every grid handler and insertNewEventTimeLine dereference it directly.
    ''' </summary>
    Public main As MainForm                                                         'メインフォーム
    Public ft As Font
    ''' <summary>
    ''' List order is the display order: the row at index n always gets id n, label n + 1 and top
    ''' position Height * n once any add, insert, remove or swap finishes.
    ''' </summary>
    Public eventTimeLineList As New List(Of RdmEventTimeLine)                       'イベントタイムラインオブジェクト
    Public timeline_start As Integer                                                'タイムライン開始時刻
    Public timeline_end As Integer                                                  'タイムライン終了時刻
    Public timeline_len As Integer
    ''' <summary>
    ''' Derived as circleTime / 360 by the time pattern handler; for example, a circleTime of 36000
    ''' gives 100.
    ''' </summary>
    Public ms_width As Double                                                       'グラフ表示ms/幅[px]
    Public time_punc As Integer                                                     'グラフ表示の時刻粒度[s]
    ''' <summary>
    ''' setTimePunc fixes this at 1, and it is passed to each new row through setNum_punc.
    ''' </summary>
    Public num_punc As Integer                                                      '最小時刻単位の粒度（timelinePunc/numPunc=最小時刻粒度）
    Public activeTimePatternButtonName As String
    ''' <summary>
    ''' Starts at 0, so the first time pattern that yields a nonzero value always counts as a change
    ''' and runs the full rescale.
    ''' </summary>
    Public circleTime As Integer                                                    'タイムラインの表示幅[ms]
    Public copyEventObjectList As New List(Of Object)                               '内部クリップボード
    ''' <summary>
    ''' Passed to the graph object of every newly created row; existing rows are not updated from
    ''' here.
    ''' </summary>
    Public drawGraphShape As Integer                                                '描画シェイプ種別   0:マット 1:ストローク 2:アウトライン
    Public copyDuration As Integer
    ''' <summary>
    ''' Holds the selected tab index. 0 selects the universe 1 grid and main.RdmDeviceList(0), 1
    ''' selects universe 2 and main.RdmDeviceList(1), and 2 is the tab on which
    ''' updateFixtureSelection does nothing.
    ''' </summary>
    Public activeUnivList As Integer

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ft = New Font("MS UI Gothic", 8)
    End Sub

    Protected Overrides Sub InitLayout()
        MyBase.InitLayout()
    End Sub

    Public Sub setMain(_main As MainForm)
        main = _main
    End Sub

    ''' <summary>
    ''' main may still be Nothing at this point; the chain below tolerates that because refreshView
    ''' skips main when it is unset and addNewEventTimeLine does not touch main.
    ''' </summary>
    Private Sub EventControl_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'ユーザコントロール生成直後はMainFormの中でコントロールの設定を同期処理しているため、この中から直接行う
        initEventCtrl()
    End Sub

    'RDMコントロール初期化
    Public Sub initRdmCtrl()
        ' Both grids are emptied first, so the device list and the timelines restart together;
        ' createRdmDataGridView refills the grids later.
        RdmUniv1DataGridView.Rows.Clear()
        RdmUniv2DataGridView.Rows.Clear()

        initEventCtrl()
    End Sub

    'イベントコントロール初期化
    Public Sub initEventCtrl()
        ' Checking the button raises CheckedChanged only if it was not already checked; in that
        ' case circleTime and ms_width are set before the list is cleared, so the fresh row
        ' created next picks up the new values.
        TimePatternButton_8.Checked = True
        ' List and canvas are cleared together so the single row added next lands at index 0 and
        ' position 0.
        eventTimeLineList.Clear()
        clearCanvasControl()
        addNewEventTimeLine()
        refreshView()
    End Sub

    '再生用のタイムラインボタンの値を引数通りに設定する
    Public Sub updateTimelineTimeView(ByVal setNum As Integer, ByVal max As Integer)
        ' Pushes a caller-supplied position and maximum to every row without touching
        ' graphScrollBar itself, so the rows and the control's own scroll bar can disagree until
        ' the next refreshAllTimeline.
        For n As Integer = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(n).setGraphScrollBarValue(setNum, max)
        Next
    End Sub

    '画面更新
    Public Sub refreshView()

        ' Lets this run before setMain, as it does during Load.
        If main Is Nothing = False Then
            main.refreshView()
        End If

        refreshAllTimeline()
    End Sub

    '各々の表示コントロールを更新する
    Public Sub refreshAllTimeline()
        ' Re-sends all shared zoom and scroll state before each redraw, so a row that missed an
        ' earlier update is corrected here.
        For n As Integer = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(n).setCircleTime(circleTime)
            eventTimeLineList(n).setMs_width(ms_width)
            eventTimeLineList(n).setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
            eventTimeLineList(n).updateContentsDrawFlag()
            eventTimeLineList(n).refreshView()
        Next
    End Sub

    ''' <summary>
    ''' Lighter than refreshAllTimeline: only the scroll position and maximum are pushed, with no
    ''' redraw.
    ''' </summary>
    Public Sub updateGraphScrollBarValue()
        For n As Integer = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(n).setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
        Next
    End Sub

    '指定した２つのシーンの表示順を入れ替える
    Public Sub swapEventTimeLine(ByVal numA As Integer, ByVal numB As Integer)
        ' dummy keeps the row that started at numA; its height also sets how far the view scrolls
        ' afterwards.
        Dim dummy As RdmEventTimeLine
        Dim scroll_y As Integer

        '表示順 numA -> numB
        dummy = eventTimeLineList(numA)
        eventTimeLineList(numA) = eventTimeLineList(numB)
        eventTimeLineList(numB) = dummy

        'シーンIDと表示位置を再設定
        For n As Integer = 0 To eventTimeLineList.Count - 1
            ' Every row gets its id and position reset, not just the two swapped ones, which keeps
            ' ids and positions tied to list order.
            With eventTimeLineList(n)
                .setId(n)
                .Location = New Point(0, .Height * n)
            End With
        Next

        '各々の表示コントロールを更新する
        refreshAllTimeline()

        'スクロールバーの移動
        scroll_y = IIf(numA > numB, dummy.Height, 0 - dummy.Height)
        ' Reading AutoScrollPosition gives negative offsets, but setting it expects positive ones,
        ' hence the negation. Example: Y reads -300 and rows are 50 high; numA > numB gives -(-300
        ' + 50) = 250, so the view scrolls up one row and follows the moved row, while numA < numB
        ' gives 350.
        rdmEventTimeLineCanvasBase.AutoScrollPosition = New Point(0 - rdmEventTimeLineCanvasBase.AutoScrollPosition.X, 0 - (rdmEventTimeLineCanvasBase.AutoScrollPosition.Y + scroll_y))
    End Sub

    '各々のシーンタイトルを個別更新する
    Public Sub updateEventNoLabel()
        ' Labels are 1-based while ids are 0-based.
        For n As Integer = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(n).setEventNoLabel(n + 1)
        Next
    End Sub

    Public Sub setActiveTimelineLabelText(ByVal str As String)
        If main Is Nothing = False Then
            main.activeTimelineLabel.Text = str
        End If
    End Sub

    Public Sub setEventObjectProperty(ByVal obj As RdmEventObject, ByVal index As Integer)

    End Sub

    'キャンバスコントロールをクリア
    Public Sub clearCanvasControl()

        ' Controls.Clear only detaches the rows from the canvas; eventTimeLineList is left as it
        ' is.
        rdmEventTimeLineCanvas.SuspendLayout()
        rdmEventTimeLineCanvas.Controls.Clear()
        rdmEventTimeLineCanvas.ResumeLayout()
    End Sub

    '新しいシーンを追加
    Public Function addNewEventTimeLine() As Boolean
        ' The row is built with the current count as its index so that it goes to the bottom, at y
        ' = Height * count.
        Dim index As Integer = eventTimeLineList.Count
        Dim newEventTimeLine As RdmEventTimeLine = New RdmEventTimeLine(Me, "NO TITLE", index)

        ' Hard cap of 50 rows; callers turn False into a dialog that quotes the same number.
        If eventTimeLineList.Count >= 50 Then
            Return False
        End If

        rdmEventTimeLineCanvas.SuspendLayout()
        With newEventTimeLine
            ' Full canvas width plus Left/Right anchoring lets the row stretch when the canvas is
            ' resized.
            .Size = New Size(rdmEventTimeLineCanvas.Width, newEventTimeLine.Height)
            .Location = New Point(0, newEventTimeLine.Height * index)
            .Anchor = (AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top)

            .setCtrlMode(0)   'コントロールモードの設定   0:スケジュール 1:キュー
            .setMs_width(ms_width)
            .setNum_punc(num_punc)
            .setCircleTime(circleTime)
            .setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)

            .eventTimeLineGraphObject.setDrawGraphShape(drawGraphShape)
            ' Gives the graph object a back-reference to the row that owns it.
            .eventTimeLineGraphObject.eventTimeLine = newEventTimeLine
        End With
        rdmEventTimeLineCanvas.Controls.Add(newEventTimeLine)
        rdmEventTimeLineCanvas.ResumeLayout()

        ' Added to the list only after the layout is set up, so the index used for its position
        ' equals its list position.
        eventTimeLineList.Add(newEventTimeLine)

        '全体サイズ更新
        rdmEventTimeLineCanvas.Size = New Size(rdmEventTimeLineCanvas.Width, newEventTimeLine.Height * eventTimeLineList.Count)
        rdmEventTimeLineCanvas.Refresh()

        updateEventCtrlButton()
        ' Renumbers every label even though only the new last row needs it.
        updateEventNoLabel()

        Return True
    End Function

    '削除ボタンの使用可能状態を更新する
    Private Sub updateEventCtrlButton()
        ' Removing is allowed only while more than one row exists, which matches the loop in
        ' RemoveEventButton_Click that never deletes the last row.
        Dim flag As Boolean = IIf(eventTimeLineList.Count > 1, True, False)
        RemoveEventButton.Enabled = flag
    End Sub

    '時間パターンボタンのチェックが変わった時
    Private Sub TimePatternButton_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles _
                                                    TimePatternButton_11.CheckedChanged, _
                                                    TimePatternButton_10.CheckedChanged, _
                                                    TimePatternButton_9.CheckedChanged, _
                                                    TimePatternButton_8.CheckedChanged, _
                                                    TimePatternButton_7.CheckedChanged, _
                                                    TimePatternButton_6.CheckedChanged, _
                                                    TimePatternButton_5.CheckedChanged, _
                                                    TimePatternButton_4.CheckedChanged, _
                                                    TimePatternButton_3.CheckedChanged, _
                                                    TimePatternButton_2.CheckedChanged, _
                                                    TimePatternButton_1.CheckedChanged, _
                                                    TimePatternButton_0.CheckedChanged

        ' One handler serves all twelve buttons; the pattern number comes from the name suffix,
        ' for example TimePatternButton_8 gives 8.
        Dim btnName As String = DirectCast(sender, RadioButton).Name
        Dim tmp_circleTime As Integer       '表示時間
        Dim newCircleTime As Integer
        Dim mode As Integer                 '時間パターンの識別子
        Dim tmp_cnt As Integer
        Dim setNum As Integer

        mode = CInt(btnName.Split("_"c)(1))
        ' A button whose pattern already matches circleTime, such as the one being unchecked,
        ' fails the inequality below and changes nothing.
        tmp_circleTime = circleTime
        newCircleTime = Common.getCircleTime(mode, time_punc)

        If tmp_circleTime <> newCircleTime Then
            ' The active button name is recorded only when the view width actually changes.
            activeTimePatternButtonName = DirectCast(sender, RadioButton).Name
            circleTime = newCircleTime
            ' Example: a newCircleTime of 36000 gives an ms_width of 100.
            ms_width = newCircleTime / 360

            'スクロールバーの調整
            '   それまでのスクロールバーの位置を表示する時間に変換する
            setNum = graphScrollBar.Value * (tmp_circleTime / 4) / (newCircleTime / 4)

            '   最大値を修正
            graphScrollBar.Maximum = (timeline_end - newCircleTime) / (newCircleTime / 4)

            '   スクロールバーの最大数を超えないようにする
            graphScrollBar.Value = IIf(graphScrollBar.Maximum < setNum, graphScrollBar.Maximum, setNum)

            ' Value and Maximum above are counted in steps of a quarter of the visible width.
            ' setNum rescales the old step so the same start time stays in view: value 8 with old
            ' 60000 and new 120000 gives 8 * 15000 / 30000 = 4. Maximum is the number of quarter
            ' steps left until the view's end reaches timeline_end (for example, (1000 - 100) / 25
            ' = 36), and Value is clamped to it. Both results are rounded when converted to
            ' Integer.
            graphScrollBar.SmallChange = 1
            ' With both changes set to 1, each click or page action moves one quarter view.
            graphScrollBar.LargeChange = 1
            graphScrollBar.Refresh()

            ' Rows get the new zoom and the clamped scroll value before refreshView redraws them.
            For tmp_cnt = 0 To eventTimeLineList.Count - 1
                Dim obj As RdmEventTimeLine = eventTimeLineList(tmp_cnt)

                obj.setCircleTime(Common.getCircleTime(mode, time_punc))
                obj.setMs_width(ms_width)
                obj.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
            Next

            '画面更新
            refreshView()
        End If


    End Sub

    '表示時間の粒度を設定する
    Public Sub setTimePunc(ByVal punc As Integer)
        ' timeline_end is the time code of the last sub-second unit of the day; for example, a
        ' punc of 30 builds "23:59:59:29". The timeline always starts at 0.
        time_punc = punc
        timeline_start = 0
        timeline_end = Common.timeCodeStringToInteger("23:59:59:" & (time_punc - 1), time_punc)
        timeline_len = timeline_end - timeline_start
        num_punc = 1
    End Sub

    '新規ボタン
    Private Sub AddEventButton_Click(sender As System.Object, e As System.EventArgs) Handles AddEventButton.Click

        ' The dialog text quotes the same limit of 50 that addNewEventTimeLine enforces.
        If addNewEventTimeLine() = False Then
            Common.showOkDialog("", "設定可能な最大数[" & 50 & "]を超えています。")
        End If
    End Sub

    '削除ボタン
    Private Sub RemoveEventButton_Click(sender As System.Object, e As System.EventArgs) Handles RemoveEventButton.Click
        ' Walks from the end so that removing index cnt never shifts rows not yet visited. It
        ' stops once a single row is left, so at least one row always survives: with 3 rows all
        ' checked, rows 2 and 1 go and row 0 stays.
        Dim remlist As Boolean = False
        Dim cnt As Integer
        Dim checkCount As Integer = 0
        Dim errorString As String = ""

        cnt = eventTimeLineList.Count - 1
        Do While cnt >= 0
            If eventTimeLineList(cnt).isCheck = True Then
                If eventTimeLineList.Count <= 1 Then
                    Exit Do
                End If

                ' removeEventTimeLine already updates the canvas height, the labels and the remove
                ' button; only ids and positions are left to fix here.
                removeEventTimeLine(cnt)

                remlist = True
            End If

            cnt = cnt - 1
        Loop

        ' The canvas is rebuilt from the list so that every remaining row gets id = index and
        ' position = Height * index.
        If remlist Then

            'コントロールのクリア
            rdmEventTimeLineCanvas.SuspendLayout()
            rdmEventTimeLineCanvas.Controls.Clear()

            '再度追加
            For cnt = 0 To eventTimeLineList.Count - 1
                With eventTimeLineList(cnt)
                    .setId(cnt)
                    .Location = New Point(0, .Height * cnt)
                    rdmEventTimeLineCanvas.Controls.Add(eventTimeLineList(cnt))
                End With
            Next

            rdmEventTimeLineCanvas.ResumeLayout()
        End If
    End Sub

    '選択クリアボタン
    Private Sub clearSelectButton_Click(sender As System.Object, e As System.EventArgs) Handles clearSelectButton.Click

        ' Clears only the checkboxes; nothing else about the rows changes.
        For n As Integer = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(n).selectCheckBox.Checked = False
        Next
    End Sub

    'コピーボタン
    Private Sub CopyEventButton_Click(sender As System.Object, e As System.EventArgs) Handles CopyEventButton.Click
        ' With exactly one checked row, a duplicate goes right after it. With no checked row,
        ' nothing is copied and only the labels are renumbered.
        Dim n As Integer
        Dim errorString As String = ""
        Dim checkCount As Integer = 0
        Dim newEventObj As RdmEventTimeLine

        '「コピー」にチェックとなるシーンが1つのみでない時はエラーとする
        For n = 0 To eventTimeLineList.Count - 1
            Dim obj As RdmEventTimeLine = eventTimeLineList(n)

            If obj.isCheck Then
                checkCount += 1
            End If

        Next

        ' More than one checked row is refused before anything is inserted.
        If checkCount > 1 Then
            Common.showOkDialog("", "複数のシーンにチェックが入っています。コピーは1つのみ可能です。")
            Return
        End If

        '全てのシーンについて確認する
        For n = 0 To eventTimeLineList.Count - 1
            Dim obj As RdmEventTimeLine = eventTimeLineList(n)

            'シーンオブジェクトにチェックが入っている時
            If obj.isCheck Then

                '後ろに同じシーンを追加
                If insertNewEventTimeLine(n + 1) = False Then
                    Common.showOkDialog("", "登録可能な最大数[" & 50 & "]を超えてしまうためコピーできませんでした。")
                    Return
                End If

                '新たに追加されたシーンの位置
                Dim new_index As Integer = n + 1

                ' The insert happened after the source row, so the source stays at n and its copy
                ' sits at n + 1.
                newEventObj = eventTimeLineList(new_index)
                newEventObj.setTitle(obj.myTitle & "_copy")

                'シーンをコピー
                newEventObj.copy(eventTimeLineList(n))
                newEventObj.refreshView()

                ' Stops after the single checked row; the copy at n + 1 is not examined.
                Exit For
            End If
        Next

        '各々の表示コントロールシーン番号を更新する
        updateEventNoLabel()

    End Sub

    '指定した位置に新しいシーンを追加
    Public Function insertNewEventTimeLine(ByVal addIndex As Integer) As Boolean
        ' Same setup as addNewEventTimeLine, but the row goes at any index and later rows are
        ' shifted.
        Dim newEventTimeline As RdmEventTimeLine = New RdmEventTimeLine(Me, "NO TITLE", addIndex)
        Dim n As Integer

        If eventTimeLineList.Count >= 50 Then
            Return False
        End If

        rdmEventTimeLineCanvas.SuspendLayout()
        With newEventTimeline
            .Size = New Size(rdmEventTimeLineCanvas.Width, newEventTimeline.Height)
            .Location = New Point(0, newEventTimeline.Height * addIndex)
            .Anchor = (AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top)

            .setCtrlMode(0)   'コントロールモードの設定   0:スケジュール 1:キュー
            .setMs_width(ms_width)
            .setNum_punc(num_punc)
            .setCircleTime(circleTime)
            .setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)

            .eventTimeLineGraphObject.setDrawGraphShape(drawGraphShape)
            .eventTimeLineGraphObject.eventTimeLine = newEventTimeline
        End With
        ' Control order on the canvas does not matter, because every row gets an explicit Location
        ' below. The next steps also require main to be set, since main.SetupWindow is called
        ' without a check.
        rdmEventTimeLineCanvas.Controls.Add(newEventTimeline)
        ' Inserting shifts every later row up one index; the loop further down re-ids and
        ' repositions all of them.
        eventTimeLineList.Insert(addIndex, newEventTimeline)

        'セットアップデバイスのシーン名変更
        main.SetupWindow.insertSceneName(addIndex, newEventTimeline.Name)

        '全体サイズ更新
        rdmEventTimeLineCanvas.Size = New Size(rdmEventTimeLineCanvas.Width, newEventTimeline.Height * eventTimeLineList.Count)

        updateEventCtrlButton()

        ' Positions use the new row's height for every row, which assumes all rows have the same
        ' height.
        For n = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(n).setId(n)
            eventTimeLineList(n).Location = New Point(0, newEventTimeline.Height * n)
        Next

        rdmEventTimeLineCanvas.ResumeLayout()
        rdmEventTimeLineCanvas.Refresh()
        Return True
    End Function

    '対象のシーンを削除
    Private Sub removeEventTimeLine(ByVal index As Integer)
        ' Detaches the row from the canvas and the list, then disposes it. Ids are not reassigned
        ' here; the caller rebuilds them.
        Dim obj As RdmEventTimeLine
        Dim height As Integer

        obj = eventTimeLineList(index)
        ' The height is read before Dispose so the canvas can still be resized from it afterwards.
        height = obj.Height

        'コントロールの削除
        rdmEventTimeLineCanvas.SuspendLayout()
        rdmEventTimeLineCanvas.Controls.Remove(obj)
        rdmEventTimeLineCanvas.ResumeLayout()

        eventTimeLineList.Remove(obj)
        ' Dispose comes only after the row has left both the canvas and the list.
        obj.Dispose()

        '全体サイズ更新
        rdmEventTimeLineCanvas.Size = New Size(rdmEventTimeLineCanvas.Width, height * eventTimeLineList.Count)

        rdmEventTimeLineCanvas.Refresh()

        '各々の表示コントロールシーン番号を更新する
        updateEventNoLabel()

        updateEventCtrlButton()
    End Sub

    'キャンバスコントロールの位置が変わった時は表示を更新する
    Private Sub eventTimeLineCanvasBase_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs) Handles rdmEventTimeLineCanvasBase.Scroll
        ' Only vertical scrolling is applied explicitly, using the new value as the offset;
        ' horizontal events fall through to the redraw alone.
        If e.ScrollOrientation = ScrollOrientation.VerticalScroll Then
            rdmEventTimeLineCanvasBase.AutoScrollPosition = New Point(0, e.NewValue)
        End If

        ' Draw flags are recomputed before redrawing, because which rows are visible changes with
        ' the scroll position.
        updateContensDrawFlag()
        refreshView()
    End Sub

    'タイムラインコントロール描画更新チェック
    Public Sub updateContensDrawFlag()
        ' Asks every row to re-evaluate its draw flag; the rows decide this themselves.
        For n As Integer = 0 To eventTimeLineList.Count - 1
            eventTimeLineList(n).updateContentsDrawFlag()
        Next
    End Sub

    ''' <summary>
    ''' The RDM control panel on the main form is hidden only on tab 2. Switching tabs clears both
    ''' grid selections and the canvas selection (index -1), so no stale selection links a grid to a
    ''' graphic object.
    ''' </summary>
    Private Sub RdmTabControl_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles RdmTabControl.SelectedIndexChanged
        main.switchRdmControlPanelVisible(IIf(RdmTabControl.SelectedIndex = 2, False, True))
        activeUnivList = RdmTabControl.SelectedIndex
        RdmUniv1DataGridView.ClearSelection()
        RdmUniv2DataGridView.ClearSelection()

        'グラフィックオブジェクトの選択解除
        main.rdmCanvasClickObjectArrayIndex = -1
        main.itemCanvas.Refresh()
    End Sub

    'DMXスタートアドレスを返す。未選択の場合は-1を返す
    Public Function getSelectFixtureDmxAddr() As Integer
        ' Returns the DMX_START cell (index 3) of the current row of the active grid. It returns
        ' -1 when the grid has no selected cell, and also for any activeUnivList other than 0 or
        ' 1, because row then stays Nothing.
        Dim result As Integer = -1
        Dim row As DataGridViewRow = Nothing

        If activeUnivList = 0 Then
            If RdmUniv1DataGridView.GetCellCount(DataGridViewElementStates.Selected) = 0 Then
                Return -1
            End If
            row = RdmUniv1DataGridView.CurrentRow
        ElseIf activeUnivList = 1 Then
            If RdmUniv2DataGridView.GetCellCount(DataGridViewElementStates.Selected) = 0 Then
                Return -1
            End If
            row = RdmUniv2DataGridView.CurrentRow
        End If

        If row Is Nothing Then
            Return result
        End If

        ' The cell value is converted to Integer implicitly.
        result = row.Cells(3).Value
        Return result
    End Function

    '使用ch数を返す。未選択の場合は-1を返す
    Public Function getSelectFixtureDmxAddrSize() As Integer
        ' Same lookup as getSelectFixtureDmxAddr but reads DMX_CH (index 4), the footprint; it
        ' returns -1 in the same cases.
        Dim result As Integer = -1
        Dim row As DataGridViewRow = Nothing

        If activeUnivList = 0 Then
            If RdmUniv1DataGridView.GetCellCount(DataGridViewElementStates.Selected) = 0 Then
                Return -1
            End If
            row = RdmUniv1DataGridView.CurrentRow
        ElseIf activeUnivList = 1 Then
            If RdmUniv2DataGridView.GetCellCount(DataGridViewElementStates.Selected) = 0 Then
                Return -1
            End If
            row = RdmUniv2DataGridView.CurrentRow
        End If

        If row Is Nothing Then
            Return result
        End If

        result = row.Cells(4).Value
        Return result
    End Function

    '画面中の選択オブジェクトに連動してリストの選択項目を更新する
    Public Sub updateFixtureSelection(obj As setupObject)
        ' No grid corresponds to tab 2 or above.
        If activeUnivList >= 2 Then
            Return
        End If

        If obj Is Nothing Then
            Return
        End If

        Dim targetDataGridView As DataGridView

        If activeUnivList = 0 Then
            targetDataGridView = RdmUniv1DataGridView
        Else
            targetDataGridView = RdmUniv2DataGridView
        End If

        Dim dmxAddr As Integer
        Dim dmxSize As Integer
        Dim n As Integer

        With targetDataGridView
            ' The SelectionChanged handler is detached during the programmatic selection so it
            ' does not redraw itemPanel and reset the canvas index for every cell selected; it is
            ' reattached afterwards.
            RemoveHandler .SelectionChanged, AddressOf RdmUnivDataGridView_SelectionChanged

            .ClearSelection()
            For n = 0 To .Rows.Count - 1
                ' The grid shows a 1-based DMX start while addrIndex is compared as 0-based: a
                ' start of 1 becomes 0.
                dmxAddr = Integer.Parse(.Rows(n).Cells(3).Value) - 1
                dmxSize = Integer.Parse(.Rows(n).Cells(4).Value)
                ' A row matches only if both its start address and its footprint agree with the
                ' object. Every matching row gets selected, not just the first.
                If dmxAddr = obj.addrIndex And _
                   dmxSize = main.setupObjectChannelNums(obj.itemId) Then

                    ' Only the DMX_START cell is selected, which is enough for the selected-cell
                    ' count checks in the getters above.
                    .Rows(n).Cells(3).Selected = True
                    main.rdmCanvasClickObjectArrayIndex = -1
                    main.itemCanvas.Refresh()
                End If
            Next
            AddHandler .SelectionChanged, AddressOf RdmUnivDataGridView_SelectionChanged
        End With
    End Sub

    'デバイスリストの表示を更新する
    Public Sub updateRdmDataGridView()
        ' Refreshes the label, TU address, status text and color of existing rows in place by
        ' matching the UID cell against each device. No rows are added or removed, and a row with
        ' no matching device keeps its old values. Both universes are always processed, so
        ' main.RdmDeviceList needs at least two lists.
        Dim dgv As DataGridView
        Dim device As RdmDeviceObject
        Dim uidString As String
        Dim rowMax As Integer
        Dim index As Integer

        'ユニバース1
        dgv = RdmUniv1DataGridView
        For i = 0 To RdmUniv1DataGridView.Rows.Count - 1
            uidString = RdmUniv1DataGridView.Rows(i).Cells(1).Value
            For k = 0 To main.RdmDeviceList(0).Count - 1
                device = main.RdmDeviceList(0)(k)
                If device.equialUid(uidString) Then
                    dgv.Rows.Item(i).Cells(2).Value = device.DeviceLabel
                    dgv.Rows.Item(i).Cells(5).Value = device.InTuAddress
                    dgv.Rows.Item(i).Cells(6).Value = device.getConnectStatusString
                    dgv.Rows.Item(i).Cells(7).Value = device.getInTuStatusString
                    dgv.Rows.Item(i).DefaultCellStyle.BackColor = SystemColors.Control
                    ' The base color is reset first, so a row goes back to the control color once
                    ' its device leaves ConnectStatus 128.
                    If device.ConnectStatus = 128 Then
                        dgv.Rows.Item(i).DefaultCellStyle.BackColor = Color.Yellow
                    End If
                End If
            Next
        Next
        dgv = Nothing

        'ユニバース2
        dgv = RdmUniv2DataGridView
        For i = 0 To dgv.Rows.Count - 1
            uidString = dgv.Rows(i).Cells(1).Value
            For k = 0 To main.RdmDeviceList(1).Count - 1
                device = main.RdmDeviceList(1)(k)
                If device.equialUid(uidString) Then
                    dgv.Rows.Item(i).Cells(2).Value = device.DeviceLabel
                    dgv.Rows.Item(i).Cells(5).Value = device.InTuAddress
                    dgv.Rows.Item(i).Cells(6).Value = device.getConnectStatusString
                    dgv.Rows.Item(i).Cells(7).Value = device.getInTuStatusString
                    dgv.Rows.Item(i).DefaultCellStyle.BackColor = SystemColors.Control
                    If device.ConnectStatus = 128 Then
                        dgv.Rows.Item(i).DefaultCellStyle.BackColor = Color.Yellow
                    End If
                End If
            Next
        Next
        dgv = Nothing
    End Sub

    ''' <summary>
    ''' Lets a worker thread marshal createRdmDataGridView onto the UI thread.
    ''' </summary>
    Public Delegate Sub createRdmDataGridViewDelegate()

    'デバイスリストの表示を作成する
    Public Sub createRdmDataGridView()
        Dim i As Integer
        Dim dgv As DataGridView
        Dim j As Integer
        Dim device As RdmDeviceObject

        ' Off the UI thread, the method re-posts itself through BeginInvoke and returns. If main
        ' is closing, the off-thread call does nothing at all.
        If InvokeRequired Then
            If main.isFormClosing = False Then
                'UIスレッドに処理を依頼する
                BeginInvoke(New createRdmDataGridViewDelegate(AddressOf Me.createRdmDataGridView))
                Return
            End If
        Else
            ' Full rebuild: both grids are emptied, then list index 0 fills the universe 1 grid
            ' and every later index fills the universe 2 grid.
            RdmUniv1DataGridView.Rows.Clear()
            RdmUniv2DataGridView.Rows.Clear()

            For i = 0 To main.RdmDeviceList.Count - 1
                If i = 0 Then
                    dgv = RdmUniv1DataGridView
                Else
                    dgv = RdmUniv2DataGridView
                End If
                j = 0
                With dgv
                    ' The grid stays hidden while rows are added so it does not repaint once per
                    ' row.
                    .Visible = False
                    For Each device In main.RdmDeviceList(i)
                        .Rows.Add()
                        Dim idx As Integer = .Rows.Count - 1

                        ' NO is a 1-based running count within each universe. IN_TU_ADDR is the
                        ' only cell left editable; all others are read-only.
                        .Rows.Item(idx).Cells(CELLS.NO).Value = j + 1
                        .Rows.Item(idx).Cells(CELLS.NO).ReadOnly = True
                        .Rows.Item(idx).Cells(CELLS.UID).Value = device.getUidString(True)
                        .Rows.Item(idx).Cells(CELLS.UID).ReadOnly = True
                        .Rows.Item(idx).Cells(CELLS.NAME).Value = device.DeviceLabel
                        .Rows.Item(idx).Cells(CELLS.NAME).ReadOnly = True
                        .Rows.Item(idx).Cells(CELLS.DMX_START).Value = device.DmxStartAddress
                        .Rows.Item(idx).Cells(CELLS.DMX_START).ReadOnly = True
                        .Rows.Item(idx).Cells(CELLS.DMX_CH).Value = device.DmxFootprint
                        .Rows.Item(idx).Cells(CELLS.DMX_CH).ReadOnly = True
                        .Rows.Item(idx).Cells(CELLS.IN_TU_ADDR).Value = device.InTuAddress
                        .Rows.Item(idx).Cells(CELLS.IN_TU_ADDR).ReadOnly = False
                        .Rows.Item(idx).Cells(CELLS.CONNECT_STATUS).Value = device.getConnectStatusString
                        .Rows.Item(idx).Cells(CELLS.CONNECT_STATUS).ReadOnly = True
                        .Rows.Item(idx).Cells(CELLS.IN_TU_STATUS).Value = device.getInTuStatusString
                        .Rows.Item(idx).Cells(CELLS.IN_TU_STATUS).ReadOnly = True

                        dgv.Rows.Item(idx).DefaultCellStyle.BackColor = SystemColors.Control
                        If device.ConnectStatus = 128 Then
                            dgv.Rows.Item(idx).DefaultCellStyle.BackColor = Color.Yellow
                        End If

                        j = j + 1
                    Next
                    .Visible = True
                End With
                dgv = Nothing

            Next
        End If
    End Sub

    '描画デバイスリストソート
    Private Sub RdmUnivDataGridView_Sorted(sender As Object, e As EventArgs) Handles RdmUniv1DataGridView.Sorted, RdmUniv2DataGridView.Sorted
        Dim rdmDeviceDataGridView As DataGridView
        Dim i As Integer

        rdmDeviceDataGridView = DirectCast(sender, DataGridView)

        With rdmDeviceDataGridView
            .ClearSelection()

            For i = 0 To .Rows.Count - 1
                .Rows.Item(i).Cells(CELLS.NO).Value = i + 1
            Next
        End With

    End Sub

    ''' <summary>
    ''' The grid reuses one editing text box across cells, so removing the handler before adding it
    ''' keeps exactly one KeyPress subscription.
    ''' </summary>
    Private Sub DataGridView_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles RdmUniv1DataGridView.EditingControlShowing, RdmUniv2DataGridView.EditingControlShowing
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim dgv As DataGridView = CType(sender, DataGridView)
            Dim tb As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
            AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress

        End If
    End Sub

    ''' <summary>
    ''' Rejects every key other than '0' to '9' and backspace by marking it handled.
    ''' </summary>
    Private Sub DataGridViewTextBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        '「0」～「9」と、バックスペースのみ入力可とする
        If ("0"c > e.KeyChar Or e.KeyChar > "9"c) And _
           e.KeyChar <> vbBack Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only IN_TU_ADDR edits are checked. The trimmed text must parse as an Integer from 0 to
    ''' &amp;H400 (1024). On a bad value, only a dialog is shown and e.Cancel is not set; the
    ''' CellValidated handler then writes the device's stored address back into the cell.
    ''' </summary>
    Private Sub RdmUnivDataGridView_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles RdmUniv1DataGridView.CellValidating, RdmUniv2DataGridView.CellValidating
        Dim rowIndex As Integer
        Dim columnIndex As Integer
        Dim dgv As DataGridView
        Dim foundIndex As Integer
        Dim deviceList As List(Of RdmDeviceObject)
        Dim deviceUid As String
        Dim isError As Boolean

        dgv = DirectCast(sender, DataGridView)

        '現在編集中の入力する値を持っているCellを取得する
        rowIndex = dgv.CurrentCell.RowIndex
        ' The cell is located through CurrentCell rather than through the event arguments.
        columnIndex = dgv.CurrentCell.ColumnIndex

        deviceList = main.RdmDeviceList(activeUnivList)
        deviceUid = CStr(e.FormattedValue).Trim

        isError = False

        If columnIndex = CELLS.IN_TU_ADDR Then

            Dim input As Integer
            If Integer.TryParse(deviceUid, input) Then
                If input < 0 Or input > &H400 Then
                    isError = True
                End If
            Else
                isError = True
            End If

            If isError Then
                Common.showOkDialog("", "入力された値が不正です。" & vbNewLine & "入力T/Uは0～1024で入力して下さい。")
            Else

                For i = 0 To deviceList.Count - 1
                    ' The device is found by comparing each device against the row's UID cell;
                    ' foundIndex stays 0 when no device matches.
                    If deviceList(i).equialUid(dgv.Rows(rowIndex).Cells(CELLS.UID).Value) Then
                        foundIndex = i
                        Exit For
                    End If
                Next

                ' A device whose SensorCount is 0 may only hold address 0; any other value is
                ' refused with a dialog and not stored.
                If main.RdmDeviceList(activeUnivList)(foundIndex).SensorCount = 0 And input <> 0 Then
                    Common.showOkDialog("", "センサ機能が無いデバイスにTUアドレスは設定出来ません。")
                Else
                    ' Passed the 0 to 1024 range check above, so the value fits in UShort.
                    Dim addr As UShort = input
                    main.RdmDeviceList(activeUnivList)(foundIndex).InTuAddress = addr
                End If
            End If
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Runs after validation and always overwrites the edited cell with the device's InTuAddress. A
    ''' refused input therefore reverts, and an accepted one is shown as the stored number.
    ''' </summary>
    Private Sub RdmUnivDataGridView_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles RdmUniv1DataGridView.CellValidated, RdmUniv2DataGridView.CellValidated
        Dim rowIndex As Integer
        Dim columnIndex As Integer
        Dim dgv As DataGridView
        Dim i As Integer
        Dim foundIndex As Integer
        Dim deviceList As List(Of RdmDeviceObject)
        Dim isError As Boolean

        dgv = DirectCast(sender, DataGridView)

        '現在編集中の入力する値を持っているCellを取得する
        rowIndex = dgv.CurrentCell.RowIndex
        columnIndex = dgv.CurrentCell.ColumnIndex

        deviceList = main.RdmDeviceList(activeUnivList)

        isError = False

        If columnIndex = CELLS.IN_TU_ADDR Then
            For i = 0 To deviceList.Count - 1
                If deviceList(i).equialUid(dgv.Rows(rowIndex).Cells(CELLS.UID).Value) Then
                    foundIndex = i
                    Exit For
                End If
            Next

            dgv.Rows(rowIndex).Cells(columnIndex).Value = deviceList(foundIndex).InTuAddress

        End If

    End Sub

    ''' <summary>
    ''' Any grid selection change redraws the item panel and drops the canvas click selection, so
    ''' the grid and the canvas do not both show a selection.
    ''' </summary>
    Private Sub RdmUnivDataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles RdmUniv1DataGridView.SelectionChanged, RdmUniv2DataGridView.SelectionChanged

        'グラフィックオブジェクトの再描画依頼
        main.itemPanel.Refresh()
        main.rdmCanvasClickObjectArrayIndex = -1
    End Sub

    ''' <summary>
    ''' Enables the menu items for the device in the current row of the active grid. With no devices
    ''' in the active list, all four items are disabled.
    ''' </summary>
    Private Sub RdmDataGridViewContextMenuStrip_Opened(sender As Object, e As EventArgs) Handles RdmDataGridViewContextMenuStrip.Opened
        Dim dmxAddr As Integer
        Dim dgv As DataGridView
        Dim isChangableUid As Boolean
        Dim isReserveDeleteCH As Boolean
        Dim isConnected As Boolean
        Dim index As Integer
        Dim n As Integer
        Dim ctrlFlag As Boolean

        If activeUnivList = 0 Then
            dgv = RdmUniv1DataGridView
        Else
            dgv = RdmUniv2DataGridView
        End If

        ' UID change is offered only when Ctrl is held at the moment the menu opens.
        ctrlFlag = (Control.ModifierKeys And Keys.Control) = Keys.Control

        If main.RdmDeviceList(activeUnivList).Count = 0 Then
            RdmDataGridViewContextMenuStrip_DeviceDelete.Enabled = False
            RdmDataGridViewContextMenuStrip_DeviceDeleteCancel.Enabled = False
            RdmDataGridViewContextMenuStrip_ChangeUID.Enabled = False
            RdmDataGridViewContextMenuStrip_ChangeUIDCancel.Enabled = False
            Return
        End If

        For n = 0 To main.RdmDeviceList(activeUnivList).Count - 1
            If main.RdmDeviceList(activeUnivList)(n).equialUid(dgv.Rows(dgv.CurrentCell.RowIndex).Cells(1).Value) Then
                index = n
                Exit For
            End If
        Next

        ' ConnectStatus 0 counts as connected here. Delete is offered only for devices that are
        ' not connected and not already marked; the two cancel items follow fDelete and
        ' fChangeUid.
        isConnected = IIf(main.RdmDeviceList(activeUnivList)(index).ConnectStatus = 0, True, False)
        isReserveDeleteCH = main.RdmDeviceList(activeUnivList)(index).fDelete
        isChangableUid = main.RdmDeviceList(activeUnivList)(index).fChangeUid

        RdmDataGridViewContextMenuStrip_DeviceDelete.Enabled = Not isConnected And Not isReserveDeleteCH
        RdmDataGridViewContextMenuStrip_DeviceDeleteCancel.Enabled = isReserveDeleteCH
        RdmDataGridViewContextMenuStrip_ChangeUID.Enabled = ctrlFlag
        RdmDataGridViewContextMenuStrip_ChangeUIDCancel.Enabled = isChangableUid

    End Sub

    ''' <summary>
    ''' Marks for deletion rather than removing anything: every device in the active list with the
    ''' same UID string gets fDelete, and every row whose UID cell contains that string turns red.
    ''' </summary>
    Private Sub RdmDataGridViewContextMenuStrip_DeviceDelete_Click(sender As Object, e As EventArgs) Handles RdmDataGridViewContextMenuStrip_DeviceDelete.Click
        Dim dgv As DataGridView
        Dim n As Integer
        Dim device As RdmDeviceObject
        Dim uidString As String
        Dim index As Integer
        Dim d As RdmDeviceObject
        Dim row As DataGridViewRow

        If activeUnivList = 0 Then
            dgv = RdmUniv1DataGridView
        Else
            dgv = RdmUniv2DataGridView
        End If


        For n = 0 To main.RdmDeviceList(activeUnivList).Count - 1
            If main.RdmDeviceList(activeUnivList)(n).equialUid(dgv.Rows(dgv.CurrentCell.RowIndex).Cells(1).Value) Then
                index = n
                Exit For
            End If
        Next

        device = main.RdmDeviceList(activeUnivList)(index)
        ' The unformatted UID form is used both for comparing devices and as a substring search in
        ' the cells, which hold the getUidString(True) form.
        uidString = device.getUidString(False)

        '同一ＵＩＤを全て削除予定にする
        For Each d In main.RdmDeviceList(activeUnivList)
            If d.getUidString(False).Equals(uidString) Then
                d.fDelete = True
            End If
        Next

        '同一UIDを削除予定表示にする
        For Each row In dgv.Rows
            If row.Cells(1).Value.ToString.IndexOf(uidString) > -1 Then
                row.DefaultCellStyle.BackColor = Color.Red
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears fDelete for every device with the same UID string and turns the matching rows yellow.
    ''' </summary>
    Private Sub RdmDataGridViewContextMenuStrip_DeviceDeleteCancel_Click(sender As Object, e As EventArgs) Handles RdmDataGridViewContextMenuStrip_DeviceDeleteCancel.Click
        Dim dgv As DataGridView
        Dim n As Integer
        Dim device As RdmDeviceObject
        Dim uidString As String
        Dim index As Integer
        Dim d As RdmDeviceObject
        Dim row As DataGridViewRow

        If activeUnivList = 0 Then
            dgv = RdmUniv1DataGridView
        Else
            dgv = RdmUniv2DataGridView
        End If

        For n = 0 To main.RdmDeviceList(activeUnivList).Count - 1
            If main.RdmDeviceList(activeUnivList)(n).equialUid(dgv.Rows(dgv.CurrentCell.RowIndex).Cells(1).Value) Then
                index = n
                Exit For
            End If
        Next

        device = main.RdmDeviceList(activeUnivList)(index)
        uidString = device.getUidString(False)

        '同一ＵＩＤの削除予定を全て取り消す
        For Each d In main.RdmDeviceList(activeUnivList)
            If d.getUidString(False).Equals(uidString) Then
                d.fDelete = False
            End If
        Next

        '同一UIDの削除予定表示を解除する
        For Each row In dgv.Rows
            If row.Cells(1).Value.ToString.IndexOf(uidString) > -1 Then
                row.DefaultCellStyle.BackColor = Color.Yellow
            End If
        Next
    End Sub

    ''' <summary>
    ''' ColumnIndex -1 with RowIndex -1 is the top-left corner cell, so only real column header
    ''' clicks end the current edit.
    ''' </summary>
    Private Sub RdmUnivDataGridView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles RdmUniv1DataGridView.CellClick, RdmUniv2DataGridView.CellClick
        Dim dgv As DataGridView

        dgv = DirectCast(sender, DataGridView)

        '列ヘッダーのクリック時にセル編集を解除する
        If e.RowIndex = -1 And (e.ColumnIndex <> -1) Then
            dgv.EndEdit()
        End If
    End Sub

    ''' <summary>
    ''' Opens the UID dialog with the current UID. Only an OK result with different text reaches the
    ''' device. fChangeUid then comes from isUidChanged, so typing back the original UID clears the
    ''' flag again.
    ''' </summary>
    Private Sub RdmDataGridViewContextMenuStrip_ChangeUID_Click(sender As Object, e As EventArgs) Handles RdmDataGridViewContextMenuStrip_ChangeUID.Click
        Dim dgv As DataGridView
        Dim device As RdmDeviceObject
        Dim uidString As String
        Dim baseUidString As String
        Dim n As Integer
        Dim index As Integer
        Dim retString As String
        Dim str As String

        If activeUnivList = 0 Then
            dgv = RdmUniv1DataGridView
        Else
            dgv = RdmUniv2DataGridView
        End If


        For n = 0 To main.RdmDeviceList(activeUnivList).Count - 1
            If main.RdmDeviceList(activeUnivList)(n).equialUid(dgv.Rows(dgv.CurrentCell.RowIndex).Cells(1).Value) Then
                index = n
                Exit For
            End If
        Next

        device = main.RdmDeviceList(activeUnivList)(index)
        ' uidString is captured before setUidByString runs, because the row search below must
        ' still find the old UID in the cells.
        uidString = device.getUidString(False)
        baseUidString = device.getBaseUidString(False)

        Using form As ChangeUidWindow = New ChangeUidWindow
            With form
                .setUidText(uidString)
                If .ShowDialog = Windows.Forms.DialogResult.OK Then

                    retString = .getUidText

                    'UIDに変更があった場合
                    If retString.Equals(uidString) = False Then
                        device.setUidByString(.getUidText)
                        device.fChangeUid = device.isUidChanged()

                        If device.fChangeUid Then
                            Using dialog As OkDialog = New OkDialog
                                dialog.setParameter("", "UIDが変更されました。「編集内容を保存」で必ず保存を行ってください。", 0)
                                dialog.ShowDialog()
                            End Using
                        End If

                        str = device.getUidString(True)

                        '同一UIDの表示を更新する
                        For Each row As DataGridViewRow In dgv.Rows
                            ' Matching rows get the new formatted UID; their color is LightCoral
                            ' while a change is pending and the control color otherwise.
                            If row.Cells(1).Value.ToString.IndexOf(uidString) > -1 Then
                                row.Cells(1).Value = device.getUidString(True)
                                row.DefaultCellStyle.BackColor = IIf(device.fChangeUid, Color.LightCoral, SystemColors.Control)
                            End If
                        Next
                    End If
                End If
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Undoes a pending UID change and restores the matching rows.
    ''' </summary>
    Private Sub RdmDataGridViewContextMenuStrip_ChangeUIDCancel_Click(sender As Object, e As EventArgs) Handles RdmDataGridViewContextMenuStrip_ChangeUIDCancel.Click
        Dim dgv As DataGridView
        Dim device As RdmDeviceObject
        Dim uidString As String
        Dim baseUidString As String
        Dim n As Integer
        Dim index As Integer

        If activeUnivList = 0 Then
            dgv = RdmUniv1DataGridView
        Else
            dgv = RdmUniv2DataGridView
        End If

        For n = 0 To main.RdmDeviceList(activeUnivList).Count - 1
            If main.RdmDeviceList(activeUnivList)(n).equialUid(dgv.Rows(dgv.CurrentCell.RowIndex).Cells(1).Value) Then
                index = n
                Exit For
            End If
        Next

        device = main.RdmDeviceList(activeUnivList)(index)
        ' The UID is read before resetUidChange so the rows still showing the changed UID can be
        ' found.
        uidString = device.getUidString(False)
        baseUidString = device.getBaseUidString(False)

        device.resetUidChange()

        '同一UIDの表示を元に戻す
        For Each row As DataGridViewRow In dgv.Rows
            If row.Cells(1).Value.ToString.IndexOf(uidString) > -1 Then
                row.Cells(1).Value = device.getUidString(True)
                ' Colors are applied in rising priority: control color, then yellow for
                ' ConnectStatus 128, then red for a pending delete, which wins over both.
                row.DefaultCellStyle.BackColor = SystemColors.Control
                If device.ConnectStatus = 128 Then
                    row.DefaultCellStyle.BackColor = Color.Yellow
                End If
                If device.fDelete Then
                    row.DefaultCellStyle.BackColor = Color.Red
                End If
            End If
        Next
    End Sub
End Class
