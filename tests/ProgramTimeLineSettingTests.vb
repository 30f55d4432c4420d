' The pattern editor (ProgramTimeLineSetting), opened by double-clicking the group's ring as on the
' Pattern tab: objects dropped from its palettes, the UW palette, the property grids and the undo and
' redo of property changes, each reached as the user reaches them.
Public Class ProgramTimeLineSettingTests

    ''' <summary>
    ''' Runs action; each modal window it opens other than the editor is handed to answer, if given,
    ''' then closed with OK. Returns their titles.
    ''' </summary>
    Private Shared Function Answering(action As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        AnswerDialogs(action, answer:=Function(f)
                                          ' Hidden forms and the editor itself are skipped, so the
                                          ' editor is never answered or closed here.
                                          If Not f.Visible OrElse TypeOf f Is ProgramTimeLineSetting Then Return False
                                          seen.Add(f.Text)
                                          If answer IsNot Nothing Then answer(f)
                                          Return True
                                      End Function)
        Return seen
    End Function

    ''' <summary>
    ''' Makes a group of one fixture of the setup library's type itemId holding objects (and the
    ''' group type's user colours), double-clicks its ring as on the Pattern tab and runs body in
    ''' the pattern editor that opens.
    ''' </summary>
    Private Shared Sub InEditor(itemId As Integer, objects As Object(), body As Action(Of ProgramTimeLineSetting), ParamArray userColours() As Object)
        Using main = LoadedMain()
            ' The fixture takes the next canvas position as its arrayIndex and address index 0.
            Dim o As New setupObject With {.itemId = itemId, .arrayIndex = main.setupCanvasObjects.Count, .addrIndex = 0}
            main.setupCanvasObjects.Add(o)
            ' One simulation fill entry of each kind is added for the new fixture, in step with
            ' setupCanvasObjects.
            main.fixtureSimulateFillColorList.Add(Color.White)
            main.fixtureSimulateFillColorAnotherList.Add(0)
            Assert.True(main.addNewGroupObject(main.groupList.Count + 1, New List(Of setupObject) From {o}, "G"))
            ' The new group is the last in groupList, and its index is used for the program and
            ' its ring.
            Dim g As Integer = main.groupList.Count - 1
            main.addProgramByNewGroup(g)
            ' The objects go into the active program's timeline for this group, before the view is
            ' refreshed below.
            main.programTimeLineListBase(main.activeProgramIndex)(g).colorObjectList.AddRange(objects)
            main.userEffectList(main.groupList(g).groupType).AddRange(userColours)
            ' changeActiveProgram is called with the active index as both arguments, after the
            ' objects and user colours are in place.
            CallPrivate(main, "changeActiveProgram", main.activeProgramIndex, main.activeProgramIndex)

            Dim failure As Exception = Nothing
            Dim opened As Boolean = False
            Dim idle As EventHandler = Nothing
            ' The body runs from Application.Idle once the editor is visible. The handler removes
            ' itself first, so the body runs only once.
            idle = Sub()
                       Dim ed = Application.OpenForms.OfType(Of ProgramTimeLineSetting).FirstOrDefault()
                       If ed Is Nothing OrElse Not ed.Visible Then Return
                       RemoveHandler Application.Idle, idle
                       opened = True
                       Try
                           body(ed)
                       Catch ex As Exception
                           failure = ex
                       End Try
                       ' Closing the editor lets the double-click call below return.
                       ed.Close()
                   End Sub
            ' A message box that comes instead of the editor fails the test rather than hanging it.
            Dim guard As New Timer With {.Interval = 50}
            AddHandler guard.Tick, Sub()
                                       ' The forms are copied with ToList because cancelling a
                                       ' form can change OpenForms while it is being read. The
                                       ' guard acts only before the editor has opened.
                                       For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso Not opened AndAlso Not TypeOf x Is ProgramTimeLineSetting).ToList()
                                           failure = New Exception(f.Text & " " & String.Join(" ", Texts(f)))
                                           f.DialogResult = DialogResult.Cancel
                                       Next
                                   End Sub
            AddHandler Application.Idle, idle
            guard.Start()
            Try
                ' The last argument, 2, makes this a double-click on the group's ring, which is
                ' how the Pattern tab opens the editor.
                Mouse(Member(main.groupProgramTimeLineList(g), "graphAreaPanel"), "OnMouseDown", 10, 10, 2)
            Finally
                ' The handlers are removed in Finally, so a failed open leaves nothing running for
                ' later tests.
                RemoveHandler Application.Idle, idle
                guard.Dispose()
            End Try
            ' If this is False, the editor never became visible.
            Assert.True(opened)
            ' The body's failure is wrapped, with the original kept as the inner exception.
            If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        End Using
    End Sub

    ''' <summary>Clicks the editor's ring just right of its top, where time 0 is, selecting the object there.</summary>
    Private Shared Sub Pick(ed As ProgramTimeLineSetting)
        Dim ring As ProgramTimeLine = Member(ed, "programTimeLine")
        Dim area As Control = Member(ring, "graphAreaPanel")
        For Each e In {"OnMouseMove", "OnMouseDown", "OnMouseUp"}
            ' Move, down and up at the same point make up a full click. Width \ 2 + 3 lands just
            ' past the ring's top centre, and Height \ 8 lands on the ring near its top.
            Mouse(area, e, area.Width \ 2 + 3, area.Height \ 8)
        Next
    End Sub

    ''' <summary>Types value into row of the named property control's grid and ends the edit.</summary>
    Private Shared Sub Edit(ed As ProgramTimeLineSetting, control As String, row As Integer, value As String)
        Dim grid As DataGridView = Member(Member(ed, control), "DataGridView")
        ' Column 1 is the value column of the property grid.
        grid.CurrentCell = grid(1, row)
        ' Mono raises CellEnter before the selection reaches the cell; raised again, the grid reads
        ' the row as on Windows.
        Raise(grid, "OnCellEnter", New DataGridViewCellEventArgs(1, row))
        ' The value is set directly, then CellEndEdit is raised, so the grid handles it as a
        ' finished edit.
        grid(1, row).Value = value
        Raise(grid, "OnCellEndEdit", New DataGridViewCellEventArgs(1, row))
    End Sub

    ''' <summary>Types value into row of the named property control's grid and presses Enter, through the grid's own key handling.</summary>
    Private Shared Function EditWithEnter(ed As ProgramTimeLineSetting, control As String, row As Integer, value As String) As DataGridView
        Dim grid As DataGridView = Member(Member(ed, control), "DataGridView")
        ' Type goes through the grid's own key handling. DoEvents then runs whatever that posted.
        Type(grid, row, value)
        Application.DoEvents()
        ' Confirming with Enter must leave the editor open.
        Assert.True(ed.Visible)
        Return grid
    End Function

    ' Ctrl+Z and Ctrl+Y in the editor.
    Private Shared Sub Undo(ed As ProgramTimeLineSetting)
        ' Ctrl+Z and Ctrl+Y are raised on the editor form itself, not on a grid.
        Raise(ed, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Z))
    End Sub
    Private Shared Sub Redo(ed As ProgramTimeLineSetting)
        Raise(ed, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Y))
    End Sub

    <Fact>
    Public Sub SwitchOnDraggedOntoAnSwRingPlacesAWhiteSwitch()
        InEditor(3, {}, Sub(ed)
                            Dim panel As Control = Member(ed, "simpleColorEffectSelectPanel")
                            Dim ring As ProgramTimeLine = Member(ed, "programTimeLine")
                            Dim area As Control = Member(ring, "graphAreaPanel")
                            ' ON is the switch palette's first cell, dropped on the ring.
                            Mouse(panel, "OnMouseDown", 70, 50)
                            Cursor.Position = area.PointToScreen(New Point(area.Width \ 2, area.Height \ 8))
                            Mouse(panel, "OnMouseMove", 70, 50)
                            Mouse(panel, "OnMouseUp", 70, 50)

                            Dim placed As SimpleColorEffect = ring.colorObjectList.Single()
                            ' The placed switch is ON: Another is 255 and the base colour is
                            ' white.
                            Assert.Equal({255, Color.White.ToArgb()}, {placed.Another, placed.BaseColor.ToArgb()})
                            ' Switched OFF in its property grid, then undone.
                            Pick(ed)
                            ' Row 4 of the switch grid holds the ON/OFF value. OFF turns the base
                            ' colour black.
                            Edit(ed, "SwitchEffectPropertyControl", 4, "OFF")
                            Assert.Equal(Color.Black.ToArgb(), placed.BaseColor.ToArgb())
                            Undo(ed)
                            Assert.Equal(Color.White.ToArgb(), placed.BaseColor.ToArgb())
                        End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAUwSegmentOpensTheUwPalette()
        Dim segment As New SimpleColorEffect(0, 1000) With {.BaseColor = Color.FromArgb(100, 50, 0)}
        InEditor(7, {segment}, Sub(ed)
                                   Pick(ed)
                                   Dim area As Control = Member(Member(ed, "programTimeLine"), "graphAreaPanel")
                                   ' The double-click on the selected UW segment is answered with
                                   ' OK and no change. Exactly one dialog, the UW palette, is
                                   ' expected.
                                   Dim seen = Answering(Sub() Raise(area, "OnDoubleClick", EventArgs.Empty))

                                   Assert.Equal({"UWカラーパレット"}, seen)
                                   ' Closing the palette unchanged leaves the segment's colour as
                                   ' it was.
                                   Assert.Equal(Color.FromArgb(100, 50, 0).ToArgb(), segment.BaseColor.ToArgb())
                               End Sub)
    End Sub

    <Fact>
    Public Sub WaveSpeedChangeIsUndoneAndRedoneExactly()
        Dim wave As New WaveEffect(0, 1000)
        InEditor(0, {wave}, Sub(ed)
                                Pick(ed)
                                ' Row 6 of the wave grid is the move speed.
                                Edit(ed, "WaveEffectPropertyControl", 6, "2.5")
                                Undo(ed)
                                ' 0.1 is the speed a new WaveEffect starts with, so undo must
                                ' restore it exactly.
                                Assert.Equal(0.1F, wave.MoveSpeed)
                                Redo(ed)
                                Assert.Equal(2.5F, wave.MoveSpeed)
                            End Sub)
    End Sub

    <Fact>
    Public Sub RandomFixtureCountChangeIsUndoneAndRedone()
        Dim random As New RandomEffect(0, 1000)
        InEditor(0, {random}, Sub(ed)
                                  Pick(ed)
                                  ' Row 5 of the random grid is the fixture count, which starts at
                                  ' 1.
                                  Edit(ed, "RandomEffectPropertyControl", 5, "4")
                                  Undo(ed)
                                  Assert.Equal(1, random.FixtureNum)
                                  Redo(ed)
                                  Assert.Equal(4, random.FixtureNum)
                              End Sub)
    End Sub

    <Fact>
    Public Sub ChaseColourCountChangeIsUndoneAndRedone()
        Dim chase As New ChaseEffect(0, 1000)
        InEditor(0, {chase}, Sub(ed)
                                 Pick(ed)
                                 ' Row 8 of the chase grid is the colour count.
                                 Dim grid = EditWithEnter(ed, "ChaseEffectPropertyControl", 8, "3")
                                 ' The grid has 9 fixed rows plus one row per colour, so 3 colours
                                 ' give 12 rows.
                                 Assert.Equal(9 + 3, grid.Rows.Count)
                                 Undo(ed)
                                 ' After one undo, the table is back to one colour, the single
                                 ' undo step has moved to the redo list, and the running flag
                                 ' below is clear again.
                                 Assert.Equal({1, 0, 1}, {chase.ColorTable.Count, ed.undoList.Count, ed.redoList.Count})
                                 Assert.False(ed.fRunUnRedo)
                                 Redo(ed)
                                 Assert.Equal(3, chase.ColorTable.Count)
                             End Sub)
    End Sub

    <Fact>
    Public Sub RainbowColourCountConfirmedWithEnterRebuildsTheColourRowsAndAZeroOrEmptiedCountIsRefused()
        Dim rainbow As New RainbowEffect(0, 1000)
        InEditor(0, {rainbow}, Sub(ed)
                                   Pick(ed)
                                   ' The rainbow grid has 5 fixed rows plus one row per colour: 3
                                   ' colours give 8 rows, and 1 colour gives 6.
                                   Assert.Equal(5 + 3, EditWithEnter(ed, "RainbowEffectPropertyControl", 4, "3").Rows.Count)
                                   Dim grid = EditWithEnter(ed, "RainbowEffectPropertyControl", 4, "1")
                                   Assert.Equal({1, 5 + 1}, {rainbow.ColorTable.Count, grid.Rows.Count})
                                   ' 0 is refused with the program's message, and so is the emptied cell after it.
                                   Dim said As New List(Of String)
                                   Answering(Sub()
                                                 EditWithEnter(ed, "RainbowEffectPropertyControl", 4, "0")
                                                 ' The emptied cell comes after 0 has been refused,
                                                 ' so it must be refused as well.
                                                 EditWithEnter(ed, "RainbowEffectPropertyControl", 4, "")
                                             End Sub, Sub(f) said.AddRange(Texts(f)))
                                   Assert.Contains("0以下の数値は入力できません。", String.Join(" ", said))
                                   ' Both the table and the cell still hold 1 after both refusals.
                                   Assert.Equal({"1", "1"}, {CStr(rainbow.ColorTable.Count), CStr(grid(1, 4).Value)})
                               End Sub)
    End Sub

    <Fact>
    Public Sub ColourValueOutOfRangeIsRefusedWithTheProgramsMessage()
        Dim colour As New SimpleColorEffect(0, 1000) With {.BaseColor = Color.FromArgb(100, 50, 0)}
        InEditor(0, {colour}, Sub(ed)
                                  Pick(ed)
                                  Dim said As New List(Of String)
                                  Dim grid As DataGridView = Nothing
                                  ' grid is set inside the action because EditWithEnter runs while
                                  ' the refusal dialog is being answered.
                                  Answering(Sub() grid = EditWithEnter(ed, "SimpleColorObjectPropertyControl", 6, "300"), Sub(f) said.AddRange(Texts(f)))
                                  Assert.Contains("入力された値が規定値外です。", String.Join(" ", said))
                                  ' Row 6 is the red value. After the refusal, both the colour and
                                  ' the cell are back at 100.
                                  Assert.Equal({"100", "100"}, {CStr(colour.BaseColor.R), CStr(grid(1, 6).Value)})
                              End Sub)
    End Sub

    <Fact>
    Public Sub OneChannelLevelChosenForAColourFlashIsUndone()
        Dim flash As New ColorFlashEffect(0, 1000)
        ' A dimmer fixture: its group picks levels on the one-channel palette.
        InEditor(2, {flash}, Sub(ed)
                                 Pick(ed)
                                 ' The colour and level are saved before the palette changes them,
                                 ' so undo can be checked against both.
                                 Dim before = {flash.BaseColor.ToArgb(), flash.Another}
                                 Dim area As Control = Member(Member(ed, "programTimeLine"), "graphAreaPanel")
                                 Answering(Sub() Raise(area, "OnDoubleClick", EventArgs.Empty),
                                           Sub(f) If TypeOf f Is OneChannelColorPalette Then DirectCast(Member(f, "AnotherUpDown"), NumericUpDown).Value = 100)
                                 Assert.Equal(100, flash.Another)

                                 Undo(ed)
                                 Assert.Equal(before, {flash.BaseColor.ToArgb(), flash.Another})
                             End Sub)
    End Sub

    <Fact>
    Public Sub UserColourRemovedFromALoopedPatternComesBackWithUndo()
        Dim placed As New UserSimpleColorEffect(0, 1000) With {.UserEffectIndex = 0}
        Dim red As New UserSimpleColorEffectBase With {.EffectName = "red", .BaseColor = Color.FromArgb(255, 0, 0)}
        InEditor(0, {placed}, Sub(ed)
                                  Pick(ed)
                                  ' The pattern is looped first, so the removal runs on a looped
                                  ' pattern.
                                  DirectCast(Member(Member(ed, "programTimeLine"), "graphAreaPanelContextMenuStrip_ObjectLoop"), ToolStripItem).PerformClick()
                                  ' The user colour's swatch, then 削除, turning the placed colour into a simple colour.
                                  Dim swatches As Control = Member(ed, "userEffectPanel")
                                  ' The cursor is moved to the swatch as well as the mouse event,
                                  ' at the first swatch's position.
                                  Cursor.Position = swatches.PointToScreen(New Point(35, 35))
                                  Mouse(swatches, "OnMouseDown", 35, 35)
                                  Answering(Sub() CallPrivate(ed, "removeUserEffectButton_Click", Nothing, EventArgs.Empty),
                                            Sub(f) If TypeOf f Is UserEffectBaseRemoveWindow Then DirectCast(Member(f, "deleteModeRadioButton_1"), RadioButton).Checked = True)
                                  Dim ring As ProgramTimeLine = Member(ed, "programTimeLine")
                                  Assert.IsType(Of SimpleColorEffect)(ring.colorObjectList.Single())

                                  Undo(ed)
                                  ' Undo must bring back the same placed instance, not a copy,
                                  ' along with the user colour.
                                  Assert.Same(placed, ring.colorObjectList.Single())
                                  Assert.Equal("red", ed.userEffectList.Single().EffectName)
                              End Sub, red)
    End Sub

    <Fact>
    Public Sub UserColourChosenForARandomEffectIsUndoneAndRedone()
        Dim random As New RandomEffect(0, 1000)
        Dim red As New UserSimpleColorEffectBase With {.EffectName = "red", .BaseColor = Color.FromArgb(255, 0, 0)}
        InEditor(0, {random}, Sub(ed)
                                  Pick(ed)
                                  Dim grid As DataGridView = Member(Member(ed, "RandomEffectPropertyControl"), "DataGridView")
                                  ' Row 9 of the random grid is its colour cell, and the
                                  ' double-click opens the choice there.
                                  grid.CurrentCell = grid(1, 9)
                                  ' Chooses "user colour" over the palette, then the first user colour.
                                  Answering(Sub() Raise(grid, "OnDoubleClick", EventArgs.Empty),
                                            Sub(f) If TypeOf f Is ChoiseUserColorOrPalette Then DirectCast(Member(f, "ChoiseRadioButton_2"), RadioButton).Checked = True)
                                  ' UserColorFlag holds the chosen user colour's index, 0 for the
                                  ' first. Undo sets it back to -1 with white.
                                  Assert.Equal(0, random.UserColorFlag)

                                  Undo(ed)
                                  Assert.Equal({-1, Color.White.ToArgb()}, {random.UserColorFlag, random.BaseColor.ToArgb()})
                                  Redo(ed)
                                  Assert.Equal({0, red.BaseColor.ToArgb()}, {random.UserColorFlag, random.BaseColor.ToArgb()})
                              End Sub, red)
    End Sub

    <Fact>
    Public Sub UserColourChosenForAWaveMoveColourIsUndoneAndRedone()
        ' MoveColor and MoveColorUserColor are set explicitly, so undo has known values to return
        ' to.
        Dim wave As New WaveEffect(0, 1000) With {.MoveColor = Color.White, .MoveColorUserColor = -1}
        Dim red As New UserSimpleColorEffectBase With {.EffectName = "red", .BaseColor = Color.FromArgb(255, 0, 0)}
        InEditor(0, {wave}, Sub(ed)
                                Pick(ed)
                                Dim grid As DataGridView = Member(Member(ed, "WaveEffectPropertyControl"), "DataGridView")
                                ' Row 9 of the wave grid is the move colour cell.
                                grid.CurrentCell = grid(1, 9)
                                Answering(Sub() Raise(grid, "OnDoubleClick", EventArgs.Empty),
                                          Sub(f) If TypeOf f Is ChoiseUserColorOrPalette Then DirectCast(Member(f, "ChoiseRadioButton_2"), RadioButton).Checked = True)
                                Assert.Equal(0, wave.MoveColorUserColor)

                                Undo(ed)
                                Assert.Equal({-1, Color.White.ToArgb()}, {wave.MoveColorUserColor, wave.MoveColor.ToArgb()})
                                Redo(ed)
                                Assert.Equal({0, red.BaseColor.ToArgb()}, {wave.MoveColorUserColor, wave.MoveColor.ToArgb()})
                            End Sub, red)
    End Sub

    <Fact>
    Public Sub LoopLabelFollowsUndoAndRedoOfALoop()
        InEditor(0, {New SimpleColorEffect(0, 1000)}, Sub(ed)
                                                          Pick(ed)
                                                          Dim label As Control = Member(ed, "LoopSettingLabel")
                                                          DirectCast(Member(Member(ed, "programTimeLine"), "graphAreaPanelContextMenuStrip_ObjectLoop"), ToolStripItem).PerformClick()
                                                          ' The label ends in 有 while the loop exists and in 無
                                                          ' once it is undone.
                                                          Assert.EndsWith("有", label.Text)
                                                          Undo(ed)
                                                          Assert.EndsWith("無", label.Text)
                                                          Redo(ed)
                                                          Assert.EndsWith("有", label.Text)
                                                      End Sub)
    End Sub

    <Fact>
    Public Sub WavePropertyGridPaintsAndTakesAnEditAfterTheEditorOpens()
        Using main = LoadedMain()
            ' The starting group has no fixture: it is given the type an RGB fixture gives it.
            main.groupList(0).groupType = 0
            Dim timeline = main.groupProgramTimeLineList(0)
            Dim wave As New WaveEffect(0, 500)
            timeline.colorObjectList.Add(wave)
            ' The editor is built and shown directly, not opened from a ring double-click, so the
            ' test keeps control while it is open.
            Using editor As New ProgramTimeLineSetting(main, main.activeProgramIndex, timeline)
                editor.Show()
                ' Every property grid that shows paints (Mono paints the covered ones too).
                Dim grids = DirectCast(Member(editor, "objectProperty"), Control).Controls.Cast(Of Control).Select(Function(c) DirectCast(Member(c, "DataGridView"), DataGridView))
                Dim paint As Action = Sub()
                                          For Each grid In grids.Where(Function(g) g.Visible)
                                              ' Drawing into a bitmap runs each visible grid's
                                              ' paint code. An exception there fails the test.
                                              grid.DrawToBitmap(New Bitmap(grid.Width, grid.Height), grid.ClientRectangle)
                                          Next
                                      End Sub
                paint()
                ' As a click on the wave in the editor's timeline does.
                editor.setObjectProperty(wave, Member(editor, "programTimeLine"), 0)
                paint()
                ' Row 6 is the wave's move speed, set through the grid's own key handling.
                Type(Member(Member(editor, "WaveEffectPropertyControl"), "DataGridView"), 6, "2.5")
                Assert.Equal(2.5F, wave.MoveSpeed)
            End Using
        End Using
    End Sub

End Class
