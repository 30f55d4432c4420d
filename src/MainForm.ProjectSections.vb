Imports System.IO
Imports System.Drawing.Imaging
Imports System.Net.Sockets
Imports System.Security.Cryptography


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '-------------------------------------------------------Start ColorSetup Variable

    '-------------------------------------------------------End ColorSetup Variable

    '-------------------------------------------------------Start ColorProgram Variable 

    '-------------------------------------------------------End ColorProgram Variable 
    '-------------------------------------------------------Start Simulate Variable 

    '-------------------------------------------------------End Simulate Variable 

#Region "SetupData"
    Private Sub writeSetupData()

        ' The setup header is always written as three 8-byte doubles, three 4-byte integers and
        ' three 1-byte booleans, 35 bytes in all, because analyzeSetupData reads it back at those
        ' fixed widths. The background point is passed through CDbl so that both coordinates take
        ' 8 bytes.
        binaryWriter.Write(BitConverter.GetBytes(CDbl(setupBgImagePoint.X)))
        binaryWriter.Write(BitConverter.GetBytes(CDbl(setupBgImagePoint.Y)))
        binaryWriter.Write(BitConverter.GetBytes(setupDrawingScale))
        ' Alpha and size are kept to one decimal place as tenths in an Int32. For example, 0.75
        ' becomes CInt(7.5) = 8 under banker's rounding, and analyzeSetupData reads that back as 8
        ' / 10 = 0.8.
        binaryWriter.Write(BitConverter.GetBytes(CInt(setupBgImageAlpha * 10)))
        binaryWriter.Write(BitConverter.GetBytes(CInt(setupBgImageSize * 10)))
        ' BitConverter.GetBytes on a Boolean yields a single byte, which matches the i += 1 steps
        ' in the reader.
        binaryWriter.Write(BitConverter.GetBytes(ViewGridCheckBox.Checked))
        binaryWriter.Write(BitConverter.GetBytes(CtrlSnapCheckBox.Checked))
        binaryWriter.Write(BitConverter.GetBytes(TemplateParamLockCheckBox.Checked))


        ' The object count comes first. The reader sizes its loop from this count, so it must
        ' equal the number of records that follow.
        binaryWriter.Write(BitConverter.GetBytes(setupCanvasObjects.Count))
        For i As Integer = 0 To setupCanvasObjects.Count - 1
            Dim objekt As setupObject = setupCanvasObjects(i)
            ' analyzeSetupData reads each record as three 4-byte integers, two 8-byte doubles (x,
            ' y), three colour bytes and one more byte. The field types must keep these widths, or
            ' every later offset in the file shifts.
            binaryWriter.Write(BitConverter.GetBytes(objekt.itemId))
            binaryWriter.Write(BitConverter.GetBytes(objekt.arrayIndex))
            binaryWriter.Write(BitConverter.GetBytes(objekt.addrIndex))
            binaryWriter.Write(BitConverter.GetBytes(objekt.x))
            binaryWriter.Write(BitConverter.GetBytes(objekt.y))
            ' Only R, G and B are stored. The reader rebuilds the colour with Color.FromArgb(r, g,
            ' b), so alpha always comes back as 255.
            binaryWriter.Write(objekt.colorOffset.R)
            binaryWriter.Write(objekt.colorOffset.G)
            binaryWriter.Write(objekt.colorOffset.B)
            ' CByte raises an OverflowException if colorOffsetAnother is outside 0..255, and the
            ' whole write then stops.
            binaryWriter.Write(CByte(objekt.colorOffsetAnother))

        Next

        ' Each grouping is written as its own count followed by that many integers. The reader
        ' only parses this block for project version 13 or later.
        binaryWriter.Write(BitConverter.GetBytes(setupCanvasGroupingObjects.Count))
        For i As Integer = 0 To setupCanvasGroupingObjects.Count - 1
            binaryWriter.Write(BitConverter.GetBytes(setupCanvasGroupingObjects(i).Count))
            For j As Integer = 0 To setupCanvasGroupingObjects(i).Count - 1
                binaryWriter.Write(BitConverter.GetBytes(setupCanvasGroupingObjects(i)(j)))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Parses the setup section starting at index and returns the offset just past it, so the
    ''' caller can hand that offset to the next section's parser. Fields are gated by
    ''' getProjectVersionNum(): colour offsets need version 7 or later, the extra colour byte needs
    ''' 17, and groupings need 13. When fCompletionAnalyzeProject is set, the header is absent and
    ''' defaults are used, and object coordinates are read as Int32 instead of Double.
    ''' </summary>
    Private Function analyzeSetupData(buffer() As Byte, index As Integer) As Integer
        Dim i As Integer = index
        Dim j As Integer
        Dim num As Integer
        Dim projectVersioNum As Integer = getProjectVersionNum()

        ' In this layout no header bytes are consumed, so i still points at the object count. View
        ' settings fall back to scale 1, alpha 1, size 1 and all three checkboxes off.
        If fCompletionAnalyzeProject Then
            setSetupScale(1.0)
            setSetupBgImageAlpha(1.0) '透過0
            setSetupBgImageSize(1.0)
            ViewGridCheckBox.Checked = False
            CtrlSnapCheckBox.Checked = False
            TemplateParamLockCheckBox.Checked = False
        Else
            ' With no flag set, the header takes 8+8+8+4+4+1+1+1 = 35 bytes, mirroring
            ' writeSetupData.
            setupBgImagePoint.X = BitConverter.ToDouble(buffer.ToArray, i) : i += 8 '背景画像座標x座標
            setupBgImagePoint.Y = BitConverter.ToDouble(buffer.ToArray, i) : i += 8  '背景画像座標y座標
            setSetupScale(BitConverter.ToDouble(buffer.ToArray, i)) : i += 8 'x,y,縮小拡大率
            ' Dividing the Int32 by 10 with / gives a Double, so a stored 8 becomes 0.8.
            setSetupBgImageAlpha(BitConverter.ToInt32(buffer.ToArray, i) / 10) : i += 4
            setSetupBgImageSize(BitConverter.ToInt32(buffer.ToArray, i) / 10) : i += 4
            ViewGridCheckBox.Checked = BitConverter.ToBoolean(buffer.ToArray, i) : i += 1
            CtrlSnapCheckBox.Checked = BitConverter.ToBoolean(buffer.ToArray, i) : i += 1
            TemplateParamLockCheckBox.Checked = BitConverter.ToBoolean(buffer.ToArray, i) : i += 1
        End If

        ' The object count is read in both layouts.
        num = BitConverter.ToInt32(buffer.ToArray, i) : i += 4

        ' These three lists are cleared and refilled together, so index j refers to the same
        ' fixture in each. Every fixture starts with a White fill and 0 in the other fill list.
        setupCanvasObjects.Clear()
        fixtureSimulateFillColorList.Clear()
        fixtureSimulateFillColorAnotherList.Clear()
        For j = 0 To num - 1
            setupCanvasObjects.Add(New setupObject)
            fixtureSimulateFillColorList.Add(Color.White)
            fixtureSimulateFillColorAnotherList.Add(0)
            With setupCanvasObjects(j)
                .itemId = BitConverter.ToInt32(buffer, i) : i += 4
                .arrayIndex = BitConverter.ToInt32(buffer, i) : i += 4
                .addrIndex = BitConverter.ToInt32(buffer, i) : i += 4
                ' A record with version 17 or later is 12 + 16 + 3 + 1 = 32 bytes in the normal
                ' layout, but 12 + 8 + 3 + 1 = 24 bytes when coordinates are 4-byte integers.
                If fCompletionAnalyzeProject Then
                    .x = BitConverter.ToInt32(buffer, i) : i += 4
                    .y = BitConverter.ToInt32(buffer, i) : i += 4
                Else
                    .x = BitConverter.ToDouble(buffer, i) : i += 8
                    .y = BitConverter.ToDouble(buffer, i) : i += 8
                End If
                ' Below version 7 no colour bytes are consumed, and both colour fields keep
                ' whatever the setupObject constructor gave them.
                If projectVersioNum >= 7 Then
                    .colorOffset = (Color.FromArgb(buffer(i), buffer(i + 1), buffer(i + 2))) : i += 3
                    If projectVersioNum >= 17 Then
                        .colorOffsetAnother = buffer(i) : i += 1
                    Else
                        .colorOffsetAnother = 0
                    End If
                End If
            End With
        Next

        ' The grouping list is cleared in every case, so for files older than version 13 it stays
        ' empty.
        setupCanvasGroupingObjects.Clear()
        If projectVersioNum >= 13 Then
            num = BitConverter.ToInt32(buffer, i) : i += 4
            For j = 0 To num - 1
                Dim grouping As New List(Of Integer)
                Dim groupingItemNum As Integer = BitConverter.ToInt32(buffer, i) : i += 4
                For k As Integer = 0 To groupingItemNum - 1
                    grouping.Add(BitConverter.ToInt32(buffer, i)) : i += 4
                Next
                setupCanvasGroupingObjects.Add(grouping)
            Next
        End If
        '----------------- end setup obj

        updateAddrMapData()
        ' This runs only after setupCanvasObjects and the two fill-colour lists are rebuilt and
        ' the address map is refreshed, so the simulation and the fixture-count label see the new
        ' data.
        startFixtureSimulate()
        updateSetupFixtureNumLabel()

        ' The offset returned here is where the next section begins.
        Return i
    End Function
#End Region

#Region "GroupingData"
    ''' <summary>
    ''' Writes the group count, then for each group its id, a fixed 20-byte Shift_JIS name and the
    ''' member list. Names are padded with spaces (0x20) and cut to their first 20 bytes, so every
    ''' name occupies exactly 20 bytes.
    ''' </summary>
    Private Sub writeGroupData()
        binaryWriter.Write(BitConverter.GetBytes(groupList.Count))
        For i As Integer = 0 To groupList.Count - 1
            Dim selectGroup As groupObject = groupList(i)
            binaryWriter.Write(BitConverter.GetBytes(selectGroup.id))
            'ファイル名書き込み
            Dim byte_array As Byte() = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(selectGroup.name.ToCharArray)
            For j = 0 To 19
                If j < byte_array.Length() Then
                    binaryWriter.Write(byte_array(j))
                Else
                    binaryWriter.Write(CByte(&H20))
                End If
            Next
            '----------

            binaryWriter.Write(BitConverter.GetBytes(selectGroup.items.Count))
            For j As Integer = 0 To selectGroup.items.Count - 1
                ' Members are stored as their positions in setupCanvasObjects, not as objects. An
                ' item missing from that list yields IndexOf = -1, and analyzeGroupData drops it
                ' when range-checking. Groups must therefore be written after setup objects and
                ' read against the same ordering.
                binaryWriter.Write(BitConverter.GetBytes(setupCanvasObjects.IndexOf(selectGroup.items(j))))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds groupList from the group section and returns the offset after it. No i += follows
    ''' the Common.byteToInt32 calls, so moving i past each integer is left to that helper.
    ''' </summary>
    Private Function analyzeGroupData(buffer() As Byte, index As Integer) As Integer
        Dim i As Integer = index
        Dim groupNum As Integer
        Dim groupId As Integer
        Dim groupName As String
        Dim itemNum As Integer
        Dim itemId As Integer
        Dim lst As List(Of setupObject)
        Dim projectVersioNum As Integer = getProjectVersionNum()
        '----------------start group 
        lst = New List(Of setupObject)

        groupNum = Common.byteToInt32(buffer, i, False)         'グループ数

        ' Existing groups are removed first, so the loaded groups replace rather than extend the
        ' list.
        clearGroupList()
        For j = 0 To groupNum - 1
            groupId = Common.byteToInt32(buffer, i, False)      'グループId
            ' Names from version 17 or earlier are decoded as UTF-8 and later ones as Shift_JIS.
            ' Trim removes the space padding, and the offset always advances by exactly 20 bytes.
            If projectVersioNum <= 17 Then
                groupName = System.Text.Encoding.UTF8.GetString(buffer, i, 20).Trim() : i += 20
            Else
                '詳細ダイアログからの入力を可能にしたため文字コードは指定可能にして置く
                groupName = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, 20).Trim() : i += 20
            End If

            itemNum = Common.byteToInt32(buffer, i, False)     'アイテム数

            ' One list instance is cleared and refilled for every group before it is handed to
            ' addNewGroupObject.
            lst.Clear()
            For k As Integer = 0 To itemNum - 1
                itemId = Common.byteToInt32(buffer, i, False)  'アイテムId
                ' Ids outside 0..setupCanvasObjects.Count-1 are skipped. For example, with 4
                ' objects, stored ids [0, -1, 6, 3] give a group holding objects 0 and 3. The
                ' setup section must be parsed before this one.
                If itemId >= 0 AndAlso itemId < setupCanvasObjects.Count Then
                    lst.Add(setupCanvasObjects(itemId))
                End If
            Next
            addNewGroupObject(groupId, lst, groupName, False)


        Next
        ' Program timelines hold one entry per group, and analyzeProgramData sizes its inner loop
        ' from groupList.Count. The group section therefore has to be loaded first and the
        ' timeline size refreshed here.
        updateProgramTimeLineListSize()
        updateGroupDataGridView()

        Return i
    End Function
