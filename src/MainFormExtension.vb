' Exports the event schedule and setup settings as fixed-layout binary files under the project's
' Setup and Version folders, and handles the form's resize, focus, wheel, delete and undo/redo
' actions. The export reads EventControl.eventTimeLineList and picks a file layout from
' convertTargetLediocVersion. Undo and redo share undoList and redoList: each run...UnRedoCommand
' function applies a stored change and returns its inverse, and runUndo or runRedo pushes that
' inverse onto the opposite list. The delete commands record an undo entry through addUndoObject
' before they change the canvas objects, so the entry holds the state from before the change.
Imports System.IO
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes KIKAN.DAT (date ranges), then day files and YOUBI.DAT in a layout chosen by
    ''' convertTargetLediocVersion, then SETUP.DAT, then AREA.CNF from version 1 and VERSION.DAT
    ''' from version 2. Multi-byte numbers are put through BitConverter and then reversed, so on a
    ''' little-endian host they are stored big-endian. For example, event index 5 becomes the bytes
    ''' 00 05.
    ''' </summary>
    Private Sub convertPlaySetup(ByVal projectPath As String)

        Dim dt As DateTime
        Dim dt2 As DateTime
        Dim ts As TimeSpan
        Dim timeLinedata As EventTimeLine
        Dim compareData As EventTimeLine
        Dim dataRange As Boolean


        Dim loadData As New List(Of Byte)
        Dim afterData As New List(Of Byte)
        Dim bydata() As Byte
        Dim selectData As Byte

        Dim weeklyValue(6) As UShort


        Dim timeLineChannelData As String
        Dim timeLineChannelList As List(Of String)
        Dim timeLineApplyList As List(Of Integer)
        Dim year, m, cnt As Integer

        ' Walks the events from last to first, so KIKAN.DAT holds its records in reverse list
        ' order while each record keeps the event's own 1-based index.
        For bigCnt As Integer = EventControl.eventTimeLineList.Count - 1 To 0 Step -1

            timeLinedata = EventControl.eventTimeLineList(bigCnt)

            dataRange = False

            For i As Integer = 0 To timeLinedata.week.Length - 1
                If timeLinedata.week(i) = True Then dataRange = True
            Next

            ' An event with no weekday ticked and no calendar range adds nothing to KIKAN.DAT.
            If dataRange = False And timeLinedata.fUseCalender = False Then Continue For

            If timeLinedata.fUseCalender = True Then
                ' Single-day calendar events go to the DAY files written further down, not to
                ' KIKAN.DAT.
                If timeLinedata.startMonth = timeLinedata.endMonth And timeLinedata.startDay = timeLinedata.endDay Then Continue For

                ' Month and day are stored zero-based, hence the +1. The fixed year 2008 is a leap
                ' year, so a 29 February start or end builds a valid DateTime. Comparing the two
                ' dates only finds out whether the range runs forward.
                year = 2008
                dt = New DateTime(year, timeLinedata.startMonth + 1, timeLinedata.startDay + 1)
                dt2 = New DateTime(year, timeLinedata.endMonth + 1, timeLinedata.endDay + 1)

                ts = dt2 - dt
                If ts.TotalDays > 0 Then

                    ' Record layout is 20 title bytes, a 2-byte index, a weekday byte, a zero
                    ' byte, then start month, start day, end month and end day, which is 28 bytes
                    ' in all. The title is cut to 20 Shift-JIS bytes or padded with spaces.
                    bydata = Encoding.GetEncoding("shift_jis").GetBytes(timeLinedata.myTitle)

                    For i As Integer = 0 To 19
                        If i < bydata.Length Then
                            loadData.Add(bydata(i))
                        Else
                            loadData.Add(&H20)
                        End If
                    Next
                    loadData.AddRange(BitConverter.GetBytes(CUShort(bigCnt + 1)).Reverse)

                    ' Weekday mask: week(6) sets bit 0 and week(i) sets bit i+1 for i from 0 to 5.
                    ' For example, week(6) and week(0) give 1 Or 2 = 3.
                    selectData = 0
                    If dataRange = True Then
                        If timeLinedata.week(6) Then selectData = selectData Or &H1
                        For i As Integer = 0 To timeLinedata.week.Length - 2
                            If timeLinedata.week(i) Then selectData = selectData Or &H1 << (i + 1)
                        Next
                    End If

                    loadData.Add(selectData)

                    loadData.Add(&H0)
                    loadData.Add(timeLinedata.startMonth + 1)
                    loadData.Add(timeLinedata.startDay + 1)
                    loadData.Add(timeLinedata.endMonth + 1)
                    loadData.Add(timeLinedata.endDay + 1)

                Else
                    ' A range whose end comes before its start is skipped with a dialog naming the
                    ' event. An equal start and end never reaches this point.
                    If ts.TotalDays < 0 Then
                        Common.showOkDialog("", "イベント[" & timeLinedata.myTitle & "]に設定されている期間の開始日時が" & vbCrLf & "終了日時より後の月日が設定されている為スキップします。")
                    End If
                End If

            End If

        Next


        ' Pads KIKAN.DAT to exactly 1600 bytes. If the records already pass 1600 bytes this loop
        ' does nothing and the file is longer.
        For i As Integer = loadData.Count To 1599
            loadData.Add(CByte(&H0))
        Next

        openBinaryFile(projectPath & "\Setup\KIKAN.DAT", FileMode.Create)

        binaryWriter.Write(loadData.ToArray)

        closeBinaryFile()

        If convertTargetLediocVersion = 0 Then

            ' Version 0 writes one DAY file per single-day calendar event, named DAYmmdd with
            ' 1-based month and day. For example, startMonth 0 and startDay 4 give DAY0105.DAT.
            ' Each file holds a 20-byte title, the 2-byte event index and a 2-byte zero. A later
            ' event on the same date overwrites the earlier file.
            For i As Integer = 0 To EventControl.eventTimeLineList.Count - 1

                timeLinedata = EventControl.eventTimeLineList(i)

                If timeLinedata.fUseCalender = True Then
                    If timeLinedata.startMonth = timeLinedata.endMonth And timeLinedata.startDay = timeLinedata.endDay Then
                        openBinaryFile(projectPath & "\Setup\DAY" & (timeLinedata.startMonth + 1).ToString.PadLeft(2, "0"c) & (timeLinedata.startDay + 1).ToString.PadLeft(2, "0"c) & ".DAT", FileMode.Create)

                        bydata = Encoding.GetEncoding("shift_jis").GetBytes(timeLinedata.myTitle)

                        For j As Integer = 0 To 19
                            If j < bydata.Length Then
                                binaryWriter.Write(bydata(j))
                            Else
                                binaryWriter.Write(CByte(&H20))
                            End If
                        Next

                        binaryWriter.Write(BitConverter.GetBytes(CUShort(i + 1)).Reverse.ToArray)
                        binaryWriter.Write(BitConverter.GetBytes(CUShort(0)).Reverse.ToArray)

                        closeBinaryFile()
                    End If
                End If

            Next

            ' For each weekday, weeklyValue keeps the 1-based index of the last weekly-only event
            ' that ticks that day, and 0 when no event does.
            For i As Integer = 0 To EventControl.eventTimeLineList.Count - 1
                timeLinedata = EventControl.eventTimeLineList(i)
                For j As Integer = 0 To timeLinedata.week.Length - 1
                    If timeLinedata.week(j) = True Then dataRange = True
                Next

                If dataRange = True And timeLinedata.fUseCalender = False Then
                    For j As Integer = 0 To timeLinedata.week.Length - 1
                        If timeLinedata.week(j) = True Then weeklyValue(j) = i + 1
                    Next
                End If
            Next

            openBinaryFile(projectPath & "\Setup\YOUBI.DAT", FileMode.Create)

            ' YOUBI.DAT for version 0 is seven big-endian UShorts, with week(6) first and then
            ' week(0) to week(5), followed by a terminating zero: 16 bytes.
            binaryWriter.Write(BitConverter.GetBytes(weeklyValue(6)).Reverse.ToArray)
            For i As Integer = 0 To weeklyValue.Length - 2
                binaryWriter.Write(BitConverter.GetBytes(CUShort(weeklyValue(i))).Reverse.ToArray)
            Next
            binaryWriter.Write(BitConverter.GetBytes(CUShort(0)).Reverse.ToArray)

            closeBinaryFile()

        Else

            ' Later versions write one DAY file per distinct single-day date. timeLineChannelList
            ' holds the mmdd keys already written, so each date's file is built once, by the first
            ' event that has that date.
            timeLineChannelList = New List(Of String)
            timeLineApplyList = New List(Of Integer)

            For i As Integer = 0 To EventControl.eventTimeLineList.Count - 1

                timeLinedata = EventControl.eventTimeLineList(i)

                If timeLinedata.fUseCalender = True Then
                    If timeLinedata.startMonth = timeLinedata.endMonth And timeLinedata.startDay = timeLinedata.endDay Then

                        timeLineChannelData = (timeLinedata.startMonth + 1).ToString.PadLeft(2, "0"c) & (timeLinedata.startDay + 1).ToString.PadLeft(2, "0"c)
                        If timeLineChannelList.IndexOf(timeLineChannelData) = -1 Then
                            timeLineApplyList.Clear()
                            timeLineApplyList.Add(i)
                            ' Gathers every later calendar event with the same start and end,
                            ' which makes it a single-day event on the same date. Each such event
                            ' is written into the same day file in list order.
                            For j As Integer = i + 1 To EventControl.eventTimeLineList.Count - 1
                                compareData = EventControl.eventTimeLineList(j)
                                If compareData.fUseCalender = False Then Continue For
                                If compareData.startMonth = timeLinedata.startMonth AndAlso compareData.startDay = timeLinedata.startDay AndAlso compareData.endMonth = timeLinedata.endMonth AndAlso compareData.endDay = timeLinedata.endDay Then
                                    If timeLineApplyList.IndexOf(j) = -1 Then timeLineApplyList.Add(j)
                                End If
                            Next

                            loadData.Clear()

                            ' Each entry is 24 bytes: a 20-byte space-padded Shift-JIS title, the
                            ' 2-byte event index and a 2-byte zero.
                            For j As Integer = 0 To timeLineApplyList.Count - 1

                                bydata = Encoding.GetEncoding("shift_jis").GetBytes(EventControl.eventTimeLineList(timeLineApplyList(j)).myTitle)

                                For cnt = 0 To 19
                                    If cnt < bydata.Length Then
                                        loadData.Add(bydata(cnt))
                                    Else
                                        loadData.Add(&H20)
                                    End If
                                Next

                                loadData.AddRange(BitConverter.GetBytes(CUShort(timeLineApplyList(j) + 1)).Reverse.ToArray)
                                loadData.AddRange(BitConverter.GetBytes(CUShort(0)).Reverse.ToArray)

                            Next

                            ' Pads each day file to 2400 bytes, which is room for 100 entries of
                            ' 24 bytes.
                            For cnt = loadData.Count To 2399
                                loadData.Add(CByte(&H0))
                            Next

                            openBinaryFile(projectPath & "\Setup\DAY" & timeLineChannelData & ".DAT", FileMode.Create)

                            binaryWriter.Write(loadData.ToArray)

                            closeBinaryFile()

                            timeLineChannelList.Add(timeLineChannelData)
                        End If

                    End If
                End If

            Next

            loadData.Clear()
            ' Version 1 and later YOUBI.DAT has one mask byte per event in list order, using the
            ' same bit layout as KIKAN.DAT. Calendar events get 0, which keeps the byte position
            ' equal to the event's index.
            For i As Integer = 0 To EventControl.eventTimeLineList.Count - 1

                selectData = &H0
                timeLinedata = EventControl.eventTimeLineList(i)
                If timeLinedata.fUseCalender = False Then

                    If timeLinedata.week(6) Then selectData = selectData Or 1
                    For weekCount As Integer = 0 To 5
                        If timeLinedata.week(weekCount) Then selectData = selectData Or 2 << weekCount
                    Next
                End If
                loadData.Add(selectData)
            Next

            ' Pads YOUBI.DAT to 100 bytes. It grows past that only if the list holds more than 100
            ' events.
            For i As Integer = loadData.Count To 99
                loadData.Add(&H0)
            Next

            openBinaryFile(projectPath & "\Setup\YOUBI.DAT", FileMode.Create)

            binaryWriter.Write(loadData.ToArray)

            closeBinaryFile()

        End If

        openBinaryFile(projectPath & "\Setup\SETUP.DAT", FileMode.Create)

        binaryWriter.Write(SetupWindow.toByteConvert(convertTargetLediocVersion))

        closeBinaryFile()

        If convertTargetLediocVersion >= 1 Then

            openBinaryFile(projectPath & "\Setup\AREA.CNF", FileMode.Create)
            binaryWriter.Write(SetupWindow.toByteConvertArea)
            closeBinaryFile()

        End If

        If convertTargetLediocVersion >= 2 Then


            openBinaryFile(projectPath & "\Version\VERSION.DAT", FileMode.Create)

            Dim versionString As String
            Dim conVersion() As String
            Dim selectZeroVersion As Boolean
            Dim versionAddStr As String
            Dim versionValue As Integer

            ' Turns a version string into bytes. The dotted numbers come before any "(". The
            ' character after the first "(" gives one more byte: its digit value, or else its
            ' UTF-16 code. Without parentheses a 0 byte is added. For example, "1.5.0" gives
            ' 1,5,0,0 and "2.1(b)" gives 2,1,98.
            versionString = LediocVersionTables(convertTargetLediocVersion)
            selectZeroVersion = versionString.IndexOf("("c) > -1

            If selectZeroVersion Then
                conVersion = versionString.Substring(0, versionString.LastIndexOf("("c)).Split("."c)
            Else
                conVersion = versionString.Split("."c)
            End If

            loadData.Clear()

            For i As Integer = 0 To conVersion.Count - 1
                ' Each parsed part is narrowed to a Byte on Add, so a part above 255 throws an
                ' OverflowException.
                loadData.Add(Integer.Parse(conVersion(i)))
            Next

            If selectZeroVersion Then
                versionAddStr = versionString.Substring(versionString.IndexOf("("c) + 1, 1)
                If Integer.TryParse(versionAddStr, versionValue) Then
                    loadData.Add(versionValue)
                Else
                    loadData.Add(CByte(AscW(versionAddStr.ToCharArray()(0))))
                End If

            Else
                loadData.Add(&H0)
            End If

            binaryWriter.Write(loadData.ToArray)

            closeBinaryFile()

        End If

    End Sub

    ''' <summary>
    ''' Refits the patch canvas panel whenever the form changes size.
    ''' </summary>
    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        resizePatchCanvasPanel()

    End Sub

    ''' <summary>
    ''' Clicking the canvas moves focus to the base panel, the same as clicking the panel itself.
    ''' </summary>
    Private Sub programTimeLineCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles programTimeLineCanvas.MouseDown

        timeLineBasePanel.Select()

    End Sub

    Private Sub timeLineBasePanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles timeLineBasePanel.MouseDown
        timeLineBasePanel.Select()

    End Sub

    ''' <summary>
    ''' Redraws the program view after each wheel turn over the canvas or the base panel.
    ''' </summary>
    Private Sub programTimeLineCanvas_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles programTimeLineCanvas.MouseWheel

        refreshProgramView()

    End Sub

    Private Sub timeLineBasePanel_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles timeLineBasePanel.MouseWheel
        refreshProgramView()

    End Sub

    ''' <summary>
    ''' Does nothing until loadComp is set, since the timeline lists may not exist yet. After that
    ''' it resizes the list, marks each event timeline's contents for redrawing, and refits the
    ''' patch panel.
    ''' </summary>
    Private Sub programTimeLineCanvas_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles programTimeLineCanvas.Resize

        If loadComp = False Then Exit Sub

        updateProgramTimeLineListSize()

        For i As Integer = 0 To EventControl.eventTimeLineList.Count - 1
            EventControl.eventTimeLineList(i).updateContentsDrawFlag()
            EventControl.eventTimeLineList(i).refreshView()

        Next

        resizePatchCanvasPanel()

    End Sub

    ''' <summary>
    ''' Joins the first two dotted parts into one number: "1.23" gives 123. Fewer than two parts
    ''' raises an index error.
    ''' </summary>
    Private Function getProjectVersionNum() As Integer

        Dim versionParts() As String

        versionParts = projectVersion.Split("."c)

        Return Integer.Parse(versionParts(0) & versionParts(1))

    End Function

    ''' <summary>
    ''' Clears the DMX address of the clicked fixture, or of every member of its group when one is
    ''' grabbed. Before the change it records the undo triple (arrayIndex, old addrIndex, -1) for
    ''' each fixture, which runSetAddrFixtureObjectUnRedoCommand reads back. The deselect by setting
    ''' -1 keeps a second delete from acting on the same object.
    ''' </summary>
    Private Sub runPatchDeleteCommand()

        If canvasClickObjectArrayIndex = -1 Then Exit Sub

        Dim unRedoObj As New UnRedoObject

        unRedoObj.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR

        If grabGroupingFixtureIndex <> -1 Then
            For i As Integer = 0 To setupCanvasGroupingObjects(grabGroupingFixtureIndex).Count - 1
                Dim memberIndex As Integer = setupCanvasGroupingObjects(grabGroupingFixtureIndex)(i)
                unRedoObj.objectBuffer.Add(setupCanvasObjects(memberIndex))
                unRedoObj.parameterBuffer.Add(setupCanvasObjects(memberIndex).arrayIndex)
                unRedoObj.parameterBuffer.Add(setupCanvasObjects(memberIndex).addrIndex)
                unRedoObj.parameterBuffer.Add(-1)
            Next
        Else
            unRedoObj.objectBuffer.Add(setupCanvasObjects(canvasClickObjectArrayIndex))

            unRedoObj.parameterBuffer.Add(setupCanvasObjects(canvasClickObjectArrayIndex).arrayIndex)
            unRedoObj.parameterBuffer.Add(setupCanvasObjects(canvasClickObjectArrayIndex).addrIndex)
            unRedoObj.parameterBuffer.Add(-1)
        End If

        addUndoObject(unRedoObj)

        If grabGroupingFixtureIndex <> -1 Then
            For i As Integer = 0 To setupCanvasGroupingObjects(grabGroupingFixtureIndex).Count - 1
                setupCanvasObjects(setupCanvasGroupingObjects(grabGroupingFixtureIndex)(i)).addrIndex = -1
            Next
        Else
            setupCanvasObjects(canvasClickObjectArrayIndex).addrIndex = -1
        End If

        canvasClickObjectArrayIndex = -1

        updateAddrMapData()

        refreshPatchView()

    End Sub

    ''' <summary>
    ''' Deletes every range-selected setup object, working from the end of the list. It then clears
    ''' both selection lists, which are kept in step, and refreshes the count label and the view.
    ''' </summary>
    Private Sub runSetupDeleteCommand()

        For i As Integer = rangeSetupObjects.Count - 1 To 0 Step -1
            deleteSetupCanvasObject(rangeSetupObjects(i))
        Next

        rangeSetupObjects.Clear()
        rangeSetupObjectBeforeCoords.Clear()

        updateSetupFixtureNumLabel()
        refreshSetupView()

    End Sub

    ''' <summary>
    ''' While an effect is grabbed and the cursor is inside that timeline's graph panel, turns the
    ''' cursor's x into a frame index. Anything left of half a step is 0, and otherwise x / ms_width
    ''' is rounded by CInt, which rounds halves to even. With ms_width 10: x 14 gives 1, x 15 gives
    ''' 2, and x 25 gives 2.
    ''' </summary>
    Private Sub updateIndexOfTimeLine(ByVal listIndex As Integer)

        If listIndex = -1 Then Exit Sub

        Dim p As Panel
        Dim p2 As Point
        Dim d As Rectangle

        p = groupProgramTimeLineList(listIndex).graphAreaPanel
        p2 = p.PointToClient(Cursor.Position)
        d = New Rectangle(0, 0, p.Width, p.Height)

        If isGrabEffect = True AndAlso d.Contains(p2) Then

            Dim m_w, h_w As Double
            m_w = ms_width
            h_w = m_w / 2
            If p2.X < h_w Then
                indexOfTimeLine = 0
            Else
                indexOfTimeLine = CInt(p2.X / m_w)
            End If

            activeTimelineLabel.Text = Common.timeCodeIntegerToString(indexOfTimeLine, time_punc, "H:m:s:f", False)

            groupProgramTimeLineList(indexOfTimeLineList).refreshView()
        End If


    End Sub


    ''' <summary>
    ''' Sets indexOfTimeLineList to the first timeline whose graph panel contains the cursor, or to
    ''' -1 when none does.
    ''' </summary>
    Public Sub updateIndexOfTimeLineList()

        indexOfTimeLineList = -1

        Dim p As Panel
        Dim p2 As Point
        Dim d As Rectangle

        For i As Integer = 0 To groupProgramTimeLineList.Count - 1
            p = groupProgramTimeLineList(i).graphAreaPanel
            d = New Rectangle(0, 0, p.Width, p.Height)
            p2 = p.PointToClient(Cursor.Position)
            If d.Contains(p2) Then
                indexOfTimeLineList = i
                Exit For
            End If
        Next

    End Sub

    Public Sub setObjectProperty(ByVal obj As Object, ByVal timeline As ProgramTimeLine, ByVal id As Integer)


    End Sub

    Public Sub clearObjectProperty()

    End Sub

    ''' <summary>
    ''' Finds the group whose first colour object has the earliest StartTime. Starting the minimum
    ''' at timeline_len leaves out objects starting at or after it, and the strict comparison lets
    ''' the lower group win a tie. For group type 5 the colour is rebuilt from the red channel
    ''' through Common.getColorFromLavel. With no candidate the result is black.
    ''' </summary>
    Public Function getProgramTimelineFirstColor(ByVal index As Integer) As Color

        Dim dataMinimum As Integer = timeline_len
        Dim group As Integer = -1

        For i As Integer = 0 To programTimeLineListBase(index).Count - 1

            If programTimeLineListBase(index)(i).colorObjectList.Count > 0 Then
                If dataMinimum > programTimeLineListBase(index)(i).colorObjectList(0).StartTime Then
                    group = i
                    dataMinimum = programTimeLineListBase(index)(i).colorObjectList(0).StartTime
                End If
            End If

        Next

        If group > -1 Then
            If groupList(group).groupType = 5 Then
                Return Common.getColorFromLavel(Common.getUmberColor, programTimeLineListBase(index)(group).colorObjectList(0).BaseColor.R)
            Else
                Return programTimeLineListBase(index)(group).colorObjectList(0).BaseColor
            End If
        Else
            Return Color.Black
        End If

    End Function

    ''' <summary>
    ''' Runs the newest undo entry, takes the inverse it returns, and pushes that inverse onto
    ''' redoList. fRunUnRedo stays True during the run, and timeline selections are cleared first.
    ''' An entry whose type matches no case puts an empty UnRedoObject on the redo list.
    ''' </summary>
    Public Sub runUndo()

        Dim unredoObj, retUnredoObj As UnRedoObject

        unredoObj = undoList.Item(undoList.Count - 1)

        retUnredoObj = New UnRedoObject

        fRunUnRedo = True

        For i As Integer = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(i).selectObjectId = -1
            groupProgramTimeLineList(i).clearRangeSelectInfo()
        Next

        clearObjectProperty()

        Select Case unredoObj.controlType

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_SET
                retUnredoObj = runSetFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_REMOVE
                retUnredoObj = runRemoveFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_MOVE
                retUnredoObj = runMoveFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_COLOR_OFFSET
                retUnredoObj = runSetOffsetFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR
                retUnredoObj = runSetAddrFixtureObjectUnRedoCommand(unredoObj)

        End Select

        undoList.Remove(unredoObj)
        redoList.Add(retUnredoObj)

        fRunUnRedo = False

    End Sub

    ''' <summary>
    ''' The mirror of runUndo: takes the newest redo entry, runs it, and pushes the returned inverse
    ''' back onto undoList.
    ''' </summary>
    Public Sub runRedo()

        Dim unredoObj, retUnredoObj As UnRedoObject

        unredoObj = redoList.Item(redoList.Count - 1)

        retUnredoObj = New UnRedoObject

        fRunUnRedo = True

        For i As Integer = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(i).selectObjectId = -1
            groupProgramTimeLineList(i).clearRangeSelectInfo()
        Next

        clearObjectProperty()

        Select Case unredoObj.controlType

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_SET
                retUnredoObj = runSetFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_REMOVE
                retUnredoObj = runRemoveFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_MOVE
                retUnredoObj = runMoveFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_COLOR_OFFSET
                retUnredoObj = runSetOffsetFixtureObjectUnRedoCommand(unredoObj)

            Case MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR
                retUnredoObj = runSetAddrFixtureObjectUnRedoCommand(unredoObj)

        End Select

        redoList.RemoveAt(redoList.Count - 1)
        undoList.Add(retUnredoObj)

        fRunUnRedo = False

    End Sub

    ''' <summary>
    ''' Keeps at most 30 undo steps and drops the oldest first. Any new action empties the redo
    ''' list, because redo entries only apply to the state they were made from.
    ''' </summary>
    Public Sub addUndoObject(ByVal obj As UnRedoObject)

        undoList.Add(obj)

        If undoList.Count > 30 Then undoList.RemoveAt(0)

        redoList.Clear()

    End Sub

    Public Function canUndo() As Boolean

        Return undoList.Count > 0

    End Function

    Public Function canRedo() As Boolean

        Return redoList.Count > 0

    End Function

    ''' <summary>
    ''' Undoing a placement deletes the stored objects. The function returns a FIXTURE_REMOVE entry
    ''' with the same buffers, so running that entry adds them back.
    ''' </summary>
    Public Function runSetFixtureObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject

        Dim unRedoBefore As New UnRedoObject

        unRedoBefore.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_REMOVE
        unRedoBefore.objectBuffer.AddRange(unredoObj.objectBuffer)
        unRedoBefore.parameterBuffer.AddRange(unredoObj.parameterBuffer)

        For i As Integer = 0 To unredoObj.objectBuffer.Count - 1
            deleteSetupCanvasObject(CType(unRedoBefore.objectBuffer(i), setupObject))
        Next

        startFixtureSimulate()

        refreshView()

        Return unRedoBefore

    End Function

    ''' <summary>
    ''' Re-adds the stored objects at the end of setupCanvasObjects, growing both simulation colour
    ''' lists by one entry each (White and 0) so they stay the same length. It returns a FIXTURE_SET
    ''' entry that deletes them again.
    ''' </summary>
    Public Function runRemoveFixtureObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject

        Dim unRedoBefore As New UnRedoObject

        unRedoBefore.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_SET
        unRedoBefore.objectBuffer.AddRange(unredoObj.objectBuffer)
        unRedoBefore.parameterBuffer.AddRange(unredoObj.parameterBuffer)

        For i As Integer = 0 To unredoObj.objectBuffer.Count - 1

            setupCanvasObjects.Add(CType(unredoObj.objectBuffer(i), setupObject))
            fixtureSimulateFillColorList.Add(Color.White)
            fixtureSimulateFillColorAnotherList.Add(0)

        Next

        startFixtureSimulate()

        updateAddrMapData()

        refreshView()

        Return unRedoBefore

    End Function

    ''' <summary>
    ''' parameterBuffer holds five values per object: index, x to apply, other x, y to apply, other
    ''' y. The function applies the first pair and returns the quintuple with each pair swapped, so
    ''' the next run moves the object back.
    ''' </summary>
    Public Function runMoveFixtureObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject

        Dim unRedoBefore As New UnRedoObject

        Dim bx, by, ax, ay As Integer
        Dim index As Integer
        Dim CntStart, CntObj As Integer

        CntStart = 0

        unRedoBefore.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_MOVE
        unRedoBefore.objectBuffer.AddRange(unredoObj.objectBuffer)

        For i As Integer = 0 To unredoObj.objectBuffer.Count - 1

            index = unredoObj.parameterBuffer(CntStart + 0)
            ax = unredoObj.parameterBuffer(CntStart + 1)
            bx = unredoObj.parameterBuffer(CntStart + 2)
            ay = unredoObj.parameterBuffer(CntStart + 3)
            by = unredoObj.parameterBuffer(CntStart + 4)
            CntStart += 5

            unRedoBefore.parameterBuffer.Add(index)
            unRedoBefore.parameterBuffer.Add(bx)
            unRedoBefore.parameterBuffer.Add(ax)
            unRedoBefore.parameterBuffer.Add(by)
            unRedoBefore.parameterBuffer.Add(ay)

            setupCanvasObjects(index).x = ax
            setupCanvasObjects(index).y = ay

        Next

        refreshSetupView()

        Return unRedoBefore

    End Function

    ''' <summary>
    ''' parameterBuffer holds triples of index, the ARGB colour to apply, and the other colour. The
    ''' returned entry swaps the two colours so undo and redo alternate between them.
    ''' </summary>
    Public Function runSetOffsetFixtureObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject

        Dim unRedoBefore As New UnRedoObject

        Dim bx As Integer
        Dim sc As Integer
        Dim index As Integer

        Dim CntStart As Integer

        unRedoBefore.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_COLOR_OFFSET
        unRedoBefore.objectBuffer.AddRange(unredoObj.objectBuffer)

        CntStart = 0
        For i As Integer = 0 To unredoObj.objectBuffer.Count - 1

            index = unredoObj.parameterBuffer(CntStart + 0)
            bx = unredoObj.parameterBuffer(CntStart + 1)
            sc = unredoObj.parameterBuffer(CntStart + 2)
            CntStart += 3

            unRedoBefore.parameterBuffer.Add(index)
            unRedoBefore.parameterBuffer.Add(sc)
            unRedoBefore.parameterBuffer.Add(bx)

            setupCanvasObjects(index).colorOffset = Color.FromArgb(bx)
        Next

        refreshView()

        Return unRedoBefore

    End Function


    ''' <summary>
    ''' Triples of index, address to apply, and other address. The function sets addrIndex, swaps
    ''' the two values for the returned entry, and rebuilds the address map. For a triple written by
    ''' runPatchDeleteCommand, undo restores the old address, and redo then sets it back to -1.
    ''' </summary>
    Public Function runSetAddrFixtureObjectUnRedoCommand(ByVal unredoObj As UnRedoObject) As UnRedoObject

        Dim unRedoBefore As New UnRedoObject

        Dim bx As Integer
        Dim sc As Integer
        Dim index As Integer

        Dim CntStart As Integer

        unRedoBefore.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR
        unRedoBefore.objectBuffer.AddRange(unredoObj.objectBuffer)

        CntStart = 0
        For i As Integer = 0 To unredoObj.objectBuffer.Count - 1

            index = unredoObj.parameterBuffer(CntStart + 0)
            bx = unredoObj.parameterBuffer(CntStart + 1)
            sc = unredoObj.parameterBuffer(CntStart + 2)
            CntStart += 3

            unRedoBefore.parameterBuffer.Add(index)
            unRedoBefore.parameterBuffer.Add(sc)
            unRedoBefore.parameterBuffer.Add(bx)

            setupCanvasObjects(index).addrIndex = bx
        Next

        updateAddrMapData()

        refreshView()

        Return unRedoBefore

    End Function

    ''' <summary>
    ''' Returns the position of the first user effect of the given type whose base colour equals
    ''' col, or -1 if no effect matches.
    ''' </summary>
    Private Function indexOfUserEffectBaseColor(ByVal type As Integer, ByVal col As Color) As Integer

        Dim tmp As Object

        For i As Integer = 0 To userEffectList(type).Count - 1
            tmp = userEffectList(type)(i).BaseColor
            If CType(tmp, Color) = col Then Return i
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Appends the text and a newline to the debug file in the application folder, encoded as
    ''' Shift-JIS. The file is created first if it does not exist.
    ''' </summary>
    Public Sub writeDebugCode(ByVal str As String)

        Dim writer As StreamWriter

        If System.IO.File.Exists(Common.GetAppPath() & "\" & debugFile) = False Then
            Using System.IO.File.Create(Common.GetAppPath() & "\" & debugFile)
            End Using
        End If

        writer = New StreamWriter(Common.GetAppPath() & "\" & debugFile, True, Encoding.GetEncoding("shift_jis"))

        writer.Write(str & Environment.NewLine)

        writer.Close()

    End Sub

End Class
