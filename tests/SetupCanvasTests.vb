' MainForm's setup canvas: fixtures dragged, range-selected and deleted with the mouse, through the
' canvas's own mouse events.
Public Class SetupCanvasTests

    Private Shared Sub Mouse(c As Control, onName As String, x As Integer, y As Integer)
        Raise(c, onName, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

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

End Class