#End Region

#Region "ProgramData"

    ''' <summary>
    ''' Writes the program count, then for each program a 20-byte space-padded Shift_JIS name and
    ''' one block per timeline entry. Each block holds a colour-object count, the objects' bytes and
    ''' the loop lists.
    ''' </summary>
    Private Sub writeProgramData()
        Dim i As Integer
        Dim j As Integer
        Dim msTimeLineCount As Integer = programTimeLineNameList.Count

        binaryWriter.Write(BitConverter.GetBytes(programTimeLineNameList.Count))
        For j = 0 To msTimeLineCount - 1
            'ファイル名書き込み
            Dim byte_array As Byte() = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(programTimeLineNameList(j))
            For i = 0 To 19
                If i < byte_array.Length() Then
                    binaryWriter.Write(byte_array(i))
                Else
                    binaryWriter.Write(CByte(&H20))
                End If
            Next
            '----------        
            For i = 0 To programTimeLineListBase(j).Count - 1
                With programTimeLineListBase(j)(i)
                    binaryWriter.Write(BitConverter.GetBytes(.colorObjectList.Count))
                    For k As Integer = 0 To .colorObjectList.Count - 1
                        ' Each object's bytes are written as one run. The reader splits that run
                        ' into a base part via readByteBase and a type-specific part via readByte.
                        binaryWriter.Write(.colorObjectList(k).toByte)
                    Next
                    ' A loop is a list of integer indexes into this entry's colorObjectList,
                    ' stored as a count followed by the indexes.
                    binaryWriter.Write(BitConverter.GetBytes(.colorLoopList.Count))
                    For k As Integer = 0 To .colorLoopList.Count - 1
                        binaryWriter.Write(BitConverter.GetBytes(.colorLoopList(k).Count))
                        For l As Integer = 0 To .colorLoopList(k).Count - 1
                            binaryWriter.Write(BitConverter.GetBytes(.colorLoopList(k)(l)))
                        Next
                    Next
                End With
            Next
        Next
    End Sub

    '連続チェック+設定値反映+リストに書き込み
    Private Function analyzeProgramData(buffer() As Byte, index As Integer) As Integer
        ' Rebuilds every program timeline from the program section and returns the offset after
        ' it. Files whose projectVersion is "0.0.0" have a single unnamed program. Later files
        ' carry a pattern count and a 20-byte name per program. Either way, each program holds
        ' groupNum entries of colour objects and loop lists, and per-program durations are cached
        ' at the end.
        Dim address As Int64
        Dim i As Integer = index
        Dim byte_array As Object = Nothing
        Dim c As ColorObjectBase
        Dim itemNum As Integer
        Dim patternNum As Integer
        Dim j As Integer
        Dim m As Integer
        Dim k As Integer
        Dim ownerIndex As Integer
        Dim colorLoopNum As Integer
        Dim colorLoop As List(Of Integer)
        Dim colorLoopIndex As Integer
        Dim listLen As Integer
        ' groupNum is taken from groupList as it stands on entry, which is why the group section
        ' must already have been parsed.
        Dim groupNum As Integer = groupList.Count
        Dim projectVersioNum As Integer = getProjectVersionNum()
        Dim effectType As Integer
        address = 0
        '-----------------start color
        If projectVersion = "0.0.0" Then
            'x.x.xはControlListのIndexとコントロールのPatternのindexが直接対応していた
            '1.x.x以降は使わないControl(Group)がありうるため1対1対応にするため↑のようにした
            programTimeLineNameList.Clear()
            ' In the "0.0.0" layout no pattern count or name is stored. One program list is
            ' created and made active, and each group's entry is read through programTimeLineList.
            programTimeLineListBase.Clear()
            addNewProgramList(True)
            changeActiveProgram(0, 0)
            For groupIndex As Integer = 0 To groupNum - 1
                With programTimeLineList(groupIndex)
                    itemNum = Common.byteToInt32(buffer, i, False)
                    .colorObjectList.Clear()
                    For j = 0 To itemNum - 1
                        c = New ColorObjectBase
                        i = c.readByteBase(buffer, i, projectVersioNum)
                        ' This layout picks the effect class through Common.getEffectType, whereas
                        ' the later layout switches directly on c.ObjectType. Both switches use
                        ' codes 0, 1, 2, 3, 5, 6, 7 and 8.
                        effectType = Common.getEffectType(c)
                        Select Case effectType
                            Case 0
                                byte_array = New SimpleColorEffect(c)
                            Case 1
                                byte_array = New RandomFlashEffect(c)
                            Case 2
                                byte_array = New ColorFlashEffect(c)
                            Case 3
                                byte_array = New UserSimpleColorEffect(c)
                            Case 5
                                byte_array = New RainbowEffect(c)
                            Case 6
                                byte_array = New ChaseEffect(c)
                            Case 7
                                byte_array = New WaveEffect(c)
                            Case 8
                                byte_array = New RandomEffect(c)
                        End Select
                        ' byte_array is declared Object, so readByte and addColorObject are bound
                        ' at run time to the concrete effect class. readByte continues from the
                        ' offset readByteBase returned.
                        i = byte_array.readByte(buffer, i, projectVersioNum)
                        .addColorObject(byte_array, True)
                    Next
                    ' Loop indexes are checked against the objects just loaded. For example, with
                    ' 3 colour objects a stored loop [0, 5, 2] keeps [0, 2], and a stored loop [7]
                    ' is dropped because it ends up empty.
                    colorLoopNum = Common.byteToInt32(buffer, i, False)
                    .colorLoopList.Clear()
                    For j = 0 To colorLoopNum - 1
                        colorLoop = New List(Of Integer)
                        listLen = Common.byteToInt32(buffer, i, False)
                        For k = 0 To listLen - 1
                            colorLoopIndex = Common.byteToInt32(buffer, i, False)
                            If colorLoopIndex >= 0 AndAlso colorLoopIndex < .colorObjectList.Count Then
                                colorLoop.Add(colorLoopIndex)
                            End If
                        Next
                        If colorLoop.Count > 0 Then
                            .colorLoopList.Add(colorLoop)
                        End If
                    Next
                End With
            Next
        Else
            ' In the later layout all programs are rebuilt from scratch. A new list is appended
            ' for each stored pattern before its name and entries are read, so index matches the
            ' order in the file.
            programTimeLineNameList.Clear()
            programTimeLineListBase.Clear()
            patternNum = Common.byteToInt32(buffer, i, False)
            For index = 0 To patternNum - 1
                addNewProgramList(False)


                ' Names in files below version 5 are decoded as UTF-8 and later ones as Shift_JIS.
                ' Either way the 20-byte field is consumed in full and trailing padding is
                ' trimmed.
                If projectVersioNum < 5 Then
                    programTimeLineNameList(index) = System.Text.Encoding.UTF8.GetString(buffer, i, 20).Trim() : i += 20
                Else
                    '詳細ダイアログからの入力を可能にしたため文字コードは指定可能にして置く
                    programTimeLineNameList(index) = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, 20).Trim() : i += 20
                End If

                ' Entries are read once per current group, with no count in the file, in the same
                ' order writeProgramData emits them.
                For groupIndex As Integer = 0 To groupNum - 1


                    With programTimeLineListBase(index)(groupIndex)
                        itemNum = Common.byteToInt32(buffer, i, False)
                        .colorObjectList.Clear()
                        For j = 0 To itemNum - 1
                            c = New ColorObjectBase
                            i = c.readByteBase(buffer, i, projectVersioNum)
                            ' Each case builds the concrete effect from the shared base fields,
                            ' then lets it read its own extra bytes from i onward.
                            Select Case c.ObjectType
                                Case 0
                                    Dim obj As New SimpleColorEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                                Case 1
                                    Dim obj As New RandomFlashEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                                Case 2
                                    Dim obj As New ColorFlashEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                                Case 3
                                    Dim obj As New UserSimpleColorEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                                Case 5
                                    Dim obj As New RainbowEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                                Case 6
                                    Dim obj As New ChaseEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                                Case 7
                                    Dim obj As New WaveEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                                Case 8
                                    Dim obj As New RandomEffect(c)
                                    i = obj.readByte(buffer, i, projectVersioNum)
                                    .noCheckAddColorObject(obj)
                            End Select
                        Next

                        'Loop
                        colorLoopNum = Common.byteToInt32(buffer, i, False)
                        ' Loop lists follow the same rule as in the legacy branch: indexes outside
                        ' colorObjectList are discarded, and loops left empty are not added.
                        .colorLoopList.Clear()
                        For l As Integer = 0 To colorLoopNum - 1
                            colorLoop = New List(Of Integer)
                            listLen = Common.byteToInt32(buffer, i, False)
                            For m = 0 To listLen - 1
                                colorLoopIndex = Common.byteToInt32(buffer, i, False)
                                If colorLoopIndex >= 0 AndAlso colorLoopIndex < .colorObjectList.Count Then
                                    colorLoop.Add(colorLoopIndex)
                                End If
                            Next
                            If colorLoop.Count > 0 Then
                                .colorLoopList.Add(colorLoop)
                            End If
                        Next

                    End With

                Next
            Next
        End If
        ' The list boxes are refreshed only after all programs are parsed, so they show the
        ' complete new set.
        updateProgramListBox()
        updateEventProgramListBox()

        ' Durations are recomputed for every program in list order, so entry j of
        ' projectAnalyzePatternDurationList belongs to program j.
        projectAnalyzePatternDurationList.Clear()
        For j = 0 To programTimeLineListBase.Count - 1
            projectAnalyzePatternDurationList.Add(getProgramTimeLineDuration(j))
        Next
        ' This offset marks the end of the program section.
        Return i
    End Function


#End Region

#Region "SmpteEventData"
    ''' <summary>
    ''' Calls checkRemoveAndUpdateDurationEvent before the count is taken, so the count written
    ''' matches the timelines written. Each timeline stores a 20-byte space-padded Shift_JIS title,
    ''' calendar fields, the week values, time-control settings, an area byte, its event objects and
    ''' its loop lists.
    ''' </summary>
    Private Sub writeSmpteEventData()
        SmpteEventControl.checkRemoveAndUpdateDurationEvent()

        binaryWriter.Write(BitConverter.GetBytes(SmpteEventControl.eventTimeLineList.Count))

        For i = 0 To SmpteEventControl.eventTimeLineList.Count - 1
            With SmpteEventControl.eventTimeLineList(i)
                Dim byte_array As Byte() = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(.myTitle)
                For j = 0 To 19
                    If j < byte_array.Length() Then
                        binaryWriter.Write(byte_array(j))
                    Else
                        binaryWriter.Write(CByte(&H20))
                    End If
                Next
                binaryWriter.Write(BitConverter.GetBytes(.fUseCalender))
                binaryWriter.Write(BitConverter.GetBytes(.startMonth))
                binaryWriter.Write(BitConverter.GetBytes(.startDay))
                binaryWriter.Write(BitConverter.GetBytes(.endMonth))
                binaryWriter.Write(BitConverter.GetBytes(.endDay))
                ' One value is written per element of week with no length prefix, so a reader has
                ' to know the array length.
                For j = 0 To .week.Length - 1
                    binaryWriter.Write(BitConverter.GetBytes(.week(j)))
                Next
                binaryWriter.Write(BitConverter.GetBytes(.useTimeControlCheckBox.Checked))
                ' Combo selections are stored as single bytes. CByte(-1), meaning no selection,
                ' raises an OverflowException, so each of these combos needs a selected item when
                ' saving.
                binaryWriter.Write(CByte(.StartTimeHourComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.StartTimeMinComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.PlayTimeHourComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.PlayTimeMinComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.getAreaSetting))
                binaryWriter.Write(BitConverter.GetBytes(.eventObjectList.Count))
                For j = 0 To .eventObjectList.Count - 1
                    binaryWriter.Write(.eventObjectList(j).toByte)
                Next
                ' Loop lists use the same count-then-integers form as the program section's colour
                ' loops.
                binaryWriter.Write(BitConverter.GetBytes(.eventLoopList.Count))
                For j = 0 To .eventLoopList.Count - 1
                    binaryWriter.Write(BitConverter.GetBytes(.eventLoopList(j).Count))
                    For k = 0 To .eventLoopList(j).Count - 1
                        binaryWriter.Write(BitConverter.GetBytes(.eventLoopList(j)(k)))
                    Next
                Next
            End With
        Next
    End Sub

#End Region

#Region "EventData"
    ''' <summary>
    ''' Uses the same per-timeline layout as writeSmpteEventData for EventControl, but dayAcrossMode
    ''' is written ahead of the timeline count.
    ''' </summary>
    Private Sub writeEventData()
        EventControl.checkRemoveAndUpdateDurationEvent()


        ' dayAcrossMode is written before the count, so any reader must consume it first.
        binaryWriter.Write(BitConverter.GetBytes(EventControl.dayAcrossMode))
        binaryWriter.Write(BitConverter.GetBytes(EventControl.eventTimeLineList.Count))

        For i = 0 To EventControl.eventTimeLineList.Count - 1
            With EventControl.eventTimeLineList(i)
                Dim byte_array As Byte() = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(.myTitle)
                For j = 0 To 19
                    If j < byte_array.Length() Then
                        binaryWriter.Write(byte_array(j))
                    Else
                        binaryWriter.Write(CByte(&H20))
                    End If
                Next
                binaryWriter.Write(BitConverter.GetBytes(.fUseCalender))
                binaryWriter.Write(BitConverter.GetBytes(.startMonth))
                binaryWriter.Write(BitConverter.GetBytes(.startDay))
                binaryWriter.Write(BitConverter.GetBytes(.endMonth))
                binaryWriter.Write(BitConverter.GetBytes(.endDay))
                For j = 0 To .week.Length - 1
                    binaryWriter.Write(BitConverter.GetBytes(.week(j)))
                Next
                binaryWriter.Write(BitConverter.GetBytes(.useTimeControlCheckBox.Checked))
                binaryWriter.Write(CByte(.StartTimeHourComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.StartTimeMinComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.PlayTimeHourComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.PlayTimeMinComboBox.SelectedIndex))
                binaryWriter.Write(CByte(.getAreaSetting))
                binaryWriter.Write(BitConverter.GetBytes(.eventObjectList.Count))
                For j = 0 To .eventObjectList.Count - 1
                    binaryWriter.Write(.eventObjectList(j).toByte)
                Next
                binaryWriter.Write(BitConverter.GetBytes(.eventLoopList.Count))
                For j = 0 To .eventLoopList.Count - 1
                    binaryWriter.Write(BitConverter.GetBytes(.eventLoopList(j).Count))
                    For k = 0 To .eventLoopList(j).Count - 1
                        binaryWriter.Write(BitConverter.GetBytes(.eventLoopList(j)(k)))
                    Next
                Next
            End With
        Next
    End Sub

#End Region
#Region "RdmScheduleData"

    ''' <summary>
    ''' RDM timelines store the same 20-byte title, calendar fields and week values as the other
    ''' event sections. They have no time-control, combo or area fields and no loop lists, so the
    ''' event objects follow the week values directly.
    ''' </summary>
    Private Sub writeRdmScheduleData()
        With RdmControl
            binaryWriter.Write(BitConverter.GetBytes(.eventTimeLineList.Count))

            For i = 0 To .eventTimeLineList.Count - 1
                With .eventTimeLineList(i)
                    Dim byte_array As Byte() = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(.myTitle)
                    For j = 0 To 19
                        If j < byte_array.Length() Then
                            binaryWriter.Write(byte_array(j))
                        Else
                            binaryWriter.Write(CByte(&H20))
                        End If
                    Next
                    binaryWriter.Write(BitConverter.GetBytes(.fUseCalender))
                    binaryWriter.Write(BitConverter.GetBytes(.startMonth))
                    binaryWriter.Write(BitConverter.GetBytes(.startDay))
                    binaryWriter.Write(BitConverter.GetBytes(.endMonth))
                    binaryWriter.Write(BitConverter.GetBytes(.endDay))
                    For j = 0 To .week.Length - 1
                        binaryWriter.Write(BitConverter.GetBytes(.week(j)))
                    Next
                    binaryWriter.Write(BitConverter.GetBytes(.eventObjectList.Count))
                    For j = 0 To .eventObjectList.Count - 1
                        binaryWriter.Write(.eventObjectList(j).toByte)
                    Next
                End With
            Next
        End With

    End Sub

#End Region
End Class
