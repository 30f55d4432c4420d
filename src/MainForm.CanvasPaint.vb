' Paints the fixture layout canvases and lets the user drag items out of the setup library. One
' paint handler serves four panels. It draws a dotted grid, an optional translucent background
' image, and then every setup object's image at its scaled position, with a highlight or simulated
' colour under it that depends on mainMode. It finishes with any drag-selection rectangle and a
' border. In the simulation modes the paint pass also writes back to the per-object lists
' (fixtureNowSimulateGroupList and the cached fill lists), so a fixture keeps its colour between
' paints. The library item handlers record the grabbed index on mouse down, then keep a floating
' panel under the cursor while the mouse moves.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    '#################################
    '#######setup변수들 선언부#######

    '#################################
    '#######range mode변수들 선언부#######
    '#################################
    '######group mode변수들 선언부#######
    '#################################

    '#################################
    '######pattern view변수들 선언부#######
    '#################################
    '#################################
    '######event mode변수들 선언부#######
    '#################################
    '#################################
    '######rdm mode변수들 선언부#######
    '#################################

    '설정창에 그려주는 캔버스
    Private Sub setupCanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles setupCanvas.Paint, itemCanvas.Paint, patternItemPanel.Paint, eventItemPanel.Paint
        ' Declared once for the whole paint, so it keeps the previous object's value until a
        ' branch reassigns it; the mode 4, 5 and 6 branches reset it to the default Color before
        ' use.
        Dim simulateFillColor As Color
        Dim simulateFillAnother As Integer
        ' Reset to True for each object; only the mode 1 branch clears it, to skip the
        ' single-object highlight once a grouping highlight was drawn.
        Dim isDrawing As Boolean

        '#################################
        '#######그리기 준비단계#######
        '#################################

        Dim graphic As Graphics = e.Graphics
        ' The grid size comes from setupCanvas even when another of the handled panels is
        ' painting. Integer division gives whole cells: a 600-pixel-wide canvas at scale 1 gives
        ' 20, and the inclusive loop then draws 21 dot columns with the last one on the right
        ' edge.
        Dim widthCount As Integer = setupCanvas.Width \ (30 * setupDrawingScale) '배경 격자를 돈다. 가로로 돌 개수
        Dim heightCount As Integer = setupCanvas.Height \ (30 * setupDrawingScale) '배경 격자를 돈다. 세로로 돌 개수

        Dim setupObjectRangeCheck As New List(Of Integer) '셋업 오브젝트가 드로우 범위에 포함되어있으면 1
        Dim groupObjectRangeCount As New List(Of Integer) '각 그룹 별로 몇 개의 오브젝트가 포함되어있는지

        '#################################
        '###그리기 준비단계 종료 #######
        '#################################

        '#################################
        '#######배경 후보그리기 단계#######
        '#################################
        For j = 0 To groupList.Count - 1
            groupObjectRangeCount.Add(0)
        Next
        '그리드 표시 체크박스에 체크시 배경그리기
        If ViewGridCheckBox.Checked Then
            ' Each grid point is a 2×2 square spaced 30 units apart, with both size and spacing
            ' multiplied by setupDrawingScale, so zooming keeps the dots aligned with the scaled
            ' objects.
            For i = 0 To widthCount
                For j = 0 To heightCount
                    graphic.FillRectangle(Brushes.Black, New RectangleF(i * 30 * setupDrawingScale, j * 30 * setupDrawingScale, 2 * setupDrawingScale, 2 * setupDrawingScale))
                Next j
            Next i
        End If
        '##배경 후보 그리기 종료######

        '#################################
        '#######오브젝트 그리는 단계#######
        '#################################
        SyncLock syncObj '스레드에 동시에 실행안되게 막았음. 혹시 몰라서..
            ' Both conditions are evaluated because And does not short-circuit; the image is drawn
            ' before any object so that fixtures always cover it.
            If setupBgImage IsNot Nothing And fTemplateView = True Then
                Dim mwColors As New ColorMatrix
                mwColors.Matrix00 = 1
                mwColors.Matrix11 = 1
                mwColors.Matrix22 = 1
                ' With the other diagonal entries at 1, the matrix leaves RGB untouched and
                ' multiplies only alpha, so a value of 0.3 draws the image at 30% opacity.
                mwColors.Matrix33 = CSng(setupBgImageAlpha) 'change this for specified alpha
                mwColors.Matrix44 = 1
                Dim watermarkAttributes As New System.Drawing.Imaging.ImageAttributes
                watermarkAttributes.SetColorMatrix(mwColors)

                ' The image gets its own transform: first shifted to setupBgImagePoint, then the
                ' shifted result is scaled, so the offset itself is zoomed along with the picture.
                graphic.ResetTransform()
                graphic.TranslateTransform(setupBgImagePoint.X, setupBgImagePoint.Y)
                graphic.ScaleTransform(setupDrawingScale, setupDrawingScale, Drawing2D.MatrixOrder.Append)
                ' The target rectangle is the source size times setupBgImageSize, and
                ' setupDrawingScale then applies on top through the transform.
                graphic.DrawImage(setupBgImage, New Rectangle(0, 0, setupBgImage.Width * setupBgImageSize, setupBgImage.Height * setupBgImageSize), 0, 0, setupBgImage.Width, setupBgImage.Height, GraphicsUnit.Pixel, watermarkAttributes)
                watermarkAttributes.Dispose()

                ' Restores the identity transform so that the per-object drawing below starts from
                ' canvas coordinates.
                graphic.ResetTransform()
            End If
            ' The first block in each pass resolves the object's simulated colour for the current
            ' mode, and the second block draws the mode's fill before the object image goes on
            ' top.
            For i = 0 To setupCanvasObjects.Count - 1
                isDrawing = True
                If mainMode = 3 Then ' 이벤트 뷰일때
                    ' The guard keeps index i valid in the per-object simulation lists; until they
                    ' have at least one entry per canvas object, no colour is resolved and the
                    ' object keeps whatever the previous iteration left.
                    If fixtureNowSimulateGroupList.Count >= setupCanvasObjects.Count Then
                        If isSimulate Then
                            ' An object stays assigned to a group only while that group still
                            ' reports a current object, a chase or a rainbow; otherwise it is
                            ' released to -1 so another group can claim it.
                            If fixtureNowSimulateGroupList(i) > -1 Then
                                If groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fSimulateCurrentObject = False And groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fRunChase = False And groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fRunRainbow = False Then
                                    fixtureNowSimulateGroupList(i) = -1
                                End If
                            End If
                            ' Scanning from the last group down, a started group claims the object
                            ' if it is unassigned or if its index is lower, so the lowest-index
                            ' started group wins. Example: an object in groups 3 and 1, both
                            ' started and initially unassigned, is set to 3 and then to 1.
                            For j = groupList.Count - 1 To 0 Step -1
                                If groupList(j).items.IndexOf(setupCanvasObjects(i)) >= 0 Then
                                    If groupProgramTimeLineList(j).fSimulatePatternStart = True And (fixtureNowSimulateGroupList(i) = -1 Or fixtureNowSimulateGroupList(i) > j) Then
                                        fixtureNowSimulateGroupList(i) = j
                                    End If
                                End If
                            Next
                            ' An unassigned object reuses its last cached colour, so a fixture
                            ' holds the colour it had when its group stopped.
                            If fixtureNowSimulateGroupList(i) = -1 Then
                                simulateFillColor = fixtureSimulateFillColorList(i)
                                simulateFillAnother = fixtureSimulateFillColorAnotherList(i)
                            Else
                                ' The group's colour arrays are indexed by the object's position
                                ' inside that group's item list, not by its canvas index.
                                simulateFillColor = groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).simulateFixtureColors(groupList(fixtureNowSimulateGroupList(i)).items.IndexOf(setupCanvasObjects(i)))
                                simulateFillAnother = groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).simulateFixtureAnothers(groupList(fixtureNowSimulateGroupList(i)).items.IndexOf(setupCanvasObjects(i)))
                            End If
                            ' Only a non-default colour is cached, so an empty result never
                            ' overwrites the last real colour.
                            If simulateFillColor <> Nothing Then
                                fixtureSimulateFillColorList(i) = simulateFillColor
                                fixtureSimulateFillColorAnotherList(i) = simulateFillAnother
                            End If
                        End If
                    End If
                ElseIf mainMode = 4 Then ' 이벤트 뷰일때
                    If fixtureNowSimulateGroupList.Count >= setupCanvasObjects.Count Then
                        ' Same group resolution as the branch above, but gated by EventControl's
                        ' simulation flag and starting from a cleared colour and a zero second
                        ' value.
                        If EventControl.isSimulate Then
                            simulateFillColor = Nothing
                            simulateFillAnother = 0
                            If fixtureNowSimulateGroupList(i) > -1 Then
                                If groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fSimulateCurrentObject = False And groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fRunChase = False And groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fRunRainbow = False Then
                                    fixtureNowSimulateGroupList(i) = -1
                                End If
                            End If
                            For j = groupList.Count - 1 To 0 Step -1
                                If groupList(j).items.IndexOf(setupCanvasObjects(i)) >= 0 Then
                                    If groupProgramTimeLineList(j).fSimulatePatternStart = True And (fixtureNowSimulateGroupList(i) = -1 Or fixtureNowSimulateGroupList(i) > j) Then
                                        fixtureNowSimulateGroupList(i) = j
                                    End If
                                End If
                            Next
                            If fixtureNowSimulateGroupList(i) = -1 Then
                                simulateFillColor = fixtureSimulateFillColorList(i)
                                simulateFillAnother = fixtureSimulateFillColorAnotherList(i)
                            Else
                                simulateFillColor = groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).simulateFixtureColors(groupList(fixtureNowSimulateGroupList(i)).items.IndexOf(setupCanvasObjects(i)))
                                simulateFillAnother = groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).simulateFixtureAnothers(groupList(fixtureNowSimulateGroupList(i)).items.IndexOf(setupCanvasObjects(i)))
                            End If
                            If simulateFillColor <> Nothing Then
                                fixtureSimulateFillColorList(i) = simulateFillColor
                                fixtureSimulateFillColorAnotherList(i) = simulateFillAnother
                            End If
                        End If
                    End If
                ElseIf mainMode = 5 Then
                    If fixtureNowSimulateGroupList.Count >= setupCanvasObjects.Count Then
                        ' Same resolution again, gated by SmpteEventControl's simulation flag.
                        If SmpteEventControl.isSimulate Then
                            simulateFillColor = Nothing
                            simulateFillAnother = 0
                            If fixtureNowSimulateGroupList(i) > -1 Then
                                If groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fSimulateCurrentObject = False And groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fRunChase = False And groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).fRunRainbow = False Then
                                    fixtureNowSimulateGroupList(i) = -1
                                End If
                            End If
                            For j = groupList.Count - 1 To 0 Step -1
                                If groupList(j).items.IndexOf(setupCanvasObjects(i)) >= 0 Then
                                    If groupProgramTimeLineList(j).fSimulatePatternStart = True And (fixtureNowSimulateGroupList(i) = -1 Or fixtureNowSimulateGroupList(i) > j) Then
                                        fixtureNowSimulateGroupList(i) = j
                                    End If
                                End If
                            Next
                            If fixtureNowSimulateGroupList(i) = -1 Then
                                simulateFillColor = fixtureSimulateFillColorList(i)
                                simulateFillAnother = fixtureSimulateFillColorAnotherList(i)
                            Else
                                simulateFillColor = groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).simulateFixtureColors(groupList(fixtureNowSimulateGroupList(i)).items.IndexOf(setupCanvasObjects(i)))
                                simulateFillAnother = groupProgramTimeLineList(fixtureNowSimulateGroupList(i)).simulateFixtureAnothers(groupList(fixtureNowSimulateGroupList(i)).items.IndexOf(setupCanvasObjects(i)))
                            End If
                            If simulateFillColor <> Nothing Then
                                fixtureSimulateFillColorList(i) = simulateFillColor
                                fixtureSimulateFillColorAnotherList(i) = simulateFillAnother
                            End If
                        End If
                    End If
                End If

                '오브젝트 복사
                Dim setupObject As setupObject = setupCanvasObjects(i)
                ' Each object is placed by resetting, translating to its x/y and then appending
                ' the scale, so its position is scaled too: at x = 100 and scale 0.5, the object's
                ' local (0,0) lands at 50 and a 60-pixel image covers 30 pixels.
                graphic.ResetTransform() ' 좌표계 초기화 -> 0,0 canvas의 좌상단
                graphic.TranslateTransform(setupObject.x, setupObject.y) '초기화된 좌표계가 오브젝트의 xy로 이동
                graphic.ScaleTransform(setupDrawingScale, setupDrawingScale, Drawing2D.MatrixOrder.Append)

                ' Fills are drawn before DrawImage at the end of the loop, so the object image
                ' sits on top of its translucent highlight (alpha 47).
                If mainMode = 0 Then
                    '해당 오브젝트가 드로우 영역 안에 있다면
                    If Not rangeSetupObjects.IndexOf(setupCanvasObjects(i)) < 0 Then
                        simulateFillColor = Color.FromArgb(47, Color.Blue)
                        Using fillBrush As New SolidBrush(simulateFillColor)
                            graphic.FillRectangle(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 그리기
                        End Using
                    End If
                ElseIf mainMode = 2 Then
                    ' In mode 2 an object can get both fills: red for membership in the active
                    ' group and blue for the range selection, with the blue laid over the red.
                    If groupList(activeGroup).items.IndexOf(setupCanvasObjects(i)) >= 0 Then
                        simulateFillColor = Color.FromArgb(47, Color.Red)
                        Using fillBrush As New SolidBrush(simulateFillColor)
                            graphic.FillRectangle(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 그리기
                        End Using
                    End If
                    If Not rangeSetupObjects.IndexOf(setupCanvasObjects(i)) < 0 Then
                        simulateFillColor = Color.FromArgb(47, Color.Blue)
                        Using fillBrush As New SolidBrush(simulateFillColor)
                            graphic.FillRectangle(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 그리기
                        End Using
                    End If
                ElseIf mainMode = 1 Then
                    ' setupCanvasGroupingObjects holds lists of object indices; an object is
                    ' highlighted when any list contains both it and the clicked object.
                    For j = 0 To setupCanvasGroupingObjects.Count - 1
                        '해당 오브젝트가 어느 한 그룹에서라도 선택된 상태라면
                        If setupCanvasGroupingObjects(j).IndexOf(i) <> -1 And setupCanvasGroupingObjects(j).IndexOf(canvasClickObjectArrayIndex) <> -1 Then
                            simulateFillColor = Color.FromArgb(47, Color.Blue)
                            Using fillBrush As New SolidBrush(simulateFillColor)
                                graphic.FillRectangle(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                            End Using
                            isDrawing = False
                        End If
                    Next
                    ' Fallback for objects in no shared grouping: only the clicked object itself
                    ' is highlighted.
                    If isDrawing = True Then
                        If i = canvasClickObjectArrayIndex Then
                            simulateFillColor = Color.FromArgb(47, Color.Blue)
                            Using fillBrush As New SolidBrush(simulateFillColor)
                                graphic.FillRectangle(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                            End Using
                        End If
                    End If
                ElseIf mainMode = 3 Then
                    ' When there is no simulated colour, only the plain image is drawn below.
                    If isSimulate Then
                        If simulateFillColor = Nothing Then
                            '오브젝트 드로우
                        ElseIf setupPatternViewGroupIndex >= 0 Then
                            ' With a pattern-view group selected, only objects in that group get
                            ' the simulated fill. The loop variable is not used inside, and Exit
                            ' For ensures the fill is drawn at most once.
                            For j = 0 To groupList.Count - 1
                                If groupList(setupPatternViewGroupIndex).items.IndexOf(setupCanvasObjects(i)) >= 0 Then
                                    Dim attr As Integer = setupObjectAttr(setupCanvasObjects(i).itemId)
                                    ' setupObjectAttr, indexed by item id, selects the drawing
                                    ' style; attributes 1 and 4 add a grey centre dot, and 5 uses
                                    ' a two-level style.
                                    Dim isUVW As Boolean = (attr = 1 Or attr = 4)
                                    ' For attribute 5 the R and G channels of the simulated colour
                                    ' are read as two separate levels: R feeds the outer ellipse
                                    ' with getUmberColor as the base, and G feeds the centre dot
                                    ' with white as the base, both through getColorFromLavel.
                                    If attr = 5 Then
                                        Dim fillRGBWColor As Color = getColorFromLavel(getUmberColor, simulateFillColor.R)
                                        Using fillBrush As New SolidBrush(fillRGBWColor)
                                            graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                                        End Using

                                        fillRGBWColor = getColorFromLavel(Color.White, simulateFillColor.G)
                                        Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                        Using fillBrush As New SolidBrush(fillRGBWColor)
                                            ' The 16×16 dot starts at half the width minus 8; for
                                            ' a 60-pixel image it spans 22 to 38. The vertical
                                            ' position also uses the width, so the dot is centred
                                            ' only on square images.
                                            graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                        End Using
                                    Else
                                        Using fillBrush As New SolidBrush(simulateFillColor)
                                            graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                                        End Using
                                        If isUVW Then
                                            Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                            ' The second simulated value becomes a grey level with
                                            ' R = G = B, so it must stay within 0–255, or
                                            ' Color.FromArgb throws.
                                            Using fillBrush As New SolidBrush(Color.FromArgb(simulateFillAnother, simulateFillAnother, simulateFillAnother))
                                                graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                            End Using
                                        End If
                                    End If
                                    Exit For
                                End If
                            Next
                        Else
                            ' With no pattern-view group selected, every object that has a
                            ' simulated colour gets the ellipse fill.
                            Dim attr As Integer = setupObjectAttr(setupCanvasObjects(i).itemId)
                            Dim isUVW As Boolean = (attr = 1 Or attr = 4)
                            If attr = 5 Then
                                Dim fillRGBWColor As Color = getColorFromLavel(getUmberColor, simulateFillColor.R)
                                Using fillBrush As New SolidBrush(fillRGBWColor)
                                    graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                                End Using

                                fillRGBWColor = getColorFromLavel(Color.White, simulateFillColor.G)
                                Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                Using fillBrush As New SolidBrush(fillRGBWColor)
                                    graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                End Using
                            Else
                                Using fillBrush As New SolidBrush(simulateFillColor)
                                    graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                                End Using
                                If isUVW Then
                                    Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                    Using fillBrush As New SolidBrush(Color.FromArgb(simulateFillAnother, simulateFillAnother, simulateFillAnother))
                                        graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                    End Using
                                End If
                            End If
                        End If
                    End If
                ElseIf mainMode = 4 Then
                    ' Mode 4 draws the same ellipses as mode 3, without the pattern-view filter,
                    ' using the colour resolved under EventControl's flag.
                    If EventControl.isSimulate Then
                        If simulateFillColor <> Nothing Then
                            Dim attr As Integer = setupObjectAttr(setupCanvasObjects(i).itemId)
                            Dim isUVW As Boolean = (attr = 1 Or attr = 4)
                            If attr = 5 Then
                                Dim fillRGBWColor As Color = getColorFromLavel(getUmberColor(), simulateFillColor.R)
                                Using fillBrush As New SolidBrush(fillRGBWColor)
                                    graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                                End Using

                                fillRGBWColor = getColorFromLavel(Color.White, simulateFillColor.G)
                                Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                Using fillBrush As New SolidBrush(fillRGBWColor)
                                    graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                End Using
                            Else
                                Using fillBrush As New SolidBrush(simulateFillColor)
                                    graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupCanvasObjects(i).itemId).Width, setupObjectImages(setupCanvasObjects(i).itemId).Height) ' 이미지 드로우
                                End Using
                                If isUVW Then
                                    Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                    Using fillBrush As New SolidBrush(Color.FromArgb(simulateFillAnother, simulateFillAnother, simulateFillAnother))
                                        graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                    End Using
                                End If
                            End If
                        End If
                    End If
                ElseIf mainMode = 5 Then
                    ' Mode 5 draws the same ellipses, using the colour resolved under
                    ' SmpteEventControl's flag.
                    If SmpteEventControl.isSimulate Then
                        If simulateFillColor <> Nothing Then
                            Dim attr As Integer = setupObjectAttr(setupCanvasObjects(i).itemId)
                            Dim isUVW As Boolean = (attr = 1 Or attr = 4)
                            If attr = 5 Then
                                Dim fillRGBWColor As Color = getColorFromLavel(getUmberColor(), simulateFillColor.R)
                                Using fillBrush As New SolidBrush(fillRGBWColor)
                                    graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height) ' 이미지 드로우
                                End Using

                                fillRGBWColor = getColorFromLavel(Color.White, simulateFillColor.G)
                                Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                Using fillBrush As New SolidBrush(fillRGBWColor)
                                    graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                End Using
                            Else
                                Using fillBrush As New SolidBrush(simulateFillColor)
                                    graphic.FillEllipse(fillBrush, 0, 0, setupObjectImages(setupCanvasObjects(i).itemId).Width, setupObjectImages(setupCanvasObjects(i).itemId).Height) ' 이미지 드로우
                                End Using
                                If isUVW Then
                                    Dim wid As Integer = setupObjectImages(setupObject.itemId).Width
                                    Using fillBrush As New SolidBrush(Color.FromArgb(simulateFillAnother, simulateFillAnother, simulateFillAnother))
                                        graphic.FillEllipse(fillBrush, (wid >> 1) - 8, (wid >> 1) - 8, 16, 16)
                                    End Using
                                End If
                            End If
                        End If
                    End If
                ElseIf mainMode = 6 Then
                    ' No RDM highlight is drawn while the third tab (index 2) is selected.
                    If RdmControl.RdmTabControl.SelectedIndex = 2 Then
                    Else
                        ' The selected DMX address is turned into a zero-based index, so address 1
                        ' matches addrIndex 0, and a returned 0 gives -1, which disables the
                        ' address match.
                        Dim selectIndex As Integer = RdmControl.getSelectFixtureDmxAddr() - 1
                        Dim selectChCnt As Integer = RdmControl.getSelectFixtureDmxAddrSize()

                        simulateFillColor = Nothing
                        If selectIndex >= 0 Then
                            ' An object matches the RDM selection only if both its start index and
                            ' its item's channel count agree, so two fixtures at the same address
                            ' with different channel counts are told apart.
                            If setupObject.addrIndex = selectIndex And setupObjectChannelNums(setupObject.itemId) = selectChCnt Then
                                simulateFillColor = Color.FromArgb(47, Color.Blue)
                            End If
                        End If
                        If simulateFillColor = Nothing Then
                            ' If nothing matched by address, the object last clicked on the RDM
                            ' canvas is highlighted instead.
                            If setupObject.arrayIndex = rdmCanvasClickObjectArrayIndex Then
                                simulateFillColor = Color.FromArgb(47, Color.Blue)
                            End If
                        End If
                        If simulateFillColor <> Nothing Then
                            Using fillBrush As New SolidBrush(simulateFillColor)
                                graphic.FillRectangle(fillBrush, 0, 0, setupObjectImages(setupObject.itemId).Width, setupObjectImages(setupObject.itemId).Height)
                            End Using
                        End If
                    End If
                End If

                ' The image is drawn last at local (0,0), so it covers the fill; the transform is
                ' then reset so the range rectangle and border below are drawn in raw canvas
                ' pixels.
                graphic.DrawImage(setupObjectImages(setupObject.itemId), New Point(0, 0))
                graphic.ResetTransform()
                setupObject = Nothing
            Next i
            ' The selection rectangle is drawn after all objects and is not scaled, because the
            ' transform was reset at the end of the loop.
            If fDrawRangeRect Then
                ' Normalising the two corners lets the drag go in any direction: corners (200,150)
                ' and (100,50) give a start of (100,50) and a size of 100×100.
                Dim startX As Integer = Math.Min(rangeRectPt_one.X, rangeRectPt_two.X)
                Dim startY As Integer = Math.Min(rangeRectPt_one.Y, rangeRectPt_two.Y)
                Dim width As Integer = Math.Max(rangeRectPt_one.X, rangeRectPt_two.X) - startX
                Dim height As Integer = Math.Max(rangeRectPt_one.Y, rangeRectPt_two.Y) - startY
                Using fillBrush As New SolidBrush(Color.FromArgb(47, Color.Blue))
                    graphic.FillRectangle(fillBrush, New Rectangle(startX, startY, width, height))
                End Using
            End If
            ' The border is drawn one pixel short of each edge because a 1-pixel pen covers
            ' width+1 pixels, which would put the right and bottom lines outside the canvas.
            graphic.DrawRectangle(Pens.Black, 0, 0, setupCanvas.Width - 1, setupCanvas.Height - 1)
        End SyncLock
    End Sub


    ''' <summary>
    ''' Each drag-over repaints the view so the floating item follows the cursor; loadComp keeps
    ''' this from running before the form has finished loading.
    ''' </summary>
    Private Sub SplitContainer1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SplitContainer1.DragOver
        If Me.loadComp Then
            Me.refreshView()
        End If
    End Sub

    Private Sub SetupLibraryItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim setupLibraryItem As SetupLibraryItem
        ' The mouse-down can come from the library item itself or from one of its child controls,
        ' in which case the item is the sender's parent.
        If TypeOf sender Is SetupLibraryItem Then
            setupLibraryItem = CType(sender, SetupLibraryItem)
        Else
            setupLibraryItem = sender.Parent
        End If

        ' The index is the text after the first underscore in the item's name minus one, so
        ' "item_3" gives 2. The string is converted implicitly and throws if it is not numeric;
        ' with no underscore, the whole name is used.
        setupLibraryItemGrabIndex = setupLibraryItem.Name.Substring(setupLibraryItem.Name.IndexOf("_"c) + 1) - 1
        setGrabItemParam(setupLibraryItemGrabIndex)
        ' The borders are set at MouseUp: a BorderStyle change while the button is down can
        ' recreate the item's window and lose the mouse capture, so the drop would never come.
    End Sub

    Private Sub SetupLibraryItems_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Private Sub SetupLibraryItems_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' -1 means nothing is grabbed, so plain mouse movement over the library does nothing.
        If setupLibraryItemGrabIndex = -1 Then
            Exit Sub
        End If
        ' The hand cursor is set only over the default cursor, so any other cursor already in
        ' effect is left alone.
        If Cursor.Current = Cursors.Default Then
            Cursor.Current = Cursors.Hand
        End If
        grabItemPanel.Visible = True
        grabItemPanel.BringToFront()
        ' The cursor position is converted to form client coordinates because grabItemPanel is
        ' positioned relative to the form.
        grabItemPanel.Location = Me.PointToClient(Cursor.Position)

        ' Refresh repaints the form and its children immediately rather than waiting for the next
        ' paint message, so the panel moves in step with the mouse.
        Me.Refresh()
    End Sub


End Class
