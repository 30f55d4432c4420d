' Handles the graph area's right-click menu commands for the timeline control: moving the selected
' object or a range selection to a new start time chosen in a dialog, removing a loop group,
' deleting, and copying objects into shared copy buffers on main. The move and loop-removal
' commands change colorObjectList and colorLoopList and pass an UnRedoObject (controlType 5 or 7)
' to parrent.addUndoObject. Moving sorts the object list, so loop groups and undo data refer to
' objects by reference first and are turned back into post-sort indices afterwards. Copying stores
' the objects, plus the loop groups they fully cover with indices rebased to the copy list. The
' file also holds a render-visibility flag update and a polled flag for sending simulate data.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    'propaty（生成時）

    'グラフィック領域右クリックメニュー: 選択オブジェクトの開始時間設定
    Private Sub graphAreaPanelContextMenuStrip_SetSelectObjectStartTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Click
        Dim i, spd As Integer
        Dim intersectsIndexList As New List(Of Integer)
        Dim deleteLoopId As Integer
        Dim delColorObjectListByLoop As List(Of Object)
        Dim temporaryObjects As List(Of Object)
        Dim objectTime As Integer
        Dim unredoObject As New UnRedoObject
        Dim form As New ObjectStartTimeSettingWindow
        Dim fExistsRenameLoopIndex As Boolean

        Try
            'ダイアログの準備をする
            form.setTimePunc(main.time_punc)

            '操作を戻すためのデータを残す
            delColorObjectListByLoop = New List(Of Object)

            'カラーオブジェクトの総和を残す
            temporaryObjects = New List(Of Object)

            'データ操作用テンポラリデータ
            For j = 0 To colorObjectList.Count - 1
                ' Snapshot of the object references in their pre-sort order; after
                ' sortColorObjectList the original indices stored in the undo buffer are mapped to
                ' new indices through this list and IndexOf.
                temporaryObjects.Add(colorObjectList(j))
            Next

            'オブジェクト状態をundoObjectに保存する
            unredoObject.controlType = 5

            ' Without a range selection, selectObjectId is used directly as an index into
            ' colorObjectList.
            If Me.rangeObjectList.Count = 0 Then

                unredoObject.objectBuffer.Add(colorObjectList(Me.selectObjectId))
                ' Each object gets a 7-entry undo block: index, old start, new start, old end, new
                ' end, fade-in, 0; the new-start and new-end slots hold 0 until the move is
                ' applied.
                unredoObject.parameterBuffer.Add(Me.selectObjectId)
                unredoObject.parameterBuffer.Add(colorObjectList(Me.selectObjectId).StartTime)
                unredoObject.parameterBuffer.Add(0)
                unredoObject.parameterBuffer.Add(colorObjectList(Me.selectObjectId).EndTime)
                unredoObject.parameterBuffer.Add(0)
                unredoObject.parameterBuffer.Add(colorObjectList(Me.selectObjectId).FadeInTime)
                unredoObject.parameterBuffer.Add(0)


                ' The loop snapshot follows the object blocks: loop count, then for each loop its
                ' length and member indices, e.g. loops {3} and {5,6} give 2,1,3,2,5,6.
                unredoObject.parameterBuffer.Add(Me.colorLoopList.Count)
                For i = 0 To Me.colorLoopList.Count - 1
                    unredoObject.parameterBuffer.Add(Me.colorLoopList(i).Count)
                    For j = 0 To Me.colorLoopList(i).Count - 1
                        unredoObject.parameterBuffer.Add(Me.colorLoopList(i)(j))
                    Next
                Next


                Call form.setTimeCode(colorObjectList(Me.selectObjectId).StartTime)
                Call form.setObjectLength(colorObjectList(Me.selectObjectId).Duration)


                ' Cancelling leaves the data unchanged and records no undo; the Finally block
                ' still disposes the dialog.
                If form.ShowDialog() = DialogResult.Cancel Then
                    Exit Sub
                End If


                'オブジェクトの移動先の時間に既に他のオブジェクトが存在していないか確認する
                If checkColorObjectTimeIntersects(form.getTimeCode, form.getTimeCode + colorObjectList(Me.selectObjectId).Duration, selectObjectId) Then
                    showOkDialog("", "指定した時間は他のオブジェクトと重なります。")
                    Exit Sub
                End If


                'ループを移動させる対象のループを取得する
                For j = 0 To Me.colorLoopList.Count - 1
                    ' Only a loop whose sole member is the selected object is removed; its object
                    ' reference is kept so the loop can be rebuilt with the post-sort index.
                    If Me.colorLoopList(j).Count = 1 AndAlso Me.colorLoopList(j)(0) = Me.selectObjectId Then
                        delColorObjectListByLoop.Add(Me.colorObjectList(Me.selectObjectId))
                        Me.colorLoopList.RemoveAt(j)
                        If Me.parrent IsNot Nothing Then Me.parrent.updateLoopSettingLabel()
                        Exit For
                    End If
                Next


                'オブジェクトをセットする
                colorObjectList(selectObjectId).StartTime = form.getTimeCode
                ' EndTime is derived from Duration so the length is preserved, e.g. a new start of
                ' 1000 with duration 250 gives an end of 1250.
                colorObjectList(selectObjectId).EndTime = colorObjectList(selectObjectId).StartTime + colorObjectList(selectObjectId).Duration

                'undoObjectを設定する
                unredoObject.parameterBuffer(2) = colorObjectList(Me.selectObjectId).StartTime
                unredoObject.parameterBuffer(4) = colorObjectList(Me.selectObjectId).EndTime

                '変更されたオブジェクトの設定値を保存
                setObjectProperty(Me.colorObjectList(Me.selectObjectId), Me, Me.selectObjectId)
            Else


                '選択範囲に含まれるオブジェクトのID
                For j = 0 To Me.rangeObjectList.Count - 1

                    ' The same 7-entry block is written per range object, so block j starts at
                    ' index 7*j.
                    unredoObject.objectBuffer.Add(colorObjectList(Me.rangeObjectList(j)))
                    unredoObject.parameterBuffer.Add(Me.rangeObjectList(j))
                    unredoObject.parameterBuffer.Add(colorObjectList(Me.rangeObjectList(j)).StartTime)
                    unredoObject.parameterBuffer.Add(0)
                    unredoObject.parameterBuffer.Add(colorObjectList(Me.rangeObjectList(j)).EndTime)
                    unredoObject.parameterBuffer.Add(0)
                    unredoObject.parameterBuffer.Add(colorObjectList(Me.rangeObjectList(j)).FadeInTime)
                    unredoObject.parameterBuffer.Add(0)
                Next

                unredoObject.parameterBuffer.Add(Me.colorLoopList.Count)
                For i = 0 To Me.colorLoopList.Count - 1
                    unredoObject.parameterBuffer.Add(Me.colorLoopList(i).Count)
                    For j = 0 To Me.colorLoopList(i).Count - 1
                        unredoObject.parameterBuffer.Add(Me.colorLoopList(i)(j))
                    Next
                Next


                'オブジェクトの時間を計算する
                'スペース
                For j = 0 To Me.rangeObjectList.Count - 1
                    ' Despite its name, this list holds each range object's original start time in
                    ' rangeObjectList order; it is used later to keep the spacing between objects.
                    intersectsIndexList.Add(Me.colorObjectList(Me.rangeObjectList(j)).StartTime)
                Next
                '範囲
                spd = Me.colorObjectList(Me.rangeObjectList(Me.rangeObjectList.Count - 1)).EndTime - Me.colorObjectList(Me.rangeObjectList(0)).StartTime


                '生成時のオブジェクト時間をセット
                form.setTimeCode(Me.colorObjectList(Me.rangeObjectList(0)).StartTime)
                form.setObjectLength(spd)


                If form.ShowDialog() = DialogResult.Cancel Then
                    Exit Sub
                End If

                'オブジェクトの移動先の時間に既に他のオブジェクトが存在していないか確認する
                If checkColorObjectTimeIntersects(form.getTimeCode, form.getTimeCode + spd, Me.rangeObjectList.ToArray) Then
                    showOkDialog("", "指定した時間は他のオブジェクトと重なります。")
                    Exit Sub
                End If


                'ループを移動させる対象のループを取得する
                For j = 0 To Me.colorLoopList.Count - 1
                    ' A loop group is removed only when every one of its members is in the range,
                    ' and at most one group is removed because of the Exit For.
                    Dim existsRange As Boolean = True
                    For l = 0 To Me.colorLoopList(j).Count - 1
                        If Me.rangeObjectList.IndexOf(Me.colorLoopList(j)(l)) = -1 Then
                            existsRange = False
                        End If
                    Next
                    If existsRange Then
                        For l = 0 To Me.colorLoopList(j).Count - 1
                            delColorObjectListByLoop.Add(Me.colorObjectList(Me.colorLoopList(j)(l)))
                        Next
                        Me.colorLoopList.RemoveAt(j)
                        If Me.parrent IsNot Nothing Then Me.parrent.updateLoopSettingLabel()
                        Exit For
                    End If
                Next

                ' spd is reused from here as the cumulative offset from the new start time.
                spd = 0


                'オブジェクトをセットする
                For j = 0 To Me.rangeObjectList.Count - 1

                    ' The offset adds up the gaps between consecutive original starts, e.g. starts
                    ' 100, 300 and 450 moved to 1000 become 1000, 1200 and 1350.
                    spd += If(j = 0, 0, intersectsIndexList(j) - intersectsIndexList(j - 1))

                    'オブジェクトの時間を移動させる
                    '先頭を取得
                    objectTime = form.getTimeCode + spd

                    '開始時間を変更
                    Me.colorObjectList(Me.rangeObjectList(j)).StartTime = objectTime
                    Me.colorObjectList(Me.rangeObjectList(j)).EndTime = objectTime + Me.colorObjectList(Me.rangeObjectList(j)).Duration


                    'undoObjectを設定する
                    unredoObject.parameterBuffer(7 * j + 2) = colorObjectList(Me.rangeObjectList(j)).StartTime
                    unredoObject.parameterBuffer(7 * j + 4) = colorObjectList(Me.rangeObjectList(j)).EndTime

                Next
            End If

            'シーケンスが変更されたフラグを立てる
            Me.fSort = True


            'ソート
            sortColorObjectList()

            '重複したループを取得する
            If delColorObjectListByLoop.Count > 0 Then
                ' After the sort, this looks for an existing loop that already contains every
                ' saved object at its new index; if one is found, no loop is re-created.
                For j = 0 To Me.colorLoopList.Count - 1
                    Dim f As Boolean = True
                    For k = 0 To delColorObjectListByLoop.Count - 1
                        deleteLoopId = Me.colorLoopList(j).IndexOf(Me.colorObjectList.IndexOf(delColorObjectListByLoop(k)))
                        If deleteLoopId = -1 Then
                            f = False
                            Exit For
                        End If
                    Next
                    If f Then
                        fExistsRenameLoopIndex = True
                        Exit For
                    End If
                Next
            End If


            '該当のループが存在しなかった場合、新規作成する
            If Not fExistsRenameLoopIndex AndAlso delColorObjectListByLoop.Count > 0 Then
                ' Otherwise the removed loop is rebuilt at the end of colorLoopList from the
                ' post-sort indices of the saved objects.
                Me.colorLoopList.Add(New List(Of Integer))

                For j = 0 To delColorObjectListByLoop.Count - 1
                    Me.colorLoopList(Me.colorLoopList.Count - 1).Add(Me.colorObjectList.IndexOf(delColorObjectListByLoop(j)))
                Next
            End If

            '操作を戻すためのデータ
            'ソート後のオブジェクトのIDに置き換える
            If Me.rangeObjectList.Count > 0 Then
                ' Slot 0 of each block still holds the pre-sort index; it is replaced with the
                ' object's index after sorting by looking up the same reference.
                For j = 0 To Me.rangeObjectList.Count - 1
                    unredoObject.parameterBuffer(7 * j + 0) = Me.colorObjectList.IndexOf(temporaryObjects(unredoObject.parameterBuffer(7 * j + 0)))
                Next
            Else
                unredoObject.parameterBuffer(0) = Me.colorObjectList.IndexOf(temporaryObjects(unredoObject.parameterBuffer(0)))
            End If

            '操作を戻すためのデータを記録
            parrent.addUndoObject(unredoObject)
            Me.refreshView()
        Finally
            ' Finally also runs on the Exit Sub paths for cancel and overlap, so the dialog is
            ' disposed on every path.
            If form IsNot Nothing Then form.Dispose()
        End Try
    End Sub

    'コンテンツ更新フラグを最新にする
    Public Sub updateContentsDrawFlag()
        ' In ctrlMode 2, or when main is absent, the control always renders; otherwise it renders
        ' only if its bounds, shifted by the panel's scroll offset, meet the panel's visible area.
        If ctrlMode = 2 Then
            fContentsRender = True
        ElseIf main Is Nothing Then
            fContentsRender = True
        Else
            ' AutoScrollPosition.Y is negative when scrolled, e.g. Location.Y 800 scrolled by 500
            ' tests a top at 300 against the panel height.
            fContentsRender = New Rectangle(0, 0, main.timeLineBasePanel.Width, main.timeLineBasePanel.Height).IntersectsWith(New Rectangle(Me.Location.X, Me.Location.Y + main.timeLineBasePanel.AutoScrollPosition.Y, Me.Width, Me.Height))
        End If
    End Sub

    '選択しているカラーオブジェクトに適用されているループを解除する
    Private Sub graphAreaPanelContextMenuStrip_LoopRelease_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_LoopRelease.Click
        ' -1 means that no loop containing the selected object has been found; the first matching
        ' loop is used.
        Dim deleteLoopId As Integer = -1
        Dim unredoObject As New UnRedoObject

        '確認ダイアログを表示
        If showOkCancelDialog("", "選択されているオブジェクトが登録されているループグループを削除します。" & vbCrLf & "宜しいですか？") = DialogResult.Cancel Then
            Exit Sub
        End If

        '選択オブジェクトのIDを検索する
        For i = 0 To Me.colorLoopList.Count - 1
            If Me.colorLoopList(i).IndexOf(selectObjectId) > -1 Then
                deleteLoopId = i
                Exit For
            End If
        Next

        ' If the selected object is in no loop, nothing is recorded or changed.
        If deleteLoopId = -1 Then
            Return
        End If

        '操作を戻すためのデータ
        unredoObject.controlType = 7
        ' Undo data for type 7 is the loop's position, its member count and its members, recorded
        ' before RemoveAt so the loop can be put back at the same index.
        unredoObject.parameterBuffer.Add(deleteLoopId)
        unredoObject.parameterBuffer.Add(Me.colorLoopList(deleteLoopId).Count)
        unredoObject.parameterBuffer.AddRange(Me.colorLoopList(deleteLoopId))
        parrent.addUndoObject(unredoObject)

        Me.colorLoopList.RemoveAt(deleteLoopId)

        If parrent IsNot Nothing Then
            parrent.updateLoopSettingLabel()

        End If
        Me.refreshView()
    End Sub

    'Simulate用
    Public Function isSendSimulate() As Boolean
        Return fSimulateSend
    End Function

    'Simulate用
    Public Function getSendSimulateData() As Byte()
        ' The flag is cleared before the data is returned, so isSendSimulate reports False until
        ' something sets it again.
        fSimulateSend = False
        Return simulateBinary.ToArray
    End Function

    Private Sub graphAreaPanelContextMenuStrip_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles graphAreaPanelContextMenuStrip_Delete.Click
        Me.runDeleteCommand()
    End Sub

    '選択または範囲選択されているカラーオブジェクトをコピーする
    Public Sub runCopyCommand()
        'コピー元のコントロールタイプを記録する
        main.copyColorObjectGroupType = groupType

        ' A single selection takes priority over a range selection; with neither, only the group
        ' type is recorded.
        If selectObjectId > -1 Then
            Call selectCopy()
        ElseIf rangeObjectList.Count > 0 Then
            Call rangeCopy()
        End If
    End Sub

    '選択されているカラーオブジェクトをコピーする
    Private Sub selectCopy()
        If selectObjectId = -1 Then
            Exit Sub
        End If

        main.copyColorObjectList.Clear()
        ' The copy buffer is cleared first, so a copy always replaces the previous one.
        main.copyColorObjectList.Add(Me.colorObjectList(selectObjectId))

        main.copyColorObjectLoopList.Clear()
        For i = 0 To Me.colorLoopList.Count - 1
            ' Only a loop made up of just this object is copied, with its member rewritten as
            ' index 0 of the copy list.
            If Me.colorLoopList(i).IndexOf(selectObjectId) > -1 AndAlso Me.colorLoopList(i).Count = 1 Then
                '新しいループを作成する
                main.copyColorObjectLoopList.Add(New List(Of Integer))
                '新しいループにカラーオブジェクトの要素を追加する
                main.copyColorObjectLoopList(main.copyColorObjectLoopList.Count - 1).Add(0)
            End If
        Next
    End Sub

    Private Sub rangeCopy()
        Dim colorCount, i, j As Integer

        main.copyColorObjectList.Clear()

        '操作を行った時のオブジェクトを記録する
        For j = 0 To rangeObjectList.Count - 1
            ' The copy list keeps rangeObjectList order, which the loop indices below depend on.
            main.copyColorObjectList.Add(Me.colorObjectList(rangeObjectList(j)))
        Next


        '各ループグループのカラーオブジェクトが囲われた状況を記録する
        main.copyColorObjectLoopList.Clear()
        ' A loop is copied only if all of its members lie in the range; members are rewritten as
        ' positions in rangeObjectList, e.g. range [4,7,9] with loop {7,9} gives {1,2}.
        For i = 0 To Me.colorLoopList.Count - 1
            colorCount = 0
            '全ループグループをチェックし、囲われたカラーオブジェクトの数をカウントする
            For j = 0 To rangeObjectList.Count - 1

                If Me.colorLoopList(i).IndexOf(rangeObjectList(j)) > -1 Then
                    colorCount += 1
                End If
            Next

            'カウントされたカラーオブジェクトの数がループグループに登録されているカラーオブジェクト数と一致した場合
            If Me.colorLoopList(i).Count = colorCount Then

                '新しいループを作成する
                main.copyColorObjectLoopList.Add(New List(Of Integer))

                '新しいループにカラーオブジェクトの要素を追加する
                For j = 0 To Me.colorLoopList(i).Count - 1
                    main.copyColorObjectLoopList(main.copyColorObjectLoopList.Count - 1).Add(rangeObjectList.IndexOf(Me.colorLoopList(i)(j)))
                Next
            End If
        Next

        ' The duration is the absolute distance between the range ends whichever way the range was
        ' dragged, e.g. 900 and 300 give 600.
        main.copyDuration = Math.Max(Me.rangeStart, Me.rangeEnd) - Math.Min(Me.rangeStart, Me.rangeEnd)

    End Sub

End Class
