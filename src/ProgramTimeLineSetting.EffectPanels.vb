Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

#Region "Event Methods"

#Region "Select Effect"

#Region "Panel Flash Events"

    ''' <summary>
    ''' WinForms keeps mouse capture on the control that got MouseDown, so MouseUp fires on this
    ''' tile even when the button is released over the timeline. That is why the drop is resolved
    ''' here and the cursor is tested against graphAreaPanel rather than sender.
    ''' </summary>
    Private Sub RandomFlashSelectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RandomFlashSelectPanel.MouseUp

        ' The preview is hidden and the cursor restored before the flag check, so both are reset
        ' even on a release with no grab.
        grabColorPanel.Visible = False

        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' isGrabEffect is the one flag shared by every tile in this region: a tile's MouseDown
        ' sets it, MouseMove draws only while it is set, and each MouseUp clears it, so a release
        ' with no grab ends here.
        If isGrabEffect = False Then
            isGrabEffect = False
            Return
        End If

        Dim pt As Point
        Dim rect As Rectangle
        ' The local indexOfTimeLine is the absolute start index for the new effect. It is separate
        ' from programTimeLine.indexOfTimeLine, which is read through the programTimeLine
        ' qualifier even inside the With block.
        Dim retValue, indexOfTimeLine As Integer
        Dim effect As Object
        ' Inside this block a leading dot refers to programTimeLine, the timeline the effect is
        ' dropped on.
        With programTimeLine
            ' Cursor.Position is in screen coordinates. Converting it through graphAreaPanel makes
            ' pt relative to the timeline's drawing area, whereas e.Location would be relative to
            ' this tile.
            pt = .graphAreaPanel.PointToClient(Cursor.Position)
            ' pt is already client-relative, so the test rectangle starts at 0,0 and takes the
            ' panel's size at the moment of release.
            rect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            ' "/" is floating-point division, so circleTime need not be a multiple of 4, and CInt
            ' rounds halves to even. With circleTime 10 and index 0, scroll value 3 gives 7.5,
            ' which becomes 8, and scroll value 1 gives 2.5, which becomes 2.
            indexOfTimeLine = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)
            ' A drop counts only inside graphAreaPanel's client area. Rectangle.Contains excludes
            ' the right and bottom edges.
            If rect.Contains(pt) Then
                ' effect is typed Object, so its members are late bound and a misspelt property
                ' fails only at run time.
                effect = New RandomFlashEffect(indexOfTimeLine, indexOfTimeLine + newObjectLength)
                ' A random flash gets white with Another 0 whatever the fixture type.
                effect.BaseColor = Color.White
                effect.Another = 0

                ' The result code chooses the message: 1 means the slot is already taken and 6
                ' means the time cannot take an object. Codes this handler does not test show
                ' nothing.
                retValue = .addColorObject(effect, True)

                ' Both messages go through Common.showOkDialog with the same title string, so only
                ' the body text varies between results.
                If retValue = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf retValue = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
            ' This is cleared whether or not the drop landed in the area, so releasing outside the
            ' timeline cancels the grab.
            isGrabEffect = False
            ' This runs after every grabbed release, including failed and out-of-area drops.
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' Paints the tile's three-line caption on a white background. It draws no preview of the
    ''' effect itself.
    ''' </summary>
    Private Sub RandomFlashSelectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RandomFlashSelectPanel.Paint
        Dim g As Graphics = e.Graphics

        ' VisibleClipBounds is the region being repainted, so only the invalidated part of the
        ' tile is cleared before the text is drawn over it.
        g.FillRectangle(Brushes.White, g.VisibleClipBounds)

        ' Width >> 1 is half the panel width, used as the horizontal centre. Each caption line
        ' sits 10 units below the previous one.
        Common.drawStringTopCenter(g, ft, Brushes.Black, "ランダム", RandomFlashSelectPanel.Width >> 1, 10.0!)
        ' The lines sit at fixed offsets of 10, 20 and 30 whatever ft's size, so a larger font may
        ' need new offsets to keep the lines apart.
        Common.drawStringTopCenter(g, ft, Brushes.Black, "カラー", RandomFlashSelectPanel.Width >> 1, 20.0!)
        Common.drawStringTopCenter(g, ft, Brushes.Black, "フラッシュ", RandomFlashSelectPanel.Width >> 1, 30.0!)

    End Sub

    ''' <summary>
    ''' Pressing this tile starts a drag. The drop is resolved in ColorFlashSelectPanel_MouseUp,
    ''' which receives the release because of mouse capture.
    ''' </summary>
    Private Sub ColorFlashSelectPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ColorFlashSelectPanel.MouseDown

        Cursor.Current = Cursors.Hand
        ' Only this flag records that a grab is in progress. Which effect is placed follows from
        ' which tile's MouseUp fires, since the pressed tile keeps capture.
        isGrabEffect = True
    End Sub

    ''' <summary>
    ''' The preview follows the cursor in form coordinates, while the timeline index is taken in
    ''' graphAreaPanel coordinates.
    ''' </summary>
    Private Sub ColorFlashSelectPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ColorFlashSelectPanel.MouseMove


        ' Mouse capture sends moves to this tile for the whole drag, so this handler keeps running
        ' while the cursor is over the timeline. Without a grab it does nothing.
        If isGrabEffect = False Then Return

        If isGrabEffect Then
            ' grabColor is set to white on each move, whatever effect is being dragged.
            Me.grabColor = Color.White
            grabColorPanel.Visible = True
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            ' BringToFront keeps the preview above the panels it is dragged across.
            grabColorPanel.BringToFront()
        End If

        ' This has to run first because the label below reads the index it updates.
        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        ' The label adds getCircleStartTime() to the index, so it shows an absolute time code,
        ' while MouseUp offsets the same index by the scroll bar instead.
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

    ''' <summary>
    ''' Follows the same release sequence as the random flash tile. Only the effect type and its
    ''' palette-dependent defaults differ.
    ''' </summary>
    Private Sub ColorFlashSelectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ColorFlashSelectPanel.MouseUp

        grabColorPanel.Visible = False

        System.Windows.Forms.Cursor.Current = Cursors.Default

        If isGrabEffect = False Then
                isGrabEffect = False
                Return
            End If

        Dim pt As Point
        Dim rect As Rectangle
        Dim retValue, indexOfTimeLine As Integer
        Dim effect As Object
        Dim paletteType As Integer
        With programTimeLine
            pt = .graphAreaPanel.PointToClient(Cursor.Position)
            rect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            ' programTimeLine.indexOfTimeLine is the value updateIndexOfTimeLine stored on the
            ' last MouseMove, not one recomputed from the release point. With scroll value 2,
            ' circleTime 8 and a stored index 5, the start is 2 * 2 + 5 = 9.
            indexOfTimeLine = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)
            If rect.Contains(pt) Then
                ' The effect runs from the start to the start plus newObjectLength, so a start of
                ' 9 with newObjectLength 4 gives 9 to 13.
                effect = New ColorFlashEffect(indexOfTimeLine, indexOfTimeLine + newObjectLength)

                ' Defaults depend on the palette type of the timeline's group: types 1 and 4 get
                ' white, type 2 gets yellow, and any other type gets the anotherType colour for
                ' Another 0.
                paletteType = Common.getPaletteType(programTimeLine.groupType)

                If paletteType = 1 Then
                    effect.BaseColor = Color.White
                    effect.Another = 0
                ElseIf paletteType = 2 Then
                    effect.BaseColor = Color.FromArgb(255, 255, 0)
                    effect.Another = 0
                ElseIf paletteType = 4 Then
                    effect.BaseColor = Color.White
                    effect.Another = 0
                Else
                    ' Another is set first because getAnotherColor receives it as an argument.
                    effect.Another = 0
                    ' Late binding ignores case, so baseColor is the same property as BaseColor.
                    effect.baseColor = Common.getAnotherColor(programTimeLine.anotherType, effect.Another)
                End If

                ' All colour fields are set before this call because addColorObject receives the
                ' effect object as it stands.
                retValue = .addColorObject(effect, True)

                If retValue = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf retValue = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
            isGrabEffect = False
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' Paints the fixed colour flash caption. Its second and third lines match the random flash
    ''' tile, and only the first line differs.
    ''' </summary>
    Private Sub ColorFlashSelectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ColorFlashSelectPanel.Paint
        Dim g As Graphics = e.Graphics

        g.FillRectangle(Brushes.White, g.VisibleClipBounds)

        Common.drawStringTopCenter(g, ft, Brushes.Black, "固定", RandomFlashSelectPanel.Width >> 1, 10.0!)
        Common.drawStringTopCenter(g, ft, Brushes.Black, "カラー", RandomFlashSelectPanel.Width >> 1, 20.0!)
        Common.drawStringTopCenter(g, ft, Brushes.Black, "フラッシュ", RandomFlashSelectPanel.Width >> 1, 30.0!)
    End Sub
#End Region

#Region "Panel Rainbow Events"

    ''' <summary>
    ''' The rainbow tile's press sets the same shared grab flag as the other tiles.
    ''' </summary>
    Private Sub RainbowPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RainbowSelectPanel.MouseDown
        Cursor.Current = Cursors.Hand
        isGrabEffect = True
    End Sub

    Private Sub RainbowSelectPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RainbowSelectPanel.MouseMove

        If isGrabEffect = False Then Return

        If isGrabEffect Then
            Me.grabColor = Color.White
            grabColorPanel.Visible = True
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            grabColorPanel.BringToFront()
        End If

        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

    ''' <summary>
    ''' The rainbow drop tests only result codes 1 and 6, so there is no count-limit message for
    ''' this effect.
    ''' </summary>
    Private Sub RainbowSelectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RainbowSelectPanel.MouseUp
        grabColorPanel.Visible = False

        System.Windows.Forms.Cursor.Current = Cursors.Default

        If isGrabEffect = False Then
            isGrabEffect = False
            Return
        End If

        Dim pt As Point
        Dim rect As Rectangle
        Dim retValue, indexOfTimeLine As Integer
        Dim effect As Object
        With programTimeLine
            pt = .graphAreaPanel.PointToClient(Cursor.Position)
            rect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            indexOfTimeLine = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)
            If rect.Contains(pt) Then
                ' A rainbow gets no colours here and keeps whatever its constructor set.
                effect = New RainbowEffect(indexOfTimeLine, indexOfTimeLine + newObjectLength)

                retValue = .addColorObject(effect, True)

                If retValue = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf retValue = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
            isGrabEffect = False
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' The rainbow caption is a single line at offset 10.
    ''' </summary>
    Private Sub RainbowSelectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RainbowSelectPanel.Paint
        Dim g As Graphics = e.Graphics

        g.FillRectangle(Brushes.White, g.VisibleClipBounds)

        Common.drawStringTopCenter(g, ft, Brushes.Black, "レインボー", RandomFlashSelectPanel.Width >> 1, 10.0!)
    End Sub
#End Region

#Region "Panel Chase Events"

    ''' <summary>
    ''' The chase tile's press sets the shared grab flag. Dragging and dropping follow the same
    ''' steps as the other tiles.
    ''' </summary>
    Private Sub ChaseSelectPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChaseSelectPanel.MouseDown
        Cursor.Current = Cursors.Hand
        isGrabEffect = True
    End Sub

    Private Sub ChaseSelectPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChaseSelectPanel.MouseMove
        If isGrabEffect = False Then Return

        If isGrabEffect Then
            Me.grabColor = Color.White
            grabColorPanel.Visible = True
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            grabColorPanel.BringToFront()
        End If

        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

    ''' <summary>
    ''' A chase drop sets no colours, like the rainbow drop, but it also reports result code 3.
    ''' </summary>
    Private Sub ChaseSelectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChaseSelectPanel.MouseUp
        grabColorPanel.Visible = False

        System.Windows.Forms.Cursor.Current = Cursors.Default

        If isGrabEffect = False Then
            isGrabEffect = False
            Return
        End If

        Dim pt As Point
        Dim rect As Rectangle
        Dim retValue, indexOfTimeLine As Integer
        Dim effect As Object
        With programTimeLine
            pt = .graphAreaPanel.PointToClient(Cursor.Position)
            rect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            indexOfTimeLine = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)
            If rect.Contains(pt) Then
                ' The chase effect is built from only its start and end index, so any colours come
                ' from its constructor.
                effect = New ChaseEffect(indexOfTimeLine, indexOfTimeLine + newObjectLength)

                retValue = .addColorObject(effect, True)

                If retValue = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf retValue = 3 Then
                    Common.showOkDialog("エラー", "設定可能な最大数[" & 100 & "]を超えています。")
                ElseIf retValue = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
            isGrabEffect = False
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' The chase caption uses lines at 10 and 30, leaving 20 empty, and is centred on
    ''' ChaseSelectPanel's own width.
    ''' </summary>
    Private Sub ChaseSelectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ChaseSelectPanel.Paint
        Dim g As Graphics = e.Graphics

        g.FillRectangle(Brushes.White, g.VisibleClipBounds)

        Common.drawStringTopCenter(g, ft, Brushes.Black, "チェイス", ChaseSelectPanel.Width >> 1, 10.0!)
        Common.drawStringTopCenter(g, ft, Brushes.Black, "エフェクト", ChaseSelectPanel.Width >> 1, 30.0!)
    End Sub
