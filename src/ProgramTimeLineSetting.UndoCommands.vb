' Undo and redo handlers for the timeline editing form. Each run…Command method takes an
' UnRedoObject, applies the state it records to programTimeLine's color objects and loops or to
' the user effect lists, and most build a returned UnRedoObject holding the opposite state.
' objectBuffer holds the affected objects, and parameterBuffer holds integers in a fixed layout
' per method that the read order must follow exactly. The two un… handlers return Nothing and hand
' the work to addUserEffectBase or removeUserEffectBase. With Option Strict Off, properties on
' Object-typed color objects are resolved at run time, so a missing member fails only when that
' line runs.
Option Strict Off
Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    '色系エフェクト情報追加対応　july.14.2010

    Delegate Sub simulateTickDelegate()

    '===========================================================================================
    '　プロパティボックス色変更コマンドの実施
    '
    '===========================================================================================
    Public Function runProgramChangePropertyUserColorUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim currentLedObj As Object
        Dim currentBaseColor As Integer
        Dim currentAnotherColor As Integer
        Dim currentColorFlag As Integer
        Dim currentUserEffectIndex As Integer
        Dim currentBaseColorB As Integer
        Dim currentAnotherColorB As Integer
        Dim currentColorFlagB As Integer
        Dim currentUserEffectIndexB As Integer
        Dim i As Integer
        Dim ptr As Integer
        ' Each affected object has an 8-integer record: slot 0 is its position in
        ' programTimeLine.colorObjectList, slot 1 is a row or table entry, slots 2–4 are the flag,
        ' packed ARGB color and second color value applied here, and slots 5–7 are the other
        ' state.
        Dim redoObj As UnRedoObject = New UnRedoObject
        redoObj.controlType = 4

        ' The same objects are carried over, so record i of the returned buffer still lines up
        ' with objectBuffer entry i.
        redoObj.objectBuffer.AddRange(unredoObj.objectBuffer)

        ptr = 0

        ' ptr advances by 8 per object, so object i's record starts at 8*i; the buffer must hold 8
        ' integers for every object.
        For i = 0 To unredoObj.objectBuffer.Count - 1
            currentColorFlagB = unredoObj.parameterBuffer(ptr + 0)
            currentUserEffectIndexB = unredoObj.parameterBuffer(ptr + 1)
            currentColorFlag = unredoObj.parameterBuffer(ptr + 2)
            currentAnotherColorB = unredoObj.parameterBuffer(ptr + 5)
            currentBaseColor = unredoObj.parameterBuffer(ptr + 3)
            currentAnotherColor = unredoObj.parameterBuffer(ptr + 4)
            currentBaseColorB = unredoObj.parameterBuffer(ptr + 6)
            currentUserEffectIndex = unredoObj.parameterBuffer(ptr + 7)

            ptr += 8

            ' Slots 0 and 1 are kept, but the triples at 2–4 and 5–7 trade places: input
            ' [3,9,A,B,C,D,E,F] becomes [3,9,D,E,F,A,B,C], so running the returned record applies
            ' the other state.
            redoObj.parameterBuffer.Add(currentColorFlagB)
            redoObj.parameterBuffer.Add(currentUserEffectIndexB)
            redoObj.parameterBuffer.Add(currentAnotherColorB)
            redoObj.parameterBuffer.Add(currentBaseColorB)
            redoObj.parameterBuffer.Add(currentUserEffectIndex)
            redoObj.parameterBuffer.Add(currentColorFlag)
            redoObj.parameterBuffer.Add(currentBaseColor)
            redoObj.parameterBuffer.Add(currentAnotherColor)

            ' Slot 0 is a list position, so it must still point at the same object when this
            ' record is run.
            currentLedObj = programTimeLine.colorObjectList(currentColorFlagB)


            ' Types 2 and 8 hold a single flag and color, type 7 two (slot 1 the row: 9 move, 14
            ' after). Types 5 and 6 hold tables indexed by slot 1. Any other type keeps its values
            ' but is still refreshed below.
            Select Case Common.getEffectType(currentLedObj)
                Case 2, 8
                    currentLedObj.UserColorFlag = currentColorFlag
                    ' Colors travel as packed ARGB integers and are rebuilt with Color.FromArgb,
                    ' which keeps the alpha channel.
                    currentLedObj.BaseColor = Color.FromArgb(currentBaseColor)
                    currentLedObj.Another = currentAnotherColor

                Case 7
                    If currentUserEffectIndexB = 9 Then
                        currentLedObj.MoveColorUserColor = currentColorFlag
                        currentLedObj.MoveColor = Color.FromArgb(currentBaseColor)
                        currentLedObj.MoveColorAnother = currentAnotherColor
                    Else
                        currentLedObj.AfterColorUserColor = currentColorFlag
                        currentLedObj.AfterColor = Color.FromArgb(currentBaseColor)
                        currentLedObj.AfterColorAnother = currentAnotherColor
                    End If

                Case 5, 6

                    ' Slot 1 indexes three parallel tables at once, so it must be in range for all
                    ' of them.
                    currentLedObj.UserColorFlags(currentUserEffectIndexB) = currentColorFlag
                    currentLedObj.ColorTable(currentUserEffectIndexB) = Color.FromArgb(currentBaseColor)
                    currentLedObj.AnotherTable(currentUserEffectIndexB) = currentAnotherColor
            End Select

            ' Runs for every record whatever the effect type, so each touched object recomputes
            ' its colors against the current userEffectList.
            currentLedObj.updateUserColor(userEffectList)


        Next

        Return redoObj

    End Function
    '===========================================================================================
    '　マスターコントローラー上でのコントロール処理による移動、長さ変更取り消しコマンドの実施
    '
    '===========================================================================================
    Public Function runProgramMouseCtrlUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim i, j As Integer
        Dim ptr As Integer
        ' Input layout: a 7-integer record per object (list position, then pairs at 1/2, 3/4 and
        ' 5/6), followed by a loop snapshot of loop count, then each loop's length and members.
        Dim redoObj As UnRedoObject = New UnRedoObject
        Dim savedColorObjectList As List(Of Object)
        Dim savedColorLoopList As List(Of List(Of Integer))
        Dim projectColorObjectIndexList As List(Of Integer)
        Dim projectColorLoopNum As Integer
        Dim projectColorLoopAryNum As Integer
        Dim programColorObjectIndex As Integer
        Dim startTime As Integer
        Dim endTime As Integer
        Dim fadeInTime As Integer
        Dim fadeOutTime As Integer
        Dim fadeInTiming As Integer
        Dim fadeOutTiming As Integer


        savedColorObjectList = New List(Of Object)
        savedColorLoopList = New List(Of List(Of Integer))
        projectColorObjectIndexList = New List(Of Integer)

        For j = 0 To programTimeLine.colorObjectList.Count - 1
            savedColorObjectList.Add(programTimeLine.colorObjectList(j))
        Next

        redoObj.controlType = 5
        redoObj.objectBuffer.AddRange(unredoObj.objectBuffer)

        ptr = 0

        ' After this loop ptr equals 7 times the object count, which is where the loop snapshot
        ' begins.
        For i = 0 To unredoObj.objectBuffer.Count - 1
            programColorObjectIndex = unredoObj.parameterBuffer(ptr + 0)
            startTime = unredoObj.parameterBuffer(ptr + 1)
            endTime = unredoObj.parameterBuffer(ptr + 2)
            fadeInTime = unredoObj.parameterBuffer(ptr + 3)
            fadeOutTime = unredoObj.parameterBuffer(ptr + 4)
            fadeInTiming = unredoObj.parameterBuffer(ptr + 5)
            fadeOutTiming = unredoObj.parameterBuffer(ptr + 6)
            ptr += 7

            ' Slot 0 is copied and each pair is swapped, so the returned record applies the other
            ' member of every pair; slot 0 is patched after sorting below.
            redoObj.parameterBuffer.Add(programColorObjectIndex)
            redoObj.parameterBuffer.Add(endTime)
            redoObj.parameterBuffer.Add(startTime)
            redoObj.parameterBuffer.Add(fadeOutTime)
            redoObj.parameterBuffer.Add(fadeInTime)
            redoObj.parameterBuffer.Add(fadeOutTiming)
            redoObj.parameterBuffer.Add(fadeInTiming)


            ' Slots 1, 3 and 5 become the start, end and fade-in times, and Duration is derived
            ' from them: start 100 and end 250 give 150.
            programTimeLine.colorObjectList(programColorObjectIndex).StartTime = startTime
            programTimeLine.colorObjectList(programColorObjectIndex).EndTime = fadeInTime
            programTimeLine.colorObjectList(programColorObjectIndex).Duration = programTimeLine.colorObjectList(programColorObjectIndex).EndTime - programTimeLine.colorObjectList(programColorObjectIndex).StartTime
            programTimeLine.colorObjectList(programColorObjectIndex).FadeInTime = fadeInTiming

        Next

        '
        'save Loop
        '
        redoObj.parameterBuffer.Add(programTimeLine.colorLoopList.Count)

        ' The current loops are written into the returned record in the same encoding that is read
        ' back below: loops [3,5] and [7] become 2, 2, 3, 5, 1, 7.
        For i = 0 To programTimeLine.colorLoopList.Count - 1
            redoObj.parameterBuffer.Add(programTimeLine.colorLoopList.Item(i).Count)
            For j = 0 To programTimeLine.colorLoopList.Item(i).Count - 1
                redoObj.parameterBuffer.Add(programTimeLine.colorLoopList.Item(i)(j))
            Next
        Next

        '
        '　行情報復帰
        '
        projectColorLoopNum = unredoObj.parameterBuffer(ptr)
        ptr += 1

        ' The input's loop snapshot is decoded into savedColorLoopList now but applied only after
        ' the sort.
        For i = 0 To projectColorLoopNum - 1
            savedColorLoopList.Add(New List(Of Integer))
            projectColorLoopAryNum = unredoObj.parameterBuffer(ptr)
            ptr += 1
            For j = 0 To projectColorLoopAryNum - 1
                savedColorLoopList(i).Add(unredoObj.parameterBuffer(ptr))
                ptr += 1
            Next
        Next

        With programTimeLine
            .fSort = True
            ' Sorting can move the edited objects, so the positions stored in slot 0 are stale
            ' afterwards.
            .sortColorObjectList()

            '
            '　Undo後のObject位置を求めます
            '　
            For i = 0 To unredoObj.objectBuffer.Count - 1
                ' IndexOf finds where each edited object sits after the sort, in objectBuffer
                ' order.
                projectColorObjectIndexList.Add(programTimeLine.colorObjectList.IndexOf(unredoObj.objectBuffer.Item(i)))
            Next

            '
            '　パラメータにundo後のindexを入れます
            '　
            For i = 0 To unredoObj.objectBuffer.Count - 1
                ' Record i of the returned buffer starts at 7*i, so this overwrites only its
                ' position slot and leaves the swapped pairs intact.
                redoObj.parameterBuffer(7 * i + 0) = projectColorObjectIndexList(i)
            Next
        End With

        '
        '　ループ情報を元に戻します
        '　
        programTimeLine.colorLoopList.Clear()
        ' The loop list is rebuilt from the decoded snapshot after sorting, so the recorded loops
        ' are what remains once the sort has run.
        For i = 0 To savedColorLoopList.Count - 1
            programTimeLine.colorLoopList.Add(New List(Of Integer))
            For j = 0 To savedColorLoopList(i).Count - 1
                programTimeLine.colorLoopList.Item(i).Add(savedColorLoopList.Item(i)(j))
            Next
        Next


        Return redoObj

    End Function


    '===========================================================================================
    '　追加コマンドの実行取り消し実施
    '　
    '　
    '===========================================================================================
    Public Function runAddLoopUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim j As Integer
        ' Slot 0 is the loop's position in colorLoopList; the whole buffer is copied unchanged
        ' into the returned record.
        Dim redoObj As UnRedoObject = New UnRedoObject


        redoObj.controlType = 7


        '
        'object バックアップ
        '
        redoObj.parameterBuffer.AddRange(unredoObj.parameterBuffer)


        '
        '　ユンドオブジェクト生成
        '　
        j = redoObj.parameterBuffer(0)
        '　project 編集情報の更新
        programTimeLine.colorLoopList.RemoveAt(j)
        ' The label is refreshed because removing a loop may leave none.
        updateLoopSettingLabel()

        Return redoObj

    End Function

    '===========================================================================================
    '　削除コマンドの実行取り消し実施
    '　
    '　
    '===========================================================================================
    Public Function runRemoveLoopUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim i, j, k As Integer
        ' Input layout: slot 0 is the loop's position, slot 1 its member count, and members follow
        ' from slot 2; [1,2,4,6] inserts the loop [4,6] at position 1.
        Dim redoObj As UnRedoObject = New UnRedoObject


        redoObj.controlType = 6
        redoObj.parameterBuffer.AddRange(unredoObj.parameterBuffer)

        j = unredoObj.parameterBuffer(0)
        ' Insert accepts positions from 0 up to Count; a larger slot 0 throws.
        programTimeLine.colorLoopList.Insert(j, New List(Of Integer))
        ' redoObj's buffer is an exact copy of the input's, so reading the count from either is
        ' the same.
        k = redoObj.parameterBuffer(1)
        For i = 0 To k - 1
            programTimeLine.colorLoopList(j).Add(unredoObj.parameterBuffer(2 + i))
        Next
        updateLoopSettingLabel()

        Return redoObj

    End Function

    '===========================================================================================
    '　UserEffectBaseの追加キャンセルコマンドの実施　（一番最後のエフェクトを削除する実施）
    '　　2010.3.9 リライトのため再構成
    '===========================================================================================
    Public Function runAddUserColorBaseUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject

        ' Slot 0 indexes userEffectList, slot 1 indexes userEffectAddObjectList, and slot 2
        ' indexes both userEffectCommands and userEffectParameters.
        Dim i, j, userEffectIndex As Integer
        Dim redoObj As UnRedoObject = New UnRedoObject

        userEffectIndex = unredoObj.parameterBuffer(0)

        j = unredoObj.parameterBuffer(1)

        i = unredoObj.parameterBuffer(2)

        redoObj.controlType = 9
        redoObj.objectBuffer.AddRange(unredoObj.objectBuffer)
        ' Only the effect index goes into the returned record's parameters, alongside the same
        ' objects.
        redoObj.parameterBuffer.Add(userEffectIndex)

        '
        'object　および　更新情報の更新　
        '
        userEffectList.RemoveAt(userEffectIndex)
        userEffectAddObjectList.RemoveAt(j)

        ' The same index is removed from both lists so their entries stay paired.
        userEffectCommands.RemoveAt(i)
        userEffectParameters.RemoveAt(i)

        Return redoObj

    End Function

    '===========================================================================================
    '　UserEffectBaseの”追加キャンセル"コマンドの undo 処理についてはAddObjectUnRedoCommandsと同じ（色物）
    '　
    '===========================================================================================
    Public Function runUnAddUserColorBaseUnRedoCommand(unredoObj As UnRedoObject, fAddRedo As Boolean) As UnRedoObject

        Dim index As Integer
        Dim object_ As UserSimpleColorEffectBase


        ' objectBuffer(0) is reinserted at the index in slot 0 through addUserEffectBase; Nothing
        ' is returned, so this method yields no record of its own.
        object_ = unredoObj.objectBuffer(0)
        index = unredoObj.parameterBuffer(0)

        addUserEffectBase(object_, index, False)
        Return Nothing

    End Function

    '===========================================================================================
    '　UserEffectBaseの削除コマンドの実施
    '
    '===========================================================================================
    Public Function runRemoveUserColorBaseUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim i, j, s, t, u As Integer
        Dim userEffectIndex As Integer
        Dim objectIndex As Integer
        Dim userEffectObject As UserSimpleColorEffectBase
        Dim commandIndex As Integer
        Dim parameterIndex As Integer
        Dim objAddMode As Integer

        ' Input layout: slot 0 effect index, slot 1 add mode, slot 2 command and parameter index,
        ' a loop snapshot from slot 3, then one record per restored object.
        Dim redoObj As UnRedoObject
        redoObj = New UnRedoObject

        redoObj.controlType = 11
        redoObj.objectBuffer.AddRange(unredoObj.objectBuffer)
        redoObj.parameterBuffer.AddRange(unredoObj.parameterBuffer)




        ' objectBuffer(0) is the effect itself; entries from index 1 on are the timeline color
        ' objects restored below.
        userEffectObject = CType(unredoObj.objectBuffer(0), UserSimpleColorEffectBase)
        userEffectIndex = CInt(unredoObj.parameterBuffer(0))
        objectIndex = CInt(unredoObj.parameterBuffer(2))
        objAddMode = CInt(unredoObj.parameterBuffer(1))
        parameterIndex = 3

        '
        'project 編集情報更新
        '
        programTimeLine.colorLoopList.Clear()
        ' The loop snapshot uses the same encoding as the mouse handler: count, then each loop's
        ' length and members.
        t = CInt(unredoObj.parameterBuffer(parameterIndex))
        parameterIndex += 1
        For i = 0 To t - 1
            s = CInt(unredoObj.parameterBuffer(parameterIndex))
            parameterIndex += 1
            programTimeLine.colorLoopList.Add(New List(Of Integer))
            For j = 0 To s - 1
                programTimeLine.colorLoopList(i).Add(CInt(unredoObj.parameterBuffer(parameterIndex)))
                parameterIndex += 1
            Next
        Next

        userEffectList.Insert(userEffectIndex, userEffectObject)
        ' The same index is removed from both lists so they stay the same length.
        userEffectCommands.RemoveAt(objectIndex)
        userEffectParameters.RemoveAt(objectIndex)


        ' Type-3 objects at or past the reinserted index move up by one: inserting at 2 turns
        ' indices 2 and 5 into 3 and 6 while 1 stays. This runs before the stored objects are
        ' re-added, so those keep their recorded index.
        For i = 0 To programTimeLine.colorObjectList.Count - 1
            If Common.getEffectType(programTimeLine.colorObjectList(i)) = 3 Then
                If programTimeLine.colorObjectList(i).UserEffectIndex >= userEffectIndex Then
                    programTimeLine.colorObjectList(i).UserEffectIndex += 1
                End If
            End If
        Next

        '
        'Keep object を(再度)追加.
        '
        '
        If objAddMode = 0 Then
            ' Mode 0 reads a type-specific record per object in objectBuffer order, so the buffer
            ' order must match the parameter order exactly.
            For i = 1 To unredoObj.objectBuffer.Count - 1

                Select Case Common.getEffectType(unredoObj.objectBuffer(i))
                    Case 3
                        commandIndex = unredoObj.parameterBuffer(parameterIndex)
                        parameterIndex += 1
                        ' A position beyond the current end is appended instead, since Insert
                        ' throws for an index past Count.
                        If (commandIndex >= programTimeLine.colorObjectList.Count) Then
                            programTimeLine.colorObjectList.Add(unredoObj.objectBuffer(i))
                        Else
                            programTimeLine.colorObjectList.Insert(commandIndex, unredoObj.objectBuffer(i))
                        End If

                    Case 2, 5, 6
                        ' Record: list position, a count u, then 3*u values; u = 2 passes 6 values
                        ' and consumes 8 slots in all.
                        commandIndex = unredoObj.parameterBuffer(parameterIndex)
                        parameterIndex += 1
                        u = unredoObj.parameterBuffer(parameterIndex)
                        parameterIndex += 1
                        programTimeLine.colorObjectList(commandIndex).unRemoveUserColor(u, unredoObj.parameterBuffer.GetRange(parameterIndex, u * 3))
                        parameterIndex += (u * 3)

                    Case 7
                        ' The wave's record holds no list position, only its four links.
                        unredoObj.objectBuffer(i).unRemoveUserColor(unredoObj.parameterBuffer.GetRange(parameterIndex, 4))
                        parameterIndex += 4

                    Case 8
                        ' Like the wave's, the record holds no list position, only the two links.
                        unredoObj.objectBuffer(i).unRemoveUserColor(unredoObj.parameterBuffer.GetRange(parameterIndex, 2))
                        parameterIndex += 2
                End Select
            Next
        ElseIf objAddMode = 1 Then

            ' Mode 1 records are just a list position, and the stored object replaces whatever
            ' sits there.
            For i = 1 To unredoObj.objectBuffer.Count - 1
                commandIndex = unredoObj.parameterBuffer(parameterIndex)
                parameterIndex += 1
                programTimeLine.colorObjectList(commandIndex) = unredoObj.objectBuffer(i)
            Next
        End If

        ' The list is sorted and the view redrawn only after every object is back in place.
        programTimeLine.fSort = True
        programTimeLine.sortColorObjectList()
        programTimeLine.refreshView()

        Return redoObj

    End Function

    '===========================================================================================
    '　UserEffectBaseの"削除"コマンドの undo 処理 については、AddObjectUnRedoCommandsと同じ
    '　（色系）
    '　
    '===========================================================================================
    Public Function runUnRemoveUserColorBaseUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim redoObj As UnRedoObject
        Dim index As Integer
        Dim row As Integer

        redoObj = New UnRedoObject

        ' Slot 0 is the effect index and slot 1 the row passed to removeUserEffectBase; Nothing is
        ' returned.
        index = unredoObj.parameterBuffer(0)
        row = unredoObj.parameterBuffer(1)

        removeUserEffectBase(index, row, False)

        Return Nothing

    End Function

    '===========================================================================================
    '　ObjectBase(Color)の特定エフェクトのパラメータ(カラー)の変更コマンドの実施
    '
    '===========================================================================================
    Public Function runChangeUserColorBaseUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim redoObj As UnRedoObject
        Dim currentUserEffectIndex As Integer
        Dim currentBaseColor As Color
        Dim currentAnotherColor As Integer
        Dim nextBaseColor As Color
        Dim nextAnotherColor As Integer

        ' Input layout: slot 0 effect index, slots 1–2 the applied packed color and second value,
        ' slots 3–4 the other pair.
        redoObj = New UnRedoObject
        redoObj.controlType = 12


        currentUserEffectIndex = unredoObj.parameterBuffer(0)
        currentBaseColor = Color.FromArgb(unredoObj.parameterBuffer(1))
        currentAnotherColor = unredoObj.parameterBuffer(2)
        nextBaseColor = Color.FromArgb(unredoObj.parameterBuffer(3))
        nextAnotherColor = unredoObj.parameterBuffer(4)


        '
        'undo
        '
        redoObj.parameterBuffer.Add(currentUserEffectIndex)
        ' The pairs are swapped, so running the returned record applies the other color; ToArgb
        ' and FromArgb round-trip the alpha channel too.
        redoObj.parameterBuffer.Add(nextBaseColor.ToArgb())
        redoObj.parameterBuffer.Add(nextAnotherColor)
        'undo
        redoObj.parameterBuffer.Add(currentBaseColor.ToArgb())
        redoObj.parameterBuffer.Add(currentAnotherColor)


        userEffectList(currentUserEffectIndex).BaseColor = currentBaseColor
        userEffectList(currentUserEffectIndex).Another = currentAnotherColor

        ' Effect parameters are regenerated before the redraw so the view shows the new color.
        updateUserEffectParameter(False)
        refreshView()

        Return redoObj

    End Function
    '===========================================================================================
    '　ObjectBase(UserEffectBase Property Changed)の変更コマンドの実施
    '
    '===========================================================================================
    Public Function runChangeUserColorBasePropertyUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim redoObj As UnRedoObject
        Dim currentCommand, nextCommand As String
        Dim currentBaseColorR, currentBaseColorG, currentBaseColorB As Integer
        Dim nextBaseColorR, nextBaseColorG, nextBaseColorB As Integer
        Dim currentAnotherColor, nextAnotherColor As Integer
        Dim currentIndex As Integer


        ' objectBuffer(0) is passed through, (1) is the name applied and (2) the other name;
        ' parameter slot 0 is the effect index, then pairs at 1/2, 3/4, 5/6 and 7/8 hold R, G, B
        ' and the second value, and the odd slot is applied.
        redoObj = New UnRedoObject
        redoObj.controlType = 14

        nextCommand = unredoObj.objectBuffer(1)
        currentCommand = unredoObj.objectBuffer(2)

        currentIndex = unredoObj.parameterBuffer(0)
        currentBaseColorR = unredoObj.parameterBuffer(1)
        nextBaseColorR = unredoObj.parameterBuffer(2)
        currentBaseColorG = unredoObj.parameterBuffer(3)
        nextBaseColorG = unredoObj.parameterBuffer(4)
        currentBaseColorB = unredoObj.parameterBuffer(5)
        nextBaseColorB = unredoObj.parameterBuffer(6)
        currentAnotherColor = unredoObj.parameterBuffer(7)
        nextAnotherColor = unredoObj.parameterBuffer(8)


        '
        'undo
        '
        redoObj.objectBuffer.Add(unredoObj.objectBuffer(0))
        redoObj.objectBuffer.Add(currentCommand)
        redoObj.objectBuffer.Add(nextCommand)

        redoObj.parameterBuffer.Add(currentIndex)
        redoObj.parameterBuffer.Add(nextBaseColorR)
        redoObj.parameterBuffer.Add(currentBaseColorR)
        redoObj.parameterBuffer.Add(nextBaseColorG)
        redoObj.parameterBuffer.Add(currentBaseColorG)
        redoObj.parameterBuffer.Add(nextBaseColorB)
        redoObj.parameterBuffer.Add(currentBaseColorB)
        redoObj.parameterBuffer.Add(nextAnotherColor)
        redoObj.parameterBuffer.Add(currentAnotherColor)

        userEffectList(currentIndex).EffectName = nextCommand
        ' FromArgb with three components gives an opaque color and throws ArgumentException if any
        ' component is outside 0 to 255.
        userEffectList(currentIndex).BaseColor = Color.FromArgb(currentBaseColorR, currentBaseColorG, currentBaseColorB)

        userEffectList(currentIndex).Another = currentAnotherColor

        updateUserEffectParameter(False)
        refreshView()

        Return redoObj

    End Function

    '===========================================================================================
    '　Program Timeline のLabel Chase EffectNum / Wave EffectNum / Random Effect Num 表示更新
    '　
    '===========================================================================================
    Public Sub updateProjectEffectNumLabel()
        ' Refreshes the three effect counters in turn.
        updateProjectChaseEffectNumLabel()
        updateProjectWaveEffectNumLabel()
        updateProjectRandomEffectNumLabel()
    End Sub
    '===========================================================================================
    '　Program Timeline の Chaseエフェクト数Label 表示更新
    '　
    '===========================================================================================
    Public Sub updateProjectChaseEffectNumLabel()
        ' The number after the slash is fixed in the text, not read from main; only the count
        ' comes from main.
        ProjectChaseNumLabel.Text = "チェイス (" & main.getAllChaseEffectNum() & "/" & 100 & ")"
    End Sub
    '===========================================================================================
    '　Program Timeline の Waveエフェクト数Label 表示更新
    '　
    '===========================================================================================
    Public Sub updateProjectWaveEffectNumLabel()
        ProjectWaveNumLabel.Text = "ウェーブ (" & main.getAllWaveEffectNum() & "/" & 300 & ")"
    End Sub

    '===========================================================================================
    '　Program Timeline の Randomエフェクト数Label 表示更新
    '　
    '===========================================================================================
    Public Sub updateProjectRandomEffectNumLabel()
        ProjectRandomNumLabel.Text = "ランダム (" & main.getAllRandomEffectNum() & "/" & 100 & ")"
    End Sub
    '===========================================================================================
    '　Program Timeline の カラーループ表示Label 表示更新
    '　
    '===========================================================================================
    Public Sub updateLoopSettingLabel()
        Dim ret As Boolean = False

        ' The label ends in one of two markers depending on whether colorLoopList has any loop.
        LoopSettingLabel.Text = "パターン内ループ設定 " + If(programTimeLine.colorLoopList.Count > 0, "有", "無")
    End Sub

    Public Function getPatternLoopGroupNum() As Integer
        ' Delegates to main, keyed by this form's myPatternId.
        Return main.getPatternLoopGroupNum(myPatternId)
    End Function

End Class
