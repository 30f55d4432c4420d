' Builds the main form's project conversion output and supports it with timeline time queries,
' group reordering and menu state. Pattern timelines live in programTimeLineListBase, indexed as
' [pattern][group], and the group index lines up with groupList. Each convert routine relies on
' that alignment, and swapGroupObject keeps it when groups are reordered. The convert routines
' write files under the project's Setup, Chase and Effect folders. Each file is padded to a size
' taken from per-version tables chosen by convertTargetLediocVersion, and every write is bracketed
' by openBinaryFile and closeBinaryFile around the shared BinaryWriter.
Imports System.IO.MemoryMappedFiles
Imports System.IO
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Only colorObjectList item 0 is read, so the result is the smaller of endTime and that first
    ''' object's StartTime, not a minimum over the list. For example, endTime 500 with a first
    ''' StartTime of 120 returns 120, and an empty list returns 500 unchanged.
    ''' </summary>
    Public Function getProgramTimeLineFirstStartTime(index As Integer, groupIndex As Integer, endTime As Integer) As Integer
        Dim setTime As Integer
        Dim startTime As Integer = endTime
        If programTimeLineListBase(index)(groupIndex).colorObjectList.Count = 0 Then
            Return startTime
        End If
        setTime = programTimeLineListBase(index)(groupIndex).colorObjectList.Item(0).StartTime
        If setTime < startTime Then
            startTime = setTime
        End If
        Return startTime
    End Function

    ''' <summary>
    ''' Takes the earliest first-object StartTime and the latest last-object EndTime across all
    ''' groups of one pattern and returns their difference. For example, first starts of 100 and 40
    ''' with last ends of 300 and 250 give 300 - 40 = 260. Groups with no color objects are skipped.
    ''' </summary>
    Public Function getProgramTimeLineDuration(index As Integer) As Integer

        Dim setTime As Integer
        ' The start sentinel is the largest timecode of a day, 23:59:59 at its last frame
        ' (time_punc - 1), so any real StartTime replaces it.
        Dim startTime As Integer = timeCodeStringToInteger("23:59:59:" & (time_punc - 1).ToString, time_punc)
        Dim endTime As Integer = 0
        For i As Integer = 0 To programTimeLineListBase(index).Count - 1
            If programTimeLineListBase(index)(i).colorObjectList.Count = 0 Then
                Continue For
            End If
            setTime = programTimeLineListBase(index)(i).colorObjectList.Item(0).StartTime
            If setTime < startTime Then
                startTime = setTime
            End If
        Next
        For i As Integer = 0 To programTimeLineListBase(index).Count - 1
            If programTimeLineListBase(index)(i).colorObjectList.Count = 0 Then
                Continue For
            End If
            setTime = programTimeLineListBase(index)(i).colorObjectList.Item(programTimeLineListBase(index)(i).colorObjectList.Count - 1).EndTime
            If setTime > endTime Then
                endTime = setTime
            End If
        Next
        ' Both sentinels untouched means no group held a color object, and -1 is returned instead
        ' of a meaningless difference.
        If endTime = 0 And startTime = timeCodeStringToInteger("23:59:59:" & (time_punc - 1).ToString, time_punc) Then
            Return -1
        End If
        Return endTime - startTime
    End Function

    ''' <summary>
    ''' Moves the active group one row up. The guard keeps baseIndex - 1 at zero or above, and the
    ''' swap is followed by a grid rebuild and a reload of the active program.
    ''' </summary>
    Private Sub upGroupButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles upGroupButton.Click
        If activeGroup > 0 Then
            Dim baseIndex As Integer
            Dim objTemp As groupObject
            baseIndex = activeGroup
            objTemp = groupList(baseIndex)
            swapGroupObject(baseIndex, baseIndex - 1)
            updateGroupDataGridView()
            changeActiveProgram(activeProgramIndex, activeProgramIndex)
            ' Reselecting column 1 at the new row keeps the selection on the moved group.
            Me.GroupDataGridView.CurrentCell = Me.GroupDataGridView(1, baseIndex - 1)
        End If
    End Sub

    Private Sub downGroupButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles downGroupButton.Click
        ' Mirror of the up button. The guard keeps baseIndex + 1 inside groupList.
        If activeGroup < groupList.Count - 1 Then
            Dim baseIndex As Integer
            Dim objTemp As groupObject
            baseIndex = activeGroup
            objTemp = groupList(baseIndex)
            swapGroupObject(baseIndex, baseIndex + 1)
            updateGroupDataGridView()
            changeActiveProgram(activeProgramIndex, activeProgramIndex)
            Me.GroupDataGridView.CurrentCell = Me.GroupDataGridView(1, baseIndex + 1)
        End If
    End Sub

    Private Sub insertGroupObject(ByVal obj As groupObject, ByVal index As Integer)

    End Sub

    ''' <summary>
    ''' Swaps two groups everywhere they are indexed, so that groupList(j) still pairs with
    ''' programTimeLineListBase(i)(j) for every pattern i. The convert routines pass groupList(j)
    ''' when building data for the objects at [i][j], so this pairing has to hold.
    ''' </summary>
    Private Sub swapGroupObject(ByVal numA As Integer, ByVal numB As Integer)
        Dim objA As groupObject
        Dim objB As groupObject
        Dim programObjA As ProgramObject
        Dim programObjB As ProgramObject
        objA = groupList.Item(numA)
        objB = groupList.Item(numB)
        groupList.Item(numA) = objB
        groupList.Item(numB) = objA
        ' Every pattern must be swapped, not just the active one, or the other patterns would pair
        ' their timelines with the wrong group.
        For i As Integer = 0 To programTimeLineListBase.Count - 1
            programObjA = programTimeLineListBase.Item(i).Item(numA)
            programObjB = programTimeLineListBase.Item(i).Item(numB)
            programTimeLineListBase.Item(i).Item(numA) = programObjB
            programTimeLineListBase.Item(i).Item(numB) = programObjA
        Next
        ' The displayed group rows show the active pattern, so only these two rows are reloaded
        ' with the swapped ProgramObjects.
        programObjA = programTimeLineListBase.Item(activeProgramIndex).Item(numA)
        programObjB = programTimeLineListBase.Item(activeProgramIndex).Item(numB)
        groupProgramTimeLineList.Item(numA).setProgramObject(programObjA, -1)
        groupProgramTimeLineList.Item(numB).setProgramObject(programObjB, -1)
        ' Ids and names are reset on every row, so each row's id equals its position and its name
        ' matches groupList after the swap.
        For i As Integer = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList.Item(i).setId(i)
            groupProgramTimeLineList.Item(i).setName(groupList.Item(i).name)
        Next
    End Sub

    ''' <summary>
    ''' Shows a notice that conversion may take time, then checks the area setting. If that check
    ''' fails, the user can cancel. projectConvert's Boolean result chooses between the success and
    ''' failure messages.
    ''' </summary>
    Private Sub ToolStripMenuItem_Function_Convert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Function_Convert.Click
        showOkDialog("", "プロジェクトデータのコンバートを行います。" & vbCrLf & "この処理は時間がかかる可能性があります。")
        If checkAreaSetting() = False Then
            If showOkCancelDialog("", "エリア設定に関するエラーが確認されています。コンバートを行って宜しいですか？") = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If
        If projectConvert() Then
            showOkDialog("", "コンバートが完了しました。")
        Else
            showOkDialog("", "コンバートに失敗しました。")
        End If

    End Sub

    ''' <summary>
    ''' Convert and Send are disabled while filePath is the untitled placeholder "無題", and Send also
    ''' needs a detected device or an Ethernet connection. Replacing user effects needs mainMode 3
    ''' and at least one user effect. Undo and Redo are always disabled from this menu.
    ''' </summary>
    Private Sub ToolStripMenuItem_Function_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Function.DropDownOpened
        Me.ToolStripMenuItem_Function_Convert.Enabled = Not filePath.Equals("無題")

        Me.ToolStripMenuItem_Function_ReplaceUserEffect.Enabled = True
        If mainMode <> 3 Or userEffectList.Count = 0 Then
            Me.ToolStripMenuItem_Function_ReplaceUserEffect.Enabled = False
        End If

        Me.ToolStripMenuItem_Function_Redo.Enabled = False
        Me.ToolStripMenuItem_Function_Undo.Enabled = False
        Me.ToolStripMenuItem_Function_StatusView.Enabled = True
        Me.ToolStripMenuItem_Function_SendProject.Enabled = Not filePath.Equals("無題") And (myDeviceDetected Or fConnectEther)
        Me.ToolStripMenuItem_Function_ExportItacsCsv.Visible = False
    End Sub

    ''' <summary>
    ''' fControllStatus stays True and statusViewWindow stays set only while the modal dialog is
    ''' open. Both are reset after ShowDialog returns and the window is disposed.
    ''' </summary>
    Private Sub ToolStripMenuItem_Function_StatusView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Function_StatusView.Click
        fControllStatus = True
        statusViewWindow = New StateViewWindow(Me)
        statusViewWindow.switchViewMode(True)
        statusViewWindow.resetComboBoxState()
        statusViewWindow.ShowDialog()
        statusViewWindow.switchViewMode(False)
        statusViewWindow.Dispose()
        statusViewWindow = Nothing
        fControllStatus = False
    End Sub

    ''' <summary>
    ''' Save is disabled for an untitled project, which has no path to save to.
    ''' </summary>
    Private Sub ToolStripMenuItem_File_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_File.DropDownOpened
        Me.ToolStripMenuItem_File_Save.Enabled = True
        If filePath = "無題" Then Me.ToolStripMenuItem_File_Save.Enabled = False
    End Sub
    ''' <summary>
    ''' Pads the color offset data with zero bytes to 4 bytes per fixture slot of the target
    ''' version. For example, 512 slots give padSize 2047 and a 2048-byte file. Longer data is
    ''' written as is, with no truncation.
    ''' </summary>
    Private Sub convertColorOffset(projectPath As String)
        Dim binary As New List(Of Byte)
        Dim sourceFixtureNum As Integer
        Dim padSize As Integer
        binary.AddRange(createColorOffsetBinary)
        sourceFixtureNum = FixtureMaxTables(convertTargetLediocVersion)
        padSize = (sourceFixtureNum * 4) - 1
        For i As Integer = binary.Count To padSize
            binary.Add(0)
        Next
        ' FileMode.Create replaces any existing RGB_OFFSET.DAT.
        openBinaryFile(projectPath & "\Setup\RGB_OFFSET.DAT", IO.FileMode.Create)
        BinaryWriter.Write(binary.ToArray)
        closeBinaryFile()

    End Sub

    ''' <summary>
    ''' Same layout as the color offset file: 4 bytes per fixture slot, zero-padded, with
    ''' FileMode.Create replacing the old DMX_PATCH.DAT.
    ''' </summary>
    Private Sub convertDmxPatch(projectPath As String)
        Dim binary As New List(Of Byte)
        Dim sourceFixtureNum As Integer
        Dim padSize As Integer
        sourceFixtureNum = FixtureMaxTables(convertTargetLediocVersion)
        binary.AddRange(createPatchBinary)
        padSize = (sourceFixtureNum * 4) - 1
        For i As Integer = binary.Count To padSize
            binary.Add(0)
        Next
        openBinaryFile(projectPath & "\Setup\DMX_PATCH.DAT", IO.FileMode.Create)
        BinaryWriter.Write(binary.ToArray)
        closeBinaryFile()

    End Sub

    ''' <summary>
    ''' Concatenates each group's setup binary in groupList order, so a group's position in the file
    ''' matches its index.
    ''' </summary>
    Private Sub convertGroup(projectPath As String)
        Dim binary As New List(Of Byte)
        For groupIndex As Integer = 0 To groupList.Count - 1
            If groupList(groupIndex).items.Count > 1024 Then
            End If
            binary.AddRange(createGroupSetupBinary(groupIndex))
        Next
        Dim targetGroupNum As Integer = GroupMaxTables(convertTargetLediocVersion)
        Dim targetGroupInFixtureNum As Integer = GroupInFixtureMaxTables(convertTargetLediocVersion)

        ' The file holds 2 bytes per fixture slot in every group slot. For example, 16 groups of
        ' 256 fixtures pad to 8192 bytes.
        Dim pad As Integer = (targetGroupInFixtureNum * targetGroupNum * 2) - 1
        For i As Integer = binary.Count To pad
            binary.Add(0)
        Next
        openBinaryFile(projectPath & "\Setup\GROUP.DAT", IO.FileMode.Create)
        BinaryWriter.Write(binary.ToArray)
        closeBinaryFile()

    End Sub

    ''' <summary>
    ''' Walks every pattern, group and color object. Each chase effect gets its own CHASEnnn.CHS
    ''' file, numbered from 1 with three digits, so count 0 gives CHASE001.CHS. Each is also
    ''' appended to CHASE_PACK.CHS, and its byte offset in that pack is appended to
    ''' CHASE_PACK_INDEX.CHS.
    ''' </summary>
    Private Function convertChase(projectPath As String) As Boolean
        Dim count As Integer = 0
        Dim chaseIndex As New List(Of Byte)
        Dim index As Integer = 0
        Dim iListCount As Integer
        Dim jListCount As Integer
        Dim kListCount As Integer
        For i As Integer = 0 To programTimeLineListBase.Count - 1
            For j As Integer = 0 To programTimeLineListBase(i).Count - 1
                For k As Integer = 0 To programTimeLineListBase(i)(j).colorObjectList.Count - 1
                    If getEffectType(programTimeLineListBase(i)(j).colorObjectList(k)) = EFFECT_TYPE.CHASE Then
                        ' A chase with more than 20 colors stops the whole conversion and returns
                        ' False, but chase files already written stay on disk.
                        If programTimeLineListBase(i)(j).colorObjectList(k).ColorTable.Count > 20 Then
                            showOkDialog("", "パターン[" & programTimeLineNameList(i) & "]" & _
                                         "のグループ[" & groupList(j).name & "]" & _
                                         "の[" & timeCodeIntegerToString(programTimeLineListBase.Item(i).Item(j).colorObjectList.Item(k).StartTime, time_punc, "H:m:s:f", False) & _
                                         "]に配置されているチェイスエフェクトが" & vbCrLf & _
                                         "使用可能なカラー数(" & 20 & ")を超えています。")
                            Return False
                        End If
                        ' count is passed as the chase's sequence number, the same number used for
                        ' its file name.
                        programTimeLineListBase.Item(i).Item(j).colorObjectList.Item(k).createChaseEffectPlayData(groupList(j), count, 1.0F)
                        chaseIndex.Clear()
                        chaseIndex.AddRange(programTimeLineListBase.Item(i).Item(j).colorObjectList.Item(k).chaseEffectData)
                        openBinaryFile(projectPath & "\Chase\CHASE" & (count + 1).ToString.PadLeft(3, "0"c) & ".CHS", IO.FileMode.Create)
                        BinaryWriter.Write(chaseIndex.ToArray)
                        ' The play data is cleared on the object once copied into chaseIndex, and
                        ' chaseIndex is then reused for the pack writes.
                        programTimeLineListBase.Item(i).Item(j).colorObjectList.Item(k).clearChaseEffectData()
                        closeBinaryFile()
                        openBinaryFile(projectPath & "\Chase\CHASE_PACK.CHS", IO.FileMode.Append)
                        BinaryWriter.Write(chaseIndex.ToArray)
                        closeBinaryFile()
                        openBinaryFile(projectPath & "\Chase\CHASE_PACK_INDEX.CHS", IO.FileMode.Append)
                        ' BitConverter uses machine byte order. Writing the bytes in reverse gives
                        ' big-endian on a little-endian machine, so offset 300 (0x12C) is stored
                        ' as 00 00 01 2C.
                        Dim bytes As Byte() = System.BitConverter.GetBytes(index)
                        For x As Integer = bytes.Length - 1 To 0 Step -1
                            BinaryWriter.Write(bytes(x))
                        Next
                        closeBinaryFile()
                        ' Adding this chase's length makes the next index entry its start offset
                        ' in the pack. For example, a first chase of 37 bytes puts the second
                        ' chase at offset 37.
                        index += chaseIndex.Count
                        count += 1
                    End If
                Next k
            Next j
        Next i
        ' If no chase was written, the pack file is still created, holding &HFF.
        If IO.File.Exists(projectPath & "\Chase\CHASE_PACK.CHS") = False Then
            openBinaryFile(projectPath & "\Chase\CHASE_PACK.CHS", IO.FileMode.Append)
            BinaryWriter.Write(&HFF)
            closeBinaryFile()
        End If
        ' Zero bytes are appended from the current index size up to byte 399, so the index fills
        ' 400 bytes, which is 100 four-byte entries.
        Dim size As Long = getBinarySize(projectPath & "\Chase\CHASE_PACK_INDEX.CHS")
        openBinaryFile(projectPath & "\Chase\CHASE_PACK_INDEX.CHS", IO.FileMode.Append)
        For i As Long = size To 399
            BinaryWriter.Write(CByte(0))
        Next
        closeBinaryFile()
        ' The table limit is checked only after all chase files are written. On failure, the files
        ' stay and chaseEffectNum is not updated.
        If count > ChaseMaxTables(convertTargetLediocVersion) Then
            showOkDialog("", "プロジェクト全体に設定されたチェイスエフェクトが" & vbCrLf & _
                         "ターゲットバージョンでの設定可能最大数(" & ChaseMaxTables(convertTargetLediocVersion) & ")を超えています。")
            Return False
        End If
        chaseEffectNum = count
        Return True
    End Function

    ''' <summary>
    ''' Collects the play data of every wave effect in pattern, group, object order, numbering them
    ''' from 0. It then zero-pads to 18 bytes per wave slot of the target version; for example, 64
    ''' slots give 1152 bytes.
    ''' </summary>
    Private Function createWaveData() As Byte()
        Dim effectNum As Integer = 0
        Dim padSize As Integer = 0
        Dim binary As New List(Of Byte)
        Dim maxNum As Integer

        For i As Integer = 0 To programTimeLineListBase.Count - 1
            For j As Integer = 0 To programTimeLineListBase(i).Count - 1
                For k As Integer = 0 To programTimeLineListBase(i)(j).colorObjectList.Count - 1
                    If getEffectType(programTimeLineListBase(i)(j).colorObjectList(k)) = EFFECT_TYPE.WAVE Then
                        programTimeLineListBase(i)(j).colorObjectList(k).createEffectPlayData(groupList(j), effectNum, 1.0F)
                        binary.AddRange(programTimeLineListBase(i)(j).colorObjectList(k).EffectData.ToArray)
                        programTimeLineListBase(i)(j).colorObjectList(k).clearEffectData()
                        effectNum += 1
                    End If
                Next k
            Next j
        Next i
        ' waveEffectNum is stored even when it exceeds the table limit, and convertWave then tests
        ' it.
        waveEffectNum = effectNum
        maxNum = WaveMaxTables(convertTargetLediocVersion)
        padSize = binary.Count

        For i As Integer = padSize To (maxNum * 18) - 1
            binary.Add(0)
        Next

        Return binary.ToArray
    End Function
    ''' <summary>
    ''' WAVE_EFFECT.DAT is written before the limit check, so an oversized file is left on disk when
    ''' False is returned.
    ''' </summary>
    Private Function convertWave(projectPath As String) As Boolean
        Dim binary As New List(Of Byte)
        binary.AddRange(createWaveData())
        openBinaryFile(projectPath & "\Effect\WAVE_EFFECT.DAT", IO.FileMode.Create)
        BinaryWriter.Write(binary.ToArray)
        closeBinaryFile()
        If waveEffectNum > WaveMaxTables(convertTargetLediocVersion) Then
            showOkDialog("", "プロジェクト全体に設定されたウェーブエフェクトが" & vbCrLf & _
                         "ターゲットバージョンでの設定可能最大数(" & WaveMaxTables(convertTargetLediocVersion) & ")を超えています。")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same traversal as createWaveData but for random effects, padded to 14 bytes per random slot.
    ''' randomEffectNum records the count found, whether or not it fits the table.
    ''' </summary>
    Private Function createRandomData() As Byte()
        Dim effectNum As Integer = 0
        Dim padSize As Integer = 0
        Dim binary As New List(Of Byte)
        Dim maxNum As Integer

        For i As Integer = 0 To programTimeLineListBase.Count - 1
            For j As Integer = 0 To programTimeLineListBase(i).Count - 1
                For k As Integer = 0 To programTimeLineListBase(i)(j).colorObjectList.Count - 1
                    If getEffectType(programTimeLineListBase(i)(j).colorObjectList(k)) = EFFECT_TYPE.RANDOM Then
                        programTimeLineListBase(i)(j).colorObjectList(k).createEffectPlayData(groupList(j), effectNum, 1.0F)
                        binary.AddRange(programTimeLineListBase(i)(j).colorObjectList(k).EffectData.ToArray)
                        programTimeLineListBase(i)(j).colorObjectList(k).clearEffectData()
                        effectNum += 1
                    End If
                Next k
            Next j
        Next i
        randomEffectNum = effectNum

        maxNum = RandomMaxTables(convertTargetLediocVersion)
        padSize = binary.Count

        For i As Integer = padSize To (maxNum * 14) - 1
            binary.Add(0)
        Next

        Return binary.ToArray
    End Function

End Class
