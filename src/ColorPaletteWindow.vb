' Implements a colour picker dialog built around a hue wheel image, a vertical brightness ramp and
' an optional bar for one extra primary-colour value, plus history and user swatch strips. A point
' on the wheel is turned into an RGB colour by updatePalleteCursor, createRGBtable2 expands that
' colour into per-row ramp tables, and the row under subBarPoint is written into the red, green
' and blue up-downs. Typing into those up-downs runs the path backwards through createRGBtable2,
' setSubBarPoint and updatePaletteCursorFromColor. Most input handlers end by passing the current
' colour, the extra value and groupId to main.sendGroupSimulate. The isMouseCtrl flag is raised
' around programmatic writes to the up-downs so their ValueChanged handlers do not start the
' reverse path, and setImage must run before setColorParam because setColorParam samples
' paletteImage.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Public Class ColorPaletteWindow
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Bit flags for keys currently held. KeyDown sets a bit and KeyUp clears it, so the
    ''' two handlers must stay paired key for key.
    ''' </summary>
    Private Const K_SHIFT As Integer = &H1
    Private Const K_UP As Integer = &H2
    Private Const K_DOWN As Integer = &H4
    Private Const K_LEFT As Integer = &H8
    Private Const K_RIGHT As Integer = &H10
    Private Const K_P_UP As Integer = &H20
    Private Const K_P_DOWN As Integer = &H40
    Private Const K_R As Integer = &H80
    Private Const K_G As Integer = &H100
    Private Const K_B As Integer = &H200
    ''' <summary>
    ''' Half the palette control's width and height in pixels. Together they give the wheel centre,
    ''' and the wheel radius is taken from the width alone throughout the hit tests and colour
    ''' maths.
    ''' </summary>
    Public PALETTE_HALF_WIDTH As Integer
    Public PALETTE_HALF_HEIGHT As Integer
    ''' <summary>
    ''' Pixel size of the ramp control. Every ramp table has exactly SUBBAR_HEIGHT entries, one per
    ''' pixel row, so a bar y coordinate converts to a table index as SUBBAR_HEIGHT - 1 - y.
    ''' </summary>
    Public SUBBAR_HEIGHT As Integer
    Public SUBBAR_WIDTH As Integer
    Dim main As MainForm
    ''' <summary>
    ''' Wheel image painted in palette_Paint and sampled by updatePaletteCursorFromColor; it is
    ''' disposed together with this form, so the caller hands over ownership in setImage.
    ''' </summary>
    Public paletteImage As Image
    ''' <summary>
    ''' 0 for plain RGB, 1 when an extra channel is shown; setColorParam derives it from
    ''' anotherType, which stays -1 when there is no extra channel and otherwise indexes
    ''' Common.PrimaryColorName and Common.PrimaryColorTable.
    ''' </summary>
    Public paletteType As Integer
    Public anotherType As Integer
    Public statusLabel As ToolStripStatusLabel
    ''' <summary>
    ''' Crosshair position on the wheel in palette-control pixels; it is also the source of the
    ''' radius used for colour interpolation.
    ''' </summary>
    Public cursorPoint As Point
    ''' <summary>
    ''' Marker y on the ramp: 0 is the top row, which shows the full colour, and SUBBAR_HEIGHT - 1
    ''' is the bottom row, which is black.
    ''' </summary>
    Public subBarPoint As Double
    ''' <summary>
    ''' Marker y on the extra-channel bar, using the same top-to-bottom convention as subBarPoint.
    ''' </summary>
    Public AnotherBarPoint As Double
    ''' <summary>
    ''' True from a mouse-down on the wheel, ramp or extra bar until the matching mouse-up; the
    ''' MouseMove handlers ignore movement while it is False.
    ''' </summary>
    Public fDragging As Boolean
    ''' <summary>
    ''' Set after the first move of a drag; only then are points outside the wheel snapped onto its
    ''' rim.
    ''' </summary>
    Public fMove As Boolean
    ''' <summary>
    ''' Records that Cursor.Hide was called during the drag, so that Cursor.Show is called once on
    ''' mouse-up and the system show count stays balanced.
    ''' </summary>
    Public fCursorHide As Boolean
    ''' <summary>
    ''' Ramp colour tables indexed by row from bottom: index 0 is black and the last index is the
    ''' full colour chosen on the wheel.
    ''' </summary>
    Public tableRed() As Integer
    Public tableGreen() As Integer
    Public tableBlue() As Integer
    ''' <summary>
    ''' Linear values from 0 at index 0 to 255 at the last index, used to convert the extra bar
    ''' position to a value and back.
    ''' </summary>
    Public tableAnother() As Integer
    ''' <summary>
    ''' Re-entry guard. It is a plain flag rather than a counter, so a helper that clears it also
    ''' ends the guard for its caller.
    ''' </summary>
    Public isMouseCtrl As Boolean
    Public debugLine() As Point
    Public beforNumericColor As Color = Nothing
    ''' <summary>
    ''' Each entry is an Integer(3) holding R, G, B and the extra value. setColorParam replaces this
    ''' with the caller's list, so adds and removals here change the caller's list.
    ''' </summary>
    Public history As New List(Of Integer())
    Public userColorList As New List(Of Integer())
    ''' <summary>
    ''' Bit set built from the K_ constants; holds keys that are down between KeyDown and KeyUp.
    ''' </summary>
    Private keycodes As Integer
    ''' <summary>
    ''' Last accepted text of a numeric box, restored when a box is left or confirmed empty.
    ''' </summary>
    Private numericTextBoxBuffer As String
    ''' <summary>
    ''' Identifier passed unchanged to main.sendGroupSimulate with every notification.
    ''' </summary>
    Public groupId As Integer

#Region "ウィンドウ関連"
    ''' <summary>
    ''' Control sizes are read after InitializeComponent so the tables match the designer layout;
    ''' the wheel cursor starts at the centre and the ramp starts from white.
    ''' </summary>
    Public Sub New(ByVal _main As MainForm)
        Me.InitializeComponent()
        Me.StartPosition = FormStartPosition.CenterParent
        SUBBAR_HEIGHT = subBar.Size.Height
        SUBBAR_WIDTH = subBar.Size.Width
        PALETTE_HALF_WIDTH = pallette.Size.Width \ 2
        PALETTE_HALF_HEIGHT = pallette.Size.Height \ 2
        main = _main

        ' One entry per ramp row, so indices 0 to SUBBAR_HEIGHT - 1 line up with pixel rows.
        ReDim tableRed(SUBBAR_HEIGHT - 1)
        ReDim tableGreen(SUBBAR_HEIGHT - 1)
        ReDim tableBlue(SUBBAR_HEIGHT - 1)
        ReDim tableAnother(SUBBAR_HEIGHT - 1)
        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            ' Example with a 101-row bar: 255 / 100 * 50 = 127.5, which CInt rounds to the even
            ' 128.
            tableAnother(i) = CInt(255 / (SUBBAR_HEIGHT - 1) * i)
        Next

        ReDim debugLine(6)

        cursorPoint.X = PALETTE_HALF_WIDTH
        cursorPoint.Y = PALETTE_HALF_WIDTH
        ' White has no dominant channel, so the ramp becomes a neutral grey scale with white at
        ' the top row.
        Me.createRGBtable2(Color.White)
        beforNumericColor = Color.White
        ' The guard stops the up-down ValueChanged handlers from rebuilding tables while the
        ' initial top-row colour is written.
        Me.isMouseCtrl = True
        Me.updateRGBtext(Color.FromArgb(tableRed(SUBBAR_HEIGHT - 1), tableGreen(SUBBAR_HEIGHT - 1), tableBlue(SUBBAR_HEIGHT - 1)))
        Me.isMouseCtrl = False

        Me.updatePalette()
        fDragging = False
        fMove = False
        fCursorHide = False
        subBarPoint = 0
        AnotherBarPoint = 0

        keycodes = 0


        'ナンバリックアップダウン内のクリック操作
        AddHandler redUpDown.Leave, AddressOf RGB_Leave
        AddHandler greenUpDown.Leave, AddressOf RGB_Leave
        AddHandler blueUpDown.Leave, AddressOf RGB_Leave
        AddHandler subUpDown.Leave, AddressOf RGB_Leave

        ' The Enter, KeyDown and Leave handlers of the four numeric boxes share
        ' numericTextBoxBuffer to put back the last text when a box is emptied.
        AddHandler redUpDown.KeyDown, AddressOf RGB_keyDown
        AddHandler greenUpDown.KeyDown, AddressOf RGB_keyDown
        AddHandler blueUpDown.KeyDown, AddressOf RGB_keyDown
        AddHandler subUpDown.KeyDown, AddressOf RGB_keyDown

        AddHandler redUpDown.Enter, AddressOf RGB_Enter
        AddHandler greenUpDown.Enter, AddressOf RGB_Enter
        AddHandler blueUpDown.Enter, AddressOf RGB_Enter
        AddHandler subUpDown.Enter, AddressOf RGB_Enter
    End Sub

    Private Sub ColorPaletteWindow_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Releases the image handed over in setImage; clearing the field afterwards leaves no
        ' reference to the disposed object.
        If paletteImage IsNot Nothing Then
            paletteImage.Dispose()
        End If
        paletteImage = Nothing
    End Sub

    Private Sub ColorPaletteWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ColorPaletteWindow_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

    End Sub

    Private Sub ColorPaletteWindow_FormClosing(sender As Object, e As EventArgs) Handles MyBase.FormClosing
    End Sub

    Public Sub setImage(ByVal _img As Image)
        ' Must be called before setColorParam, whose cursor search reads this image.
        paletteImage = _img
    End Sub

    Public Sub setColorParam(ByVal col As Color, _historyList As List(Of Integer()), _userColorList As List(Of Integer()), Optional ByVal anotherType As Integer = -1, Optional ByVal anotherValue As Integer = -1)
        ' The colour is applied first, so the ramp, wheel cursor and up-downs update before the
        ' extra-channel mode and the lists are replaced below.
        setAllDataFromColor(col)

        Me.anotherType = anotherType
        ' An anotherType of -1 selects plain RGB mode (0); any other value enables the extra
        ' channel (1).
        paletteType = If(anotherType = -1, 0, 1)
        history = _historyList
        userColorList = _userColorList

        ' The label, bar and both extra up-downs are shown only in mode 1; in mode 0 the extra
        ' value is forced to 0.
        Dim b As Boolean = paletteType = 1
        AnotherLabel.Visible = b
        AnotherBar.Visible = b
        AnotherUpDown.Visible = b
        AnotherPerNumericUpDown.Visible = b

        If b Then
            AnotherLabel.Text = Common.PrimaryColorName(anotherType)
            setAnotherData(anotherValue)
        Else
            setAnotherData(0)
        End If

        ' The extra value sent to the main form is 0 unless the extra channel is active.
        Dim atVal As Integer = 0
        If paletteType = 1 Then atVal = CInt(AnotherUpDown.Value)
        main.sendGroupSimulate(col, atVal, groupId)

    End Sub


