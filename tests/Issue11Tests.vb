Imports System.Reflection

' Issue 11: jobs that stopped under Mono, driven from the program's start through its own controls.
Public Class Issue11Tests

    Private Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ' Raises a control's event the way Windows Forms does, through its protected On... method.
    Private Shared Sub Raise(c As Control, onName As String, e As EventArgs)
        GetType(Control).GetMethod(onName, FLAGS).Invoke(c, {e})
    End Sub

    ' Clicks a cell, types text into it and presses Enter, as the user does.
    Private Shared Sub Type(grid As DataGridView, row As Integer, text As String)
        grid.CurrentCell = grid(1, row)
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub

    ' Clicks a menu item as the user does, its menu opened first (that sets what is enabled).
    Private Shared Sub Choose(main As MainForm, menu As String, item As String)
        GetType(ToolStripDropDownItem).GetMethod("OnDropDownOpened", FLAGS).Invoke(Member(main, menu), {EventArgs.Empty})
        DirectCast(Member(main, item), ToolStripMenuItem).PerformClick()
    End Sub

    <Fact>
    Public Sub LibraryItemDraggedOntoTheCanvasIsPlacedWhereDropped()
        Using main = LoadedMain()
            Dim item As SetupLibraryItem = Member(main, "setupLibraryItems")(0)
            Dim canvas As Control = Member(main, "setupCanvas")
            Dim press As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)
            ' The press captures the mouse for the item's window: the moves and the release reach
            ' the item only while that window lives (Mono drops the capture with it).
            Dim window = item.Handle
            Raise(item, "OnMouseDown", press)
            Assert.Equal(window, item.Handle)
            Cursor.Position = canvas.PointToScreen(New Point(60, 40))
            Raise(item, "OnMouseUp", press)

            Dim placed = Assert.Single(main.setupCanvasObjects)
            Dim scale As Double = Member(main, "setupDrawingScale")
            Assert.Equal({0, CInt(60 / scale), CInt(40 / scale)}, {placed.itemId, placed.x, placed.y})
        End Using
    End Sub

    <Fact>
    Public Sub AutoPatchButtonTurnsOnThenOff()
        Using main = LoadedMain()
            Dim button As Object = Member(main, "setupAutoMapButton")
            Raise(button, "OnClick", EventArgs.Empty)
            Assert.True(button.Checked)
            Raise(button, "OnClick", EventArgs.Empty)
            Assert.False(button.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub NewGroupFromTheGroupTabLeavesItsRowTheActiveGroup()
        Using main = LoadedMain()
            DirectCast(Member(main, "MainCtrlTab"), TabControl).SelectedIndex = 2
            DirectCast(Member(main, "AddGroupButton"), Button).PerformClick()

            ' The canvas paints the active group's fixtures: it must be the current row's group.
            Assert.Equal(2, main.groupList.Count)
            Assert.Equal(DirectCast(Member(main, "GroupDataGridView"), DataGridView).CurrentCell.RowIndex, main.activeGroup)
        End Using
    End Sub

    <Fact>
    Public Sub WavePropertyGridPaintsAndTakesAnEditAfterTheEditorOpens()
        Using main = LoadedMain()
            ' The starting group has no fixture: it is given the type an RGB fixture gives it.
            main.groupList(0).groupType = 0
            Dim timeline = main.groupProgramTimeLineList(0)
            Dim wave As New WaveEffect(0, 500)
            timeline.colorObjectList.Add(wave)
            Using editor As New ProgramTimeLineSetting(main, main.activeProgramIndex, timeline)
                editor.Show()
                ' Every property grid that shows paints (Mono paints the covered ones too).
                Dim grids = DirectCast(Member(editor, "objectProperty"), Control).Controls.Cast(Of Control).Select(Function(c) DirectCast(Member(c, "DataGridView"), DataGridView))
                Dim paint As Action = Sub()
                                          For Each grid In grids.Where(Function(g) g.Visible)
                                              grid.DrawToBitmap(New Bitmap(grid.Width, grid.Height), grid.ClientRectangle)
                                          Next
                                      End Sub
                paint()
                ' As a click on the wave in the editor's timeline does.
                editor.setObjectProperty(wave, Member(editor, "programTimeLine"), 0)
                paint()
                Type(Member(Member(editor, "WaveEffectPropertyControl"), "DataGridView"), 6, "2.5")
                Assert.Equal(2.5F, wave.MoveSpeed)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RdmScheduleStartTimeTypedMovesTheCommand()
        Using main = LoadedMain()
            Dim schedules As RdmControl = Member(main, "RdmControl")
            Dim schedule = schedules.eventTimeLineList(0)
            Dim command As New RdmEventObject(0, 100, "", 0)
            schedule.eventObjectList.Add(command)
            Using window As New RdmEventTimeLineSetting(main, schedules, schedule)
                window.Show()
                ' As a click on the command in the window's timeline does.
                window.setObjectProperty(command, 0)
                Type(Member(Member(window, "EventObjectPropertyControl"), "DataGridView"), RdmEventObjectPropertyControl.CELLS.START_TIME, "5")
                Assert.Equal(5 * window.time_punc, command.StartTime)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SendProjectStoresEachRdmScheduleUnderItsOwnNumber()
        Dim dir = Path.Combine(Path.GetTempPath(), "issue11_" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("LEDCONTROLLER_STUB_DIR", Path.Combine(dir, "controller"))
        Try
            Using main = LoadedMain()
                ' The program's port check finds the stand-in controller over USB.
                Dim limit = DateTime.Now.AddSeconds(30)
                While Not main.myDeviceDetected AndAlso DateTime.Now < limit
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
                ' File > New: the project "show" in dir.
                Dim timer As New Timer With {.Interval = 20}
                AddHandler timer.Tick, Sub()
                                           For Each f In Application.OpenForms.OfType(Of CreateProjectWindow)
                                               f.setProjectName("show")
                                               DirectCast(Member(f, "saveDirectoryPath"), TextBox).Text = Path.Combine(dir, "show")
                                           Next
                                       End Sub
                timer.Start()
                AnswerDialogs(Sub() Choose(main, "ToolStripMenuItem_File", "ToolStripMenuItem_File_New"))
                timer.Dispose()
                ' Four RDM schedules, told apart by their titles.
                Dim schedules As RdmControl = Member(main, "RdmControl")
                For i = 1 To 3
                    Raise(Member(schedules, "AddEventButton"), "OnClick", EventArgs.Empty)
                Next
                For i = 0 To 3
                    schedules.eventTimeLineList(i).myTitle = "S" & (i + 1)
                Next

                Dim worker As ComponentModel.BackgroundWorker = Member(main, "SendProjectBackgroundWorker")
                Dim seen = AnswerDialogs(Sub()
                                             Choose(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_SendProject")
                                             limit = DateTime.Now.AddSeconds(120)
                                             While worker.IsBusy AndAlso DateTime.Now < limit
                                                 Application.DoEvents()
                                                 Threading.Thread.Sleep(10)
                                             End While
                                         End Sub)

                Assert.Contains("送信処理が完了しました。", seen.Last())
                For i = 1 To 4
                    Assert.Equal(File.ReadAllBytes(Path.Combine(dir, "show", "RDM", "RDM_SCHEDULE00" & i & ".DAT")),
                                 File.ReadAllBytes(Path.Combine(dir, "controller", "project", "CES_" & i & ".bin")))
                Next
            End Using
        Finally
            Environment.SetEnvironmentVariable("LEDCONTROLLER_STUB_DIR", Nothing)
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
