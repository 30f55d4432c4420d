' Manages the palette of user-defined color effects, shown as a three-column grid of swatches. It
' paints the grid and selects a swatch on click. A double-click edits the swatch's colors in the
' palette dialog that matches the group's palette type. Dragging a swatch onto the timeline graph
' places a UserSimpleColorEffect tied to that entry by index: MouseDown sets userEffectSelectIndex
' and isGrabEffect, MouseMove shows the floating grabColorPanel and tracks the time under the
' cursor, and MouseUp drops the effect and clears the flag. removeUserEffectBase deletes a palette
' entry, removes or converts the timeline objects that use it, renumbers the rest and stores all
' of it in one UnRedoObject.
Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    '-------------------------------------------------------------------------------
    'ユーザー用の色定義を削除する
    '[引数]index:削除する色のインデックス
    '[引数]mode:sourceのモード. 0:Objectのパレットを削除するモード. 1:Objectのパレット上の色をシンプルカラーに変換する.
    '・UnRedoObject.parameterBuffer:
    '　removeUserEffectBase       :削除するuserEffectList.Indexの値
    '　removeUserEffectBase       :モード(list.Add()の値)
    '　removeUserEffectBase       :削除した色の挿入位置
    '　removeUserEffectBase       :削除時点でのcolorLoopListの数
    '　removeUserEffectBase       :colorLoopList1つ目の数
    '　removeUserEffectBase       :colorLoopListの要素
    '　removeUserEffectBase       :colorLoopList2つ目の数
    '　removeUserEffectBase       :colorLoopListの要素
    '　Object.parameterBuffer:
    '　removeUserColor(index)     :ColorObjectListのインデックス
    '　removeUserColor(index)     :タイプによって異なる: type0 -> 0(ColorLoopListの再生カウントの個数) , type2 ->1(再生カウント) type4 ->0(colorObject)
    '　removeUserColor.srcList    :削除するColorObjectのsrcListの開始位置
    '　removeUserColor.srcListCount:削除するColorObjectのsrcListの個数
    '-------------------------------------------------------------------------------
    Public Sub removeUserEffectBase(ByVal index As Integer, ByVal mode As Integer, Optional ByVal fNewUndo As Boolean = True)
        Dim srcListBuffer As List(Of Integer)

        Dim colorObject As Object
        Dim simpleEffect As SimpleColorEffect
        Dim undoObject As New UnRedoObject

        '実行バッファ保存
        userEffectCommands.Add(If(mode = 0, 0, 1))
        ' The command list gets 0 for delete mode and 1 for any other mode, paired with the index
        ' as text in userEffectParameters; the position of this pair goes into the undo record
        ' below.
        userEffectParameters.Add(CStr(index))

        ' The undo record's parameterBuffer holds index, mode, the position of the command just
        ' logged, the number of color loop lists, then each list as its count followed by its
        ' elements; e.g. lists {5,6,7} and {9} append 2, 3, 5, 6, 7, 1, 9. Per-object entries from
        ' the loop below follow.
        undoObject.controlType = 10
        undoObject.objectBuffer.Add(userEffectList(index))
        undoObject.parameterBuffer.Add(index)                       'リスト削除位置
        undoObject.parameterBuffer.Add(mode)                        'リスト削除モード
        undoObject.parameterBuffer.Add(userEffectCommands.Count - 1)
        undoObject.parameterBuffer.Add(programTimeLine.colorLoopList.Count)

        ' The loop lists are captured before anything is removed, so the record holds them as they
        ' stood before the deletion.
        For i As Integer = 0 To programTimeLine.colorLoopList.Count - 1
            undoObject.parameterBuffer.Add(programTimeLine.colorLoopList(i).Count)
            undoObject.parameterBuffer.AddRange(programTimeLine.colorLoopList(i))
        Next

        '通常リストから削除
        userEffectList.RemoveAt(index)

        ' Walks from the end so that, when removeColorObject drops the entry at i, the entries
        ' still to be visited keep their indices; i is also stored as the object's position in the
        ' record.
        For i As Integer = programTimeLine.colorObjectList.Count - 1 To 0 Step -1
            '色オブジェクトのユーザー色を削除するコマンドを実行
            colorObject = programTimeLine.colorObjectList(i)
            ' Type 3 objects are bound to one palette entry through UserEffectIndex; types 2, 5,
            ' 6, 7 and 8 clean up through removeUserColor, which returns the data it took out.
            Select Case getEffectType(colorObject)
                Case 3
                    If colorObject.UserEffectIndex = index Then

                        undoObject.objectBuffer.Add(colorObject)
                        undoObject.parameterBuffer.Add(i)

                        ' Mode 1 keeps the object on the timeline as a SimpleColorEffect built
                        ' from it, written into the same slot; other modes remove it. Either way
                        ' the original object and its position are already in the record.
                        If mode = 1 Then
                            '対象オブジェクトを単色に変換
                            simpleEffect = New SimpleColorEffect(CType(colorObject, UserSimpleColorEffect))
                            programTimeLine.colorObjectList(programTimeLine.colorObjectList.IndexOf(colorObject)) = simpleEffect

                        Else
                            programTimeLine.removeColorObject(i, False, False)

                        End If

                    ElseIf colorObject.UserEffectIndex > index Then
                        ' Entries after the removed one move down by one in userEffectList, so
                        ' references above index drop by one; e.g. deleting entry 1 turns an
                        ' object's index 3 into 2.
                        colorObject.UserEffectIndex -= 1
                    End If

                Case 2, 5, 6
                    srcListBuffer = colorObject.removeUserColor(index, userEffectList)
                    ' An empty result means nothing was taken from this object, so it gets no
                    ' entry in the record.
                    If srcListBuffer.Count > 0 Then
                        undoObject.objectBuffer.Add(colorObject)
                        undoObject.parameterBuffer.Add(i)

                        ' Stores the number of triples in the returned list, e.g. 6 values give 2,
                        ' then the values themselves; with a length that is a multiple of 3 the
                        ' division is exact.
                        undoObject.parameterBuffer.Add(CInt(srcListBuffer.Count / 3))
                        '削除されたcolorObjecのsrcListプロパティの値を記録
                        undoObject.parameterBuffer.AddRange(srcListBuffer.ToArray())
                    End If
                Case 7, 8

                    ' For these types only the object and the returned values are stored, with no
                    ' position or count.
                    srcListBuffer = colorObject.removeUserColor(index, userEffectList)
                    '削除時にUnRedoしか無かった場合登録しない
                    If srcListBuffer.Count > 0 Then
                        undoObject.objectBuffer.Add(colorObject)
                        undoObject.parameterBuffer.AddRange(srcListBuffer.ToArray())
                    End If

            End Select
        Next
        ' The list is re-sorted after objects were removed or replaced; fSort is set first.
        programTimeLine.fSort = True
        programTimeLine.sortColorObjectList()
        programTimeLine.refreshView()

        '処理後表示を初期化する
        If fNewUndo Then
            ' With fNewUndo False the record is appended directly to undoList instead of being
            ' passed to addUndoObject.
            addUndoObject(undoObject)
        Else
            undoList.Add(undoObject)
        End If

        ' Selection is cleared because the selected index may no longer exist or may now point at
        ' a different entry.
        programTimeLine.selectObjectId = -1
        userEffectSelectIndex = -1
        clearObjectProperty()
        updateUserEffectPanelSize()
        userEffectPanel.Refresh()
        main.refreshAllTimeline()
    End Sub

    ''' <summary>
    ''' A double-click on a selected swatch opens a color editor; any other press hit-tests the grid
    ''' and may begin a drag. The press point comes from Cursor.Position, not from e.
    ''' </summary>
    Private Sub userEffectPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles userEffectPanel.MouseDown
        Dim p As Point = userEffectPanel.PointToClient(Cursor.Position)
        Dim r As Rectangle
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim undoObject As New UnRedoObject

        Dim paletteType As Integer = Common.getPaletteType(programTimeLine.groupType)
        ' A double-click needs an existing selection, which the first click of the pair will have
        ' set through the hit-test branch.
        If userEffectList.Count > 0 And e.Clicks = 2 And userEffectSelectIndex > -1 Then
            ' Undo record 12 holds index, old ARGB and old Another; the new ARGB and Another are
            ' appended and the record is stored only when the dialog returns OK.
            undoObject.controlType = 12
            undoObject.parameterBuffer.Add(userEffectSelectIndex)
            undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).BaseColor.toArgb())
            undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).Another)
            main.startGroupSimulate()

            '色設定ウィンドウを開く
            If paletteType = 0 Then
                ' Palette type 0 edits only Another, and BaseColor is derived from it with
                ' getAnotherColor and the timeline's anotherType; this branch does not call
                ' setObjectProperty.
                main.onePaletteWindow.groupId = programTimeLine.myId
                main.onePaletteWindow.setColorParam(userEffectList(userEffectSelectIndex).Another, main.paletteHistory(programTimeLine.groupType), main.paletteUserColor(programTimeLine.groupType), programTimeLine.anotherType)
                If main.onePaletteWindow.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    userEffectList(userEffectSelectIndex).Another = main.onePaletteWindow.getAnother()
                    userEffectList(userEffectSelectIndex).BaseColor = Common.getAnotherColor(programTimeLine.anotherType, userEffectList(userEffectSelectIndex).Another)
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).BaseColor.toArgb())
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).Another)
                    Me.Refresh()
                    updateUserEffectParameter(False)
                    refreshView()
                    addUndoObject(undoObject)
                End If
            ElseIf paletteType = 2 Then
                main.rgwPaletteWindow.groupId = programTimeLine.myId
                main.rgwPaletteWindow.setColorParam(userEffectList(userEffectSelectIndex).BaseColor, userEffectList(userEffectSelectIndex).Another, main.paletteHistory(programTimeLine.groupType), main.paletteUserColor(programTimeLine.groupType))
                If main.rgwPaletteWindow.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    userEffectList(userEffectSelectIndex).BaseColor = main.rgwPaletteWindow.getColor()
                    userEffectList(userEffectSelectIndex).Another = main.rgwPaletteWindow.getAnother()
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).BaseColor.toArgb())
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).Another)
                    Me.Refresh()
                    updateUserEffectParameter(False)
                    setObjectProperty(userEffectList(userEffectSelectIndex), programTimeLine, userEffectSelectIndex)
                    refreshView()
                    addUndoObject(undoObject)
                End If
            ElseIf paletteType = 4 Then
                ' Palette type 4 takes only a base color; Another is set to 0.
                main.uwPalette.groupId = programTimeLine.myId
                main.uwPalette.setColorParam(userEffectList(userEffectSelectIndex).BaseColor, userEffectList(userEffectSelectIndex).Another, main.paletteHistory(programTimeLine.groupType), main.paletteUserColor(programTimeLine.groupType))
                If main.uwPalette.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    userEffectList(userEffectSelectIndex).BaseColor = main.uwPalette.getColor()
                    userEffectList(userEffectSelectIndex).Another = 0
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).BaseColor.toArgb())
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).Another)
                    Me.Refresh()
                    updateUserEffectParameter(False)
                    setObjectProperty(userEffectList(userEffectSelectIndex), programTimeLine, userEffectSelectIndex)
                    refreshView()
                    addUndoObject(undoObject)
                End If
            Else
                ' Every other palette type uses the general palette window, which returns both
                ' base color and Another.
                main.paletteWindow.groupId = programTimeLine.myId
                main.paletteWindow.setColorParam(userEffectList(userEffectSelectIndex).BaseColor, main.paletteHistory(programTimeLine.groupType), main.paletteUserColor(programTimeLine.groupType), programTimeLine.anotherType, userEffectList(userEffectSelectIndex).Another)
                If main.paletteWindow.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    userEffectList(userEffectSelectIndex).BaseColor = main.paletteWindow.getColor()
                    userEffectList(userEffectSelectIndex).Another = main.paletteWindow.getAnother()
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).BaseColor.toArgb())
                    undoObject.parameterBuffer.Add(userEffectList(userEffectSelectIndex).Another)
                    Me.Refresh()
                    updateUserEffectParameter(False)
                    setObjectProperty(userEffectList(userEffectSelectIndex), programTimeLine, userEffectSelectIndex)
                    refreshView()
                    addUndoObject(undoObject)

                End If
            End If
            ' After the dialog the method clears the grab and returns before the panel refresh,
            ' unless a grab is still active and main.indexOfTimeLineList is not -1.
            If Not isGrabEffect Or main.indexOfTimeLineList = -1 Then
                isGrabEffect = False
                Return
            End If
        Else
            userEffectSelectIndex = -1
            For k As Integer = 0 To userEffectList.Count - 1
                ' Same layout as Paint: cell k sits at column k Mod 3 and row k \ 3 on a 60-pixel
                ' pitch with 50-pixel squares; e.g. k = 4 gives i = 1, j = 1 and the rectangle
                ' (70, 70, 50, 50). A press in the 10-pixel gaps selects nothing.
                r = New Rectangle(10 + 60 * i, 10 + j * 60, 50, 50)
                If r.Contains(p) Then
                    userEffectSelectIndex = k
                    setObjectProperty(userEffectList(k), programTimeLine, k)
                    Exit For
                End If
                i += 1
                If i Mod 3 = 0 Then
                    i = 0 : j += 1
                End If
            Next

            ' The remove button is enabled only while a swatch is selected.
            removeUserEffectButton.Enabled = False
            If userEffectSelectIndex > -1 Then
                Cursor.Current = Cursors.Hand
                ' Starts a drag; MouseMove and MouseUp act only while this flag is set.
                isGrabEffect = True
                removeUserEffectButton.Enabled = True
            End If
        End If
        userEffectPanel.Refresh()
    End Sub


    ''' <summary>
    ''' While a swatch is grabbed, the floating color panel follows the cursor and the label shows
    ''' the time under it on the graph. WinForms captures the mouse for the control that received
    ''' MouseDown, so these events keep arriving while the cursor is over the graph.
    ''' </summary>
    Private Sub userEffectPanel_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles userEffectPanel.MouseMove
        If Not isGrabEffect Then Return
        If isGrabEffect Then
            grabColor = userEffectList(userEffectSelectIndex).BaseColor
            grabColorPanel.Visible = True
            ' The cursor is converted to form coordinates for the floating panel's location.
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            grabColorPanel.BringToFront()
        End If
        ' The graph-local cursor position feeds updateIndexOfTimeLine; the label then reads the
        ' result through programTimeLine.indexOfTimeLine.
        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

    Private Sub userEffectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles userEffectPanel.MouseUp
        grabColorPanel.Visible = False

        Cursor.Current = Cursors.Default
        If Not isGrabEffect Then
            isGrabEffect = False
            Return
        End If

        With programTimeLine
            Dim p = .graphAreaPanel.PointToClient(Cursor.Position)
            Dim rect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            Dim r As Integer
            ' Start time is the scroll position times a quarter of circleTime plus the index under
            ' the cursor; e.g. Value 2, circleTime 400 and indexOfTimeLine 15 give 2 * 100 + 15 =
            ' 215.
            Dim t As Integer = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)
            Dim effect As UserSimpleColorEffect

            ' The drop counts only inside the graph's client area; anywhere else the grab just
            ' ends.
            If rect.Contains(p) Then
                effect = New UserSimpleColorEffect(t, t + newObjectLength)
                effect.BaseColor = userEffectList(userEffectSelectIndex).BaseColor
                effect.Another = userEffectList(userEffectSelectIndex).Another
                ' UserEffectIndex ties the new object to the palette entry, which
                ' removeUserEffectBase later matches in its type 3 case.
                effect.UserEffectIndex = userEffectSelectIndex
                ' Result codes 1 and 6 produce a message; other values are not reported here.
                r = .addColorObject(effect, True)
                If r = 1 Then
                    showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf r = 6 Then
                    showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
            ' The grab always ends here, and fade parameters are updated whether or not an object
            ' was placed.
            isGrabEffect = False
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' Draws each swatch in the same grid the hit-test uses; its fill depends on the group's
    ''' palette type, and the border marks the selection.
    ''' </summary>
    Private Sub userEffectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles userEffectPanel.Paint
        Dim g As Graphics = e.Graphics
        Dim br As Brush
        Dim p As Pen
        Dim r As Rectangle
        Dim i As Integer = 0
        Dim j As Integer = 0

        For k As Integer = 0 To userEffectList.Count - 1
            r = New Rectangle(10 + 60 * i, 10 + j * 60, 50, 50)
            ' Palette types with no case here draw only the border.
            Select Case getPaletteType(programTimeLine.groupType)
                Case 0
                    br = New SolidBrush(getAnotherColor(programTimeLine.anotherType, userEffectList(k).Another)) : g.FillRectangle(br, r) : br.Dispose()
                Case 1
                    br = New SolidBrush(userEffectList(k).BaseColor) : g.FillRectangle(br, r) : br.Dispose()
                    '副色
                    If programTimeLine.anotherType <> -1 Then
                        ' A 10-by-10 inset at offset (20, 20), centred in the 50-pixel square,
                        ' shows the secondary color when anotherType is not -1.
                        Dim sub_r = New Rectangle(r.X + 20, r.Y + 20, 10, 10)
                        br = New SolidBrush(getAnotherColor(programTimeLine.anotherType, userEffectList(k).Another)) : g.FillRectangle(br, sub_r) : br.Dispose()
                    End If
                Case 2
                    br = New SolidBrush(userEffectList(k).BaseColor) : g.FillRectangle(br, r) : br.Dispose()
                    '副色
                    If programTimeLine.anotherType <> -1 Then
                        Dim sub_r = New Rectangle(r.X + 20, r.Y + 20, 10, 10)
                        ' Palette type 2 draws Another as a gray level with equal R, G and B.
                        br = New SolidBrush(Color.FromArgb(userEffectList(k).Another, userEffectList(k).Another, userEffectList(k).Another)) : g.FillRectangle(br, sub_r) : br.Dispose()
                    End If
                Case 4
                    ' Palette type 4 derives the main color from the R channel through
                    ' getColorFromLavel with the umber color, and the inset shows G as gray.
                    br = New SolidBrush(getColorFromLavel(Common.getUmberColor(), userEffectList(k).BaseColor.R)) : g.FillRectangle(br, r) : br.Dispose()
                    '副色
                    If programTimeLine.anotherType <> -1 Then
                        Dim sub_r = New Rectangle(r.X + 20, r.Y + 20, 10, 10)
                        br = New SolidBrush(Color.FromArgb(userEffectList(k).BaseColor.G, userEffectList(k).BaseColor.G, userEffectList(k).BaseColor.G)) : g.FillRectangle(br, sub_r) : br.Dispose()
                    End If
            End Select
            ' The selected swatch gets a red border, all others black.
            p = New Pen(If(k = userEffectSelectIndex, Color.Red, Color.Black), 2)
            g.DrawRectangle(p, r)
            p.Dispose()

            i += 1
            If i Mod 3 = 0 Then
                i = 0 : j += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the selection from outside and repaints; grab state, the remove button and the property
    ''' panel are left as they are.
    ''' </summary>
    Public Sub setUserEffectSelectIndex(ByVal index As Integer)
        userEffectSelectIndex = index
        userEffectPanel.Refresh()
    End Sub

    Private Sub updateUserEffectPanelSize()
        ' Height grows by 70 for each full row of three: 0 to 2 entries give 70 and 3 to 5 give
        ' 140. The width of 210 fits three 60-pixel columns.
        userEffectPanel.Size = New Size(210, 70 + 70 * (userEffectList.Count \ 3))
        userEffectPanel.Refresh()
    End Sub

End Class
