' Handles the settings window's own events and the dragging of palette colors onto its timeline.
' When the window closes without cancel, it replays the queued user-effect commands against the
' main window's shared lists, copies the edited effect properties back, and then passes the
' selected pattern, scroll position, circle time and ms width back to the main view. A press on
' the palette panel picks a color by hit-testing the same grid or strip that the Paint handler
' draws. A move then shows a floating swatch and updates the time label, and a release over the
' graph area adds a new SimpleColorEffect there. isGrabEffect and grabColor carry the drag state
' from press to release, so move and release do nothing unless a press set isGrabEffect first.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Threading.Thread
Imports System.Collections.Generic
Imports System.Drawing.Printing

Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form



#Region "ユーザー独自へ変更されるパレットタイプ"

#End Region

    ''' <summary>
    ''' Closing is refused while isSimulate is set. Otherwise the main window is always updated, but
    ''' the user-effect edits are applied only when fCancel is False.
    ''' </summary>
    Private Sub ProgramTimeLineSetting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If isSimulate Then
            e.Cancel = True
            Exit Sub
        End If

        Dim ctrls() As Control
        If Not fCancel Then
            Dim removeMode As Integer
            Dim lineIdx As Integer
            Dim cmdIdx As Integer
            Dim effectIndex As Integer
            Dim patternIdx As Integer
            Dim objIdx As Integer
            Dim colorObj As Object
            Dim simpleEffect As SimpleColorEffect

            ' Replays commands in the order they were recorded. Code 0 removes the user effect at
            ' the index held in userEffectParameters and deletes the objects using it, code 1
            ' removes it but turns those objects into plain SimpleColorEffects, and code 2 appends
            ' a copy of a queued object from userEffectAddObjectList. Order matters because each
            ' removal shifts the indices that later commands refer to.
            For cmdIdx = 0 To userEffectCommands.Count - 1
                Select Case userEffectCommands(cmdIdx)
                    Case 0, 1
                        removeMode = If(userEffectCommands(cmdIdx) = 0, 0, 1)
                        ' An index that no longer exists is skipped. For example, with 3 effects
                        ' in the list, a stored parameter of 3 fails the Count > 3 test and
                        ' nothing is removed.
                        If main.userEffectList(programTimeLine.groupType).Count > CDbl(userEffectParameters(cmdIdx)) Then
                            effectIndex = CInt(userEffectParameters(cmdIdx))
                            main.userEffectList(programTimeLine.groupType).RemoveAt(effectIndex)
                            ' Visits every pattern and every line. groupList is indexed by line
                            ' number, so only lines of the same group type as this timeline are
                            ' touched.
                            For patternIdx = 0 To main.programTimeLineListBase.Count - 1
                                For lineIdx = 0 To main.programTimeLineListBase(patternIdx).Count - 1
                                    ' Excludes the line this window is editing, identified by the
                                    ' current pattern and this timeline's id.
                                    If main.groupList(lineIdx).groupType = programTimeLine.groupType AndAlso (patternIdx <> myPatternId Or lineIdx <> programTimeLine.myId) Then
                                        ' Walks backwards so that removeColorObject(objIdx) does
                                        ' not shift items that have not been visited yet.
                                        For objIdx = main.programTimeLineListBase(patternIdx)(lineIdx).colorObjectList.Count - 1 To 0 Step -1
                                            colorObj = main.programTimeLineListBase(patternIdx)(lineIdx).colorObjectList(objIdx)
                                            ' Type 3 objects point at a single user effect. Those
                                            ' pointing at the removed effect are deleted or
                                            ' converted, and those pointing past it are shifted
                                            ' down to follow the RemoveAt. For example, removing
                                            ' index 1 turns references 2 and 3 into 1 and 2.
                                            If Common.getEffectType(colorObj) = 3 Then
                                                If colorObj.UserEffectIndex = effectIndex Then
                                                    If removeMode = 1 Then
                                                        simpleEffect = New SimpleColorEffect(CType(colorObj, UserSimpleColorEffect))
                                                        ' The converted object replaces the original at the
                                                        ' same list position, found with IndexOf.
                                                        main.programTimeLineListBase(patternIdx)(lineIdx).colorObjectList(main.programTimeLineListBase(patternIdx)(lineIdx).colorObjectList.IndexOf(colorObj)) = simpleEffect
                                                    Else
                                                        main.programTimeLineListBase(patternIdx)(lineIdx).removeColorObject(objIdx, False)
                                                    End If
                                                ElseIf colorObj.UserEffectIndex > effectIndex Then
                                                    colorObj.UserEffectIndex -= 1
                                                End If
                                            ElseIf Common.getEffectType(colorObj) = 5 Then
                                                ' Types 5, 6, 2, 7 and 8 receive the removed index
                                                ' and the already shortened list, and update their
                                                ' own references through removeUserColor.
                                                colorObj.removeUserColor(effectIndex, main.userEffectList(programTimeLine.groupType))
                                            ElseIf Common.getEffectType(colorObj) = 6 Then
                                                colorObj.removeUserColor(effectIndex, main.userEffectList(programTimeLine.groupType))
                                            ElseIf Common.getEffectType(colorObj) = 2 Then
                                                colorObj.removeUserColor(effectIndex, main.userEffectList(programTimeLine.groupType))
                                            ElseIf Common.getEffectType(colorObj) = 7 Then
                                                colorObj.removeUserColor(effectIndex, main.userEffectList(programTimeLine.groupType))
                                            ElseIf Common.getEffectType(colorObj) = 8 Then
                                                colorObj.removeUserColor(effectIndex, main.userEffectList(programTimeLine.groupType))
                                            End If
                                        Next
                                        ' Sets fSort and re-sorts, because deletions and
                                        ' replacements may have changed the list's order.
                                        main.programTimeLineListBase(patternIdx)(lineIdx).fSort = True
                                        main.programTimeLineListBase(patternIdx)(lineIdx).sortColorObjectList()
                                        programTimeLine.refreshView()
                                    End If
                                Next
                            Next
                        End If
                    Case 2
                        main.userEffectList(programTimeLine.groupType).Add(New UserSimpleColorEffectBase(CType(userEffectAddObjectList(CInt(userEffectParameters(cmdIdx))), UserSimpleColorEffectBase)))
                End Select
            Next

            ' Copies color, Another and name from this form's userEffectList into the main list by
            ' position, so the two lists must line up index for index after the commands above.
            ' BaseColor is rebuilt from R, G and B only, which gives it full alpha.
            For cmdIdx = 0 To main.userEffectList(programTimeLine.groupType).Count - 1
                main.userEffectList(programTimeLine.groupType)(cmdIdx).BaseColor = Color.FromArgb(CInt(userEffectList(cmdIdx).BaseColor.R), CInt(userEffectList(cmdIdx).BaseColor.G), CInt(userEffectList(cmdIdx).BaseColor.B))
                main.userEffectList(programTimeLine.groupType)(cmdIdx).Another = userEffectList(cmdIdx).Another
                main.userEffectList(programTimeLine.groupType)(cmdIdx).EffectName = userEffectList(cmdIdx).EffectName
            Next

            updateUserEffectParameter(False)
            updateUserEffectPanelSize()
            userEffectPanel.Refresh()
            main.refreshAllTimeline()
        End If

        ' These steps run even on cancel. Find searches recursively for the main window's pattern
        ' radio button, and ctrls(0) requires at least one match.
        ctrls = main.Controls.Find(activeTimePatternButtonName, True)
        CType(ctrls(0), RadioButton).Checked = True
        main.graphHScrollBar.Value = graphScrollBar.Value
        main.viewMainProgramTimeLine.setCircleTime(circleTime)
        main.viewMainProgramTimeLine.setMs_width(ms_width)
        main.viewMainProgramTimeLine.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
        main.updateProjectEffectNumLabel()
        main.updatePatternGroupLoopLabel()
        main.refreshProgramView()
        ' Set last, after the main window has been fully updated.
        isFormClosing = True
    End Sub

    ''' <summary>
    ''' The shortcuts are ignored while fInputpropertyCtrl is set. Ctrl+C, V, Z and Y give copy,
    ''' paste, undo and redo, undo and redo only when available. Delete or Backspace deletes, and
    ''' Escape clears the selection and the property panel. The view is refreshed after every key.
    ''' </summary>
    Private Sub ProgramTimeLineSetting_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not fInputpropertyCtrl Then
            With programTimeLine
                If e.Control Then
                    If e.KeyCode = Keys.C Then
                        .runCopyCommand()
                    ElseIf e.KeyCode = Keys.V Then
                        .runPasteCommand()
                    ElseIf e.KeyCode = Keys.Z Then
                        If canUndo() Then
                            runUndo()
                        End If
                    ElseIf e.KeyCode = Keys.Y Then
                        If canRedo() Then
                            runRedo()
                        End If
                    End If
                ElseIf e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
                    .runDeleteCommand()
                ElseIf e.KeyCode = Keys.Escape Then
                    ' -1 means that no object is selected.
                    .selectObjectId = -1
                    .clearRangeSelectInfo()
                    clearObjectProperty()
                End If
            End With
        End If
        refreshView()
    End Sub

    ''' <summary>
    ''' Repaints the timeline and moves the contained controls to match the new size.
    ''' </summary>
    Private Sub ProgramTimeLineSetting_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        programTimeLine.Refresh()
        updateContaintsLocation()
    End Sub

    ''' <summary>
    ''' Hit-tests the press against the layout that simpleEffectSelectPanel_Paint draws for the
    ''' current palette type. grabColor is set from whatever was hit, and the drag starts only when
    ''' something was hit.
    ''' </summary>
    Private Sub simpleColorEffectSelectPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles simpleColorEffectSelectPanel.MouseDown
        Dim isGrab As Boolean = False
        Dim levelRect As Rectangle
        Dim col As Integer
        Dim row As Integer
        Dim anotherIdx As Integer
        Dim swIdx As Integer
        Dim rgRect As Rectangle
        Dim rgY As Integer
        Dim uwRect As Rectangle
        Dim uwY As Integer
        Dim mousePos As Point

        Select Case Common.getPaletteType(programTimeLine.groupType)
            Case 0
                ' The grid has two columns 90 px apart starting at x 40, and rows 70 px apart
                ' starting at y 20, with 60x60 cells. Index 3, for example, lands in column 1 and
                ' row 1, at Rectangle(130, 90, 60, 60).
                For anotherIdx = 0 To AnotherPickupLevelTables.Count - 1
                    levelRect = New Rectangle(40 + 90 * col, 20 + row * 70, 60, 60)
                    mousePos = New Point(e.X, e.Y)
                    If levelRect.Contains(mousePos) Then
                        ' Table values are percentages, and multiplying by 2.55 maps 0–100 to
                        ' 0–255. For example, 50 gives 127.5, which CInt rounds to 128.
                        grabColor = Common.getAnotherColor(programTimeLine.anotherType, CInt(2.55 * AnotherPickupLevelTables(anotherIdx)))
                        isGrab = True
                        Exit For
                    End If
                    col += 1
                    If col Mod 2 = 0 Then
                        col = 0
                        row += 1
                    End If
                Next
            Case 3
                For swIdx = 0 To SwPickupLevelTables.Count - 1
                    levelRect = New Rectangle(40 + 90 * col, 20 + row * 70, 60, 60)
                    mousePos = New Point(e.X, e.Y)
                    If levelRect.Contains(mousePos) Then
                        ' Unlike the percentage table, these level values are passed on without
                        ' scaling.
                        grabColor = Common.getAnotherColor(programTimeLine.anotherType, SwPickupLevelTables(swIdx))
                        isGrab = True
                        Exit For
                    End If
                    col += 1
                    If col Mod 2 = 0 Then
                        col = 0
                        row += 1
                    End If
                Next
            Case 2
                ' A strip 22 px wide, centred horizontally, starting at y 35 and 162 px tall, the
                ' same place where Paint draws rg_bmp. The click's offset from the strip's top
                ' selects a pixel row in column 0, so a click at y 100 reads row 65.
                rgRect = New Rectangle(CInt(simpleColorEffectSelectPanel.Width / 2 - 11), 35, 22, 162)
                mousePos = New Point(e.X, e.Y)
                If rgRect.Contains(mousePos) Then
                    rgY = e.Y - rgRect.Y
                    If rgY < 0 Then
                        rgY = 0
                    End If
                    ' The clamp keeps GetPixel inside the bitmap when it is shorter than the 162
                    ' px hit area.
                    If rgY >= main.rg_bmp.Height Then
                        rgY = main.rg_bmp.Height - 1
                    End If
                    grabColor = main.rg_bmp.GetPixel(0, rgY)
                    isGrab = True
                End If
            Case 4
                uwRect = New Rectangle(CInt(simpleColorEffectSelectPanel.Width / 2 - 11), 35, 22, 162)
                mousePos = New Point(e.X, e.Y)
                If uwRect.Contains(mousePos) Then
                    uwY = e.Y - uwRect.Y
                    If uwY < 0 Then
                        uwY = 0
                    End If
                    ' The same clamp applies to uw_bmp.
                    If uwY >= main.uw_bmp.Height Then
                        uwY = main.uw_bmp.Height - 1
                    End If
                    grabColor = main.uw_bmp.GetPixel(0, uwY)
                    isGrab = True
                End If
            Case 1
                ' The pixel under the cursor in palette_bmp is the grabbed color. Fully
                ' transparent black (all four channels zero) counts as empty space, so no drag
                ' starts there.
                grabColor = palette_bmp.GetPixel(e.X, e.Y)
                If Not (grabColor.A = 0 And grabColor.R = 0 And grabColor.G = 0 And grabColor.B = 0) Then
                    isGrab = True
                End If
        End Select

        If isGrab Then
            Cursor.Current = Cursors.Hand
            isGrabEffect = True
        End If
    End Sub

    ''' <summary>
    ''' Only acts while a drag is in progress. The swatch follows the cursor, and the label shows
    ''' the circle start time plus the timeline index under the cursor, as H:m:s:f.
    ''' </summary>
    Private Sub simpleColorEffectSelectPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles simpleColorEffectSelectPanel.MouseMove
        If Not isGrabEffect Then
            Exit Sub
        End If

        If isGrabEffect Then
            grabColorPanel.Visible = True
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            grabColorPanel.BringToFront()
        End If

        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

    ''' <summary>
    ''' The swatch and cursor are reset on every release, including releases with no drag in
    ''' progress.
    ''' </summary>
    Private Sub simpleColorEffectSelectPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles simpleColorEffectSelectPanel.MouseUp
        grabColorPanel.Visible = False
        Cursor.Current = Cursors.Default

        If Not isGrabEffect Then
            isGrabEffect = False
            Exit Sub
        End If

        Dim newObject As Object
        Dim mousePos As Point
        Dim graphRect As Rectangle
        Dim result As Integer
        Dim startTime As Integer

        With programTimeLine
            mousePos = .graphAreaPanel.PointToClient(Cursor.Position)
            graphRect = New Rectangle(0, 0, .graphAreaPanel.Width, .graphAreaPanel.Height)
            ' Converts the drop point into an absolute time, with each scroll step worth a quarter
            ' of circleTime. For example, with circleTime 4000, scroll value 2 and index 150, the
            ' time is 2*1000 + 150 = 2150.
            startTime = CInt(graphScrollBar.Value * (circleTime / 4) + programTimeLine.indexOfTimeLine)

            ' A drop outside the graph area adds nothing.
            If graphRect.Contains(mousePos) Then
                newObject = New SimpleColorEffect(startTime, startTime + newObjectLength)
                ' Maps the grabbed color onto the new object by palette type. Types 0 and 3 copy
                ' the red channel into Another, type 2 sets Another to 255, type 4 stores a level
                ' derived from the umber color in the red channel, and type 1 sets only BaseColor.
                Select Case Common.getPaletteType(programTimeLine.groupType)
                    Case 0
                        newObject.BaseColor = grabColor
                        newObject.Another = grabColor.R
                    Case 2
                        newObject.BaseColor = grabColor
                        newObject.Another = 255
                    Case 4
                        newObject.BaseColor = Color.FromArgb(Common.getLevelFromColor(Common.getUmberColor(), grabColor), 0, 0)
                        newObject.Another = 0
                    Case 1
                        newObject.BaseColor = grabColor
                    Case 3
                        newObject.BaseColor = grabColor
                        newObject.Another = grabColor.R
                End Select

                ' Result 0 means the object was placed, and its color is added to the palette
                ' history. Result 1 means an object already exists there, and 6 means the time is
                ' not placeable. Any other result is not reported.
                result = .addColorObject(newObject, True)
                If result = 0 Then
                    main.addPaletteHistoryColor(programTimeLine.groupType, newObject.BaseColor, newObject.Another)
                ElseIf result = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf result = 6 Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                End If
            End If

            ' The drag always ends here, and fade parameters are recomputed whether or not an
            ' object was added.
            isGrabEffect = False
            .updateColorObjectFadeParameter(False)
        End With
    End Sub

    ''' <summary>
    ''' Stretches the setup image at setupLibraryItemGrabIndex to fill the panel.
    ''' </summary>
    Private Sub grabItemPanel_paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.DrawImage(main.setupObjectImages(setupLibraryItemGrabIndex), 0, 0, grabItemPanel.Width, grabItemPanel.Height)
    End Sub

    ''' <summary>
    ''' Fills the whole clip area with grabColor, which makes the panel a plain swatch of the
    ''' dragged color.
    ''' </summary>
    Private Sub grabColorPanel_paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Using grabBrush As New SolidBrush(grabColor)
            g.FillRectangle(grabBrush, 0.0F, 0.0F, g.ClipBounds.Width, g.ClipBounds.Height)
        End Using
    End Sub

    ''' <summary>
    ''' Draws the layouts that the MouseDown handler hit-tests: the two-column level grid, the
    ''' vertical rg/uw strips or the full palette bitmap. Positions changed here must be changed
    ''' there as well.
    ''' </summary>
    Private Sub simpleEffectSelectPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles simpleColorEffectSelectPanel.Paint
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        Dim itemRect As Rectangle
        Dim sf As StringFormat
        Dim levelText As String
        Dim drawFont As Font
        Dim textSize As SizeF
        Dim col As Integer = 0
        Dim row As Integer = 0

        ' The StringFormat and the font are disposed at the end of the handler.
        sf = New StringFormat()
        drawFont = New Font("MS UI Gothic", 16.0F, FontStyle.Bold)

        Select Case Common.getPaletteType(programTimeLine.groupType)
            Case 0
                For i = 0 To AnotherPickupLevelTables.Count - 1
                    itemRect = New Rectangle(40 + 90 * col, 20 + row * 70, 60, 60)
                    g.FillRectangle(Brushes.White, itemRect)
                    g.DrawRectangle(Pens.Black, itemRect)
                    levelText = CStr(AnotherPickupLevelTables(i)) & "%"
                    textSize = g.MeasureString(levelText, drawFont, 1000, sf)
                    ' Centres the label vertically by starting it half its measured height above
                    ' the cell centre. For example, a cell at y 20 with height 60 has its centre
                    ' at 50, so a label 22 px tall starts at 39.
                    Common.drawStringTopCenter(g, drawFont, Brushes.Black, levelText, itemRect.X + (itemRect.Width >> 1), itemRect.Y + (itemRect.Height >> 1) - (CLng(textSize.Height) >> 1))
                    col += 1
                    If col Mod 2 = 0 Then
                        col = 0
                        row += 1
                    End If
                Next
            Case 2
                itemRect = New Rectangle(CInt(simpleColorEffectSelectPanel.Width / 2 - 11), 35, 22, 162)
                g.DrawImage(main.rg_bmp, itemRect.X, itemRect.Y)
            Case 4
                itemRect = New Rectangle(CInt(simpleColorEffectSelectPanel.Width / 2 - 11), 35, 22, 162)
                g.DrawImage(main.uw_bmp, itemRect.X, itemRect.Y)
            Case 1
                g.DrawImage(palette_bmp, 0, 0)
            Case 3
                For i = 0 To SwPickupLevelTables.Count - 1
                    itemRect = New Rectangle(40 + 90 * col, 20 + row * 70, 60, 60)
                    g.FillRectangle(Brushes.White, itemRect)
                    g.DrawRectangle(Pens.Black, itemRect)
                    ' Labels come from SwPickupLevelStrTables, read by the same index as
                    ' SwPickupLevelTables.
                    levelText = SwPickupLevelStrTables(i)
                    textSize = g.MeasureString(levelText, drawFont, 1000, sf)
                    Common.drawStringTopCenter(g, drawFont, Brushes.Black, levelText, itemRect.X + (itemRect.Width >> 1), itemRect.Y + (itemRect.Height >> 1) - (CLng(textSize.Height) >> 1))
                    col += 1
                    If col Mod 2 = 0 Then
                        col = 0
                        row += 1
                    End If
                Next
        End Select
        drawFont.Dispose()
        sf.Dispose()
    End Sub

    ''' <summary>
    ''' Starts a drag on any press, without hit-testing, unlike the color palette panel.
    ''' </summary>
    Private Sub RandomFlashSelectPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RandomFlashSelectPanel.MouseDown
        Cursor.Current = Cursors.Hand
        isGrabEffect = True
    End Sub

    Private Sub RandomFlashSelectPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RandomFlashSelectPanel.MouseMove
        If Not isGrabEffect Then
            Exit Sub
        End If

        If isGrabEffect Then
            ' The floating swatch for this panel is always white.
            grabColor = Color.White
            grabColorPanel.Visible = True
            grabColorPanel.Location = Me.PointToClient(Cursor.Position)
            grabColorPanel.BringToFront()
        End If

        updateIndexOfTimeLine(programTimeLine.graphAreaPanel.PointToClient(Cursor.Position))
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(getCircleStartTime() + programTimeLine.indexOfTimeLine, main.time_punc, "H:m:s:f", False)
    End Sub

End Class
