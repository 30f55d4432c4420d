' Handles dropping library items onto the setup canvas and dragging fixtures on a two-universe
' patch grid to set their DMX start addresses, plus text editing in the group grid. Fixtures live
' in setupCanvasObjects, and each one's arrayIndex matches its list position. patchAddrMapData is
' an address-indexed map holding the list position of the occupying fixture, or -1 for a free
' slot. updateAddrMapData rebuilds that map from each fixture's addrIndex after every change, and
' the hit tests, drop validation and auto-patching all read it. Members of
' setupCanvasGroupingObjects are moved and drawn on the patch grid as one block that starts at the
' first member's address.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Math

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Methods"
#Region "SetupUserControl"
    ''' <summary>
    ''' Ends a drag from the setup library. Nothing happens unless a grab is in progress and the
    ''' cursor is over Setup. Grab index 5 places a group of four fixtures, and any other index
    ''' places one fixture. A new fixture starts unpatched (addrIndex -1) unless auto-map finds it a
    ''' free block. An undo entry is recorded only when something is added.
    ''' </summary>
    Private Sub SetupLibraryItems_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim tempUnRedoObject As New UnRedoObject

        ' The drag preview is hidden on every release, including the early exits below.
        grabItemPanel.Visible = False

        If setupLibraryItemGrabIndex = -1 Then Exit Sub
        Dim pos As Point = Setup.PointToClient(System.Windows.Forms.Cursor.Position)
        If pos.X < 0 Or pos.Y < 0 _
        Or pos.X > Setup.Width Or pos.Y > Setup.Height Then
            ' The grab is cleared before the border loop, so a drop outside Setup leaves every
            ' library item with no border.
            setupLibraryItemGrabIndex = -1
            For i As Integer = 0 To setupLibraryItems.Count - 1
                If i = setupLibraryItemGrabIndex Then
                    setupLibraryItems.Item(i).BorderStyle = BorderStyle.FixedSingle
                Else
                    setupLibraryItems.Item(i).BorderStyle = BorderStyle.None
                End If
            Next
            Exit Sub
        End If

        For i As Integer = 0 To setupLibraryItems.Count - 1
            If i = setupLibraryItemGrabIndex Then
                setupLibraryItems.Item(i).BorderStyle = BorderStyle.FixedSingle
            Else
                setupLibraryItems.Item(i).BorderStyle = BorderStyle.None
            End If
        Next

        ' Index 5 is the group panel, which builds four fixtures with item id 4 instead of one
        ' fixture taken from the library item's name.
        If Not setupLibraryItemGrabIndex = 5 Then
            'グループパネル以外の時

            Dim [lib] As SetupLibraryItem

            'パネルから入った場合
            If TypeOf sender Is SetupLibraryItem Then
                [lib] = sender
            Else
                ' The event may come from a child control inside the library item, so its parent
                ' is used as the library item in that case.
                [lib] = sender.Parent
            End If

            Dim item As New setupObject

            Dim itemID As Integer = setupLibraryItemGrabIndex
            Dim drawStartPos As Point = setupCanvas.PointToClient(System.Windows.Forms.Cursor.Position)
            ' Dividing by the drawing scale turns canvas pixels into unscaled canvas coordinates,
            ' and the quotient is rounded back into the integer Point. For example, pixel 101 at
            ' scale 2 gives 50.5, which rounds to 50.
            drawStartPos.X = drawStartPos.X / setupDrawingScale
            drawStartPos.Y = drawStartPos.Y / setupDrawingScale

            Dim tempInt_x As Integer
            Dim tempInt_y As Integer
            If CtrlSnapCheckBox.Checked = True Then
                ' Snapping rounds the position down to a multiple of the item image size. For
                ' example, x 130 with an image width of 48 gives 130 - 34 = 96.
                tempInt_x = drawStartPos.X - drawStartPos.X Mod setupObjectImages(itemID).Width
                tempInt_y = drawStartPos.Y - drawStartPos.Y Mod setupObjectImages(itemID).Height
            Else
                tempInt_x = drawStartPos.X
                tempInt_y = drawStartPos.Y
            End If

            ' The text after the first underscore in the library item's name is read as a number
            ' and reduced by one, so a name ending in "_3" gives itemId 2.
            item.itemId = [lib].Name.Substring([lib].Name.IndexOf("_"c) + 1) - 1
            ' arrayIndex is set to the position the item will take when appended. The patch map
            ' and the group lists hold these indexes as list positions.
            item.arrayIndex = setupCanvasObjects.Count
            item.x = tempInt_x
            item.y = tempInt_y

            ' An addrIndex of -1 means unpatched. updateAddrMapData skips such fixtures, and the
            ' patch canvas does not draw them.
            item.addrIndex = -1
            item.colorOffset = Color.Black

            setupLibraryItemGrabIndex = -1
            Cursor.Current = Cursors.Default

            If setupCanvasObjects.Count > 0 Then
                ' Both the 1024-object limit and the overlap test run only when objects already
                ' exist. Any failure returns before the item is added.
                If setupCanvasObjects.Count + 1 > 1024 Then
                    showOkDialog("", "設定可能な最大値[" & 1024 & "]を超えています。")
                    Exit Sub
                End If

                If CtrlSnapCheckBox.Checked = True Then
                    'スナップがオンの時
                    Dim newRect As Rectangle = New Rectangle(item.x, item.y, setupObjectImages(itemID).Width, setupObjectImages(itemID).Height)
                    ' The overlap test compares the new rectangle with each placed object's image
                    ' rectangle at its stored position, and it runs only with snapping on.
                    For i As Integer = 0 To setupCanvasObjects.Count - 1
                        Dim drawItem As setupObject = setupCanvasObjects(i)
                        Dim chkRect As Rectangle = New Rectangle(drawItem.x, drawItem.y, setupObjectImages(drawItem.itemId).Width, setupObjectImages(drawItem.itemId).Height)
                        If newRect.IntersectsWith(chkRect) Then
                            showOkDialog("", "配置済みオブジェクトと重なります。")
                            Exit Sub
                        End If
                    Next
                End If
            End If
            'グループパネル以外の時
            setupCanvasObjects.Add(item)
            ' These two simulation lists get one entry per fixture, in the same order as
            ' setupCanvasObjects.
            fixtureSimulateFillColorList.Add(Color.White)
            fixtureSimulateFillColorAnotherList.Add(0)

            tempUnRedoObject.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_SET
            tempUnRedoObject.objectBuffer.Add(item)
            ' The undo entry stores the new object and its list index.
            tempUnRedoObject.parameterBuffer.Add(setupCanvasObjects.Count - 1)

            addUndoObject(tempUnRedoObject)

            ' addPatchAddrMap writes the start of the first free block into item.addrIndex, and
            ' updateAddrMapData then marks those slots in the map. If no block is found, the
            ' fixture stays unpatched and the user is told.
            If setupAutoMapButton.Checked Then
                'オートマップがオンの時
                If addPatchAddrMap(item) Then
                    'まだマップを追加出来る場合
                    addPatchAddrMap(item)
                    updateAddrMapData()
                Else
                    'マップを追加出来ない場合
                    showOkDialog("", "オートパッチが出来ませんでした。手動での設定をご確認下さい。")
                End If
            End If
        Else
            'グループパネルの時

            Dim itemList As New List(Of setupObject)
            ' This collects the four members' arrayIndex values. It becomes one entry of
            ' setupCanvasGroupingObjects, which the patch canvas uses to move and draw the members
            ' as a unit.
            Dim groupList As New List(Of Integer)
            Dim itemID As Integer = 4

            Dim drawStartPos As Point = setupCanvas.PointToClient(System.Windows.Forms.Cursor.Position)
            drawStartPos.X = drawStartPos.X / setupDrawingScale
            drawStartPos.Y = drawStartPos.Y / setupDrawingScale
            Dim tempInt_x As Integer
            Dim tempInt_y As Integer

            Dim tempInt_width As Integer = setupObjectImages(itemID).Width

            Dim item As setupObject

            ' The members are laid out left to right at the same y, each one image width from the
            ' last. For example, snapped x 96 with width 48 gives 96, 144, 192 and 240.
            For fixtureCount As Integer = 0 To 3

                item = New setupObject
                If CtrlSnapCheckBox.Checked = True Then
                    tempInt_x = drawStartPos.X - drawStartPos.X Mod setupObjectImages(itemID).Width
                    tempInt_y = drawStartPos.Y - drawStartPos.Y Mod setupObjectImages(itemID).Height
                Else
                    tempInt_x = drawStartPos.X
                    tempInt_y = drawStartPos.Y
                End If

                tempInt_x = tempInt_x + setupObjectImages(itemID).Width * fixtureCount

                item.itemId = 4
                ' Nothing is added until after the loop, so each member's index is the current
                ' count plus its position in the group.
                item.arrayIndex = setupCanvasObjects.Count + fixtureCount
                groupList.Add(item.arrayIndex)
                item.x = tempInt_x
                item.y = tempInt_y

                item.addrIndex = -1
                item.colorOffset = Color.Black
                item.colorOffsetAnother = 0

                setupLibraryItemGrabIndex = -1
                Cursor.Current = Cursors.Default

                If setupCanvasObjects.Count > 0 Then

                    ' The limit check counts all four members. Any exit inside this loop discards
                    ' the members built so far, and the canvas stays unchanged.
                    If setupCanvasObjects.Count + 4 > 1024 Then
                        showOkDialog("", "設定可能な最大値[" & 1024 & "]を超えています。")
                        Exit Sub
                    End If

                    ' Each member is checked only against objects already on the canvas. The
                    ' members are adjacent by construction, so they do not overlap each other.
                    If CtrlSnapCheckBox.Checked = True Then
                        'スナップがオンの時
                        Dim newRect As Rectangle = New Rectangle(item.x, item.y, setupObjectImages(itemID).Width, setupObjectImages(itemID).Height)
                        For i As Integer = 0 To setupCanvasObjects.Count - 1
                            Dim drawItem As setupObject = setupCanvasObjects(i)
                            Dim chkRect As Rectangle = New Rectangle(drawItem.x, drawItem.y, setupObjectImages(drawItem.itemId).Width, setupObjectImages(drawItem.itemId).Height)
                            If newRect.IntersectsWith(chkRect) Then
                                showOkDialog("", "配置済みオブジェクトと重なります。")
                                Exit Sub
                            End If
                        Next
                    End If

                End If

                itemList.Add(item)

            Next
            ' A placeholder with item id 5 asks for one block sized by that id's channel count. On
            ' success the members get consecutive addresses from the block start, so a start of 20
            ' gives 20, 21, 22 and 23. The placeholder is never added to the canvas.
            If setupAutoMapButton.Checked Then
                'オートマップがオンの時
                Dim addrMapItem As New setupObject
                addrMapItem.itemId = 5
                If addPatchAddrMap(addrMapItem) Then
                    'マップを追加出来る場合
                    For subItemCount As Integer = 0 To 3
                        itemList.Item(subItemCount).addrIndex = addrMapItem.addrIndex + subItemCount
                    Next
                Else
                    'マップを追加出来ない場合
                    showOkDialog("", "オートパッチが出来ませんでした。手動での設定をご確認下さい。")
                End If
            End If

            ' The members are appended together, so their list positions match the arrayIndex
            ' values set in the loop.
            setupCanvasObjects.AddRange(itemList)
            fixtureSimulateFillColorList.AddRange({Color.White, Color.White, Color.White, Color.White})
            fixtureSimulateFillColorAnotherList.AddRange({0, 0, 0, 0})
            updateAddrMapData()
            setupCanvasGroupingObjects.Add(groupList)

            tempUnRedoObject.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_SET
            tempUnRedoObject.objectBuffer.AddRange(itemList)
            ' For a group, the parameter buffer records only the last new index.
            tempUnRedoObject.parameterBuffer.Add(setupCanvasObjects.Count - 1)
            addUndoObject(tempUnRedoObject)

        End If

        ' Every successful drop ends by updating the fixture count label, redrawing the setup view
        ' and restarting the fixture simulation.
        updateSetupFixtureNumLabel()
        refreshSetupView()
        startFixtureSimulate()
    End Sub