#End Region

#Region "Panel Wave Events"

    ''' <summary>
    ''' The wave tile's press sets the shared grab flag.
    ''' </summary>
    Private Sub WaveSelectPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WaveSelectPanel.MouseDown
        Cursor.Current = Cursors.Hand
        isGrabEffect = True
    End Sub

    Private Sub WaveSelectPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WaveSelectPanel.MouseMove
        If isGrabEffect = False Then Return

        If isGrabEffect Then
            Me.grabColor = Color.White
            grabColorPanel.Visible = True
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            grabColorPanel.BringToFront()
        End If

        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

    ''' <summary>
    ''' A wave drop resets both the move and after colours for palette types 0 and 2, and it reports
    ''' its count limit under result code 4.
    ''' </summary>
    Private Sub WaveSelectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WaveSelectPanel.MouseUp
        grabColorPanel.Visible = False

        System.Windows.Forms.Cursor.Current = Cursors.Default

        If isGrabEffect = False Then
            isGrabEffect = False
            Return
        End If

        Dim pt As Point
        Dim rect As Rectangle
        Dim retValue, indexOfTimeLine, paletteType As Integer
        Dim effect As Object
        With programTimeLine
            pt = .graphAreaPanel.PointToClient(Cursor.Position)
            rect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            indexOfTimeLine = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)
            If rect.Contains(pt) Then
                effect = New WaveEffect(indexOfTimeLine, indexOfTimeLine + newObjectLength)
                ' White with Another 0 applies to every palette type. Only types 0 and 2 go on to
                ' set the move and after colours, and other types keep the constructor's values
                ' for those.
                effect.BaseColor = Color.White
                effect.Another = 0

                paletteType = Common.getPaletteType(programTimeLine.groupType)

                ' Type 0 derives both colours from programTimeLine.anotherType. Type 2 fixes both
                ' to the same yellow that the colour flash uses for that type.
                If paletteType = 0 Then
                    ' -1 marks the colour as not user-chosen. The colour itself comes from
                    ' anotherType with Another 0.
                    effect.MoveColorUserColor = -1
                    ' MoveColorAnother is set before MoveColor because the colour lookup on the
                    ' next line reads it back from the effect.
                    effect.MoveColorAnother = 0
                    effect.MoveColor = Common.getAnotherColor(programTimeLine.anotherType, effect.MoveColorAnother)
                    effect.AfterColorUserColor = -1
                    ' As with the move colour, the Another index has to be in place before
                    ' AfterColor reads it.
                    effect.AfterColorAnother = 0
                    effect.AfterColor = Common.getAnotherColor(programTimeLine.anotherType, effect.AfterColorAnother)
                ElseIf paletteType = 2 Then
                    ' Type 2 still sets the user-colour flags and Another indices, so the effect
                    ' carries the same markers as type 0 and only the colour values are fixed.
                    effect.MoveColorUserColor = -1
                    effect.MoveColorAnother = 0
                    effect.MoveColor = Color.FromArgb(255, 255, 0)
                    effect.AfterColorUserColor = -1
                    effect.AfterColorAnother = 0
                    effect.AfterColor = Color.FromArgb(255, 255, 0)
                End If

                ' At this point the effect has a white base for every palette type and, for types
                ' 0 and 2 only, explicit move and after colours.
                retValue = .addColorObject(effect, True)

                If retValue = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf retValue = 4 Then
                    Common.showOkDialog("エラー", "設定可能な最大数[" & 300 & "]を超えています。")
                ElseIf retValue = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
            isGrabEffect = False
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' The wave caption is a single line at offset 10.
    ''' </summary>
    Private Sub WaveSelectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles WaveSelectPanel.Paint
        Dim g As Graphics = e.Graphics

        g.FillRectangle(Brushes.White, g.VisibleClipBounds)

        Common.drawStringTopCenter(g, ft, Brushes.Black, "ウェーブ", RandomFlashSelectPanel.Width >> 1, 10.0!)
    End Sub
