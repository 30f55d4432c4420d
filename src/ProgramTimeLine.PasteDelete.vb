' Handles paste, delete, user-effect replacement, panel layout, angle-to-time mapping and forced
' mouse release for one timeline control. Paste copies the objects in main.copyColorObjectList
' into colorObjectList at the current scroll start plus mouse index, sorts the list, then rebuilds
' the copied loop groups through the new positions and records an undo entry. Delete removes the
' range-selected objects or the single selected one, then resets selection state. All of these
' methods work on the shared colorObjectList, colorLoopList, rangeObjectList and selection ids.
' After any insertion, sortColorObjectList must run before IndexOf is used, because loop groups
' and undo records store positions in the sorted list.
Partial Public Class ProgramTimeLine
    Inherits System.Windows.Forms.UserControl

    '親MainForm、タイムライン設定画面

    'タイムラインid
    'エフェクト対象グループタイプ
    'カラーオブジェクト配列
    'ループするカラーオブジェクト一覧
    'カラーオブジェクト配列をソート(時間順に並べる)するかのフラグ
    'Drag中のカラーオブジェクトリスト
    'ドラッグ中か
    'レンジ選択開始点
    'レンジ選択終了点
    '範囲選択されたオブジェクトリスト
    'ドラッグ開始時にドラッグしたオブジェクト分の時間幅
    'タイムラインのグラフ長さ-表示秒数(ms)のタイムライン幅のレート
    'ProgramTimeLineが親パネル内でスクロール中の時にそのスクロール値を格納しておく(タイムラインのグラフエリアの再描画の都合上)
    'タイムライン上のマウスのインデックス
    'タイムライン上のマウスのインデックス
    '現在のコントロールモード(0-丸型 1-四角型 2-パターン)
    '1周の時間
    'タイムラインの丸パネルの周にマウスを当てた時、マウスが離れたイベントが呼ばれない状況の時にフラグを立てる
    '一つ前の選択オブジェクトID

    Public Sub runPasteCommand()

        ' Running offset of the current copied object from the first copied object's StartTime;
        ' used only in the multi-object branch.
        Dim startIndex As Integer
        ' Absolute paste time in ms: the visible start time plus the mouse index. For example, a
        ' scroll start of 2000 and an indexOfTimeLine of 350 give 2350.
        Dim fullStartIndex As Integer
        Dim duration As Integer
        Dim pasteIndex As Integer
        Dim creatingEffect As Object = Nothing
        ' Keeps the new instances in clipboard order, so that their positions can be found again
        ' after the sort reorders colorObjectList.
        Dim creatingEffectList As New List(Of Object)
        ' Maps each clipboard position to the pasted object's index in the sorted colorObjectList.
        ' The copied loop groups hold clipboard positions and are translated through this list.
        Dim pasteIndexList As New List(Of Integer)
        Dim prePasteColorObjectNum As Integer = 0

        '貼り付け前のプログラム情報をバッファしておく
        Dim prePasteLoopList As New List(Of List(Of Integer))
        ' An empty clipboard is a silent no-op. Nothing has been changed before this point.
        If main.copyColorObjectList.Count = 0 Then
            Return
        End If
        ' Objects copied from a timeline with a different group type are refused, and the timeline
        ' is left untouched.
        If main.copyColorObjectGroupType <> groupType Then
            Common.showOkDialog("", "コピーされているエフェクトのグループタイプが現在編集中のグループタイプと違うため貼り付けできませんでした。")
            Return
        End If
        ' Deep copy of the loop groups as they were before the paste. Each inner list is copied,
        ' so later additions to colorLoopList do not reach this snapshot, which is stored in the
        ' undo record.
        For i = 0 To colorLoopList.Count - 1
            prePasteLoopList.Add(New List(Of Integer))
            For loopi = 0 To colorLoopList(i).Count - 1
                prePasteLoopList(i).Add(colorLoopList(i)(loopi))
            Next
        Next
        ' The loop-group limit of 50 is checked only when the clipboard carries loop groups and
        ' this timeline has no loop group yet. If parrent is Nothing, the count stays 0 and the
        ' check passes.
        If main.copyColorObjectLoopList.Count > 0 Then
            '貼り付け前のループ数に貼り付けのループ数を足す-貼り付けのコピーされた情報が貼り付け前のループ数分インデックスがずれているため、貼り付け後にインデックスの調整を行う
            If parrent IsNot Nothing Then
                prePasteColorObjectNum = parrent.getPatternLoopGroupNum()
            End If
            If prePasteColorObjectNum >= 50 And colorLoopList.Count = 0 Then
                Common.showOkDialog("", "パターンでループを設定しているグループが" + CStr(50) + "を超えます。")
                Return
            End If
        End If

        ' Single-object branch. The bounds check comes before the overlap check, and every
        ' rejection returns before colorObjectList is modified.
        If main.copyColorObjectList.Count = 1 Then
            '貼り付けるプログラムが一つの時の処理
            '現在時間から持続時間を足して場所が空いていたらそこに貼る
            duration = (main.copyColorObjectList(main.copyColorObjectList.Count - 1).EndTime - main.copyColorObjectList(0).StartTime)
            fullStartIndex = getCircleStartTime() + indexOfTimeLine
            'タイムバーに入りきらない時
            If (fullStartIndex + duration > main.timeline_len) Then
                Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                Return
            End If
            If Not checkColorObjectTimeIntersects(fullStartIndex, fullStartIndex + main.copyColorObjectList(0).Duration, -1) Then
                '貼り付けるエフェクトの種類に応じてエフェクトのコピーを生成
                Select Case Common.getEffectType(main.copyColorObjectList(0))
                    Case 0
                        creatingEffect = New SimpleColorEffect(CType(main.copyColorObjectList(0), SimpleColorEffect))
                    Case 1
                        creatingEffect = New RandomFlashEffect(CType(main.copyColorObjectList(0), RandomFlashEffect))
                    Case 2
                        creatingEffect = New ColorFlashEffect(CType(main.copyColorObjectList(0), ColorFlashEffect))
                    Case 3
                        creatingEffect = New UserSimpleColorEffect(CType(main.copyColorObjectList(0), UserSimpleColorEffect))
                    Case 5
                        creatingEffect = New RainbowEffect(CType(main.copyColorObjectList(0), RainbowEffect))
                    Case 6
                        creatingEffect = New ChaseEffect(CType(main.copyColorObjectList(0), ChaseEffect))
                        'チェイス数検査
                        If main.isOverChaseNum(1) Then
                            Common.showOkDialog("", "チェイスエフェクトが設定可能な最大数[" + CStr(100) + "]を超えています。")
                            Return
                        End If
                    Case 7
                        creatingEffect = New WaveEffect(CType(main.copyColorObjectList(0), WaveEffect))
                        'ウェーブ数検査
                        If main.isOverWaveNum(1) Then
                            Common.showOkDialog("", "ウェーブエフェクトが設定可能な最大数[" + CStr(300) + "]を超えています。")
                            Return
                        End If
                    Case 8
                        creatingEffect = New RandomEffect(CType(main.copyColorObjectList(0), RandomEffect))
                        'ランダム数検査
                        If main.isOverRandomNum(1) Then
                            Common.showOkDialog("", "ランダムエフェクトが設定可能な最大数[" + CStr(100) + "]を超えています。")
                            Return
                        End If
                End Select
                ' Moves the copy to the paste time, and derives EndTime from the copy's own
                ' Duration.
                creatingEffect.StartTime = fullStartIndex
                creatingEffect.EndTime = fullStartIndex + (creatingEffect.Duration)

                colorObjectList.Add(creatingEffect)
                ' fSort forces the sort, so the IndexOf on the next line returns the object's
                ' final position.
                fSort = True
                sortColorObjectList()
                pasteIndexList.Add(colorObjectList.IndexOf(creatingEffect))
                'ループも貼り付け
                Dim reLoopFlag As Boolean = False
                ' For each copied loop group, if any member's pasted index already belongs to a
                ' loop group here, the whole group is skipped. Otherwise a new group of pasted
                ' indices is added. For example, a copied group {0} with pasteIndexList {4} is
                ' skipped if {4,5} already exists, and is added as {4} if it does not.
                If main.copyColorObjectLoopList.Count > 0 Then
                    For i = 0 To main.copyColorObjectLoopList.Count - 1
                        reLoopFlag = False
                        For objIndex = 0 To main.copyColorObjectLoopList(i).Count - 1
                            For targetLoopIndex = 0 To colorLoopList.Count - 1
                                If colorLoopList(targetLoopIndex).IndexOf(pasteIndexList(main.copyColorObjectLoopList(i)(objIndex))) <> -1 Then
                                    reLoopFlag = True
                                End If
                            Next
                            If reLoopFlag Then
                                Exit For
                            End If
                        Next
                        If Not reLoopFlag Then
                            colorLoopList.Add(New List(Of Integer))
                            For loopIndex = 0 To main.copyColorObjectLoopList(i).Count - 1
                                colorLoopList(colorLoopList.Count - 1).Add(pasteIndexList(main.copyColorObjectLoopList(i)(loopIndex)))
                            Next
                        End If
                    Next
                End If
                ' Undo entries are recorded only outside undo/redo replay, so replaying a paste
                ' does not push a new entry.
                If Not parrent.fRunUnRedo = True Then
                    Dim unredoObj As New UnRedoObject
                    '貼り付け時の元オブジェクトの情報
                    unredoObj.controlType = 1
                    unredoObj.parameterBuffer.Add(colorObjectList.IndexOf(creatingEffect))
                    unredoObj.objectBuffer.Add(creatingEffect)
                    '貼り付け時の置換ループ情報
                    unredoObj.parameterBuffer.Add(prePasteLoopList.Count)
                    For i = 0 To prePasteLoopList.Count - 1
                        unredoObj.parameterBuffer.Add(prePasteLoopList(i).Count)
                        unredoObj.parameterBuffer.AddRange(prePasteLoopList(i))
                    Next
                    parrent.addUndoObject(unredoObj)
                End If
            Else
                ' The target time is occupied, so nothing is pasted.
                Common.showOkDialog("", "貼り付け先にオブジェクトが存在します。")
            End If
        Else
            '貼り付けるプログラムが二つ以上の時の処理
            fullStartIndex = getCircleStartTime() + indexOfTimeLine
            duration = (main.copyColorObjectList(main.copyColorObjectList.Count - 1).EndTime - main.copyColorObjectList(0).StartTime)

            '貼り付け先にカラーオブジェクトが無いか判定し、あれば貼り付けない
            If checkColorObjectTimeIntersects(fullStartIndex, fullStartIndex + duration, -1) Then
                Common.showOkDialog("", "貼り付け先にオブジェクトが存在します。")
                Return
            End If

            'タイムバーに入りきらない時
            If (fullStartIndex + duration > main.timeline_len) Then
                Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                Return
            End If

            '貼り付けようとしたときにオーバーするエフェクトがあれば貼り付けない
            '各エフェクトの数をチェック
            Dim chaseNum As Integer = 0
            Dim waveNum As Integer = 0
            Dim randomNum As Integer = 0
            Dim targetEffectType As Integer
            For i = 0 To main.copyColorObjectList.Count - 1
                targetEffectType = Common.getEffectType(main.copyColorObjectList(i))
                If targetEffectType = 6 Then
                    chaseNum = chaseNum + 1
                ElseIf targetEffectType = 7 Then
                    waveNum = waveNum + 1
                ElseIf targetEffectType = 8 Then
                    randomNum = randomNum + 1
                End If
            Next
            '貼り付けると数オーバーになるか
            If chaseNum > 0 Then
                If main.isOverChaseNum(chaseNum) Then
                    Common.showOkDialog("", "設定可能な最大数[" + CStr(100) + "]を超えています。")
                    Return
                End If
            End If
            If waveNum > 0 Then
                If main.isOverWaveNum(waveNum) Then
                    Common.showOkDialog("", "ウェーブエフェクトが設定可能な最大数[" + CStr(300) + "]を超えています。")
                    Return
                End If
            End If
            If randomNum > 0 Then
                If main.isOverRandomNum(randomNum) Then
                    Common.showOkDialog("", "ランダムエフェクトが設定可能な最大数[" + CStr(100) + "]を超えています。")
                    Return
                End If
            End If

            ' The accumulated differences between consecutive StartTimes equal each object's
            ' offset from the first one. For example, starts of 1000, 1500 and 3000 give offsets
            ' 0, 500 and 2000, which land at 10000, 10500 and 12000 for a paste at 10000.
            startIndex = 0
            For i = 0 To main.copyColorObjectList.Count - 1
                '各startIndexを求める
                startIndex = startIndex + ((If(i = 0, 0, (main.copyColorObjectList(i).StartTime - main.copyColorObjectList(i - 1).StartTime))))
                pasteIndex = fullStartIndex + startIndex

                'まずCopyしたオブジェクトのCopyを作る
                Select Case Common.getEffectType(main.copyColorObjectList(i))
                    Case 0
                        'カラー単色のコピー生成時はsimplecoloreffectとして生成(一時保存用)
                        creatingEffect = New SimpleColorEffect(CType(main.copyColorObjectList(i), SimpleColorEffect))
                    Case 1
                        creatingEffect = New RandomFlashEffect(CType(main.copyColorObjectList(i), RandomFlashEffect))
                    Case 2
                        creatingEffect = New ColorFlashEffect(CType(main.copyColorObjectList(i), ColorFlashEffect))
                    Case 3
                        creatingEffect = New UserSimpleColorEffect(CType(main.copyColorObjectList(i), UserSimpleColorEffect))
                    Case 5
                        creatingEffect = New RainbowEffect(CType(main.copyColorObjectList(i), RainbowEffect))
                    Case 6
                        creatingEffect = New ChaseEffect(CType(main.copyColorObjectList(i), ChaseEffect))
                    Case 7
                        creatingEffect = New WaveEffect(CType(main.copyColorObjectList(i), WaveEffect))
                    Case 8
                        creatingEffect = New RandomEffect(CType(main.copyColorObjectList(i), RandomEffect))
                End Select
                'startTime、EndTimeを更新
                creatingEffect.StartTime = pasteIndex
                creatingEffect.EndTime = creatingEffect.StartTime + creatingEffect.Duration
                ' colorObjectList is unsorted until all copies are in. The sort below runs once
                ' for the whole batch.
                colorObjectList.Add(creatingEffect)
                creatingEffectList.Add(creatingEffect)
            Next
            'タイムラインのカラーオブジェクトを時間でソートする
            fSort = True
            sortColorObjectList()

            ' The lookup is by reference after sorting, which gives each copy's final index in
            ' clipboard order.
            For i = 0 To creatingEffectList.Count - 1
                pasteIndexList.Add(colorObjectList.IndexOf(creatingEffectList(i)))
            Next
            'ループも貼り付け
            Dim reLoopFlag As Boolean = False
            ' Same loop-group rebuild as the single-object branch, now able to map every clipboard
            ' position.
            If main.copyColorObjectLoopList.Count > 0 Then
                For i = 0 To main.copyColorObjectLoopList.Count - 1
                    reLoopFlag = False
                    For objIndex = 0 To main.copyColorObjectLoopList(i).Count - 1
                        For targetLoopIndex = 0 To colorLoopList.Count - 1
                            If colorLoopList(targetLoopIndex).IndexOf(pasteIndexList(main.copyColorObjectLoopList(i)(objIndex))) <> -1 Then
                                reLoopFlag = True
                            End If
                        Next
                        If reLoopFlag Then
                            Exit For
                        End If
                    Next
                    If Not reLoopFlag Then
                        colorLoopList.Add(New List(Of Integer))
                        For loopIndex = 0 To main.copyColorObjectLoopList(i).Count - 1
                            colorLoopList(colorLoopList.Count - 1).Add(pasteIndexList(main.copyColorObjectLoopList(i)(loopIndex)))
                        Next
                    End If
                Next
            End If
            ' Same record layout as the single paste, with one index per pasted object followed by
            ' all the pasted objects.
            If Not parrent.fRunUnRedo = True Then
                Dim unredoObj As New UnRedoObject
                '貼り付け時の元オブジェクトの情報
                unredoObj.controlType = 1
                For i = 0 To creatingEffectList.Count - 1
                    unredoObj.parameterBuffer.Add(colorObjectList.IndexOf(creatingEffectList(i)))
                Next
                unredoObj.objectBuffer.AddRange(creatingEffectList)
                '貼り付け時の置換ループ情報
                unredoObj.parameterBuffer.Add(prePasteLoopList.Count)
                For i = 0 To prePasteLoopList.Count - 1
                    unredoObj.parameterBuffer.Add(prePasteLoopList(i).Count)
                    unredoObj.parameterBuffer.AddRange(prePasteLoopList(i))
                Next
                parrent.addUndoObject(unredoObj)
            End If
        End If
        ' Refreshes the effect count shown by the parent, then repaints. Both paste branches reach
        ' this point.
        If parrent IsNot Nothing Then
            parrent.updateProjectEffectNumLabel()
        End If
        refreshView()
    End Sub

    ''' <summary>
    ''' With a range selection, the removed objects and loop groups are stored in an undo record of
    ''' control type 2. Otherwise only the single selected object is removed, through
    ''' removeColorObject with True arguments. Both paths then clear the selection and property
    ''' state.
    ''' </summary>
    Public Sub runDeleteCommand()
        Dim isChanged As Boolean = False
        ' A range selection takes priority over selectObjectId.
        If (rangeObjectList.Count > 0) Then
            '範囲選択オブジェクトがある場合
            Dim unredoObj As New UnRedoObject
            'UnRedoオブジェクト生成(保存内容:削除した範囲選択オブジェクトの情報)
            '(1)ControlType
            unredoObj.controlType = 2
            '(2)NUM,ControlTarget
            'parameter-削除されたオブジェクトindex
            'object-削除されたオブジェクト
            'まず範囲選択オブジェクトに含まれるオブジェクトのインデックスをバッファする
            Dim colorLoopCount As Integer
            ' Indexes and objects are captured before any removal, because removing an object
            ' shifts the indexes of those after it.
            For i = 0 To rangeObjectList.Count - 1
                unredoObj.parameterBuffer.Add(rangeObjectList(i))
                unredoObj.objectBuffer.Add(colorObjectList(rangeObjectList(i)))
            Next
            'Loop情報をバッファする
            '全郡数
            unredoObj.parameterBuffer.Add(colorLoopList.Count)
            '郡数x タイムライン上のオブジェクト数 x オブジェクト名
            For colorLoopCount = 0 To colorLoopList.Count - 1
                '郡に含まれるオブジェクト数
                unredoObj.parameterBuffer.Add(colorLoopList(colorLoopCount).Count)
                '郡に含まれるオブジェクトのインデックス
                unredoObj.parameterBuffer.AddRange(colorLoopList(colorLoopCount))
            Next
            ' Walks rangeObjectList from its last entry, removing each object and then that entry,
            ' so the list is empty afterwards.
            For i = (rangeObjectList.Count - 1) To 0 Step -1
                removeColorObject(rangeObjectList(i), False, False)
                rangeObjectList.Remove(rangeObjectList(i))
            Next
            parrent.addUndoObject(unredoObj)
        ElseIf (selectObjectId > -1) Then
            ' The id is copied and cleared before the removal call, so removeColorObject sees no
            ' active selection.
            Dim deleteIndex As Integer = selectObjectId
            selectObjectId = -1
            removeColorObject(deleteIndex, True, True)
        End If
        ' Both paths end with no selection, no previous selection and no grabbed objects. fSort is
        ' set so that the next sort reorders the list.
        selectObjectId = -1
        preSelectObjectId = -1
        grabObjectIdList.Clear()
        fSort = True
        If parrent IsNot Nothing Then
            clearObjectProperty()
            parrent.updateProjectEffectNumLabel()
        End If
        refreshView()
    End Sub

    ''' <summary>
    ''' Returns a new list holding a new instance, built from each object of the matching effect
    ''' class, for every object on this timeline, in current list order. The timeline's own list is
    ''' not changed.
    ''' </summary>
    Public Function copyColorObjectList() As List(Of Object)
        Dim retList As New List(Of Object)
        Dim creatingEffect As Object = Nothing
        For i = 0 To colorObjectList.Count - 1
            Select Case Common.getEffectType(colorObjectList(i))
                Case 0
                    'カラー単色のコピー生成時はsimplecoloreffectとして生成(一時保存用)
                    creatingEffect = New SimpleColorEffect(CType(colorObjectList(i), SimpleColorEffect))
                Case 1
                    creatingEffect = New RandomFlashEffect(CType(colorObjectList(i), RandomFlashEffect))
                Case 2
                    creatingEffect = New ColorFlashEffect(CType(colorObjectList(i), ColorFlashEffect))
                Case 3
                    creatingEffect = New UserSimpleColorEffect(CType(colorObjectList(i), UserSimpleColorEffect))
                Case 5
                    creatingEffect = New RainbowEffect(CType(colorObjectList(i), RainbowEffect))
                Case 6
                    creatingEffect = New ChaseEffect(CType(colorObjectList(i), ChaseEffect))
                Case 7
                    creatingEffect = New WaveEffect(CType(colorObjectList(i), WaveEffect))
                Case 8
                    creatingEffect = New RandomEffect(CType(colorObjectList(i), RandomEffect))
            End Select
            retList.Add(creatingEffect)
        Next
        Return retList
    End Function

    'replaceSimpleUserEffect--
    'swapするユーザー単色エフェクトインデックスを検索し、置換とobject削除をする
    'swap先ユーザーエフェクトからベースカラー、持続時間は一番最初に見つけたカラーオブジェクトからコピーする
    '引数:置換されるユーザーエフェクトインデックス
    '     削除されるユーザーエフェクトインデックス (swap後のindex)

    Public Sub replaceSimpleUserEffect(ByVal baseIndex As Integer, ByVal toIndex As Integer)
        Dim objectCount As Integer
        Dim baseEffect As UserSimpleColorEffect
        Dim insertObjectList As New List(Of Object)
        ' The For bound is evaluated once at loop start, so copies appended during this pass are
        ' not visited again.
        For objectCount = 0 To colorObjectList.Count - 1
            If Common.getEffectType(colorObjectList(objectCount)) = 3 Then
                'ユーザー単色エフェクトの時
                baseEffect = CType(colorObjectList(objectCount), UserSimpleColorEffect)
                If baseEffect.UserEffectIndex = baseIndex Then
                    '置換オブジェクトの場合、toEffectを生成、置換オブジェクトの情報をコピー
                    Dim toEffect As UserSimpleColorEffect
                    toEffect = New UserSimpleColorEffect(CType(baseEffect, UserSimpleColorEffect))
                    'ベースカラーは置換後のベースカラーに変更
                    toEffect.UserEffectIndex = toIndex
                    ' The new base colour is taken from this timeline's user effect list at
                    ' toIndex. The start time and duration stay those of the replaced object.
                    toEffect.BaseColor = main.userEffectList(myId)(toIndex).BaseColor
                    colorObjectList.Add(toEffect)
                End If
            End If
        Next
        'baseIndexのオブジェクト削除
        For objectCount = colorObjectList.Count - 1 To 0 Step -1
            If Common.getEffectType(colorObjectList(objectCount)) = 3 Then
                'ユーザー単色エフェクトの時
                baseEffect = CType(colorObjectList(objectCount), UserSimpleColorEffect)
                If baseEffect.UserEffectIndex = baseIndex Then
                    '削除オブジェクト
                    colorObjectList.RemoveAt(objectCount)
                End If
            End If
        Next
        fSort = True
        sortColorObjectList()
        main.refreshAllTimeline()
        main.clearObjectProperty()
        refreshView()
    End Sub

    '-----パネル関連(マスター)-----

    'パネル再描画
    Public Sub updatePanelSize()

        ' Lays out the graph panels inside the control's current size, and does nothing if main is
        ' Nothing. When drawGraphShape is 1, the graph fills the width. Otherwise it is a square
        ' sized from the height and centred horizontally.
        Dim pSize As Size
        pSize = Me.Size
        If main Is Nothing Then
            Return
        End If
        '全体パネル
        'パネル下部のグラフエリアの大きさ
        Select Case ctrlMode
            Case 0
                '円型
                graphAreaBasePanel.Size = New Size(pSize)
                If main.drawGraphShape = 1 Then
                    graphAreaPanel.Size = New Size(pSize)
                    graphAreaPanel.Location = New Point(0, 0)
                Else
                    graphAreaPanel.Size = New Size(pSize.Height, pSize.Height)
                    graphAreaPanel.Location = New Point((pSize.Width / 2.0) - (graphAreaPanel.Size.Width / 2.0), 0)
                End If
                graphAreaBasePanel.Location = New Point(0, 0)
                nameLabel.Location = New Point((Me.Width / 2.0) - (nameLabel.Width / 2.0), (Me.Height / 2.0) - (nameLabel.Height / 2.0))
            Case 1
                '四角
                graphAreaBasePanel.Size = New Size(pSize)
                If main.drawGraphShape = 1 Then
                    ' Square mode with a 40 px margin in total. For example, a 400x200 control
                    ' gives a 360x160 graph at (20,20), or, when drawGraphShape is not 1, a
                    ' 160x160 graph at (120,20).
                    graphAreaPanel.Size = New Size(pSize.Width - (5 * 2 * 4), pSize.Height - (5 * 2 * 4))
                    graphAreaPanel.Location = New Point(5 * 4, 5 * 4)
                Else
                    graphAreaPanel.Size = New Size((pSize.Height - (5 * 2 * 4)), (pSize.Height - (5 * 2 * 4)))
                    graphAreaPanel.Location = New Point((pSize.Width / 2.0) - (graphAreaPanel.Size.Width / 2.0), (5 * 4))
                End If
                graphAreaBasePanel.Location = New Point(0, 0)
                nameLabel.Location = New Point((Me.Width / 2.0) - (nameLabel.Width / 2.0), (Me.Height / 2.0) - (nameLabel.Height / 2.0))
            Case 2
                'パターン
                graphAreaBasePanel.Size = New Size(pSize)
                If main.drawGraphShape = 1 Then
                    ' Pattern mode. For a 400x200 control, this gives a 280x100 graph centred at
                    ' (60,50), or, when drawGraphShape is not 1, a 150x150 square centred at
                    ' (125,25).
                    graphAreaPanel.Size = New Size(pSize.Width - (5 * 2 * 12), pSize.Height / 2.0)
                    graphAreaPanel.Location = New Point((graphAreaBasePanel.Width / 2.0) - (graphAreaPanel.Width / 2.0), (graphAreaBasePanel.Height / 2.0) - (graphAreaPanel.Height / 2.0))
                Else
                    graphAreaPanel.Size = New Size(pSize.Height / 4.0 * 3.0, pSize.Height / 4.0 * 3.0)
                    graphAreaPanel.Location = New Point((pSize.Width / 2.0) - (graphAreaPanel.Size.Width / 2.0), (pSize.Height / 2.0) - (graphAreaPanel.Size.Height / 2.0))
                End If
                'NumUpDown、Track、Comboboxのパネル外への零れを防ぐ
                parrent.updateContaintsLocation()
        End Select
        refreshView()
    End Sub

    'タイムラインのコントロールモードに応じて現在の表示開始秒のmsを返す
    Function getCircleStartTime() As Integer
        ' One scroll step equals a quarter of a lap. For example, with a circleTime of 8000, a
        ' scroll value of 3 gives 6000 ms.
        Return CInt(parrentGraphScrollBarValue * (circleTime / CDbl(4)))
    End Function

    ''' <summary>
    ''' The mouse angle in degrees times ms_width gives the time under the cursor. For example, 90
    ''' degrees with an ms_width of 10 gives 900 ms. The truncated value and the exact value are
    ''' both kept.
    ''' </summary>
    Public Sub updateIndexOfTimeLine(ByVal pnt As Point)
        Dim retDeglee As Double = getGraphAreaPanelMousePointDeglee(pnt.X, pnt.Y)
        indexOfTimeLine = CInt(Math.Truncate(retDeglee * ms_width))
        indexOfTimeLineDouble = retDeglee * ms_width
    End Sub

    ''' <summary>
    ''' Uses atan2 in screen coordinates, where y grows downward. Non-positive angles get 360 added,
    ''' so the result lies in (0, 360]. A point to the right of centre gives 360, one below gives
    ''' 90, and one above gives 270, before Common.ConvAngle applies its -270 shift.
    ''' </summary>
    Function getGraphAreaPanelMousePointDeglee(ByVal baseX As Integer, ByVal baseY As Integer)
        Dim graphAreaCenter As New Point((graphAreaPanel.Width / 2.0), (graphAreaPanel.Height / 2.0))
        Dim graphAreaRadius As Integer = (graphAreaPanel.Width / 2.0)
        Dim deglee As Double
        Dim pnt As Point
        pnt = New Point(baseX, baseY)
        Dim dx As Integer = pnt.X - graphAreaCenter.X
        Dim dy As Integer = pnt.Y - graphAreaCenter.Y
        deglee = Math.Atan2(dy, dx)
        Return Common.ConvAngle(((deglee / Math.PI * 180) + If(deglee > 0, 0, 360)), -270)
    End Function

    'オブジェクトプロパティの情報をセット(タイムラインセッティングオーナーにオブジェクトプロパティセット命令を渡してあげる)
    Private Sub setObjectProperty(ByVal obj As Object, ByVal timeline As ProgramTimeLine, ByVal id As Integer)
        ' Property display is delegated to the owning settings screen, and skipped when the
        ' control has no parent.
        If parrent IsNot Nothing Then
            parrent.setObjectProperty(obj, timeline, id)
        End If
    End Sub

    'オブジェクトプロパティの情報をクリア
    Private Sub clearObjectProperty()
        If parrent IsNot Nothing Then
            parrent.clearObjectProperty()
        End If
    End Sub

    'タイムラインnameラベルの文字列セット
    Private Sub setActiveTimelineLabelText(ByVal str As String)
        ' In pattern mode (ctrlMode 2), the parent's label is used. In other modes, main's label
        ' is used.
        If ctrlMode = 2 Then
            If parrent IsNot Nothing Then
                parrent.activeTimelineLabel.Text = str
            End If
        Else
            If main IsNot Nothing Then
                main.activeTimelineLabel.Text = str
            End If
        End If
    End Sub

    'マウスが離れたイベントが呼ばれない状況でのマウスを離した時の対処
    'カーソルがパネルから離れている時マウスがUpすると発生する 
    Private Sub graphAreaPanel_ForcingMouseUp()
        'Ctrlキーおされていない
        Dim fCancelMulti As Boolean = False
        Dim fMultiSelect As Boolean = False
        '----
        '処理開始
        main.AutoScrollUpTimer.Enabled = False
        main.AutoScrollDownTimer.Enabled = False
        'マウスイベントforceMouseUp時
        System.Windows.Forms.Cursor.Clip = Rectangle.Empty
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Dim start As Integer
        Dim ending As Integer
        ' The rectangle's horizontal axis is in ms and the vertical band is fixed, so only time
        ' decides containment. Edges are inclusive. For example, a range of 1000–5000 selects an
        ' object at 2000–3000 or at 1000–5000, but not one at 4500–5500.
        If fDragging Then
            start = Math.Min(rangeStart, rangeEnd)
            ending = Math.Max(rangeStart, rangeEnd)
            grabObjectsLength = 0
            ' Range selection applies only when both ends of the range were set, that is, when
            ' neither is -1.
            If start > -1 And ending > -1 Then
                Dim selectRect As New Rectangle(start, 0, ending - start, 10)
                For i = 0 To colorObjectList.Count - 1
                    Dim obj As Object = colorObjectList(i)
                    Dim objRect As New Rectangle(obj.StartTime, 3, obj.EndTime - obj.StartTime, 6)

                    If selectRect.Contains(objRect) Then
                        rangeObjectList.Add(i)
                    End If
                    obj = Nothing
                Next
            End If
        End If
        fDragging = False
        rangeStart = -1
        rangeEnd = -1

        'オブジェクトが1つ選択され、ドロップされた時のみオブジェクトプロパティにシングルオブジェクトプロパティセットを行う

        If grabObjectIdList.Count > 0 AndAlso main.programPanelOutGrabObjectListIndex <> myId Then
            If grabObjectIdList.Count = 1 Then
                'シングルオブジェクトプロパティセット--
                setObjectProperty(colorObjectList(grabObjectIdList(0)), Me, grabObjectIdList(0))
            Else
                clearObjectProperty()
            End If
        End If
        ' Grab state is cleared after the property update, which reads grabObjectIdList.
        grabObjectIdList.Clear()

        If rangeStart = rangeEnd Then
            rangeStart = -1
            rangeEnd = -1
        End If

        ' Main's state for objects dragged out of a panel is reset after this timeline has checked
        ' it above.
        main.resetProgramPanelOutGrabObjectParam()

        'マウスが離れたイベントが呼ばれない状況でのマウスを離した時の対処//ここまで
        '表示するcolorObjectを選択--
        updateColorObjectFadeParameter(False)
        refreshView()
        ' The flag is raised only after all the cleanup above has run.
        fForcingMouseUp = True
    End Sub

End Class
