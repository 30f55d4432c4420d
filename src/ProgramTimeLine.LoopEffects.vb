' Timeline control that groups placed color objects into loop groups, drives their effect playback
' and resets selection and simulation state. Loop groups live in colorLoopList as lists of object
' indices into colorObjectList, registered either from a range selection or from the single
' selected object. Each registration is recorded as an undo entry on the parent, after which the
' parent's loop label and this view are refreshed. The effect-data builders take a running
' counter, advance it once per matching object and return it, so a caller can chain the count
' across timelines. updateSimulateLoopList derives a filtered copy of colorLoopList for
' simulation.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    'メイン画面
    '親フォーム
    '自分の番号

    '配置オブジェクト

    '配置されたオブジェクトをループさせるリスト

    '一つ選ばれているオブジェクトのID


    'レンジで選択されたオブジェクト
    Private Sub rangeObjectLoop()

        Dim min As Integer = Math.Min(rangeStart, rangeEnd)
        Dim max As Integer = Math.Max(rangeStart, rangeEnd)


        Dim fComp As Boolean = True
        Dim i As Integer

        Dim obUndo As New UnRedoObject

        Dim n As Integer = 0
        ' With no parent the pattern-group count stays 0, so this limit can block only when a
        ' parent reports 50 or more pattern loop groups and this timeline has no loop group yet.
        If parrent IsNot Nothing Then n = parrent.getPatternLoopGroupNum()
        If n >= 50 And colorLoopList.Count = 0 Then
            Common.showOkDialog("", "パターンでループを設定しているグループが" & CStr(50) & "を超えます。")
            Exit Sub
        End If


        ' Registration is refused if any selected object already belongs to a loop group, so no
        ' object ever sits in two groups.
        For i = 0 To colorLoopList.Count - 1

            Dim n2 As Integer
            For n2 = 0 To colorLoopList(i).Count - 1
                If rangeObjectList.IndexOf(colorLoopList(i)(n2)) > -1 Then
                    fComp = False
                    Exit For
                End If
            Next
            If Not fComp Then Exit For

        Next

        If fComp Then
            ' A range of more than 100 objects is rejected before any group is added, leaving
            ' colorLoopList unchanged.
            If rangeObjectList.Count > 100 Then
                Common.showOkDialog("", "設定可能な最大数[" & CStr(100) & "]を超えています。")
                Exit Sub
            End If

            ' The new group is appended last, so its index is colorLoopList.Count - 1; members
            ' keep the order of rangeObjectList.
            colorLoopList.Add(New List(Of Integer))

            Dim n3 As Integer
            For n3 = 0 To rangeObjectList.Count - 1
                colorLoopList(colorLoopList.Count - 1).Add(rangeObjectList(n3))
            Next

            ' Undo layout for control type 6: the new group index, the member count, then the
            ' member IDs; e.g. adding objects 4 and 7 as group 2 gives [2, 2, 4, 7].
            obUndo.controlType = 6
            obUndo.parameterBuffer.Add(colorLoopList.Count - 1)
            obUndo.parameterBuffer.Add(colorLoopList(colorLoopList.Count - 1).Count)
            obUndo.parameterBuffer.AddRange(rangeObjectList)

            parrent.addUndoObject(obUndo)

        Else

            Common.showOkDialog("", "すでにループ登録されているオブジェクトが含まれています。")
        End If

        ' Runs after either outcome, so the loop label is refreshed even when registration was
        ' refused.
        If parrent IsNot Nothing Then parrent.updateLoopSettingLabel()


        refreshView()

    End Sub

    Private Sub selectObjectLoop()

        Dim obUndo As New UnRedoObject
        Dim l As New List(Of Integer)
        Dim ff As Boolean = True

        Dim num As Integer = 0
        If parrent IsNot Nothing Then num = parrent.getPatternLoopGroupNum()
        If num >= 50 And colorLoopList.Count = 0 Then
            Common.showOkDialog("", "パターンでループを設定しているグループが" & CStr(50) & "を超えます。")
            Exit Sub
        End If


        ' A single-object group is checked with the same overlap test and recorded with the same
        ' undo layout as a range group, but has no size limit.
        l.Add(selectObjectId)

        Dim i As Integer
        For i = 0 To colorLoopList.Count - 1

            Dim n2 As Integer
            For n2 = 0 To colorLoopList(i).Count - 1
                If l.IndexOf(colorLoopList(i)(n2)) > -1 Then
                    ff = False
                    Exit For
                End If
            Next
            If Not ff Then Exit For

        Next

        If ff Then
            colorLoopList.Add(New List(Of Integer))

            Dim n3 As Integer
            For n3 = 0 To l.Count - 1
                colorLoopList(colorLoopList.Count - 1).Add(l(n3))
            Next

            obUndo.controlType = 6
            obUndo.parameterBuffer.Add(colorLoopList.Count - 1)
            obUndo.parameterBuffer.Add(colorLoopList(colorLoopList.Count - 1).Count)
            obUndo.parameterBuffer.AddRange(l)

            parrent.addUndoObject(obUndo)

        Else

            Common.showOkDialog("", "すでにループ登録されているオブジェクトが含まれています。")
        End If


        If parrent IsNot Nothing Then parrent.updateLoopSettingLabel()

        refreshView()
    End Sub


    'シミュレーションとして再生されているカラーインデックス(laneからの相対index)
    'シミュレーションとして再生されているカラータイプ(0:背景　1:文字)


    Public Sub updateRainbowEffect(simulateMag As Double)

        ' Only objects with effect type 5 are advanced by simulateMag; all other objects are left
        ' untouched.
        Dim i As Integer
        For i = 0 To colorObjectList.Count - 1

            If Common.getEffectType(colorObjectList(i)) = 5 Then
                colorObjectList(i).updateDataEffect(simulateMag)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Each effect-type-6 object is given the current counter value before the increment; e.g.
    ''' starting at 3 with two such objects, they receive 3 and 4 and the function returns 5.
    ''' </summary>
    Public Function createChaseEffectData(chaseEffectCnt As Integer, simulateMag As Double) As Integer

        Dim retCnt As Integer = chaseEffectCnt
        Dim baseColor As Color = Color.Black
        Dim i As Integer
        For i = 0 To colorObjectList.Count - 1
            If Common.getEffectType(colorObjectList(i)) = 6 Then
                colorObjectList(i).createChaseEffectPlayData(main.groupList(myId), retCnt, simulateMag)
                retCnt += 1
            End If

            Select Case Common.getEffectType(colorObjectList(i))
                Case 5, 6
                Case Else
                    baseColor = colorObjectList(i).BaseColor
            End Select
        Next


        Return retCnt

    End Function
    ''' <summary>
    ''' Same counting scheme as the chase builder, but for effect type 7 using createEffectPlayData.
    ''' </summary>
    Public Function createWaveEffectData(waveEffectCnt As Integer, simulateMag As Double) As Integer

        Dim retCnt As Integer = waveEffectCnt
        Dim baseColor As Color = Color.Black
        Dim i As Integer
        For i = 0 To colorObjectList.Count - 1
            If Common.getEffectType(colorObjectList(i)) = 7 Then
                colorObjectList(i).createEffectPlayData(main.groupList(myId), retCnt, simulateMag)
                retCnt += 1
            End If

            Select Case Common.getEffectType(colorObjectList(i))
                Case 5, 6
                Case Else
                    baseColor = colorObjectList(i).BaseColor
            End Select
        Next


        Return retCnt

    End Function
    ''' <summary>
    ''' Same counting scheme for effect type 8.
    ''' </summary>
    Public Function createRandomEffectData(randomEffectCnt As Integer, simulateMag As Double) As Integer

        Dim retCnt As Integer = randomEffectCnt
        Dim baseColor As Color = Color.Black
        Dim i As Integer
        For i = 0 To colorObjectList.Count - 1
            If Common.getEffectType(colorObjectList(i)) = 8 Then
                colorObjectList(i).createEffectPlayData(main.groupList(myId), retCnt, simulateMag)
                retCnt += 1
            End If

            Select Case Common.getEffectType(colorObjectList(i))
                Case 5, 6
                Case Else
                    baseColor = colorObjectList(i).BaseColor
            End Select
        Next


        Return retCnt

    End Function


    'chase

    'rainbow

    Public Sub clearSimulateParameter()
        ' Clears both the running chase and rainbow objects so no simulation keeps referencing an
        ' object from a previous run.
        fRunChase = False
        runChaseObject = Nothing

        fRunRainbow = False
        runRainbowObject = Nothing

        ' -1 marks that no color index or color type is currently being simulated.
        simulateCurrentColorIndex = -1
        simulateCurrentColorType = -1
    End Sub

    Public Function getLoopPlayLastColor(loopIndex As Object, timeIndex As Object) As Color
        Dim loopStartTime As Integer = CInt(colorObjectList(colorLoopList(CInt(loopIndex))(0)).StartTime)
        Dim loopEndTime As Integer = CInt(colorObjectList(colorLoopList(CInt(loopIndex))(colorLoopList(CInt(loopIndex)).Count - 1)).EndTime)

        Dim loopPeriod As Integer = loopEndTime - loopStartTime

        ' Play time is the offset from the first member's start, wrapped by the loop length; e.g.
        ' a loop from 100 to 400 at time 750 gives (750 - 100) Mod 300 = 50.
        Dim playTime As Object = (timeIndex - colorObjectList(colorLoopList(CInt(loopIndex))(0)).StartTime) Mod loopPeriod

        Dim i As Integer
        Dim colorIndex As Integer = loopStartTime
        For i = colorLoopList(CInt(loopIndex)).Count - 1 To 0 Step -1
            If colorObjectList(colorLoopList(CInt(loopIndex))(i)).StartTime > playTime Then
                If playTime < colorObjectList(colorLoopList(CInt(loopIndex))(i)).EndTime And colorObjectList(colorLoopList(CInt(loopIndex))(i)).FadeInTime > 0 Then
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Resets the single selection, the previous selection and the grabbed objects, then also
    ''' clears the range selection.
    ''' </summary>
    Public Sub clearSelectInfo()
        selectObjectId = -1
        preSelectObjectId = -1
        grabObjectIdList.Clear()
        clearRangeSelectInfo()
    End Sub

    ''' <summary>
    ''' Unlike clearSimulateParameter, this also clears fRunRainbowEntity and leaves the chase state
    ''' and simulated color index alone.
    ''' </summary>
    Public Sub stopRainbowEffect()
        fRunRainbow = False
        fRunRainbowEntity = False
        runRainbowObject = Nothing
    End Sub


    Public Sub updateSimulateLoopList(version As Integer)

        ' The list is rebuilt from scratch each call, so earlier filtering never accumulates.
        simulateLoopList.Clear()
        Dim i As Integer
        Dim n2 As Integer
        Dim n3 As Integer
        For i = 0 To colorLoopList.Count - 1
            simulateLoopList.Add(New List(Of Integer))

            n2 = simulateLoopList.Count - 1
            For n3 = 0 To colorLoopList(i).Count - 1
                ' For a version below 260, members with effect type 7 or 8 are skipped; at 260 or
                ' above every member is copied.
                If version < 260 Then
                    Select Case Common.getEffectType(colorObjectList(colorLoopList(i)(n3)))
                        Case 7, 8
                            Continue For
                    End Select
                End If
                simulateLoopList(n2).Add(colorLoopList(i)(n3))
            Next
            ' A group left empty by the filter is removed, so after filtering, indices in
            ' simulateLoopList can differ from those in colorLoopList.
            If simulateLoopList(n2).Count = 0 Then simulateLoopList.RemoveAt(n2)
        Next

    End Sub

    Public Delegate Sub refreshViewDelegate()

End Class
