''' <summary>
''' Color-picker dialog that builds a red/green color plus a separate white level (0–255) and sends
''' each change to main.sendGroupSimulate, with the white level in the blue slot and groupId
''' unchanged. The hue comes from main.rg_bmp in RedGreenBar. SubBar shows a ramp from black up to
''' that hue, held in tableRed/tableGreen/tableBlue, and subUpDown shows the marker height as a
''' percentage. While isMouseCtrl is raised, the up-down ValueChanged handlers return at once, so
''' code can set the up-downs without re-entering the logic; while fNotChangeRG is raised, the ramp
''' is kept and only the marker moves. setColorParam should run before the dialog is shown, since it
''' places every marker and attaches the history and user-color lists that OK and the swatch panels
''' edit.
''' </summary>
Public Class RgwColorPalette
    ''' <summary>
    ''' Owner form; supplies the rg_bmp strip and receives every color change through
    ''' sendGroupSimulate.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Taken from WhiteBar's size. It also sizes the four lookup tables, so the SubBar paint and
    ''' index math assume SubBar is as tall as WhiteBar.
    ''' </summary>
    Public SUBBAR_HEIGHT As Integer
    Public SUBBAR_WIDTH As Integer
    ''' <summary>
    ''' Y coordinate of the white-bar markers; idx = SUBBAR_HEIGHT - 1 - wBarPoint turns it into a
    ''' tableWhite index.
    ''' </summary>
    Private wBarPoint As Integer

    ''' <summary>
    ''' Y coordinate of the markers drawn on RedGreenBar.
    ''' </summary>
    Private rgBarPoint As Integer
    ''' <summary>
    ''' Y coordinate of the SubBar markers. It is a Double because subUpDown_ValueChanged derives it
    ''' from a percentage and can produce fractions such as 127.5.
    ''' </summary>
    Public subBarPoint As Double


    ''' <summary>
    ''' Each entry is {R, G, B, white}. Entries added here always store 0 for B, and there are at
    ''' most 10 after addHistory.
    ''' </summary>
    Public history As New List(Of Integer())
    Public userColorList As New List(Of Integer())
    ''' <summary>
    ''' Maps a row index to a white level: row 0 is 0 and the last row is 255.
    ''' </summary>
    Public tableWhite() As Integer
    ''' <summary>
    ''' fDragging is shared by all three bars and cleared on any MouseUp. fCursorHide makes sure the
    ''' cursor is shown once for each time SubBar hid it.
    ''' </summary>
    Public fDragging, fCursorHide, isMouseCtrl As Boolean
    ''' <summary>
    ''' Passed unchanged as the last argument of every sendGroupSimulate call.
    ''' </summary>
    Public groupId As Integer

    ''' <summary>
    ''' The sizes are read after InitializeComponent, because WhiteBar exists only from then on.
    ''' </summary>
    Public Sub New(ByVal _main As MainForm)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        Me.StartPosition = FormStartPosition.CenterParent

        main = _main


        SUBBAR_HEIGHT = WhiteBar.Height
        SUBBAR_WIDTH = WhiteBar.Width

        ' The sub-bar tables are allocated here but stay zero until createRGBtable fills them.
        ' setColorParam does that through setAllDataFromColor.
        ReDim tableRed(SUBBAR_HEIGHT - 1), tableGreen(SUBBAR_HEIGHT - 1), tableBlue(SUBBAR_HEIGHT - 1), tableWhite(SUBBAR_HEIGHT - 1)

        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            ' The Double result is rounded on assignment to Integer. With a height of 256 each row
            ' i gets i; with a height of 101, row 1 gets 2.55, which rounds to 3.
            tableWhite(i) = 255 / (SUBBAR_HEIGHT - 1) * i
        Next
        fNotChangeRG = False
    End Sub

    ''' <summary>
    ''' Entry point for the caller. It loads the color, then adopts the caller's lists by reference,
    ''' so later history and user-color edits change the caller's lists directly.
    ''' </summary>
    Public Sub setColorParam(ByVal col As Color, ByVal w As Integer, _
    ByVal _historyList As List(Of Integer()), ByVal _userColorList As List(Of Integer()))

        setAllDataFromColor(col, w)

        history = _historyList

        userColorList = _userColorList

        ' The first send uses the loaded red, green and white values, so the preview matches the
        ' dialog before any user input.
        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)
    End Sub

    ''' <summary>
    ''' Central loader used by setColorParam, the swatch panels and the three channel up-downs. It
    ''' rebuilds the ramp (unless fNotChangeRG), places the SubBar marker, sets the up-downs without
    ''' triggering their handlers, places the other two markers, and then repaints.
    ''' </summary>
    Private Sub setAllDataFromColor(ByVal col As Color, ByVal w As Integer)
        ' createRGBtable2 scales the color so its largest channel becomes 255 before the ramp is
        ' built. For example, (100, 50, 0) gives a ramp topped by (255, 128, 0).
        If fNotChangeRG = False Then
            createRGBtable2(col) 'RGBの対角線上から色を取ってきて低い値を按分する
        End If

        ' This must come after the ramp is rebuilt, because it searches the tables for the color's
        ' largest channel.
        setSubBarPoint(col)

        ' isMouseCtrl suppresses the ValueChanged handlers, which would otherwise call this method
        ' again.
        isMouseCtrl = True
        redUpDown.Value = col.R
        greenUpDown.Value = col.G
        WhiteUpDown.Value = w
        isMouseCtrl = False

        'RGBのバーの位置を記憶
        Dim c2 As Color = Color.FromArgb(tableRed(tableRed.Length - 1), _
                  tableGreen(tableGreen.Length - 1), 0)
        ' Scans column 0 of rg_bmp from the top for the first row whose red and green match the
        ' ramp's top entry. If no row matches, rgBarPoint keeps its previous value.
        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            Dim c As Color = main.rg_bmp.GetPixel(0, i)
            If c.R = c2.R And c.G = c2.G Then
                rgBarPoint = i
                Exit For
            End If
        Next

        'Whiteバーの位置を記憶
        For i As Integer = tableWhite.Length - 1 To 0 Step -1
            ' Scans from the brightest table entry down. For a height of 256 and w = 100, the
            ' first hit is i = 100, giving wBarPoint = 256 - 100 = 156.
            If w >= tableWhite(i) Then
                wBarPoint = tableWhite.Length - i
                Exit For
            End If
        Next

        ' updatePalette repaints the preview and the three bars but not the swatch panels.
        Call updatePalette()
    End Sub

    ''' <summary>
    ''' Draws the hue strip, then a black triangle on the left edge and a white one on the right
    ''' edge, both pointing at rgBarPoint and 6 pixels tall on each side.
    ''' </summary>
    Private Sub RedGreenBar_Paint(ByVal sender As System.Object, _
          ByVal e As System.Windows.Forms.PaintEventArgs) Handles RedGreenBar.Paint

        Dim g As Graphics = e.Graphics
        Dim componentRect As Int32 = RedGreenBar.Width


        Dim B As New SolidBrush(Color.Black)

        g.DrawImage(main.rg_bmp, 0, 0)

        Dim ps As Point() = {New Point(6, rgBarPoint), New Point(0, rgBarPoint - 6), New Point(0, rgBarPoint + 6)}
        B.Color = Color.Black
        g.FillPolygon(B, ps)

        Dim ps2 As Point() = {New Point(componentRect - 6, rgBarPoint), New Point(componentRect, rgBarPoint - 6), New Point(componentRect, rgBarPoint + 6)}
        B.Color = Color.White
        g.FillPolygon(B, ps2)
        B.Dispose()
    End Sub

    Private Sub WhiteBar_Paint(ByVal sender As System.Object, _
          ByVal e As System.Windows.Forms.PaintEventArgs) Handles WhiteBar.Paint
        Dim g As Graphics = e.Graphics

        ' Fills from white at the top to black at the bottom, matching tableWhite, where a lower
        ' row index means a darker value.
        Dim gradient = New Drawing2D.LinearGradientBrush( _
          g.VisibleClipBounds, _
               Color.White, _
              Color.Black, _
          Drawing2D.LinearGradientMode.Vertical)

        Dim B As New SolidBrush(Color.Black)
        Dim componentRect As Int32 = WhiteBar.Width

        g.FillRectangle(gradient, g.VisibleClipBounds)

        Dim ps As Point() = {New Point(6, wBarPoint), New Point(0, wBarPoint - 6), New Point(0, wBarPoint + 6)}
        B.Color = Color.Black
        g.FillPolygon(B, ps)

        Dim ps2 As Point() = {New Point(componentRect - 6, wBarPoint), New Point(componentRect, wBarPoint - 6), New Point(componentRect, wBarPoint + 6)}
        B.Color = Color.White
        g.FillPolygon(B, ps2)
        B.Dispose()
        gradient.Dispose()
    End Sub
    ''' <summary>
    ''' Picking a hue reads red and green from the pixel under the cursor, resets the SubBar marker
    ''' to the top, and rebuilds the ramp with that pixel as its brightest row.
    ''' </summary>
    Private Sub RedGreenBar_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles RedGreenBar.MouseDown

        Dim p As New Point(e.X, e.Y)
        ' The point is clamped to the bitmap's bounds so that GetPixel is never called outside the
        ' image.
        If p.X < 0 Then
            p.X = 0
        End If
        If p.X >= main.rg_bmp.Width Then
            p.X = main.rg_bmp.Width - 1
        End If
        If p.Y < 0 Then
            p.Y = 0
        End If
        If p.Y >= main.rg_bmp.Height Then
            p.Y = main.rg_bmp.Height - 1
        End If

        Dim col As Color = main.rg_bmp.GetPixel(p.X, p.Y)
        ' isMouseCtrl is not raised here, so each assignment that changes a value fires that
        ' up-down's ValueChanged handler before the next line runs. The lines after it then reset
        ' the marker and the ramp anyway.
        redUpDown.Value = col.R
        greenUpDown.Value = col.G
        subBarPoint = 0
        rgBarPoint = e.Y
        Call updateSubUpDown()

        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)

        fDragging = True

        'マウス移動範囲の制限
        Dim screenDispPoint As Point = PointToScreen(RedGreenBar.Location)
        ' The bar's form-relative Location is converted to screen coordinates, because Cursor.Clip
        ' takes a screen rectangle. This keeps the cursor on the bar for the whole drag.
        Dim screenRect As Rectangle = New Rectangle( _
        screenDispPoint.X, screenDispPoint.Y, _
        RedGreenBar.Width, RedGreenBar.Height)
        Cursor.Clip = screenRect
        ' The plain createRGBtable is used here, so the ramp's top row is the picked pixel itself,
        ' with no rescaling to 255.
        Call createRGBtable(Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0))
        Call updatePalette()
    End Sub

    Private Sub RedGreenBar_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
            Handles RedGreenBar.MouseMove
        ' Movement without a prior MouseDown on a bar is ignored.
        If fDragging = False Then Exit Sub

        Dim p As New Point(e.X, e.Y)
        If p.X < 0 Then
            p.X = 0
        End If
        If p.X >= main.rg_bmp.Width Then
            p.X = main.rg_bmp.Width - 1
        End If
        If p.Y < 0 Then
            p.Y = 0
        End If
        If p.Y >= main.rg_bmp.Height Then
            p.Y = main.rg_bmp.Height - 1
        End If

        Dim col As Color = main.rg_bmp.GetPixel(p.X, p.Y)
        redUpDown.Value = col.R
        greenUpDown.Value = col.G
        subBarPoint = 0
        Call updateSubUpDown()

        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)

        rgBarPoint = e.Y

        Call createRGBtable(Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0))
        Call updatePalette()
    End Sub
    ''' <summary>
    ''' Releases the cursor clip; any bar's MouseUp ends the shared drag state.
    ''' </summary>
    Private Sub RedGreenBar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles RedGreenBar.MouseUp
        Cursor.Clip = Rectangle.Empty
        fDragging = False
    End Sub

    Private Sub WhiteBar_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WhiteBar.MouseDown
        ' The flag stays raised for the whole drag and is cleared in WhiteBar_MouseUp.
        fNotChangeRG = True
        Call updateWhiteBarCursor(e)
        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)

        fDragging = True

        'マウス移動範囲の制限
        Dim screenDispPoint As Point = PointToScreen(WhiteBar.Location)
        Dim screenRect As Rectangle = New Rectangle( _
        screenDispPoint.X, screenDispPoint.Y, _
        WhiteBar.Width, WhiteBar.Height)
        Cursor.Clip = screenRect
    End Sub

    Private Sub WhiteBar_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
          Handles WhiteBar.MouseMove
        If fDragging = False Then Exit Sub
        Call updateWhiteBarCursor(e)
        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)

    End Sub

    Private Sub WhiteBar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles WhiteBar.MouseUp
        Cursor.Clip = Rectangle.Empty
        fDragging = False
        fNotChangeRG = False
    End Sub
    Private Sub updateWhiteBarCursor(ByVal e As System.Windows.Forms.MouseEventArgs)
        Call updateWhiteBarCursor(e.Y)
    End Sub
    ''' <summary>
    ''' Converts a y coordinate to a white level through tableWhite. With a height of 256, y = 0
    ''' gives idx 255 and white 255, and a y below the bar clamps to idx 0 and white 0. wBarPoint
    ''' keeps the unclamped y.
    ''' </summary>
    Private Sub updateWhiteBarCursor(ByVal y As Integer)

        wBarPoint = y

        Dim idx As Integer

        idx = SUBBAR_HEIGHT - 1 - wBarPoint

        If idx < 0 Then
            idx = 0
        ElseIf idx > SUBBAR_HEIGHT - 1 Then
            idx = SUBBAR_HEIGHT - 1
        End If
        isMouseCtrl = True

        ' Raising isMouseCtrl makes WhiteUpDown_ValueChanged return at once, so the ramp and the
        ' other markers stay as they are.
        Call updateWhiteText(tableWhite(idx))

        isMouseCtrl = False
        Call updatePalette()
    End Sub

    Private Sub updateWhiteText(ByVal anotherValue As Integer)
        WhiteUpDown.Value = anotherValue
    End Sub

    ''' <summary>
    ''' Refresh paints each control immediately, so paint handlers see the values set just before.
    ''' </summary>
    Private Sub updatePalette()
        colorBox.Refresh()
        RedGreenBar.Refresh()
        WhiteBar.Refresh()
        SubBar.Refresh()
    End Sub

    ''' <summary>
    ''' The accepted color is stored in history before closing. The caller can then read the result
    ''' through getColor and getAnother.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click

        Call addHistory(Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0), WhiteUpDown.Value)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Adds a color and white level unless that exact pair is already present. Blue is always
    ''' stored as 0. With 10 entries, the oldest (index 0) is dropped before appending, so the count
    ''' stays at 10.
    ''' </summary>
    Public Sub addHistory(ByVal col As Color, ByVal anotherValue As Integer)
        'すでに履歴にあるかどうか確認
        For i As Integer = 0 To history.Count - 1

            If col = CType(getHistoryColor(i), Color) And _
                anotherValue = history(i)(3) Then
                Exit Sub
            End If
        Next

        If history.Count < 10 Then
            history.Add({col.R, col.G, 0, anotherValue})
        Else
            history.RemoveAt(0)
            history.Add({col.R, col.G, 0, anotherValue})
        End If

        Call updatePalette()
    End Sub

    ''' <summary>
    ''' Returns a boxed Color built from the first three entry values; callers convert it back with
    ''' CType or an implicit conversion.
    ''' </summary>
    Public Function getHistoryColor(ByVal index As Integer) As Object
        Return Color.FromArgb(history(index)(0), _
            history(index)(1), _
            history(index)(2))
    End Function

    Public Function getUserColor(ByVal index As Integer) As Object
        Return Color.FromArgb(userColorList(index)(0), _
            userColorList(index)(1), _
            userColorList(index)(2))
    End Function

    ''' <summary>
    ''' Swatch i covers x = 2 + 15*i to 12 + 15*i and y = 2 to 12. A click at (20, 5) hits swatch 1
    ''' (x 17 to 27). Left button loads the entry; right button deletes it.
    ''' </summary>
    Private Sub historyPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles historyPanel.MouseDown
        Dim r As New Rectangle
        For i As Integer = 0 To history.Count - 1
            r = New Rectangle(2 + i * 15, 2, 10, 10)
            If r.Contains(e.Location) Then
                'ヒストグラムの色を押した場合
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    Call setAllDataFromColor(getHistoryColor(i), history(i)(3))


                    main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)

                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    'ヒストグラムの色を長押しした場合
                    history.RemoveAt(i)
                    historyPanel.Refresh()
                End If
                ' Leaving after the first hit matters because RemoveAt shifts the later entries
                ' down, which would make further indices wrong.
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same hit test as historyPanel_MouseDown, applied to userColorList.
    ''' </summary>
    Private Sub userColorPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles userColorPanel.MouseDown
        Dim r As New Rectangle
        For i As Integer = 0 To userColorList.Count - 1
            r = New Rectangle(2 + i * 15, 2, 10, 10)
            If r.Contains(e.Location) Then
                'ヒストグラムの色を押した場合
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    Call setAllDataFromColor(getUserColor(i), userColorList(i)(3))

                    main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    'ヒストグラムの色を長押しした場合
                    userColorList.RemoveAt(i)
                    userColorPanel.Refresh()
                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each swatch is a 10×10 square of the stored color with a 5×5 grey square inside, set 3
    ''' pixels in, whose grey level is the stored white value.
    ''' </summary>
    Private Sub historyPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles historyPanel.Paint
        Dim g As Graphics = e.Graphics
        Dim col As Color
        Dim colN As Integer

        If history.Count > 0 Then
            For i As Integer = 0 To history.Count - 1

                col = getHistoryColor(i)
                Using br As New SolidBrush(col)
                    g.FillRectangle(br, 2 + i * 15, 2, 10, 10)
                End Using

                colN = history(i)(3)
                col = Color.FromArgb(colN, colN, colN)
                Using br As New SolidBrush(col)
                    g.FillRectangle(br, 2 + i * 15 + 3, 5, 5, 5)
                End Using

                g.DrawRectangle(Pens.Black, 2 + i * 15, 2, 10, 10)
            Next
        End If
    End Sub

    Private Sub colorBox_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles colorBox.Paint
        Dim g As Graphics = e.Graphics
        Dim B As SolidBrush

        Dim idx As Integer
        idx = SUBBAR_HEIGHT - 1 - wBarPoint

        If idx < 0 Then
            idx = 0
        ElseIf idx > SUBBAR_HEIGHT - 1 Then
            idx = SUBBAR_HEIGHT - 1
        End If

        ' The preview shows red and green only, with blue 0; the white level does not appear here.
        B = New SolidBrush(Color.FromArgb(255, redUpDown.Value, greenUpDown.Value, 0))
        g.FillRectangle(B, 0, 0, colorBox.Width, colorBox.Height)
        g.DrawRectangle(Pens.Black, 0, 0, colorBox.Width - 1, colorBox.Height - 1)

        B.Dispose()
    End Sub

    ''' <summary>
    ''' Clicking the preview saves the current color into the user-color list.
    ''' </summary>
    Private Sub colorBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colorBox.MouseDown
        addUserColor(4, Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0), WhiteUpDown.Value)
    End Sub

    Private Sub userColorPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles userColorPanel.Paint
        Dim g As Graphics = e.Graphics
        Dim col As Color
        Dim colN As Integer


        If userColorList.Count > 0 Then
            For i As Integer = 0 To userColorList.Count - 1

                col = getUserColor(i)
                Using br As New SolidBrush(col)
                    g.FillRectangle(br, 2 + i * 15, 2, 10, 10)
                End Using

                colN = userColorList(i)(3)
                col = Color.FromArgb(colN, colN, colN)
                Using br As New SolidBrush(col)
                    g.FillRectangle(br, 2 + i * 15 + 3, 5, 5, 5)
                End Using

                g.DrawRectangle(Pens.Black, 2 + i * 15, 2, 10, 10)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same duplicate check and 10-entry cap as addHistory. Afterwards the whole form is refreshed,
    ''' so userColorPanel, which updatePalette skips, is repainted too.
    ''' </summary>
    Public Sub addUserColor(ByVal type As Integer, ByVal col As Color, ByVal anotherValue As Integer)
        'すでに履歴にあるかどうか確認
        For i As Integer = 0 To userColorList.Count - 1

            If col = CType(getUserColor(i), Color) And _
                anotherValue = userColorList(i)(3) Then
                Exit Sub
            End If
        Next

        If userColorList.Count < 10 Then
            userColorList.Add({col.R, col.G, 0, anotherValue})
        Else
            userColorList.RemoveAt(0)
            userColorList.Add({col.R, col.G, 0, anotherValue})
        End If

        Call Me.Refresh()
    End Sub

    ''' <summary>
    ''' Blue is always 0 here; the white level is read separately through getAnother.
    ''' </summary>
    Public Function getColor() As Color
        Return Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0)
    End Function

    Public Function getAnother() As Integer
        Return WhiteUpDown.Value
    End Function


    ''' <summary>
    ''' Fills each table with a linear ramp from 0 at index 0 to the channel value at the last
    ''' index, rounding the accumulated Double on assignment. With a height of 256 and a channel of
    ''' 128, the step is about 0.502 and row 255 holds 128.
    ''' </summary>
    Private Sub createRGBtable(ByVal color As Color)
        Dim i As Integer
        Dim dat As Double
        Dim value As Double

        Dim c As Color = color

        ' Black is replaced by white, so the ramp becomes a grey scale instead of a column of
        ' zeros.
        If color.R = 0 And color.G = 0 And color.B = 0 Then

            c = Color.White
        End If


        '赤用のテーブル生成
        dat = 0
        value = c.R / (SUBBAR_HEIGHT - 1)

        For i = 0 To SUBBAR_HEIGHT - 1
            tableRed(i) = dat

            dat += value
        Next

        '緑用のテーブル生成
        dat = 0
        value = c.G / (SUBBAR_HEIGHT - 1)
        For i = 0 To SUBBAR_HEIGHT - 1
            tableGreen(i) = dat

            dat += value
        Next

        '青用のテーブル生成
        dat = 0
        value = c.B / (SUBBAR_HEIGHT - 1)
        For i = 0 To SUBBAR_HEIGHT - 1
            tableBlue(i) = dat

            dat += value
        Next
    End Sub
    ''' <summary>
    ''' While raised, setAllDataFromColor keeps the current ramp and only relocates the marker
    ''' inside it. The channel up-downs and SubBar input raise it for the span of their update.
    ''' </summary>
    Public fNotChangeRG As Boolean
    ''' <summary>
    ''' Despite the variable names, this finds the largest channel and scales all channels by 255
    ''' divided by it. a = max / 2.55, so ch / a * 100 = ch * 255 / max. For (100, 50, 0): a ≈
    ''' 39.22, g = 127.5, which rounds to 128 when passed to FromArgb.
    ''' </summary>
    Private Sub createRGBtable2(ByVal color As Color)
        Dim dat, value, a, b As Double
        Dim r, g, b2 As Double
        Dim minColor, minColorIdx As Integer


        r = color.R
        b2 = color.B
        g = color.G
        minColor = 0
        minColorIdx = -1
        b = 255 / 100
        dat = 0
        a = 0
        value = 0

        ' Black passes Color.Black to createRGBtable, which turns it into a white-to-black grey
        ' ramp.
        If color.R = 0 And color.G = 0 And color.B = 0 Then
            createRGBtable(Color.Black)
            Exit Sub
        End If

        ' Ties go to the later channel: when red equals green, green is chosen.
        If color.R > color.G Then
            minColor = color.R
            minColorIdx = 0
        Else
            minColor = color.G
            minColorIdx = 1
        End If
        If color.B > minColor Then
            minColor = color.B
            minColorIdx = 2
        End If

        ' a is zero only when every channel is zero, and that case has already returned, so the a
        ' = 0 branches below are not reached from this path.
        a = minColor / b

        If minColorIdx = 0 Then
            r = 255
            If a = 0 Then
                g = 0
                b2 = 0
            Else
                dat = color.G / a
                g = dat * 100
                If g < 0 Then
                    g = 0
                End If

                dat = color.B / a
                b2 = dat * 100
                If b2 < 0 Then
                    b2 = 0
                End If
            End If
        ElseIf minColorIdx = 1 Then
            g = 255
            If a = 0 Then
                r = 0
                b2 = 0
            Else
                dat = color.R / a
                r = dat * 100
                If r < 0 Then
                    r = 0
                End If

                dat = color.B / a
                b2 = dat * 100
                If b2 < 0 Then
                    b2 = 0
                End If
            End If
        ElseIf minColorIdx = 2 Then
            b2 = 255
            If a = 0 Then
                r = 0
                g = 0
            Else
                dat = color.R / a
                r = dat * 100
                If r < 0 Then
                    r = 0
                End If

                dat = color.G / a
                g = dat * 100
                If g < 0 Then
                    g = 0
                End If
            End If
        End If

        ' The Double channels are rounded to Integer when passed to FromArgb.
        Call createRGBtable(Color.FromArgb(r, g, b2))

    End Sub
    ''' <summary>
    ''' Paints one-pixel rows from the top. Row i uses table index SUBBAR_HEIGHT - 1 - i, so the
    ''' brightest entry is at the top and 0 is at the bottom.
    ''' </summary>
    Private Sub subBar_Paint(ByVal sender As System.Object, _
          ByVal e As System.Windows.Forms.PaintEventArgs) Handles SubBar.Paint

        Dim g As Graphics = e.Graphics

        Dim solidBrush1 As SolidBrush

        solidBrush1 = New SolidBrush(Color.Black)

        Dim i As Integer
        Dim idx As Integer
        For i = 0 To SUBBAR_HEIGHT - 1
            idx = SUBBAR_HEIGHT - 1 - i
            solidBrush1.Color = Color.FromArgb(255, tableRed(idx), tableGreen(idx), tableBlue(idx))
            g.FillRectangle(solidBrush1, 0, i, SUBBAR_WIDTH, 1)
        Next

        ' subBarPoint is rounded with CInt so the triangles land on whole pixels.
        Dim ps As Point() = {New Point(6, CInt(subBarPoint)), New Point(0, CInt(subBarPoint - 6)), New Point(0, CInt(subBarPoint + 6))}
        solidBrush1.Color = Color.Black
        g.FillPolygon(solidBrush1, ps)

        Dim ps2 As Point() = {New Point(SUBBAR_WIDTH - 6, CInt(subBarPoint)), New Point(SUBBAR_WIDTH, CInt(subBarPoint - 6)), New Point(SUBBAR_WIDTH, CInt(subBarPoint + 6))}
        solidBrush1.Color = Color.White
        g.FillPolygon(solidBrush1, ps2)

        solidBrush1.Dispose()
    End Sub

    ''' <summary>
    ''' A press immediately picks the ramp row under the cursor, then starts a clipped drag like the
    ''' other bars.
    ''' </summary>
    Private Sub subBar_MouseDown(ByVal sender As System.Object, _
      ByVal e As System.Windows.Forms.MouseEventArgs) Handles SubBar.MouseDown

        fNotChangeRG = True
        Call updateSubBarCursor(e)

        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)


        fDragging = True

        'マウス移動範囲の制限
        Dim screenDispPoint As Point = PointToScreen(SubBar.Location)
        Dim screenRect As Rectangle = New Rectangle( _
        screenDispPoint.X, screenDispPoint.Y, _
        SubBar.Width, SubBar.Height)
        Cursor.Clip = screenRect

    End Sub

    Private Sub subBar_MouseMove(ByVal sender As System.Object, _
      ByVal e As System.Windows.Forms.MouseEventArgs) Handles SubBar.MouseMove
        ' The cursor is hidden only once per drag. fCursorHide records this so that MouseUp calls
        ' Cursor.Show exactly once.
        If fDragging = True Then
            If fCursorHide = False Then
                Cursor.Hide()
                fCursorHide = True
            End If
            Call updateSubBarCursor(e)

            main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)
        End If
    End Sub

    ''' <summary>
    ''' The release position is applied and sent once more before the drag state, the clip, the
    ''' hidden cursor and fNotChangeRG are reset.
    ''' </summary>
    Private Sub subBar_MouseUp(ByVal sender As System.Object, _
      ByVal e As System.Windows.Forms.MouseEventArgs) Handles SubBar.MouseUp

        Call updateSubBarCursor(e)
        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)
        fDragging = False
        Cursor.Clip = Rectangle.Empty

        If fCursorHide = True Then
            Cursor.Show()
            fCursorHide = False
        End If
        fNotChangeRG = False

    End Sub
    ''' <summary>
    ''' Places the SubBar marker for a color. Any channel at 255 puts it at the top and black puts
    ''' it at the bottom. Otherwise the largest channel is looked up in its own table, counting rows
    ''' from the bottom.
    ''' </summary>
    Private Sub setSubBarPoint(ByVal color As Color)
        Dim i, dat, minColor, minSub As Integer
        Dim ptr() As Integer
        Dim r, g, b As Double

        r = color.R
        b = color.B
        g = color.G

        minColor = 0
        minSub = 999

        If color.R = 255 Or color.G = 255 Or color.B = 255 Then
            subBarPoint = 0
            Call updateSubUpDown()
            Exit Sub
        End If
        If color.R = 0 And color.G = 0 And color.B = 0 Then
            subBarPoint = SUBBAR_HEIGHT - 1
            Call updateSubUpDown()
            Exit Sub
        End If


        ' Ties go to green and then to blue, the same rule createRGBtable2 uses, so the lookup
        ' table matches the channel that set the ramp's scale.
        If color.R > color.G Then
            minColor = color.R
            ptr = tableRed
        Else
            minColor = color.G
            ptr = tableGreen
        End If
        If color.B > minColor Then

            minColor = color.B
            ptr = tableBlue

        End If

        ' The first row whose value equals the channel places the marker at SUBBAR_HEIGHT - 1 - i.
        For i = 0 To ptr.Length - 1

            ' With a ramp built for (100, 50, 0) at height 256, tableRed(i) = i, so red 100
            ' matches at i = 100 and the marker goes to y = 155.
            If ptr(i) = minColor Then
                subBarPoint = SUBBAR_HEIGHT - 1 - i
                Call updateSubUpDown()
                Exit Sub
            ElseIf ptr(i) > minColor Then
                ' When no row matches exactly, the marker goes to the last row below the value,
                ' one pixel lower. Row 0 is 0 and never exceeds the positive channel value, so i -
                ' 1 is at least 0 here.
                subBarPoint = SUBBAR_HEIGHT - 1 - (i - 1)
                If subBarPoint < 0 Then
                    subBarPoint = 0
                End If
                Call updateSubUpDown()
                Exit Sub
            End If

            ' minSub tracks the smallest gap seen. It is used only when every row stays below the
            ' channel value, which can happen when fNotChangeRG has kept an older, dimmer ramp.
            dat = Math.Max(ptr(i), minColor) - Math.Min(ptr(i), minColor)
            If dat < minSub Then
                minSub = dat
            End If
        Next
        ' Fallback: the marker goes to the first row whose gap equals the smallest one found.
        For i = 0 To ptr.Length - 1
            If Math.Max(ptr(i), minColor) - Math.Min(ptr(i), minColor) = minSub Then
                subBarPoint = SUBBAR_HEIGHT - 1 - i
                Call updateSubUpDown()
                Exit Sub
            End If
        Next
        Call updateSubUpDown()
    End Sub

    ''' <summary>
    ''' Shows the marker height as a percentage. With a height of 256, the row index is rounded from
    ''' subBarPoint and scaled by 100 / 255, so idx 100 gives about 39.2 and the top row gives 100.
    ''' </summary>
    Public Sub updateSubUpDown()
        Dim idx As Integer

        isMouseCtrl = True

        idx = SUBBAR_HEIGHT - 1 - subBarPoint

        If idx < 0 Then
            idx = 0
        ElseIf idx > SUBBAR_HEIGHT - 1 Then
            idx = SUBBAR_HEIGHT - 1
        End If

        ' isMouseCtrl, raised above, keeps subUpDown_ValueChanged from turning this value back
        ' into a position.
        subUpDown.Value = idx / ((SUBBAR_HEIGHT - 1) / 100)
        subUpDown.Refresh()

        isMouseCtrl = False
    End Sub

    ''' <summary>
    ''' Moves the SubBar marker to y, then sets red and green from the clamped ramp row. The blue
    ''' table entry is passed along but not shown, since updateRGBtext uses only red and green.
    ''' </summary>
    Private Sub updateSubBarCursor(ByVal y As Integer)
        Dim idx As Integer

        subBarPoint = y

        idx = SUBBAR_HEIGHT - 1 - subBarPoint

        If idx < 0 Then
            idx = 0
        ElseIf idx > SUBBAR_HEIGHT - 1 Then
            idx = SUBBAR_HEIGHT - 1
        End If

        isMouseCtrl = True

        Call updateRGBtext(Color.FromArgb(tableRed(idx), tableGreen(idx), tableBlue(idx)))
        isMouseCtrl = False

        Call updateSubUpDown()

        Call updatePalette()

    End Sub

    Private Sub updateSubBarCursor(ByVal e As System.Windows.Forms.MouseEventArgs)
        Call updateSubBarCursor(e.Y)
    End Sub

    ''' <summary>
    ''' Only red and green are copied; callers raise isMouseCtrl so the up-downs do not re-run their
    ''' handlers.
    ''' </summary>
    Private Sub updateRGBtext(ByVal color As Color)
        redUpDown.Value = color.R
        greenUpDown.Value = color.G

        colorBox.Refresh()
    End Sub

    ''' <summary>
    ''' Inverse of updateSubUpDown. With a height of 256 and a value of 50, subBarPoint = 255 -
    ''' 127.5 = 127.5, and idx = 127.5 rounds to 128 on assignment to Integer.
    ''' </summary>
    Private Sub subUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles subUpDown.ValueChanged
        If isMouseCtrl = True Then Exit Sub

        Dim idx As Integer

        fNotChangeRG = True

        subBarPoint = SUBBAR_HEIGHT - 1 - (subUpDown.Value * ((SUBBAR_HEIGHT - 1) / 100))


        idx = SUBBAR_HEIGHT - 1 - subBarPoint

        If idx < 0 Then
            idx = 0
        ElseIf idx > SUBBAR_HEIGHT - 1 Then
            idx = SUBBAR_HEIGHT - 1
        End If

        isMouseCtrl = True
        Call updateRGBtext(Color.FromArgb(tableRed(idx), tableGreen(idx), tableBlue(idx)))
        isMouseCtrl = False

        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)
        Call updatePalette()
        fNotChangeRG = False
    End Sub


    ''' <summary>
    ''' Typing a channel keeps the current ramp and only relocates the SubBar marker, then sends the
    ''' color.
    ''' </summary>
    Private Sub redUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles redUpDown.ValueChanged
        If isMouseCtrl = True Then Exit Sub
        fNotChangeRG = True

        Call setAllDataFromColor(Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0), WhiteUpDown.Value)

        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)

        fNotChangeRG = False
    End Sub

    Private Sub greenUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles greenUpDown.ValueChanged
        If isMouseCtrl = True Then Exit Sub
        fNotChangeRG = True

        Call setAllDataFromColor(Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0), WhiteUpDown.Value)

        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)
        fNotChangeRG = False
    End Sub

    ''' <summary>
    ''' Editing the white value runs the same full reload with the ramp held, which moves the white
    ''' marker through the tableWhite scan.
    ''' </summary>
    Private Sub WhiteUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhiteUpDown.ValueChanged
        If isMouseCtrl = True Then Exit Sub
        fNotChangeRG = True

        Call setAllDataFromColor(Color.FromArgb(redUpDown.Value, greenUpDown.Value, 0), WhiteUpDown.Value)

        main.sendGroupSimulate(Color.FromArgb(redUpDown.Value, greenUpDown.Value, WhiteUpDown.Value), 0, groupId)
        fNotChangeRG = False
    End Sub

    ''' <summary>
    ''' Sub-bar ramps indexed from dark (0) to bright (the last index); they are sized in the
    ''' constructor and filled only by createRGBtable.
    ''' </summary>
    Public tableRed() As Integer
    Public tableGreen() As Integer
    Public tableBlue() As Integer
End Class
