''' <summary>
''' A modal dialog for picking two channel levels, each chosen on its own vertical gradient bar or
''' numeric up-down and carried together as the red and green parts of a Color with blue fixed at 0.
''' setColors must run first, because cursor placement, mouse picking and painting all read the two
''' gradient bitmaps it builds. setColorParam then loads a starting color and takes over the
''' caller's history and user-color lists. Changes from a bar, an up-down or a swatch end in
''' main.sendGroupSimulate with the packed color and groupId, plus a repaint. OK records the color
''' in a history strip; that strip and the user-color strip each keep at most ten swatches.
''' </summary>
Public Class TwoChannelColorPalette

    Private main As MainForm
    ''' <summary>
    ''' Gradient images for the two bars, built by setColors; painting, picking and cursor placement
    ''' all read them.
    ''' </summary>
    Private firstBmp, secondBmp As Bitmap
    Private firstColor, secondColor As Color
    ''' <summary>
    ''' Size of SecondColorBar, captured once in the constructor.
    ''' </summary>
    Public SUBBAR_HEIGHT, SUBBAR_WIDTH As Integer
    ''' <summary>
    ''' Pixel row of each bar's cursor triangles, measured from the bar's top.
    ''' </summary>
    Private firstBarPoint, secondBarPoint As Integer
    ''' <summary>
    ''' Each entry is a four-element array {first level, second level, 0, extra value}.
    ''' </summary>
    Public history As New List(Of Integer())
    Public userColorList As New List(Of Integer())

    ''' <summary>
    ''' isMouseCtrl, while True, makes both up-down ValueChanged handlers return at once; fDragging
    ''' is shared by both bars and gates their MouseMove handlers.
    ''' </summary>
    Public fDragging, fCursorHide, isMouseCtrl As Boolean
    Public groupId As Integer

    Public Sub New(ByVal _main As MainForm)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' 初期化処理を InitializeComponent() 呼び出しの後で追加します。
        Me.StartPosition = FormStartPosition.CenterParent
        ' The bitmaps are still Nothing here, so setColors has to be called before the form
        ' paints.
        main = _main
        SUBBAR_HEIGHT = SecondColorBar.Height
        SUBBAR_WIDTH = SecondColorBar.Width
    End Sub
    Public Sub setTitle(ByVal str As String)
        Me.Text = str
    End Sub
    Public Sub setColorNames(ByVal first As String, ByVal second As String)
        FirstColorLabel.Text = first
        SecondColorLabel.Text = second
    End Sub
    Public Sub setColors(ByVal first As Color, ByVal second As Color)
        firstColor = first
        secondColor = second
        ' The gradient spans rows 0 to 160 of a 162-row bitmap, going from the given color at the
        ' top to black; row 161 is then filled solid black so that the last row is black too.
        Dim r As New RectangleF(0, 0, 22, 161)
        Dim g As Graphics
        Dim b As Drawing2D.LinearGradientBrush
        firstBmp = New Bitmap(22, 162)
        g = Graphics.FromImage(firstBmp)
        b = New Drawing2D.LinearGradientBrush(r, firstColor, Color.Black, Drawing2D.LinearGradientMode.Vertical)
        ' With gamma correction off, the brush blends linearly in sRGB values, and the pixels that
        ' setFirstBarCorsor later searches follow that blend.
        b.GammaCorrection = False
        g.FillRectangle(b, r)
        g.FillRectangle(Brushes.Black, New Rectangle(0, 161, 22, 1))
        secondBmp = New Bitmap(22, 162)
        g = Graphics.FromImage(secondBmp)
        b = New Drawing2D.LinearGradientBrush(r, secondColor, Color.Black, Drawing2D.LinearGradientMode.Vertical)
        b.GammaCorrection = False
        g.FillRectangle(b, r)
        g.FillRectangle(Brushes.Black, New Rectangle(0, 161, 22, 1))
    End Sub

    ''' <summary>
    ''' The two lists are stored by reference, so additions and removals made in this dialog change
    ''' the caller's lists as well.
    ''' </summary>
    Public Sub setColorParam(ByVal col As Color, ByVal w As Integer, ByVal _historyList As List(Of Integer()), ByVal _userColorList As List(Of Integer()))
        setAllDataFromColor(col, w)
        history = _historyList
        userColorList = _userColorList
        ' setAllDataFromColor keeps the ValueChanged handlers from sending, so the single send for
        ' the loaded color happens here.
        main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)
    End Sub

    Private Sub setAllDataFromColor(ByVal col As Color, ByVal w As Integer)
        ' The flag stops each up-down assignment from firing its ValueChanged handler, which would
        ' move one cursor and send a partial color; both cursors are placed explicitly below
        ' instead.
        isMouseCtrl = True
        FirstUpDown.Value = col.R
        SecondUpDown.Value = col.G
        isMouseCtrl = False

        setFirstBarCorsor(col.R)
        setSecondBarCorsor(col.G)
        updatePalette()
    End Sub

    '-----plate-----

    Private Sub setFirstBarCorsor(ByVal level As Integer)
        Dim p As Integer = 0
        Dim tempDiff As Integer
        Dim targetLevel As Integer = Common.getColorFromLavel(firstColor, level).R
        Dim current() As Color = {firstBmp.GetPixel(0, 0)}
        tempDiff = Math.Abs(CInt(current(0).R) - targetLevel)
        For index As Integer = 1 To firstBmp.Height - 1

            current(0) = firstBmp.GetPixel(0, index)
            If Math.Abs(CInt(current(0).R) - targetLevel) < tempDiff Then
                p = index
                tempDiff = Math.Abs(CInt(current(0).R) - targetLevel)
            End If
        Next
        firstBarPoint = p
    End Sub

    ''' <summary>
    ''' Same nearest-row search as setFirstBarCorsor, run on the second bitmap. It also matches on
    ''' the red component of the target color.
    ''' </summary>
    Private Sub setSecondBarCorsor(ByVal level As Integer)
        Dim p As Integer = 0
        Dim tempDiff As Integer
        Dim targetLevel As Integer = Common.getColorFromLavel(secondColor, level).R
        Dim current() As Color = {secondBmp.GetPixel(0, 0)}
        tempDiff = Math.Abs(CInt(current(0).R) - targetLevel)
        For index As Integer = 1 To secondBmp.Height - 1

            current(0) = secondBmp.GetPixel(0, index)
            If Math.Abs(CInt(current(0).R) - targetLevel) < tempDiff Then
                p = index
                tempDiff = Math.Abs(CInt(current(0).R) - targetLevel)
            End If
        Next
        secondBarPoint = p
    End Sub

    Private Sub FirstColorBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FirstColorBar.Paint
        Dim g As Graphics = e.Graphics
        Dim w As Integer = FirstColorBar.Width
        Dim brush As New SolidBrush(Color.Black)
        g.DrawImage(firstBmp, 0, 0)
        ' Three points form a 6-pixel triangle on the left edge that points right at the cursor
        ' row; the white one drawn next mirrors it on the right edge.
        Dim ps1 As Point() = {New Point(6, firstBarPoint), New Point(0, firstBarPoint - 6), New Point(0, firstBarPoint + 6)}

        brush.Color = Color.Black
        g.FillPolygon(brush, ps1)
        Dim ps2 As Point() = {New Point(w - 6, firstBarPoint), New Point(w, firstBarPoint - 6), New Point(w, firstBarPoint + 6)}
        brush.Color = Color.White
        g.FillPolygon(brush, ps2)
        brush.Dispose()
    End Sub
    Private Sub SecondColorBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SecondColorBar.Paint
        Dim g As Graphics = e.Graphics
        Dim b As New Drawing2D.LinearGradientBrush(g.VisibleClipBounds, Color.White, Color.Black, Drawing2D.LinearGradientMode.Vertical)
        Dim brush As New SolidBrush(Color.Black)
        Dim w As Integer = SecondColorBar.Width
        g.DrawImage(secondBmp, 0, 0)
        Dim p1 As Point() = {New Point(6, secondBarPoint), New Point(0, secondBarPoint - 6), New Point(0, secondBarPoint + 6)}

        brush.Color = Color.Black
        g.FillPolygon(brush, p1)
        Dim p2 As Point() = {New Point(w - 6, secondBarPoint), New Point(w, secondBarPoint - 6), New Point(w, secondBarPoint + 6)}
        brush.Color = Color.White
        g.FillPolygon(brush, p2)
        brush.Dispose()
        b.Dispose()
    End Sub

    ''' <summary>
    ''' The point is clamped to the bitmap so GetPixel cannot go out of range, and the sampled pixel
    ''' is turned back into a level. If the level changes, the assignment fires
    ''' FirstUpDown_ValueChanged, which snaps the cursor and sends. The cursor is then set to the
    ''' raw e.Y, and the color is sent again.
    ''' </summary>
    Private Sub FirstColorBar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles FirstColorBar.MouseDown

        Dim p As New Point(e.X, e.Y)
        If p.X < 0 Then p.X = 0
        If p.X >= firstBmp.Width Then p.X = firstBmp.Width - 1
        If p.Y < 0 Then p.Y = 0
        If p.Y >= firstBmp.Height Then p.Y = firstBmp.Height - 1
        Dim col As Color = firstBmp.GetPixel(p.X, p.Y)
        FirstUpDown.Value = Common.getLevelFromColor(firstColor, col)
        firstBarPoint = e.Y

        main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)

        fDragging = True

        Dim scp As Point
        ' The pointer is confined to the bar's screen rectangle for the whole drag, so a drag
        ' cannot leave the bar; MouseUp frees it again.
        scp = Me.PointToScreen(FirstColorBar.Location)
        Dim cr As New Rectangle(scp.X, scp.Y, FirstColorBar.Width, FirstColorBar.Height)
        Cursor.Clip = cr
        updatePalette()
    End Sub

    ''' <summary>
    ''' Runs only between MouseDown and MouseUp. It repeats the clamp, sample and send steps on
    ''' every move.
    ''' </summary>
    Private Sub FirstColorBar_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles FirstColorBar.MouseMove
        If fDragging = False Then Return

        Dim p As New Point(e.X, e.Y)
        If p.X < 0 Then p.X = 0
        If p.X >= firstBmp.Width Then p.X = firstBmp.Width - 1
        If p.Y < 0 Then p.Y = 0
        If p.Y >= firstBmp.Height Then p.Y = firstBmp.Height - 1
        Dim col As Color = firstBmp.GetPixel(p.X, p.Y)
        FirstUpDown.Value = Common.getLevelFromColor(firstColor, col)

        main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)

        firstBarPoint = e.Y
        updatePalette()
    End Sub

    Private Sub FirstColorBar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles FirstColorBar.MouseUp
        ' Rectangle.Empty removes the clip set in MouseDown; fDragging is cleared so stray moves
        ' are ignored.
        Cursor.Clip = Rectangle.Empty
        fDragging = False
    End Sub

    ''' <summary>
    ''' Mirrors FirstColorBar_MouseDown for the second bar and its up-down.
    ''' </summary>
    Private Sub SecondColorBar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SecondColorBar.MouseDown

        Dim p As New Point(e.X, e.Y)
        If p.X < 0 Then p.X = 0
        If p.X >= secondBmp.Width Then p.X = secondBmp.Width - 1
        If p.Y < 0 Then p.Y = 0
        If p.Y >= secondBmp.Height Then p.Y = secondBmp.Height - 1
        Dim col As Color = secondBmp.GetPixel(p.X, p.Y)
        SecondUpDown.Value = Common.getLevelFromColor(secondColor, col)
        secondBarPoint = e.Y

        main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)

        fDragging = True

        Dim scp As Point
        scp = Me.PointToScreen(SecondColorBar.Location)
        Dim cr As New Rectangle(scp.X, scp.Y, SecondColorBar.Width, SecondColorBar.Height)
        Cursor.Clip = cr
        updatePalette()
    End Sub

    Private Sub SecondColorBar_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SecondColorBar.MouseMove
        If fDragging = False Then Return

        Dim p As New Point(e.X, e.Y)
        If p.X < 0 Then p.X = 0
        If p.X >= secondBmp.Width Then p.X = secondBmp.Width - 1
        If p.Y < 0 Then p.Y = 0
        If p.Y >= secondBmp.Height Then p.Y = secondBmp.Height - 1
        Dim col As Color = secondBmp.GetPixel(p.X, p.Y)
        SecondUpDown.Value = Common.getLevelFromColor(secondColor, col)

        main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)

        secondBarPoint = e.Y
        updatePalette()
    End Sub

    Private Sub SecondColorBar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SecondColorBar.MouseUp
        Cursor.Clip = Rectangle.Empty
        fDragging = False
    End Sub

    ''' <summary>
    ''' Repaints the preview box and both bars at once, so their triangles follow firstBarPoint and
    ''' secondBarPoint.
    ''' </summary>
    Private Sub updatePalette()
        colorBox.Refresh()
        FirstColorBar.Refresh()
        SecondColorBar.Refresh()
    End Sub

    Private Sub okButton_Click(sender As Object, e As System.EventArgs) Handles okButton.Click

        ' Only OK records the color in history; Cancel closes without touching either list.
        addHistory(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(sender As Object, e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    '-----history-----
    Public Sub addHistory(ByVal col As Color, ByVal anotherValue As Integer)
        For index As Integer = 0 To history.Count - 1
            If col = System.Drawing.Color.FromArgb(getHistoryLevelFirst(index), getHistoryLevelSecond(index), 0) And anotherValue = history(index)(3) Then Return
        Next
        If history.Count < 10 Then
            history.Add(New Integer() {col.R, col.G, 0, anotherValue})
        Else
            history.RemoveAt(0)
            history.Add(New Integer() {col.R, col.G, 0, anotherValue})
        End If
        updatePalette()
    End Sub

    Public Function getHistoryColorFirst(ByVal index As Integer) As Color
        Return Common.getColorFromLavel(firstColor, history(index)(0))
    End Function
    ''' <summary>
    ''' Round-trips the stored level through a color and back, so the returned level is whatever
    ''' getLevelFromColor yields for the color of that level.
    ''' </summary>
    Public Function getHistoryLevelFirst(ByVal index As Integer) As Integer
        Return Common.getLevelFromColor(firstColor, getHistoryColorFirst(index))
    End Function
    Public Function getHistoryColorSecond(ByVal index As Integer) As Color
        Return Common.getColorFromLavel(secondColor, history(index)(1))
    End Function
    Public Function getHistoryLevelSecond(ByVal index As Integer) As Integer
        Return Common.getLevelFromColor(secondColor, getHistoryColorSecond(index))
    End Function

    Public Function getUserColorFirst(ByVal index As Integer) As Color
        Return Common.getColorFromLavel(firstColor, userColorList(index)(0))
    End Function
    Public Function getUserLevelFirst(ByVal index As Integer) As Integer
        Return Common.getLevelFromColor(firstColor, getUserColorFirst(index))
    End Function
    Public Function getUserColorSecond(ByVal index As Integer) As Color
        Return Common.getColorFromLavel(secondColor, userColorList(index)(1))
    End Function
    Public Function getUserLevelSecond(ByVal index As Integer) As Integer
        Return Common.getLevelFromColor(secondColor, getUserColorSecond(index))
    End Function

    ''' <summary>
    ''' Swatch index i covers x from 2 + i*15 to 11 + i*15 and y from 2 to 11; index 3, for example,
    ''' spans x 47 to 56. Left click loads the swatch and passes its stored extra value; right click
    ''' removes it. Exit For is needed after a hit, because a removal shifts later entries and
    ''' shortens the list that the fixed loop bound still counts on.
    ''' </summary>
    Private Sub historyPanel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles historyPanel.MouseDown
        Dim rect As New Rectangle()
        For index As Integer = 0 To history.Count - 1
            rect = New Rectangle(2 + index * 15, 2, 10, 10)
            If rect.Contains(e.Location) Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    setAllDataFromColor(System.Drawing.Color.FromArgb(getHistoryLevelFirst(index), getHistoryLevelSecond(index), 0), history(index)(3))
                    main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    history.RemoveAt(index)
                    historyPanel.Refresh()
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same hit test and left/right handling as historyPanel_MouseDown, but for the user-color
    ''' list, and 0 is passed instead of a stored extra value.
    ''' </summary>
    Private Sub userColorPanel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles userColorPanel.MouseDown
        Dim rect As New Rectangle()
        For index As Integer = 0 To userColorList.Count - 1
            rect = New Rectangle(2 + index * 15, 2, 10, 10)
            If rect.Contains(e.Location) Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    setAllDataFromColor(System.Drawing.Color.FromArgb(getUserLevelFirst(index), getUserLevelSecond(index), 0), 0)
                    main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    userColorList.RemoveAt(index)
                    userColorPanel.Refresh()
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each swatch is a 10x10 square in the first color with a 5x5 square in the second color inset
    ''' by 3 pixels, then outlined in black; the spacing matches the hit test in
    ''' historyPanel_MouseDown.
    ''' </summary>
    Private Sub historyPanel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles historyPanel.Paint
        Dim g As Graphics = e.Graphics
        Dim c As Color
        If history.Count > 0 Then
            For index As Integer = 0 To history.Count - 1
                c = getHistoryColorFirst(index)
                Using sb As New SolidBrush(c)
                    g.FillRectangle(sb, 2 + index * 15, 2, 10, 10)
                End Using
                c = getHistoryColorSecond(index)
                Using sb As New SolidBrush(c)
                    g.FillRectangle(sb, 2 + index * 15 + 3, 5, 5, 5)
                End Using
                g.DrawRectangle(Pens.Black, 2 + index * 15, 2, 10, 10)
            Next
        End If
    End Sub

    Private Sub colorBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles colorBox.Paint
        Dim g As Graphics = e.Graphics
        Dim p As Integer
        p = SUBBAR_HEIGHT - 1 - secondBarPoint
        If p < 0 Then
            p = 0
        ElseIf p > SUBBAR_HEIGHT - 1 Then
            p = SUBBAR_HEIGHT - 1
        End If
        ' The preview shows only the first channel at its current level.
        Dim brush As New SolidBrush(Common.getColorFromLavel(firstColor, FirstUpDown.Value))
        g.FillRectangle(brush, 0, 0, colorBox.Width, colorBox.Height)
        g.DrawRectangle(Pens.Black, 0, 0, colorBox.Width - 1, colorBox.Height - 1)
        brush.Dispose()
    End Sub

    Private Sub colorBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles colorBox.MouseDown
        ' A click on the preview saves the current pair into the user-color list.
        addUserColor(4, System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0)
    End Sub
    Private Sub userColorPanel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles userColorPanel.Paint
        Dim g As Graphics = e.Graphics
        Dim c As Color
        If userColorList.Count > 0 Then
            For index As Integer = 0 To userColorList.Count - 1
                c = getUserColorFirst(index)
                Using sb As New SolidBrush(c)
                    g.FillRectangle(sb, 2 + index * 15, 2, 10, 10)
                End Using
                c = getUserColorSecond(index)
                Using sb As New SolidBrush(c)
                    g.FillRectangle(sb, 2 + index * 15 + 3, 5, 5, 5)
                End Using
                g.DrawRectangle(Pens.Black, 2 + index * 15, 2, 10, 10)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same duplicate check and ten-entry cap as addHistory. It refreshes the whole form so that
    ''' userColorPanel shows the new swatch.
    ''' </summary>
    Public Sub addUserColor(ByVal type As Integer, ByVal col As Color, ByVal anotherValue As Integer)
        For index As Integer = 0 To userColorList.Count - 1
            If col = System.Drawing.Color.FromArgb(getUserLevelFirst(index), getUserLevelSecond(index), 0) And anotherValue = userColorList(index)(3) Then Return
        Next
        If userColorList.Count < 10 Then
            userColorList.Add(New Integer() {col.R, col.G, 0, anotherValue})
        Else
            userColorList.RemoveAt(0)
            userColorList.Add(New Integer() {col.R, col.G, 0, anotherValue})
        End If
        Me.Refresh()
    End Sub

    Public Function getColor() As Color
        ' Color.FromArgb throws if either up-down value lies outside 0 to 255.
        Return System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0)
    End Function

    ''' <summary>
    ''' These assignments are not guarded by isMouseCtrl, so each one that changes a value runs its
    ''' ValueChanged handler.
    ''' </summary>
    Private Sub updateRGBtext(ByVal color As Color)
        FirstUpDown.Value = color.R
        SecondUpDown.Value = color.G
        colorBox.Refresh()
    End Sub

    Private Sub FirstUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstUpDown.ValueChanged
        ' Returns early while setAllDataFromColor is filling the up-downs. Otherwise a typed or
        ' spun value moves the cursor, repaints, and sends the new pair.
        If isMouseCtrl Then Return
        setFirstBarCorsor(FirstUpDown.Value)
        updatePalette()

        main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)
    End Sub

    ''' <summary>
    ''' Mirrors FirstUpDown_ValueChanged for the second channel.
    ''' </summary>
    Private Sub SecondUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondUpDown.ValueChanged
        If isMouseCtrl Then Return
        setSecondBarCorsor(SecondUpDown.Value)
        updatePalette()

        main.sendGroupSimulate(System.Drawing.Color.FromArgb(FirstUpDown.Value, SecondUpDown.Value, 0), 0, groupId)
    End Sub

End Class
