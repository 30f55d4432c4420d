' Maintains the form's list of groups and the objects that must stay index-aligned with it: each
' group's timeline control in groupProgramTimeLineList, its entry in every programTimeLineListBase
' list, its control on programTimeLineCanvas, and its row in GroupDataGridView, where ids are
' renumbered 1..n whenever the grid is rebuilt. Add, copy and remove handlers change groupList and
' the timeline lists at the same index, renumber, rebuild the grid and then restore the selected
' cell and scroll position. Range menu handlers add or remove selected fixtures in the active
' group, with checks on count and group type. Deleting a setup canvas object also deletes its
' grouping partners, frees their address map slots and renumbers arrayIndex values. Auto-scroll
' timers, the vertical scroll handler and a drag preview panel for color objects pulled out of a
' timeline complete the file.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns False without changing any state when 350 groups already exist; otherwise stores the
    ''' group and a matching timeline. Items are added by reference into the new group's own list.
    ''' fUpdate False lets callers skip resizing and the grid rebuild.
    ''' </summary>
    Public Function addNewGroupObject(addId As Integer, addItems As List(Of setupObject), Optional addName As String = "NEW GROUP", Optional fUpdate As Boolean = True) As Boolean
        Dim newGroup As New groupObject
        newGroup.id = addId
        newGroup.name = addName

        '登録可能な最大数を超える場合は禁止
        If groupList.Count >= 350 Then
            Common.showOkDialog("", "設定可能な最大数[" + CStr(350) + "]を超えます。")
            Return False
        End If

        Dim timeLine As ProgramTimeLine
        If addItems IsNot Nothing Then
            For i As Integer = 0 To addItems.Count - 1
                ' Only the first item decides groupType and anotherType; with Nothing or an empty
                ' list both keep the groupObject defaults.
                If i = 0 Then
                    newGroup.groupType = setupObjectAttr(addItems(i).itemId)
                    newGroup.anotherType = setupObjectAnotherType(addItems(i).itemId)
                End If
                newGroup.items.Add(addItems(i))
            Next
        End If
        ' Sorting happens before the group is stored, so it enters the list already ordered by
        ' sortItems.
        newGroup.sortItems()
        groupList.Add(newGroup)

        ' Callers pass groupList.Count + 1, evaluated before the Add above, so addId - 1 is the
        ' new group's position: with 4 groups, addId is 5 and the timeline gets index 4.
        timeLine = New ProgramTimeLine(Me, newGroup.name, addId - 1)
        ' Scale, scroll and magnification are copied from the main timeline and the scrollbar so
        ' the new row lines up in time with the existing rows.
        timeLine.setCircleTime(viewMainProgramTimeLine.getCircleTime())
        timeLine.setMs_width(viewMainProgramTimeLine.getMs_width())
        timeLine.setGraphScrollBarValue(graphHScrollBar.Value, graphHScrollBar.Maximum)
        timeLine.setSimulateMagnification(CInt(simulateMagnification))
        groupProgramTimeLineList.Add(timeLine)

        programTimeLineCanvas.SuspendLayout()
        ' The control is appended last, keeping canvas Controls in the same order as
        ' groupProgramTimeLineList; removeProgramTimeLineObject removes both at the same index.
        programTimeLineCanvas.Controls.Add(groupProgramTimeLineList(groupProgramTimeLineList.Count - 1))
        If fUpdate Then
            updateProgramTimeLineListSize()
            updateGroupDataGridView()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Parameters are Object, so indexing and type + 1 are late bound; index must be valid in
    ''' groupList, the grid and the timeline list. Names are looked up one slot higher: type 0 reads
    ''' GroupTypeNameTables(1).
    ''' </summary>
    Private Sub updateGroupTypeInfo(index As Object, type As Object, another As Object)
        groupList(index).groupType = type
        groupList(index).anotherType = another
        GroupDataGridView(2, index).Value = GroupTypeNameTables(type + 1)
        groupProgramTimeLineList(index).setGroupType(type)
        groupProgramTimeLineList(index).setanothertype(another)
    End Sub

    ''' <summary>
    ''' Also rewrites every group's id to its position plus one, so after any rebuild column 0 holds
    ''' 1..n, and the copy and remove handlers rely on that when they match rows to groups.
    ''' </summary>
    Public Sub updateGroupDataGridView()
        Dim enableFlag As Boolean
        Dim i As Integer
        Dim rowData(4) As String

        GroupDataGridView.Rows.Clear()
        For i = 0 To groupList.Count - 1
            With groupList(i)
                .id = i + 1
                rowData(0) = CStr(.id)
                rowData(1) = .name
                rowData(2) = GroupTypeNameTables(.groupType + 1)
                ' The count is shown against 1024, the same per-group limit that RangeAdd
                ' enforces.
                rowData(3) = CStr(.items.Count) + "/" + CStr(1024)
            End With
            GroupDataGridView.Rows.Add(rowData)
        Next

        ' Remove, up and down are enabled only when more than one group exists, so the remove
        ' button can never empty the list.
        enableFlag = groupList.Count > 1
        RemoveGroupButton.Enabled = enableFlag
        upGroupButton.Enabled = enableFlag
        downGroupButton.Enabled = enableFlag
    End Sub

    ''' <summary>
    ''' Copies the group whose id matches column 0 of the selected row. The copy shares the source's
    ''' item objects and gets the "_copy" suffix, then moves to sit directly below the source.
    ''' </summary>
    Private Sub CopyGroupButton_Click(sender As Object, e As EventArgs) Handles CopyGroupButton.Click
        Dim flag As Boolean = False

        Dim i, column, oneskip, row As Integer

        Dim selectrow As DataGridViewRow = GroupDataGridView.CurrentRow
        column = GroupDataGridView.CurrentCell.ColumnIndex
        row = GroupDataGridView.CurrentCell.RowIndex

        'Choose a copy target program in the list
        Dim newgroup As New groupObject
        If selectrow IsNot Nothing Then
            For i = 0 To groupList.Count - 1
                Dim programdata As groupObject = groupList(i)

                If selectrow.Cells(0).Value = programdata.id Then
                    ' A False result (the 350 limit) ends the handler with nothing added.
                    If Not addNewGroupObject(groupList.Count + 1, groupList(i).items, groupList(i).name + "_copy") Then
                        Exit For
                    End If
                    addProgramByNewGroup(groupList.Count - 1)
                    changeActiveProgram(activeProgramIndex, activeProgramIndex)

                    'the program just added is moved right under the program of the copy source
                    For j As Integer = groupList.Count - 1 To i + 2 Step -1
                        swapGroupObject(j, j - 1)
                    Next

                    updateGroupDataGridView()
                    changeActiveProgram(activeProgramIndex, activeProgramIndex)

                    'Re-set program numbers
                    For j As Integer = 0 To groupList.Count - 1 Step 1
                        groupList(j).id = j + 1
                        groupProgramTimeLineList(j).setId(j)
                    Next
                    'Update DataGridView
                    oneskip = GroupDataGridView.FirstDisplayedScrollingRowIndex
                    updateGroupDataGridView()
                    GroupDataGridView.CurrentCell = GroupDataGridView.Rows(row).Cells(column)
                    GroupDataGridView.FirstDisplayedScrollingRowIndex = oneskip
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The current cell is read before the add because adding rebuilds the grid and clears its
    ''' rows; the new empty "NEW GROUP" goes at the end.
    ''' </summary>
    Private Sub AddGroupButton_Click(sender As Object, e As EventArgs) Handles AddGroupButton.Click
        Dim i, j As Integer
        j = GroupDataGridView.CurrentCell.ColumnIndex
        i = GroupDataGridView.CurrentCell.RowIndex

        Dim oneskip As Integer = GroupDataGridView.FirstDisplayedScrollingRowIndex  'The scroll position of a DataGridView is memorized.

        If addNewGroupObject(groupList.Count + 1, Nothing) Then
            addProgramByNewGroup(groupList.Count - 1)
            changeActiveProgram(activeProgramIndex, activeProgramIndex)

            'Update DataGridView
            GroupDataGridView.CurrentCell = GroupDataGridView.Rows(i).Cells(j)
            GroupDataGridView.FirstDisplayedScrollingRowIndex = oneskip

        End If
    End Sub

    ''' <summary>
    ''' Removes the group whose id matches the selected row, together with its timelines, then
    ''' renumbers and rebuilds the grid.
    ''' </summary>
    Private Sub RemoveGroupButton_Click(sender As Object, e As EventArgs) Handles RemoveGroupButton.Click
        Dim flag As Boolean = False

        Dim oneskip, i, column, row As Integer
        Dim selectrow As DataGridViewRow = GroupDataGridView.CurrentRow
        column = GroupDataGridView.CurrentCell.ColumnIndex
        row = GroupDataGridView.CurrentCell.RowIndex
        If selectrow IsNot Nothing Then
            For i = 0 To groupList.Count - 1
                Dim programdata As groupObject = groupList(i)
                If selectrow.Cells(0).Value = programdata.id Then
                    ' When the last row is removed, the saved row moves up one so the restored
                    ' current cell exists: with 3 groups and row 2 selected, row becomes 1.
                    If i = groupList.Count - 1 Then
                        row = row - 1
                    End If
                    ' groupList and the timeline lists drop the same index, which keeps them
                    ' aligned.
                    groupList.RemoveAt(i)
                    removeProgramTimeLineObject(i)
                    Exit For
                End If
            Next
        End If

        'Re-set program numbers
        For i = 0 To groupList.Count - 1 Step 1
            groupList(i).id = i + 1
            groupProgramTimeLineList(i).setId(i)
        Next

        'Update DataGridView
        oneskip = GroupDataGridView.FirstDisplayedScrollingRowIndex
        updateGroupDataGridView()
        GroupDataGridView.CurrentCell = GroupDataGridView.Rows(row).Cells(column)
        GroupDataGridView.FirstDisplayedScrollingRowIndex = oneskip

    End Sub

    ''' <summary>
    ''' Orders groupList by id ascending: pass i scans j from the end down to i and swaps whenever j
    ''' has a smaller id, so position i ends with the smallest remaining id. Ids 3,1,2 become 2,1,3
    ''' at j = 2, then 1,2,3 at j = 1. Only groupList is reordered; the timeline lists are not.
    ''' </summary>
    Private Sub sortGroupList()
        Dim i, j As Integer
        Dim temp As groupObject
        For i = 0 To groupList.Count - 1
            For j = groupList.Count - 1 To i Step -1
                If groupList(j).id < groupList(i).id Then
                    temp = groupList(j)
                    groupList(j) = groupList(i)
                    groupList(i) = temp
                End If
            Next
        Next
    End Sub

    Private Sub setupCanvasContextMenuStrip_Delete_Click(sender As Object, e As EventArgs) Handles setupCanvasContextMenuStrip_Delete.Click
        '選択中オブジェクトの一括削除を実行する
        runSetupDeleteCommand()
    End Sub

    ''' <summary>
    ''' Deletes obj, or every member of the canvas grouping that contains it. Each deleted object
    ''' leaves every group, frees its address slots and drops one simulation color entry. Afterwards
    ''' arrayIndex values and the grouping references are renumbered, the simulation restarts and
    ''' the address map is refreshed.
    ''' </summary>
    Private Sub deleteSetupCanvasObject(obj As setupObject)
        Dim itemlist As New List(Of setupObject)
        Dim groupedListIndex As Integer = -1    '何番目のグループに所属していたか
        Dim oldIndex, findNo As Integer

        ' Objects not on the canvas are ignored.
        If setupCanvasObjects.IndexOf(obj) = -1 Then
            Exit Sub
        End If

        'まずグループから調査
        For i As Integer = 0 To setupCanvasGroupingObjects.Count - 1
            ' Groupings store arrayIndex numbers, and members are resolved by indexing
            ' setupCanvasObjects with them, so arrayIndex must equal canvas position; the
            ' renumbering below keeps that true.
            If setupCanvasGroupingObjects.Item(i).IndexOf(obj.arrayIndex) > -1 Then
                groupedListIndex = i
                For j As Integer = 0 To setupCanvasGroupingObjects.Item(i).Count - 1
                    itemlist.Add(setupCanvasObjects.Item(setupCanvasGroupingObjects.Item(i).Item(j)))
                Next
                Exit For
            End If
        Next

        If itemlist.Count = 0 Then
            itemlist.Add(obj)
        End If

        For ii As Integer = 0 To itemlist.Count - 1
            Dim item As setupObject = itemlist(ii)
            ' Members no longer on the canvas are skipped.
            If setupCanvasObjects.IndexOf(item) <> -1 Then

                For j As Integer = 0 To groupList.Count - 1 Step 1
                    groupList(j).items.Remove(item)
                Next
                updateGroupDataGridView()

                'setupObjectをアドレスマップから解放
                For h As Integer = 0 To setupObjectChannelNums(item.itemId) - 1
                    If item.addrIndex > -1 Then
                        patchAddrMapData(item.addrIndex + h) = -1
                    End If
                Next
                setupCanvasObjects.Remove(item)
                ' The last color entry is removed, not one at the deleted object's position, so
                ' the list lengths follow the object count.
                fixtureSimulateFillColorList.RemoveAt(fixtureSimulateFillColorList.Count - 1)
                fixtureSimulateFillColorAnotherList.RemoveAt(fixtureSimulateFillColorAnotherList.Count - 1)
            End If
        Next

        ' The grouping is removed only after its members were collected, while its indices were
        ' still valid.
        If groupedListIndex > -1 Then
            setupCanvasGroupingObjects.RemoveAt(groupedListIndex)
        End If

        '削除後再配置
        For i As Integer = 0 To setupCanvasObjects.Count - 1
            oldIndex = setupCanvasObjects.Item(i).arrayIndex
            setupCanvasObjects.Item(i).arrayIndex = i
            If oldIndex <> setupCanvasObjects.Item(i).arrayIndex Then
                For j As Integer = 0 To setupCanvasGroupingObjects.Count - 1
                    findNo = setupCanvasGroupingObjects.Item(j).IndexOf(oldIndex)
                    If findNo > -1 Then
                        setupCanvasGroupingObjects.Item(j).Item(findNo) = i
                        Exit For
                    End If
                Next
            End If
        Next

        startFixtureSimulate()

        updateAddrMapData()

    End Sub

    'スクロールバー
    Private Sub AutoScrollLeftTimer_Tick(sender As Object, e As EventArgs) Handles AutoScrollLeftTimer.Tick
        ' AutoScrollPosition reads back as negative offsets, so negating gives the current
        ' position; subtracting 10 scrolls 10 pixels left on the Setup (0) or Item (2) tab, and
        ' other tabs don't scroll horizontally.
        Select Case MainCtrlTab.SelectedIndex
            Case 0
                Setup.AutoScrollPosition = New Point(-Setup.AutoScrollPosition.X - 10, -Setup.AutoScrollPosition.Y)
                refreshSetupView()
            Case 2
                Item.AutoScrollPosition = New Point(-Item.AutoScrollPosition.X - 10, -Item.AutoScrollPosition.Y)
                refreshGroupView()
        End Select
    End Sub

    'スクロールバー
    Private Sub AutoScrollRightTimer_Tick(sender As Object, e As EventArgs) Handles AutoScrollRightTimer.Tick
        ' Same as the left timer, moving 10 pixels right.
        Select Case MainCtrlTab.SelectedIndex
            Case 0
                Setup.AutoScrollPosition = New Point(-Setup.AutoScrollPosition.X + 10, -Setup.AutoScrollPosition.Y)
                refreshSetupView()
            Case 2
                Item.AutoScrollPosition = New Point(-Item.AutoScrollPosition.X + 10, -Item.AutoScrollPosition.Y)
                refreshGroupView()
        End Select
    End Sub

    'スクロールバー
    Private Sub AutoScrollUpTimer_Tick(sender As Object, e As EventArgs) Handles AutoScrollUpTimer.Tick
        Dim i As Integer
        ' On tab 1 the visible universe panel scrolls, chosen by the patch sub-tab. On tab 3 the
        ' timeline base panel scrolls, and every timeline is flagged so its contents are redrawn.
        Select Case MainCtrlTab.SelectedIndex
            Case 0
                Setup.AutoScrollPosition = New Point(-Setup.AutoScrollPosition.X, -Setup.AutoScrollPosition.Y - 10)
                refreshSetupView()
            Case 1
                Select Case patchUnivTabControl.SelectedIndex
                    Case 0
                        univ1.AutoScrollPosition = New Point(-univ1.AutoScrollPosition.X, -univ1.AutoScrollPosition.Y - 10)
                    Case 1
                        univ2.AutoScrollPosition = New Point(-univ2.AutoScrollPosition.X, -univ2.AutoScrollPosition.Y - 10)
                End Select
                refreshPatchView()
            Case 2
                Item.AutoScrollPosition = New Point(-Item.AutoScrollPosition.X, -Item.AutoScrollPosition.Y - 10)
                refreshGroupView()
            Case 3
                timeLineBasePanel.AutoScrollPosition = New Point(-timeLineBasePanel.AutoScrollPosition.X, -timeLineBasePanel.AutoScrollPosition.Y - 10)
                For i = 0 To groupProgramTimeLineList.Count - 1
                    groupProgramTimeLineList(i).updateContentsDrawFlag()
                Next
                refreshProgramView()
        End Select
    End Sub

    'スクロールバー
    Private Sub AutoScrollDownTimer_Tick(sender As Object, e As EventArgs) Handles AutoScrollDownTimer.Tick
        Dim i As Integer
        ' Mirror of the up timer, moving 10 pixels down.
        Select Case MainCtrlTab.SelectedIndex
            Case 0
                Setup.AutoScrollPosition = New Point(-Setup.AutoScrollPosition.X, -Setup.AutoScrollPosition.Y + 10)
                refreshSetupView()
            Case 1
                Select Case Me.patchUnivTabControl.SelectedIndex
                    Case 0
                        univ1.AutoScrollPosition = New Point(-univ1.AutoScrollPosition.X, -univ1.AutoScrollPosition.Y + 10)
                    Case 1
                        univ2.AutoScrollPosition = New Point(-univ2.AutoScrollPosition.X, -univ2.AutoScrollPosition.Y + 10)
                End Select
                refreshPatchView()
            Case 2
                Item.AutoScrollPosition = New Point(-Item.AutoScrollPosition.X, -Item.AutoScrollPosition.Y + 10)
                refreshGroupView()
            Case 3
                timeLineBasePanel.AutoScrollPosition = New Point(-timeLineBasePanel.AutoScrollPosition.X, -timeLineBasePanel.AutoScrollPosition.Y + 10)
                For i = 0 To groupProgramTimeLineList.Count - 1
                    groupProgramTimeLineList(i).updateContentsDrawFlag()
                Next
                refreshProgramView()
        End Select
    End Sub

    Private Sub patchCanvasContextMenuStrip_Delete_Click(sender As Object, e As EventArgs) Handles patchCanvasContextMenuStrip_Delete.Click
        '選択中オブジェクトの一括削除を実行する
        runPatchDeleteCommand()
    End Sub

    Private Sub itemCanvasContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles itemCanvasContextMenuStrip.Opening
        ' Both range items are enabled only when something is range-selected; RangeAdd depends on
        ' this because it reads item 0.
        itemCanvasContextMenuStrip_RangeAdd.Enabled = rangeSetupObjects.Count > 0
        itemCanvasContextMenuStrip_RangeDelete.Enabled = rangeSetupObjects.Count > 0
    End Sub

    Private Sub itemCanvasContextMenuStrip_RangeAdd_Click(sender As Object, e As EventArgs) Handles itemCanvasContextMenuStrip_RangeAdd.Click
        '1024個以上になる場合禁止
        If groupList(activeGroup).items.Count + rangeSetupObjects.Count > 1024 Then
            Common.showOkDialog("", "設定可能な最大数[" + CStr(1024) + "]を超えています。")
            Exit Sub
        End If

        Dim i As Integer
        Dim dv As DataGridViewRow
        ' Every selected fixture must share the first one's type.
        Dim gtag As Integer = setupObjectAttr(rangeSetupObjects.Item(0).itemId)

        'タイプの違うものが選択範囲内にあったら禁止
        For i = 0 To rangeSetupObjects.Count - 1
            If setupObjectAttr(rangeSetupObjects.Item(i).itemId) <> gtag Then
                Common.showOkDialog("", "選択されているフィクスチャ内に複数のグループタイプが含まれているため登録できませんでした。")
                Exit Sub
            End If
        Next

        'すでに登録されている場合に、別途違うタイプのものを登録しようとした場合は禁止
        If groupList(activeGroup).items.Count = 0 And groupList(activeGroup).groupType <> gtag Then
            If Common.showOkCancelDialog("", "グループタイプが変更されます。" & vbCrLf & "パターンデータが削除されますが宜しいですか？") = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            '各パターンデータの全パート削除
            For j As Integer = 0 To programTimeLineListBase.Count - 1
                programTimeLineListBase(j).Item(activeGroup).colorObjectList.Clear()
                programTimeLineListBase(j).Item(activeGroup).colorLoopList.Clear()
            Next

            EventControl.checkRemoveAndUpdateDurationEvent()
            SmpteEventControl.checkRemoveAndUpdateDurationEvent()
        Else
            If groupList(activeGroup).groupType <> gtag Then
                Common.showOkDialog("", "グループに登録済みのフィクスチャとタイプが違うフィクスチャは登録できません。")
                Exit Sub
            End If
        End If

        For i = 0 To rangeSetupObjects.Count - 1
            ' Objects already in the group are skipped, so repeated adds don't duplicate them.
            If groupList(activeGroup).items.IndexOf(rangeSetupObjects.Item(i)) = -1 Then
                groupList(activeGroup).items.Add(rangeSetupObjects.Item(i))
            End If
        Next

        ' Sets the group type from the first selected fixture, which equals gtag after the checks
        ' above.
        updateGroupTypeInfo(activeGroup, setupObjectAttr(rangeSetupObjects.Item(0).itemId), setupObjectAnotherType(rangeSetupObjects.Item(0).itemId))

        ' The count is written to the grid's current row, which is expected to be the active
        ' group's row.
        dv = GroupDataGridView.CurrentRow
        dv.Cells(3).Value = CStr(groupList(activeGroup).items.Count) + "/" + CStr(1024)

        groupList(activeGroup).sortItems()

        refreshGroupView()

    End Sub

    Private Sub itemCanvasContextMenuStrip_RangeDelete_Click(sender As Object, e As EventArgs) Handles itemCanvasContextMenuStrip_RangeDelete.Click

        Dim i As Integer
        Dim dv As DataGridViewRow

        For i = 0 To rangeSetupObjects.Count - 1
            ' List.Remove ignores objects that aren't members, and the group type is kept even if
            ' the group becomes empty.
            groupList(activeGroup).items.Remove(rangeSetupObjects.Item(i))
        Next

        dv = GroupDataGridView.CurrentRow
        dv.Cells(3).Value = CStr(groupList(activeGroup).items.Count) + "/" + CStr(1024)

        refreshGroupView()

    End Sub

    ''' <summary>
    ''' index must refer to the same group in groupProgramTimeLineList, each programTimeLineListBase
    ''' list and the canvas controls. The active program is released with -1 before removal and
    ''' re-selected afterwards.
    ''' </summary>
    Private Sub removeProgramTimeLineObject(index As Integer)
        Dim i As Integer

        changeActiveProgram(activeProgramIndex, -1)

        groupProgramTimeLineList.RemoveAt(index)
        For i = 0 To programTimeLineListBase.Count - 1
            programTimeLineListBase.Item(i).RemoveAt(index)
        Next

        programTimeLineCanvas.SuspendLayout()
        programTimeLineCanvas.Controls.RemoveAt(index)
        programTimeLineCanvas.ResumeLayout(False)

        updateProgramTimeLineListSize()

        changeActiveProgram(activeProgramIndex, activeProgramIndex)


    End Sub

    Public Sub refreshAllTimeline()
        Dim i As Int32

        For i = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(i).refreshView()
        Next

    End Sub

    Private Sub setGrabItemParam(index As Integer)
        ' -1 means nothing is grabbed, so the panel keeps its state.
        If index = -1 Then
            Exit Sub
        End If
        grabItemPanel.Size = New Size(setupObjectImages.Item(index).Width, setupObjectImages.Item(index).Height)
        grabItemPanel.Visible = True
    End Sub

    ''' <summary>
    ''' list holds indices into the timeline's colorObjectList. The first entry's start and the last
    ''' entry's end set the panel width, so the list is expected in time order: start 1000, end 3500
    ''' and ms_width 0.1 give 250 pixels.
    ''' </summary>
    Public Sub setProgramPanelOutGrabObjectParam(listIndex As Integer, list As List(Of Integer))
        Dim sTime As Integer
        Dim eTime As Integer

        sTime = groupProgramTimeLineList(listIndex).colorObjectList(list(0)).StartTime
        eTime = groupProgramTimeLineList(listIndex).colorObjectList(list(list.Count - 1)).EndTime

        programPanelOutGrabObjectListIndex = listIndex
        Me.programPanelOutGrabObjectList.Clear()
        Me.programPanelOutGrabObjectList.AddRange(list.ToArray)

        Me.programPanelOutGrabObjectPanel.BringToFront()

        ' The height comes from timeline 0's graph area, whichever timeline the objects belong to.
        programPanelOutGrabObjectPanel.Size = New Size(CInt((eTime - sTime) * ms_width), groupProgramTimeLineList(0).graphAreaPanel.Height)
    End Sub

    Public Sub updateProgramPanelOutGrabObjectPanelPosition(loc As Point)
        Me.programPanelOutGrabObjectPanel.Visible = True
        Me.programPanelOutGrabObjectPanel.Location = loc
    End Sub

    Public Sub resetProgramPanelOutGrabObjectParam()

        programPanelOutGrabObjectList.Clear()
        programPanelOutGrabObjectListIndex = -1

        programPanelOutGrabObjectPanel.Visible = False

    End Sub

    Private Sub programPanelOutGrabObjectPanel_paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        Dim i As Integer
        Dim ts As Integer
        Dim g As Graphics = e.Graphics
        Dim br As SolidBrush
        ' Draws the grabbed objects of the timeline stored by setProgramPanelOutGrabObjectParam;
        ' obj is typed Object, so its members are late bound.
        Dim height As Integer = groupProgramTimeLineList(programPanelOutGrabObjectListIndex).graphAreaPanel.Height

        For i = 0 To Me.programPanelOutGrabObjectList.Count - 1
            Dim obj As Object = groupProgramTimeLineList(programPanelOutGrabObjectListIndex).colorObjectList(programPanelOutGrabObjectList(i))

            Dim c As Color = obj.BaseColor
            ' Alpha 127 draws each object half transparent over what lies beneath the panel.
            br = New SolidBrush(Color.FromArgb(127, c))
            If i = 0 Then
                ts = obj.StartTime
                g.FillRectangle(br, 0, 0, CInt(obj.Duration * ms_width), height)
            Else
                ' x is measured from the first object's start: first at 2000, this one at 2600 and
                ' ms_width 0.05 give x = 30.
                g.FillRectangle(br, CInt((obj.StartTime - ts) * ms_width), 0, CInt(obj.Duration * ms_width), height)
            End If
            br.Dispose()
        Next

    End Sub

    Private Sub timeLineBasePanel_Scroll(sender As Object, e As ScrollEventArgs) Handles timeLineBasePanel.Scroll
        Dim i As Integer
        'Windowsデフォルトはpiecewise方式ですがemsに合わせるため変更
        If e.ScrollOrientation = ScrollOrientation.VerticalScroll Then
            timeLineBasePanel.AutoScrollPosition = New Point(0, e.NewValue)
        End If
        For i = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(i).updateContentsDrawFlag()
        Next
        refreshCanvasView()
    End Sub


End Class
