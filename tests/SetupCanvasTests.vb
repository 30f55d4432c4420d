' MainForm's setup tab and patch, through their own controls and mouse events: the library's
' fixtures dragged onto the canvas, moved, range-selected and deleted, their colour offset set from the
' context menu, the template image moved, auto patch, the selected fixture lit on the stand-in
' controller (USB), the patch tab's tooltip, a grouping dropped on the patch map, and the area page's
' areas in the export.
Public Class SetupCanvasTests
    Inherits ControllerTestBase

    <Fact>
    Public Sub SetupCanvas_DragMovesClickedFixture()
        ' setupDrawingScale turns model units into canvas pixels. Pressing at 105 × scale
        ' therefore lands inside the fixture placed at model (100, 100).
        Using main = LoadedMain()
            Dim canvas As Control = Member(main, "setupCanvas")
            Dim scale As Double = Member(main, "setupDrawingScale")
            Dim obj = AddFixture(main, 100, 100)

            Mouse(canvas, "OnMouseDown", CInt(105 * scale), CInt(105 * scale))
            Mouse(canvas, "OnMouseMove", CInt(105 * scale) + 20, CInt(105 * scale) + 10)
            Mouse(canvas, "OnMouseUp", CInt(105 * scale) + 20, CInt(105 * scale) + 10)

            ' A drag of 20 by 10 pixels moves the fixture by that amount divided by scale: at a
            ' scale of 0.5 that is 40 and 20 model units. Precision 6 allows for the
            ' floating-point division.
            Assert.Equal(100 + 20 / scale, obj.x, 6)
            Assert.Equal(100 + 10 / scale, obj.y, 6)
        End Using
    End Sub

    <Fact>
    Public Sub SetupCanvas_RangeSelectThenDeleteRemovesThem()
        Using main = LoadedMain()
            Dim canvas As Control = Member(main, "setupCanvas")
            Dim scale As Double = Member(main, "setupDrawingScale")
            Dim a = AddFixture(main, 100, 100)
            Dim b = AddFixture(main, 300, 100)
            Dim c = AddFixture(main, 1000, 1000)

            ' The band from model (50, 50) to (600, 400) encloses a at (100, 100) and b at (300,
            ' 100), but not c at (1000, 1000). Delete therefore leaves only c.
            Mouse(canvas, "OnMouseDown", CInt(50 * scale), CInt(50 * scale))
            Mouse(canvas, "OnMouseMove", CInt(600 * scale), CInt(400 * scale))
            Mouse(canvas, "OnMouseUp", CInt(600 * scale), CInt(400 * scale))
            DirectCast(Member(main, "setupCanvasContextMenuStrip_Delete"), ToolStripItem).PerformClick()

            Assert.Equal({c}, main.setupCanvasObjects.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SetupCanvas_DragInsideRangeMovesWholeRange()
        Using main = LoadedMain()
            Dim canvas As Control = Member(main, "setupCanvas")
            Dim scale As Double = Member(main, "setupDrawingScale")
            Dim a = AddFixture(main, 100, 100)
            Dim b = AddFixture(main, 300, 100)

            Mouse(canvas, "OnMouseDown", CInt(50 * scale), CInt(50 * scale))
            Mouse(canvas, "OnMouseMove", CInt(600 * scale), CInt(400 * scale))
            Mouse(canvas, "OnMouseUp", CInt(600 * scale), CInt(400 * scale))
            ' The second press, at model (305, 105), falls on b, which is already in the
            ' selection. The 30-pixel drag therefore moves a and b together, not b alone.
            Mouse(canvas, "OnMouseDown", CInt(305 * scale), CInt(105 * scale))
            Mouse(canvas, "OnMouseMove", CInt(305 * scale), CInt(105 * scale) + 30)
            Mouse(canvas, "OnMouseUp", CInt(305 * scale), CInt(105 * scale) + 30)

            Assert.Equal(100 + 30 / scale, a.y, 6)
            Assert.Equal(100 + 30 / scale, b.y, 6)
        End Using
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
            ' The drop point comes from the cursor, not from the release's MouseEventArgs, which
            ' still says (5, 5). Canvas pixel (60, 40) becomes model (60 / scale, 40 / scale):
            ' (120, 80) at a scale of 0.5.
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
            ' Member returns Object, so Checked is read late-bound. Each click flips the button's
            ' state.
            Raise(button, "OnClick", EventArgs.Empty)
            Assert.True(button.Checked)
            Raise(button, "OnClick", EventArgs.Empty)
            Assert.False(button.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub SetupView_SelectedFixtureIsLitOnTheController()
        Using main = Connected(False)
            Dim scale As Double = Member(main, "setupDrawingScale")
            ' The fixtures are patched at address indices 0 and 3, so the controller's levels show
            ' which of the two is lit.
            AddFixture(main, 100, 100, 0)
            AddFixture(main, 300, 100, 3)
            Dim tab = DirectCast(Member(main, "MainCtrlTab"), TabControl)
            ' The tab is switched away and back before the click, so the setup tab's change
            ' handling has run first.
            tab.SelectedIndex = 1
            tab.SelectedIndex = 0
            ' A press and release on the second fixture with no move between them, which selects
            ' it without moving it.
            Mouse(Member(main, "setupCanvas"), "OnMouseDown", CInt(305 * scale), CInt(105 * scale))
            Mouse(Member(main, "setupCanvas"), "OnMouseUp", CInt(305 * scale), CInt(105 * scale))

            Assert.Equal(main.createPatchBinary(), Stored("sim", "AS.bin"))
            ' The last frame: the second fixture, full on.
            Assert.Equal(New Byte() {&H31, 2, 0, 2, 255, 255, 255, 255, 0, 0}, Stored("sim", "S.bin"))
            ' The controller lights that fixture's channels (DMX index 3..5) only.
            Assert.Equal(New Byte() {0, 0, 0, 255, 255, 255, 0}, Stored("sim", "LEVELS.bin").Take(7).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TemplateMove_DragMovesTheImageAndSaveAndOpenKeepIt()
        Dim moved As PointF
        Using main = LoadedMain()
            ' A new project gives Save a file path and puts it first in the recent files, which
            ' the second window opens.
            NewProject(main)
            main.GetType().GetField("setupBgImage", FLAGS).SetValue(main, New Bitmap(100, 50))
            Dim scale As Double = Member(main, "setupDrawingScale")
            ' With TemplateMoveCheckBox checked, a drag moves the template image instead of
            ' fixtures. The drag from (10, 10) to (50, 30) is 40 by 20 pixels, which is 40 / scale
            ' by 20 / scale model units.
            DirectCast(Member(main, "TemplateMoveCheckBox"), CheckBox).Checked = True
            Mouse(Member(main, "setupCanvas"), "OnMouseDown", 10, 10)
            Mouse(Member(main, "setupCanvas"), "OnMouseMove", 50, 30)
            Mouse(Member(main, "setupCanvas"), "OnMouseUp", 50, 30)
            moved = Member(main, "setupBgImagePoint")
            Assert.Equal(40 / scale, moved.X, 3)
            Assert.Equal(20 / scale, moved.Y, 3)
            ' Click opens the File menu first, so Save is enabled as it is for a user.
            AnswerDialogs(Sub() Click(main, "ToolStripMenuItem_File", "ToolStripMenuItem_File_Save"))
        End Using

        Using main = LoadedMain()
            Dim seen = AnswerDialogs(Sub() Menu(main, "ToolStripMenuItem_File_History").DropDownItems(0).PerformClick())
            Assert.Contains(seen, Function(t) t.Contains("ファイルの読み込みが完了しました"))
            ' PointF equality is exact, so the image's point must come back from the file
            ' unchanged, not just close.
            Assert.Equal(moved, Member(main, "setupBgImagePoint"))
        End Using
    End Sub

    <Fact>
    Public Sub SetupContextMenu_ColourOffsetWindowSetsTheSelectedFixtures()
        Using main = LoadedMain()
            Dim scale As Double = Member(main, "setupDrawingScale")
            ' Address -1 leaves both fixtures unpatched; only the colour offset is under test.
            Dim a = AddFixture(main, 100, 100, -1)
            Dim b = AddFixture(main, 300, 100, -1)
            Mouse(Member(main, "setupCanvas"), "OnMouseDown", CInt(50 * scale), CInt(50 * scale))
            Mouse(Member(main, "setupCanvas"), "OnMouseMove", CInt(600 * scale), CInt(400 * scale))
            Mouse(Member(main, "setupCanvas"), "OnMouseUp", CInt(600 * scale), CInt(400 * scale))

            ' The answer sets red, green and blue on the colour-offset window and then returns
            ' True, so that window closes with OK carrying these values.
            AnswerDialogs(Sub() Menu(main, "setupCanvasContextMenuStrip_SetSelectObjectColorOffset").PerformClick(),
                          answer:=Function(f)
                                      DirectCast(Member(f, "ColorOffsetRedNumericUpDown"), NumericUpDown).Value = 10
                                      DirectCast(Member(f, "ColorOffsetGreenNumericUpDown"), NumericUpDown).Value = 20
                                      DirectCast(Member(f, "ColorOffsetBlueNumericUpDown"), NumericUpDown).Value = 30
                                      Return True
                                  End Function)

            Assert.Equal(Color.FromArgb(10, 20, 30), a.colorOffset)
            Assert.Equal(Color.FromArgb(10, 20, 30), b.colorOffset)
        End Using
    End Sub

    <Fact>
    Public Sub PatchTooltip_AddressIndex512IsUniverse2Address1()
        Using main = LoadedMain()
            Dim scale As Double = Member(main, "setupDrawingScale")
            ' A DMX universe holds 512 addresses, so the zero-based index 512 is the first address
            ' of the second universe.
            AddFixture(main, 100, 100, 512)
            DirectCast(Member(main, "MainCtrlTab"), TabControl).SelectedIndex = 1
            Dim canvas As Control = Member(main, "itemCanvas")
            ' A move with no press is a hover, which sets the patch canvas's tooltip for the
            ' fixture under the cursor.
            Mouse(canvas, "OnMouseMove", CInt(105 * scale), CInt(105 * scale))

            Assert.Contains("dmx univ:2" & vbCrLf & "dmx addr:1" & vbCrLf, DirectCast(Member(main, "itemCanvasToolTip"), ToolTip).GetToolTip(canvas))
        End Using
    End Sub

    <Fact>
    Public Sub PatchMap_GroupingDroppedOnACellTakesConsecutiveAddressesAndUndoRedoKeepsThem()
        Using main = LoadedMain()
            Dim scale As Double = Member(main, "setupDrawingScale")
            ' A grouping of four one-channel fixtures in a row, as the library's grouping item puts it.
            Dim members = Enumerable.Range(0, 4).Select(Function(k) AddFixture(main, 100 + 40 * k, 100)).ToList()
            members.ForEach(Sub(m) m.itemId = 4)
            ' The grouping lists the members' indices in setupCanvasObjects, which match the
            ' arrayIndex values AddFixture gave them.
            main.setupCanvasGroupingObjects.Add(New List(Of Integer) From {0, 1, 2, 3})
            DirectCast(Member(main, "MainCtrlTab"), TabControl).SelectedIndex = 1
            Dim canvas As Control = Member(main, "itemCanvas")

            ' The last member pressed, released over the patch map's third cell (address index 2).
            Mouse(canvas, "OnMouseDown", CInt(225 * scale), CInt(105 * scale))
            ' The drop target is read from the cursor's screen position. Point (125, 45) of
            ' patchCanvas_One is the third cell.
            Cursor.Position = DirectCast(Member(main, "patchCanvas_One"), Control).PointToScreen(New Point(125, 45))
            Mouse(canvas, "OnMouseUp", CInt(225 * scale), CInt(105 * scale))

            ' One channel each, starting at index 2, gives 2, 3, 4 and 5 in member order.
            Assert.Equal({2, 3, 4, 5}, members.Select(Function(m) m.addrIndex))
            ' A single undo clears all four addresses and a single redo restores them, so the
            ' whole drop is one undo step.
            main.runUndo()
            Assert.Equal({-1, -1, -1, -1}, members.Select(Function(m) m.addrIndex))
            main.runRedo()
            Assert.Equal({2, 3, 4, 5}, members.Select(Function(m) m.addrIndex))
        End Using
    End Sub

    <Fact>
    Public Sub AreaPage_GroupAtTheLastAddressOfAnAreaIsInThatArea()
        Using main = LoadedMain()
            ' The export writes beside the project file, which is why the CSV is read from dir
            ' below.
            main.filePath = dir & "\show.prj"
            Dim setup As Control = Member(main, "SetupWindow")
            setup.Controls.Find("UseAreaSettingCheckBox", True).OfType(Of CheckBox).Single().Checked = True
            ' The area page: area 1 is 1～10 and area 2 is 11～20 of Univ#1.
            For Each area In {1, 2}
                ' Univ#1 is UnivSettingCtrl_0 on each area's page.
                Dim univ = setup.Controls.Find("AreaSettingControl_" & area, True)(0).Controls.Find("UnivSettingCtrl_0", True)(0)
                univ.Controls.Find("UnivEnableCheckBox", True).OfType(Of CheckBox).Single().Checked = True
                ' Area 1 gets 1 to 10 and area 2 gets 11 to 20: start = area × 10 − 9, end = area
                ' × 10.
                univ.Controls.Find("StartAddressNumericUpDown", True).OfType(Of NumericUpDown).Single().Value = area * 10 - 9
                univ.Controls.Find("EndAddressNumericUpDown", True).OfType(Of NumericUpDown).Single().Value = area * 10
            Next
            ' Groups starting at DMX 10 and DMX 20, each coloured in the first pattern.
            For Each addr In {9, 19}
                Assert.True(main.addNewGroupObject(main.groupList.Count + 1, New List(Of setupObject) From {AddFixture(main, 0, 0, addr)}, "G"))
                main.addProgramByNewGroup(main.groupList.Count - 1)
                main.programTimeLineListBase(0)(main.groupList.Count - 1).colorObjectList.Add(New SimpleColorEffect(0, 500))
            Next

            AnswerDialogs(Sub() Menu(main, "ToolStripMenuItem_Function_ExportItacsCsv").PerformClick())

            ' Areas 1 and 2 (bits 0 and 1); the area bytes of the convert are as the page shows them.
            Dim rows = File.ReadAllLines(Path.Combine(dir, "ColorController_pattern_scene.csv"), Text.Encoding.GetEncoding("shift_jis"))
            ' Exactly one row may start this way, and it ends in 3 = 1 + 2, the bits of areas 1
            ' and 2.
            Assert.EndsWith(",3", rows.Single(Function(r) r.StartsWith("143,1,1,")))
            ' Only the first 16 bytes, those of the two areas set above, are compared.
            Assert.Equal(New Byte() {0, 1, 0, 10, 0, 0, 0, 0, 0, 11, 0, 20, 0, 0, 0, 0}, DirectCast(setup, SetupWindow).toByteConvertArea().Take(16).ToArray())
        End Using
    End Sub

End Class