#End Region

#Region "PatchUserControl"
    Private Sub patchCanvas_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles patchCanvas_One.MouseWheel, patchCanvas_Two.MouseWheel

        refreshPatchView()

    End Sub
    ''' <summary>
    ''' Turns a click on the active universe's grid into an address and finds the fixture or group
    ''' occupying it. If there is one, a drag starts: the grabbed channel offset and the original
    ''' address are buffered, and the cursor is clipped to the canvas.
    ''' </summary>
    Private Sub patchCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles patchCanvas_One.MouseDown, patchCanvas_Two.MouseDown

        Dim canvasPos As Point
        canvasPos = If(patchUnivTabControl.SelectedIndex = 0, _
                    patchCanvas_One.PointToClient(System.Windows.Forms.Cursor.Position), _
                    patchCanvas_Two.PointToClient(System.Windows.Forms.Cursor.Position))

        If patchUnivTabControl.SelectedIndex = 0 Then
            univ1.Select()
        Else
            univ2.Select()
        End If

        ''//ドロー範囲内か否か
        If canvasPos.X < 40 Or canvasPos.Y < 40 _
        Or canvasPos.X > 40 + 40 * patchXdrawNum Or canvasPos.Y > 40 + 40 * patchYdrawNum Then
            ' A click outside the full rows still counts if it falls in the partial last row,
            ' which is patchRestNum cells wide and sits directly below the full rows.
            If patchRestNum > 0 Then
                If Not New Rectangle(40, 40 + 40 * patchYdrawNum, 40 * patchRestNum, 40).Contains(canvasPos) Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If

        ''//ジャスト
        Dim indexX As Integer = canvasPos.X \ 40 - 1
        ' Cells are 40 pixels with a 40-pixel header on the top and left. With patchXdrawNum 10, a
        ' click at (95, 130) gives column 1 and row 2, so address 21, which is the cell labelled
        ' 22.
        Dim indexY As Integer = canvasPos.Y \ 40 - 1

        ' The second tab holds addresses 512 to 1023.
        Dim addrIndex As Integer = indexY * patchXdrawNum + indexX + If(patchUnivTabControl.SelectedIndex = 0, 0, 512)
        canvasClickObjectArrayIndex = -1

        patchGrabObject = getAddrMapIndexOfObject(addrIndex)

        grabGroupingFixtureIndex = -1

        ' A grouped fixture is replaced by a new object with item id 5 that carries the first
        ' member's address and index. The drag then moves a copy, and the members are only
        ' rewritten on release.
        If patchGrabObject IsNot Nothing Then
            For i As Integer = 0 To setupCanvasGroupingObjects.Count - 1
                If setupCanvasGroupingObjects(i).IndexOf(patchGrabObject.arrayIndex) <> -1 Then
                    patchGrabObject = New setupObject
                    patchGrabObject.itemId = 5
                    patchGrabObject.addrIndex = setupCanvasObjects(setupCanvasGroupingObjects(i)(0)).addrIndex
                    patchGrabObject.arrayIndex = setupCanvasObjects(setupCanvasGroupingObjects(i)(0)).arrayIndex
                    grabGroupingFixtureIndex = i
                    Exit For
                End If
            Next
        End If

        If patchGrabObject IsNot Nothing Then
            ' This is the offset of the clicked channel inside the fixture. Grabbing channel 22 of
            ' a fixture starting at 20 gives 2.
            patchGrabIndex = addrIndex - patchGrabObject.addrIndex
            ' The original start address is kept so a rejected drop can restore it.
            patchGrabObjectBufferIndex = patchGrabObject.addrIndex
            patchGrabMoveError = False

            ' canvasClickObjectArrayIndex is the index the paint handler checks to fill a fixture
            ' gray.
            canvasClickObjectArrayIndex = patchGrabObject.arrayIndex

            'マウスポインタを制限
            Dim settingRect As Rectangle
            Dim clippointscr As Point = univ1.PointToScreen(New Point(0, 0))

            ' The clip rectangle is built from univ1's screen origin and leaves out the 40-pixel
            ' header on the left and top.
            settingRect = New Rectangle(clippointscr.X + 40, clippointscr.Y + 40, univ1.Width - 40, univ1.Height)
            System.Windows.Forms.Cursor.Clip = settingRect

            refreshPatchView()
        End If

    End Sub
    ''' <summary>
    ''' While a drag is active, recomputes the grabbed object's start address from the hovered cell
    ''' and runs the vertical auto-scroll timers. Addresses are not checked here; MouseUp validates
    ''' them.
    ''' </summary>
    Private Sub patchCanvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles patchCanvas_One.MouseMove, patchCanvas_Two.MouseMove

        If patchGrabObject Is Nothing Then Exit Sub

        Dim canvasPos As Point
        canvasPos = If(patchUnivTabControl.SelectedIndex = 0, _
                    patchCanvas_One.PointToClient(System.Windows.Forms.Cursor.Position), _
                    patchCanvas_Two.PointToClient(System.Windows.Forms.Cursor.Position))


        ''//ジャスト
        Dim indexX As Integer = canvasPos.X \ 40 - 1
        Dim indexY As Integer = canvasPos.Y \ 40 - 1

        Dim addrIndex As Integer = indexY * patchXdrawNum + indexX + If(patchUnivTabControl.SelectedIndex = 0, 0, 512)

        ''//マウスが乗っているUniverseの取得
        Dim utTarget As TabPage = If(patchUnivTabControl.SelectedIndex = 0, univ1, univ2)

        ' With offset 2 and the cursor over address 31, the start becomes 29. For a single
        ' fixture, patchGrabObject is the live object, so its addrIndex really changes during the
        ' drag.
        patchGrabObject.addrIndex = addrIndex - patchGrabIndex

        canvasPos = utTarget.PointToClient(System.Windows.Forms.Cursor.Position)

        ' Within 56 pixels of the tab page's top or bottom edge, the matching scroll timer runs.
        ' Moving away stops it.
        If canvasPos.Y < 56 Then
            If AutoScrollUpTimer.Enabled = False Then
                AutoScrollUpTimer.Enabled = True
            End If
        Else
            AutoScrollUpTimer.Enabled = False
        End If

        If canvasPos.Y > utTarget.Height - 56 Then
            If AutoScrollDownTimer.Enabled = False Then
                AutoScrollDownTimer.Enabled = True
            End If
        Else
            AutoScrollDownTimer.Enabled = False
        End If

        refreshPatchView()

    End Sub
    ''' <summary>
    ''' Ends a patch drag. A drop is accepted only if the fixture fits inside the current universe
    ''' and every channel it covers is free or already held by itself or its group. Otherwise the
    ''' original addresses are restored. An accepted move records an undo entry, and the map is
    ''' rebuilt in both cases.
    ''' </summary>
    Private Sub patchCanvas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles patchCanvas_One.MouseUp, patchCanvas_Two.MouseUp

        ' The upper bound is exclusive: 512 on the first tab and 1024 on the second.
        Dim maxAddrIndex As Integer = If(patchUnivTabControl.SelectedIndex = 0, _
                                      512, 1024)

        Dim canGrabFlg As Boolean = True
        Dim tempUnRedoObject As UnRedoObject

        ''//マウスの制限
        System.Windows.Forms.Cursor.Clip = Rectangle.Empty

        If patchGrabObject IsNot Nothing Then
            ' The fixture must end within the universe. With 4 channels on the first tab, the
            ' start must be between 0 and 508.
            If patchGrabObject.addrIndex < maxAddrIndex - setupObjectChannelNums(patchGrabObject.itemId) + 1 _
                    And patchGrabObject.addrIndex >= patchUnivTabControl.SelectedIndex * 512 Then
                If grabGroupingFixtureIndex = -1 Then
                    For i As Integer = 0 To setupObjectChannelNums(patchGrabObject.itemId) - 1
                        ' Map slots hold list positions, and these are compared with arrayIndex
                        ' because the two are kept equal.
                        If Not patchAddrMapData(patchGrabObject.addrIndex + i) = -1 _
                                And Not patchAddrMapData(patchGrabObject.addrIndex + i) = patchGrabObject.arrayIndex Then
                            showOkDialog("", "指定された位置に配置を行えませんでした。")
                            If grabGroupingFixtureIndex = -1 Then
                                setupCanvasObjects(patchGrabObject.arrayIndex).addrIndex = patchGrabObjectBufferIndex
                            Else
                                For grabGroupingItemCount As Integer = 0 To setupCanvasGroupingObjects(grabGroupingFixtureIndex).Count - 1
                                    setupCanvasObjects(setupCanvasGroupingObjects(grabGroupingFixtureIndex)(grabGroupingItemCount)).addrIndex = patchGrabObjectBufferIndex + grabGroupingItemCount
                                Next
                            End If
                            canGrabFlg = False

                            Exit For
                        End If
                    Next
                Else
                    For i As Integer = 0 To setupObjectChannelNums(patchGrabObject.itemId) - 1
                        ' For a group, a slot may be free or held by any member of the same group.
                        If Not patchAddrMapData(patchGrabObject.addrIndex + i) = -1 _
                                And Not setupCanvasGroupingObjects(grabGroupingFixtureIndex).IndexOf(patchAddrMapData(patchGrabObject.addrIndex + i)) <> -1 Then
                            showOkDialog("", "指定された位置に配置を行えませんでした。")
                            If grabGroupingFixtureIndex = -1 Then
                                setupCanvasObjects(patchGrabObject.arrayIndex).addrIndex = patchGrabObjectBufferIndex
                            Else
                                For grabGroupingItemCount As Integer = 0 To setupCanvasGroupingObjects(grabGroupingFixtureIndex).Count - 1
                                    setupCanvasObjects(setupCanvasGroupingObjects(grabGroupingFixtureIndex)(grabGroupingItemCount)).addrIndex = patchGrabObjectBufferIndex + grabGroupingItemCount
                                Next
                            End If
                            canGrabFlg = False

                            Exit For
                        End If
                    Next
                End If
            Else

                ' A start outside the universe restores the buffered address, one per member for a
                ' group.
                showOkDialog("", "指定された位置に配置を行えませんでした。")
                If grabGroupingFixtureIndex = -1 Then
                    setupCanvasObjects(patchGrabObject.arrayIndex).addrIndex = patchGrabObjectBufferIndex
                Else
                    For grabGroupingItemCount As Integer = 0 To setupCanvasGroupingObjects(grabGroupingFixtureIndex).Count - 1
                        setupCanvasObjects(setupCanvasGroupingObjects(grabGroupingFixtureIndex)(grabGroupingItemCount)).addrIndex = patchGrabObjectBufferIndex + grabGroupingItemCount
                    Next
                End If
                canGrabFlg = False

            End If

            If canGrabFlg Then


                ' For a single fixture, this is the same object as the entry in
                ' setupCanvasObjects. The undo parameters are its index, old address and new
                ' address.
                Dim tempObject As setupObject = patchGrabObject
                tempUnRedoObject = New UnRedoObject
                If grabGroupingFixtureIndex = -1 Then

                    tempUnRedoObject.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR
                    tempUnRedoObject.objectBuffer.Add(tempObject)
                    tempUnRedoObject.parameterBuffer.Add(tempObject.arrayIndex)

                    tempUnRedoObject.parameterBuffer.Add(patchGrabObjectBufferIndex)
                    tempUnRedoObject.parameterBuffer.Add(tempObject.addrIndex)

                    addUndoObject(tempUnRedoObject)

                    If setupCanvasObjects(patchGrabObject.arrayIndex).addrIndex < 0 Then
                        setupCanvasObjects(patchGrabObject.arrayIndex).addrIndex = 0
                    End If
                Else
                    ' Members are given consecutive addresses from the new start, and each one
                    ' adds an (index, old address, new address) triple to the undo parameters.
                    tempUnRedoObject.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_DMX_ADDR
                    For grabGroupingItemCount As Integer = 0 To setupCanvasGroupingObjects(grabGroupingFixtureIndex).Count - 1
                        setupCanvasObjects(setupCanvasGroupingObjects(grabGroupingFixtureIndex)(grabGroupingItemCount)).addrIndex = patchGrabObject.addrIndex + grabGroupingItemCount
                        ' Indexing by first index plus offset relies on a group's members being
                        ' contiguous in the list, as they are when the library drop appends them.
                        tempUnRedoObject.objectBuffer.Add(setupCanvasObjects(patchGrabObject.arrayIndex + grabGroupingItemCount))
                        tempUnRedoObject.parameterBuffer.Add(patchGrabObject.arrayIndex + grabGroupingItemCount)
                        tempUnRedoObject.parameterBuffer.Add(patchGrabObjectBufferIndex + grabGroupingItemCount)
                        tempUnRedoObject.parameterBuffer.Add(patchGrabObject.addrIndex + grabGroupingItemCount)
                    Next

                    addUndoObject(tempUnRedoObject)

                End If
            End If

            ' Clearing the grab ends the drag highlight, and the rebuilt map reflects the final
            ' addresses.
            patchGrabObject = Nothing

            updateAddrMapData()

        End If


        ''//オートスクロールタイマー停止
        AutoScrollLeftTimer.Enabled = False
        ' All four scroll timers stop on release, whether or not a drag was active.
        AutoScrollRightTimer.Enabled = False
        AutoScrollUpTimer.Enabled = False
        AutoScrollDownTimer.Enabled = False

        refreshPatchView()

    End Sub
    ''' <summary>
    ''' Draws the selected universe: a grid of patchXdrawNum columns, one numbered cell per channel
    ''' from 1 to 512, and each patched fixture as a labelled bar. A bar that runs past the end of a
    ''' row continues on the following rows.
    ''' </summary>
    Private Sub patchCanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles patchCanvas_One.Paint, patchCanvas_Two.Paint

        ''//描画
        Dim g_canvasGraphics As Graphics = e.Graphics

        Dim canvasH As Integer
        Dim univStart As Integer
        Dim univEnd As Integer

        ''//現在のキャンバスのサイズを求める
        univStart = If(patchUnivTabControl.SelectedIndex = 0, 0, 512)
        ' Only fixtures lying wholly within this address range are drawn on this canvas.
        univEnd = univStart + 512

        canvasH = If(patchUnivTabControl.SelectedIndex = 0, _
                    patchCanvas_One.Height, patchCanvas_Two.Height)

        ''//縦グリッドの描画
        For xGrid As Integer = 0 To patchXdrawNum
            g_canvasGraphics.DrawLine(Pens.Black, 40 + xGrid * 40, 40, 40 + xGrid * 40, 40 + patchYdrawNum * 40)
        Next

        ''//横グリッドの描画
        For yGrid As Integer = 0 To patchYdrawNum
            g_canvasGraphics.DrawLine(Pens.Black, 40, 40 + yGrid * 40, 40 + patchXdrawNum * 40, 40 + yGrid * 40)
        Next

        ''//端数部分の描画
        For yGrid As Integer = 0 To patchRestNum - 1
            ' The partial row is drawn at canvasH - 80. Given the height set in
            ' resizePatchCanvasPanel, that equals 40 + 40 * patchYdrawNum, the row below the full
            ' rows.
            g_canvasGraphics.DrawRectangle(Pens.Black, 40 + 40 * yGrid, canvasH - 80, 40, 40)
        Next

        ''//ナンバリング
        Dim chNum As Integer = 1
        For numLoopY As Integer = 0 To patchYdrawNum - 1
            For numLoopX As Integer = 0 To patchXdrawNum - 1
                g_canvasGraphics.DrawString(chNum.ToString(), ft, Brushes.Black, 40 + numLoopX * 40, 40 + numLoopY * 40)
                chNum += 1
            Next
        Next
        For numLoopY As Integer = 0 To patchRestNum - 1
            g_canvasGraphics.DrawString(chNum.ToString(), ft, Brushes.Black, 40 + 40 * numLoopY, canvasH - 80)
            chNum += 1
        Next

        ''//配置済みオブジェクトの描画
        Dim itemSubTake As Integer
        Dim itemAddrPoint As Integer
        Dim drawDoneXPos As Integer
        Dim drawDoneYPos As Integer
        Dim drawDoneXNum As New List(Of Integer)
        Dim sepXNum As Integer
        Dim drawSubYNum As Integer
        Dim addrDrew As Boolean

        For i As Integer = 0 To setupCanvasObjects.Count - 1
            Dim temp_item As setupObject = Nothing

            addrDrew = False
            For j As Integer = 0 To setupCanvasGroupingObjects.Count - 1
                ' The first member of a group is drawn as one item-id-5 bar at the first member's
                ' address. Later members are skipped, so a group gets a single bar.
                itemSubTake = setupCanvasGroupingObjects(j).IndexOf(setupCanvasObjects(i).arrayIndex)
                If itemSubTake = 0 Then
                    temp_item = New setupObject
                    temp_item.itemId = 5
                    temp_item.addrIndex = setupCanvasObjects(setupCanvasGroupingObjects(j)(itemSubTake)).addrIndex
                    temp_item.arrayIndex = setupCanvasGroupingObjects(j)(itemSubTake)
                ElseIf Not itemSubTake = -1 Then
                    addrDrew = True
                End If
            Next

            If addrDrew Then Continue For

            If temp_item Is Nothing Then temp_item = setupCanvasObjects(i)
            Dim doDraw As Boolean = False
            ' The grabbed object is drawn at its in-progress address and filled gray.
            If Not patchGrabObject Is Nothing AndAlso temp_item.arrayIndex = patchGrabObject.arrayIndex Then
                temp_item = patchGrabObject
                doDraw = True
            End If

            ' An unpatched fixture (-1) fails the lower bound for both universes, so it is never
            ' drawn.
            If temp_item.addrIndex >= univStart And temp_item.addrIndex + setupObjectChannelNums(temp_item.itemId) <= univEnd Then
                drawDoneXNum.Clear()
                itemAddrPoint = temp_item.addrIndex - univStart
                itemSubTake = setupObjectChannelNums(temp_item.itemId)

                drawDoneXPos = itemAddrPoint Mod patchXdrawNum
                drawDoneYPos = itemAddrPoint \ patchXdrawNum
                drawSubYNum = 1

                ' The bar is split into per-row widths. With 10 columns, 25 channels starting at
                ' column 7 give widths 3, 10, 10 and 2 over four rows. 5 channels at column 7 give
                ' widths 3 and 2.
                If drawDoneXPos + itemSubTake > patchXdrawNum Then
                    'Y方向描画が発生する場合

                    drawSubYNum += 1
                    sepXNum = itemSubTake - (patchXdrawNum - drawDoneXPos)
                    drawDoneXNum.Add(itemSubTake - sepXNum)
                    If sepXNum \ patchXdrawNum > 0 Then
                        'Y方向描画が複数発生する場合
                        drawSubYNum += sepXNum \ patchXdrawNum - 1
                        For createListCount As Integer = 0 To sepXNum \ patchXdrawNum - 1
                            drawDoneXNum.Add(patchXdrawNum)
                        Next
                        sepXNum = sepXNum - sepXNum \ patchXdrawNum * patchXdrawNum
                        If sepXNum > 0 Then
                            'Y方向以降の描画が発生する場合
                            drawSubYNum += 1
                            drawDoneXNum.Add(sepXNum)
                        End If
                    Else
                        drawDoneXNum.Add(itemSubTake - drawDoneXNum(0))
                    End If

                Else
                    'Y方向描画が発生しない場合
                    drawDoneXNum.Add(itemSubTake)
                End If

                ' The whole bar is drawn once into a bitmap that is 40 pixels per channel wide.
                ' Each row segment is then copied from it, so the label is centred on the full
                ' bar, not on each piece.
                Dim branchedItemImage As New Bitmap(40 * itemSubTake, 25)
                Dim g_branchedItemImageGraphics As Graphics = Graphics.FromImage(branchedItemImage)

                If doDraw Or canvasClickObjectArrayIndex = i Then
                    g_branchedItemImageGraphics.FillRectangle(Brushes.Gray, 0, 0, branchedItemImage.Width, branchedItemImage.Height)
                Else
                    g_branchedItemImageGraphics.FillRectangle(Brushes.Yellow, 0, 0, branchedItemImage.Width, branchedItemImage.Height)
                End If
                drawStringTopCenter(g_branchedItemImageGraphics, ft, Brushes.Black, setupObjectNameTables(temp_item.itemId), branchedItemImage.Width >> 1, branchedItemImage.Height >> 1)
                g_branchedItemImageGraphics.DrawRectangle(Pens.Black, 0, 0, branchedItemImage.Width, branchedItemImage.Height)

                Dim drawedX As Integer = 0
                For sepCount As Integer = 0 To drawSubYNum - 1
                    ' The bar sits 15 pixels below the top of the cell, under the channel number.
                    ' Every segment after the first starts at column 0 of the next row.
                    Dim drawDest As Point = New Point(40 + drawDoneXPos * 40, 55 + drawDoneYPos * 40)
                    Dim drawItemPart As Rectangle = New Rectangle(drawedX * 40, 0, drawDoneXNum(sepCount) * 40, branchedItemImage.Height)
                    g_canvasGraphics.DrawImage(branchedItemImage, drawDest.X, drawDest.Y, drawItemPart, GraphicsUnit.Pixel)

                    drawDoneXPos = 0
                    drawDoneYPos += 1
                    drawedX += drawDoneXNum(sepCount)
                Next
                ' The bitmap and its Graphics are created per fixture on every paint, so both are
                ' disposed here.
                g_branchedItemImageGraphics.Dispose()
                branchedItemImage.Dispose()

            End If
        Next

    End Sub
    Private Sub SplitContainer1_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        resizePatchCanvasPanel()
    End Sub
    ''' <summary>
    ''' Fits as many 40-pixel columns as the panel allows after 80 pixels of margin, with at least
    ''' one. Width 500 gives 10 columns, 51 full rows and 2 leftover channels. The height of (51 + 2
    ''' + 1) * 40 = 2160 covers the header, the rows, the partial row and a bottom band.
    ''' </summary>
    Private Sub resizePatchCanvasPanel()

        patchXdrawNum = (Patch.Width - 80) \ 40
        If patchXdrawNum <= 0 Then patchXdrawNum = 1
        patchYdrawNum = 512 \ patchXdrawNum
        patchRestNum = 512 Mod patchXdrawNum

        ''//キャンバスの大きさを設定
        Dim canvasW As Integer = Patch.Width
        Dim canvasH As Integer = (patchYdrawNum + 2 + If(patchRestNum = 0, 0, 1)) * 40

        patchCanvas_One.Size = New Size(canvasW, canvasH)
        patchCanvas_Two.Size = New Size(canvasW, canvasH)

    End Sub
    ''' <summary>
    ''' Rebuilds the address map from scratch: every slot is cleared to -1, then each patched
    ''' fixture's channels are filled with its list position. The map is therefore always derived
    ''' from the addrIndex values, never edited directly.
    ''' </summary>
    Private Sub updateAddrMapData()
        ''//PatchAddrMapInfomationの更新

        Dim currentObject As setupObject
        Dim addrLoopCount As Integer

        ''//マップサイズの初期化
        For i As Integer = 0 To patchAddrMapData.Length - 1
            patchAddrMapData(i) = -1
        Next

        ''//マップの書き換え
        For objectLoopCount As Integer = 0 To setupCanvasObjects.Count - 1
            currentObject = setupCanvasObjects(objectLoopCount)
            If currentObject.addrIndex = -1 Then Continue For

            For addrLoopCount = currentObject.addrIndex To currentObject.addrIndex + setupObjectChannelNums(currentObject.itemId) - 1
                ' A slot claimed by two fixtures ends up with the later one.
                patchAddrMapData(addrLoopCount) = objectLoopCount
            Next
        Next

        ' After the rebuild, sortItems is called on each entry of the groupList field.
        For i As Integer = 0 To groupList.Count - 1
            groupList.Item(i).sortItems()
        Next
    End Sub
    ''' <summary>
    ''' First-fit search for a free block the size of the object's channel count. On success the
    ''' block start goes into obj.addrIndex, which the caller sees because setupObject is a
    ''' reference type, and True is returned. On failure addrIndex is left as it was. The map is not
    ''' written here.
    ''' </summary>
    Private Function addPatchAddrMap(ByVal obj As setupObject) As Boolean
        ''//PatchAddrMapInfomationにアドレスの割り当てを行う

        Dim canCreate As Boolean = False
        Dim canTemp As Boolean

        For addrLoop As Integer = 0 To patchAddrMapData.Length - 1
            If patchAddrMapData(addrLoop) = -1 Then
                ' A block may not straddle the boundary between universes. A 4-channel block
                ' starting at 510 is skipped, so the next candidate is 512.
                If addrLoop < 512 And addrLoop + setupObjectChannelNums(obj.itemId) > 512 Then
                    Continue For
                End If
                canTemp = True
                For subLoop As Integer = 0 To setupObjectChannelNums(obj.itemId) - 1
                    ' A block that would run past the end of the map is rejected.
                    If addrLoop + subLoop > patchAddrMapData.Length - 1 Then
                        canTemp = False
                        Exit For
                    End If
                    If Not patchAddrMapData(addrLoop + subLoop) = -1 Then
                        canTemp = False
                        Exit For
                    End If
                Next
                If canTemp Then
                    obj.addrIndex = addrLoop
                    canCreate = True
                    Exit For
                End If
            End If
        Next

        Return canCreate

    End Function
    ''' <summary>
    ''' Returns the live fixture whose channels cover the given address, or Nothing for a free slot.
    ''' The index must lie within the map.
    ''' </summary>
    Private Function getAddrMapIndexOfObject(ByVal index As Integer) As setupObject
        ''//指定アドレスに割り当てられているsetupObjectを返す

        Dim returnValue As setupObject = Nothing

        If patchAddrMapData(index) > -1 Then
            returnValue = setupCanvasObjects(patchAddrMapData(index))
        End If

        Return returnValue

    End Function
#End Region

#Region "GroupUserControl"
    ''' <summary>
    ''' Each time a cell editor appears, hooks the text-filtering handler to its TextBox.
    ''' </summary>
    Private Sub GroupDataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles GroupDataGridView.EditingControlShowing


        Dim col As Integer
        Dim row As Integer
        Dim currentTextBox As TextBox = CType(e.Control, TextBox)

        col = GroupDataGridView.CurrentCell.ColumnIndex
        row = GroupDataGridView.CurrentCell.RowIndex

        If TypeOf e.Control Is TextBox AndAlso currentTextBox IsNot Nothing Then

            ' The grid can show the same editing control again, so removing the handler first
            ' keeps it attached only once.
            RemoveHandler currentTextBox.TextChanged, AddressOf groupDataGridView_TextBox_TextChanged
            AddHandler currentTextBox.TextChanged, AddressOf groupDataGridView_TextBox_TextChanged

        End If

    End Sub
    ''' <summary>
    ''' Strips characters that stay two bytes in Shift_JIS from the edited cell text and moves the
    ''' caret back so it stays after the same kept characters.
    ''' </summary>
    Public Sub groupDataGridView_TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        Dim tempCh As String
        Dim newText As String
        Dim currentText As String
        Dim currentTextBox As TextBox = CType(sender, TextBox)
        Dim currentCursorPos As Integer
        Dim minusPos As Integer
        newText = String.Empty
        currentText = currentTextBox.Text
        currentCursorPos = currentTextBox.SelectionStart
        minusPos = 0

        ' Nothing is done when the box's Modified flag is False.
        If currentTextBox.Modified = False Then
            Exit Sub
        End If

        'Shift-JISの場合、1バイト文字だけを選択する
        For loopCount As Integer = 1 To currentText.Length
            tempCh = Mid(currentText, loopCount, 1)
            ' Full-width characters are narrowed first, so full-width letters and digits survive
            ' as half-width. Anything still two bytes in Shift_JIS is dropped, and the caret moves
            ' left once per dropped character before it.
            tempCh = StrConv(tempCh, VbStrConv.Narrow)
            If (enc.GetByteCount(tempCh) = 1) Then
                '1バイト(半角)の場合
                newText = newText & tempCh
            ElseIf loopCount <= currentCursorPos Then
                '2バイト(全角)の場合
                minusPos = minusPos + 1
            End If
        Next loopCount

        currentTextBox.Text = newText
        ' For example, with text "ab全c" and the caret at 4, the dropped character lies before the
        ' caret, so the result is "abc" with the caret at 3.
        currentTextBox.SelectionStart = CInt(currentCursorPos - minusPos)
    End Sub
    ''' <summary>
    ''' Saves the edited name from column 1 into the active group, using an empty string for a null
    ''' cell, and passes it on to that group's timeline. activeGroup is set by CellEnter.
    ''' </summary>
    Private Sub GroupDataGridView_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GroupDataGridView.CellEndEdit

        Dim item As DataGridViewRow = GroupDataGridView.CurrentRow

        If Not item.Cells(1).Value Is Nothing Then
            groupList(activeGroup).name = item.Cells(1).Value
        Else
            groupList(activeGroup).name = ""
        End If

        groupProgramTimeLineList(activeGroup).setName(groupList(activeGroup).name)

    End Sub
    Private Sub GroupDataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GroupDataGridView.CellEnter
        ' Row i shows group i (updateGroupDataGridView numbers column 0 from 1). The row comes from
        ' the event: CellEnter can come inside Rows.Add, before the row's values are set.
        activeGroup = e.RowIndex

        ' The group view is redrawn for the newly active group.
        refreshGroupView()
    End Sub
#End Region

#End Region

End Class
