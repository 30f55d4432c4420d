' Implements a dialog for choosing one channel's intensity from 0 to 255 with a vertical gradient
' bar, a numeric up-down box and two rows of saved swatches. The bar marker AnotherBarPoint and
' the up-down value are kept in step through tableAnother, which maps a bar row counted from the
' bottom to an intensity. Each change made by dragging, typing or clicking a swatch goes to
' main.sendGroupSimulate as a gray color plus the raw value and groupId. setColorParam supplies
' the channel type, starting value and swatch lists that the paint handlers read.
Imports System.Drawing.Drawing2D
Imports System.Math

Public Class OneChannelColorPalette

    Public main As MainForm

    Public SUBBAR_HEIGHT As Integer
    Public SUBBAR_WIDTH As Integer

    Public anotherType As Integer

    ''' <summary>
    ''' Each entry is an Integer array whose element 3 holds the intensity; every add in this class
    ''' stores zeros in elements 0 to 2. addHistory caps the list at 10 entries.
    ''' </summary>
    Public history As New List(Of Integer())
    Public userColorList As New List(Of Integer())

    ''' <summary>
    ''' Maps a bar row counted upward from the bottom edge to an intensity, so index 0 is 0 and the
    ''' last index is 255.
    ''' </summary>
    Public tableAnother As Integer()

    ''' <summary>
    ''' Vertical pixel position of the marker in the bar, with 0 at the top. It is stored unclamped
    ''' when it comes from the mouse, so only the lookups that read it clamp.
    ''' </summary>
    Public AnotherBarPoint As Double

    ''' <summary>
    ''' fDragging is true from MouseDown to MouseUp on the bar, so MouseMove ignores hover without a
    ''' pressed button.
    ''' </summary>
    Public fDragging As Boolean
    Public fMove As Boolean
    ''' <summary>
    ''' fCursorHide makes each Cursor.Hide get exactly one matching Cursor.Show.
    ''' </summary>
    Public fCursorHide As Boolean
    ''' <summary>
    ''' While true, AnotherUpDown_ValueChanged returns at once, so code that sets the up-down value
    ''' does not loop back through it.
    ''' </summary>
    Public isMouseCtrl As Boolean

    ''''''''''''''''''''''''''

    Public groupId As Integer

    Public Sub New(ByVal _main As MainForm)

        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.StartPosition = FormStartPosition.CenterParent
        main = _main

        ' Read after InitializeComponent, so the table matches the designer size of the bar.
        SUBBAR_HEIGHT = AnotherBar.Size.Height
        SUBBAR_WIDTH = AnotherBar.Size.Width

        ReDim tableAnother(SUBBAR_HEIGHT - 1)
        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            ' The Double result is rounded on assignment. With a 101-pixel bar the step is 2.55,
            ' so row 1 gives 3, row 2 gives 5 and row 100 gives 255.
            tableAnother(i) = 255 / (SUBBAR_HEIGHT - 1) * i
        Next

    End Sub

    'set params to child-class
    Public Sub setColorParam(ByVal anotherValue As Integer, ByVal _historyList As List(Of Integer()), ByVal _userColorList As List(Of Integer()), ByVal anotherType As Integer)

        Me.anotherType = anotherType

        ' These assignments share the caller's list objects, so swatches added or removed here are
        ' visible to the caller.
        history = _historyList
        userColorList = _userColorList
        AnotherLabel.Text = Common.PrimaryColorName(anotherType)
        setAnotherData(anotherValue)
        ' The starting value is sent at once as a gray of equal R, G and B, for example 128
        ' becomes (128,128,128).
        main.sendGroupSimulate(Color.FromArgb(anotherValue, anotherValue, anotherValue), anotherValue, groupId)

    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''If you draw panel, you have to handle Changing bar event



    Public Sub setAnotherData(ByVal another As Integer)

        ' Suppresses the ValueChanged handler, because this method places the marker itself below.
        isMouseCtrl = True
        AnotherUpDown.Value = another
        updateAnotherText(another)
        isMouseCtrl = False

        ' Picks the lowest row whose intensity reaches the value and turns it into a y position.
        ' On a 256-pixel bar, 0 gives y 255 (bottom) and 255 gives y 0 (top). A value above every
        ' table entry leaves the marker where it was.
        For i As Integer = 0 To tableAnother.Count - 1
            If tableAnother(i) >= another Then
                AnotherBarPoint = SUBBAR_HEIGHT - 1 - i
                Exit For
            End If
        Next

        AnotherBar.Refresh()
        colorBox.Refresh()
    End Sub
    Private Sub updateAnotherText(ByVal anotherValue As Integer)
        AnotherUpDown.Value = anotherValue
    End Sub


    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' A value enters the history only when the dialog is confirmed.
        addHistory(Color.FromArgb(0, 0, 0), AnotherUpDown.Value)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub AnotherBar_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles AnotherBar.Paint
        Dim g As Graphics = e.Graphics
        ' Paints the channel's color at the top, fading to black at the bottom, which matches the
        ' table's high-to-low order from top to bottom.
        Dim myBrush As LinearGradientBrush = New LinearGradientBrush(g.VisibleClipBounds, Common.PrimaryColorTable(anotherType), Color.Black, LinearGradientMode.Vertical)
        Dim sb As SolidBrush = New SolidBrush(Color.Black)
        g.FillRectangle(myBrush, g.VisibleClipBounds)
        sb.Color = Color.Black
        ' A black triangle on the left edge and a white one on the right edge both point inward at
        ' the marker's y position.
        g.FillPolygon(sb, {New Point(6, AnotherBarPoint), New Point(0, AnotherBarPoint - 6), New Point(0, AnotherBarPoint + 6)})
        sb.Color = Color.White
        g.FillPolygon(sb, {New Point(SUBBAR_WIDTH - 6, AnotherBarPoint), New Point(SUBBAR_WIDTH, AnotherBarPoint - 6), New Point(SUBBAR_WIDTH, AnotherBarPoint + 6)})
        sb.Dispose()
        myBrush.Dispose()
    End Sub

    Private Sub colorBox_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles colorBox.Paint
        Dim g As Graphics = e.Graphics

        ' Converts the marker y back to a table row. It is clamped because a y from the mouse can
        ' fall outside the bar.
        Dim n As Integer = SUBBAR_HEIGHT - 1 - AnotherBarPoint
        If (n < 0) Then
            n = 0
        ElseIf (n > SUBBAR_HEIGHT - 1) Then
            n = SUBBAR_HEIGHT - 1
        End If

        Dim sb As SolidBrush = New SolidBrush(Color.FromArgb(255, tableAnother(n), tableAnother(n), tableAnother(n)))
        g.FillRectangle(sb, 0, 0, colorBox.Width, colorBox.Height)
        g.DrawRectangle(Pens.Black, 0, 0, colorBox.Width - 1, colorBox.Height - 1)
        sb.Dispose()
    End Sub

    Private Sub AnotherBar_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AnotherBar.MouseDown
        updateAnotherBarCursor(e)
        Dim col As Decimal = AnotherUpDown.Value
        main.sendGroupSimulate(Color.FromArgb(col, col, col), col, groupId)
        fDragging = True
        fMove = False
        ' Confines the pointer to the bar on screen while dragging. MouseUp clears it with
        ' Rectangle.Empty.
        Dim p As Point = PointToScreen(AnotherBar.Location)
        Dim cursorRect As New Rectangle(p.X, p.Y, AnotherBar.Width, AnotherBar.Height)
        Cursor.Clip = cursorRect
    End Sub

    Private Sub AnotherBar_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AnotherBar.MouseMove
        If fDragging Then
            ' The cursor is hidden only on the first move of a drag, and the flag keeps Hide and
            ' Show paired.
            If (Not fCursorHide) Then
                Cursor.Hide()
                fCursorHide = True
            End If
            fMove = True
            updateAnotherBarCursor(e)
            Dim col As Decimal = AnotherUpDown.Value
            main.sendGroupSimulate(Color.FromArgb(col, col, col), col, groupId)
        End If
    End Sub

    Private Sub AnotherBar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AnotherBar.MouseUp
        updateAnotherBarCursor(e)
        Dim col As Decimal = AnotherUpDown.Value
        main.sendGroupSimulate(Color.FromArgb(col, col, col), col, groupId)
        fDragging = False
        fMove = False
        ' Releasing the clip and showing the cursor again undoes what MouseDown and MouseMove set.
        Cursor.Clip = Rectangle.Empty
        If (fCursorHide) Then
            Cursor.Show()
            fCursorHide = False
        End If
    End Sub

    Private Sub updateAnotherBarCursor(ByVal y As Integer)
        AnotherBarPoint = y

        ' On a 256-pixel bar, y 300 gives n -44, which clamps to row 0 (intensity 0), and y -10
        ' gives 265, which clamps to row 255.
        Dim n As Integer = SUBBAR_HEIGHT - 1 - AnotherBarPoint

        If (n < 0) Then
            n = 0
        ElseIf (n > SUBBAR_HEIGHT - 1) Then
            n = SUBBAR_HEIGHT - 1
        End If

        Me.isMouseCtrl = True
        updateAnotherText(tableAnother(n))
        Me.isMouseCtrl = False
        updatePalette()
    End Sub

    Private Sub updateAnotherBarCursor(ByVal e As System.Windows.Forms.MouseEventArgs)
        updateAnotherBarCursor(e.Y)
    End Sub

    Private Sub AnotherUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnotherUpDown.ValueChanged
        ' Skips changes that the class itself made while the flag was set. Only a user edit in the
        ' box reaches the code below.
        If isMouseCtrl Then
            Exit Sub
        End If

        Dim col As Integer = AnotherUpDown.Value
        For i As Integer = 0 To tableAnother.Count - 1
            If tableAnother(i) >= col Then
                AnotherBarPoint = SUBBAR_HEIGHT - 1 - i
                Exit For
            End If
        Next

        updatePalette()

        col = AnotherUpDown.Value
        main.sendGroupSimulate(Color.FromArgb(col, col, col), col, groupId)
    End Sub

    Private Sub updatePalette()
        colorBox.Refresh()
        AnotherBar.Refresh()
        historyPanel.Refresh()
    End Sub

    Private Sub historyPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles historyPanel.MouseDown
        Dim m As Rectangle = New Rectangle()
        ' Swatch i is the 10 by 10 square at x = 2 + 15·i, y = 2, so i = 1 spans x 17 to 27. This
        ' matches the layout drawn by historyPanel_Paint.
        For i As Integer = 0 To history.Count - 1
            m = New Rectangle(2 + i * 15, 2, 10, 10)
            If (m.Contains(e.Location)) Then
                If (e.Button = MouseButtons.Left) Then
                    ' Element 3 of the entry is the stored intensity.
                    setAnotherData(history(i)(3))
                    Dim col As Decimal = AnotherUpDown.Value
                    main.sendGroupSimulate(Color.FromArgb(col, col, col), col, groupId)
                Else
                    If (e.Button = MouseButtons.Right) Then
                        history.RemoveAt(i)
                        historyPanel.Refresh()
                    End If
                End If
                ' Stops after the first hit. This also keeps the loop from running past the end
                ' after RemoveAt has shortened the list.
                Exit For
            End If
        Next
    End Sub

    Private Sub historyPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles historyPanel.Paint
        Dim g As Graphics = e.Graphics

        If (history.Count > 0) Then
            Dim p As Integer
            For i As Integer = 0 To history.Count - 1
                p = history(i)(3)
                Using sb As New SolidBrush(Color.FromArgb(p, p, p))
                    g.FillRectangle(sb, 2 + i * 15, 2, 10, 10)
                End Using
                g.DrawRectangle(Pens.Black, 2 + i * 15, 2, 10, 10)
            Next
        End If
    End Sub

    Public Sub addHistory(ByVal col As Color, ByVal anotherValue As Integer)
        ' A value that is already stored is not added again.
        For i As Integer = 0 To history.Count - 1
            If (anotherValue = history(i)(3)) Then
                Exit Sub
            End If
        Next

        ' Keeps at most 10 entries. When the list is full, the oldest entry (index 0) is dropped
        ' before the new one is appended.
        If (history.Count < 10) Then
            history.Add({0, 0, 0, anotherValue})
        Else
            history.RemoveAt(0)
            history.Add({0, 0, 0, anotherValue})
        End If

        Me.Refresh()
    End Sub

    Private Sub userColorPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles userColorPanel.MouseDown
        Dim m As Rectangle = New Rectangle()
        For i As Integer = 0 To userColorList.Count - 1
            m = New Rectangle(2 + i * 15, 2, 10, 10)
            If (m.Contains(e.Location)) Then
                If (e.Button = MouseButtons.Left) Then
                    setAnotherData(userColorList(i)(3))
                    Dim col As Decimal = AnotherUpDown.Value
                    main.sendGroupSimulate(Color.FromArgb(col, col, col), col, groupId)
                Else
                    If (e.Button = MouseButtons.Right) Then
                        userColorList.RemoveAt(i)
                        userColorPanel.Refresh()
                    End If
                End If
                Exit For
            End If
        Next
    End Sub

    Private Sub colorBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colorBox.MouseDown
        ' Clicking the preview box saves the current value as a user swatch. The type and color
        ' arguments are not used by addUserColor.
        addUserColor(2, Color.FromArgb(0, 0, 0), AnotherUpDown.Value)
    End Sub

    Private Sub userColorPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles userColorPanel.Paint
        Dim g As Graphics = e.Graphics

        If (userColorList.Count > 0) Then
            Dim p As Integer
            For i As Integer = 0 To userColorList.Count - 1
                p = userColorList(i)(3)
                Using sb As New SolidBrush(Color.FromArgb(p, p, p))
                    g.FillRectangle(sb, 2 + i * 15, 2, 10, 10)
                End Using
                g.DrawRectangle(Pens.Black, 2 + i * 15, 2, 10, 10)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same duplicate check and 10-entry oldest-first limit as addHistory, but for the
    ''' user swatch row.
    ''' </summary>
    Public Sub addUserColor(ByVal type As Integer, ByVal col As Color, ByVal anotherValue As Integer)
        For i As Integer = 0 To userColorList.Count - 1
            If (anotherValue = userColorList(i)(3)) Then
                Exit Sub
            End If
        Next
        If (userColorList.Count < 10) Then
            userColorList.Add({0, 0, 0, anotherValue})
        Else
            userColorList.RemoveAt(0)
            userColorList.Add({0, 0, 0, anotherValue})
        End If
        Me.Refresh()
    End Sub

    Public Function getAnother() As Integer
        ' The up-down value is a Decimal and is converted to Integer on return.
        Return AnotherUpDown.Value
    End Function

End Class
