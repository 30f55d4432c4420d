' Converts the scene, SMPTE scene and RDM schedule timelines into the binary files under the
' project's Scene and RDM folders, and checks the timelines for overlaps before writing. Each
' converter first warns through OK dialogs about overlaps and then writes one fixed-layout file
' per timeline with the shared openBinaryFile, binaryWriter and closeBinaryFile members, so only
' one output file is open at a time. Multi-byte numbers are reversed after BitConverter, which
' gives big-endian order on a little-endian machine. A timeline's primaryObjectList is built by
' createPrimaryObjectList before it is read, and the scene converters clear it again once the file
' is written. The RDM checks use getPlaySceneList and isPlayDay to pair schedules only with scenes
' that can run on the same day.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes SCENEnnn.SCE for each EventControl timeline, appends each file's bytes to
    ''' SCENE_PACK.SCE, and records each file's start offset in SCENE_PACK_INDEX.SCE. Always returns
    ''' True once it finishes.
    ''' </summary>
    Private Function convertScene(ByVal projectPath As String) As Boolean

        Dim i1 As Integer
        Dim j As Integer
        Dim i2 As Integer
        ' Running byte offset into SCENE_PACK.SCE, equal to the total size of the scene files
        ' already appended.
        Dim scnPackIndex As Integer = 0

        'シーンのオーバはチェックを書く
        EventControl.checkRemoveAndUpdateDurationEvent()
        ' Warns about overlapping patterns only; conversion goes on whatever the user answers.
        For i1 = 0 To EventControl.eventTimeLineList.Count - 1
            Dim scn As EventTimeLine = EventControl.eventTimeLineList(i1)
            For j = 0 To EventControl.eventTimeLineList(i1).eventObjectList.Count - 1
                ' A timeline interval drawn as a 1-pixel-high rectangle. IntersectsWith uses
                ' strict comparisons, so a pattern ending exactly where another starts is not an
                ' overlap. Each overlapping pair is reported twice, once from each side.
                Dim r1 = New Rectangle(scn.eventObjectList(j).StartTime, 0, scn.eventObjectList(j).Duration, 1)
                For i2 = 0 To EventControl.eventTimeLineList(i1).eventObjectList.Count - 1
                    If j = i2 Then Continue For

                    Dim r2 = New Rectangle(scn.eventObjectList(i2).StartTime, 0, scn.eventObjectList(i2).Duration, 1)
                    If r1.IntersectsWith(r2) Then
                        Dim msg As String = "シーン[" & EventControl.eventTimeLineList(i1).myTitle & "]の" & j + 1 & "番目のパターン[" & Me.programTimeLineNameList(scn.eventObjectList(j).Index) & "]と" & i2 + 1 & "番目のパターン[" & Me.programTimeLineNameList(scn.eventObjectList(i2).Index) & "]が重なっています。" & vbCrLf & "正常に動作しない可能性があります。"
                        Dim title As String = ""
                        Common.showOkDialog(title, msg)
                    End If

                Next
            Next
            scn = Nothing
        Next

        For i1 = 0 To EventControl.eventTimeLineList.Count - 1

            'プライマリベントオブジェクトの作成
            EventControl.eventTimeLineList(i1).createPrimaryObjectList()

            ' Scene numbers are 1-based and padded to three digits, so the third scene goes to
            ' SCENE003.SCE.
            openBinaryFile(projectPath & "\Scene\SCENE" & (i1 + 1).ToString.PadLeft(3, "0"c) & ".SCE", FileMode.Create)

            Dim t As EventTimeLine = EventControl.eventTimeLineList(i1)
            Dim utf8Byte = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(t.myTitle)

            ' The title field is exactly 20 bytes: longer Shift_JIS titles are cut at byte 20, and
            ' shorter ones are padded with spaces (0x20).
            For i2 = 0 To 19
                If i2 < utf8Byte.Length Then
                    binaryWriter.Write(CByte(utf8Byte(i2)))
                Else
                    binaryWriter.Write(CByte(&H20))
                End If
            Next

            ' 4-byte big-endian count of primary objects, which is also the number of 8-byte
            ' records at the end of the file.
            binaryWriter.Write(BitConverter.GetBytes(t.primaryObjectList.Count).Reverse.ToArray)

            Dim isAreaOn As Integer
            Dim hh As Integer
            ' With a target version of 0, neither the 4 area bytes nor the 8 time bytes are
            ' written, and hh stays 0, so record start times are not shifted.
            If Me.convertTargetLediocVersion > 0 Then
                isAreaOn = t.getAreaSetting()
                For i2 = 0 To 3
                    ' One byte per area L1 to L4, taken from bits 0 to 3 of getAreaSetting: 1 when
                    ' the bit is set, 0 when it is clear.
                    binaryWriter.Write(CByte(If((isAreaOn And (1 << i2)) = 0, &H0, &H1)))  'L1-L4
                Next

                If t.fUseTimeControl Then
                    hh = t.startTimeHour
                    ' Example with dayAcrossMode 1: a start hour of 3 becomes -5 and wraps to 19,
                    ' and a start hour of 10 becomes 2.
                    If Me.convertTargetLediocVersion >= 4 AndAlso Me.EventControl.dayAcrossMode = 1 Then
                        'JAPAN SUMMER TIMEの時は整合性を合わせるため時間を補正する
                        hh -= 8
                        If (hh < 0) Then
                            hh = 24 - Math.Abs(hh)
                        End If
                    End If

                    ' isAreaOn is reused here to hold the start time code, built from the shifted
                    ' hour and the start minute.
                    isAreaOn = Common.timeCodeStringToInteger(CStr(hh) & ":" & t.startTimeMin & ":" & "00.00", 10)
                    utf8Byte = BitConverter.GetBytes(isAreaOn).Reverse.ToArray
                    binaryWriter.Write(BitConverter.GetBytes(isAreaOn).Reverse.ToArray)
                    ' hh now holds the start time code, and it is added to every record's
                    ' StartTime below.
                    hh = isAreaOn
                    isAreaOn = Common.timeCodeStringToInteger(CStr(t.endTimeHour) & ":" & t.endTimeMin & ":" & "00.00", 10)
                    binaryWriter.Write(BitConverter.GetBytes(isAreaOn).Reverse.ToArray)
                Else
                    ' Eight zero bytes stand in for the two 4-byte time codes, so the header
                    ' length does not depend on fUseTimeControl.
                    binaryWriter.Write(CByte(0))
                    binaryWriter.Write(CByte(0))
                    binaryWriter.Write(CByte(0))
                    binaryWriter.Write(CByte(0))
                    binaryWriter.Write(CByte(0))
                    binaryWriter.Write(CByte(0))
                    binaryWriter.Write(CByte(0))
                    binaryWriter.Write(CByte(0))
                    hh = 0
                End If
            End If
            For i2 = 0 To t.primaryObjectList.Count - 1
                Dim ev As EventObject = t.primaryObjectList(i2)
                ' Each record is 8 bytes: a 4-byte start time shifted by hh, the 2-byte pattern
                ' index plus one, and 2 zero bytes.
                binaryWriter.Write(BitConverter.GetBytes(hh + ev.StartTime).Reverse.ToArray)
                binaryWriter.Write(BitConverter.GetBytes(CUShort(ev.Index + 1)).Reverse.ToArray)
                binaryWriter.Write(BitConverter.GetBytes(CUShort(0)).Reverse.ToArray)
                ev = Nothing
            Next
            t = Nothing

            closeBinaryFile()

            ' Rewritten on every pass with the same total scene count. CByte throws an
            ' OverflowException once there are more than 255 scenes.
            openBinaryFile(projectPath & "\Scene\SCENE_MAX", FileMode.Create)
            binaryWriter.Write(CByte(EventControl.eventTimeLineList.Count))
            closeBinaryFile()

            'プライマリベントオブジェクトの破棄
            EventControl.eventTimeLineList(i1).clearPrimaryObjectList()

            ' readFile is called on the scene file just written, and the byteBuffer contents that
            ' follow are what get appended to the pack.
            readFile(projectPath & "\Scene\SCENE" & (i1 + 1).ToString.PadLeft(3, "0"c) & ".SCE", -1)

            ' Append mode puts each scene's bytes directly after those of the previous scene.
            openBinaryFile(projectPath & "\Scene\SCENE_PACK.SCE", FileMode.Append)
            binaryWriter.Write(byteBuffer.toArray)
            closeBinaryFile()

            openBinaryFile(projectPath & "\Scene\SCENE_PACK_INDEX.SCE", FileMode.Append)
            ' The offset is written as 4 bytes from the last byte to the first. For example, scene
            ' files of 40 and 56 bytes give entries 0 and 40.
            utf8Byte = BitConverter.GetBytes(scnPackIndex)
            For i2 = utf8Byte.Length - 1 To 0 Step -1
                binaryWriter.Write(utf8Byte(i2))
            Next
            closeBinaryFile()

            ' Moves the offset past this scene so the next index entry points to the following
            ' file.
            scnPackIndex += byteBuffer.Count

        Next i1

        ' Pads the index file with zeros to 800 bytes, which is 200 4-byte entries. Three scenes
        ' give 12 bytes plus 788 zero bytes; a file already 800 bytes or longer gets nothing
        ' added.
        Dim pf As Long = getBinarySize(projectPath & "\Scene\SCENE_PACK_INDEX.SCE")
        openBinaryFile(projectPath & "\Scene\SCENE_PACK_INDEX.SCE", FileMode.Append)
        For i1 = pf To 800 - 1
            binaryWriter.Write(CByte(0))
        Next
        closeBinaryFile()

        Return True
    End Function

    ''' <summary>
    ''' Writes SMPTEnnn.SMP for each SmpteEventControl timeline and then the single SMPTE.IDX table
    ''' of each scene's first and last times. Always returns True once it finishes.
    ''' </summary>
    Private Function convertSmpteScene(ByVal projectPath As String) As Boolean

        Dim i1 As Integer
        Dim j As Integer
        Dim i2 As Integer
        ' 100 slots of 8 bytes each. A slot left as 0xFF marks a scene with no primary objects.
        Dim sceneIndexAddress(800 - 1) As Byte

        For i1 = 0 To sceneIndexAddress.Count - 1
            sceneIndexAddress(i1) = &HFF
        Next i1

        'シーンのオーバはチェックを書く
        SmpteEventControl.checkRemoveAndUpdateDurationEvent()
        ' Same overlap warning as for the scenes, with "event" used in the message wording.
        For i1 = 0 To SmpteEventControl.eventTimeLineList.Count - 1
            Dim scn As EventTimeLine = SmpteEventControl.eventTimeLineList(i1)
            For j = 0 To SmpteEventControl.eventTimeLineList(i1).eventObjectList.Count - 1
                Dim r1 = New Rectangle(scn.eventObjectList(j).StartTime, 0, scn.eventObjectList(j).Duration, 1)
                For i2 = 0 To SmpteEventControl.eventTimeLineList(i1).eventObjectList.Count - 1
                    If j = i2 Then Continue For

                    Dim r2 = New Rectangle(scn.eventObjectList(i2).StartTime, 0, scn.eventObjectList(i2).Duration, 1)
                    If r1.IntersectsWith(r2) Then
                        Dim msg As String = "イベント[" & SmpteEventControl.eventTimeLineList(i1).myTitle & "]の" & j + 1 & "番目のパターン[" & Me.programTimeLineNameList(scn.eventObjectList(j).Index) & "]と" & i2 + 1 & "番目のパターン[" & Me.programTimeLineNameList(scn.eventObjectList(i2).Index) & "]が重なっています。" & vbCrLf & "正常に動作しない可能性があります。"
                        Dim title As String = ""
                        Common.showOkDialog(title, msg)
                    End If

                Next
            Next
            scn = Nothing
        Next

        For i1 = 0 To SmpteEventControl.eventTimeLineList.Count - 1

            'プライマリベントオブジェクトの作成
            SmpteEventControl.eventTimeLineList(i1).createPrimaryObjectList()

            openBinaryFile(projectPath & "\Scene\SMPTE" & (i1 + 1).ToString.PadLeft(3, "0"c) & ".SMP", FileMode.Create)

            Dim t As EventTimeLine = SmpteEventControl.eventTimeLineList(i1)
            Dim utf8Byte = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(t.myTitle)

            For i2 = 0 To 19
                If i2 < utf8Byte.Length Then
                    binaryWriter.Write(CByte(utf8Byte(i2)))
                Else
                    binaryWriter.Write(CByte(&H20))
                End If
            Next

            binaryWriter.Write(BitConverter.GetBytes(t.primaryObjectList.Count).Reverse.ToArray)

            Dim isAreaOn As Integer
            ' Unlike SCE files, the area bytes are always written here and no time-control fields
            ' follow them.
            isAreaOn = t.getAreaSetting()
            For i2 = 0 To 3
                binaryWriter.Write(CByte(If((isAreaOn And (1 << i2)) = 0, &H0, &H1)))  'L1-L4
            Next

            For i2 = 0 To t.primaryObjectList.Count - 1
                Dim ev As EventObject = t.primaryObjectList(i2)
                ' Start times are written unshifted, because there is no time-control offset in
                ' this format.
                binaryWriter.Write(BitConverter.GetBytes(ev.StartTime).Reverse.ToArray)
                binaryWriter.Write(BitConverter.GetBytes(CUShort(ev.Index + 1)).Reverse.ToArray)
                binaryWriter.Write(BitConverter.GetBytes(CUShort(0)).Reverse.ToArray)
                ev = Nothing
            Next

            ' Slot i1 holds the first object's StartTime and the last object's EndTime, both
            ' big-endian. A 101st scene would put i1 * 8 past the 800-byte array, and Array.Copy
            ' would throw.
            If t.primaryObjectList.Count > 0 Then
                Array.Copy(BitConverter.GetBytes(t.primaryObjectList(0).StartTime).Reverse.ToArray, 0, sceneIndexAddress, i1 * 8, 4)
                Array.Copy(BitConverter.GetBytes(t.primaryObjectList(t.primaryObjectList.Count - 1).EndTime).Reverse.ToArray, 0, sceneIndexAddress, i1 * 8 + 4, 4)
            End If

            t = Nothing

            closeBinaryFile()


            'プライマリベントオブジェクトの破棄
            SmpteEventControl.eventTimeLineList(i1).clearPrimaryObjectList()

        Next i1

        ' The index is written once, after every SMP file, so it covers all scenes.
        openBinaryFile(projectPath & "\Scene\SMPTE.IDX", FileMode.Create)
        binaryWriter.Write(sceneIndexAddress)
        closeBinaryFile()

        Return True
    End Function

    ''' <summary>
    ''' Warns when an RDM command may collide with scene patterns that can still be running, then
    ''' writes one RDM_SCHEDULEnnn.DAT per RDM timeline. Always returns True once it finishes.
    ''' </summary>
    Private Function convertRdmSchedule(ByVal projectPath As String) As Boolean

        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim st As Integer
        Dim et As Integer
        Dim scenarioStart As Integer
        Dim scenarioEnd As Integer
        Dim isLoop As Boolean
        Dim causeLoop As String
        Dim programStart As Integer
        Dim s1 As Integer

        ' Room for 512 six-byte commands. A schedule with more commands would index past the end
        ' of the buffer.
        Dim buffer(3 * 1024 - 1) As Byte

        'RDMスケジュールのオーバはチェックを入れる
        i2 = 0
        causeLoop = ""
        For i1 = 0 To Me.RdmControl.eventTimeLineList.Count - 1
            Dim playSceneList As List(Of Integer) = getPlaySceneList(Me.RdmControl.eventTimeLineList(i1))
            ' Only scenes that share at least one play day with this schedule are checked against
            ' it.
            If playSceneList.Count = 0 Then Continue For
            Dim rdm As RdmEventTimeLine = Me.RdmControl.eventTimeLineList(i1)
            For i11 = 0 To rdm.eventObjectList.Count - 1
                ' Here time runs along the Y axis, unlike the X axis used in the scene checks, and
                ' the rectangle c below follows the same layout.
                Dim r1 As Rectangle = New Rectangle(0, rdm.eventObjectList(i11).StartTime, 1, rdm.eventObjectList(i11).Duration)
                For i12 = 0 To playSceneList.Count - 1
                    Dim evtL As EventTimeLine = Me.EventControl.eventTimeLineList(playSceneList(i12))
                    ' The scene window is its time-control span; without time control it is the
                    ' whole day up to 23:59:59.9.
                    If evtL.fUseTimeControl Then
                        scenarioStart = Common.timeCodeStringToInteger(CStr(evtL.startTimeHour) & ":" & evtL.startTimeMin & ":0.0", Me.EventControl.time_punc)
                        ' The end is the start time code plus the end time code, not the end time
                        ' code alone.
                        scenarioEnd = scenarioStart + Common.timeCodeStringToInteger(CStr(evtL.endTimeHour) & ":" & evtL.endTimeMin & ":0.0", Me.EventControl.time_punc)
                    Else
                        scenarioStart = 0
                        scenarioEnd = Common.timeCodeStringToInteger("23:59:59.9", Me.EventControl.time_punc)
                    End If

                    ' The primary list is built here and is not cleared in this method.
                    evtL.createPrimaryObjectList()
                    For i13 = 0 To evtL.primaryObjectList.Count - 1
                        'プログラムタイムラインの開始時間を求める
                        'プログラムタイムラインは実行時間都打つの問題からPlayTimeLineのイベントリストの降順でソートされている
                        For i14 As Integer = 0 To programTimeLineListBase(evtL.primaryObjectList(i13).Index).Count - 1
                            ' st and et are the pattern's absolute span, with its StartTime offset
                            ' by the scene window start.
                            st = scenarioStart + evtL.primaryObjectList(i13).StartTime
                            et = scenarioStart + evtL.primaryObjectList(i13).StartTime + evtL.primaryObjectList(i13).Duration
                            isLoop = False
                            causeLoop = ""
                            ' i14 walks the program objects of the pattern and is also used as the
                            ' groupList index in the message, so both are expected to line up.
                            Dim g As ProgramObject = programTimeLineListBase(evtL.primaryObjectList(i13).Index)(i14)
                            If g.colorObjectList.Count = 0 Then Continue For
                            For i15 As Integer = 0 To g.colorLoopList.Count - 1
                                ' The group counts as looping when its last color object is a
                                ' member of any of its loop lists.
                                If g.colorLoopList(i15).IndexOf(g.colorObjectList.Count - 1) > -1 Then
                                    isLoop = True
                                    causeLoop = "ループ"
                                End If
                            Next

                            ' The last color object's effect type can also make it run on; the
                            ' five types checked are the ones named in causeLoop.
                            s1 = Common.getEffectType(g.colorObjectList(g.colorObjectList.Count - 1))
                            If s1 = 6 Or s1 = 5 Or s1 = 1 Or s1 = 2 Or s1 = 8 Then
                                isLoop = True
                                Select Case s1
                                    Case 6
                                        causeLoop = "チェイスエフェクト"
                                    Case 5
                                        causeLoop = "レインボーエフェクト"
                                    Case 1
                                        causeLoop = "ランダムカラーフラッシュエフェクト"
                                    Case 2
                                        causeLoop = "固定カラーフラッシュエフェクト"
                                    Case 8
                                        causeLoop = "ランダムエフェクト"
                                End Select
                            End If
                            g = Nothing
                            If isLoop Then
                                ' A looping group in the scene's last pattern is assumed to run
                                ' until the scene window ends.
                                If i13 = evtL.primaryObjectList.Count - 1 Then
                                    'プログラムの末尾がシナリオ末尾にかかっている時
                                    'トレースする意味がない
                                    et = scenarioEnd
                                Else
                                    programStart = scenarioEnd
                                    i3 = -1
                                    ' Finds the first later pattern whose group i14 starts before
                                    ' the window end. That start bounds how long the looping group
                                    ' can run.
                                    For i5 As Integer = i13 + 1 To evtL.primaryObjectList.Count - 1
                                        'i5以降のプログラムタイムラインの開始時間を求める
                                        programStart = Me.getProgramTimeLineFirstStartTime(evtL.primaryObjectList(i5).Index, i14, scenarioEnd)
                                        If programStart < scenarioEnd Then
                                            '有効なi5発見
                                            i3 = i5
                                            Exit For
                                        End If
                                    Next
                                    ' If no later pattern starts in time, the loop is assumed to
                                    ' run to the window end; otherwise it ends at the later
                                    ' pattern's start offset plus its StartTime.
                                    If i3 = -1 Then
                                        'だれもi5以後のプログラムタイムラインの開始時間がScanの時間内にない場合
                                        et = scenarioEnd
                                    Else
                                        'i2がLoop中発見されたのでLoopの終わりをentに入れる
                                        'st以降一番最初に見つかったi3の開始時間に置き換える
                                        et = scenarioStart + evtL.primaryObjectList(i3).StartTime + programStart
                                    End If
                                End If
                            End If
                            'st-etがi1にかかっているかどうか？
                            Dim c As New Rectangle(0, st, 1, et - st)
                            ' Exit For leaves only the i14 loop, so at most one group is reported
                            ' per pattern per RDM command.
                            If r1.IntersectsWith(c) Then
                                Common.showOkDialog("", "RDMスケジュール[" & Me.RdmControl.eventTimeLineList(i1).myTitle & "]の[" & Common.timeCodeIntegerToString(Me.RdmControl.eventTimeLineList(i1).eventObjectList(i11).StartTime, Me.EventControl.time_punc, "H:m:s:f", False) & "]に配置されているRDMコマンドは" & vbCrLf & "シーン[" & evtL.myTitle & "]の" & i13 + 1 & "番目に配置されているパターン[" & Me.programTimeLineNameList(evtL.primaryObjectList(i13).Index) & "] と" & vbCrLf & "重なる可能性がある為実行が保障されません。" & vbCrLf & If(causeLoop.Equals(""), "", "原因:グループ[" & groupList(i14).name & "]末尾の[" & causeLoop & "]"))
                                Exit For
                            End If
                        Next
                    Next
                    evtL = Nothing
                Next i12
            Next i11
            rdm = Nothing
        Next i1


        ' Write phase. Each file is 3100 bytes: a 20-byte title, a 2-byte count, the 3072-byte
        ' command block, 2 weekday bytes and 4 calendar bytes.
        For i1 = 0 To Me.RdmControl.eventTimeLineList.Count - 1
            Dim rdm As RdmEventTimeLine = Me.RdmControl.eventTimeLineList(i1)

            openBinaryFile(projectPath & "\RDM\RDM_SCHEDULE" & (i1 + 1).ToString.PadLeft(3, "0"c) & ".DAT", FileMode.Create)
            Dim utf8Byte = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(rdm.myTitle)

            For i2 = 0 To 19
                If i2 < utf8Byte.Length Then
                    binaryWriter.Write(CByte(utf8Byte(i2)))
                Else
                    binaryWriter.Write(CByte(&H20))
                End If
            Next

            ' The count is a 2-byte big-endian short, so more than 32767 commands would overflow
            ' CShort.
            binaryWriter.Write(BitConverter.GetBytes(CShort(rdm.eventObjectList.Count)).Reverse.ToArray)

            Dim bufferPoint As Integer = 0

            ' The shared buffer is cleared for each schedule so a shorter schedule does not keep
            ' the previous schedule's commands.
            For i2 = 0 To buffer.Length - 1
                buffer(i2) = 0
            Next

            ' Each command takes 6 bytes: a 4-byte big-endian StartTime, Type plus one, and a zero
            ' byte.
            For i2 = 0 To rdm.eventObjectList.Count - 1
                Dim ev As RdmEventObject = rdm.eventObjectList(i2)
                utf8Byte = BitConverter.GetBytes(ev.StartTime).Reverse.ToArray
                Array.Copy(utf8Byte, 0, buffer, bufferPoint, utf8Byte.Length)
                bufferPoint += utf8Byte.Length
                buffer(bufferPoint) = CByte(ev.Type + 1)
                bufferPoint += 1
                buffer(bufferPoint) = 0
                bufferPoint += 1
                ev = Nothing
            Next

            ' The whole 3072-byte buffer is written, whether it holds many commands or few.
            binaryWriter.Write(buffer)

            Dim week As Integer = 0
            ' week(6) maps to bit 0 and week(0) to week(5) map to bits 1 to 6. For example,
            ' week(0) and week(6) set together give 0x03.
            If rdm.week(6) Then week = week Or &H1S '土
            For i2 = 0 To rdm.week.Length - 2
                If rdm.week(i2) Then week = week Or &H1 << (i2 + 1)
            Next
            binaryWriter.Write(CType(week, Byte))
            binaryWriter.Write(CByte(0))

            ' Months and days are stored 0-based and written 1-based; with the calendar off, all
            ' four bytes are zero.
            If rdm.fUseCalender Then
                '月は0スタート
                binaryWriter.Write(CByte(rdm.startMonth + 1))
                binaryWriter.Write(CByte(rdm.startDay + 1))
                binaryWriter.Write(CByte(rdm.endMonth + 1))
                binaryWriter.Write(CByte(rdm.endDay + 1))
            Else
                binaryWriter.Write(CByte(0))
                binaryWriter.Write(CByte(0))
                binaryWriter.Write(CByte(0))
                binaryWriter.Write(CByte(0))
            End If
            rdm = Nothing
            closeBinaryFile()
        Next

        Return True
    End Function

    ''' <summary>
    ''' Indices in EventControl.eventTimeLineList of the scenes that play on at least one day on
    ''' which the RDM schedule runs. The days of a leap year are walked one by one.
    ''' </summary>
    Private Function getPlaySceneList(ByVal rdmTimeLine As RdmEventTimeLine) As List(Of Integer)
        Dim playSceneList As New List(Of Integer)
        Dim day As Date
        For i As Integer = 0 To EventControl.eventTimeLineList.Count - 1
            Dim evl As EventTimeLine = EventControl.eventTimeLineList(i)
            ' d runs 0 to 365, which is all 366 days of 2000, February 29 included. The first
            ' shared day adds the scene once and stops the search.
            For d As Integer = 0 To 365
                day = New Date(2000, 1, 1).AddDays(d)
                If isPlayDay(day, rdmTimeLine.fUseCalender, rdmTimeLine.startMonth, rdmTimeLine.startDay, rdmTimeLine.endMonth, rdmTimeLine.endDay, rdmTimeLine.week) AndAlso _
                   isPlayDay(day, evl.fUseCalender, evl.startMonth, evl.startDay, evl.endMonth, evl.endDay, evl.week) Then
                    playSceneList.Add(i)
                    Exit For
                End If
            Next
        Next
        Return playSceneList
    End Function

    ''' <summary>
    ''' Whether a scene or RDM schedule with these settings runs on day. Months and days are 0-based
    ''' and week(0) is Monday to week(6) Sunday, as in the timelines. With the calendar on, the day
    ''' must lie in the range (a range may wrap past the year end); a single-day range ignores the
    ''' weekdays and a range with no weekday set runs every day. With the calendar off, the
    ''' weekday must be set.
    ''' </summary>
    Private Function isPlayDay(ByVal day As Date, ByVal useCalender As Boolean, ByVal startMonth As Integer, ByVal startDay As Integer, ByVal endMonth As Integer, ByVal endDay As Integer, ByVal week() As Boolean) As Boolean
        ' Month and day packed as month*100 + day, both 0-based. For example, March 5 gives 2*100
        ' + 4 = 204, so the values compare in date order.
        Dim md As Integer = (day.Month - 1) * 100 + (day.Day - 1)
        Dim st As Integer = startMonth * 100 + startDay
        Dim ed As Integer = endMonth * 100 + endDay
        ' DayOfWeek counts Sunday as 0; adding 6 mod 7 moves Monday to index 0 and Sunday to index
        ' 6.
        Dim weekOn As Boolean = week((CInt(day.DayOfWeek) + 6) Mod 7)
        If useCalender Then
            If st = ed Then Return md = st
            If st < ed AndAlso (md < st OrElse md > ed) Then Return False
            ' Wrapped range example: st 1100 (December 1) and ed 100 (February 1). md 204 is below
            ' st and above ed, so it is rejected; md 14 (January 15) passes.
            If st > ed AndAlso md < st AndAlso md > ed Then Return False
            Return weekOn OrElse Array.IndexOf(week, True) = -1
        End If
        Return weekOn
    End Function

    ''' <summary>
    ''' Lists the scene objects that lie across the new day boundary when the base time changes:
    ''' those starting at or before time and ending after time + 1 (time is 15:59:59.9 or
    ''' 07:59:59.9 in the current internal time, label the boundary as shown). "" when none.
    ''' </summary>
    Public Function checkSceneAcrossDay(ByVal time As Integer, ByVal label As String) As String
        Dim message As String = ""
        For i As Integer = 0 To EventControl.eventTimeLineList.Count - 1
            Dim evl As EventTimeLine = EventControl.eventTimeLineList(i)
            For j As Integer = 0 To evl.eventObjectList.Count - 1
                Dim ev As EventObject = evl.eventObjectList(j)
                ' A scene object is listed when it starts at or before time and ends after time +
                ' 1. Each hit adds one line, and lines are joined with CRLF.
                If ev.StartTime <= time AndAlso ev.EndTime > time + 1 Then
                    If message <> "" Then message = message & vbCrLf
                    message = message & "シーン[" & evl.myTitle & "]の[" & Common.timeCodeIntegerToString(EventControl.getConsideringDayAcrossDisplayTimeNum(ev.StartTime), EventControl.time_punc, "H:m:s:f", False) & _
                              "]に配置されているパターン[" & programTimeLineNameList(ev.Index) & "]が" & label & "を跨いでいます。"
                End If
            Next
        Next
        Return message
    End Function

End Class