#End Region

    ''' <summary>
    ''' Writes the extra value to AnotherUpDown, moves the extra bar marker to the first table row
    ''' whose value reaches it, and mirrors it as a percentage.
    ''' </summary>
    Public Sub setAnotherData(ByVal another As Integer)
        AnotherUpDown.Value = another
        updateAnotherText(another)
        ' Scans from the bottom of the bar upward. Example with 101 rows: value 128 first matches
        ' index 50 (127.5 rounds to 128), so AnotherBarPoint becomes 100 - 50 = 50.
        For i As Integer = 0 To tableAnother.Count - 1
            If tableAnother(i) >= another Then
                AnotherBarPoint = SUBBAR_HEIGHT - 1 - i
                Exit For
            End If
        Next
        ' The percentage handler is detached while the percentage is written, otherwise it would
        ' call back into this method with a value converted through 2.55 and back.
        RemoveHandler AnotherPerNumericUpDown.ValueChanged, AddressOf AnotherPerNumericUpDown_ValueChanged
        AnotherPerNumericUpDown.Value = CDec(another / 2.55F)
        AddHandler AnotherPerNumericUpDown.ValueChanged, AddressOf AnotherPerNumericUpDown_ValueChanged
        AnotherBar.Refresh()
    End Sub

#Region "キーボード・マウス入力"
    ''' <summary>
    ''' Records the pressed key in keycodes, then acts on the whole held set so key combinations
    ''' such as R plus Up work.
    ''' </summary>
    Private Sub ColorPaletteWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Dim baseX As Integer = cursorPoint.X
        Dim baseY As Integer = cursorPoint.Y
        Dim noAlteration As Boolean = False
        Dim h As Integer
        Dim isChange As Boolean = False
        ' h is the ramp marker y, adjusted by PageUp and PageDown below.
        h = CInt(subBarPoint)

        isChange = False

        ' Shift is recorded from the modifier state of any key event, not only from the Shift key
        ' itself.
        If e.Shift Then
            keycodes = keycodes Or K_SHIFT
        End If
        If e.KeyCode = Keys.R Then
            keycodes = keycodes Or K_R
        ElseIf e.KeyCode = Keys.G Then
            keycodes = keycodes Or K_G
        ElseIf e.KeyCode = Keys.B Then
            keycodes = keycodes Or K_B
        End If

        If e.KeyCode = Keys.PageUp Then
            keycodes = keycodes Or K_P_UP
        ElseIf e.KeyCode = Keys.PageDown Then
            keycodes = keycodes Or K_P_DOWN
        End If

        If e.KeyCode = Keys.Up Then
            keycodes = keycodes Or K_UP
        ElseIf e.KeyCode = Keys.Down Then
            keycodes = keycodes Or K_DOWN
        End If

        If e.KeyCode = Keys.Right Then
            keycodes = keycodes Or K_RIGHT
        ElseIf e.KeyCode = Keys.Left Then
            keycodes = keycodes Or K_LEFT
        End If

        ' Branches have priority: a held R, G or B key turns Up and Down into channel steps;
        ' otherwise PageUp and PageDown move the ramp; otherwise Shift plus arrows move the wheel
        ' cursor.
        If (keycodes And (K_R Or K_G Or K_B)) <> 0 Then

            If (keycodes And K_R) <> 0 Then
                If (keycodes And K_UP) <> 0 Then
                    ' Steps stay within 0 to 255. Writing the up-down raises its ValueChanged with
                    ' the guard down, and that handler rebuilds the ramp and moves the wheel
                    ' cursor.
                    If redUpDown.Value < 255 Then
                        redUpDown.Value += 1
                        isChange = True
                    End If
                ElseIf (keycodes And K_DOWN) <> 0 Then
                    If redUpDown.Value > 0 Then
                        redUpDown.Value -= 1
                        isChange = True
                    End If
                End If
            End If

            If (keycodes And K_G) <> 0 Then
                If (keycodes And K_UP) <> 0 Then
                    If greenUpDown.Value < 255 Then
                        greenUpDown.Value += 1
                        isChange = True
                    End If
                ElseIf (keycodes And K_DOWN) <> 0 Then
                    If greenUpDown.Value > 0 Then
                        greenUpDown.Value -= 1
                        isChange = True
                    End If
                End If
            End If

            If (keycodes And K_B) <> 0 Then
                If (keycodes And K_UP) <> 0 Then
                    If blueUpDown.Value < 255 Then
                        blueUpDown.Value += 1
                        isChange = True
                    End If
                ElseIf (keycodes And K_DOWN) <> 0 Then
                    If blueUpDown.Value > 0 Then
                        blueUpDown.Value -= 1
                        isChange = True
                    End If
                End If
            End If

        ElseIf (keycodes And (K_P_UP Or K_P_DOWN)) <> 0 Then
            ' PageUp lowers y, moving the marker toward the brighter top of the ramp; PageDown
            ' moves it toward black.
            If (keycodes And K_P_UP) <> 0 Then
                h -= 1
                isChange = True
            ElseIf (keycodes And K_P_DOWN) <> 0 Then
                h += 1
                isChange = True
            End If
            ' Moves past either end of the bar are ignored, although isChange is still set so the
            ' colour is resent.
            If h >= 0 And h <= SUBBAR_HEIGHT - 1 Then
                updateSubBarCursor(h)
            End If

        ElseIf (keycodes And (K_UP Or K_DOWN Or K_RIGHT Or K_LEFT)) <> 0 Then
            ' Arrow keys without Shift set bits but change nothing; with Shift each press moves
            ' the wheel cursor one pixel, and diagonals combine.
            If (keycodes And K_SHIFT) <> 0 Then
                If (keycodes And K_RIGHT) <> 0 Then
                    baseX += 1
                    isChange = True
                ElseIf (keycodes And K_LEFT) <> 0 Then
                    baseX -= 1
                    isChange = True
                End If
                If (keycodes And K_UP) <> 0 Then
                    baseY -= 1
                    isChange = True
                ElseIf (keycodes And K_DOWN) <> 0 Then
                    baseY += 1
                    isChange = True
                End If
            End If
            If isChange Then
                updatePalleteCursor(baseX, baseY)
            End If
        End If

        ' Marks the key as handled and sends the colour now in the up-downs to the main form.
        If isChange Then
            e.Handled = True
            Dim aaa As Integer = 0
            If paletteType = 1 Then
                aaa = CInt(AnotherUpDown.Value)
                setAnotherData(aaa)
            End If
            main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), aaa, groupId)
        End If
    End Sub

    ''' <summary>
    ''' Clears the bit for each released key so KeyDown sees only keys still held.
    ''' </summary>
    Private Sub ColorPaletteWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp
        ' Xor toggles the bit, so it is applied only when the bit is set and Shift is no longer
        ' down.
        If e.Shift = False AndAlso (keycodes And K_SHIFT) <> 0 Then
            keycodes = keycodes Xor K_SHIFT
        End If

        If e.KeyCode = Keys.R Then
            keycodes = keycodes And Not K_R
        ElseIf e.KeyCode = Keys.G Then
            keycodes = keycodes And Not K_G
        ElseIf e.KeyCode = Keys.B Then
            keycodes = keycodes And Not K_B
        End If

        If e.KeyCode = Keys.PageUp Then
            keycodes = keycodes And Not K_P_UP
        ElseIf e.KeyCode = Keys.PageDown Then
            keycodes = keycodes And Not K_P_DOWN
        End If

        If e.KeyCode = Keys.Up Then
            keycodes = keycodes And Not K_UP
        ElseIf e.KeyCode = Keys.Down Then
            keycodes = keycodes And Not K_DOWN
        End If

        If e.KeyCode = Keys.Right Then
            keycodes = keycodes And Not K_RIGHT
        ElseIf e.KeyCode = Keys.Left Then
            keycodes = keycodes And Not K_LEFT
        End If
    End Sub

    ''' <summary>
    ''' A click on the wheel picks a hue at full ramp brightness, notifies the main form and starts
    ''' a drag confined to the wheel control.
    ''' </summary>
    Private Sub palette_MouseDown(sender As Object, e As MouseEventArgs) Handles pallette.MouseDown
        ' Resetting the marker to the top row makes the clicked colour the full-strength one
        ' rather than a darker row of the new ramp.
        subBarPoint = 0
        updatePalleteCursor(e.X, e.Y)
        updateSubUpDown()
        beforNumericColor = Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value))
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        fDragging = True
        fMove = False

        ' Clips the mouse to the palette's screen rectangle until mouse-up; the location is
        ' converted from form coordinates to screen coordinates.
        Dim globalLoc As Point = Me.PointToScreen(pallette.Location)
        Dim rect As Rectangle = New Rectangle(globalLoc.X, globalLoc.Y, pallette.Width, pallette.Height)
        System.Windows.Forms.Cursor.Clip = rect
        subBar.Refresh()
    End Sub

    ''' <summary>
    ''' While dragging, the pointer is hidden on the first move and every move re-picks the colour
    ''' and notifies the main form.
    ''' </summary>
    Private Sub palette_MouseMove(sender As Object, e As MouseEventArgs) Handles pallette.MouseMove
        If fDragging Then
            If fCursorHide = False Then
                System.Windows.Forms.Cursor.Hide()
                fCursorHide = True
            End If
            fMove = True
            updatePalleteCursor(e.X, e.Y)
            Dim dtAn As Integer = 0
            If paletteType = 1 Then
                dtAn = CInt(AnotherUpDown.Value)
                setAnotherData(dtAn)
            End If
            main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        End If
    End Sub

    ''' <summary>
    ''' Ends the drag: the final point is applied with fMove False, so an outside release leaves the
    ''' cursor where it was. Then the clip is released and the pointer shown again.
    ''' </summary>
    Private Sub palette_MouseUp(sender As Object, e As MouseEventArgs) Handles pallette.MouseUp
        updatePalleteCursor(e.X, e.Y)
        fDragging = False
        fMove = False
        System.Windows.Forms.Cursor.Clip = Rectangle.Empty
        updatePalette()
        If fCursorHide Then
            System.Windows.Forms.Cursor.Show()
            fCursorHide = False
        End If
    End Sub

    '黒白のやつ
    Private Sub subBar_MouseDown(sender As Object, e As MouseEventArgs) Handles subBar.MouseDown
        ' Selects a ramp row from the click height, notifies the main form and confines the mouse
        ' to the ramp for dragging.
        updateSubBarCursor(e)

        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        fDragging = True
        fMove = False

        ' Same confinement as the wheel, using the ramp control's bounds.
        Dim globalLoc As Point = Me.PointToScreen(subBar.Location)
        Dim rect As Rectangle = New Rectangle(globalLoc.X, globalLoc.Y, subBar.Width, subBar.Height)
        System.Windows.Forms.Cursor.Clip = rect
    End Sub

    ''' <summary>
    ''' Each drag step re-reads the ramp row under the pointer; y values outside the bar are clamped
    ''' when looked up.
    ''' </summary>
    Private Sub subBar_MouseMove(sender As Object, e As MouseEventArgs) Handles subBar.MouseMove
        If fDragging Then
            If fCursorHide = False Then
                System.Windows.Forms.Cursor.Hide()
                fCursorHide = True
            End If
            fMove = True
            updateSubBarCursor(e)

            Dim dtAn As Integer = 0
            If paletteType = 1 Then
                dtAn = CInt(AnotherUpDown.Value)
                setAnotherData(dtAn)
            End If
            main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        End If
    End Sub

    ''' <summary>
    ''' Applies the release point, notifies the main form once more and undoes the clip and hidden
    ''' pointer.
    ''' </summary>
    Private Sub subBar_MouseUp(sender As Object, e As MouseEventArgs) Handles subBar.MouseUp
        updateSubBarCursor(e)
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        fDragging = False
        fMove = False
        System.Windows.Forms.Cursor.Clip = Rectangle.Empty

        If fCursorHide Then
            System.Windows.Forms.Cursor.Show()
            fCursorHide = False
        End If
    End Sub


    '白黒のやつ
    Private Sub AnotherBar_MouseDown(sender As Object, e As MouseEventArgs) Handles AnotherBar.MouseDown
        ' Sets the extra value from the click height, then setAnotherData snaps the marker onto
        ' the table row for that value.
        updateAnotherBarCursor(e)
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        fDragging = True
        fMove = False

        Dim globalLoc As Point = Me.PointToScreen(AnotherBar.Location)
        Dim rect As Rectangle = New Rectangle(globalLoc.X, globalLoc.Y, AnotherBar.Width, AnotherBar.Height)
        System.Windows.Forms.Cursor.Clip = rect
    End Sub

    ''' <summary>
    ''' Drag on the extra bar follows the same hide, update and notify sequence as the ramp.
    ''' </summary>
    Private Sub AnotherBar_MouseMove(sender As Object, e As MouseEventArgs) Handles AnotherBar.MouseMove
        If fDragging Then
            If fCursorHide = False Then
                System.Windows.Forms.Cursor.Hide()
                fCursorHide = True
            End If
            fMove = True
            updateAnotherBarCursor(e)
            Dim dtAn As Integer = 0
            If paletteType = 1 Then
                dtAn = CInt(AnotherUpDown.Value)
                setAnotherData(dtAn)
            End If
            main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        End If
    End Sub

    ''' <summary>
    ''' The release point is applied, the main form is notified and the drag state is cleared.
    ''' </summary>
    Private Sub AnotherBar_MouseUp(sender As Object, e As MouseEventArgs) Handles AnotherBar.MouseUp
        updateAnotherBarCursor(e)
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        fDragging = False
        fMove = False
        System.Windows.Forms.Cursor.Clip = Rectangle.Empty
        If fCursorHide Then
            System.Windows.Forms.Cursor.Show()
            fCursorHide = False
        End If
    End Sub


#End Region

#Region "カーソルとテキストのアップデート"
    '指定色の位置へカラーパレットのカーソルを移動
    ''' <summary>
    ''' Reads the palette image, drawn at the panel's size as palette_Paint draws it, pixel by
    ''' pixel inside the wheel and puts the cursor on the first pixel nearest to the colour.
    ''' </summary>
    Private Sub updatePaletteCursorFromColor(ByVal c As Color)
        Dim minDist As Integer = Integer.MaxValue
        Dim dist As Integer
        Dim px As Color
        Using bmp As New Bitmap(paletteImage, pallette.Width, pallette.Height)
            For y As Integer = 0 To bmp.Height - 1
                For x As Integer = 0 To bmp.Width - 1
                    ' Only pixels inside the circle of radius PALETTE_HALF_WIDTH are compared, so
                    ' the cursor never lands in the image corners.
                    If (x - PALETTE_HALF_WIDTH) * (x - PALETTE_HALF_WIDTH) + (y - PALETTE_HALF_HEIGHT) * (y - PALETTE_HALF_HEIGHT) <= PALETTE_HALF_WIDTH * PALETTE_HALF_WIDTH Then
                        px = bmp.GetPixel(x, y)
                        ' Squared RGB distance; the square root is skipped because it does not
                        ' change which pixel is smallest.
                        dist = (CInt(px.R) - c.R) * (CInt(px.R) - c.R) + (CInt(px.G) - c.G) * (CInt(px.G) - c.G) + (CInt(px.B) - c.B) * (CInt(px.B) - c.B)
                        If dist < minDist Then
                            minDist = dist
                            cursorPoint = New Point(x, y)
                        End If
                    End If
                Next
            Next
        End Using
        pallette.Refresh()
    End Sub

    'カラーパレット内のカーソル操作
    Private Sub updatePalleteCursor(ByVal baseX As Integer, ByVal baseY As Integer)
        ' Turns a wheel point into a colour: the angle picks the hue sector, distance from centre
        ' blends toward white, then the ramp is rebuilt and the selected row is written to the
        ' up-downs.
        Dim o As New Point(PALETTE_HALF_WIDTH, PALETTE_HALF_HEIGHT) '中心点

        'クリック座標
        Dim pp As New Point(baseX, baseY)
        Dim v1 As Integer = pp.X - o.X, v2 As Integer = pp.Y - o.Y
        Dim v3, v4 As Integer
        v3 = o.X - pp.X
        v4 = o.Y - pp.Y
        Dim c1 As Integer = PALETTE_HALF_WIDTH, c2 As Integer = PALETTE_HALF_WIDTH
        c2 = c1
        ' Screen y grows downward, so the angle runs clockwise on screen; straight up gives -90
        ' degrees.
        Dim angle As Double = Math.Atan2(v2, v1)

        ' Points inside the wheel move the cursor there. Points outside are snapped to the rim
        ' along the same angle only during a drag; otherwise the cursor stays put but the angle
        ' still sets the hue.
        If v3 * v3 + v4 * v4 <= c1 * c1 Then
            cursorPoint.X = baseX
            cursorPoint.Y = baseY
        Else
            If fMove Then
                cursorPoint.X = CInt(PALETTE_HALF_WIDTH + Math.Cos(angle) * PALETTE_HALF_WIDTH)
                cursorPoint.Y = CInt(PALETTE_HALF_HEIGHT + Math.Sin(angle) * PALETTE_HALF_HEIGHT)
            End If
        End If

        'RGB値を計算
        Dim color As Color = Nothing
        Dim r As Integer = 0
        Dim g As Integer = 0
        Dim b As Integer = 0

        ' Maps the angle to (0, 360]: negative angles get 360 added and an exact 0 becomes 360.
        ' Straight up becomes 270.
        Dim argle As Double = (angle / Math.PI * 180) + If(angle > 0, 0, 360)
        Dim v As Double = 0, agri As Double = 0, kmin As Double = 0
        ' Red sector centred on 270 degrees (top). At 270 on the rim, g and b both come out 0,
        ' giving pure red.
        If 210 < argle And argle <= 330 Then
            r = 255
            v = 255 - 4.25 * (330 - argle)
            If v < 0 Then v = 0
            ' kmin is the cursor's distance from the centre; distances above 80.5 are treated as
            ' the full radius.
            kmin = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kmin > 80.5 Then kmin = PALETTE_HALF_WIDTH
            ' Linear blend from the rim value v at full radius to 255 at the centre. Example with
            ' radius 80, angle 270 and distance 40: g = 0 + (255 / 80) * 40 = 127.5, which rounds
            ' to 128.
            agri = (255 - v) / PALETTE_HALF_WIDTH
            g = CInt(v + agri * (PALETTE_HALF_WIDTH - kmin))
            If g < 0 Then g = 0

            v = 4.25 * (270 - argle)
            If v < 0 Then v = 0
            kmin = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kmin > 80.5 Then kmin = PALETTE_HALF_WIDTH
            agri = (255 - v) / PALETTE_HALF_WIDTH
            b = CInt(v + agri * (PALETTE_HALF_WIDTH - kmin))
            If b < 0 Then b = 0
        ElseIf 330 < argle Or argle <= 90 Then
            g = 255
            v = 4.25 * (30 - argle)
            If v < 0 Then
                ' Above 330 the red rim value falls from 255 at 330 to 127.5 at 360, matching the
                ' 127.5 that 4.25 * (30 - argle) gives just past 0, so red is continuous across
                ' the wrap.
                If argle > 330 Then
                    v = 127.5D + 4.25 * (360 - argle)
                Else
                    v = 0
                End If
            End If
            kmin = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kmin > 80.5 Then kmin = PALETTE_HALF_WIDTH
            agri = (255 - v) / PALETTE_HALF_WIDTH
            r = CInt(v + agri * (PALETTE_HALF_WIDTH - kmin))
            If r < 0 Then r = 0

            v = 255 - 4.25 * (90 - argle)
            ' Negative rim values, which occur above 330 and below 30 degrees, are clamped to 0.
            If v < 0 Or v > 360 Then v = 0
            kmin = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kmin > 80.5 Then kmin = PALETTE_HALF_WIDTH
            agri = (255 - v) / PALETTE_HALF_WIDTH
            b = CInt(v + agri * (PALETTE_HALF_WIDTH - kmin))
            If b < 0 Then b = 0
        ElseIf 90 < argle And argle <= 210 Then
            b = 255
            v = 255 - 4.25 * (210 - argle)
            If v < 0 Or v > 360 Then v = 0
            kmin = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kmin > 80.5 Then kmin = PALETTE_HALF_WIDTH
            agri = (255 - v) / PALETTE_HALF_WIDTH
            g = CInt(v + agri * (PALETTE_HALF_WIDTH - kmin))
            If g < 0 Then g = 0

            v = 4.25 * (150 - argle)
            If v < 0 Then v = 0
            kmin = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kmin > 80.5 Then kmin = PALETTE_HALF_WIDTH
            agri = (255 - v) / PALETTE_HALF_WIDTH
            r = CInt(v + agri * (PALETTE_HALF_WIDTH - kmin))
            If r < 0 Then r = 0
        End If

        ' The computed colour becomes the top row of a fresh ramp, so the visible result also
        ' depends on where the ramp marker sits.
        color = Color.FromArgb(255, r, g, b)
        createRGBtable2(color)

        ' Converts the marker y to a table index and clamps it, for example y = 0 reads the last
        ' index (full colour).
        Dim y As Integer = SUBBAR_HEIGHT - 1 - CInt(subBarPoint)
        If y < 0 Then y = 0
        If y > SUBBAR_HEIGHT - 1 Then y = SUBBAR_HEIGHT - 1
        Me.isMouseCtrl = True
        Me.updateRGBtext(Color.FromArgb(tableRed(y), tableGreen(y), tableBlue(y)))
        Me.isMouseCtrl = False
        updatePalette()

    End Sub

    'カラーパレット内のカーソル操作
    Private Sub updatePalleteCursor(ByVal e As MouseEventArgs)
        ' Same calculation as the coordinate overload, reading the point from the mouse event;
        ' changes to the sector maths need to be made in both.
        Dim center As New Point(PALETTE_HALF_WIDTH, PALETTE_HALF_HEIGHT) '中心点
        Dim pointer As New Point(e.X, e.Y)
        Dim a1 As Integer = pointer.X - center.X, a2 As Integer = pointer.Y - center.Y
        Dim a3, a4 As Integer

        a3 = center.X - pointer.X
        a4 = center.Y - pointer.Y
        Dim pf1 As Integer = PALETTE_HALF_WIDTH, pf2 As Integer = PALETTE_HALF_WIDTH
        pf2 = pf1
        Dim agle As Double = Math.Atan2(a2, a1)

        If a3 * a3 + a4 * a4 <= pf1 * pf1 Then
            cursorPoint.X = e.X
            cursorPoint.Y = e.Y
        Else
            If fMove Then
                cursorPoint.X = CInt(PALETTE_HALF_WIDTH + Math.Cos(agle) * PALETTE_HALF_WIDTH)
                cursorPoint.Y = CInt(PALETTE_HALF_HEIGHT + Math.Sin(agle) * PALETTE_HALF_HEIGHT)
            End If
        End If

        'RGB値を計算
        Dim color As Color = Nothing
        Dim r As Integer = 0
        Dim g As Integer = 0
        Dim b As Integer = 0

        Dim degree As Double = (agle / Math.PI * 180) + If(agle > 0, 0, 360)
        Dim v As Double = 0, rsize As Double = 0, kvalue As Double = 0
        If 210 < degree And degree <= 330 Then
            r = 255
            v = 255 - 4.25 * (330 - degree)
            If v < 0 Then v = 0
            kvalue = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kvalue > 80.5 Then kvalue = PALETTE_HALF_WIDTH
            rsize = (255 - v) / PALETTE_HALF_WIDTH
            g = CInt(v + rsize * (PALETTE_HALF_WIDTH - kvalue))
            If g < 0 Then g = 0

            v = 4.25 * (270 - degree)
            If v < 0 Then v = 0
            kvalue = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kvalue > 80.5 Then kvalue = PALETTE_HALF_WIDTH
            rsize = (255 - v) / PALETTE_HALF_WIDTH
            b = CInt(v + rsize * (PALETTE_HALF_WIDTH - kvalue))
            If b < 0 Then b = 0
        ElseIf 330 < degree Or degree <= 90 Then
            g = 255
            v = 4.25 * (30 - degree)
            If v < 0 Then
                If degree > 330 Then
                    v = 127.5D + 4.25 * (360 - degree)
                Else
                    v = 0
                End If
            End If
            kvalue = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kvalue > 80.5 Then kvalue = PALETTE_HALF_WIDTH
            rsize = (255 - v) / PALETTE_HALF_WIDTH
            r = CInt(v + rsize * (PALETTE_HALF_WIDTH - kvalue))
            If r < 0 Then r = 0

            v = 255 - 4.25 * (90 - degree)
            If v < 0 Or v > 360 Then v = 0
            kvalue = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kvalue > 80.5 Then kvalue = PALETTE_HALF_WIDTH
            rsize = (255 - v) / PALETTE_HALF_WIDTH
            b = CInt(v + rsize * (PALETTE_HALF_WIDTH - kvalue))
            If b < 0 Then b = 0
        ElseIf 90 < degree And degree <= 210 Then
            b = 255
            v = 255 - 4.25 * (210 - degree)
            If v < 0 Or v > 360 Then v = 0
            kvalue = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kvalue > 80.5 Then kvalue = PALETTE_HALF_WIDTH
            rsize = (255 - v) / PALETTE_HALF_WIDTH
            g = CInt(v + rsize * (PALETTE_HALF_WIDTH - kvalue))
            If g < 0 Then g = 0

            v = 4.25 * (150 - degree)
            If v < 0 Then v = 0
            kvalue = Math.Sqrt(CDbl((PALETTE_HALF_WIDTH - cursorPoint.X) * (PALETTE_HALF_WIDTH - cursorPoint.X) + (PALETTE_HALF_HEIGHT - cursorPoint.Y) * (PALETTE_HALF_HEIGHT - cursorPoint.Y)))
            If kvalue > 80.5 Then kvalue = PALETTE_HALF_WIDTH
            rsize = (255 - v) / PALETTE_HALF_WIDTH
            r = CInt(v + rsize * (PALETTE_HALF_WIDTH - kvalue))
            If r < 0 Then r = 0
        End If

        color = Color.FromArgb(255, r, g, b)
        createRGBtable2(color)

        Dim y As Integer = SUBBAR_HEIGHT - 1 - CInt(subBarPoint)
        If y < 0 Then y = 0
        If y > SUBBAR_HEIGHT - 1 Then y = SUBBAR_HEIGHT - 1
        Me.isMouseCtrl = True
        Me.updateRGBtext(Color.FromArgb(tableRed(y), tableGreen(y), tableBlue(y)))
        Me.isMouseCtrl = False
        updatePalette()

    End Sub

    '黒白のやつのカーソル操作
    Private Sub updateSubBarCursor(ByVal y As Integer)
        ' Moves the ramp marker to y and writes that row's colour to the colour up-downs and its
        ' percentage to subUpDown, all under the guard.
        subBarPoint = y

        ' Out-of-range y is clamped only for the lookup; subBarPoint keeps the raw value, so the
        ' painted marker can sit past an edge.
        Dim h As Integer = SUBBAR_HEIGHT - 1 - CInt(subBarPoint)
        If h < 0 Then
            h = 0
        ElseIf h > SUBBAR_HEIGHT - 1 Then
            h = SUBBAR_HEIGHT - 1
        End If

        Me.isMouseCtrl = True
        Me.updateRGBtext(Color.FromArgb(tableRed(h), tableGreen(h), tableBlue(h)))
        Me.isMouseCtrl = False

        'RGBの値をアップダウンに入れる
        updateSubUpDown()

        updatePalette()
    End Sub

    '黒白のやつのカーソル操作
    Private Sub updateSubBarCursor(ByVal e As MouseEventArgs)
        ' Mouse overload of the method above, taking y straight from the event, so drags past the
        ' bar ends are clamped the same way.
        subBarPoint = e.Y

        Dim h As Integer = SUBBAR_HEIGHT - 1 - CInt(subBarPoint)
        If h < 0 Then
            h = 0
        ElseIf h > SUBBAR_HEIGHT - 1 Then
            h = SUBBAR_HEIGHT - 1
        End If

        Me.isMouseCtrl = True
        Me.updateRGBtext(Color.FromArgb(tableRed(h), tableGreen(h), tableBlue(h)))
        Me.isMouseCtrl = False

        'RGBの値をアップダウンに入れる
        updateSubUpDown()

        updatePalette()
    End Sub

    '白黒のやつのカーソル操作
    Private Sub updateAnotherBarCursor(ByVal y As Integer)
        ' Reads the extra value for a bar y from tableAnother. Example with 101 rows: y = 60 gives
        ' index 40 and value 102.
        AnotherBarPoint = y

        Dim h As Integer = SUBBAR_HEIGHT - 1 - CInt(AnotherBarPoint)
        If h < 0 Then
            h = 0
        ElseIf h > SUBBAR_HEIGHT - 1 Then
            h = SUBBAR_HEIGHT - 1
        End If

        isMouseCtrl = True
        ' The guard keeps AnotherUpDown_ValueChanged from running; callers apply the value
        ' afterwards through setAnotherData.
        Me.updateAnotherText(tableAnother(h))
        isMouseCtrl = False

        AnotherBar.Refresh()
    End Sub

    Private Sub updateAnotherBarCursor(ByVal e As MouseEventArgs)
        ' Delegates to the integer overload with the mouse y.
        updateAnotherBarCursor(e.Y)
    End Sub

    'RGBの値をテキストボックスに表示
    Private Sub updateRGBtext(ByVal color As Color)
        ' Each Value write can raise that up-down's ValueChanged, so callers raise isMouseCtrl
        ' first when the write must not trigger a rebuild.
        redUpDown.Value = CInt(color.R)
        greenUpDown.Value = CInt(color.G)
        blueUpDown.Value = CInt(color.B)
        colorBox.Refresh()
    End Sub

    Private Sub updateAnotherText(ByVal anotherValue As Integer)
        ' Plain write; the caller decides whether the guard is up.
        AnotherUpDown.Value = anotherValue
    End Sub

#End Region

#Region "テーブル作製"
    'シンプル型
    Private Sub createRGBtable(ByVal color As Color)
        ' Fills each ramp table linearly from 0 at index 0 to the colour's channel at the last
        ' index; pure black is replaced with white so the ramp is never flat black.
        Dim col As Color = color
        If color.R = 0 And color.G = 0 And color.B = 0 Then
            col = Color.White
        End If
        Dim adding As Double = 0
        ' Per-row increment. Example with 101 rows and R = 200: the step is 2, so tableRed(50) =
        ' 100 and tableRed(100) = 200.
        Dim addNum As Double = col.R / (SUBBAR_HEIGHT - 1)
        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            tableRed(i) = CInt(adding)
            adding += addNum
        Next
        adding = 0
        addNum = col.G / (SUBBAR_HEIGHT - 1)
        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            tableGreen(i) = CInt(adding)
            adding += addNum
        Next
        adding = 0
        addNum = col.B / (SUBBAR_HEIGHT - 1)
        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            tableBlue(i) = CInt(adding)
            adding += addNum
        Next
    End Sub

    'いい感じのパレットにするやつ
    Private Sub createRGBtable2(ByVal color As Color)

        ' Scales the colour so its largest channel becomes 255 and the others keep their ratio to
        ' it, then builds the ramp from that. H, S and B hold the red, green and blue results.
        Dim row As Integer
        Dim maxVal As Integer = 0

        Dim col As Integer
        Dim num As Double = 2.55

        Dim H As Double = color.R
        Dim S, B As Double
        B = color.B
        S = color.G
        Dim center As Double = 0
        Dim id As Integer = -1
        Dim high As Double = 0, low As Double = 0, high2 As Double = 0

        ' Black has no dominant channel; it produces the white-based grey ramp from
        ' createRGBtable.
        If color.R = 0 And color.G = 0 And color.B = 0 Then
            createRGBtable(Color.Black)
            Return
        End If
        ' Picks the dominant channel. A tie between red and green goes to green, and blue wins
        ' only when strictly greater.
        If color.R > color.G Then
            maxVal = color.R
            id = 0
        Else
            maxVal = color.G
            id = 1
        End If
        If color.B > maxVal Then
            maxVal = color.B
            id = 2
        End If

        ' center is max / 2.55, so channel / center * 100 equals channel * 255 / max. Example
        ' (100, 50, 25): red dominates, green becomes 127.5 and blue 63.75, and the top row is
        ' (255, 128, 64).
        center = maxVal / num

        If id = 0 Then
            H = 255
            If center = 0 Then
                S = 0
                B = 0
            Else
                low = color.G / center
                S = low * 100
                If S < 0 Then S = 0
                low = color.B / center
                B = low * 100
                If B < 0 Then B = 0
            End If
        ElseIf id = 1 Then
            S = 255
            If center = 0 Then
                H = 0
                B = 0
            Else
                low = color.R / center
                H = low * 100
                If H < 0 Then H = 0
                low = color.B / center
                B = low * 100
                If B < 0 Then B = 0
            End If
        ElseIf id = 2 Then
            B = 255
            If center = 0 Then
                H = 0
                S = 0
            Else
                low = color.R / center
                H = low * 100
                If H < 0 Then H = 0
                low = color.G / center
                S = low * 100
                If S < 0 Then S = 0
            End If
        End If

        ' CInt rounds halves to even, which is why 127.5 above becomes 128.
        createRGBtable(Color.FromArgb(CInt(H), CInt(S), CInt(B)))

    End Sub
#End Region

#Region "描画関連"
    ''' <summary>
    ''' Draws the wheel image stretched to the control, then a black crosshair 11 pixels wide
    ''' centred on cursorPoint.
    ''' </summary>
    Private Sub palette_Paint(sender As Object, e As PaintEventArgs) Handles pallette.Paint
        Dim g As Graphics = e.Graphics
        g.DrawImage(paletteImage, 0, 0, pallette.Width, pallette.Height)

        g.DrawLine(Pens.Black, cursorPoint.X, cursorPoint.Y - 5, cursorPoint.X, cursorPoint.Y + 5)
        g.DrawLine(Pens.Black, cursorPoint.X - 5, cursorPoint.Y, cursorPoint.X + 5, cursorPoint.Y)
    End Sub

    Private Sub colorBox_MouseDown(sender As Object, e As MouseEventArgs) Handles colorBox.MouseDown
        ' Clicking the preview saves the current colour and extra value as a user colour;
        ' duplicates are ignored in addUserColor.
        Me.addUserColor(paletteType, Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), CInt(AnotherUpDown.Value))
    End Sub

    Private Sub colorBox_Paint(sender As Object, e As PaintEventArgs) Handles colorBox.Paint
        Dim g As Graphics = e.Graphics

        ' The preview shows the selected ramp row, using the same clamped index as the up-downs.
        Dim y As Integer = SUBBAR_HEIGHT - 1 - CInt(subBarPoint)
        If y < 0 Then
            y = 0
        ElseIf y > SUBBAR_HEIGHT - 1 Then
            y = SUBBAR_HEIGHT - 1
        End If

        Dim brush As SolidBrush = New SolidBrush(Color.FromArgb(255, tableRed(y), tableGreen(y), tableBlue(y)))
        g.FillRectangle(brush, 0, 0, colorBox.Width, colorBox.Height)
        g.DrawRectangle(Pens.Black, 0, 0, colorBox.Width - 1, colorBox.Height - 1)
        brush.Dispose()
    End Sub

    ''' <summary>
    ''' Paints the ramp one pixel row at a time, flipping the index so the top row shows the full
    ''' colour and the bottom row black.
    ''' </summary>
    Private Sub subBar_Paint(sender As Object, e As PaintEventArgs) Handles subBar.Paint
        Dim g As Graphics = e.Graphics
        Dim brush As SolidBrush = New SolidBrush(Color.Black)
        Dim h As Integer
        For i As Integer = 0 To SUBBAR_HEIGHT - 1
            h = SUBBAR_HEIGHT - 1 - i
            brush.Color = Color.FromArgb(255, tableRed(h), tableGreen(h), tableBlue(h))
            g.FillRectangle(brush, 0, i, SUBBAR_WIDTH, 1)
        Next

        ' Marker triangles 6 pixels deep and 12 tall at subBarPoint: black pointing in from the
        ' left edge, white from the right.
        Dim cursor(2) As Point
        cursor(0).X = 6
        cursor(0).Y = CInt(subBarPoint)
        cursor(1).X = 0
        cursor(1).Y = CInt(subBarPoint - 6)

        cursor(2).X = 0
        cursor(2).Y = CInt(subBarPoint + 6)
        brush.Color = Color.Black
        g.FillPolygon(brush, cursor)

        cursor = New Point(2) {}
        cursor(0).X = SUBBAR_WIDTH - 6
        cursor(0).Y = CInt(subBarPoint)
        cursor(1).X = SUBBAR_WIDTH
        cursor(1).Y = CInt(subBarPoint - 6)
        cursor(2).X = SUBBAR_WIDTH
        cursor(2).Y = CInt(subBarPoint + 6)
        brush.Color = Color.White
        g.FillPolygon(brush, cursor)

        brush.Dispose()
    End Sub
    Private Sub AnotherBar_Paint(sender As Object, e As PaintEventArgs) Handles AnotherBar.Paint
        Dim g As Graphics = e.Graphics
        ' Gradient from the extra channel's primary colour at the top to black at the bottom,
        ' matching tableAnother where the top row is 255.
        Dim brush As LinearGradientBrush = New LinearGradientBrush(g.VisibleClipBounds, Common.PrimaryColorTable(anotherType), Color.Black, LinearGradientMode.Vertical)
        Dim brush2 As New SolidBrush(Color.Black)
        g.FillRectangle(brush, g.VisibleClipBounds)

        Dim cursor(2) As Point

        ' Triangle markers use the same shape and colours as the ramp bar, placed at
        ' AnotherBarPoint.
        cursor(0) = New Point(6, AnotherBarPoint)
        cursor(1) = New Point(0, AnotherBarPoint - 6)
        cursor(2) = New Point(0, AnotherBarPoint + 6)
        brush2.Color = Color.Black
        g.FillPolygon(brush2, cursor)

        cursor = New Point(2) {}

        cursor(0) = New Point(SUBBAR_WIDTH - 6, AnotherBarPoint)
        cursor(1) = New Point(SUBBAR_WIDTH, AnotherBarPoint - 6)
        cursor(2) = New Point(SUBBAR_WIDTH, AnotherBarPoint + 6)
        brush2.Color = Color.White
        g.FillPolygon(brush2, cursor)

        brush.Dispose()
        brush2.Dispose()
    End Sub
#End Region

#Region "データ更新関連"
    ''' <summary>
    ''' Converts a typed percentage to a ramp position and applies that row, unless the change came
    ''' from code under the guard.
    ''' </summary>
    Private Sub subUpDown_ValueChanged(sender As Object, e As EventArgs) Handles subUpDown.ValueChanged
        If isMouseCtrl = True Then Return

        ' Example with 101 rows: 40 gives 100 - 40 * 1 = 60, so index h is 40.
        subBarPoint = SUBBAR_HEIGHT - 1 - (Convert.ToDouble(subUpDown.Value) * ((SUBBAR_HEIGHT - 1) / 100))
        Dim h As Integer = SUBBAR_HEIGHT - 1 - CInt(subBarPoint)
        If h < 0 Then
            h = 0
        ElseIf h > SUBBAR_HEIGHT - 1 Then
            h = SUBBAR_HEIGHT - 1
        End If

        Me.isMouseCtrl = True
        Me.updateRGBtext(Color.FromArgb(tableRed(h), tableGreen(h), tableBlue(h)))
        Me.isMouseCtrl = False

        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
        updatePalette()
    End Sub

    ''' <summary>
    ''' A typed red value rebuilds the ramp from the exact colour, moves the ramp marker and wheel
    ''' cursor to match, and notifies the main form.
    ''' </summary>
    Private Sub redUpDown_ValueChanged(sender As Object, e As EventArgs) Handles redUpDown.ValueChanged
        If isMouseCtrl = True Then Return
        Dim rr As Integer = Convert.ToInt32(redUpDown.Value)
        Dim gg As Integer = Convert.ToInt32(greenUpDown.Value)
        Dim bb As Integer = Convert.ToInt32(blueUpDown.Value)
        Dim pp As Double = SUBBAR_HEIGHT / 255.0
        ' Keeps the new text so an emptied box can be restored to it.
        numericTextBoxBuffer = redUpDown.Value.ToString()
        Me.createRGBtable2(Color.FromArgb(rr, gg, bb))

        ' Black and white have fixed marker positions: the bottom row and the top row.
        If rr = 0 And gg = 0 And bb = 0 Then
            subBarPoint = SUBBAR_HEIGHT - 1
        ElseIf rr = 255 And gg = 255 And bb = 255 Then
            subBarPoint = 0
        Else
            ' The marker is recalculated only when red is strictly the largest channel; otherwise
            ' subBarPoint keeps its previous position.
            If rr > gg And rr > bb Then
                setSubBarPoint(Color.FromArgb(rr, gg, bb))
            End If
        End If
        Me.updateSubUpDown()

        ' Moves the wheel cursor to the pixel nearest the ramp's top row, which is the colour with
        ' its largest channel raised to 255.
        Me.updatePaletteCursorFromColor(Color.FromArgb(tableRed(SUBBAR_HEIGHT - 1), tableGreen(SUBBAR_HEIGHT - 1), tableBlue(SUBBAR_HEIGHT - 1)))

        beforNumericColor = Color.FromArgb(rr, gg, bb)
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
    End Sub

    ''' <summary>
    ''' Same sequence as the red handler, with green as the channel that must be strictly largest
    ''' for the marker to move.
    ''' </summary>
    Private Sub greenUpDown_ValueChanged(sender As Object, e As EventArgs) Handles greenUpDown.ValueChanged
        If isMouseCtrl = True Then Return
        Dim rr As Integer = Convert.ToInt32(redUpDown.Value)
        Dim gg As Integer = Convert.ToInt32(greenUpDown.Value)
        Dim bb As Integer = Convert.ToInt32(blueUpDown.Value)
        Dim pp As Double = SUBBAR_HEIGHT / 255.0
        numericTextBoxBuffer = greenUpDown.Value.ToString()
        Me.createRGBtable2(Color.FromArgb(rr, gg, bb))

        If rr = 0 And gg = 0 And bb = 0 Then
            subBarPoint = SUBBAR_HEIGHT - 1
        ElseIf rr = 255 And gg = 255 And bb = 255 Then
            subBarPoint = 0
        Else
            If gg > rr And gg > bb Then
                setSubBarPoint(Color.FromArgb(rr, gg, bb))
            End If
        End If
        Me.updateSubUpDown()

        Me.updatePaletteCursorFromColor(Color.FromArgb(tableRed(SUBBAR_HEIGHT - 1), tableGreen(SUBBAR_HEIGHT - 1), tableBlue(SUBBAR_HEIGHT - 1)))

        beforNumericColor = Color.FromArgb(rr, gg, bb)
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
    End Sub

    ''' <summary>
    ''' Same sequence as the red handler, with blue as the channel that must be strictly largest.
    ''' </summary>
    Private Sub blueUpDown_ValueChanged(sender As Object, e As EventArgs) Handles blueUpDown.ValueChanged
        If isMouseCtrl = True Then Return
        Dim rr As Integer = Convert.ToInt32(redUpDown.Value)
        Dim gg As Integer = Convert.ToInt32(greenUpDown.Value)
        Dim bb As Integer = Convert.ToInt32(blueUpDown.Value)
        Dim pp As Double = SUBBAR_HEIGHT / 255.0
        numericTextBoxBuffer = blueUpDown.Value.ToString()
        Me.createRGBtable2(Color.FromArgb(rr, gg, bb))

        If rr = 0 And gg = 0 And bb = 0 Then
            subBarPoint = SUBBAR_HEIGHT - 1
        ElseIf rr = 255 And gg = 255 And bb = 255 Then
            subBarPoint = 0
        Else
            If bb > rr And bb > gg Then
                setSubBarPoint(Color.FromArgb(rr, gg, bb))
            End If
        End If
        Me.updateSubUpDown()

        Me.updatePaletteCursorFromColor(Color.FromArgb(tableRed(SUBBAR_HEIGHT - 1), tableGreen(SUBBAR_HEIGHT - 1), tableBlue(SUBBAR_HEIGHT - 1)))

        beforNumericColor = Color.FromArgb(rr, gg, bb)
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
    End Sub

    ''' <summary>
    ''' A typed extra value moves the bar marker to the first table row that reaches it, then
    ''' notifies the main form.
    ''' </summary>
    Private Sub AnotherUpDown_ValueChanged(sender As Object, e As EventArgs) Handles AnotherUpDown.ValueChanged
        If isMouseCtrl = True Then Return
        Dim h As Integer = Convert.ToInt32(AnotherUpDown.Value)
        ' Same lookup as setAnotherData: for a 101-row bar, 128 lands on index 50 and marker y 50.
        For i As Integer = 0 To tableAnother.Count - 1
            If tableAnother(i) >= h Then
                AnotherBarPoint = SUBBAR_HEIGHT - 1 - i
                Exit For
            End If
        Next
        AnotherBar.Refresh()
        Dim dtAn As Integer = 0
        If paletteType = 1 Then
            dtAn = CInt(AnotherUpDown.Value)
            ' setAnotherData writes the value AnotherUpDown already holds, and NumericUpDown
            ' raises ValueChanged only when the value changes, so this does not recurse.
            setAnotherData(dtAn)
        End If
        main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
    End Sub

