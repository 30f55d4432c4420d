Option Strict Off
Option Explicit On

Imports ColorController
Imports System.Threading
Imports System.Threading.Timer
Imports System.IO
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '■analyze

    Private Function analyzeSmpteEventData(ByVal buffer() As Byte, ByVal index As Integer) As Integer

        ' Rebuilds the SMPTE event timelines from buffer, starting at index. It returns the offset
        ' just past the last byte it used, so the caller can read the next section from there.
        ' Each BitConverter read is followed by idx += its width. No idx += follows a byteToInt32
        ' call, so moving the offset past those reads is left to that call.
        Dim i, j As Integer
        Dim idx As Integer
        Dim recallBufferLength As Integer
        Dim groupListLength As Integer
        Dim loopNum As Integer
        Dim objIndex As Integer
        Dim loopIndex As Integer
        Dim tmpLoopList As List(Of Integer)
        Dim loopInnerNum As Integer

        idx = index

        'set projectversion
        Dim projectVersionNum As Integer = getProjectVersionNum()

        ' The list is cleared before the version check, so an old project also ends up with a
        ' fresh list, not the timelines of the previously open project.
        SmpteEventControl.eventTimeLineList.Clear()
        SmpteEventControl.clearCanvasControl()


        'minumam version
        If projectVersionNum < 12 Then
            ' The list was just cleared, so this count is always 0 and one default timeline is
            ' added. The returned offset equals index, so files older than version 12 use no bytes
            ' for this section.
            If SmpteEventControl.eventTimeLineList.Count = 0 Then
                SmpteEventControl.addNewEventTimeLine()
            End If
            Return idx
        End If


        'version未所得の場合(0.0.0)のデフォルトはversion9以降のデータ形式なので単署にする
        If projectVersion = "0.0.0" Then
            EventControl.addNewEventTimeLine()
        Else
            'version9以降の可能性がある場合は解析
            groupListLength = byteToInt32(buffer, idx, False)

            ' Each record holds a 20-byte title, a 1-byte calendar flag, four Int32 date fields
            ' and one byte per weekday. From version 19 there are six more bytes, then an Int32
            ' event count and the events. For version 19 with seven weekdays, the fixed part is
            ' 20+1+16+7+6 = 50 bytes before the count.
            For i = 0 To groupListLength - 1

                'EventObject生成
                SmpteEventControl.addNewEventTimeLine()

                ' This assumes the timeline just added sits at index i. That holds when
                ' addNewEventTimeLine appends to the list cleared above.
                With SmpteEventControl.eventTimeLineList(i)
                    '1.タイトル
                    If projectVersionNum < 5 Then
                        ' Titles before version 5 were stored as UTF-8 and later ones as
                        ' Shift_JIS. Either way the field is exactly 20 bytes, and Trim strips the
                        ' padding spaces.
                        .myTitle = System.Text.Encoding.UTF8.GetString(buffer, idx, 20).Trim()
                    Else
                        .myTitle = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, idx, 20).Trim()
                    End If
                    ' The offset moves by the full 20-byte field, however short the decoded title
                    ' is.
                    idx += 20

                    'カレンダー使用有無
                    .fUseCalender = BitConverter.ToBoolean(buffer, idx)
                    idx += 1

                    'startMonth
                    .startMonth = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'startDay
                    .startDay = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'endMonth
                    .endMonth = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'endDay
                    .endDay = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    '有効曜日
                    For j = 0 To .week.Length - 1
                        ' ToBoolean gives True for any nonzero byte, so each weekday is one byte
                        ' read as a flag.
                        .week(j) = BitConverter.ToBoolean(buffer, idx)
                        idx += 1
                    Next

                    ' The time-control block exists only from version 19. Its hour and minute
                    ' bytes are used directly as combo box indices, so a byte past a box's item
                    ' count makes SelectedIndex throw.
                    If projectVersionNum >= 19 Then
                        '時間管理有効・無効フラグ
                        .useTimeControlCheckBox.Checked = BitConverter.ToBoolean(buffer, idx)
                        idx += 1

                        '開始時（時）
                        .StartTimeHourComboBox.SelectedIndex = buffer(idx)
                        idx += 1

                        '開始時（分）
                        .StartTimeMinComboBox.SelectedIndex = buffer(idx)
                        idx += 1


                        '再生時（時）
                        .PlayTimeHourComboBox.SelectedIndex = buffer(idx)
                        idx += 1

                        '再生時（分）
                        .PlayTimeMinComboBox.SelectedIndex = buffer(idx)
                        idx += 1

                        'エリア設定
                        .setAreaSetting(buffer(idx))
                        ' The raw area byte is handed to the timeline, which interprets it.
                        idx += 1
                    End If

                    '2. eventObjectList（バッファデータ数）
                    recallBufferLength = BitConverter.ToInt32(buffer, idx)
                    idx += 4
                    ' Each EventObject reads its own fields through readByte, which returns the
                    ' offset after them, so the width of an event record is decided there and not
                    ' here.
                    For j = 0 To recallBufferLength - 1

                        Dim recallBuffer As New EventObject(0, 0, "", 0)
                        idx = recallBuffer.readByte(buffer, idx)

                        'プログラムの長さ取得
                        recallBuffer.Name = programTimeLineNameList(recallBuffer.Index)
                        ' The stored duration is rescaled by time_punc / 10. With time_punc at
                        ' 100, a pattern of length 5 gives a duration of 50. VB's / yields a
                        ' Double here, so a time_punc that is not a multiple of 10 still scales
                        ' proportionally.
                        recallBuffer.Duration = getProgramTimeLineDuration(recallBuffer.Index) * (SmpteEventControl.time_punc / 10)
                        ' EndTime is derived, not stored: start plus the computed duration.
                        recallBuffer.EndTime = recallBuffer.StartTime + recallBuffer.Duration
                        .eventObjectList.Add(recallBuffer)
                    Next

                    ' Loop lists exist only from version 10. Each loop is an Int32 count followed
                    ' by that many Int32 event indices.
                    If projectVersionNum >= 10 Then

                        '3.eventLoopListのデータ数取得
                        loopNum = BitConverter.ToInt32(buffer, idx)
                        idx += 4

                        'eventTimeLine毎にeventLoop情報を読み出し
                        .eventLoopList.Clear()
                        For loopIndex = 0 To loopNum - 1

                            'インスタンス生成
                            tmpLoopList = New List(Of Integer)

                            'frameEventLoop毎にループエフェクト情報を読み出し
                            loopInnerNum = BitConverter.ToInt32(buffer, idx)
                            idx += 4

                            '個々のeventLoop情報を読み出し
                            For j = 0 To loopInnerNum - 1

                                objIndex = BitConverter.ToInt32(buffer, idx)
                                idx += 4

                                ' Indices at or past the number of events loaded for this timeline
                                ' are dropped. They are still read, so the offset stays aligned.
                                If objIndex < .eventObjectList.Count Then
                                    tmpLoopList.Add(objIndex)
                                End If

                            Next

                            '必要な場合のみデータを追加する。
                            If tmpLoopList.Count > 0 Then
                                ' A loop whose indices were all dropped, or whose count was 0, is
                                ' not added. eventLoopList can therefore have fewer entries than
                                ' loopNum.
                                .eventLoopList.Add(tmpLoopList)
                            End If

                        Next

                    End If

                    ' The controls are filled only after every byte of the record is read, from
                    ' the fields just loaded.
                    .nameTextBox.Text = .myTitle

                    .WeekCheckBox_0.Checked = .week(0)
                    .WeekCheckBox_1.Checked = .week(1)
                    .WeekCheckBox_2.Checked = .week(2)
                    .WeekCheckBox_3.Checked = .week(3)
                    .WeekCheckBox_4.Checked = .week(4)
                    .WeekCheckBox_5.Checked = .week(5)
                    .WeekCheckBox_6.Checked = .week(6)

                    .useCalenderCheckBox.Checked = .fUseCalender

                    'カレンダーの有効無効ステートを更新する
                    .switchCalenderControlState()

                    'カレンダーの月を初期化する
                    .updateCalender()

                End With
            Next i

        End If

        '最低一つは登録されている必要がある
        If SmpteEventControl.eventTimeLineList.Count = 0 Then
            ' Both the early-exit path and an empty group count end with at least one timeline,
            ' which later code expects.
            SmpteEventControl.addNewEventTimeLine()
        End If

        SmpteEventControl.updateEventNoLabel()
        SmpteEventControl.updateEventObjectColor()

        ' Display updates and duration checks run once after all timelines are loaded, not per
        ' record.
        SmpteEventControl.checkRemoveAndUpdateDurationEvent()
        SmpteEventControl.refreshView(False)

        Return idx

    End Function

    ''' <summary>
    ''' Reads the regular event timelines in the same record layout as the SMPTE reader. The
    ''' differences are an optional dayAcrossMode field, durations taken from
    ''' projectAnalyzePatternDurationList without rescaling, and no minimum-version early return.
    ''' </summary>
    Private Function analyzeEventData(ByVal buffer() As Byte, ByVal index As Integer) As Integer

        Dim i, j As Integer
        Dim idx As Integer
        Dim recallBufferLength As Integer
        Dim groupListLength As Integer
        Dim loopNum As Integer
        Dim objIndex As Integer
        Dim loopIndex As Integer
        Dim tmpLoopList As List(Of Integer)
        Dim loopInnerNum As Integer

        idx = index

        'set projectversion
        Dim projectVersionNum As Integer = getProjectVersionNum()

        tmpLoopList = New List(Of Integer)
        EventControl.eventTimeLineList.Clear()
        EventControl.clearCanvasControl()


        'version未所得の場合(0.0.0)のデフォルトはversion9以降のデータ形式なので単署にする
        If projectVersion = "0.0.0" Then
            EventControl.addNewEventTimeLine()
        Else
            'version9以降の可能性がある場合は解析
            'GroupシーケンスはScrollValue/time_puncのシーケンス番号=欠番がある
            '欠番も含めてシーケンス番号を復元されたシーケンス番号として振り直す

            If projectVersionNum >= 26 Then
                ' From version 26 an Int32 dayAcrossMode comes before the group count. Older files
                ' have no such field and get mode 0, so the count is read at the same offset
                ' either way.
                EventControl.dayAcrossMode = byteToInt32(buffer, idx, False)
            Else
                EventControl.dayAcrossMode = 0
            End If

            groupListLength = byteToInt32(buffer, idx, False)
            For i = 0 To groupListLength - 1

                'EventObject生成
                EventControl.addNewEventTimeLine()

                With EventControl.eventTimeLineList(i)
                    '1.タイトル
                    If projectVersionNum < 5 Then
                        .myTitle = System.Text.Encoding.UTF8.GetString(buffer, idx, 20).Trim()
                    Else
                        .myTitle = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, idx, 20).Trim()
                    End If
                    idx += 20

                    'カレンダー使用有無
                    .fUseCalender = BitConverter.ToBoolean(buffer, idx)
                    idx += 1

                    'startMonth
                    .startMonth = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'startDay
                    .startDay = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'endMonth
                    .endMonth = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'endDay
                    .endDay = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    '有効曜日
                    For j = 0 To .week.Length - 1
                        .week(j) = BitConverter.ToBoolean(buffer, idx)
                        idx += 1
                    Next

                    If projectVersionNum >= 19 Then
                        '時間管理有効・無効フラグ
                        .useTimeControlCheckBox.Checked = BitConverter.ToBoolean(buffer, idx)
                        idx += 1

                        '開始時（時）
                        .StartTimeHourComboBox.SelectedIndex = buffer(idx)
                        idx += 1

                        '開始時（分）
                        .StartTimeMinComboBox.SelectedIndex = buffer(idx)
                        idx += 1


                        '再生時（時）
                        .PlayTimeHourComboBox.SelectedIndex = buffer(idx)
                        idx += 1

                        '再生時（分）
                        .PlayTimeMinComboBox.SelectedIndex = buffer(idx)
                        idx += 1

                        'エリア設定
                        .setAreaSetting(buffer(idx))
                        idx += 1
                    End If


                    '2. eventObjectList（バッファデータ数）
                    recallBufferLength = BitConverter.ToInt32(buffer, idx)
                    idx += 4
                    For j = 0 To recallBufferLength - 1

                        Dim recallBuffer As New EventObject(0, 0, "", 0)
                        idx = recallBuffer.readByte(buffer, idx)
                        recallBuffer.Name = programTimeLineNameList(recallBuffer.Index)
                        ' Unlike the SMPTE reader, the duration is taken as stored for the
                        ' pattern, with no time_punc scaling. Index must be a valid position in
                        ' both the name list and this duration list.
                        recallBuffer.Duration = projectAnalyzePatternDurationList(recallBuffer.Index)
                        recallBuffer.EndTime = recallBuffer.StartTime + recallBuffer.Duration
                        .eventObjectList.Add(recallBuffer)
                    Next

                    If projectVersionNum >= 10 Then

                        '3.eventLoopListのデータ数取得
                        loopNum = BitConverter.ToInt32(buffer, idx)
                        idx += 4

                        'eventTimeLine毎にeventLoop情報を読み出し
                        .eventLoopList.Clear()
                        For loopIndex = 0 To loopNum - 1

                            'インスタンス生成
                            tmpLoopList = New List(Of Integer)

                            'frameEventLoop毎にループエフェクト情報を読み出し
                            loopInnerNum = BitConverter.ToInt32(buffer, idx)
                            idx += 4


                            '個々のeventLoop情報を読み出し
                            For j = 0 To loopInnerNum - 1

                                'Index 読み出し
                                objIndex = BitConverter.ToInt32(buffer, idx)
                                idx += 4

                                '個々のeventLoop情報を読み出し
                                If objIndex < .eventObjectList.Count Then

                                    tmpLoopList.Add(objIndex)
                                End If


                            Next


                            '必要な場合のみデータを追加する。
                            If tmpLoopList.Count > 0 Then
                                .eventLoopList.Add(tmpLoopList)
                            End If

                        Next

                    End If

                    .nameTextBox.Text = .myTitle

                    .WeekCheckBox_0.Checked = .week(0)
                    .WeekCheckBox_1.Checked = .week(1)
                    .WeekCheckBox_2.Checked = .week(2)
                    .WeekCheckBox_3.Checked = .week(3)
                    .WeekCheckBox_4.Checked = .week(4)
                    .WeekCheckBox_5.Checked = .week(5)
                    .WeekCheckBox_6.Checked = .week(6)

                    .useCalenderCheckBox.Checked = .fUseCalender

                    'カレンダーの有効無効ステートを更新する
                    .switchCalenderControlState()

                    'カレンダーの月を初期化する
                    .updateCalender()

                End With
            Next i

        End If

        '最低一つは登録されている必要がある
        If EventControl.eventTimeLineList.Count = 0 Then
            EventControl.addNewEventTimeLine()
        End If

        EventControl.updateEventNoLabel()
        EventControl.updateEventObjectColor()

        EventControl.checkRemoveAndUpdateDurationEvent()

        ' The time scale is set to 10 before refreshView, so the view is drawn at that scale
        ' whatever it was before loading.
        EventControl.setTimePunc(10)
        EventControl.refreshView(False)

        Return idx

    End Function

    ''' <summary>
    ''' Reads the RDM schedule timelines. Each record is the same 44-byte header (20 title, 1
    ''' calendar flag, 16 date, 7 weekday bytes for a seven-day week) followed by an Int32 count and
    ''' the RDM events. Unlike the event readers, there is no time-control block and there are no
    ''' loop lists.
    ''' </summary>
    Private Function analyzeRdmScheduleData(ByVal buffer() As Byte, ByVal index As Integer) As Integer

        Dim i, j As Integer
        Dim idx As Integer
        Dim recallBufferLength As Integer
        Dim groupListLength As Integer
        Dim projectVersionNum As Integer

        idx = index

        'set projectversion
        projectVersionNum = getProjectVersionNum()

        With RdmControl
            .eventTimeLineList.Clear()
            .clearCanvasControl()

            'minumam version
            If projectVersionNum < 22 Then
                ' Files older than version 22 use no bytes here and get a single default timeline,
                ' as the list was just cleared.
                If RdmControl.eventTimeLineList.Count = 0 Then
                    RdmControl.addNewEventTimeLine()
                End If
                Return idx
            End If

            'タイムコントロール

            '1.groupListのデータ数取得
            groupListLength = byteToInt32(buffer, idx, False)

            For i = 0 To groupListLength - 1

                'EventObject生成
                .addNewEventTimeLine()

                With .eventTimeLineList(i)
                    '1.タイトル
                    If projectVersionNum < 5 Then
                        .myTitle = System.Text.Encoding.UTF8.GetString(buffer, idx, 20).Trim()
                    Else
                        .myTitle = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, idx, 20).Trim()
                    End If
                    idx += 20

                    'カレンダー使用有無
                    .fUseCalender = BitConverter.ToBoolean(buffer, idx)
                    idx += 1

                    'startMonth
                    .startMonth = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'startDay
                    .startDay = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'endMonth
                    .endMonth = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    'endDay
                    .endDay = BitConverter.ToInt32(buffer, idx)
                    idx += 4

                    '有効曜日
                    For j = 0 To .week.Length - 1
                        .week(j) = BitConverter.ToBoolean(buffer, idx)
                        idx += 1
                    Next

                    '1.バッファデータ数取得
                    recallBufferLength = BitConverter.ToInt32(buffer, idx)
                    idx += 4
                    For j = 0 To recallBufferLength - 1

                        Dim recallBuffer As New RdmEventObject(0, 0, "", 0)
                        idx = recallBuffer.readByte(buffer, idx)

                        'プログラムの長さ取得
                        recallBuffer.Name = Def.RdmCommandName(recallBuffer.Type)
                        recallBuffer.Duration = 10
                        recallBuffer.EndTime = recallBuffer.StartTime + recallBuffer.Duration
                        .eventObjectList.Add(recallBuffer)
                    Next


                    .nameTextBox.Text = .myTitle

                    .WeekCheckBox_0.Checked = .week(0)
                    .WeekCheckBox_1.Checked = .week(1)
                    .WeekCheckBox_2.Checked = .week(2)
                    .WeekCheckBox_3.Checked = .week(3)
                    .WeekCheckBox_4.Checked = .week(4)
                    .WeekCheckBox_5.Checked = .week(5)
                    .WeekCheckBox_6.Checked = .week(6)

                    .useCalenderCheckBox.Checked = .fUseCalender

                    'カレンダーの有効無効ステートを更新する
                    .switchCalenderControlState()

                    'カレンダーの月を初期化する
                    .updateCalender()

                    ' Each RDM timeline is recoloured and redrawn as soon as its own record is
                    ' loaded, inside the loop.
                    .updateEventObjectColor()
                    .refreshView()

                End With

            Next i

        End With

        '最低一つは登録されている必要がある
        If RdmControl.eventTimeLineList.Count = 0 Then
            RdmControl.addNewEventTimeLine()
        End If

        Return idx

    End Function

    Private Sub writeConfigData()
        ' The whole setup configuration is written as the bytes SetupWindow produces.
        ' analyzeConfigData hands the same region back to SetupWindow.readByte.
        binaryWriter.Write(SetupWindow.toByteProject())
    End Sub

    Private Function analyzeConfigData(ByVal buffer() As Byte, ByVal index As Integer) As Integer

        Dim projectVersionNum As Integer
        Dim i As Integer

        projectVersionNum = getProjectVersionNum()

        ' Files before version 2 have no configuration section, so the offset is returned
        ' unchanged.
        If projectVersionNum < 2 Then Return index

        ' The pattern and scene name lists are copied from programTimeLineNameList and
        ' EventControl as they stand. Those must already hold this project's data for the names to
        ' match.
        SetupWindow.patternNameList.Clear()
        For i = 0 To programTimeLineNameList.Count - 1
            SetupWindow.patternNameList.Add(programTimeLineNameList(i))
        Next

        SetupWindow.sceneNameList.Clear()
        For i = 0 To EventControl.eventTimeLineList.Count - 1
            SetupWindow.sceneNameList.Add(EventControl.eventTimeLineList(i).myTitle)
        Next

        SetupWindow.updateInputNameList()

        ' SetupWindow decides how many bytes its section takes, and its returned offset becomes
        ' this section's end.
        Return SetupWindow.readByte(buffer, index, projectVersionNum)
    End Function

    Private Sub writeUserEffectData()
        Dim i, j As Integer

        ' Each effect group is written as an Int32 count, then per effect an Int32 name byte
        ' length, the Shift_JIS name bytes, one byte each for R, G and B, and one Another byte.
        For i = 0 To userEffectList.Count - 1
            'エフェクト数の書き込み
            binaryWriter.Write(BitConverter.GetBytes(userEffectList(i).Count))
            For j = 0 To userEffectList(i).Count - 1
                ' The length written is the encoded byte count, not the character count. A
                ' Japanese name takes two bytes per character in Shift_JIS.
                Dim nameBytes() As Byte = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(userEffectList(i)(j).EffectName)
                'エフェクト名の長さの書き込み
                binaryWriter.Write(BitConverter.GetBytes(nameBytes.Length))
                'エフェクト名の書き込み
                binaryWriter.Write(nameBytes)
                'エフェクトカラーの書き込み
                binaryWriter.Write(userEffectList(i)(j).BaseColor.R)
                binaryWriter.Write(userEffectList(i)(j).BaseColor.G)
                binaryWriter.Write(userEffectList(i)(j).BaseColor.B)
                'another
                binaryWriter.Write(CByte(userEffectList(i)(j).Another))
            Next
        Next

    End Sub

    Private Function analyzeUserEffectData(ByVal buffer() As Byte, ByVal index As Integer) As Integer

        Dim idx As Integer
        Dim projectVersionNum As Integer

        projectVersionNum = getProjectVersionNum()

        idx = index

        ' Effects exist only from version 6. Earlier files leave userEffectList untouched and use
        ' no bytes.
        If projectVersionNum < 6 Then Return index

        '全てのエフェクト情報を削除しておく
        For i As Integer = 0 To userEffectList.Count - 1
            ' Every group is emptied before reading, so loaded effects replace the current ones
            ' rather than adding to them.
            userEffectList(i).Clear()
        Next

        ' Before version 14 there is a single group with no Another byte. All its effects go into
        ' group 0 and Another is set to 0.
        If projectVersionNum < 14 Then
            '総effect数取得
            Dim effectNum As Integer = byteToInt32(buffer, idx, False)

            For i As Integer = 0 To effectNum - 1
                ' tmpEffect is typed Object, so its properties are resolved at run time under
                ' Option Strict Off.
                Dim tmpEffect As Object = New UserSimpleColorEffectBase()

                'アイテム名文字列長取得
                Dim nameLength As Integer = byteToInt32(buffer, idx, False)

                'アイテム名取得
                tmpEffect.EffectName = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, idx, nameLength).Trim()
                idx += nameLength

                'ベースカラー設定
                tmpEffect.BaseColor = Color.FromArgb(buffer(idx), buffer(idx + 1), buffer(idx + 2))
                idx += 3

                tmpEffect.Another = 0

                userEffectList(0).Add(tmpEffect)
            Next
        Else

            '総effect数取得
            Dim gnum As Integer

            ' The number of groups depends on the version. gnum is the last group index, so the
            ' loop below reads gnum + 1 groups: 3 before version 16, 4 up to 22, 5 at 23 and 6
            ' from 24.
            If projectVersionNum >= 16 Then
                If projectVersionNum >= 24 Then
                    gnum = 5
                ElseIf projectVersionNum >= 23 Then
                    gnum = 4
                Else
                    gnum = 3
                End If
            Else
                gnum = 2
            End If
            ' The inclusive upper bound means gnum 5 reads groups 0 through 5. userEffectList must
            ' hold at least gnum + 1 lists.
            For j As Integer = 0 To gnum
                Dim effectNum As Integer = byteToInt32(buffer, idx, False)
                For i As Integer = 0 To effectNum - 1
                    Dim tmpEffect As Object = New UserSimpleColorEffectBase()

                    'アイテム名文字列長取得
                    Dim nameLength As Integer = byteToInt32(buffer, idx, False)

                    'アイテム名取得
                    tmpEffect.EffectName = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, idx, nameLength).Trim()
                    idx += nameLength

                    'ベースカラー設定
                    tmpEffect.BaseColor = Color.FromArgb(buffer(idx), buffer(idx + 1), buffer(idx + 2))
                    idx += 3

                    'anotherの設定
                    tmpEffect.Another = buffer(idx)
                    idx += 1

                    userEffectList(j).Add(tmpEffect)
                Next
            Next
        End If

        Return idx

    End Function

    Private Sub writeNetWorkSettingData()

        Dim allocStrings As String() = connectSettingIP.Split(New Char() {"."c})
        If allocStrings.Length >= 4 Then
            binaryWriter.Write(CByte(Integer.Parse(allocStrings(0))))
            binaryWriter.Write(CByte(Integer.Parse(allocStrings(1))))
            binaryWriter.Write(CByte(Integer.Parse(allocStrings(2))))
            binaryWriter.Write(CByte(Integer.Parse(allocStrings(3))))
        Else
            ' With fewer than four parts, four zero bytes are written instead, so the section
            ' always starts with four address bytes.
            binaryWriter.Write(CByte(0))
            binaryWriter.Write(CByte(0))
            binaryWriter.Write(CByte(0))
            binaryWriter.Write(CByte(0))
        End If

        ' The port follows the four address bytes. The reader steps over four bytes for it.
        binaryWriter.Write(connectSettingPort)

    End Sub

    Private Function analyzeNetWorkSettingData(ByVal buffer() As Byte, ByVal index As Integer) As Integer

        Dim idx As Integer
        Dim projectVersionNum As Integer

        projectVersionNum = getProjectVersionNum()

        idx = index

        If projectVersionNum < 10 Then Return index

        ' The four bytes are joined back into dotted text, so the address round-trips as the
        ' numbers written.
        connectSettingIP = buffer(idx) & "." & _
                                    buffer(idx + 1) & "." & _
                                    buffer(idx + 2) & "." & _
                                    buffer(idx + 3)
        idx += 4

        ' The stored port bytes are not read. The port is set to this fixed value, and idx still
        ' advances by four, so the next section starts in the right place.
        connectSettingPort = 62024
        idx += 4

        Return idx

    End Function


    Private Sub clearGroupList()

        ' Walking from the last index down keeps the lower indices valid as items are removed. The
        ' timeline at the same index is removed with each group, so the two lists stay aligned.
        For i As Integer = groupList.Count - 1 To 0 Step -1
            groupList.RemoveAt(i)
            removeProgramTimeLineObject(i)
        Next
    End Sub

    '--------------------------------------------------
    'パッチ送信（フィクスチャ選択のシミュレート動作）
    '--------------------------------------------------
    Public Sub startFixtureSimulate()
        ' The patch goes as the group simulation sends it (with the groups, offsets and start).
        startGroupSimulate()
    End Sub

    Public Sub endFixtureSimulate()
        ' Nothing is sent unless always-simulate is on and the link for the chosen connection type
        ' is up. Any connectType other than 0 or 1 sends nothing.
        If connectType = 0 Then
            If alwaysSimulate = False Or myDeviceDetected = False Then
                Return
            End If

            myWinUsbDevice.Do_Control_VendorRequest(&HC0, 69, 0, 0)
        ElseIf connectType = 1 Then
            If alwaysSimulate = False Or fConnectEther = False Then
                Return
            End If

            ' The Ethernet end command is nine bytes: a five-byte command head, three zero bytes
            ' and a final 13.
            Dim sendBuffer As New List(Of Byte)

            '終了コマンドを送り、再生終了をコントローラ本体に通知する。
            sendBuffer.Add(42)
            sendBuffer.Add(80)
            sendBuffer.Add(83)
            sendBuffer.Add(65)
            sendBuffer.Add(69)

            sendBuffer.Add(0)
            sendBuffer.Add(0)
            sendBuffer.Add(0)

            sendBuffer.Add(13)

            sendEther(sendBuffer.ToArray, False)
        End If


    End Sub

    '全フィクスチャ消灯
    Public Sub sendAllFixtureSimulateClear()
        ' Each fixture gets its own unlit frame, and each call repeats the device check, so
        ' nothing is sent when the link is down.
        For Each obj As setupObject In setupCanvasObjects
            sendFixtureSimulate(obj, False)
        Next
    End Sub

    '選択中フィクスチャの点灯(True)・消灯(False)
    Public Sub sendRangeFixtureSimulate(ByVal flag As Boolean)
        ' Only the fixtures in the current range selection get a frame; the others keep their last
        ' state.
        For Each obj As setupObject In rangeSetupObjects
            sendFixtureSimulate(obj, flag)
        Next
    End Sub

    ''' <summary>
    ''' sendGroupSimulate's 10-byte frame with 02 in place of 01 and the fixture's 1-based number
    ''' (its place in the patch) in place of the group: 31, 02, fixture high, low, R, G, B,
    ''' another, 00, 00. Lit sends 255 on every channel, unlit 0.
    ''' </summary>
    Private Sub sendFixtureSimulate(ByVal obj As setupObject, ByVal flag As Boolean)
        Dim fDeviceOK As Boolean
        ' fDeviceOK stays False for any other connection type, so the check below returns without
        ' sending.
        If connectType = 0 Then
            fDeviceOK = myDeviceDetected
        ElseIf connectType = 1 Then
            fDeviceOK = fConnectEther
        End If

        If alwaysSimulate = False Or fDeviceOK = False Then Return

        ' The fixture's number is its 1-based position in setupCanvasObjects. An object not in
        ' that list gives IndexOf -1, so num is 0.
        Dim num As Integer = setupCanvasObjects.IndexOf(obj) + 1
        Dim level As Byte = If(flag, 255, 0)
        ' The number is split high byte first: fixture 300 is sent as 1, 44. One level byte fills
        ' the R, G, B and Another slots, so a fixture is either fully on or fully off.
        sendSimulateData(New Byte() {&H31, &H2, CByte(num >> 8), CByte(num And &HFF), level, level, level, level, 0, 0})
    End Sub

    Public Sub sendClearFixtureSimulate()
        If connectType = 0 Then
            If alwaysSimulate = False Or myDeviceDetected = False Then
                Return
            End If

            ' The USB path uses a vendor request, while the Ethernet path below sends a five-byte
            ' frame: a four-byte command head and a final 13.
            myWinUsbDevice.Do_Control_VendorRequest(67, 0, 0, 0)
        ElseIf connectType = 1 Then
            If alwaysSimulate = False Or fConnectEther = False Then
                Return
            End If

            Dim sendBuffer As New List(Of Byte)
            sendBuffer.Add(42)
            sendBuffer.Add(80)
            sendBuffer.Add(83)
            sendBuffer.Add(67)
            sendBuffer.Add(13)
            sendEther(sendBuffer.ToArray, False)
            ' The 10 ms pause blocks the calling thread after the Ethernet send only; the USB path
            ' returns without waiting.
            Thread.Sleep(10)

        End If
    End Sub

End Class
