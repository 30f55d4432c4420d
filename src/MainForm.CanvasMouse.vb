' Handles the mouse on the form's canvases. On the setup canvas, clicks pick fixtures, drag them
' freely or in 30-unit snap steps, drag the template image, or draw a range band. On the item
' canvas, clicks toggle fixtures in the active group, pick fixtures for patching, show a DMX
' tooltip and drop the picked fixture onto the patch address map, while repeated clicks on the
' pattern panel scroll the timeline to each group holding a fixture. MouseDown chooses a mode by
' setting shared flags (isGrabSetupObject, fDragging, setupBgImageGrabMode) and filling
' rangeSetupObjects and rangeSetupObjectBeforeCoords. MouseMove acts on whichever flag is set, and
' MouseUp checks the result, records an UnRedoObject through addUndoObject and resets the flags
' and auto-scroll timers. Hit tests scale each fixture's stored x, y and image size by
' setupDrawingScale, so stored positions are in unscaled units while mouse positions are in scaled
' pixels.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "セットアップキャンバスコントロール"

    ''' <summary>
    ''' セットアップキャンバス上でクリックが降りた時に、パラメータを設定します。
    ''' </summary>
    Private Sub setupCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles setupCanvas.MouseDown
        ' hitObj stays Nothing when the click misses every fixture, which sends the code into the
        ' band-selection branch below.
        Dim hitObj As setupObject = Nothing
        ' Focus moves to the Setup container before any drag state is changed.
        Call Setup.Select()
        ' Where fixtures overlap, the last one hit (drawn on top) is taken.
        For i As Integer = 0 To setupCanvasObjects.Count() - 1
            Dim obj As setupObject = setupCanvasObjects(i)
            ' The fixture's on-screen rectangle is its stored position and image size times
            ' setupDrawingScale; e.g. x=100 and width 40 at scale 0.5 give left 50 and width 20.
            Dim r As New Rectangle(CInt(obj.x * setupDrawingScale), CInt(obj.y * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Height * setupDrawingScale))
            If r.Contains(e.Location) Then
                hitObj = obj
            End If
        Next

        ' 移動 checked: the drag moves the template image (MouseMove, mode 2), not fixtures.
        setupBgImageGrabMode = If(TemplateMoveCheckBox.Checked, 2, 0)
        ' Template mode empties the fixture selection, so MouseUp records no fixture move and only
        ' the image follows the drag.
        If setupBgImageGrabMode <> 0 Then
            rangeSetupObjects.Clear()
            rangeSetupObjectBeforeCoords.Clear()
            ' clickPoint is the reference that MouseMove subtracts the cursor from to get the drag
            ' distance.
            clickPoint = e.Location
            isGrabSetupObject = True
        ElseIf hitObj Is Nothing Then
            ' 空き領域クリック: the selection is cleared and a range band starts here.
            rangeSetupObjects.Clear()
            rangeSetupObjectBeforeCoords.Clear()
            ' rangeRectPt_one anchors the band; MouseMove supplies the opposite corner.
            rangeRectPt_one = e.Location
            fDragging = True
        Else
            ' A click inside the current range selection keeps it, so the whole range moves.
            If rangeSetupObjects.IndexOf(hitObj) = -1 Then
                rangeSetupObjects.Clear()
                rangeSetupObjects.Add(hitObj)
            End If
            ' MouseUp reads one start position per selected fixture, in the same order.
            rangeSetupObjectBeforeCoords.Clear()
            For Each obj As setupObject In rangeSetupObjects
                ' Start positions are truncated to whole units, and MouseUp both restores and
                ' compares against these truncated values.
                rangeSetupObjectBeforeCoords.Add(New Point(CInt(obj.x), CInt(obj.y)))
            Next
            clickPoint = e.Location
            isGrabSetupObject = True
        End If

        ' A count of 1 is only reached through the fixture branch, so hitObj is set when its
        ' colour offsets are loaded; band start, template mode and multi-fixture selections
        ' disable those controls instead.
        If rangeSetupObjects.Count = 1 Then
            Call setSetupObjectColorOffsetControl(setupObjectAttr(hitObj.itemId), hitObj.colorOffset, hitObj.colorOffsetAnother)
        Else
            Call disableColorOffsetControl()
        End If

        ' Redraws so the new selection or grab state is visible at once.
        Call refreshSetupView()
    End Sub

    ''' <summary>
    ''' セットアップキャンバス上でマウスが移動した時に、パラメータを設定します。
    ''' </summary>
    Private Sub setupCanvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles setupCanvas.MouseMove
        ' updateFlg marks that a drag of either kind happened, which is what enables the edge
        ' auto-scroll check at the end.
        Dim updateFlg As Boolean = False
        If isGrabSetupObject Then
            ' オブジェクトグラビ中
            Dim offsetX As Double = (clickPoint.X - e.X) / setupDrawingScale
            Dim offsetY As Double = (clickPoint.Y - e.Y) / setupDrawingScale
            Dim errFlg As Boolean = False
            If setupBgImageGrabMode = 0 Then
                If CtrlSnapCheckBox.Checked Then
                    ' Snap mode moves nothing until the accumulated offset reaches 30 stored units
                    ' on an axis, then shifts every selected fixture one 30-unit step on that
                    ' axis.
                    If Math.Abs(offsetX) >= 30.0 Or Math.Abs(offsetY) >= 30.0 Then
                        For i As Integer = 0 To rangeSetupObjects.Count() - 1
                            Dim obj As setupObject = rangeSetupObjects.Item(i)
                            If Math.Abs(offsetX) >= 30.0 Then
                                If offsetX > 0.0 Then
                                    obj.x -= 30.0
                                    ' Only leftward and upward steps are clamped at 0; snap mode
                                    ' applies no right or bottom limit.
                                    If obj.x < 0.0 Then obj.x = 0.0
                                Else
                                    obj.x += 30.0
                                End If
                            End If
                            If Math.Abs(offsetY) >= 30.0 Then
                                If offsetY > 0.0 Then
                                    obj.y -= 30.0
                                    If obj.y < 0.0 Then obj.y = 0.0
                                Else
                                    obj.y += 30.0
                                End If
                            End If
                        Next

                        ' clickPoint moves by the same step in pixels, so the part of the drag
                        ' beyond 30 units carries over; e.g. at scale 0.5 a 16-pixel drag right
                        ' gives offsetX -32, one +30 step, and clickPoint.X moves 15 pixels,
                        ' leaving 1 pixel (2 units) pending.
                        If Math.Abs(offsetX) >= 30.0 Then
                            If offsetX > 0.0 Then
                                clickPoint.X -= 30.0 * setupDrawingScale
                            Else
                                clickPoint.X += 30.0 * setupDrawingScale
                            End If
                        End If
                        If Math.Abs(offsetY) >= 30.0 Then
                            If offsetY > 0.0 Then
                                clickPoint.Y -= 30.0 * setupDrawingScale
                            Else
                                clickPoint.Y += 30.0 * setupDrawingScale
                            End If
                        End If
                    End If
                Else
                    For i As Integer = 0 To rangeSetupObjects.Count() - 1
                        Dim obj As setupObject = rangeSetupObjects.Item(i)
                        ' tmpX reduces to obj.x - offsetX, which is obj.x plus the cursor travel
                        ' in stored units; e.g. at scale 0.5 a cursor going from 100 to 120 gives
                        ' offsetX -40, so x 200 becomes 240.
                        Dim tmpX As Double = clickPoint.X - (clickPoint.X - obj.x) - (offsetX)
                        Dim tmpY As Double = clickPoint.Y - (clickPoint.Y - obj.y) - (offsetY)
                        ' The candidate must lie wholly on the canvas: no negative coordinate, and
                        ' its scaled right and bottom edges within setupCanvas.Width and Height.
                        If tmpX < 0.0 Or tmpY < 0.0 Or (tmpX + setupObjectImages.Item(obj.itemId).Width) * setupDrawingScale > setupCanvas.Width Or (tmpY + setupObjectImages.Item(obj.itemId).Height) * setupDrawingScale > setupCanvas.Height Then
                            errFlg = True
                        End If
                        If errFlg = True Then
                            Exit For
                        End If
                    Next
                    ' Either the whole selection moves or none of it does, so the fixtures keep
                    ' their relative layout.
                    If errFlg = False Then
                        For i As Integer = 0 To rangeSetupObjects.Count() - 1
                            Dim obj As setupObject = rangeSetupObjects.Item(i)
                            obj.x = clickPoint.X - (clickPoint.X - obj.x) - (offsetX)
                            obj.y = clickPoint.Y - (clickPoint.Y - obj.y) - (offsetY)
                        Next
                    End If
                    ' clickPoint is reset even after a refused step, so the blocked part of the
                    ' drag is dropped rather than applied later.
                    clickPoint = New Point(e.X, e.Y)
                End If
            ElseIf (setupBgImageGrabMode And 2) <> 0 AndAlso Not setupBgImage Is Nothing Then
                ' Same arithmetic as for fixtures: the new image position is setupBgImagePoint
                ' minus the offset, in stored units.
                Dim tmpX As Double = clickPoint.X - (clickPoint.X - setupBgImagePoint.X) - (offsetX)
                Dim tmpY As Double = clickPoint.Y - (clickPoint.Y - setupBgImagePoint.Y) - (offsetY)
                ' A step that would push either coordinate below 0 is ignored as a whole, on both
                ' axes.
                If (tmpX < 0.0 Or tmpY < 0.0) = False Then
                    ' The scaled image (its size times setupBgImageSize) is held so its right edge
                    ' stays at or below 3000 and its bottom at or below 2000; e.g. width 1000 at
                    ' size 2 pins X at 1000 whenever the candidate goes beyond that.
                    If tmpX + setupBgImage.Width * setupBgImageSize > 3000.0 Then
                        setupBgImagePoint.X = 3000.0 - setupBgImage.Width * setupBgImageSize
                    Else
                        setupBgImagePoint.X = tmpX
                    End If
                    If tmpY + setupBgImage.Height * setupBgImageSize > 2000.0 Then
                        setupBgImagePoint.Y = 2000.0 - setupBgImage.Height * setupBgImageSize
                    Else
                        setupBgImagePoint.Y = tmpY
                    End If
                End If
                clickPoint = New Point(e.X, e.Y)
            End If
            updateFlg = True

            Call refreshSetupView()

        ElseIf fDragging Then
            ' The band's moving corner follows the cursor but is clamped to the canvas bounds.
            rangeRectPt_two = e.Location
            If rangeRectPt_two.X < 0 Then
                rangeRectPt_two.X = 0
            ElseIf rangeRectPt_two.X > setupCanvas.Width Then
                rangeRectPt_two.X = setupCanvas.Width
            End If
            If rangeRectPt_two.Y < 0 Then
                rangeRectPt_two.Y = 0
            ElseIf rangeRectPt_two.Y > setupCanvas.Height Then
                rangeRectPt_two.Y = setupCanvas.Height
            End If

            ' The corners are normalised so the rectangle has a non-negative size whichever way
            ' the band was drawn.
            Dim pt1_x As Integer = Math.Min(rangeRectPt_one.X, rangeRectPt_two.X)
            Dim pt1_y As Integer = Math.Min(rangeRectPt_one.Y, rangeRectPt_two.Y)
            Dim width As Integer = Math.Max(rangeRectPt_one.X, rangeRectPt_two.X) - pt1_x
            Dim height As Integer = Math.Max(rangeRectPt_one.Y, rangeRectPt_two.Y) - pt1_y

            Dim r As New Rectangle(pt1_x, pt1_y, width, height)

            ' The selection is rebuilt from scratch on every move, so shrinking the band also
            ' deselects fixtures.
            Call rangeSetupObjects.Clear()
            Call rangeSetupObjectBeforeCoords.Clear()
            For i As Integer = 0 To setupCanvasObjects.Count - 1
                Dim obj As setupObject = setupCanvasObjects.Item(i)
                Dim objR As New Rectangle(CInt(obj.x * setupDrawingScale), CInt(obj.y * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Height * setupDrawingScale))
                ' Rectangle.Contains(Rectangle) requires the fixture to lie wholly inside the
                ' band; a partly covered fixture is not selected.
                If r.Contains(objR) Then
                    Call rangeSetupObjects.Add(setupCanvasObjects.Item(i))
                End If
            Next
            ' Colour offset controls are only turned off here; with exactly one fixture they are
            ' left as they were.
            If rangeSetupObjects.Count <> 1 Then
                Call disableColorOffsetControl()
            End If

            Call refreshSetupView()

            fDrawRangeRect = True
            updateFlg = True
        End If
        If updateFlg Then
            ' The cursor is measured against the Setup container rather than the canvas, so the
            ' 16-pixel edge bands follow the visible area.
            Dim pt As Point = Setup.PointToClient(Cursor.Position)

            ' Each edge has its own timer: within 16 pixels of that edge it is started, elsewhere
            ' it is stopped, and MouseUp stops all four.
            If pt.X < 16 Then
                If AutoScrollLeftTimer.Enabled = False Then
                    AutoScrollLeftTimer.Enabled = True
                End If
            Else
                If AutoScrollLeftTimer.Enabled = True Then
                    AutoScrollLeftTimer.Enabled = False
                End If
            End If
            If pt.X > Setup.Width - 16 Then
                If AutoScrollRightTimer.Enabled = False Then
                    AutoScrollRightTimer.Enabled = True
                End If
            Else
                AutoScrollRightTimer.Enabled = False
            End If
            If pt.Y < 16 Then
                If AutoScrollUpTimer.Enabled = False Then
                    AutoScrollUpTimer.Enabled = True
                End If
            Else
                AutoScrollUpTimer.Enabled = False
            End If
            If pt.Y > Setup.Height - 16 Then
                If AutoScrollDownTimer.Enabled = False Then
                    AutoScrollDownTimer.Enabled = True
                End If
            Else
                AutoScrollDownTimer.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' セットアップキャンバスからフォーカスが外れた時に、パラメータを設定します。
    ''' </summary>
    Private Sub Setup_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Setup.Leave
        ' Losing focus only resets setupCanvasItemGrabIndex to -1; no other drag state is touched
        ' here.
        setupCanvasItemGrabIndex = -1
    End Sub

    ''' <summary>
    ''' セットアップキャンバス上でクリックが上がった時に、パラメータを設定します。
    ''' </summary>
    Private Sub setupCanvas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles setupCanvas.MouseUp
        ' mvFlg decides whether an undo entry is written; an overlap or a fixture that did not
        ' move clears it.
        Dim mvFlg As Boolean = True
        ' Only a fixture drag reaches this block; template moves and band selections go straight
        ' to the reset below.
        If isGrabSetupObject And setupBgImageGrabMode = 0 Then
            ' オブジェクトグラビ後
            If CtrlSnapCheckBox.Checked Then
                ' フィクスチャ重なり
                For i As Integer = 0 To setupCanvasObjects.Count - 1
                    ' The overlap test uses stored, unscaled coordinates and compares every pair
                    ' of fixtures on the canvas, not only the moved ones.
                    Dim r As New Rectangle(CInt(setupCanvasObjects.Item(i).x), CInt(setupCanvasObjects.Item(i).y), setupObjectImages.Item(setupCanvasObjects.Item(i).itemId).Width, setupObjectImages.Item(setupCanvasObjects.Item(i).itemId).Height)
                    For j As Integer = 0 To setupCanvasObjects.Count - 1
                        If i <> j Then
                            Dim objR As New Rectangle(CInt(setupCanvasObjects.Item(j).x), CInt(setupCanvasObjects.Item(j).y), setupObjectImages.Item(setupCanvasObjects.Item(j).itemId).Width, setupObjectImages.Item(setupCanvasObjects.Item(j).itemId).Height)
                            ' A fixture counts as overlapping only when it lies wholly inside
                            ' another; the dialog then shows and every selected fixture returns to
                            ' its MouseDown position, index for index with
                            ' rangeSetupObjectBeforeCoords.
                            If r.Contains(objR) Then
                                Call showOkDialog("", "配置済みオブジェクトと重なります。")
                                For jj As Integer = 0 To rangeSetupObjects.Count() - 1
                                    rangeSetupObjects.Item(jj).x = rangeSetupObjectBeforeCoords.Item(jj).X
                                    rangeSetupObjects.Item(jj).y = rangeSetupObjectBeforeCoords.Item(jj).Y
                                Next
                                mvFlg = False
                                ' Exit For leaves only the inner loop, so the outer scan
                                ' continues.
                                Exit For
                            End If
                        End If
                    Next
                Next
            End If
            ' 移動チェック
            For i As Integer = 0 To rangeSetupObjects.Count() - 1
                ' Any selected fixture still at its start position clears mvFlg; after a restore
                ' all of them are, so no undo entry is made.
                If rangeSetupObjects.Item(i).x = rangeSetupObjectBeforeCoords.Item(i).X And rangeSetupObjects.Item(i).y = rangeSetupObjectBeforeCoords.Item(i).Y Then
                    mvFlg = False
                End If
            Next
            If mvFlg Then
                Dim obj As New UnRedoObject
                obj.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_MOVE
                ' The undo record holds the moved objects and, per fixture, five integers: index
                ' in setupCanvasObjects, old X, new X, old Y, new Y; e.g. a fixture at index 3
                ' moved from (10,20) to (40,20) adds 3,10,40,20,20.
                obj.objectBuffer.AddRange(rangeSetupObjects)
                For i As Integer = 0 To rangeSetupObjects.Count() - 1
                    obj.parameterBuffer.Add(setupCanvasObjects.IndexOf(rangeSetupObjects.Item(i)))
                    obj.parameterBuffer.Add(rangeSetupObjectBeforeCoords.Item(i).X)
                    obj.parameterBuffer.Add(CInt(rangeSetupObjects.Item(i).x))
                    obj.parameterBuffer.Add(rangeSetupObjectBeforeCoords.Item(i).Y)
                    obj.parameterBuffer.Add(CInt(rangeSetupObjects.Item(i).y))
                Next
                Call addUndoObject(obj)
            End If

        End If

        ' Clearing Cursor.Clip frees the cursor from any clipping region.
        Cursor.Clip = Rectangle.Empty

        ' All drag modes end together whatever kind of drag took place.
        fDragging = False
        isGrabSetupObject = False
        fDrawRangeRect = False

        ' Stops any auto-scroll left running by MouseMove.
        AutoScrollLeftTimer.Enabled = False
        AutoScrollRightTimer.Enabled = False
        AutoScrollUpTimer.Enabled = False
        AutoScrollDownTimer.Enabled = False

        ' All fixture simulation is cleared first, then the current selection is sent again, so
        ' after the clear only the selection is sent.
        Call sendAllFixtureSimulateClear()
        If rangeSetupObjects.Count > 0 Then
            Call sendRangeFixtureSimulate(True)
        End If

        Call refreshSetupView()
    End Sub