#End Region

    ''' <summary>
    ''' Repaints the wheel, ramp and history strip; the preview box and user strip are refreshed
    ''' elsewhere.
    ''' </summary>
    Private Sub updatePalette()
        pallette.Refresh()
        subBar.Refresh()
        historyPanel.Refresh()
    End Sub

    ''' <summary>
    ''' Intersection of two infinite lines, each given by two points; parallel lines return Nothing,
    ''' which is the point (0, 0) and cannot be told apart from a real intersection there.
    ''' </summary>
    Private Function crossPoint(ByVal oneX1 As Integer, ByVal oneY1 As Integer, ByVal oneX2 As Integer, ByVal oneY2 As Integer, ByVal twoX1 As Integer, ByVal twoY1 As Integer, ByVal twoX2 As Integer, ByVal twoY2 As Integer) As Point
        Dim p As Point = Nothing
        Dim a1x, a1y, a2x, a2y As Integer
        Dim oneV1, oneV2, twoV1, twoV2, det As Double
        Dim t1, t2 As Double

        a1x = oneX1
        a1y = oneY1
        oneV1 = oneX2 - oneX1
        oneV2 = oneY2 - oneY1
        a2x = twoX1
        a2y = twoY1
        twoV1 = twoX2 - twoX1
        twoV2 = twoY2 - twoY1

        t1 = 0
        t2 = 0
        ' Zero determinant means the direction vectors are parallel or one is zero length.
        det = twoV1 * oneV2 - oneV1 * twoV2
        If det = 0 Then Return Nothing

        Dim t3, t4 As Double
        t3 = a2x - a1x
        t4 = a2y - a1y
        ' t1 is the position along the first line. Example: (0,0)-(10,10) against (0,10)-(10,0)
        ' gives det 200, t1 = 0.5 and the point (5, 5).
        t1 = (twoV1 * t4 - twoV2 * t3) / det
        t2 = (oneV1 * t4 - oneV2 * t3) / det
        p.X = CInt(a1x + oneV1 * t1)
        p.Y = CInt(a1y + oneV2 * t1)

        Return p
    End Function

    ''' <summary>
    ''' Swatches are 10-pixel squares 15 pixels apart starting at (2, 2). A left click loads the
    ''' swatch, a right click deletes it, and only the first hit is handled.
    ''' </summary>
    Private Sub historyPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles historyPanel.MouseDown
        Dim rect As New Rectangle()
        For i As Integer = 0 To history.Count - 1
            ' Example: a click at x = 20 falls in swatch 1, which spans x 17 to 26.
            rect = New Rectangle(2 + i * 15, 2, 10, 10)
            If rect.Contains(e.Location) Then

                If e.Button = Windows.Forms.MouseButtons.Left Then
                    Me.setAllDataFromColor(Me.getHistoryColor(i))
                    ' The stored extra value is applied even in plain RGB mode, where the extra
                    ' controls are hidden.
                    setAnotherData(CInt(history(i)(3)))
                    Dim dtAn As Integer = 0
                    If paletteType = 1 Then
                        dtAn = CInt(AnotherUpDown.Value)
                        setAnotherData(dtAn)
                    End If
                    main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
                Else
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        ' Removal shifts later swatches left one slot; the loop ends at once, so
                        ' the shifted indices are not revisited.
                        history.RemoveAt(i)
                        Me.historyPanel.Refresh()
                    End If
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws each history swatch with a black frame. In extra-channel mode a 5-pixel inset shows
    ''' the stored extra value in the primary colour's non-zero channels.
    ''' </summary>
    Private Sub historyPanel_Paint(sender As Object, e As PaintEventArgs) Handles historyPanel.Paint
        Dim g As Graphics = e.Graphics
        If history.Count > 0 Then
            For i As Integer = 0 To history.Count - 1
                Using swatch As New SolidBrush(Me.getHistoryColor(i))
                    g.FillRectangle(swatch, 2 + i * 15, 2, 10, 10)
                End Using
                If paletteType = 1 Then
                    ' Index 3 holds the extra value; channels that are zero in the primary colour
                    ' stay zero in the inset.
                    Dim another As Integer = history(i)(3)
                    Dim r As Integer = If(Common.PrimaryColorTable(anotherType).R = 0, 0, another)
                    Dim g2 As Integer = If(Common.PrimaryColorTable(anotherType).G = 0, 0, another)
                    Dim b As Integer = If(Common.PrimaryColorTable(anotherType).B = 0, 0, another)
                    Using mark As New SolidBrush(Color.FromArgb(r, g2, b))
                        g.FillRectangle(mark, 2 + i * 15 + 3, 5, 5, 5)
                    End Using
                End If
                g.DrawRectangle(Pens.Black, 2 + i * 15, 2, 10, 10)

            Next i
        End If
    End Sub

    ''' <summary>
    ''' Appends a colour and extra value unless the same pair is already stored, keeping at most 10
    ''' entries.
    ''' </summary>
    Public Sub addHistory(ByVal col As Color, ByVal anotherValue As Integer)
        ' Entries count as duplicates only when both the colour and the extra value match.
        For i As Integer = 0 To history.Count - 1
            If col = Me.getHistoryColor(i) And anotherValue = history(i)(3) Then
                Return
            End If
        Next
        ' When full, the oldest entry at index 0 is dropped before appending, so the strip never
        ' exceeds 10 swatches.
        If history.Count < 10 Then
            history.Add(New Integer(3) {col.R, col.G, col.B, anotherValue})
        Else
            history.RemoveAt(0)
            history.Add(New Integer(3) {col.R, col.G, col.B, anotherValue})
        End If
        ' Refresh repaints the whole form, including the history strip.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Same swatch geometry and click rules as the history strip, applied to the user colour list.
    ''' </summary>
    Private Sub userColorPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles userColorPanel.MouseDown
        Dim rect As New Rectangle()
        For i As Integer = 0 To userColorList.Count - 1
            rect = New Rectangle(2 + i * 15, 2, 10, 10)
            If rect.Contains(e.Location) Then

                If e.Button = Windows.Forms.MouseButtons.Left Then
                    Me.setAllDataFromColor(Me.getUserColor(i))
                    setAnotherData(CInt(userColorList(i)(3)))
                    Dim dtAn As Integer = 0
                    If paletteType = 1 Then
                        dtAn = CInt(AnotherUpDown.Value)
                        setAnotherData(dtAn)
                    End If
                    main.sendGroupSimulate(Color.FromArgb(CInt(redUpDown.Value), CInt(greenUpDown.Value), CInt(blueUpDown.Value)), dtAn, groupId)
                Else
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        userColorList.RemoveAt(i)
                        Me.userColorPanel.Refresh()
                    End If
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' User swatches draw their extra-value inset as grey, with the value in all three channels.
    ''' </summary>
    Private Sub userColorPanel_Paint(sender As Object, e As PaintEventArgs) Handles userColorPanel.Paint
        Dim g As Graphics = e.Graphics
        If userColorList.Count > 0 Then
            For i As Integer = 0 To userColorList.Count - 1
                Using swatch As New SolidBrush(Me.getUserColor(i))
                    g.FillRectangle(swatch, 2 + i * 15, 2, 10, 10)
                End Using
                If paletteType = 1 Then
                    Dim another As Integer = userColorList(i)(3)
                    Using mark As New SolidBrush(Color.FromArgb(another, another, another))
                        g.FillRectangle(mark, 2 + i * 15 + 3, 5, 5, 5)
                    End Using
                End If
                g.DrawRectangle(Pens.Black, 2 + i * 15, 2, 10, 10)
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Same dedupe and 10-entry limit as addHistory, for the user colour list.
    ''' </summary>
    Public Sub addUserColor(ByVal type As Integer, ByVal col As Color, ByVal anotherValue As Integer)
        For i As Integer = 0 To userColorList.Count - 1
            If col = Me.getUserColor(i) And anotherValue = userColorList(i)(3) Then
                Return
            End If
        Next
        If userColorList.Count < 10 Then
            userColorList.Add(New Integer(3) {col.R, col.G, col.B, anotherValue})
        Else
            userColorList.RemoveAt(0)
            userColorList.Add(New Integer(3) {col.R, col.G, col.B, anotherValue})
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Places the ramp marker on the row whose dominant-channel value first reaches the colour's
    ''' value in that channel, then updates subUpDown.
    ''' </summary>
    Private Sub setSubBarPoint(ByVal color As Color)

        Dim rr As Integer = color.R
        Dim bb As Integer = color.B
        Dim gg As Integer = color.G

        Dim id As Integer = 0
        Dim kabs As Integer
        Dim mini As Integer = 999

        ' Any channel at 255 means the colour already is the top row of its ramp, so the marker
        ' goes to y 0.
        If color.R = 255 Or color.G = 255 Or color.B = 255 Then
            subBarPoint = 0
            updateSubUpDown()
            Return
        End If
        If color.R = 0 And color.G = 0 And color.B = 0 Then
            subBarPoint = SUBBAR_HEIGHT - 1
            updateSubUpDown()
            Return
        End If

        ' Same dominance rule as createRGBtable2, so this scans the ramp table that actually rises
        ' to 255.
        Dim iro As Integer()
        If color.R > color.G Then
            id = color.R
            iro = tableRed
        Else
            id = color.G
            iro = tableGreen
        End If
        If color.B > id Then
            id = color.B
            iro = tableBlue
        End If

        ' Example with 101 rows and colour (100, 50, 25): tableRed rises by 2.55 per row, index 39
        ' holds 99 and index 40 holds 102, so the scan stops at index 40.
        For i As Integer = 0 To iro.Length - 1

            If iro(i) = id Then
                ' Ramp index i maps to subBarPoint = SUBBAR_HEIGHT - 1 - i. Example: with 162 rows,
                ' index 100 gives 61.
                subBarPoint = SUBBAR_HEIGHT - 1 - (i - 0)
                updateSubUpDown()
                Return
            ElseIf iro(i) > id Then
                subBarPoint = SUBBAR_HEIGHT - 1 - (i - 0)
                If subBarPoint < 0 Then subBarPoint = 0
                updateSubUpDown()
                Return
            End If
            ' Tracks the smallest gap seen, used by the second pass when no entry reached the
            ' target.
            kabs = Math.Max(iro(i), id) - Math.Min(iro(i), id)
            If kabs < mini Then
                mini = kabs
            End If
        Next

        ' Picks the first row whose gap equals that smallest gap.
        For i As Integer = 0 To iro.Length - 1
            If Math.Abs(iro(i) - id) = mini Then
                subBarPoint = SUBBAR_HEIGHT - 1 - (i - 0)
                updateSubUpDown()
                Return
            End If
        Next
        updateSubUpDown()
    End Sub

    ''' <summary>
    ''' Loads a colour in full: ramp, wheel cursor, ramp marker and up-downs, without notifying the
    ''' main form.
    ''' </summary>
    Private Sub setAllDataFromColor(ByVal col As Color)
        Dim isBlack As Boolean = col = color.Black

        ' The tables must be built first, because both the wheel cursor search and setSubBarPoint
        ' read them.
        Me.createRGBtable2(col)
        Me.updatePaletteCursorFromColor(Color.FromArgb(tableRed(SUBBAR_HEIGHT - 1), tableGreen(SUBBAR_HEIGHT - 1), tableBlue(SUBBAR_HEIGHT - 1)))
        Me.setSubBarPoint(col)

        ' The guarded writes stop the per-channel handlers from rebuilding everything a second
        ' time.
        Me.isMouseCtrl = True
        redUpDown.Value = CInt(col.R)
        greenUpDown.Value = CInt(col.G)
        blueUpDown.Value = CInt(col.B)
        Me.isMouseCtrl = False
        Me.updatePalette()
        Me.colorBox.Refresh()
    End Sub


    ''' <summary>
    ''' Saves the box's text on entry so there is a value to restore if it is later emptied.
    ''' </summary>
    Private Sub RGB_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Dim numericText As NumericUpDown = DirectCast(sender, NumericUpDown)
        numericTextBoxBuffer = numericText.Text()
    End Sub

    ''' <summary>
    ''' Enter on a non-empty box accepts its text as the new fallback; Enter on an empty box puts
    ''' back the last saved text and value.
    ''' </summary>
    Private Sub RGB_keyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim numericText As NumericUpDown = DirectCast(sender, NumericUpDown)
        If e.KeyCode = Keys.Enter Then
            If numericText.Text <> "" Then
                numericTextBoxBuffer = numericText.Text
            Else
                numericText.Text = numericTextBoxBuffer
                numericText.Value = Int32.Parse(numericTextBoxBuffer)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Leaving an empty box restores the last saved text and value, so the box never stays blank.
    ''' </summary>
    Private Sub RGB_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim numericText As NumericUpDown = DirectCast(sender, NumericUpDown)
        If numericText.Text = "" Then
            numericText.Text = numericTextBoxBuffer
            numericText.Value = Int32.Parse(numericTextBoxBuffer)
        End If
    End Sub


    ''' <summary>
    ''' The confirmed colour and extra value are added to history before the dialog closes with OK.
    ''' </summary>
    Private Sub okButton_Click(sender As Object, e As EventArgs) Handles okButton.Click
        Me.addHistory(Me.getColor(), CInt(AnotherUpDown.Value))
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(sender As Object, e As EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the colour from the up-downs, which hold the selected ramp row rather than the wheel
    ''' colour.
    ''' </summary>
    Public Function getColor() As Color
        Return Color.FromArgb(Convert.ToInt32(redUpDown.Value), Convert.ToInt32(greenUpDown.Value), Convert.ToInt32(blueUpDown.Value))
    End Function

    ''' <summary>
    ''' Current extra value from AnotherUpDown; 0 in plain RGB mode.
    ''' </summary>
    Public Function getAnother() As Integer
        Return Convert.ToInt32(AnotherUpDown.Value)
    End Function

    ''' <summary>
    ''' Converts the marker to a percentage of the bar for subUpDown. Example with 101 rows: marker
    ''' y 60 gives index 40 and 40.
    ''' </summary>
    Public Sub updateSubUpDown()
        isMouseCtrl = True
        Dim uy As Integer = SUBBAR_HEIGHT - 1 - CInt(subBarPoint)
        If uy < 0 Then
            uy = 0
        ElseIf uy > SUBBAR_HEIGHT - 1 Then
            uy = SUBBAR_HEIGHT - 1
        End If
        subUpDown.Value = CDec(uy / ((SUBBAR_HEIGHT - 1) / 100))
        subUpDown.Refresh()
        isMouseCtrl = False
    End Sub

    ''' <summary>
    ''' Writes AnotherBarPoint to AnotherUpDown as a percentage of the bar, using the same formula
    ''' and guard as updateSubUpDown.
    ''' </summary>
    Public Sub updateAnotherUpDown()
        isMouseCtrl = True
        Dim uy As Integer = SUBBAR_HEIGHT - 1 - CInt(AnotherBarPoint)
        If uy < 0 Then
            uy = 0
        ElseIf uy > SUBBAR_HEIGHT - 1 Then
            uy = SUBBAR_HEIGHT - 1
        End If
        AnotherUpDown.Value = CDec(uy / ((SUBBAR_HEIGHT - 1) / 100))
        AnotherUpDown.Refresh()
        isMouseCtrl = False
    End Sub

    ''' <summary>
    ''' Builds a colour from the first three stored channels of a history entry.
    ''' </summary>
    Public Function getHistoryColor(ByVal index As Integer)
        Return Color.FromArgb(history(index)(0), history(index)(1), history(index)(2))
    End Function

    ''' <summary>
    ''' Builds a colour from the first three stored channels of a user entry.
    ''' </summary>
    Public Function getUserColor(ByVal index As Integer)
        Return Color.FromArgb(userColorList(index)(0), userColorList(index)(1), userColorList(index)(2))
    End Function

    ''' <summary>
    ''' Converts the percentage back to the 0 to 255 scale by multiplying by 2.55 and applies it
    ''' through setAnotherData.
    ''' </summary>
    Private Sub AnotherPerNumericUpDown_ValueChanged(sender As Object, e As EventArgs) Handles AnotherPerNumericUpDown.ValueChanged
        setAnotherData(CInt(Convert.ToSingle(AnotherPerNumericUpDown.Value) * 2.55F))
    End Sub
End Class
