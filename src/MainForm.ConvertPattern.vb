' Converts every pattern timeline into the binary pattern files under the project's Pattern
' folder, one pass of the outer loop per pattern. For each pattern it warns about overlapping
' chase effects that together drive too many fixtures. It then flattens the objects of every group
' line into parallel lists, expanding looped data effects into timed simple-colour scenes, and
' sorts them by start time. Entries are grouped into buckets of equal start time and serialized
' big-endian into a per-pattern file, a pack file and an offset index. Every file write goes
' through the shared openBinaryFile / binaryWriter / closeBinaryFile trio, so each open must be
' paired with a close before the next open.
Imports System.IO
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads programTimeLineListBase, programTimeLineNameList, groupList, time_punc and
    ''' convertTargetLediocVersion from the form. It may show modal warning dialogs part-way through
    ''' without stopping. The shown code has no path that returns False, and it returns True after
    ''' PATTERN_MAX and the padded index have been written.
    ''' </summary>
    Private Function convertPattern(ByVal projectPath As String) As Boolean

        Dim chaseColorIndex As Integer
        Dim bytesBigBuffer As New List(Of Byte)
        Dim chaseGroupLineNoList As List(Of Integer)
        Dim chaseRectangleList As List(Of Rectangle)
        Dim chaseTimeList As List(Of Integer)
        Dim executeTime As Integer
        Dim patternStatus As UInteger
        ' Holds the effect type code returned by Common.getEffectType, not a list position.
        Dim colorObjectIndex As Integer
        Dim paletteType As Integer
        Dim rgGroupNoList As New List(Of List(Of Integer))
        Dim rgStartIndexList As New List(Of List(Of Integer))
        Dim rgEndFrameList As New List(Of List(Of Boolean))
        Dim rgStartFrameList As New List(Of List(Of Boolean))
        Dim rgColorObjectList As New List(Of List(Of Object))
        ' The rg lists are parallel: bucket n has start time rgstartTimeList(n), and entry m of
        ' that bucket is described by element m of each of the other rg lists.
        Dim rgstartTimeList As New List(Of Integer)
        Dim chaseColorStartIndex As Integer
        Dim listIndex As Integer
        Dim listIndex2 As Integer
        Dim startAndEndInChaseCount As Integer
        Dim endScanNo As Integer
        Dim dataEffectTopGroupIndex As Integer
        Dim chaseGroupNoList As New List(Of Integer)
        Dim chaseStartIndexList As New List(Of Integer)
        Dim chaseColorList As New List(Of Object)
        Dim startAndEndFrameList2 As New List(Of Boolean)
        Dim startAndEndFrameList As New List(Of Boolean)
        Dim startTimeList As New List(Of Integer)
        ' Byte offset of the current pattern inside PATTERN_PACK.PAT. It is written to the index
        ' before it is advanced by this pattern's size.
        Dim patternAllIndex As Integer
        Dim ptnLength As Long
        Dim topBaseColor As Color
        Dim dataEffectEnd As Boolean
        Dim dataEffectTop As Boolean
        Dim tempGroupIndex As Integer
        Dim tempStartIndex As Integer
        Dim tempEndFlag As Boolean
        Dim tempStartFlag As Boolean
        Dim tempEffect As Object
        Dim tempStartTime As Integer
        Dim byteData As Byte()
        Dim frameIndex As Integer
        Dim colorLoopList As New List(Of List(Of Integer))
        Dim startFrame As Integer
        Dim i2 As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim chaseSceneCount As Integer
        Dim msg As String
        Dim startTime As Integer
        Dim endFrame As Integer
        Dim tmpSimpleColorEffect As SimpleColorEffect
        Dim padIndex As Long
        Dim targetProgram As ProgramObject

        ' topBaseColor carries the base colour of the object handled just before on the same group
        ' line, so a data effect can fade in from it.
        topBaseColor = New Color
        chaseColorIndex = 0
        listIndex = 0
        patternAllIndex = 0
        chaseRectangleList = New List(Of Rectangle)
        chaseGroupLineNoList = New List(Of Integer)
        chaseTimeList = New List(Of Integer)

        ' One iteration per pattern. Every per-pattern list is cleared below, so nothing leaks
        ' from one pattern into the next except patternAllIndex.
        For i2 = 0 To programTimeLineListBase.Count - 1

            ' Invariant: chaseColorIndex always equals the number of entries already added to
            ' chaseColorList for this pattern. This lets the flag lists be written at index
            ' chaseColorIndex right after an Add.
            chaseColorIndex = 0
            chaseColorList.Clear()
            startTimeList.Clear()
            chaseGroupNoList.Clear()
            chaseStartIndexList.Clear()
            startAndEndFrameList2.Clear()
            startAndEndFrameList.Clear()
            bytesBigBuffer.Clear()
            chaseRectangleList.Clear()
            chaseGroupLineNoList.Clear()
            chaseTimeList.Clear()

            '配置されているエフェクト群の中で再生区間を持つコントローラ系エフェクトを探し
            '区間情報をリストに積む
            For i = 0 To programTimeLineListBase.Item(i2).Count - 1
                For j = 0 To programTimeLineListBase.Item(i2).Item(i).colorObjectList.Count - 1

                    Dim cObject As Object = programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j)
                    Dim endTime As Integer = 0

                    '実行対象としてオブジェクトが「チェイス」であれば
                    If Common.getEffectType(cObject) = 6 Then

                        If j = programTimeLineListBase.Item(i2).Item(i).colorObjectList.Count - 1 Then
                            ' The last chase on a group line has no following object to end
                            ' it, so it is treated as running to the end of the day (23:59:59
                            ' and time_punc frames) and overlaps every later chase on other lines.
                            endTime = Common.timeCodeStringToInteger("23:59:59." & time_punc, time_punc)
                        Else
                            ' A chase that is not last on its line ends where the next object on
                            ' that line starts. For example, a chase at 100 followed by an object
                            ' at 250 gives a span of 150 frames.
                            Dim nextObject As Object = programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j + 1)
                            endTime = CInt(nextObject.StartTime)
                        End If

                        chaseTimeList.Add(CInt(cObject.StartTime))
                        ' Every span is placed on the same row (Y 0, height 10), so rectangle
                        ' intersection reduces to overlap in time. Spans 100–300 and 250–400
                        ' intersect. A span ending at 300 does not intersect one starting at 300,
                        ' because the right edge is exclusive.
                        chaseRectangleList.Add(New Rectangle(CInt(cObject.StartTime), 0, CInt(endTime - cObject.StartTime), 10))
                        chaseGroupLineNoList.Add(i)

                    End If

                Next
            Next

            '2点チェイスの組み合わせを検索し、同時点灯数 超を超えるffectが存在する場合はエラーメッセージ表示し後続処理を続行する
            For i = 0 To chaseRectangleList.Count - 1
                ' The tally starts with the fixture count of this chase's own group. The fixture
                ' count of each other chase whose span overlaps it is then added.
                chaseSceneCount = groupList.Item(chaseGroupLineNoList(i)).items.Count

                msg = "グループ[" + groupList.Item(chaseGroupLineNoList(i)).name + "] 再生区間[" + Common.timeCodeIntegerToString(chaseTimeList(i), time_punc, "H:m:s:f", False) + " ～ " + Common.timeCodeIntegerToString(chaseTimeList(i) + chaseRectangleList(i).Width, time_punc, "H:m:s:f", False) + "]" + vbCrLf

                For j = 0 To chaseRectangleList.Count - 1
                    If i <> j Then
                        If chaseRectangleList(i).IntersectsWith(chaseRectangleList(j)) Or chaseRectangleList(i).Contains(chaseRectangleList(j)) Then
                            chaseSceneCount += groupList.Item(chaseGroupLineNoList(j)).items.Count

                            msg += "グループ[" + groupList.Item(chaseGroupLineNoList(j)).name + "] 再生区間[" + Common.timeCodeIntegerToString(chaseTimeList(j), time_punc, "H:m:s:f", False) + " ～ " + Common.timeCodeIntegerToString(chaseTimeList(j) + chaseRectangleList(j).Width, time_punc, "H:m:s:f", False) + "]" + vbCrLf

                        End If
                    End If
                Next

                ' The check runs once per chase, so the same overlapping set can produce several
                ' dialogs. For example, groups of 500 and 300 fixtures overlapping reach 800 and
                ' trigger the warning from both sides.
                If chaseSceneCount >= 800 Then
                    RichTextOkDialog.setParameter("警告", "パターン[" + programTimeLineNameList.Item(i2) + "]内の以下のチェイスエフェクトは" + vbCrLf + _
                                                   "LEDiocで同時稼働可能なフィクスチャ数を超えています。" + vbCrLf + _
                                                   "LEDiocで再生しても上手く動かない可能性があります。" + vbCrLf + vbCrLf + _
                                                   msg)
                    RichTextOkDialog.ShowDialog()
                End If

            Next

            ' Group lines are walked from last to first. chaseColorStartIndex and topBaseColor
            ' restart for each line, so chaseStartIndexList records an entry's position within its
            ' own line.
            For i = programTimeLineListBase.Item(i2).Count - 1 To 0 Step -1

                chaseColorStartIndex = 0
                topBaseColor = Color.Black
                colorLoopList.Clear()
                targetProgram = programTimeLineListBase.Item(i2).Item(i)
                ' Builds a filtered copy of the line's loops that still hold indices into
                ' colorObjectList. Objects with a negative start time are left out. For target
                ' versions of 0 or below, type 7 and 8 objects are also left out, matching the
                ' objects skipped in the main loop below.
                For j = 0 To programTimeLineListBase.Item(i2).Item(i).colorLoopList.Count - 1
                    colorLoopList.Add(New List(Of Integer))
                    listIndex2 = colorLoopList.Count - 1
                    For k = 0 To programTimeLineListBase.Item(i2).Item(i).colorLoopList.Item(j).Count - 1

                        If convertTargetLediocVersion <= 0 Then

                            colorObjectIndex = Common.getEffectType(targetProgram.colorObjectList.Item(targetProgram.colorLoopList.Item(j).Item(k)))

                            If colorObjectIndex = 7 Or _
                                    colorObjectIndex = 8 Then

                                GoTo SMALL_CONTINUE
                            End If
                        End If
                        If targetProgram.colorObjectList.Item(targetProgram.colorLoopList.Item(j).Item(k)).StartTime < 0 Then
                            GoTo SMALL_CONTINUE
                        End If

                        colorLoopList.Item(listIndex2).Add(programTimeLineListBase.Item(i2).Item(i).colorLoopList.Item(j).Item(k))