#End Region

#Region "アイテムキャンバスコントロール"

    ''' <summary>
    ''' アイテムキャンバス上でクリックが降りた時に、パラメータを設定します。
    ''' </summary>
    Private Sub itemCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles itemCanvas.MouseDown
        ' localPt comes from the current cursor position rather than e.Location and is used for
        ' the toggle hit test below.
        Dim localPt As Point = itemCanvas.PointToClient(Cursor.Position)

        Dim refreshFlg As Boolean = False
        Dim hitflg As Boolean = False
        Call Item.Select()
        If mainMode = 2 Then
            ' アイテム編集モード

            fDrawRangeRect = False
            Dim r As Rectangle
            ' A click on any fixture of the band selection sets hitflg, so it neither toggles
            ' membership nor starts a new band.
            For i As Integer = 0 To rangeSetupObjects.Count() - 1
                Dim obj As setupObject = rangeSetupObjects(i)
                r = New Rectangle(CInt(obj.x * setupDrawingScale), CInt(obj.y * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Height * setupDrawingScale))
                If r.Contains(e.Location) Then
                    ' 範囲指定内クリック
                    hitflg = True
                End If
            Next
            If hitflg = False Then
                ' 範囲指定外クリック
                For i As Integer = 0 To setupCanvasObjects.Count() - 1
                    Dim obj As setupObject = setupCanvasObjects(i)
                    r = New Rectangle(CInt(obj.x * setupDrawingScale), CInt(obj.y * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Height * setupDrawingScale))
                    If r.Contains(localPt) Then
                        ' フィックスチャ指定クリック
                        hitflg = True
                        If groupList(activeGroup).items.IndexOf(setupCanvasObjects(i)) >= 0 Then
                            ' 選択済み
                            groupList(activeGroup).items.Remove(setupCanvasObjects(i))
                        Else
                            ' 未選択
                            If groupList(activeGroup).items.Count < 1024 Then
                                ' The first fixture of another type added to an empty group asks
                                ' for confirmation. OK clears the group's colour and loop lists in
                                ' every programTimeLineListBase entry and rechecks both event
                                ' controls, while Cancel returns with nothing changed.
                                If groupList(activeGroup).items.Count = 0 And groupList(activeGroup).groupType <> setupObjectAttr(setupCanvasObjects(i).itemId) Then
                                    If showOkCancelDialog("", "グループタイプが変更されます。" & vbCrLf & "パターンデータが削除されますが宜しいですか？") = Windows.Forms.DialogResult.Cancel Then
                                        Exit Sub
                                    Else
                                        For j As Integer = 0 To programTimeLineListBase.Count() - 1
                                            Call programTimeLineListBase.Item(j).Item(activeGroup).colorObjectList.Clear()
                                            Call programTimeLineListBase.Item(j).Item(activeGroup).colorLoopList.Clear()
                                        Next
                                        Call EventControl.checkRemoveAndUpdateDurationEvent()
                                        Call SmpteEventControl.checkRemoveAndUpdateDurationEvent()
                                    End If
                                Else
                                    ' A non-empty group only accepts fixtures whose
                                    ' setupObjectAttr equals its groupType.
                                    If groupList(activeGroup).groupType <> setupObjectAttr(setupCanvasObjects(i).itemId) Then
                                        Call showOkDialog("", "グループに登録済みのフィクスチャとタイプが違うフィクスチャは登録できません。")
                                        Exit Sub
                                    End If
                                End If

                                groupList(activeGroup).items.Add(setupCanvasObjects(i))
                                ' The first member sets the group's type info from that fixture's
                                ' attributes.
                                If groupList(activeGroup).items.Count() = 1 Then
                                    Call updateGroupTypeInfo(activeGroup, setupObjectAttr(setupCanvasObjects(i).itemId), setupObjectAnotherType(setupCanvasObjects(i).itemId))
                                End If
                            Else
                                Call showOkDialog("", "設定可能な最大数[" & 1024 & "]を超えています。")
                            End If
                        End If
                        ' After sorting, the current grid row's fourth cell shows the member
                        ' count, e.g. 5/1024.
                        groupList(activeGroup).sortItems()
                        Dim row As DataGridViewRow = GroupDataGridView.CurrentRow
                        row.Cells(3).Value = groupList(activeGroup).items.Count() & "/" & 1024
                        refreshFlg = True
                    End If
                Next
            End If
            If hitflg = False Then
                rangeSetupObjects.Clear()
                rangeSetupObjectBeforeCoords.Clear()

                rangeRectPt_one = e.Location
                ' The old opposite corner is reset so a stale band is not reused.
                rangeRectPt_two = PointF.Empty

                fDragging = True
            End If

            If refreshFlg Then
                refreshGroupView()
            End If

        ElseIf mainMode = 1 Or mainMode = 6 Then

            ' Modes 1 and 6 always start with an empty selection; a click on empty space leaves it
            ' empty and both indices at -1.
            rangeSetupObjects.Clear()
            rangeSetupObjectBeforeCoords.Clear()

            canvasClickObjectArrayIndex = -1
            rdmCanvasClickObjectArrayIndex = -1
            For i As Integer = 0 To setupCanvasObjects.Count() - 1
                Dim obj As setupObject = setupCanvasObjects(i)
                Dim r As New Rectangle(CInt(obj.x * setupDrawingScale), CInt(obj.y * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Height * setupDrawingScale))
                If r.Contains(e.Location) Then
                    ' キャンバス上フィクスチャクリック
                    isGrabSetupObject = True
                    rangeSetupObjects.Add(setupCanvasObjects(i))
                    ' Without a grouping, canvasClickObjectArrayIndex is the list position i.
                    canvasClickObjectArrayIndex = i
                    grabGroupingFixtureIndex = -1
                    For j As Integer = 0 To setupCanvasGroupingObjects.Count() - 1
                        ' setupCanvasGroupingObjects holds lists of indices into
                        ' setupCanvasObjects. A fixture whose arrayIndex appears in one is
                        ' replaced in the selection by that grouping's first member, and the
                        ' clicked index becomes that member's arrayIndex.
                        If setupCanvasGroupingObjects(j).IndexOf(setupCanvasObjects(i).arrayIndex) <> -1 Then
                            ' グループ化フィクスチャをクリック
                            grabGroupingFixtureIndex = j
                            canvasClickObjectArrayIndex = setupCanvasObjects(setupCanvasGroupingObjects(j)(0)).arrayIndex
                            Call rangeSetupObjects.Clear()
                            Call rangeSetupObjects.Add(setupCanvasObjects(setupCanvasGroupingObjects(j)(0)))
                        End If
                    Next

                    If mainMode = 6 Then
                        Dim opObj As setupObject = Nothing
                        If canvasClickObjectArrayIndex <> -1 Then
                            ' canvasClickObjectArrayIndex is used as a list position here, so the
                            ' code relies on arrayIndex matching the fixture's position in
                            ' setupCanvasObjects.
                            opObj = setupCanvasObjects.Item(canvasClickObjectArrayIndex)
                        End If
                        ' The RDM index keeps the fixture actually under the cursor (i), while
                        ' opObj may be the first member of its grouping.
                        rdmCanvasClickObjectArrayIndex = i
                        RdmControl.updateFixtureSelection(opObj)
                    End If
                End If
            Next

            ' Redraws the canvas with the new selection.
            Call refreshCanvasView()


        End If
    End Sub

    ''' <summary>
    ''' アイテムキャンバス上でマウスが移動した時に、パラメータを設定します。
    ''' </summary>
    Private Sub itemCanvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles itemCanvas.MouseMove
        ' updateFlg is always True, so the auto-scroll check below runs on every band move.
        Dim updateFlg As Boolean = True
        Dim r As Rectangle

        preItemCanvasToolTipStr = ""
        For i As Integer = 0 To setupCanvasObjects.Count() - 1
            Dim tmpObj As setupObject = setupCanvasObjects(i)
            r = New Rectangle(CInt(tmpObj.x * setupDrawingScale), CInt(tmpObj.y * setupDrawingScale), CInt(setupObjectImages.Item(tmpObj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(tmpObj.itemId).Height * setupDrawingScale))
            If r.Contains(e.Location) Then
                ' If several fixtures lie under the cursor, the text of the last one in list order
                ' wins.
                preItemCanvasToolTipStr = "type:" & setupObjectNameTables(setupCanvasObjects(i).itemId) & vbCrLf
                If setupCanvasObjects(i).addrIndex = -1 Then
                    preItemCanvasToolTipStr = preItemCanvasToolTipStr & "dmx univ:未設定" & vbCrLf
                    preItemCanvasToolTipStr = preItemCanvasToolTipStr & "dmx addr:未設定" & vbCrLf
                Else
                    ' addrIndex covers two universes of 512 channels: 0 to 511 is universe 1 and
                    ' 512 up is universe 2, shown 1-based; e.g. addrIndex 600 gives univ 2, addr
                    ' 89, and -1 means unassigned.
                    preItemCanvasToolTipStr = preItemCanvasToolTipStr & "dmx univ:" & If(setupCanvasObjects(i).addrIndex >= 512, "2", "1") & vbCrLf
                    preItemCanvasToolTipStr = preItemCanvasToolTipStr & "dmx addr:" & setupCanvasObjects(i).addrIndex - (If(setupCanvasObjects(i).addrIndex >= 512, 512, 0)) + 1 & vbCrLf
                End If
                preItemCanvasToolTipStr = preItemCanvasToolTipStr & "dmx size:" & setupObjectChannelNums(setupCanvasObjects(i).itemId) & vbCrLf
            End If
        Next
        ' The tooltip is only reassigned when the text changes, so SetToolTip is not called on
        ' every move.
        If preItemCanvasToolTipStr.Equals(itemCanvasToolTipStr) = False Then
            itemCanvasToolTipStr = preItemCanvasToolTipStr
            itemCanvasToolTip.SetToolTip(itemCanvas, itemCanvasToolTipStr)
        End If

        If MainCtrlTab.SelectedIndex = 1 Then
            ' パッチモード
            If rangeSetupObjects.Count = 0 Then
                ' With no fixture picked, the patch tab takes no action on mouse moves.
                Exit Sub
            Else
                ' Only a default cursor is swapped for the hand while a fixture is held for
                ' patching.
                If Cursor.Current = Cursors.Default Then
                    Cursor.Current = Cursors.Hand
                End If
            End If

        ElseIf fDragging Then
            ' Band clamping uses the setupCanvas dimensions here as well.
            rangeRectPt_two = e.Location
            If rangeRectPt_two.X < 0 Then
                rangeRectPt_two.X = 0
            ElseIf rangeRectPt_two.X > setupCanvas.Width Then
                rangeRectPt_two.X = setupCanvas.Width
            End If
            If rangeRectPt_two.Y < 0 Then
                rangeRectPt_two.Y = 0
            ElseIf rangeRectPt_two.Y > setupCanvas.Height Then
                rangeRectPt_two.Y = setupCanvas.Height
            End If

            Dim pt1_x As Integer = Math.Min(rangeRectPt_one.X, rangeRectPt_two.X)
            Dim pt1_y As Integer = Math.Min(rangeRectPt_one.Y, rangeRectPt_two.Y)
            Dim width As Integer = Math.Max(rangeRectPt_one.X, rangeRectPt_two.X) - pt1_x
            Dim height As Integer = Math.Max(rangeRectPt_one.Y, rangeRectPt_two.Y) - pt1_y

            Dim r1 As New Rectangle(pt1_x, pt1_y, width, height)

            ' The selection is rebuilt on each move, holding only fixtures wholly inside the band.
            Call rangeSetupObjects.Clear()
            Call rangeSetupObjectBeforeCoords.Clear()
            For i As Integer = 0 To setupCanvasObjects.Count - 1
                Dim tmpObj As setupObject = setupCanvasObjects(i)
                Dim r2 As New Rectangle(CInt(tmpObj.x * setupDrawingScale), CInt(tmpObj.y * setupDrawingScale), CInt(setupObjectImages.Item(tmpObj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(tmpObj.itemId).Height * setupDrawingScale))
                If r1.Contains(r2) Then
                    Call rangeSetupObjects.Add(setupCanvasObjects.Item(i))
                End If
            Next

            If updateFlg Then
                ' Edge distances are measured against the Item container.
                Dim pt As Point = Item.PointToClient(Cursor.Position)

                If pt.X < 16 Then
                    If AutoScrollLeftTimer.Enabled = False Then
                        AutoScrollLeftTimer.Enabled = True
                    End If
                Else
                    If AutoScrollLeftTimer.Enabled = True Then
                        AutoScrollLeftTimer.Enabled = False
                    End If
                End If
                If pt.X > Item.Width - 16 Then
                    If AutoScrollRightTimer.Enabled = False Then
                        AutoScrollRightTimer.Enabled = True
                    End If
                Else
                    AutoScrollRightTimer.Enabled = False
                End If
                If pt.Y < 16 Then
                    If AutoScrollUpTimer.Enabled = False Then
                        AutoScrollUpTimer.Enabled = True
                    End If
                Else
                    AutoScrollUpTimer.Enabled = False
                End If
                If pt.Y > Item.Height - 16 Then
                    If AutoScrollDownTimer.Enabled = False Then
                        AutoScrollDownTimer.Enabled = True
                    End If
                Else
                    AutoScrollDownTimer.Enabled = False
                End If
            End If

            ' Redraws the group view so the band and its selection show.
            Call refreshGroupView()

            fDrawRangeRect = True
        End If
    End Sub

    ''' <summary>
    ''' アイテムキャンバス上でクリックが上がった時に、パラメータを設定します。
    ''' </summary>
    Private Sub itemCanvas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles itemCanvas.MouseUp
        Dim mvFlg As Boolean = True
        ' univNum is the exclusive upper address index of the visible universe tab: 512 for the
        ' first tab, 1024 for the second.
        Dim univNum As Integer = If(patchUnivTabControl.SelectedIndex = 0, 512, 1024)
        Dim i As Integer

        ' Timers stop first, whatever the outcome of the drop.
        AutoScrollLeftTimer.Enabled = False
        AutoScrollRightTimer.Enabled = False
        AutoScrollUpTimer.Enabled = False
        AutoScrollDownTimer.Enabled = False


        If MainCtrlTab.SelectedIndex = 1 Then
            ' パッチモード
            If rangeSetupObjects.Count = 0 Then
                Exit Sub
            End If

            Dim localPt As Point = Nothing
            ' The drop point is read from the patch canvas of the selected tab, not from the item
            ' canvas where the drag began.
            localPt = If(patchUnivTabControl.SelectedIndex = 0, patchCanvas_One.PointToClient(Cursor.Position), patchCanvas_Two.PointToClient(Cursor.Position))
            ' パッチマップ外のクリック
            If localPt.X < 40 Or _
               localPt.Y < 40 Or _
               localPt.X > 40 + 40 * patchXdrawNum Or _
               localPt.Y > 40 + 40 * patchYdrawNum Then
                ' DMXアドレス未割り当てパネルより下
                Dim r As New Rectangle(40, 40 + 40 * patchYdrawNum, 40 * patchRestNum, 40)
                ' Cells are 40 pixels with a 40-pixel margin: patchXdrawNum by patchYdrawNum full
                ' cells plus one row of patchRestNum cells beneath them. A point outside both
                ' areas cancels the drop with no dialog.
                If r.Contains(localPt) = False Then
                    ' アドレスマップ範囲外
                    Exit Sub
                End If
            End If

            ' indicatorX and indicatorY are zero-based cells; e.g. point (130,95) with
            ' patchXdrawNum 16 is cell (2,1), giving addrIndex 18, or 530 on the second tab.
            Dim indicatorX As Integer = (localPt.X \ 40) - 1
            Dim indicatorY As Integer = (localPt.Y \ 40) - 1
            Dim addrIndex As Integer = (indicatorY * patchXdrawNum + indicatorX) + (If(patchUnivTabControl.SelectedIndex = 0, 0, 512))
            Dim itemDmxSize As Integer = setupObjectChannelNums(rangeSetupObjects.Item(0).itemId)
            ' For a grouping, the block spans the channel count times the number of members.
            If grabGroupingFixtureIndex <> -1 Then
                ' ｸﾞﾙｰﾌﾟ化済みフィクスチャから操作中
                itemDmxSize = setupObjectChannelNums(rangeSetupObjects.Item(0).itemId) * setupCanvasGroupingObjects.Item(grabGroupingFixtureIndex).Count
            End If
            ' The block must end before univNum; with univNum 512 and a 4-channel fixture, index
            ' 508 fits (508 to 511) and 509 is refused.
            If addrIndex >= univNum - itemDmxSize + 1 Then
                mvFlg = False
                Call showOkDialog("", "指定された位置に配置を行えませんでした。")
                Call rangeSetupObjects.Clear()
                Call rangeSetupObjectBeforeCoords.Clear()
            Else
                For i = 0 To itemDmxSize - 1
                    ' Each channel in the block must be free (-1 in patchAddrMapData) or already
                    ' held by the dragged fixture's own arrayIndex, so a fixture can be dropped
                    ' over its current address.
                    If patchAddrMapData(addrIndex + i) <> -1 And patchAddrMapData(addrIndex + i) <> rangeSetupObjects.Item(0).arrayIndex Then
                        Call showOkDialog("", "指定された位置に配置を行えませんでした。")
                        mvFlg = False
                        Call rangeSetupObjects.Clear()
                        Call rangeSetupObjectBeforeCoords.Clear()
                        Exit For
                    End If
                Next
            End If
            If mvFlg Then
                Dim obj As New UnRedoObject
                ' A single fixture's undo record holds its arrayIndex, old address and new
                ' address, written before the address changes.
                If grabGroupingFixtureIndex = -1 Then
                    obj.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR
                    obj.objectBuffer.Add(rangeSetupObjects.Item(0))
                    obj.parameterBuffer.Add(rangeSetupObjects.Item(0).arrayIndex)
                    obj.parameterBuffer.Add(rangeSetupObjects.Item(0).addrIndex)
                    obj.parameterBuffer.Add(addrIndex)
                    Call addUndoObject(obj)
                    rangeSetupObjects.Item(0).addrIndex = addrIndex
                Else
                    ' Grouped fixtures are taken from consecutive list positions starting at the
                    ' first member's arrayIndex; member i gets addrIndex + i, and each adds its
                    ' own three integers to one shared undo record.
                    For i = 0 To setupCanvasGroupingObjects.Item(grabGroupingFixtureIndex).Count() - 1
                        obj.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR
                        obj.objectBuffer.Add(setupCanvasObjects.Item(rangeSetupObjects.Item(0).arrayIndex + i))
                        obj.parameterBuffer.Add(setupCanvasObjects.Item(rangeSetupObjects.Item(0).arrayIndex + i).arrayIndex)
                        obj.parameterBuffer.Add(setupCanvasObjects.Item(rangeSetupObjects.Item(0).arrayIndex + i).addrIndex)
                        obj.parameterBuffer.Add(addrIndex + i)
                        setupCanvasObjects.Item(rangeSetupObjects.Item(0).arrayIndex + i).addrIndex = addrIndex + i
                    Next
                    Call addUndoObject(obj)
                End If
                ' The selection is cleared on success as well as on failure, so each drop needs a
                ' new pick.
                Call rangeSetupObjects.Clear()
                Call rangeSetupObjectBeforeCoords.Clear()
            End If

            ' The address map is rebuilt and redrawn even after a refused drop.
            Call updateAddrMapData()
            Call refreshPatchView()

        Else
            ' Outside the patch tab, MouseUp only ends the band and redraws the group view.
            fDrawRangeRect = False
            fDragging = False
            Call refreshGroupView()
        End If
    End Sub

    ''' <summary>
    ''' セットアップキャンバス上でマウスホイールが使用された時に、キャンバスを再描画します。
    ''' </summary>
    Private Sub setupCanvas_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles setupCanvas.MouseWheel
        ' Refresh repaints the canvas at once after a wheel scroll.
        setupCanvas.Refresh()
    End Sub

    ''' <summary>
    ''' アイテムキャンバス上でマウスホイールが使用された時に、キャンバスを再描画します。
    ''' </summary>
    Private Sub itemCanvas_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles itemCanvas.MouseWheel
        ' Same immediate repaint for the item canvas after a wheel scroll.
        itemCanvas.Refresh()
    End Sub
#End Region

#Region "パターン編集画面・パターン一覧画面ボタンコントロール"
    ''' <summary>
    ''' In pattern mode, repeated clicks on a fixture scroll the timeline to each group that
    ''' contains it in turn.
    ''' </summary>
    Private Sub patternItemPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles patternItemPanel.MouseDown
        Dim clickCnt As Integer
        ' timeLineHeight is the programTimeLineCanvas width divided by 3.2; e.g. a width of 640
        ' gives 200.
        Dim timeLineHeight As Integer = CInt(programTimeLineCanvas.Width / 3.2)
        Dim jumpFlg As Boolean = False
        Dim tmpClickCnt As Integer = 0

        patternItemCanvasBase.Select()

        If mainMode = 3 Then
            For i As Integer = 0 To setupCanvasObjects.Count() - 1
                Dim obj As setupObject = setupCanvasObjects(i)
                Dim r As New Rectangle(CInt(obj.x * setupDrawingScale), CInt(obj.y * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Width * setupDrawingScale), CInt(setupObjectImages.Item(obj.itemId).Height * setupDrawingScale))
                If r.Contains(e.Location) Then
                    ' Clicking a different fixture restarts the cycle; repeated clicks on the same
                    ' fixture step through the groups that contain it.
                    If patternItemCanvasClickObjectId <> i Then
                        patternItemCanvasClickCnt = 0
                    End If
                    For j As Integer = 0 To groupList.Count() - 1
                        If groupList(j).items.IndexOf(setupCanvasObjects(i)) >= 0 Then
                            ' The group whose order among those holding the fixture equals the
                            ' earlier click count is scrolled to j/3 of timeLineHeight; e.g. group
                            ' 6 at height 200 scrolls to 400.
                            If patternItemCanvasClickCnt = tmpClickCnt Then
                                timeLineBasePanel.AutoScrollPosition = New Point(0, CInt(j / (3.0) * timeLineHeight))
                                Call refreshProgramView()
                                jumpFlg = True
                                Exit For
                            End If
                            tmpClickCnt += 1
                        End If
                    Next
                    patternItemCanvasClickObjectId = i
                    ' The counter rises on each click even when no group matched, so once the
                    ' containing groups are used up, further clicks on that fixture do not scroll.
                    patternItemCanvasClickCnt += 1
                    If jumpFlg Then
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub patternItemPanel_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles patternItemPanel.MouseWheel
        patternItemPanel.Refresh()
    End Sub

    '表示グループの設定
    Private Sub PatternViewGroupSettingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PatternViewGroupSettingButton.Click
        ' The dialog receives both lists; only OK replaces groupViewList, and Using disposes the
        ' window either way.
        Using w As New PatternViewGroupSettingWindow
            w.setGroupList(groupList, groupViewList)
            If w.ShowDialog() = Windows.Forms.DialogResult.OK Then
                groupViewList = w.getViewList()
            End If
        End Using
    End Sub
#End Region

#Region "イベント編集画面ボタンコントロール"

    Private Sub eventItemPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles eventItemPanel.MouseDown
        ' A click on the event panel moves focus to its base panel.
        EventItemPanelBase.Select()
    End Sub

    Private Sub eventItemPanel_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles eventItemPanel.MouseWheel
        ' Repaints the event panel at once after a wheel scroll.
        eventItemPanel.Refresh()
    End Sub

#End Region

End Class
