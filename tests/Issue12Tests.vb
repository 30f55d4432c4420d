' Issue 12: the setup view and the patch from the program's start: fixtures lit on the stand-in
' controller (USB), the template move, the colour-offset window, the patch tooltip and the areas.
Public Class Issue12Tests
    Implements IDisposable

    Private Const FLAGS As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "issue12_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly savedConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("LEDCONTROLLER_STUB_DIR", Path.Combine(dir, "controller"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(dir, "config"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("LEDCONTROLLER_STUB_DIR", Nothing)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", savedConfigHome)
        Directory.Delete(dir, True)
    End Sub

    Private Shared Sub Mouse(c As Control, onName As String, x As Integer, y As Integer)
        GetType(Control).GetMethod(onName, FLAGS).Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ' Runs action; each modal window it opens is handed to prepare (if given), then closed with OK.
    ' Returns the texts of the windows, in order.
    Private Shared Function Dialogs(action As Action, Optional prepare As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.DialogResult = DialogResult.None Then
                                           If prepare IsNot Nothing Then prepare(f)
                                           seen.Add(f.Text & " " & String.Join(" ", Texts(f)))
                                           f.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    Private Shared Function Menu(main As MainForm, name As String) As ToolStripMenuItem
        Return DirectCast(Member(main, name), ToolStripMenuItem)
    End Function

    ' A fixture of type 0 (3 channels) at (x, y) in model units and the DMX address index addr.
    Private Shared Function AddFixture(main As MainForm, x As Double, y As Double, addr As Integer) As setupObject
        Dim obj As New setupObject With {.itemId = 0, .arrayIndex = main.setupCanvasObjects.Count, .x = x, .y = y, .addrIndex = addr}
        main.setupCanvasObjects.Add(obj)
        main.fixtureSimulateFillColorList.Add(Color.White)
        main.fixtureSimulateFillColorAnotherList.Add(0)
        Return obj
    End Function

    <Fact>
    Public Sub SetupView_SelectedFixtureIsLitOnTheController()
        Using main = LoadedMain()
            Dim limit = DateTime.Now.AddSeconds(20)
            While Not main.myDeviceDetected AndAlso DateTime.Now < limit
                Application.DoEvents()
            End While
            Dim scale As Double = Member(main, "setupDrawingScale")
            AddFixture(main, 100, 100, 0)
            AddFixture(main, 300, 100, 3)
            Dim tab = DirectCast(Member(main, "MainCtrlTab"), TabControl)
            tab.SelectedIndex = 1
            tab.SelectedIndex = 0
            Mouse(Member(main, "setupCanvas"), "OnMouseDown", CInt(305 * scale), CInt(105 * scale))
            Mouse(Member(main, "setupCanvas"), "OnMouseUp", CInt(305 * scale), CInt(105 * scale))

            Dim sim = Path.Combine(dir, "controller", "sim")
            Assert.Equal(main.createPatchBinary(), File.ReadAllBytes(Path.Combine(sim, "AS.bin")))
            ' The last frame: the second fixture, full on.
            Assert.Equal(New Byte() {&H31, 2, 0, 2, 255, 255, 255, 255, 0, 0}, File.ReadAllBytes(Path.Combine(sim, "S.bin")))
            ' The controller lights that fixture's channels (DMX index 3..5) only.
            Assert.Equal(New Byte() {0, 0, 0, 255, 255, 255, 0}, File.ReadAllBytes(Path.Combine(sim, "LEVELS.bin")).Take(7).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TemplateMove_DragMovesTheImageAndSaveAndOpenKeepIt()
        Dim moved As PointF
        Using main = LoadedMain()
            Dialogs(Sub() Menu(main, "ToolStripMenuItem_File_New").PerformClick(),
                    Sub(f)
                        If TypeOf f IsNot CreateProjectWindow Then Return
                        DirectCast(f, CreateProjectWindow).setProjectName("show")
                        DirectCast(Member(f, "saveDirectoryPath"), TextBox).Text = Path.Combine(dir, "show")
                    End Sub)
            main.GetType().GetField("setupBgImage", FLAGS).SetValue(main, New Bitmap(100, 50))
            Dim scale As Double = Member(main, "setupDrawingScale")
            DirectCast(Member(main, "TemplateMoveCheckBox"), CheckBox).Checked = True
            Mouse(Member(main, "setupCanvas"), "OnMouseDown", 10, 10)
            Mouse(Member(main, "setupCanvas"), "OnMouseMove", 50, 30)
            Mouse(Member(main, "setupCanvas"), "OnMouseUp", 50, 30)
            moved = Member(main, "setupBgImagePoint")
            Assert.Equal(40 / scale, moved.X, 3)
            Assert.Equal(20 / scale, moved.Y, 3)
            Dialogs(Sub() Menu(main, "ToolStripMenuItem_File_Save").PerformClick())
        End Using

        Using main = LoadedMain()
            Dim seen = Dialogs(Sub() Menu(main, "ToolStripMenuItem_File_History").DropDownItems(0).PerformClick())
            Assert.Contains(seen, Function(t) t.Contains("ファイルの読み込みが完了しました"))
            Assert.Equal(moved, Member(main, "setupBgImagePoint"))
        End Using
    End Sub

    <Fact>
    Public Sub SetupContextMenu_ColourOffsetWindowSetsTheSelectedFixtures()
        Using main = LoadedMain()
            Dim scale As Double = Member(main, "setupDrawingScale")
            Dim a = AddFixture(main, 100, 100, -1)
            Dim b = AddFixture(main, 300, 100, -1)
            Mouse(Member(main, "setupCanvas"), "OnMouseDown", CInt(50 * scale), CInt(50 * scale))
            Mouse(Member(main, "setupCanvas"), "OnMouseMove", CInt(600 * scale), CInt(400 * scale))
            Mouse(Member(main, "setupCanvas"), "OnMouseUp", CInt(600 * scale), CInt(400 * scale))

            Dialogs(Sub() Menu(main, "setupCanvasContextMenuStrip_SetSelectObjectColorOffset").PerformClick(),
                    Sub(f)
                        DirectCast(Member(f, "ColorOffsetRedNumericUpDown"), NumericUpDown).Value = 10
                        DirectCast(Member(f, "ColorOffsetGreenNumericUpDown"), NumericUpDown).Value = 20
                        DirectCast(Member(f, "ColorOffsetBlueNumericUpDown"), NumericUpDown).Value = 30
                    End Sub)

            Assert.Equal(Color.FromArgb(10, 20, 30), a.colorOffset)
            Assert.Equal(Color.FromArgb(10, 20, 30), b.colorOffset)
        End Using
    End Sub

    <Fact>
    Public Sub PatchTooltip_AddressIndex512IsUniverse2Address1()
        Using main = LoadedMain()
            Dim scale As Double = Member(main, "setupDrawingScale")
            AddFixture(main, 100, 100, 512)
            DirectCast(Member(main, "MainCtrlTab"), TabControl).SelectedIndex = 1
            Dim canvas As Control = Member(main, "itemCanvas")
            Mouse(canvas, "OnMouseMove", CInt(105 * scale), CInt(105 * scale))

            Assert.Contains("dmx univ:2" & vbCrLf & "dmx addr:1" & vbCrLf, DirectCast(Member(main, "itemCanvasToolTip"), ToolTip).GetToolTip(canvas))
        End Using
    End Sub

    <Fact>
    Public Sub AreaPage_GroupAtTheLastAddressOfAnAreaIsInThatArea()
        Using main = LoadedMain()
            main.filePath = dir & "\show.prj"
            Dim setup As Control = Member(main, "SetupWindow")
            setup.Controls.Find("UseAreaSettingCheckBox", True).OfType(Of CheckBox).Single().Checked = True
            ' The area page: area 1 is 1～10 and area 2 is 11～20 of Univ#1.
            For Each area In {1, 2}
                Dim univ = setup.Controls.Find("AreaSettingControl_" & area, True)(0).Controls.Find("UnivSettingCtrl_0", True)(0)
                univ.Controls.Find("UnivEnableCheckBox", True).OfType(Of CheckBox).Single().Checked = True
                univ.Controls.Find("StartAddressNumericUpDown", True).OfType(Of NumericUpDown).Single().Value = area * 10 - 9
                univ.Controls.Find("EndAddressNumericUpDown", True).OfType(Of NumericUpDown).Single().Value = area * 10
            Next
            ' Groups starting at DMX 10 and DMX 20, each coloured in the first pattern.
            For Each addr In {9, 19}
                Assert.True(main.addNewGroupObject(main.groupList.Count + 1, New List(Of setupObject) From {AddFixture(main, 0, 0, addr)}, "G"))
                main.addProgramByNewGroup(main.groupList.Count - 1)
                main.programTimeLineListBase(0)(main.groupList.Count - 1).colorObjectList.Add(New SimpleColorEffect(0, 500))
            Next

            Dialogs(Sub() Menu(main, "ToolStripMenuItem_Function_ExportItacsCsv").PerformClick())

            ' Areas 1 and 2 (bits 0 and 1); the area bytes of the convert are as the page shows them.
            Dim rows = File.ReadAllLines(Path.Combine(dir, "ColorController_pattern_scene.csv"), Text.Encoding.GetEncoding("shift_jis"))
            Assert.EndsWith(",3", rows.Single(Function(r) r.StartsWith("143,1,1,")))
            Assert.Equal(New Byte() {0, 1, 0, 10, 0, 0, 0, 0, 0, 11, 0, 20, 0, 0, 0, 0}, DirectCast(setup, SetupWindow).toByteConvertArea().Take(16).ToArray())
        End Using
    End Sub

End Class
