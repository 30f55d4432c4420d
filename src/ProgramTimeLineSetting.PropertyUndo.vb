' Replays a property-change record against the program timeline's color objects and builds a
' reverse record while doing so. runProgramChangePropertyUnRedoCommand reads a flat integer
' buffer. Each touched object has six integers, plus an extra tail when its color count changed,
' and each value goes to the object at the recorded list position according to that object's
' effect type and headerIndex. If integers remain after the per-object records, they describe
' group membership. In that case the current groups are saved into the reverse record, the list is
' re-sorted, each record's position is rewritten to the post-sort position, and the groups are
' rebuilt from the buffer.
Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 執行程式時間線變更屬性的還原命令
    ''' </summary>
    Public Function runProgramChangePropertyUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject

        ' newCmd is the record that is returned; it is filled as the input is consumed, so its
        ' contents follow the order in which values are read and copied below.
        Dim newCmd As New UnRedoObject
        Dim newParameterBuffer As New List(Of List(Of Integer))
        Dim controlIndex As Integer

        newCmd.controlType = 3
        newCmd.objectBuffer.AddRange(unredoObj.objectBuffer)  '動到的對象是90度資料改變，所以物件部份整個寫入到還原結構中

        Dim colorObj As Object = Nothing
        Dim pbCount As Integer
        ' i is the read cursor into unredoObj.parameterBuffer, shared by every record and by the
        ' group tail; any branch that reads extra integers must advance it, or every later record
        ' would be read out of step.
        Dim i As Integer = 0
        Dim keyIndex As Integer
        Dim headerIndex As Integer
        Dim propertyIndex As Integer
        Dim iSelect As Integer
        Dim iStartTime As Integer
        Dim iEndTime As Integer
        Dim propertyMax As Integer
        Dim dataOrg As Integer = 0
        ' recordStarts holds, for each object in turn, the offset in newCmd.parameterBuffer where
        ' its record begins, so the first slot of each record can be overwritten once the list has
        ' been sorted.
        Dim recordStarts As New List(Of Integer)

        ' One record per entry of objectBuffer; j itself is not used, the record content comes
        ' from cursor i, and the object to change is looked up by controlIndex rather than taken
        ' from objectBuffer. iStartTime carries the new value for most headers and iEndTime the
        ' Another value for whole-color edits.
        For j As Integer = dataOrg To unredoObj.objectBuffer.Count - 1
            controlIndex = unredoObj.parameterBuffer.Item(i + 0)
            headerIndex = unredoObj.parameterBuffer.Item(i + 1)
            iStartTime = unredoObj.parameterBuffer.Item(i + 2)
            iEndTime = unredoObj.parameterBuffer.Item(i + 3)
            keyIndex = unredoObj.parameterBuffer.Item(i + 4)
            propertyIndex = unredoObj.parameterBuffer.Item(i + 5)
            ' Moving i past the six fixed values leaves it at the start of any color-count tail,
            ' which the RAINBOW and CHASE branches read next.
            i += 6

            ' The offset is taken before anything is appended, so recordStarts(n) + 0 is the
            ' controlIndex slot of the nth record.
            recordStarts.Add(newCmd.parameterBuffer.Count)
            ' The values are written as controlIndex, headerIndex, keyIndex, propertyIndex,
            ' iStartTime, iEndTime, which differs from the order they were read in.
            newCmd.parameterBuffer.Add(controlIndex)
            newCmd.parameterBuffer.Add(headerIndex)
            newCmd.parameterBuffer.Add(keyIndex)
            newCmd.parameterBuffer.Add(propertyIndex)
            newCmd.parameterBuffer.Add(iStartTime)
            newCmd.parameterBuffer.Add(iEndTime)

            ' controlIndex is a position in colorObjectList; colorObj is typed Object, so the
            ' property sets below bind at run time and a member a given effect lacks fails only
            ' when its branch runs.
            colorObj = programTimeLine.colorObjectList(controlIndex)

            ' The meaning of headerIndex depends on the effect type: most types use 1, 2 and 3 for
            ' start, duration and end, while USER_SIMPLE uses 2, 3 and 4. An unmatched type or
            ' header leaves the object unchanged, though its record is still copied into newCmd.
            Select Case getEffectType(colorObj)
                ' No property is set for this type; only the copy into newCmd above applies.
                Case EFFECT_TYPE.USER_SIMPLE_BASE '線段

                Case EFFECT_TYPE.SIMPLE '彩亮變化+脈波變化
                    ' With the SW palette, header 4 stores a color kind and derives BaseColor from
                    ' it, where the other palette uses header 4 for the fade time.
                    If getPaletteType(programTimeLine.groupType) = PALETTE_TYPE.SW Then
                        Select Case headerIndex
                            ' Time edits keep Duration fixed: setting the start moves the end,
                            ' setting the end moves the start, and setting the duration moves the
                            ' end. With Duration 500, a start of 1000 gives EndTime 1500 and an
                            ' end of 2000 gives StartTime 1500.
                            Case 1 '開始時間
                                colorObj.StartTime = iStartTime
                                colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                            Case 3 '結束時間
                                colorObj.EndTime = iStartTime
                                colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                            Case 2 '間距
                                colorObj.Duration = iStartTime
                                colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                            Case 4 '彩亮種類
                                colorObj.Another = iStartTime
                                ' BaseColor is recomputed from the restored kind and the
                                ' timeline's anotherType, so the color and its kind stay
                                ' consistent.
                                colorObj.BaseColor = getAnotherColor(programTimeLine.anotherType, colorObj.Another)
                            Case Else
                        End Select
                    Else
                        Select Case headerIndex
                            Case 1 '開始時間
                                colorObj.StartTime = iStartTime
                                colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                            Case 3 '結束時間
                                colorObj.EndTime = iStartTime
                                colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                            Case 2 '間距
                                colorObj.Duration = iStartTime
                                colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                            Case 4 '變化時間
                                colorObj.FadeInTime = iStartTime
                            Case 5 '基準彩亮
                                ' Whole-color edit: iStartTime is the packed ARGB value and
                                ' iEndTime the matching Another value, so both are restored
                                ' together.
                                colorObj.BaseColor = Color.FromArgb(iStartTime)
                                colorObj.Another = iEndTime
                            Case 6 '基準彩亮【紅】
                                ' Single-channel edits rebuild the color from the stored value and
                                ' the two current other channels; the three-argument
                                ' Color.FromArgb sets alpha to 255 and throws ArgumentException
                                ' for a channel outside 0 to 255.
                                colorObj.BaseColor = Color.FromArgb(iStartTime, colorObj.BaseColor.G, colorObj.BaseColor.B)
                            Case 7 '基準彩亮【綠】
                                colorObj.BaseColor = Color.FromArgb(colorObj.BaseColor.R, iStartTime, colorObj.BaseColor.B)
                            Case 8 '基準彩亮【藍】
                                colorObj.BaseColor = Color.FromArgb(colorObj.BaseColor.R, colorObj.BaseColor.G, iStartTime)
                            Case 9 '變化彩亮【種類】
                                colorObj.Another = iStartTime
                            Case Else
                        End Select
                    End If
                Case EFFECT_TYPE.USER_SIMPLE '追逐效果
                    Select Case headerIndex
                        Case 2 '開始時間
                            colorObj.StartTime = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 4 '結束時間
                            colorObj.EndTime = iStartTime
                            colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                        Case 3 '間距
                            colorObj.Duration = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 5 '變化時間
                            colorObj.FadeInTime = iStartTime
                        Case 6 '基準彩亮
                            colorObj.BaseColor = Color.FromArgb(iStartTime)
                            colorObj.Another = iEndTime

                            ' The restored color is also written into the userEffectList entry at
                            ' the object's UserEffectIndex before updateUserEffectParameter(False)
                            ' is called, so that entry holds the same BaseColor and Another as the
                            ' object.
                            userEffectList(colorObj.UserEffectIndex).BaseColor = colorObj.BaseColor
                            userEffectList(colorObj.UserEffectIndex).Another = colorObj.Another

                            Call updateUserEffectParameter(False)
                        Case Else
                    End Select
                Case EFFECT_TYPE.COLOR_FLASH '取樣彩亮
                    Select Case headerIndex
                        Case 1 '開始時間
                            colorObj.StartTime = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 3 '結束時間
                            colorObj.EndTime = iStartTime
                            colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                        Case 2 '間距
                            colorObj.Duration = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 5 '基準彩亮
                            colorObj.BaseColor = Color.FromArgb(iStartTime)
                            colorObj.Another = iEndTime
                        Case 6 '基準彩亮【紅】
                            colorObj.BaseColor = Color.FromArgb(iStartTime, colorObj.BaseColor.G, colorObj.BaseColor.B)
                        Case 7 '基準彩亮【綠】
                            colorObj.BaseColor = Color.FromArgb(colorObj.BaseColor.R, iStartTime, colorObj.BaseColor.B)
                        Case 8 '基準彩亮【藍】
                            colorObj.BaseColor = Color.FromArgb(colorObj.BaseColor.R, colorObj.BaseColor.G, iStartTime)
                        Case 4 '變化率
                            ' TimeRate takes the stored integer as it is.
                            colorObj.TimeRate = iStartTime
                        Case Else
                    End Select
                Case EFFECT_TYPE.RANDOM_FLASH '脈波變化
                    Select Case headerIndex
                        Case 1 '開始時間
                            colorObj.StartTime = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 3 '結束時間
                            colorObj.EndTime = iStartTime
                            colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                        Case 2 '間距
                            colorObj.Duration = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 4 '變化率
                            colorObj.TimeRate = iStartTime
                        Case Else
                    End Select
                Case EFFECT_TYPE.RAINBOW 'Key彩亮模式
                    Select Case headerIndex
                        Case 1 '開始時間
                            colorObj.StartTime = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 3 '結束時間
                            colorObj.EndTime = iStartTime
                            colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                        Case 2 '間距
                            colorObj.Duration = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 4 '彩亮數量
                            ' setColorNum is applied with the new count before any colors are
                            ' written to ColorTable.
                            Call colorObj.setColorNum(iStartTime)

                            ' A color-count record carries a tail after its six values: a count
                            ' iSelect, then iSelect packed colors. All of them are copied to
                            ' newCmd and consumed even when ColorTable is shorter, so the cursor
                            ' stays aligned. For example, tail [3, c0, c1, c2] with a two-slot
                            ' table sets slots 0 and 1, copies four integers and advances i by 4.
                            iSelect = unredoObj.parameterBuffer(i)
                            newCmd.parameterBuffer.Add(iSelect)
                            i += 1

                            For pIndex As Integer = 0 To iSelect - 1
                                If colorObj.ColorTable.Count > pIndex Then
                                    colorObj.ColorTable(pIndex) = Color.FromArgb(unredoObj.parameterBuffer(i))
                                End If

                                newCmd.parameterBuffer.Add(unredoObj.parameterBuffer(i))
                                i += 1
                            Next
                        Case Else
                            ' Headers past the fixed ones each address one color slot, at
                            ' headerIndex - 5: header 5 is slot 0 and header 7 is slot 2;
                            ' iStartTime is the packed color and iEndTime that slot's Another
                            ' value.
                            propertyMax = headerIndex - 5
                            colorObj.ColorTable(propertyMax) = Color.FromArgb(iStartTime)
                            colorObj.AnotherTable(propertyMax) = iEndTime
                    End Select
                Case EFFECT_TYPE.CHASE '群組彩亮
                    Select Case headerIndex
                        Case 1 '開始時間
                            colorObj.StartTime = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                            ' For CHASE, updateFadeTime is called after every start, end or
                            ' duration change and after a color-count change, so the fade state
                            ' follows the new span.
                            Call colorObj.updateFadeTime()
                        Case 3 '結束時間
                            colorObj.EndTime = iStartTime
                            colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                            Call colorObj.updateFadeTime()
                        Case 2 '間距
                            colorObj.Duration = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                            Call colorObj.updateFadeTime()
                        Case 5 '方向
                            colorObj.DirInfo = iStartTime
                        Case 6 '最大亮數-反轉
                            colorObj.ColorComplement = iStartTime
                        Case 7 '寬度樣式
                            colorObj.FixtureWidth = iStartTime
                        Case 4 '淡化時間(%)值
                            colorObj.FadeTime = iStartTime
                            ' updateChaseFadePer runs after FadeTime is set, so the percentage
                            ' form follows the restored value.
                            Call colorObj.updateChaseFadePer()
                        Case 8 '彩亮數量
                            Call colorObj.setColorNum(iStartTime)

                            iSelect = unredoObj.parameterBuffer(i)
                            newCmd.parameterBuffer.Add(iSelect)
                            i += 1

                            ' Same color-count tail as RAINBOW: count then packed colors, all
                            ' consumed and copied whatever the table size.
                            For pIndex As Integer = 0 To iSelect - 1
                                If colorObj.ColorTable.Count > pIndex Then
                                    colorObj.ColorTable(pIndex) = Color.FromArgb(unredoObj.parameterBuffer(i))
                                End If

                                newCmd.parameterBuffer.Add(unredoObj.parameterBuffer(i))
                                i += 1
                            Next

                            Call colorObj.updateFadeTime()
                        Case Else
                            ' CHASE has eight fixed headers, so color slots start at header 9:
                            ' header 9 is slot 0 and header 11 is slot 2.
                            propertyMax = headerIndex - 9
                            colorObj.ColorTable(propertyMax) = Color.FromArgb(iStartTime)
                            colorObj.AnotherTable(propertyMax) = iEndTime
                    End Select
                Case EFFECT_TYPE.WAVE 'ウェーブ
                    Select Case headerIndex
                        Case 1 'スタート
                            colorObj.StartTime = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 3 'エンド
                            colorObj.EndTime = iStartTime
                            colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                        Case 2 'レンジ
                            colorObj.Duration = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 4 'フィクスチャワイド
                            ' The fixture count takes the stored integer directly, unlike the
                            ' speed and fade values below, which are bit patterns.
                            colorObj.MoveFixtureNum = iStartTime
                        Case 5 '方向
                            colorObj.DirInfo = iStartTime
                        Case 6 '移動速度
                            ' The decimal rows hold the Single's bits, so the value comes back exact.
                            colorObj.MoveSpeed = BitConverter.ToSingle(BitConverter.GetBytes(iStartTime), 0)
                        Case 7 'フェードイン
                            colorObj.FadeIn = BitConverter.ToSingle(BitConverter.GetBytes(iStartTime), 0)
                        Case 8 'フェードアウト
                            colorObj.FadeOut = BitConverter.ToSingle(BitConverter.GetBytes(iStartTime), 0)
                        Case 9 '移動カラー
                            ' Headers 9 to 13 restore the moving color: 9 sets the packed color
                            ' with its Another value, 10 to 12 change one channel each, and 13
                            ' sets only Another; headers 14 to 18 do the same for the after-move
                            ' color.
                            colorObj.MoveColor = Color.FromArgb(iStartTime)
                            colorObj.MoveColorAnother = iEndTime
                        Case 10 '移動カラー R
                            colorObj.MoveColor = Color.FromArgb(iStartTime, colorObj.MoveColor.G, colorObj.MoveColor.B)
                        Case 11 '移動カラー G
                            colorObj.MoveColor = Color.FromArgb(colorObj.MoveColor.R, iStartTime, colorObj.MoveColor.B)
                        Case 12 '移動カラー B
                            colorObj.MoveColor = Color.FromArgb(colorObj.MoveColor.R, colorObj.MoveColor.G, iStartTime)
                        Case 13 '移動カラー another
                            colorObj.MoveColorAnother = iStartTime
                        Case 14 '移動後カラー
                            colorObj.AfterColor = Color.FromArgb(iStartTime)
                            colorObj.AfterColorAnother = iEndTime
                        Case 15 '移動後カラー R
                            colorObj.AfterColor = Color.FromArgb(iStartTime, colorObj.AfterColor.G, colorObj.AfterColor.B)
                        Case 16 '移動後カラー G
                            colorObj.AfterColor = Color.FromArgb(colorObj.AfterColor.R, iStartTime, colorObj.AfterColor.B)
                        Case 17 '移動後カラー B
                            colorObj.AfterColor = Color.FromArgb(colorObj.AfterColor.R, colorObj.AfterColor.G, iStartTime)
                        Case 18 '移動後カラー another
                            colorObj.AfterColorAnother = iStartTime
                        Case Else
                    End Select
                Case EFFECT_TYPE.RANDOM 'ランダム
                    Select Case headerIndex
                        Case 1 'スタート
                            colorObj.StartTime = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 3 'エンド
                            colorObj.EndTime = iStartTime
                            colorObj.StartTime = colorObj.EndTime - colorObj.Duration
                        Case 2 'レンジ
                            colorObj.Duration = iStartTime
                            colorObj.EndTime = colorObj.StartTime + colorObj.Duration
                        Case 4 'モード
                            ' Mode and FixtureNum take the stored integers directly.
                            colorObj.Mode = iStartTime
                        Case 5 'フィクスチャ数
                            colorObj.FixtureNum = iStartTime
                        Case 6 '移動速度
                            ' The decimal rows hold the Single's bits, so the value comes back exact.
                            colorObj.MoveSpeed = BitConverter.ToSingle(BitConverter.GetBytes(iStartTime), 0)
                        Case 7 'フェードイン
                            colorObj.FadeIn = BitConverter.ToSingle(BitConverter.GetBytes(iStartTime), 0)
                        Case 8 'フェードアウト
                            colorObj.FadeOut = BitConverter.ToSingle(BitConverter.GetBytes(iStartTime), 0)
                        Case 9 'カラー
                            ' Headers 9 to 13 work on BaseColor the same way the WAVE branch works
                            ' on its moving color.
                            colorObj.BaseColor = Color.FromArgb(iStartTime)
                            colorObj.Another = iEndTime
                        Case 10 'カラー R
                            colorObj.BaseColor = Color.FromArgb(iStartTime, colorObj.BaseColor.G, colorObj.BaseColor.B)
                        Case 11 'カラー G
                            colorObj.BaseColor = Color.FromArgb(colorObj.BaseColor.R, iStartTime, colorObj.BaseColor.B)
                        Case 12 'カラー B
                            colorObj.BaseColor = Color.FromArgb(colorObj.BaseColor.R, colorObj.BaseColor.G, iStartTime)
                        Case 13 'カラー another
                            colorObj.Another = iStartTime
                        Case Else
                    End Select
                Case Else
            End Select
        Next

        '如果移動的對象存在群組中的話，會改變順序時，該順序整個設定值都會更動不能只針對某時間來更新，所以全部都先記錄為還原結構中
        If i < unredoObj.parameterBuffer.Count Then
            ' This tail is present only when integers remain after all per-object records. The
            ' current groups are written into newCmd first, as a group count followed by each
            ' group's length and items. That is the same shape read from unredoObj next, and it
            ' happens before colorLoopList is cleared below.
            newCmd.parameterBuffer.Add(programTimeLine.colorLoopList.Count)  '紀錄群組的數量

            For n As Integer = 0 To programTimeLine.colorLoopList.Count - 1
                newCmd.parameterBuffer.Add(programTimeLine.colorLoopList(n).Count)  '紀錄群組內項目的數量

                For n2 As Integer = 0 To programTimeLine.colorLoopList(n).Count - 1
                    newCmd.parameterBuffer.Add(programTimeLine.colorLoopList(n)(n2))  '紀錄群組實際內容
                Next
            Next

            '因為程式時間線在計算開始時間與結束時間只有抓第一行Row，要抓所有行來計算才會正確
            pbCount = unredoObj.parameterBuffer.Item(i)   '備分多少個色系編號
            i += 1

            For n As Integer = 0 To pbCount - 1
                newParameterBuffer.Add(New List(Of Integer))   '宣告一個新的群組搜尋值進行計算用

                ' keyIndex is reused as the length of the current group; its per-record value is
                ' no longer needed at this point.
                keyIndex = unredoObj.parameterBuffer.Item(i)   '備分顯示行數,因為有顯示
                i += 1

                For n2 As Integer = 0 To keyIndex - 1
                    newParameterBuffer(n).Add(unredoObj.parameterBuffer.Item(i))  '備份Key值編號
                    i += 1
                Next
            Next

            If Not programTimeLine Is Nothing Then
                ' The list is re-sorted after the time edits, so a controlIndex captured before
                ' this point may now name a different object; the loop below rewrites the saved
                ' positions by looking each object up again.
                programTimeLine.fSort = True
                programTimeLine.sortColorObjectList()
            End If

            '更新色系的Key值編號
            For n As Integer = 0 To unredoObj.objectBuffer.Count - 1
                ' Writes each object's position after the sort into its reverse record, using the
                ' start position noted when that record was written.
                newCmd.parameterBuffer(recordStarts(n) + 0) = programTimeLine.colorObjectList.IndexOf(unredoObj.objectBuffer(n))
            Next

            '增加指定顯色編號有誤的問題,必須先刪除掉原色系群組在重新加入
            programTimeLine.colorLoopList.Clear()

            ' Groups are rebuilt from the parsed tail only after the clear, so the timeline ends
            ' with just the membership carried by the input record.
            For n As Integer = 0 To newParameterBuffer.Count - 1 '此數值代表Key值數量
                programTimeLine.colorLoopList.Add(New List(Of Integer))

                For n2 As Integer = 0 To newParameterBuffer(n).Count - 1 '此處為Key所含的項目數量
                    programTimeLine.colorLoopList(n).Add(newParameterBuffer(n)(n2))
                Next
            Next
        End If

        ' The returned record holds one entry per touched object, including any color-count tails,
        ' followed by the saved groups when the input carried a group tail.
        Return newCmd
    End Function
End Class
