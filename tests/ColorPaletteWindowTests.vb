' ColorPaletteWindow, the colour palette: a colour typed in its numbers moves the cursor on the wheel.
Public Class ColorPaletteWindowTests

    <Fact>
    Public Sub TypedColourPutsThePaletteCursorOnThatColour()
        Using main = LoadedMain()
            Dim pw = main.paletteWindow
            Dim center As New Point(pw.PALETTE_HALF_WIDTH, pw.PALETTE_HALF_HEIGHT)
            Assert.Equal(center, pw.cursorPoint)

            ' White to blue by the numbers: red 0, then green 0.
            CType(pw.Controls.Find("redUpDown", True)(0), NumericUpDown).Value = 0
            CType(pw.Controls.Find("greenUpDown", True)(0), NumericUpDown).Value = 0

            Dim panel = pw.Controls.Find("pallette", True)(0)
            Using bmp As New Bitmap(pw.paletteImage, panel.Width, panel.Height)
                Dim px = bmp.GetPixel(pw.cursorPoint.X, pw.cursorPoint.Y)
                Assert.True(px.B > 230 AndAlso px.R < 25 AndAlso px.G < 25, px.ToString())
            End Using
            Assert.True(pw.cursorPoint.X < center.X)
        End Using
    End Sub

End Class
