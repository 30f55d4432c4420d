Imports System.Reflection
Imports System.Text

' Issue 8: handlers that nothing joined, driven through the program's own controls.
Public Class Issue8Tests

    Private Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ' Raises a control's event the way Windows Forms does, through its protected On... method.
    Private Shared Sub Raise(c As Control, onName As String, e As EventArgs)
        GetType(Control).GetMethod(onName, FLAGS).Invoke(c, {e})
    End Sub

    Private Shared Sub Mouse(c As Control, onName As String, x As Integer, y As Integer)
        Raise(c, onName, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ' Runs action; each modal window of type T it opens is handed to answer.
    Private Shared Sub Answer(Of T As Form)(action As Action, answer As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso TypeOf f Is T Then answer(DirectCast(f, T))
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ' Places a fixture of type 0 at (x, y) in model units.
    Private Shared Function AddFixture(main As MainForm, x As Double, y As Double) As setupObject
        Dim obj As New setupObject With {.itemId = 0, .arrayIndex = main.setupCanvasObjects.Count, .x = x, .y = y, .addrIndex = -1}
        main.setupCanvasObjects.Add(obj)
        main.fixtureSimulateFillColorList.Add(Color.White)
        main.fixtureSimulateFillColorAnotherList.Add(0)
        Return obj
    End Function

    <Fact>
    Public Sub SetupCanvas_DragMovesClickedFixture()
        Using main = LoadedMain()
            Dim canvas As Control = Member(main, "setupCanvas")
            Dim scale As Double = Member(main, "setupDrawingScale")
            Dim obj = AddFixture(main, 100, 100)

            Mouse(canvas, "OnMouseDown", CInt(105 * scale), CInt(105 * scale))
            Mouse(canvas, "OnMouseMove", CInt(105 * scale) + 20, CInt(105 * scale) + 10)
            Mouse(canvas, "OnMouseUp", CInt(105 * scale) + 20, CInt(105 * scale) + 10)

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
            Mouse(canvas, "OnMouseDown", CInt(305 * scale), CInt(105 * scale))
            Mouse(canvas, "OnMouseMove", CInt(305 * scale), CInt(105 * scale) + 30)
            Mouse(canvas, "OnMouseUp", CInt(305 * scale), CInt(105 * scale) + 30)

            Assert.Equal(100 + 30 / scale, a.y, 6)
            Assert.Equal(100 + 30 / scale, b.y, 6)
        End Using
    End Sub

    <Fact>
    Public Sub PatternViewGroupSettingButton_KeepsChosenGroups()
        Using main = LoadedMain()
            Dim button As Control = Member(main, "PatternViewGroupSettingButton")

            Answer(Of PatternViewGroupSettingWindow)(
                Sub() Raise(button, "OnClick", EventArgs.Empty),
                Sub(w)
                    DirectCast(w.Controls.Find("chkBox_0", True)(0), CheckBox).Checked = True
                    DirectCast(Member(w, "okButton"), Button).PerformClick()
                End Sub)

            Assert.Equal({0}, main.groupViewList.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub RdmSaveCsvButton_WritesGridColumnsAndRows()
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        Using main = LoadedMain()
            main.RdmDeviceList(0).Add(New RdmDeviceObject With {.UID = {0, 1, 2, 3, 4, 5}, .DeviceLabel = "Lamp A", .DmxStartAddress = 1, .DmxFootprint = 3})
            main.RdmDeviceList(0).Add(New RdmDeviceObject With {.UID = {0, 1, 2, 3, 4, 6}, .DeviceLabel = "Lamp B", .DmxStartAddress = 4, .DmxFootprint = 3})
            DirectCast(Member(main, "RdmControl"), RdmControl).createRdmDataGridView()
            Dim button As Control = Member(main, "RdmSaveCsvButton")
            ForgetFileDialogFolder()

            Answer(Of Form)(
                Sub() Raise(button, "OnClick", EventArgs.Empty),
                Sub(f)
                    AllControls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                    DirectCast(f.AcceptButton, Button).PerformClick()
                End Sub)
        End Using

        Dim lines = File.ReadAllLines(path, Encoding.GetEncoding("shift_jis"))
        File.Delete(path)
        Assert.Equal({"No.,UID,器具名称,DMXｽﾀｰﾄｱﾄﾞﾚｽ,使用ch数,入力T/Uｱﾄﾞﾚｽ,接続監視,入力T/U監視",
                      "1,000102030405,Lamp A,1,3,0,接続,OFF",
                      "2,000102030406,Lamp B,4,3,0,接続,OFF"}, lines)
    End Sub

End Class