#End Region

#Region "Panel Random Events"

    ''' <summary>
    ''' The random tile's press sets the shared grab flag.
    ''' </summary>
    Private Sub RandomSelectPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RandomSelectPanel.MouseDown
        Cursor.Current = Cursors.Hand
        isGrabEffect = True
    End Sub

    Private Sub RandomSelectPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RandomSelectPanel.MouseMove
        If isGrabEffect = False Then Return

        If isGrabEffect Then
            Me.grabColor = Color.White
            grabColorPanel.Visible = True
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            grabColorPanel.BringToFront()
        End If

        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

    ''' <summary>
    ''' A random drop defaults to white. For palette types 0 and 2 it replaces the base colour and
    ''' sets UserColorFlag, and result code 5 is its count limit.
    ''' </summary>
    Private Sub RandomSelectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RandomSelectPanel.MouseUp
        grabColorPanel.Visible = False

        System.Windows.Forms.Cursor.Current = Cursors.Default

        If isGrabEffect = False Then
            isGrabEffect = False
            Return
        End If

        Dim pt As Point
        Dim rect As Rectangle
        Dim retValue, indexOfTimeLine, paletteType As Integer
        Dim effect As Object
        With programTimeLine
            pt = .graphAreaPanel.PointToClient(Cursor.Position)
            rect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            indexOfTimeLine = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)
            If rect.Contains(pt) Then
                effect = New RandomEffect(indexOfTimeLine, indexOfTimeLine + newObjectLength)
                effect.BaseColor = Color.White
                effect.Another = 0

                paletteType = Common.getPaletteType(programTimeLine.groupType)

                ' Palette types 0 and 2 replace the white base colour set just above, and every
                ' other type keeps white.
                If paletteType = 0 Then
                    ' UserColorFlag is set to -1 only in the branches that replace the white base.
                    ' Other palette types leave the flag as the constructor set it.
                    effect.UserColorFlag = -1
                    effect.Another = 0
                    ' The base colour comes from anotherType at index 0, so timelines with
                    ' different anotherType values get different defaults.
                    effect.BaseColor = Common.getAnotherColor(programTimeLine.anotherType, effect.Another)
                ElseIf paletteType = 2 Then
                    effect.UserColorFlag = -1
                    effect.Another = 0
                    effect.BaseColor = Color.FromArgb(255, 255, 0)
                End If

                retValue = .addColorObject(effect, True)

                If retValue = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf retValue = 5 Then
                    Common.showOkDialog("エラー", "設定可能な最大数[" & 100 & "]を超えています。")
                ElseIf retValue = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If
            isGrabEffect = False
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' The random caption is a single line at offset 10.
    ''' </summary>
    Private Sub RandomSelectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RandomSelectPanel.Paint
        Dim g As Graphics = e.Graphics

        g.FillRectangle(Brushes.White, g.VisibleClipBounds)

        Common.drawStringTopCenter(g, ft, Brushes.Black, "ランダム", RandomFlashSelectPanel.Width >> 1, 10.0!)
    End Sub
#End Region

#End Region

#End Region
End Class
