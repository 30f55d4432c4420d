' Replays redo commands for the timeline settings form and keeps its bounded undo and redo lists.
' runRedo takes the newest redo entry and dispatches on its controlType to a handler. Each handler
' applies the stored change to programTimeLine or to the form controls, builds the inverse
' command, and runRedo pushes that inverse onto the undo list. The set-object handler (type 1) and
' the remove-object handler (type 2) produce each other as inverses. They share one
' parameterBuffer layout: one value per buffered object, then the color loop count, then each
' loop's length followed by its entries.
Imports System.Drawing.Drawing2D
Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

#Region "Undo Redo 処理"
    Sub runRedo()
        ' Takes the newest redo entry, so callers must check canRedo first; on an empty list the
        ' index is -1 and the lookup throws.
        Dim unredoObj As UnRedoObject = redoList(redoList.Count - 1)
        Dim i As Integer = redoList.Count - 1
        'Undoのオブジェクトを生成
        Dim unrunObj As New UnRedoObject

        ' The flag stays True for the whole replay and is lowered only after the inverse command
        ' has been stored.
        fRunUnRedo = True
        programTimeLine.clearSelectInfo()
        clearObjectProperty()

        ' Each handler returns the command that reverses what it just did. A controlType without a
        ' case leaves unrunObj as the empty object created above, and that object is what gets
        ' pushed.
        Select Case unredoObj.controlType
            Case 0
                unrunObj = runChangeCircleTimeUnRedoCommand(unredoObj)
            Case 1
                unrunObj = runProgramSetObjectUnRedoCommand(unredoObj)
            Case 2
                unrunObj = runProgramRemoveObjectUnRedoCommand(unredoObj)
            Case 3
                unrunObj = runProgramChangePropertyUnRedoCommand(unredoObj)
            Case 4
                unrunObj = runProgramChangePropertyUserColorUnRedoCommand(unredoObj)
            Case 5
                unrunObj = runProgramMouseCtrlUnRedoCommand(unredoObj)
            Case 6
                unrunObj = runAddLoopUnRedoCommand(unredoObj)
            Case 7
                unrunObj = runRemoveLoopUnRedoCommand(unredoObj)
            Case 8
                unrunObj = runAddUserColorBaseUnRedoCommand(unredoObj)
            Case 9
                unrunObj = runUnAddUserColorBaseUnRedoCommand(unredoObj, False)
            Case 10
                unrunObj = runRemoveUserColorBaseUnRedoCommand(unredoObj)
            Case 11
                unrunObj = runUnRemoveUserColorBaseUnRedoCommand(unredoObj)
            Case 12
                unrunObj = runChangeUserColorBaseUnRedoCommand(unredoObj)
            Case 14
                unrunObj = runChangeUserColorBasePropertyUnRedoCommand(unredoObj)
        End Select

        ' Removes the entry by the index captured before dispatch.
        redoList.RemoveAt(i)
        If unrunObj Is Nothing = False Then
            ' Pushed directly instead of through addUndoObject, so pending redos are kept and the
            ' 30-entry cap is not applied here.
            undoList.Add(unrunObj)
        End If
        fRunUnRedo = False
        refreshView()
    End Sub
    Public Sub addUndoObject(ByVal obj As UnRedoObject)
        undoList.Add(obj)
        'コマンドバッファをコントロールする
        If undoList.Count > 30 Then
            ' Keeps at most 30 entries by dropping the oldest: adding a 31st entry removes index
            ' 0.
            undoList.RemoveAt(0)
        End If
        ' A newly recorded action discards every pending redo.
        redoList.Clear()
    End Sub
    Public Sub addRedoObject(ByVal obj As UnRedoObject)
        redoList.Add(obj)
    End Sub

    Public Function canUndo() As Boolean
        Return (undoList.Count > 0)
    End Function
    Public Function canRedo() As Boolean
        Return (redoList.Count > 0)
    End Function

    REM スライダ半径をUndoするコマンドを実行する 
    Function runChangeCircleTimeUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        Dim nowStatus As Integer
        Dim oldStatus As Integer
        Dim apObject() As Control

        Dim unrunObj As New UnRedoObject

        ' The buffer holds (old, now). The inverse stores them swapped, so replaying it selects
        ' the now value again.
        oldStatus = unredoObj.parameterBuffer(0)
        nowStatus = unredoObj.parameterBuffer(1)

        unrunObj.controlType = 0


        unrunObj.parameterBuffer.Add(nowStatus)
        unrunObj.parameterBuffer.Add(oldStatus)

        ' Searches all nested controls for the radio button named after the old value. At least
        ' one match is needed, because apObject(0) is read unchecked.
        apObject = Controls.Find("TimePatternButton_" & oldStatus, True)
        CType(apObject(0), RadioButton).Checked = True

        refreshView()
        Return unrunObj
    End Function

    REM １オブジェクトの設定処理を戻す
    Function runProgramSetObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        Dim colorloop_count As Integer
        Dim color_count As Integer
        Dim buffindex As Integer = 0

        Dim unrunObj As New UnRedoObject

        buffindex = 0
        ' Undoing a set is a removal, so the inverse is type 2 and carries the same objects.
        unrunObj.controlType = 2

        unrunObj.objectBuffer.AddRange(unredoObj.objectBuffer)

        With programTimeLine

            '変更前
            For i As Integer = 0 To unredoObj.objectBuffer.Count - 1
                ' Copies the first N per-object values, where N is the object count, so the
                ' inverse can address these same objects.
                unrunObj.parameterBuffer.Add(unredoObj.parameterBuffer(i))
            Next
            '現在の設定数を入れておく
            unrunObj.parameterBuffer.Add(.colorLoopList.Count)
            For i As Integer = 0 To .colorLoopList.Count - 1
                unrunObj.parameterBuffer.Add(.colorLoopList(i).Count)
                For j As Integer = 0 To .colorLoopList(i).Count - 1
                    unrunObj.parameterBuffer.Add(.colorLoopList(i)(j))
                Next

            Next

        End With

        '現在のオブジェクトを削除する
        For i As Integer = unredoObj.objectBuffer.Count - 1 To 0 Step -1
            ' Removes the objects in reverse of buffer order using their per-object values.
            ' Afterwards buffindex equals N, the start of the loop section.
            programTimeLine.removeColorObject(unredoObj.parameterBuffer(i), False, True)
            buffindex = buffindex + 1
        Next

        'カラーループリストを前回のものに戻す
        programTimeLine.colorLoopList.Clear()
        ' With two objects and a parameterBuffer of 5, 7, 1, 2, 3, 4, the objects for 7 and then 5
        ' are removed, buffindex is 2, and one loop holding 3 and 4 is rebuilt.
        colorloop_count = unredoObj.parameterBuffer(buffindex)
        buffindex = buffindex + 1
        For i As Integer = 0 To colorloop_count - 1
            color_count = unredoObj.parameterBuffer(buffindex)
            buffindex = buffindex + 1
            programTimeLine.colorLoopList.Add(New List(Of Integer))
            For j As Integer = 0 To color_count - 1
                ' Only entries above -1 are added to the loop.
                If (unredoObj.parameterBuffer(buffindex) > -1) Then
                    programTimeLine.colorLoopList(i).Add(unredoObj.parameterBuffer(buffindex))
                    buffindex = buffindex + 1
                End If
            Next
        Next

        ' Sorting runs last, after both the objects and the loop lists are restored.
        programTimeLine.fSort = True
        programTimeLine.sortColorObjectList()

        Return unrunObj
    End Function


    REM １オブジェクトの設定を削除する
    Function runProgramRemoveObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject
        Dim colorloop_count As Integer
        Dim color_count As Integer
        Dim buffindex As Integer = 0

        Dim unrunObj As New UnRedoObject

        buffindex = 0
        ' Undoing a removal is an addition, so the inverse is type 1, and the copied per-object
        ' values let that inverse remove these same objects again.
        unrunObj.controlType = 1

        unrunObj.objectBuffer.AddRange(unredoObj.objectBuffer)

        With programTimeLine

            '変更前
            For i As Integer = 0 To unredoObj.objectBuffer.Count - 1
                unrunObj.parameterBuffer.Add(unredoObj.parameterBuffer(i))
            Next
            '現在の設定数を入れておく
            unrunObj.parameterBuffer.Add(.colorLoopList.Count)
            For i As Integer = 0 To .colorLoopList.Count - 1
                unrunObj.parameterBuffer.Add(.colorLoopList(i).Count)
                For j As Integer = 0 To .colorLoopList(i).Count - 1
                    unrunObj.parameterBuffer.Add(.colorLoopList(i)(j))
                Next

            Next

        End With

        '削除されたオブジェクトを戻す
        For i As Integer = 0 To unredoObj.objectBuffer.Count - 1
            ' Re-adds the objects in buffer order. Here buffindex only counts them, so that the
            ' loop section starts at N.
            programTimeLine.addColorObject(unredoObj.objectBuffer(i), True)
            buffindex = buffindex + 1
        Next

        'カラーループリストを前回のものに戻す
        programTimeLine.colorLoopList.Clear()
        colorloop_count = unredoObj.parameterBuffer(buffindex)
        buffindex = buffindex + 1
        For i As Integer = 0 To colorloop_count - 1
            color_count = unredoObj.parameterBuffer(buffindex)
            buffindex = buffindex + 1
            programTimeLine.colorLoopList.Add(New List(Of Integer))
            For j As Integer = 0 To color_count - 1
                ' Unlike the set handler, this restores every stored entry, including negative
                ' values.
                programTimeLine.colorLoopList(i).Add(unredoObj.parameterBuffer(buffindex))
                buffindex = buffindex + 1
            Next
        Next

        ' As in the set handler, sorting follows the restored objects and loop lists.
        programTimeLine.fSort = True
        programTimeLine.sortColorObjectList()

        Return unrunObj
    End Function

#End Region
End Class
