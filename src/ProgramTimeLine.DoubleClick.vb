' Handles two mouse events on the timeline's graph panel: a double-click opens a color editor for
' the selected object, and leaving the panel clears the drag and hover state. The double-click
' acts only on the object that is already selected. It picks a dialog from the object's effect
' type and the group's palette type, writes the chosen values back, refreshes this control and
' parrent, and pushes an undo record of old and new values. The palette dialogs are single
' instances held by main and reused for every edit, so groupId and setColorParam are set before
' each ShowDialog.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    ' タイムラインに関連づけられているオブジェクトのリスト
    ' 選択中のオブジェクトID
    ' 終端が選択されているか
    ' 再生中の色のインデックス
    ' マウスカーソルをタイムラインから出してもGrab状態にするために使用
    ' 再生中の色のインデックスの更新チェック用

    Private Sub graphAreaPanel_DoubleClick(sender As Object, e As System.EventArgs) Handles graphAreaPanel.DoubleClick

        ' The undo record is filled in as the handler goes but is passed to parrent.addUndoObject
        ' only after a dialog returns OK; on cancel it is dropped and no undo entry appears.
        Dim undoObj As New UnRedoObject
        ' Looks up the object under the current timeline position; Nothing means the double-click
        ' landed on empty space.
        Dim editColorObject = getContaintsViewObject(indexOfTimeLine)
        Dim isShowPaleteWindow As Boolean = False
        Dim paletteType As Integer = Common.getPaletteType(Me.groupType)

        If editColorObject Is Nothing Then
            Exit Sub
        End If
        ' A double-click edits only the object that is already selected; double-clicking a
        ' different object leaves it untouched.
        If Me.colorObjectList.IndexOf(editColorObject) <> selectObjectId Then
            Exit Sub
        End If

        ' Removes any cursor confinement and resets the cursor so the pointer can move freely over
        ' the modal dialogs opened below.
        Cursor.Clip = Nothing
        Cursor.Current = Cursors.Default

        Dim effectType As Integer = Common.getEffectType(editColorObject)
        ' Effect types 1, 3, 5 and 6 open no dialog, and any type other than 0 or 2 also falls
        ' through. Either way, execution still reaches setObjectProperty at the end.
        If Not effectType = 1 And Not effectType = 5 And Not effectType = 6 And Not effectType = 3 Then
            If effectType = 0 Then
                ' Undo layout for a palette edit: controlType 3, the object, then selectObjectId,
                ' 5, old ARGB and old Another; the new ARGB and Another are appended on OK. For
                ' example, selectObjectId 3 gives [3, 5, oldArgb, oldAnother, newArgb,
                ' newAnother].
                undoObj.controlType = 3
                undoObj.objectBuffer.Add(editColorObject)
                undoObj.parameterBuffer.Add(selectObjectId)
                undoObj.parameterBuffer.Add(5)
                undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                undoObj.parameterBuffer.Add(editColorObject.Another)

                ' The palette type decides which shared dialog opens; a palette type not handled
                ' here (for example 3) opens nothing and records nothing.
                If paletteType = 1 Then
                    main.startGroupSimulate()
                    Dim wnd As ColorPaletteWindow = main.paletteWindow
                    wnd.groupId = myId
                    ' For groupType 0 the dialog receives -1 instead of the object's Another
                    ' value.
                    wnd.setColorParam(editColorObject.BaseColor, main.paletteHistory(groupType), main.paletteUserColor(groupType), anotherType, If(groupType = 0, -1, editColorObject.Another))
                    If wnd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        editColorObject.BaseColor = wnd.getColor
                        editColorObject.Another = wnd.getAnother
                        refreshView()
                        parrent.refreshView()

                        ' The new values follow the old ones, completing the six-entry record
                        ' before it is handed to parrent.
                        undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                        undoObj.parameterBuffer.Add(editColorObject.Another)
                        parrent.addUndoObject(undoObj)
                    End If
                    ' Only the local reference is cleared; the dialog instance stays owned by main
                    ' and is reused on the next edit.
                    wnd = Nothing
                ElseIf paletteType = 2 Then
                    main.startGroupSimulate()
                    Dim wnd As RgwColorPalette = main.rgwPaletteWindow
                    wnd.groupId = myId
                    wnd.setColorParam(editColorObject.BaseColor, editColorObject.Another, main.paletteHistory(groupType), main.paletteUserColor(groupType))
                    If wnd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        editColorObject.BaseColor = wnd.getColor
                        editColorObject.Another = wnd.getAnother
                        refreshView()
                        parrent.refreshView()

                        undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                        undoObj.parameterBuffer.Add(editColorObject.Another)
                        parrent.addUndoObject(undoObj)
                    End If
                    wnd = Nothing
                ElseIf paletteType = 4 Then
                    main.startGroupSimulate()
                    Dim wnd As TwoChannelColorPalette = main.uwPalette
                    wnd.groupId = myId
                    wnd.setColorParam(editColorObject.BaseColor, editColorObject.Another, main.paletteHistory(groupType), main.paletteUserColor(groupType))
                    If wnd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        editColorObject.BaseColor = wnd.getColor
                        ' This palette edits only BaseColor, so Another is forced to 0 and the
                        ' record stores 0 as the new Another.
                        editColorObject.Another = 0
                        refreshView()
                        parrent.refreshView()

                        undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                        undoObj.parameterBuffer.Add(editColorObject.Another)
                        parrent.addUndoObject(undoObj)
                    End If
                    wnd = Nothing
                ElseIf paletteType = 0 Then
                    main.startGroupSimulate()
                    Dim wnd As OneChannelColorPalette = main.onePaletteWindow
                    wnd.groupId = myId
                    wnd.setColorParam(editColorObject.Another, main.paletteHistory(groupType), main.paletteUserColor(groupType), anotherType)
                    If wnd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        editColorObject.Another = wnd.getAnother
                        ' The one-channel palette returns only Another; BaseColor is derived from
                        ' it with anotherType so the two values stay consistent.
                        editColorObject.BaseColor = Common.getAnotherColor(anotherType, editColorObject.Another)
                        refreshView()
                        parrent.refreshView()

                        undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                        undoObj.parameterBuffer.Add(editColorObject.Another)
                        parrent.addUndoObject(undoObj)
                    End If
                    wnd = Nothing
                End If
            ElseIf effectType = 2 Then
                ' add 2016/03/23 ランダム点滅の色変更をできるように。
                Using choiseWnd As New ChoiseUserColorOrPalette
                    ' controlType 3 is the starting value; it switches to 4 if the user-color
                    ' route is confirmed.
                    undoObj.controlType = 3
                    undoObj.objectBuffer.Add(editColorObject)
                    undoObj.parameterBuffer.Add(selectObjectId)

                    choiseWnd.StartPosition = FormStartPosition.CenterParent
                    ' The user-color choice is enabled only when parrent has at least one user
                    ' effect.
                    choiseWnd.setEnabledChoiseUser(parrent.userEffectList.Count > 0)
                    isShowPaleteWindow = True
                    ' With an empty user effect list the choice window is skipped and
                    ' isShowPaleteWindow stays True, so the palette opens directly.
                    If (parrent.userEffectList.Count > 0) Then
                        If choiseWnd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            If Not choiseWnd.isUseColorPalette Then
                                isShowPaleteWindow = False
                                Using colorChoiseWnd As New ChoiseUserColorWindow
                                    ' VB evaluates And before Or, so this reads (paletteType = 1
                                    ' And anotherType <> -1) Or paletteType = 2.
                                    Dim chosenColorPattern As Boolean = paletteType = 1 And Not anotherType = -1 Or paletteType = 2
                                    colorChoiseWnd.setUserColorInfo(parrent.userEffectList, anotherType, chosenColorPattern, paletteType)

                                    colorChoiseWnd.StartPosition = FormStartPosition.CenterParent
                                    If colorChoiseWnd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                        ' User-color undo layout: controlType 4, then
                                        ' selectObjectId, 0, old UserColorFlag, old ARGB and old
                                        ' Another, followed by the new three values after
                                        ' assignment.
                                        undoObj.controlType = 4
                                        undoObj.parameterBuffer.Add(0)
                                        undoObj.parameterBuffer.Add(editColorObject.UserColorFlag)
                                        undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                                        undoObj.parameterBuffer.Add(editColorObject.Another)

                                        ' The chosen index selects both the copied colors and the
                                        ' value stored in UserColorFlag, so the object keeps a
                                        ' link to that user effect.
                                        editColorObject.BaseColor = parrent.userEffectList(colorChoiseWnd.getChoiseIndex()).BaseColor
                                        editColorObject.Another = parrent.userEffectList(colorChoiseWnd.getChoiseIndex()).Another
                                        editColorObject.UserColorFlag = colorChoiseWnd.getChoiseIndex()
                                        refreshView()
                                        parrent.refreshView()

                                        undoObj.parameterBuffer.Add(editColorObject.UserColorFlag)
                                        undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                                        undoObj.parameterBuffer.Add(editColorObject.Another)
                                        parrent.addUndoObject(undoObj)
                                    End If
                                End Using
                            End If
                        Else
                            ' Cancelling the choice window ends the edit without opening any
                            ' palette.
                            isShowPaleteWindow = False
                        End If
                    End If

                    ' Reached when no user effects exist or when the user chose the palette in the
                    ' choice window.
                    If isShowPaleteWindow Then
                        main.startGroupSimulate()
                        undoObj.parameterBuffer.Add(5)
                        undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                        undoObj.parameterBuffer.Add(editColorObject.Another)

                        If (paletteType = 1) Then
                            With main.paletteWindow

                                .groupId = myId
                                ' Unlike the effect-type-0 path, the object's Another is passed
                                ' here whatever the groupType is.
                                .setColorParam(editColorObject.BaseColor, main.paletteHistory(groupType), main.paletteUserColor(groupType), anotherType, editColorObject.Another)
                                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    editColorObject.BaseColor = main.paletteWindow.getColor
                                    editColorObject.Another = main.paletteWindow.getAnother
                                    ' Setting UserColorFlag to -1 marks the color as a direct
                                    ' palette color instead of a reference into userEffectList.
                                    editColorObject.UserColorFlag = -1
                                    refreshView()
                                    parrent.refreshView()

                                    undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                                    undoObj.parameterBuffer.Add(editColorObject.Another)
                                    parrent.addUndoObject(undoObj)
                                End If
                            End With
                        ElseIf paletteType = 2 Then
                            With main.rgwPaletteWindow
                                .groupId = myId
                                .setColorParam(editColorObject.BaseColor, editColorObject.Another, main.paletteHistory(groupType), main.paletteUserColor(groupType))
                                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    editColorObject.UserColorFlag = -1
                                    editColorObject.BaseColor = main.rgwPaletteWindow.getColor
                                    editColorObject.Another = main.rgwPaletteWindow.getAnother
                                    ' Unlike the first palette branch, this branch and the
                                    ' two-channel branch also refresh main.
                                    main.refreshView()
                                    refreshView()
                                    parrent.refreshView()

                                    undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                                    undoObj.parameterBuffer.Add(editColorObject.Another)
                                    parrent.addUndoObject(undoObj)
                                End If
                            End With

                        ElseIf paletteType = 4 Then
                            With main.uwPalette
                                .groupId = myId
                                .setColorParam(editColorObject.BaseColor, editColorObject.Another, main.paletteHistory(groupType), main.paletteUserColor(groupType))
                                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    editColorObject.UserColorFlag = -1
                                    editColorObject.BaseColor = main.uwPalette.getColor
                                    ' The two-channel palette yields only BaseColor, so Another is
                                    ' cleared to 0 as in the effect-type-0 path.
                                    editColorObject.Another = 0
                                    main.refreshView()
                                    refreshView()
                                    parrent.refreshView()

                                    undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                                    undoObj.parameterBuffer.Add(editColorObject.Another)
                                    parrent.addUndoObject(undoObj)
                                End If
                            End With
                        Else
                            ' The Else covers palette type 0 and any other value not matched
                            ' above, so a palette always opens on this route.
                            With main.onePaletteWindow
                                .groupId = myId
                                .setColorParam(editColorObject.Another, main.paletteHistory(groupType), main.paletteUserColor(groupType), anotherType)
                                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    undoObj.controlType = 3
                                    editColorObject.Another = main.onePaletteWindow.getAnother
                                    editColorObject.BaseColor = Common.getAnotherColor(anotherType, editColorObject.Another)
                                    editColorObject.UserColorFlag = -1
                                    refreshView()
                                    parrent.refreshView()

                                    undoObj.parameterBuffer.Add(editColorObject.BaseColor.ToArgb)
                                    undoObj.parameterBuffer.Add(editColorObject.Another)
                                    parrent.addUndoObject(undoObj)
                                End If
                            End With
                        End If
                    End If
                End Using
            End If
        End If
        ' Runs for every selected object that passed the checks above, including cancelled dialogs
        ' and effect types that open no dialog, so the property view is always resynchronized.
        setObjectProperty(editColorObject, parrent.programTimeLine, selectObjectId)

    End Sub


    ''' <summary>
    ''' Leaving the panel cancels any in-progress grab or hover tracking so that stale state does
    ''' not carry into the next entry.
    ''' </summary>
    Private Sub graphAreaPanel_MouseLeave(sender As Object, e As EventArgs) Handles graphAreaPanel.MouseLeave
        Me.grabEndTime = False
        ' -1 marks the previous angle and timeline index as unset, so the next move starts
        ' comparisons afresh.
        Me.beforMousePointAngle = -1
        Me.beforIndexOfTimeLine = -1
        Me.fForcingMouseUp = False
        ' Resets the time readout and clears the group index on main, so no group stays flagged as
        ' active after the pointer leaves.
        setActiveTimelineLabelText("00:00:00.0")
        main.setupPatternViewGroupIndex = -1
    End Sub
End Class