SMALL_CONTINUE:
                    Next

                    ' Empty loops must be dropped. Later tests compare IndexOf(j) with Count - 1,
                    ' and on an empty list both are -1, which would wrongly mark j as the end of a
                    ' loop.
                    If colorLoopList.Item(listIndex2).Count = 0 Then
                        colorLoopList.RemoveAt(listIndex2)
                    End If
                Next

                targetProgram = Nothing

                For j = 0 To programTimeLineListBase.Item(i2).Item(i).colorObjectList.Count - 1

                    ' Objects with a negative start time are reported for this pattern and group
                    ' line and then skipped. They add no entry, so chaseColorIndex stays aligned.
                    If programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).StartTime < 0 Then
                        OkDialog.setParameter("警告", "パターン[" + programTimeLineNameList.Item(i2) + "]の グループ[" + groupList.Item(i).name + "]に配置されているオブジェクトに不正データが見つかりました。" + vbCrLf + "LEDiocで正しく再生されない可能性がある為このオブジェクトはコンバートされません。", 0)
                        OkDialog.ShowDialog()
                        GoTo BLOCK_CONTINUE
                    End If

                    colorObjectIndex = Common.getEffectType(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j))

                    If convertTargetLediocVersion <= 0 Then
                        If colorObjectIndex = 7 Or _
                                colorObjectIndex = 8 Then

                            GoTo BLOCK_CONTINUE
                        End If
                    End If
                    ' The fixture-count warning runs only when the first object on the line is of
                    ' type 1 or 2.
                    If j = 0 And (colorObjectIndex = 2 Or colorObjectIndex = 1) Then
                        groupInFixtureIsOver512(i)
                    End If
                    If colorObjectIndex = 0 Then
                        programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).rainbowLoopTop = False
                        programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).rainbowLoopEnd = False
                    End If

                    ' Type 5 objects hold a list of scenes (DataEffect). dataEffectTop/End record
                    ' whether this object is the first or last member of any loop.
                    If colorObjectIndex = 5 Then
                        dataEffectTop = False
                        dataEffectEnd = False
                        For listIndex = 0 To colorLoopList.Count - 1
                            If colorLoopList.Item(listIndex).IndexOf(j) = 0 Then
                                dataEffectTop = True
                            End If
                            If colorLoopList.Item(listIndex).IndexOf(j) = colorLoopList.Item(listIndex).Count - 1 Then
                                dataEffectEnd = True
                            End If
                        Next

                        programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).updateDataEffect(1.0F)

                        ' Passes the base colour of the previously processed object on this line,
                        ' or black for the first one.
                        programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).setTopEffectFadeParam(topBaseColor)

                        ' Finds the first filtered loop that contains this object. Only that loop
                        ' decides how far the expansion below runs.
                        dataEffectTopGroupIndex = -1
                        For listIndex = 0 To colorLoopList.Count - 1
                            If colorLoopList.Item(listIndex).IndexOf(j) <> -1 Then
                                dataEffectTopGroupIndex = listIndex
                                Exit For
                            End If
                        Next

                        If dataEffectTopGroupIndex <> -1 Then
                            startTime = CInt(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).StartTime)
                            startAndEndInChaseCount = 0
                            endScanNo = colorLoopList.Item(dataEffectTopGroupIndex).IndexOf(j)
                            ' Inside a loop, the expansion runs up to the start of the next
                            ' object. If this object closes the loop, it runs to its own EndTime.
                            If endScanNo <> colorLoopList.Item(dataEffectTopGroupIndex).Count - 1 Then
                                endFrame = CInt(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j + 1).StartTime)
                            Else
                                endFrame = CInt(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).EndTime)
                            End If

                            ' listIndex is reused here as a cursor into DataEffect. The Do loop
                            ' reads DataEffect(0) at least once, so it relies on the data effect
                            ' having one or more scenes.
                            listIndex = 0

                            Do
                                ' Each pass copies the current scene into a new SimpleColorEffect
                                ' and places it back-to-back after the previous copy. Only the
                                ' first copy can carry the start flag, and only when the object
                                ' opens a loop.
                                tmpSimpleColorEffect = New SimpleColorEffect(CType(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect(listIndex), SimpleColorEffect))
                                tmpSimpleColorEffect.StartTime = startTime
                                tmpSimpleColorEffect.EndTime = startTime + tmpSimpleColorEffect.Duration
                                startTime = startTime + tmpSimpleColorEffect.Duration
                                chaseColorList.Add(tmpSimpleColorEffect)
                                startTimeList.Add(tmpSimpleColorEffect.StartTime)
                                startAndEndFrameList.Add(dataEffectTop And startAndEndInChaseCount = 0)
                                startAndEndFrameList2.Add(False)
                                chaseStartIndexList.Add(chaseColorStartIndex)
                                chaseGroupNoList.Add(i)
                                topBaseColor = tmpSimpleColorEffect.BaseColor
                                listIndex = listIndex + 1

                                ' Wraps the cursor, so the scenes repeat in order until endFrame
                                ' is reached.
                                If listIndex > programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect.count - 1 Then
                                    listIndex = 0
                                End If

                                chaseColorIndex = chaseColorIndex + 1
                                chaseColorStartIndex = chaseColorStartIndex + 1
                                startAndEndInChaseCount = startAndEndInChaseCount + 1
                                ' Worked example: start 100, scenes of 30 and 20 frames, endFrame
                                ' 170. The copies fall at 100, 130 and 150. After the third,
                                ' startTime is 180, which is at least 170, so that copy is cut to
                                ' Duration 20 and EndTime 169.
                                If startTime >= endFrame Then
                                    'データエフェクトは半開区間なので終わりフレームを１減らす
                                    tmpSimpleColorEffect = CType(chaseColorList.Item(chaseColorIndex - 1), SimpleColorEffect)
                                    tmpSimpleColorEffect.Duration = endFrame - tmpSimpleColorEffect.StartTime
                                    tmpSimpleColorEffect.EndTime = endFrame - 1

                                    If dataEffectEnd = True Then
                                        ' The end flag goes only on the final, trimmed copy, and
                                        ' only when this object closes a loop.
                                        startAndEndFrameList2(chaseColorIndex - 1) = True
                                    End If
                                    Exit Do
                                End If
                            Loop
                        Else

                            ' Outside any loop, the data effect's own scenes are added as they
                            ' are, each keeping its own StartTime rather than being re-timed.
                            For listIndex = 0 To CInt(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect.count - 1)
                                chaseColorList.Add(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect(listIndex))
                                startTimeList.Add(CInt(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect(listIndex).StartTime))
                                startAndEndFrameList.Add(False)
                                startAndEndFrameList2.Add(False)
                                chaseStartIndexList.Add(chaseColorStartIndex)
                                chaseGroupNoList.Add(i)
                                topBaseColor = CType(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect(listIndex), SimpleColorEffect).BaseColor

                                ' A data effect outside every loop always has both flags False
                                ' here. Its first scene therefore gets the start flag and its last
                                ' scene the end flag.
                                If dataEffectTop = False And dataEffectEnd = False Then
                                    'dataEffectがgroupLine上で単独でおかれている場合でstartscene or endsceneを判定して値を設定する
                                    If listIndex = 0 Then
                                        startAndEndFrameList(chaseColorIndex) = True
                                    End If
                                    If listIndex = programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect.Count - 1 Then
                                        startAndEndFrameList2(chaseColorIndex) = True
                                    End If
                                Else
                                    'dataEffectがgroupLine上で他のエフェクトとGroupという塊にされている場合でStartScene or endsceneを判定して値を設定する
                                    If listIndex = 0 And dataEffectTop Then
                                        startAndEndFrameList(chaseColorIndex) = True
                                    End If
                                    If listIndex = programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).DataEffect.Count - 1 And dataEffectEnd Then
                                        startAndEndFrameList2(chaseColorIndex) = True
                                    End If
                                End If
                                chaseColorIndex = chaseColorIndex + 1
                                chaseColorStartIndex = chaseColorStartIndex + 1
                            Next
                        End If
                    Else

                        ' Every other type is added as a single entry. It is flagged as a start or
                        ' end when it opens or closes any filtered loop.
                        chaseColorList.Add(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j))
                        startTimeList.Add(CType(programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j), ColorObjectBase).StartTime)
                        startAndEndFrameList.Add(False)
                        startAndEndFrameList2.Add(False)
                        chaseStartIndexList.Add(chaseColorStartIndex)
                        chaseGroupNoList.Add(i)
                        topBaseColor = programTimeLineListBase.Item(i2).Item(i).colorObjectList.Item(j).BaseColor
                        For listIndex = 0 To colorLoopList.Count - 1
                            If colorLoopList.Item(listIndex).IndexOf(j) = 0 Then
                                startAndEndFrameList(chaseColorIndex) = True
                            End If
                            If colorLoopList.Item(listIndex).IndexOf(j) = colorLoopList.Item(listIndex).Count - 1 Then
                                startAndEndFrameList2(chaseColorIndex) = True
                            End If
                        Next
                        chaseColorIndex = chaseColorIndex + 1
                        chaseColorStartIndex = chaseColorStartIndex + 1
                    End If
