' Manages the timeline's list of color effect objects and the right-click menu of its graph area.
' Additions pass an overlap check, a timeline-length check and per-kind quota checks. The list is
' then re-sorted, fade-in colors are chained from the preceding object, and an undo record is
' pushed to the parent. Removal records a similar undo snapshot and renumbers the loop groups,
' which store positions in colorObjectList. The menu handlers enable items from the selection
' state, paste copied effects in reverse order, and convert effects between the simple and
' user-simple kinds.
Imports System.ComponentModel
Imports System.Math

Partial Public Class ProgramTimeLine
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Reads EndTime of the object at the last position, so the list must hold at least one object;
    ''' an empty list asks for index -1.
    ''' </summary>
    Public Function getLastObjectTime() As Integer
        Return colorObjectList.Item(colorObjectList.Count - 1).EndTime
    End Function

    ''' <summary>
    ''' Black is the fallback used by updateFirstFadeColor when the list is empty.
    ''' </summary>
    Public Sub resetFirstFadeColor()
        firstFadeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Takes the color from the last object in the list. For a rainbow effect it reads
    ''' getLastEffectColor instead of BaseColor; every other kind uses BaseColor.
    ''' </summary>
    Public Sub updateFirstFadeColor()
        If colorObjectList.Count = 0 Then
            resetFirstFadeColor()
            Exit Sub
        End If
        If getEffectType(colorObjectList(colorObjectList.Count - 1)) = EFFECT_TYPE.RAINBOW Then
            firstFadeColor = colorObjectList(colorObjectList.Count - 1).getLastEffectColor
        Else
            firstFadeColor = colorObjectList(colorObjectList.Count - 1).BaseColor
        End If
    End Sub

    ''' <summary>
    ''' Only tests the time span for overlap with existing objects; unlike addColorObject it checks
    ''' neither timeline length nor per-kind quotas, and it adds nothing.
    ''' </summary>
    Public Function checkAddColorObject(obj As Object) As Boolean
        Dim index As Integer = -1
        If Not Me.checkColorObjectTimeIntersects(obj.StartTime, obj.EndTime, index) Then
            Return True 'エフェクト追加可能
        Else
            Return False '追加不能
        End If
    End Function

    ''' <summary>
    ''' Appends with no checks, no sort, no redraw and no undo record, so the caller must sort and
    ''' refresh afterwards.
    ''' </summary>
    Public Sub noCheckAddColorObject(obj As Object)
        colorObjectList.Add(obj)
    End Sub

    ''' <summary>
    ''' Re-sorts, then sets each object's FadeInColor from its predecessor. With A, B, C where
    ''' B.FadeInTime is 500 and C.FadeInTime is 0, B gets A.FadeOutColor and C gets B.BaseColor.
    ''' </summary>
    Public Sub updateObjectListFadeParameter()
        Dim i As Integer

        fSort = True '再ソートフラグON
        Call Me.sortColorObjectList()

        '0番目は前のエフェクトがないのでスキップ
        For i = 0 To colorObjectList.Count - 1
            Dim tmpColorObj As Object
            tmpColorObj = colorObjectList(i)

            ' Position 0 has no predecessor, so its FadeInColor is left as it was.
            If i > 0 Then
                If tmpColorObj.FadeInTime <> 0 Then
                    tmpColorObj.FadeInColor = colorObjectList(i - 1).FadeOutColor
                Else
                    tmpColorObj.FadeInColor = colorObjectList(i - 1).BaseColor
                End If
            End If
        Next
    End Sub

    'オブジェクト追加(各パラメータチェック)
    Public Function addColorObject(obj As Object, Optional flag As Boolean = True) As Integer
        ' Returns 0 on success or an ADD_TIMELINE_OBJ_RESULT code. The checks run in order
        ' (overlap, length, quotas), the first failure wins, and nothing is changed before all
        ' pass. Passing False for flag skips the undo record.
        Dim retIndex As Integer = -1
        Dim effectType As Integer = getEffectType(obj)
        Dim unreDoObj As New UnRedoObject()
        Dim colorLoopBackupList As New List(Of List(Of Integer))
        Dim tmpInt As New List(Of Integer)

        'エフェクトの重なりチェック
        If checkColorObjectTimeIntersects(obj.StartTime, obj.EndTime, -1) Then
            'エフェクトが重なっているため登録不可
            Return ADD_TIMELINE_OBJ_RESULT.INTERSECT
        End If

        'プログラムタイムラインに追加可能なエフェクトのタイムラインより後ろに設置されているか
        If obj.EndTime > main.timeline_len Then
            ' An object ending exactly at timeline_len is accepted; only an EndTime beyond it is
            ' rejected.
            Return ADD_TIMELINE_OBJ_RESULT.OVER_TIME
        End If

        'オーバー設置チェック
        If getEffectType(obj) = EFFECT_TYPE.CHASE Then
            ' Each kind with a quota is checked through main with the count 1; a True answer
            ' rejects the add before the list is touched.
            If main.isOverChaseNum(1) Then
                Return ADD_TIMELINE_OBJ_RESULT.OVER_CHASE_MAX
            End If
        End If
        If getEffectType(obj) = EFFECT_TYPE.WAVE Then
            If main.isOverWaveNum(1) Then
                Return ADD_TIMELINE_OBJ_RESULT.OVER_WAVE_MAX
            End If
        End If
        If getEffectType(obj) = EFFECT_TYPE.RANDOM Then
            If main.isOverRandomNum(1) Then
                Return ADD_TIMELINE_OBJ_RESULT.OVER_RANDOM_MAX
            End If
        End If

        'オブジェクト追加操作を実行するとソート処理により場所が変わるため動き前に登録時のリプレイバックバッファを作成する
        For i As Integer = 0 To colorLoopList.Count - 1 Step 1 'ループ設定バックアップ
            ' Each inner list is copied element by element, so later edits to colorLoopList leave
            ' this pre-add snapshot unchanged.
            colorLoopBackupList.Add(New List(Of Integer))
            For j As Integer = 0 To colorLoopList(i).Count - 1 Step 1
                colorLoopBackupList(i).Add(colorLoopList(i)(j))
            Next
        Next

        'オブジェクト追加
        colorObjectList.Add(obj)

        '並び替え
        fSort = True
        ' fSort is set first so that sortColorObjectList re-sorts with the new object included;
        ' the undo record below stores the object's post-sort position.
        Call sortColorObjectList()

        'オブジェクト追加後の処理(フェードタイム0以外の場合のフェードタイムの位置の色を設定する処理。この処理はオブジェクトが追加された後なので別処理にて行う)
        If effectType = EFFECT_TYPE.SIMPLE Or effectType = EFFECT_TYPE.USER_SIMPLE Then 'シンプルカラーエフェクトは特別な処理
            ' Only simple and user-simple objects get a fade-in color here. If the new object
            ' lands at position 2, it takes position 1's FadeOutColor when its own FadeOutTime is
            ' nonzero, otherwise position 1's BaseColor. Position 0 is left alone.
            retIndex = colorObjectList.IndexOf(obj)
            If colorObjectList.Count > 1 Then '2以上のオブジェクトが存在する場合
                If retIndex > 0 Then
                    If obj.FadeOutTime <> 0 Then
                        obj.FadeInColor = colorObjectList(retIndex - 1).FadeOutColor
                    Else
                        obj.FadeInColor = colorObjectList(retIndex - 1).BaseColor
                    End If
                End If
            End If
        End If

        'オブジェクトパネル再描画
        Call refreshView()

        'アンドゥ・リドゥ用
        If flag Then
            ' Not recorded while the parent is replaying undo/redo. parameterBuffer holds the
            ' sorted index, then the group count, then each group's size followed by its members.
            ' Index 3 with groups {0,1} and {4} gives 3, 2, 2, 0, 1, 1, 4.
            If parrent.fRunUnRedo = False Then
                unreDoObj.controlType = 1
                unreDoObj.objectBuffer.Add(obj)
                unreDoObj.parameterBuffer.Add(colorObjectList.IndexOf(obj))
                unreDoObj.parameterBuffer.Add(colorLoopBackupList.Count)
                For i As Integer = 0 To colorLoopBackupList.Count - 1 Step 1
                    unreDoObj.parameterBuffer.Add(colorLoopBackupList(i).Count)
                    unreDoObj.parameterBuffer.AddRange(colorLoopBackupList(i))
                Next
                Call parrent.addUndoObject(unreDoObj)
            End If
        End If

        ' Refreshes the parent's effect-count label after a successful add.
        If Not parrent Is Nothing Then
            Call parrent.updateProjectEffectNumLabel()
        End If
        ' 0 is the success result; each failure returns an ADD_TIMELINE_OBJ_RESULT value.
        Return 0
    End Function

    ''' <summary>
    ''' index is a position in colorObjectList. With fAddUndo the removal is recorded as controlType
    ''' 2 with the same buffer layout as an add, snapshotting the loop groups before they change.
    ''' Passing False for fUpdate skips the redraw.
    ''' </summary>
    Public Sub removeColorObject(index As Integer, fAddUndo As Boolean, Optional fUpdate As Boolean = True)
        Dim obj As Object = colorObjectList(index)
        Dim undoObj As UnRedoObject
        Dim i, j As Integer

        If fAddUndo = True Then
            If parrent.fRunUnRedo = False Then 'UnRedoが終了している場合
                undoObj = New UnRedoObject()
                undoObj.controlType = 2
                undoObj.parameterBuffer.Add(colorObjectList.IndexOf(obj)) 'ソート後インデックス
                undoObj.objectBuffer.Add(obj)
                undoObj.parameterBuffer.Add(colorLoopList.Count)
                For i = 0 To colorLoopList.Count - 1 Step 1
                    undoObj.parameterBuffer.Add(colorLoopList(i).Count)
                    undoObj.parameterBuffer.AddRange(colorLoopList(i))
                Next

                Call parrent.addUndoObject(undoObj)
            End If
        End If
        colorObjectList.Remove(obj)
        ' Groups are walked from the end so that RemoveAt(i) on an emptied group does not skip the
        ' next one. Each group drops one occurrence of the removed position, and a group left
        ' empty is deleted.
        For i = colorLoopList.Count - 1 To 0 Step -1
            For j = 0 To colorLoopList(i).Count - 1 Step 1
                If colorLoopList(i).IndexOf(index) > -1 Then
                    colorLoopList(i).RemoveAt(colorLoopList(i).IndexOf(index))
                    If colorLoopList(i).Count = 0 Then 'リストに要素が無くなる場合はリストを解除する
                        colorLoopList.RemoveAt(i)
                    End If
                    If Not parrent Is Nothing Then
                        Call parrent.updateLoopSettingLabel()
                    End If
                    Exit For
                End If
            Next
        Next

        ' Positions above the removed one shift down by one so that they still name the same
        ' objects. Removing 2 from group {1,3,4} leaves {1,2,3}.
        For i = colorLoopList.Count - 1 To 0 Step -1
            For j = 0 To colorLoopList(i).Count - 1 Step 1
                If colorLoopList(i)(j) > index Then
                    colorLoopList(i)(j) -= 1 '1減らす
                End If
            Next
        Next


        If Not parrent Is Nothing Then
            Call parrent.updateProjectEffectNumLabel()
            Call parrent.updateLoopSettingLabel()
        End If

        ' Passing False here lets a caller remove several objects and redraw once at the end.
        If fUpdate Then
            fSort = True
            Call refreshView()
        End If
    End Sub

    '===================================================================================================
    'グラフ表示エリアコンテキストメニュー
    Private Sub graphAreaPanelContextMenuStrip_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles graphAreaPanelContextMenuStrip.Closed
        ' closeContextMenu is set only when the menu closes with the cursor inside
        ' graphAreaPanel's client area; nothing here clears it.
        Dim ts As Control
        ts = Me.graphAreaPanel

        If ts.ClientRectangle.Contains(ts.PointToClient(Cursor.Position)) Then
            closeContextMenu = True
        End If
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Opening(sender As Object, e As CancelEventArgs) Handles graphAreaPanelContextMenuStrip.Opening
        ' The menu opens only when ctrlMode is 2; in any other mode opening is cancelled before
        ' any item state is touched.
        If ctrlMode <> 2 Then
            e.Cancel = True
            Exit Sub
        End If

        ' Every item starts disabled on each opening, so no state carries over from the previous
        ' opening; the blocks below enable only what applies.
        graphAreaPanelContextMenuStrip_Copy.Enabled = False
        graphAreaPanelContextMenuStrip_Paste.Enabled = False
        graphAreaPanelContextMenuStrip_ReversePaste.Enabled = False
        graphAreaPanelContextMenuStrip_ObjectLoop.Enabled = False
        graphAreaPanelContextMenuStrip_LoopRelease.Enabled = False
        graphAreaPanelContextMenuStrip_Delete.Enabled = False
        graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect.Enabled = False
        graphAreaPanelContextMenuStrip_ConvertToUserEffect.Enabled = False
        graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = False

        Dim i As Integer
        ' For a single selection, Loop Release is enabled only when the selected position appears
        ' in some loop group. Convert-to-simple needs a user-simple object, and convert-to-user
        ' needs at least one user effect plus a simple or user-simple object.
        If selectObjectId >= 0 Then
            graphAreaPanelContextMenuStrip_Delete.Enabled = True
            graphAreaPanelContextMenuStrip_Copy.Enabled = True
            graphAreaPanelContextMenuStrip_ObjectLoop.Enabled = True
            graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = True

            For i = 0 To colorLoopList.Count - 1
                If colorLoopList(i).IndexOf(selectObjectId) > -1 Then
                    graphAreaPanelContextMenuStrip_LoopRelease.Enabled = True
                    Exit For
                End If
            Next
            If getEffectType(colorObjectList(selectObjectId)) = EFFECT_TYPE.USER_SIMPLE Then 'シンプルカラーエフェクト
                graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect.Enabled = True
            End If
            If (main.userEffectList.Count > 0) AndAlso (getEffectType(colorObjectList(selectObjectId)) = EFFECT_TYPE.USER_SIMPLE Or getEffectType(colorObjectList(selectObjectId)) = EFFECT_TYPE.SIMPLE) Then 'ユーザーシンプルカラーエフェクト
                graphAreaPanelContextMenuStrip_ConvertToUserEffect.Enabled = True
            End If
        End If

        ' With a range selection, one qualifying object is enough to enable each conversion item;
        ' Loop Release is never enabled from the range.
        If rangeObjectList.Count > 0 Then
            graphAreaPanelContextMenuStrip_Delete.Enabled = True
            graphAreaPanelContextMenuStrip_Copy.Enabled = True
            graphAreaPanelContextMenuStrip_ObjectLoop.Enabled = True
            graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Enabled = True

            For i = 0 To rangeObjectList.Count - 1
                If getEffectType(colorObjectList(rangeObjectList(i))) = EFFECT_TYPE.USER_SIMPLE Then 'シンプルカラーエフェクト
                    graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect.Enabled = True
                End If
                If (main.userEffectList.Count > 0) AndAlso (getEffectType(colorObjectList(rangeObjectList(i))) = EFFECT_TYPE.USER_SIMPLE Or getEffectType(colorObjectList(rangeObjectList(i))) = EFFECT_TYPE.SIMPLE) Then 'ユーザーシンプルカラーエフェクト
                    graphAreaPanelContextMenuStrip_ConvertToUserEffect.Enabled = True
                End If
            Next
        End If

        ' Both paste items depend only on main's copy buffer, not on any selection.
        If main.copyColorObjectList.Count > 0 Then
            graphAreaPanelContextMenuStrip_Paste.Enabled = True
            graphAreaPanelContextMenuStrip_ReversePaste.Enabled = True
        End If
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Copy_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_Copy.Click
        Call runCopyCommand()
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_Paste_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_Paste.Click
        Call runPasteCommand()
    End Sub

    ''' <summary>
    ''' Pastes the copied objects last-first from the current position, keeping the gaps between
    ''' their end times, so the sequence plays in reverse.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_ReversePaste_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_ReversePaste.Click
        Dim i As Integer
        Dim totalTime As Integer 'ペースト対象の総時間
        Dim pTime As Integer 'ペースト時間の開始時刻
        Dim calcTime As Integer
        Dim idx As Integer
        Dim retObj As Object = Nothing

        If main.copyColorObjectGroupType <> Me.groupType Then
            Call showOkDialog("", "コピーされているエフェクトのグループタイプが現在編集中のグループタイプと違うため貼り付けできませんでした。")
            Exit Sub
        End If

        ' The paste start is getCircleStartTime plus indexOfTimeLine.
        pTime = getCircleStartTime() + Me.indexOfTimeLine
        idx = 0
        calcTime = 0

        'ペースト対象の総時間計算
        totalTime = main.copyColorObjectList(main.copyColorObjectList.Count - 1).EndTime - main.copyColorObjectList(0).StartTime
        ' The span runs from the first copy's start to the last copy's end. Copies at 0–100 and
        ' 150–300 give 300, which must fit between pTime and timeline_len.
        If pTime + totalTime > main.timeline_len Then
            'ペースト開始時刻+ペースト対象総時間>プログラムタイムラインエフェクト設置可能時間となった場合は弾く
            Call showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
            Exit Sub
        End If

        'ペースト時間重なりチェック
        For i = main.copyColorObjectList.Count - 1 To 0 Step -1
            ' The offset grows by the distance between consecutive end times. With copies A 0–100
            ' and B 150–300 and pTime 1000, B is placed at 1000–1150 and A at 1000+200, giving
            ' 1200–1300.
            calcTime += If(i = main.copyColorObjectList.Count - 1, 0, Abs(main.copyColorObjectList(i).EndTime - main.copyColorObjectList(i + 1).EndTime))
            idx = pTime + calcTime

            ' Every target span is checked against existing objects before anything is inserted,
            ' so one conflict leaves the list unchanged.
            If Me.checkColorObjectTimeIntersects(idx, idx + main.copyColorObjectList(i).Duration, -1) Then
                Call showOkDialog("", "貼り付け先にオブジェクトが存在します。")
                Exit Sub
            End If
        Next
        'ペースト処理も上記と同様(パラメータを含めたエフェクトの複製処理を思い出す)
        pTime = getCircleStartTime() + Me.indexOfTimeLine

        ' The second pass repeats the same offset walk so that each copy lands where the check
        ' above placed it.
        idx = 0
        calcTime = 0
        For i = main.copyColorObjectList.Count - 1 To 0 Step -1 '一個ずつペーストする
            calcTime += If(i = main.copyColorObjectList.Count - 1, 0, Abs(main.copyColorObjectList(i).EndTime - main.copyColorObjectList(i + 1).EndTime))
            idx = pTime + calcTime

            ' Each pasted object is a new instance built with the constructor that takes an object
            ' of the same type.
            Select Case getEffectType(main.copyColorObjectList(i))
                Case EFFECT_TYPE.SIMPLE
                    retObj = New SimpleColorEffect(CType(main.copyColorObjectList(i), SimpleColorEffect))
                Case EFFECT_TYPE.RANDOM_FLASH
                    retObj = New RandomFlashEffect(CType(main.copyColorObjectList(i), RandomFlashEffect))
                Case EFFECT_TYPE.COLOR_FLASH
                    retObj = New ColorFlashEffect(CType(main.copyColorObjectList(i), ColorFlashEffect))
                Case EFFECT_TYPE.USER_SIMPLE
                    retObj = New UserSimpleColorEffect(CType(main.copyColorObjectList(i), UserSimpleColorEffect))
                Case EFFECT_TYPE.RAINBOW
                    retObj = New RainbowEffect(CType(main.copyColorObjectList(i), RainbowEffect))
                Case EFFECT_TYPE.CHASE
                    retObj = New ChaseEffect(CType(main.copyColorObjectList(i), ChaseEffect))
                Case EFFECT_TYPE.WAVE
                    retObj = New WaveEffect(CType(main.copyColorObjectList(i), WaveEffect))
                Case EFFECT_TYPE.RANDOM
                    retObj = New RandomEffect(CType(main.copyColorObjectList(i), RandomEffect))
            End Select
            ' The new EndTime is derived from Duration, so only the start position moves.
            retObj.StartTime = idx
            retObj.EndTime = retObj.StartTime + retObj.Duration
            ' Copies go straight into the list, bypassing addColorObject's quota checks and undo
            ' record; they are sorted once after the loop.
            Me.colorObjectList.Add(retObj)
        Next
        '並び替え
        fSort = True
        Call Me.sortColorObjectList()
        Call refreshView()
    End Sub

    ''' <summary>
    ''' A non-empty range selection takes precedence over the single selected object.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_ObjectLoop_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_ObjectLoop.Click
        If rangeObjectList.Count = 0 Then
            Call selectObjectLoop()
        Else
            Call rangeObjectLoop()
        End If
    End Sub

    ''' <summary>
    ''' Replaces each selected user-simple object with a SimpleColorEffect built from it; every
    ''' other kind is left alone. After any change, it re-sorts, clears the selection and property
    ''' views, and refreshes the parent's user-effect parameters.
    ''' </summary>
    Private Sub graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect.Click
        Dim chFlag As Boolean = False
        Dim ef As Object
        Dim se As SimpleColorEffect

        If rangeObjectList.Count = 0 Then
            If selectObjectId > -1 Then
                ef = colorObjectList(selectObjectId)
                If getEffectType(ef) = EFFECT_TYPE.USER_SIMPLE Then 'ユーザーシンプルカラーエフェクト
                    se = New SimpleColorEffect(CType(ef, UserSimpleColorEffect))
                    ' The replacement goes into the same list position, so loop-group positions
                    ' still point at it.
                    colorObjectList(colorObjectList.IndexOf(ef)) = se
                    chFlag = True
                End If
            End If
        Else
            For i = 0 To rangeObjectList.Count - 1
                ef = colorObjectList(rangeObjectList(i))
                If getEffectType(ef) = EFFECT_TYPE.USER_SIMPLE Then 'ユーザーシンプルカラーエフェクト
                    se = New SimpleColorEffect(CType(ef, UserSimpleColorEffect))
                    colorObjectList(colorObjectList.IndexOf(ef)) = se
                    chFlag = True
                End If
            Next
        End If

        If chFlag Then
            fSort = True
            Call sortColorObjectList()
            Call main.clearObjectProperty()
            Call clearRangeSelectInfo()
            selectObjectId = -1
            Call clearObjectProperty()
            Call parrent.updateUserEffectParameter(False)
            Call refreshView()
        End If
    End Sub

    Private Sub graphAreaPanelContextMenuStrip_ConvertToUserEffect_Click(sender As Object, e As EventArgs) Handles graphAreaPanelContextMenuStrip_ConvertToUserEffect.Click
        ' Stops with a message when no user colors exist, since the dialog would offer no choice.
        If parrent.userEffectList.Count = 0 Then
            Call showOkDialog("", "ユーザーカラーが作成されていません。")
            Exit Sub
        End If
        Using f = New ChangeUserEffectWindow
            Call f.setComboBoxItems(parrent.userEffectList)

            If f.ShowDialog() = DialogResult.OK Then
                Dim chFlag As Boolean = False
                ' toIndex is a position in parrent.userEffectList and is used for every object
                ' converted below.
                Dim toIndex As Integer = f.getToIndex()
                Dim ef As Object
                Dim uf As UserSimpleColorEffect

                If rangeObjectList.Count = 0 Then
                    If selectObjectId > -1 Then
                        ef = colorObjectList(selectObjectId)
                        Select Case getEffectType(ef)
                            Case EFFECT_TYPE.SIMPLE 'シンプルカラーエフェクト
                                ' A simple object is replaced by a new UserSimpleColorEffect that
                                ' takes BaseColor and Another from the chosen user effect.
                                uf = New UserSimpleColorEffect(CType(ef, SimpleColorEffect))
                                uf.UserEffectIndex = toIndex
                                uf.BaseColor = parrent.userEffectList(toIndex).BaseColor
                                uf.Another = parrent.userEffectList(toIndex).Another
                                colorObjectList(colorObjectList.IndexOf(ef)) = uf
                                chFlag = True
                            Case EFFECT_TYPE.USER_SIMPLE 'ユーザーシンプルカラーエフェクト
                                ' An existing user-simple object is changed in place; only
                                ' UserEffectIndex and BaseColor are set, and Another keeps its
                                ' value.
                                ef.UserEffectIndex = toIndex
                                ef.BaseColor = parrent.userEffectList(toIndex).BaseColor
                                chFlag = True
                        End Select
                    End If
                Else
                    For i = 0 To rangeObjectList.Count - 1
                        ef = colorObjectList(rangeObjectList(i))
                        Select Case getEffectType(ef)
                            Case EFFECT_TYPE.SIMPLE 'シンプルカラーエフェクト
                                uf = New UserSimpleColorEffect(CType(ef, SimpleColorEffect))
                                uf.UserEffectIndex = toIndex
                                uf.BaseColor = parrent.userEffectList(toIndex).BaseColor
                                uf.Another = parrent.userEffectList(toIndex).Another
                                colorObjectList(colorObjectList.IndexOf(ef)) = uf
                                chFlag = True
                            Case EFFECT_TYPE.USER_SIMPLE 'ユーザーシンプルカラーエフェクト
                                ef.UserEffectIndex = toIndex
                                ef.BaseColor = parrent.userEffectList(toIndex).BaseColor
                                chFlag = True
                        End Select
                    Next
                End If

                ' Same cleanup as the simple conversion, except that the property view is cleared
                ' through parrent.
                If chFlag Then
                    fSort = True
                    Call sortColorObjectList()
                    Call main.clearObjectProperty()
                    Call clearRangeSelectInfo()
                    selectObjectId = -1
                    Call parrent.clearObjectProperty()
                    Call parrent.updateUserEffectParameter(False)
                    Call refreshView()
                End If
            End If
        End Using
    End Sub
End Class