BLOCK_CONTINUE:
                Next

            Next

            '再生開始時刻順にソート
            For i = 0 To chaseColorList.Count - 1
                For j = chaseColorList.Count - 1 To i Step -1
                    If startTimeList.Item(j) < startTimeList.Item(i) Then
                        tempEffect = chaseColorList.Item(j)
                        tempStartTime = startTimeList.Item(j)
                        tempStartFlag = startAndEndFrameList.Item(j)
                        tempEndFlag = startAndEndFrameList2.Item(j)
                        tempGroupIndex = chaseGroupNoList.Item(j)
                        tempStartIndex = chaseStartIndexList.Item(j)
                        chaseColorList.Item(j) = chaseColorList.Item(i)
                        startTimeList.Item(j) = startTimeList.Item(i)
                        startAndEndFrameList.Item(j) = startAndEndFrameList.Item(i)
                        startAndEndFrameList2.Item(j) = startAndEndFrameList2.Item(i)
                        chaseGroupNoList.Item(j) = chaseGroupNoList.Item(i)
                        chaseStartIndexList.Item(j) = chaseStartIndexList.Item(i)
                        chaseColorList.Item(i) = tempEffect
                        startTimeList.Item(i) = tempStartTime
                        startAndEndFrameList.Item(i) = tempStartFlag
                        startAndEndFrameList2.Item(i) = tempEndFlag
                        chaseGroupNoList.Item(i) = tempGroupIndex
                        chaseStartIndexList.Item(i) = tempStartIndex
                    End If
                Next
            Next
            ' Splits the sorted entries into buckets of equal start time. For example, start times
            ' 0, 0 and 30 give two buckets, holding two entries and one entry. Because the list is
            ' sorted, each new time opens a new bucket.
            rgstartTimeList.Clear()
            rgColorObjectList.Clear()
            rgGroupNoList.Clear()
            rgStartIndexList.Clear()
            rgStartFrameList.Clear()
            rgEndFrameList.Clear()
            startFrame = -1
            frameIndex = -1
            For j = 0 To chaseColorList.Count - 1
                If startTimeList.Item(j) <> startFrame Then
                    rgColorObjectList.Add(New List(Of Object))
                    rgStartFrameList.Add(New List(Of Boolean))
                    rgEndFrameList.Add(New List(Of Boolean))
                    rgGroupNoList.Add(New List(Of Integer))
                    rgStartIndexList.Add(New List(Of Integer))
                    rgstartTimeList.Add(startTimeList.Item(j))
                    frameIndex = frameIndex + 1
                    startFrame = startTimeList.Item(j)
                End If
                rgColorObjectList.Item(frameIndex).Add(chaseColorList.Item(j))
                rgStartFrameList.Item(frameIndex).Add(startAndEndFrameList(j))
                rgEndFrameList.Item(frameIndex).Add(startAndEndFrameList2(j))
                rgGroupNoList.Item(frameIndex).Add(chaseGroupNoList.Item(j))
                rgStartIndexList.Item(frameIndex).Add(chaseStartIndexList.Item(j))
            Next

            ' Within each bucket, entries are reordered by group index, highest first, again
            ' swapping all parallel lists together.
            For i = 0 To rgstartTimeList.Count - 1
                For j = 0 To rgGroupNoList.Item(i).Count - 1
                    For listIndex = rgGroupNoList.Item(i).Count - 1 To j Step -1
                        If rgGroupNoList.Item(i).Item(listIndex) > rgGroupNoList.Item(i).Item(j) Then
                            tempEffect = rgColorObjectList.Item(i).Item(listIndex)
                            tempGroupIndex = rgGroupNoList.Item(i).Item(listIndex)
                            tempStartIndex = rgStartIndexList.Item(i).Item(listIndex)
                            tempStartFlag = rgStartFrameList.Item(i).Item(listIndex)
                            tempEndFlag = rgEndFrameList.Item(i).Item(listIndex)
                            rgColorObjectList.Item(i).Item(listIndex) = rgColorObjectList.Item(i).Item(j)
                            rgGroupNoList.Item(i).Item(listIndex) = rgGroupNoList.Item(i).Item(j)
                            rgStartIndexList.Item(i).Item(listIndex) = rgStartIndexList.Item(i).Item(j)
                            rgStartFrameList.Item(i).Item(listIndex) = rgStartFrameList.Item(i).Item(j)
                            rgEndFrameList.Item(i).Item(listIndex) = rgEndFrameList.Item(i).Item(j)
                            rgColorObjectList.Item(i).Item(j) = tempEffect
                            rgGroupNoList.Item(i).Item(j) = tempGroupIndex
                            rgStartIndexList.Item(i).Item(j) = tempStartIndex
                            rgStartFrameList.Item(i).Item(j) = tempStartFlag
                            rgEndFrameList.Item(i).Item(j) = tempEndFlag
                        End If
                    Next
                Next
            Next

            ' The header is the pattern name in Shift_JIS, cut or padded with 0x20 to exactly 20
            ' bytes.
            byteData = Encoding.GetEncoding("shift_jis").GetBytes(programTimeLineNameList.Item(i2))

            For i = 0 To 19
                If i < byteData.Length Then
                    bytesBigBuffer.Add(byteData(i))
                Else
                    bytesBigBuffer.Add(CByte(&H20))
                End If

            Next

            '組数をプッシュ
            bytesBigBuffer.AddRange(BitConverter.GetBytes(rgstartTimeList.Count).Reverse())

            ' For each bucket, a 4-byte scene count is written, followed by one record per entry.
            ' A type 5 entry counts as its DataEffect.Count scenes, and any other entry counts as
            ' one.
            For i = 0 To rgstartTimeList.Count - 1
                executeTime = 0
                '組内のシーン数をプッシュ
                For j = 0 To rgColorObjectList.Item(i).Count - 1
                    If CType(rgColorObjectList.Item(i).Item(j), ColorObjectBase).ObjectType = 5 Then
                        executeTime = executeTime + rgColorObjectList.Item(i).Item(j).DataEffect.Count
                    Else
                        executeTime = executeTime + 1
                    End If
                Next
                bytesBigBuffer.AddRange(BitConverter.GetBytes(executeTime).Reverse())

                'シーン数分LEDエフェクトをプッシュ
                For j = 0 To rgColorObjectList.Item(i).Count - 1
                    ' The palette type derived from the entry's group type is handed to the
                    ' effect's own serializer.
                    paletteType = Common.getPaletteType(groupList.Item(rgGroupNoList.Item(i).Item(j)).groupType)
                    'LEDエフェクトのグループリストインデックス＋1をプッシュ
                    bytesBigBuffer.AddRange(BitConverter.GetBytes(rgGroupNoList.Item(i).Item(j) + 1).Reverse())

                    '各エフェクトごとのバイナリデータをプッシュ
                    Select Case CType(rgColorObjectList.Item(i).Item(j), ColorObjectBase).ObjectType
                        Case 0
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), SimpleColorEffect).toByteBig(paletteType))
                        Case 5
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), RainbowEffect).toByteBig(paletteType))
                        Case 2
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), ColorFlashEffect).toByteBig(paletteType))
                        Case 3
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), UserSimpleColorEffect).toByteBig(paletteType))
                        Case 1
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), RandomFlashEffect).toByteBig(paletteType))
                        Case 6
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), ChaseEffect).toByteBig(paletteType))
                        Case 7
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), WaveEffect).toByteBig(paletteType))
                        Case 8
                            bytesBigBuffer.AddRange(CType(rgColorObjectList.Item(i).Item(j), RandomEffect).toByteBig(paletteType))
                    End Select

                    ' The low byte holds a kind code (type 1→2, 2→1, 6→3, 7→4, 8→5, all others 0).
                    ' A start flag sets the top byte to FF and an end flag sets the next byte to
                    ' FF. A chase with both flags becomes &HFFFF0003.
                    patternStatus = 0

                    Select Case CType(rgColorObjectList.Item(i).Item(j), ColorObjectBase).ObjectType
                        Case 1
                            patternStatus = 2
                        Case 2
                            patternStatus = 1
                        Case 6
                            patternStatus = 3
                        Case 7
                            patternStatus = 4
                        Case 8
                            patternStatus = 5
                    End Select

                    If rgStartFrameList(i).Item(j) Then
                        patternStatus = patternStatus Or &HFF000000UI
                    End If

                    If rgEndFrameList(i).Item(j) Then
                        patternStatus = patternStatus Or &HFF0000UI
                    End If
                    bytesBigBuffer.AddRange(BitConverter.GetBytes(patternStatus).Reverse())

                    ' Each record closes with four zero bytes. A record is therefore 4 group
                    ' bytes, the effect bytes, 4 status bytes and these 4 bytes.
                    bytesBigBuffer.Add(CByte(0))
                    bytesBigBuffer.Add(CByte(0))
                    bytesBigBuffer.Add(CByte(0))
                    bytesBigBuffer.Add(CByte(0))
                Next
            Next

            ' The pattern number is 1-based and zero-padded to three digits, so the first pattern
            ' goes to PATTERN001.PAT. FileMode.Create replaces any existing file.
            openBinaryFile(projectPath + "\Pattern\PATTERN" + (i2 + 1).ToString.PadLeft(3, "0"c) + ".PAT", FileMode.Create)
            binaryWriter.Write(bytesBigBuffer.ToArray)
            closeBinaryFile()

            ' The pack file and the index are opened with Append, so each pattern's data follows
            ' whatever those files already hold.
            openBinaryFile(projectPath + "\Pattern\PATTERN_PACK.PAT", FileMode.Append)
            binaryWriter.Write(bytesBigBuffer.ToArray)
            closeBinaryFile()

            openBinaryFile(projectPath + "\Pattern\PATTERN_PACK_INDEX.PAT", FileMode.Append)
            ' Stores this pattern's offset in the pack as 4 bytes, most significant first. For
            ' example, if the first pattern is 500 bytes, the index receives 0 and then 500.
            byteData = BitConverter.GetBytes(patternAllIndex)
            For m = byteData.Length - 1 To 0 Step -1
                binaryWriter.Write(byteData(m))
            Next
            closeBinaryFile()
            patternAllIndex = patternAllIndex + bytesBigBuffer.Count

        Next i2

        ' The pattern count is written as a 2-byte value, most significant byte first. CUShort
        ' raises an overflow error above 65535 patterns.
        openBinaryFile(projectPath + "\Pattern\PATTERN_MAX", FileMode.Create)
        byteData = BitConverter.GetBytes(CUShort(programTimeLineListBase.Count))
        For m = byteData.Count - 1 To 0 Step -1
            binaryWriter.Write(byteData(m))
        Next
        closeBinaryFile()

        ' The index is padded with zeros up to 3996 bytes. One zero is written for each value from
        ' ptnLength to 3995. For example, a 12-byte index gets 3984 zeros, while an index of 3996
        ' bytes or more gets none.
        ptnLength = getBinarySize(projectPath + "\Pattern\PATTERN_PACK_INDEX.PAT")

        openBinaryFile(projectPath + "\Pattern\PATTERN_PACK_INDEX.PAT", FileMode.Append)

        For padIndex = ptnLength To 3995
            binaryWriter.Write(CByte(0))
        Next
        closeBinaryFile()
        Return True

    End Function

    ''' <summary>
    ''' Warns, without stopping the conversion, when a group carrying flash effects holds more than
    ''' 512 fixtures.
    ''' </summary>
    Private Sub groupInFixtureIsOver512(ByVal groupIndex As Integer)
        ' The check is strictly greater than, so a group of exactly 512 fixtures shows no dialog.
        If groupList(groupIndex).items.Count > 512 Then
            showOkDialog("警告", "グループ[" & groupList(groupIndex).name & "]のフィクスチャ数(" & groupList(groupIndex).items.Count & ")が512を超えています。" & vbCrLf & _
                         "フラッシュエフェクトはLEDiocで再生しても上手く動かない可能性があります。")
        End If
    End Sub

End Class
