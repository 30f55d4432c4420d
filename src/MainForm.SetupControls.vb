' Drives the colour offset fields, background image controls, time pattern buttons and file
' history of the main form's setup screen. The colour offset fields, their preview panel and the
' offset dialog all read and write the first entry of rangeSetupObjects, so offset handlers assume
' a selection exists. Background alpha and size are kept in step between a spin box and a trackbar
' through shared setters, and the image is copied beside the saved project as setupBG. Time
' pattern buttons and the left and right buttons move one scroll position that is pushed to the
' main and every group timeline.
Imports System.IO
Imports System.Text
Imports System.IO.Ports
Imports System.Collections.Generic

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' フィクスチャパラメータのカラーオフセット設定部の表示設定
    ''' </summary>
    ''' <param name="type">表示タイプ</param>
    ''' <param name="col">オフセット色</param>
    ''' <param name="another">アナザー白</param>
    Private Sub setSetupObjectColorOffsetControl(ByVal type As Integer, ByVal col As Color, ByVal another As Integer)

        ' Labels are reset first because type 5 renames the first two fields, and that naming
        ' would otherwise stay on screen after switching to a fixture of another type.
        colorOffsetRLabel.Text = "R"
        colorOffsetGLabel.Text = "G"
        colorOffsetBLabel.Text = "B"
        colorOffsetWLabel.Text = "W"

        ' Each case enables only the fields that type uses and zeroes the rest. Type 3 and any
        ' value outside 0, 1, 2, 4 and 5 fall to Case Else, which greys out the whole panel and
        ' returns before it is re-enabled. Setting Value raises ValueChanged when the number
        ' differs, so the handlers below write each field back into the first selected object as
        ' it is assigned. For types 0 and 5 the zeroed W field can therefore set
        ' colorOffsetAnother to 0.
        Select Case type
            Case 0
                ColorOffsetRedNumericUpDown.Enabled = True
                ColorOffsetGreenNumericUpDown.Enabled = True
                ColorOffsetBlueNumericUpDown.Enabled = True
                ColorOffsetWhiteNumericUpDown.Enabled = False

                ColorOffsetRedNumericUpDown.Value = col.R
                ColorOffsetGreenNumericUpDown.Value = col.G
                ColorOffsetBlueNumericUpDown.Value = col.B
                ColorOffsetWhiteNumericUpDown.Value = 0
            Case 1
                ColorOffsetRedNumericUpDown.Enabled = True
                ColorOffsetGreenNumericUpDown.Enabled = True
                ColorOffsetBlueNumericUpDown.Enabled = True
                ColorOffsetWhiteNumericUpDown.Enabled = True

                ColorOffsetRedNumericUpDown.Value = col.R
                ColorOffsetGreenNumericUpDown.Value = col.G
                ColorOffsetBlueNumericUpDown.Value = col.B
                ColorOffsetWhiteNumericUpDown.Value = another
            Case 2
                ColorOffsetRedNumericUpDown.Enabled = False
                ColorOffsetGreenNumericUpDown.Enabled = False
                ColorOffsetBlueNumericUpDown.Enabled = False
                ColorOffsetWhiteNumericUpDown.Enabled = True

                ColorOffsetRedNumericUpDown.Value = 0
                ColorOffsetGreenNumericUpDown.Value = 0
                ColorOffsetBlueNumericUpDown.Value = 0
                ColorOffsetWhiteNumericUpDown.Value = another
            Case 4
                ColorOffsetRedNumericUpDown.Enabled = True
                ColorOffsetGreenNumericUpDown.Enabled = True
                ColorOffsetBlueNumericUpDown.Enabled = False
                ColorOffsetWhiteNumericUpDown.Enabled = True

                ColorOffsetRedNumericUpDown.Value = col.R
                ColorOffsetGreenNumericUpDown.Value = col.G
                ColorOffsetBlueNumericUpDown.Value = 0
                ColorOffsetWhiteNumericUpDown.Value = another
            Case 5
                ColorOffsetRedNumericUpDown.Enabled = True
                ColorOffsetGreenNumericUpDown.Enabled = True
                ColorOffsetBlueNumericUpDown.Enabled = False
                ColorOffsetWhiteNumericUpDown.Enabled = False

                ColorOffsetRedNumericUpDown.Value = col.R
                ColorOffsetGreenNumericUpDown.Value = col.G
                ColorOffsetBlueNumericUpDown.Value = 0
                ColorOffsetWhiteNumericUpDown.Value = 0
                ' Only this type relabels the fields. The paint handler also treats these two
                ' channels separately, using R for a scaled background and G for the centre
                ' square.
                colorOffsetRLabel.Text = "U"
                colorOffsetGLabel.Text = "W"
            Case Else
                disableColorOffsetControl()
                Return
        End Select

        ' Reached only by the listed types, since Case Else returns early.
        colorOffsetPanel.Enabled = True
    End Sub

    ''' <summary>
    ''' フィクスチャパラメータのカラーオフセット設定部の無効化
    ''' </summary>
    Private Sub disableColorOffsetControl()

        ' Only the Enabled state changes and the field values are kept, so no ValueChanged handler
        ' runs here.
        ColorOffsetRedNumericUpDown.Enabled = False
        ColorOffsetGreenNumericUpDown.Enabled = False
        ColorOffsetBlueNumericUpDown.Enabled = False
        ColorOffsetWhiteNumericUpDown.Enabled = False
        colorOffsetPanel.Enabled = False
    End Sub

    Private Sub ColorOffsetRedNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorOffsetRedNumericUpDown.ValueChanged
        ' The whole RGB offset is rebuilt from all three fields, so each field's handler gives the
        ' same result. The Decimal values are converted implicitly, and Color.FromArgb needs each
        ' one within 0 to 255. Only the first selected object is written, even when several are
        ' selected.
        rangeSetupObjects(0).colorOffset = Color.FromArgb(ColorOffsetRedNumericUpDown.Value, ColorOffsetGreenNumericUpDown.Value, ColorOffsetBlueNumericUpDown.Value)


        ' Refresh repaints at once, so the preview follows every step of the spin box.
        colorOffsetPanel.Refresh()
    End Sub

    Private Sub ColorOffsetGreenNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorOffsetGreenNumericUpDown.ValueChanged
        rangeSetupObjects(0).colorOffset = Color.FromArgb(ColorOffsetRedNumericUpDown.Value, ColorOffsetGreenNumericUpDown.Value, ColorOffsetBlueNumericUpDown.Value)

        colorOffsetPanel.Refresh()
    End Sub

    Private Sub ColorOffsetBlueNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorOffsetBlueNumericUpDown.ValueChanged
        rangeSetupObjects(0).colorOffset = Color.FromArgb(ColorOffsetRedNumericUpDown.Value, ColorOffsetGreenNumericUpDown.Value, ColorOffsetBlueNumericUpDown.Value)

        colorOffsetPanel.Refresh()
    End Sub

    Private Sub ColorOffsetWhiteNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorOffsetWhiteNumericUpDown.ValueChanged
        ' The W value is stored apart from the RGB colour, in colorOffsetAnother, which the paint
        ' handler shows as the centre square.
        rangeSetupObjects(0).colorOffsetAnother = ColorOffsetWhiteNumericUpDown.Value

        colorOffsetPanel.Refresh()
    End Sub

    Private Sub colorOffsetPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles colorOffsetPanel.Paint

        Dim gr As Graphics = e.Graphics
        Dim selectFlag As Boolean

        selectFlag = False
        ' With nothing selected, selectFlag stays False and the panel is painted plain black
        ' instead.
        If rangeSetupObjects.Count > 0 Then

            Dim rect As Rectangle
            ' The attribute of the first selected object chooses the preview style, using the same
            ' type codes as setSetupObjectColorOffsetControl.
            Dim type As Integer = setupObjectAttr(rangeSetupObjects(0).itemId)
            If type = 5 Then

                Dim w As Integer = rangeSetupObjects(0).colorOffset.R
                ' The background is the R value scaled by three fixed ratios, each rounded to an
                ' Integer. R = 255 gives (170, 122, 64), and R = 100 gives (67, 48, 25).
                Dim r As Integer = 0.6666666666666666 * w
                Dim g As Integer = 0.47843137254901963 * w
                Dim b As Integer = 0.25098039215686274 * w
                Using br As New SolidBrush(Color.FromArgb(r, g, b))
                    gr.FillRectangle(br, gr.VisibleClipBounds)
                End Using
                ' A 10 x 10 square centred on the panel shows G as a grey level. On a 60 x 40
                ' panel it covers x 25 to 34 and y 15 to 24.
                rect = New Rectangle((colorOffsetPanel.Width >> 1) - 5, (colorOffsetPanel.Height >> 1) - 5, 10, 10)
                Using br As New SolidBrush(Color.FromArgb(CType(rangeSetupObjects(0).colorOffset.G, Integer), CType(rangeSetupObjects(0).colorOffset.G, Integer), CType(rangeSetupObjects(0).colorOffset.G, Integer)))
                    gr.FillRectangle(br, rect)
                End Using
                ' DrawRectangle extends one pixel past the given width and height, so subtracting
                ' 1 keeps the outline on the filled square.
                gr.DrawRectangle(Pens.Black, CType(rect.X, Integer), CType(rect.Y, Integer), CType(rect.Width - 1, Integer), CType(rect.Height - 1, Integer))
            Else
                Using br As New SolidBrush(rangeSetupObjects(0).colorOffset)
                    gr.FillRectangle(br, gr.VisibleClipBounds)
                End Using
            End If

            ' The same minus one puts the frame on the panel's last pixel row and column.
            gr.DrawRectangle(Pens.Black, 0, 0, CType(colorOffsetPanel.Width - 1, Integer), CType(colorOffsetPanel.Height - 1, Integer))
            ' setSetupObjectColorOffsetControl enables the W field only for types 1, 2 and 4. That
            ' means this square never covers the type 5 centre square, whose W field is disabled.
            If ColorOffsetWhiteNumericUpDown.Enabled Then
                rect = New Rectangle((colorOffsetPanel.Width >> 1) - 5, (colorOffsetPanel.Height >> 1) - 5, 10, 10)
                Using br As New SolidBrush(Color.FromArgb(CType(rangeSetupObjects(0).colorOffsetAnother, Integer), CType(rangeSetupObjects(0).colorOffsetAnother, Integer), CType(rangeSetupObjects(0).colorOffsetAnother, Integer)))
                    gr.FillRectangle(br, rect)
                End Using
                gr.DrawRectangle(Pens.Black, CType(rect.X, Integer), CType(rect.Y, Integer), CType(rect.Width - 1, Integer), CType(rect.Height - 1, Integer))
            End If
            selectFlag = True
        End If

        If Not selectFlag Then
            gr.FillRectangle(Brushes.Black, gr.VisibleClipBounds)
            gr.DrawRectangle(Pens.Black, 0, 0, CType(colorOffsetPanel.Width - 1, Integer), CType(colorOffsetPanel.Height - 1, Integer))
        End If
    End Sub

    Private Sub setupCanvasContextMenuStrip_SetSelectObjectColorOffset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles setupCanvasContextMenuStrip_SetSelectObjectColorOffset.Click

        Dim undo As New UnRedoObject
        Dim wd As New SetupObjectOffsetWindow
        Dim index As Integer
        Dim orgColor, newColor As Color

        Try

            wd.setMainForm(Me)
            ' The dialog starts from the first selected object's offset, but its result is applied
            ' to every selected object.
            wd.setColorOffset(rangeSetupObjects(0).colorOffset)

            If wd.ShowDialog() = DialogResult.OK Then
                undo.controlType = MAIN_UNREDO_CTRL_TYPE.FIXTURE_COLOR_OFFSET
                ' For each object, the undo record gets the object itself plus three parameters in
                ' this order: its index in setupCanvasObjects, the old colour as ARGB and the new
                ' colour as ARGB. parameterBuffer therefore holds three entries for each entry in
                ' objectBuffer.
                For index = 0 To rangeSetupObjects.Count - 1
                    orgColor = rangeSetupObjects(index).colorOffset
                    newColor = wd.getColor
                    undo.objectBuffer.Add(rangeSetupObjects(index))
                    rangeSetupObjects(index).colorOffset = wd.getColor
                    undo.parameterBuffer.Add(setupCanvasObjects.IndexOf(rangeSetupObjects(index)))
                    undo.parameterBuffer.Add(orgColor.ToArgb)
                    undo.parameterBuffer.Add(newColor.ToArgb)
                Next
                ' The undo step is registered only after OK. Cancelling changes no object and adds
                ' nothing to the undo history.
                addUndoObject(undo)
                ' The panel's fields show the new offset, or its next edit would write the old one back.
                If rangeSetupObjects.Count = 1 Then
                    setSetupObjectColorOffsetControl(setupObjectAttr(rangeSetupObjects(0).itemId), rangeSetupObjects(0).colorOffset, rangeSetupObjects(0).colorOffsetAnother)
                End If
            End If
        Finally
            ' The dialog is disposed in Finally, so it is released even if applying the offset
            ' throws.
            If Not wd Is Nothing Then
                wd.Dispose()
            End If
        End Try

    End Sub

    Private Sub setupCanvasContextMenuStrip_Opened(ByVal sender As Object, ByVal e As System.EventArgs) Handles setupCanvasContextMenuStrip.Opened
        ' The colour offset window starts from the first selected fixture.
        setupCanvasContextMenuStrip_SetSelectObjectColorOffset.Enabled = rangeSetupObjects.Count > 0
    End Sub

    Private Sub fixtureSimulateClearButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        sendClearFixtureSimulate()
        startFixtureSimulate()

    End Sub

    ''' <summary>
    ''' ユーザーカラーはグループタイプごとにあるので、ユーザーカラーのあるタイプごとに置換元と置換先を選ぶ。
    ''' 全タイプを選び終えてから、全パターンのそのタイプのグループで置換元を参照するオブジェクトを置換先に付け替える。
    ''' 途中でキャンセルすると何も変えない。
    ''' </summary>
    Private Sub ToolStripMenuItem_Function_ReplaceUserEffect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Function_ReplaceUserEffect.Click
        ' Holds one triple per group type that has user colours, in group type order. For example,
        ' {2, 0, 3} moves type 2 references from entry 0 to entry 3.
        Dim replaceList As New List(Of Integer())   '{グループタイプ, 置換元, 置換先}

        ' Types with an empty list get no window. If no type has any user colour, the list stays
        ' empty and the message below is shown.
        For type As Integer = 0 To userEffectList.Count - 1
            If userEffectList(type).Count = 0 Then Continue For
            Using window As New ReplaceUserEffectWindow
                window.StartPosition = FormStartPosition.CenterParent
                ' The title takes its group name from GroupTypeNameTables at type + 1, one
                ' position past the userEffectList index.
                window.Text &= " [" & GroupTypeNameTables(type + 1) & "]"
                window.setComboBoxItems(userEffectList(type))
                ' Exit Sub inside Using still disposes the open window.
                If window.ShowDialog() <> DialogResult.OK Then Exit Sub
                replaceList.Add(New Integer() {type, window.getBaseIndex(), window.getToIndex()})
            End Using
        Next
        If replaceList.Count = 0 Then
            showOkDialog("", "ユーザーカラーが作成されていません。")
            Exit Sub
        End If

        For Each r As Integer() In replaceList
            ' When source and target are the same entry, that type is skipped entirely, including
            ' the updateUserColor calls below.
            If r(1) = r(2) Then Continue For
            Dim list As List(Of Object) = userEffectList(r(0))
            For patternIdx As Integer = 0 To programTimeLineListBase.Count - 1
                For lineIdx As Integer = 0 To programTimeLineListBase(patternIdx).Count - 1
                    ' lineIdx also indexes groupList, so the lines of every pattern are matched to
                    ' groupList by position. Only lines whose group has the type being replaced
                    ' are touched.
                    If groupList(lineIdx).groupType <> r(0) Then Continue For
                    For Each colorObj As Object In programTimeLineListBase(patternIdx)(lineIdx).colorObjectList
                        ' colorObj is an Object, so the member accesses below are late bound. They
                        ' must exist on whatever kind getEffectType reports.
                        Select Case getEffectType(colorObj)
                            Case EFFECT_TYPE.USER_SIMPLE
                                ' A simple user effect holds its own copy of the colour. For that
                                ' reason BaseColor and Another are copied from the target entry
                                ' along with the index.
                                If colorObj.UserEffectIndex = r(1) Then
                                    colorObj.UserEffectIndex = r(2)
                                    colorObj.BaseColor = list(r(2)).BaseColor
                                    colorObj.Another = list(r(2)).Another
                                End If
                            Case EFFECT_TYPE.COLOR_FLASH, EFFECT_TYPE.RANDOM
                                If colorObj.UserColorFlag = r(1) Then colorObj.UserColorFlag = r(2)
                                ' updateUserColor runs for every object of these kinds in a
                                ' matching line, whether or not its reference changed.
                                colorObj.updateUserColor(list)
                            Case EFFECT_TYPE.RAINBOW, EFFECT_TYPE.CHASE
                                ' These kinds hold several references, and every slot equal to the
                                ' source index is remapped.
                                For i As Integer = 0 To colorObj.UserColorFlags.Count - 1
                                    If colorObj.UserColorFlags(i) = r(1) Then colorObj.UserColorFlags(i) = r(2)
                                Next
                                colorObj.updateUserColor(list)
                            Case EFFECT_TYPE.WAVE
                                If colorObj.MoveColorUserColor = r(1) Then colorObj.MoveColorUserColor = r(2)
                                If colorObj.AfterColorUserColor = r(1) Then colorObj.AfterColorUserColor = r(2)
                                colorObj.updateUserColor(list)
                        End Select
                    Next
                Next
            Next
        Next
        ' All timelines are redrawn once, after every replacement has been applied.
        refreshAllTimeline()
    End Sub

    Private Sub ToolStripMenuItem_File_LoadSetupBg_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' A filePath equal to "無題" marks a project with no saved file, as the message states.
        ' Loading needs a saved file because the image is copied into that file's folder.
        If filePath = "無題" Then
            Common.showOkDialog("", "プロジェクトファイルが作成されていません。プロジェクトファイル作成後に読み込みを行って下さい。")
            Return
        Else
            If Not setupBgImage Is Nothing Then
                If Common.showOkCancelDialog("", "既に背景画像が読み込まれています。新たに選択しますか？") = DialogResult.Cancel Then
                    Return
                End If
            End If
        End If
        Using openFileDialog1 As New OpenFileDialog()
            With openFileDialog1
                .CheckFileExists = True
                .Filter = "jpgファイル|*.jpg;*.jpeg|bmpファイル|*.bmp|pngファイル|*.png"
                .Multiselect = False
                ' The dialog result is not checked. A cancelled dialog leaves FileName empty,
                ' which the next test treats as no selection.
                .ShowDialog()

                If .FileName = "" Then
                    Return
                End If

                ' Any failure in loading the image or copying it lands in the Catch and is
                ' reported with the same not-an-image message.
                Try
                    setupBgImage = Nothing
                    setupBgImage = Bitmap.FromFile(.FileName)
                    If filePath <> "無題" Then
                        ' The project folder is everything before the last backslash of filePath;
                        ' for example, D:\a\b.dat gives D:\a.
                        Dim dir As String = filePath.Substring(0, filePath.LastIndexOf("\"c))
                        ' An existing copy is deleted first, because File.Copy without the
                        ' overwrite flag throws when the target exists.
                        If System.IO.File.Exists(dir + "\setupBG") Then
                            System.IO.File.Delete(dir + "\setupBG")
                        End If
                        System.IO.File.Copy(.FileName, dir + "\setupBG")
                    End If
                    ' Alpha is reset to full opacity in the field only; the alpha spin box and
                    ' trackbar are not moved.
                    setupBgImageAlpha = 1.0
                Catch ex As Exception
                    Common.showOkDialog("", "選択されたファイルは画像ファイルではありません。")
                    Return
                End Try

                Common.showOkDialog("", "セットアップ背景画像の読み込みが完了しました。")
                setupCanvas.Refresh()
            End With

        End Using
    End Sub

    Private Sub BgImageTrackBar_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TemplateAlphaTrackBar.Scroll
        ' The trackbar works in tenths, so position 7 gives 0.7. The setter writes the value back
        ' into both controls. The spin box handler may run once with the same number, and a
        ' trackbar value set in code raises no Scroll, so the calls stop there.
        setSetupBgImageAlpha(TemplateAlphaTrackBar.Value / 10.0)
        setupCanvas.Refresh()
    End Sub

    Private Sub SetupScaleTrackBar_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetupScaleTrackBar.Scroll
        ' The trackbar position indexes setupScaleTable, and the canvas is sized from a fixed 3000
        ' x 2000 base. A scale of 0.5 gives 1500 x 1000.
        setupDrawingScale = setupScaleTable(SetupScaleTrackBar.Value)

        setupCanvas.Size = New Size(CType(3000 * setupDrawingScale, Integer), CType(2000 * setupDrawingScale, Integer))

        setupCanvas.Refresh()
    End Sub

    Private Sub TimePatternButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TimePatternButton_0.CheckedChanged, TimePatternButton_1.CheckedChanged, TimePatternButton_2.CheckedChanged, TimePatternButton_3.CheckedChanged, TimePatternButton_4.CheckedChanged, TimePatternButton_5.CheckedChanged, TimePatternButton_6.CheckedChanged, TimePatternButton_7.CheckedChanged, TimePatternButton_8.CheckedChanged, TimePatternButton_9.CheckedChanged, TimePatternButton_10.CheckedChanged, TimePatternButton_11.CheckedChanged

        Dim buttonName As String = CType(sender, RadioButton).Name
        ' The pattern id is the number after the underscore in the button name, e.g.
        ' TimePatternButton_3 gives 3, so buttons must keep that naming.
        Dim id As Integer = buttonName.Split("_")(1)
        Dim startTime As Integer = viewMainProgramTimeLine.getCircleStartTime()

        Dim nextTime As Integer = Common.getCircleTime(id, time_punc)

        ' CheckedChanged is raised for the button losing its check as well as for the one gaining
        ' it. Any button whose circle time already equals the current one is ignored here.
        If viewMainProgramTimeLine.getCircleTime <> nextTime Then

            ' TimePatternが変わりました
            activeTimePatternButtonName = CType(sender, RadioButton).Name
            viewMainProgramTimeLine.setCircleTime(nextTime)
            ' The width value is one 360th of the circle time; a circle time of 3600 gives 10.
            viewMainProgramTimeLine.setMs_width(nextTime / 360.0)
            viewMainProgramTimeLine.setSimulateMagnification(simulateMagnification)

            ' One scroll step is a quarter of the circle time. With timeline_end 60000 and a
            ' circle time of 4000, Maximum is 56000 / 1000 = 56.
            graphHScrollBar.Maximum = (timeline_end - nextTime) / (nextTime / 4.0)

            ' The previous start time is converted into steps of the new size, so the view stays
            ' near the same moment. For example, start 10000 at circle time 4000 gives step 10,
            ' and the result is clamped to Maximum on the next line.
            Dim next_startId As Integer = startTime / (nextTime / 4.0)

            graphHScrollBar.Value = If(graphHScrollBar.Maximum < next_startId, graphHScrollBar.Maximum, next_startId)
            graphHScrollBar.SmallChange = 1
            ' With LargeChange 1 the user can scroll right up to Maximum, because the highest
            ' value a scroll bar reaches by user input is Maximum - LargeChange + 1.
            graphHScrollBar.LargeChange = 1
            graphHScrollBar.Refresh()

            ' The main view gets the clamped position first, and then each group timeline gets the
            ' same circle time, width, position and magnification.
            viewMainProgramTimeLine.setGraphScrollBarValue(graphHScrollBar.Value, graphHScrollBar.Maximum)

            For index As Integer = 0 To groupProgramTimeLineList.Count - 1
                With groupProgramTimeLineList(index)
                    .setCircleTime(Common.getCircleTime(id, time_punc))
                    .setMs_width(nextTime / 360.0)
                    .setGraphScrollBarValue(graphHScrollBar.Value, graphHScrollBar.Maximum)
                    .setSimulateMagnification(simulateMagnification)
                End With
            Next
            refreshView()
        End If
    End Sub

    Public Sub sendViaBulkTransfer(ByVal dat() As Byte, len As Integer)
        myWinUsbDevice.SendViaBulkTransfer(dat, len)
    End Sub

    Public Sub sendVendorRequest(ByVal bRequest As Byte, ByVal wValue As UInt16, ByVal wIndex As UInt16, Optional ByVal wLength As UInt16 = 0)
        myWinUsbDevice.Do_Control_VendorRequest(bRequest, wValue, wIndex, wLength)
    End Sub

    ''' <summary>
    ''' dataStage is ByRef, so the callee can hand back a replaced array as well as fill the one it
    ''' is given. wLength defaults to 0, as in sendVendorRequest.
    ''' </summary>
    Public Sub sendReadTransfer(ByRef dataStage As Byte(), ByVal bRequest As Byte, ByVal wValue As UInt16, ByVal wIndex As UInt16, Optional ByVal wLength As UInt16 = 0)
        myWinUsbDevice.Do_Control_Read_Transfer(dataStage, bRequest, wValue, wIndex, wLength)
    End Sub

    Private Sub templatePanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles templatePanel.Paint
        Dim g As Graphics = e.Graphics

        ' The outline starts 9 pixels down and is Height - 10 tall, so its bottom edge lands on
        ' the last pixel row: 9 + (Height - 10) = Height - 1.
        g.DrawRectangle(Pens.Black, 0, 9, CType(templatePanel.Width - 1, Integer), CType(templatePanel.Height - 10, Integer))

    End Sub

    Private Sub ViewGridCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ViewGridCheckBox.CheckedChanged

        refreshView()

    End Sub

    Private Sub TemplateParamLockCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TemplateParamLockCheckBox.CheckedChanged
        switchTemplateControlState()
    End Sub

    Private Sub switchTemplateControlState()
        ' enb is True here, so the first block enables every template control and the If always
        ' runs. The lock checkbox then disables only the alpha and size controls, leaving load,
        ' delete, view, move and the lock itself usable.
        Dim enb As Boolean = True
        Dim enb2 As Boolean = Not TemplateParamLockCheckBox.Checked

        TemplateLoadButton.Enabled = enb
        TemplateDeleteButton.Enabled = enb
        TemplateViewButton.Enabled = enb
        TemplateMoveCheckBox.Enabled = enb

        TemplateAlphaLabel.Enabled = enb
        TemplateAlphaNumericUpDown.Enabled = enb
        TemplateAlphaTrackBar.Enabled = enb

        TemplateSizeLabel.Enabled = enb
        TemplateSizeNumericUpDown.Enabled = enb
        TemplateSizeTrackBar.Enabled = enb

        TemplateParamLockCheckBox.Enabled = enb

        If enb Then
            TemplateAlphaLabel.Enabled = enb2
            TemplateAlphaNumericUpDown.Enabled = enb2
            TemplateAlphaTrackBar.Enabled = enb2

            TemplateSizeLabel.Enabled = enb2
            TemplateSizeNumericUpDown.Enabled = enb2
            TemplateSizeTrackBar.Enabled = enb2
        End If
    End Sub

    Private Sub TemplateAlphaNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TemplateAlphaNumericUpDown.ValueChanged
        ' The Decimal converts to Double implicitly. The setter mirrors it into the trackbar at
        ' ten times the value, so 0.5 moves the trackbar to 5.
        setSetupBgImageAlpha(TemplateAlphaNumericUpDown.Value)
        setupCanvas.Refresh()
    End Sub

    Private Sub TemplateSizeNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TemplateSizeNumericUpDown.ValueChanged
        ' Size uses the same tenths scheme as alpha, with the spin box and trackbar shared through
        ' setSetupBgImageSize.
        setSetupBgImageSize(TemplateSizeNumericUpDown.Value)
        setupCanvas.Refresh()
    End Sub

    Private Sub TemplateSizeTrackBar_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles TemplateSizeTrackBar.Scroll
        ' The trackbar position becomes tenths here too, e.g. 15 gives a size of 1.5.
        setSetupBgImageSize(TemplateSizeTrackBar.Value / 10.0)
        setupCanvas.Refresh()
    End Sub

    Private Sub TemplateLoadButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TemplateLoadButton.Click
        If filePath = "無題" Then
            Common.showOkDialog("", "プロジェクトファイルが作成されていません。プロジェクトファイル作成後に読み込みを行って下さい。")
            Return
        Else
            If Not setupBgImage Is Nothing Then
                If Common.showOkCancelDialog("", "既に背景画像が読み込まれています。新たに選択しますか？") = DialogResult.Cancel Then
                    Return
                End If
            End If
        End If

        Using openFileDialog1 As New OpenFileDialog()
            With openFileDialog1
                .CheckFileExists = True
                .Filter = "jpgファイル|*.jpg;*.jpeg|bmpファイル|*.bmp|pngファイル|*.png"
                .Multiselect = False
                .ShowDialog()

                If .FileName = "" Then
                    Return
                End If

                Try
                    ' The old image is disposed before the new one is loaded. If the new load
                    ' fails, the field is left Nothing and the previous image is not restored.
                    If Not setupBgImage Is Nothing Then
                        setupBgImage.Dispose()
                    End If
                    setupBgImage = Nothing
                    setupBgImage = Bitmap.FromFile(.FileName)
                    ' The limit matches the 3000 x 2000 base size of the setup canvas. An
                    ' oversized image is rejected before any copy is made, and by then the earlier
                    ' image is already gone.
                    If setupBgImage.Width > 3000 Or setupBgImage.Height > 2000 Then
                        Common.showOkDialog("", "選択された画像は設定可能サイズを超えています。")
                        setupBgImage.Dispose()
                        setupBgImage = Nothing
                        Return
                    End If

                    If filePath <> "無題" Then
                        Dim dir As String = filePath.Substring(0, filePath.LastIndexOf("\"c))
                        If System.IO.File.Exists(dir + "\setupBG") Then
                            System.IO.File.Delete(dir + "\setupBG")
                        End If
                        System.IO.File.Copy(.FileName, dir + "\setupBG")
                    End If

                Catch ex As Exception
                    Common.showOkDialog("", "選択されたファイルは画像ファイルではありません。")
                    Return
                End Try

                Common.showOkDialog("", "セットアップ背景画像の読み込みが完了しました。")
                setupCanvas.Refresh()
            End With
        End Using
    End Sub

    Private Sub TemplateDeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TemplateDeleteButton.Click

        If setupBgImage Is Nothing Then
            Common.showOkDialog("", "背景画像が読み込まれていません。")
            Return
        End If

        ' The copy beside the project file is removed only after confirmation. File.Delete does
        ' not throw when that file is already missing.
        Dim dir As String = filePath.Substring(0, filePath.LastIndexOf("\"c))
        If Common.showOkCancelDialog("", "背景画像を削除します。" + vbCrLf + "よろしいですか？") = DialogResult.OK Then
            System.IO.File.Delete(dir + "\setupBG")
            If setupBgImage IsNot Nothing Then setupBgImage.Dispose()
            setupBgImage = Nothing
        End If
        ' The canvas is repainted whether or not the user confirmed.
        setupCanvas.Refresh()

    End Sub

    Private Sub setSetupBgImageAlpha(ByVal num As Double)
        ' The value must lie inside the spin box's range or the assignment throws. The trackbar
        ' takes ten times the value, rounded to an Integer.
        TemplateAlphaNumericUpDown.Value = num
        TemplateAlphaTrackBar.Value = num * 10
        setupBgImageAlpha = num
    End Sub

    Private Sub setSetupBgImageSize(ByVal num As Double)
        TemplateSizeNumericUpDown.Value = num
        TemplateSizeTrackBar.Value = num * 10
        setupBgImageSize = num
    End Sub

    Private Sub setSetupScale(ByVal num As Double)
        setupDrawingScale = num
        ' num must be an exact element of setupScaleTable, because Array.IndexOf compares for
        ' equality and returns -1 when nothing matches. Unlike the scroll handler, this does not
        ' resize the canvas.
        SetupScaleTrackBar.Value = Array.IndexOf(setupScaleTable, setupDrawingScale)
    End Sub

    Private Sub updateFileHistoryDropDownList()
        ' The menu is rebuilt in fileHistory order, so each item's position equals its index in
        ' fileHistory; HistoryItem_Click relies on that match.
        ToolStripMenuItem_File_History.DropDownItems.Clear()

        For index As Integer = 0 To fileHistory.Count - 1
            Dim item As ToolStripItem = ToolStripMenuItem_File_History.DropDownItems.Add(fileHistory(index))
            AddHandler item.Click, AddressOf HistoryItem_Click
        Next
    End Sub

    Private Sub HistoryItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim menuItem As ToolStripItem = CType(sender, ToolStripItem)

        ' A missing file is removed from the history and the menu is rebuilt, without asking to
        ' discard the current project.
        If Not File.Exists(fileHistory(ToolStripMenuItem_File_History.DropDownItems.IndexOf(menuItem))) Then
            Common.showOkDialog("", "選択したファイルが見つかりませんでした。" + vbCrLf + "履歴から削除します。")
            removeFileHistoryList(ToolStripMenuItem_File_History.DropDownItems.IndexOf(menuItem))
            updateFileHistoryDropDownList()
            Return
        Else
            If Common.showOkCancelDialog("", "現在編集中のデータはクリアされます。" + vbCrLf + "よろしいですか?") = DialogResult.Cancel Then
                Return
            End If
        End If

        ' The current project is cleared before reading. A failed read therefore leaves an empty
        ' project marked as unsaved, not the previous one.
        clearProjectData()

        filePath = fileHistory(ToolStripMenuItem_File_History.DropDownItems.IndexOf(menuItem))
        ' readFile fills byteBuffer, which analyzeProjectData then parses. A False result and an
        ' exception both end in the same error path.
        readFile(filePath, -1)
        Try
            If Not analyzeProjectData(byteBuffer.toArray()) Then
                filePath = "無題"
                updateFormTitle()
                Common.showOkDialog("エラー", "ファイルの読み込みに失敗しました。")
                Return
            End If
        Catch ex As Exception
            filePath = "無題"
            updateFormTitle()
            Common.showOkDialog("エラー", "ファイルの読み込みに失敗しました。")
            Return
        End Try

        updateFormTitle()

        ' Only a successful load reaches the history, where the path moves to the front.
        addFileHistoryList(filePath)
        refreshView()
        Common.showOkDialog("", "ファイルの読み込みが完了しました。")

    End Sub

    Public Sub writeString(ByVal br As BinaryWriter, ByVal str As String)
        ' A string is stored as a 4-byte little-endian length followed by its UTF-8 bytes, so
        ' "abc" takes 7 bytes; readString reads this layout back.
        Dim byteArray As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(str)
        br.Write(byteArray.Length)
        br.Write(byteArray)
    End Sub

    Public Function readString(ByVal dat As Byte(), ByRef cnt As Integer) As Object
        ' cnt is the read position and is advanced past both the length and the text, so
        ' consecutive calls walk through one buffer. Starting at 0 with "abc" stored, it ends at
        ' 7. The String is returned as Object.
        Dim len As Integer = BitConverter.ToInt32(dat, cnt)
        cnt += 4

        Dim str As String = System.Text.UTF8Encoding.UTF8.GetString(dat, cnt, len)
        cnt += len
        Return str
    End Function

    ''' <summary>
    ''' The history works most recent first and holds at most 5 entries. A path already in the list
    ''' moves to the front instead of being added twice, whichever separator it is written with
    ''' (Open gives "\" throughout; New and Save as keep the system's in the desktop folder).
    ''' </summary>
    Private Sub addFileHistoryList(ByVal path As String)
        Dim dat As New List(Of Byte)
        Dim index As Integer
        ' Entries are compared with the system separator replaced by a backslash. The stored entry
        ' takes the new spelling.
        Dim find As Integer = fileHistory.FindIndex(Function(h) h.Replace(IO.Path.DirectorySeparatorChar, "\"c) = path.Replace(IO.Path.DirectorySeparatorChar, "\"c))
        If find >= 0 Then
            fileHistory.RemoveAt(find)
            fileHistory.Insert(0, path)
        Else
            ' Adding a sixth distinct path drops the oldest: [A, B, C, D, E] plus F gives [F, A,
            ' B, C, D]. Adding C instead gives [C, A, B, D, E].
            If fileHistory.Count >= 5 Then
                fileHistory.RemoveAt(fileHistory.Count - 1)
            End If
            fileHistory.Insert(0, path)
        End If
        updateFileHistoryDropDownList()

        ' 履歴ファイル書き出し
        openBinaryFile(Common.GetAppPath() + "\" + fileHistoryFile, FileMode.Create)
        ' The history file is one count byte followed by each path in writeString layout. With at
        ' most 5 entries, the count fits in that byte. FileMode.Create rewrites the file from
        ' scratch each time.
        binaryWriter.Write(CType(fileHistory.Count, Byte))
        For index = 0 To fileHistory.Count - 1
            writeString(binaryWriter, fileHistory(index))
        Next
        closeBinaryFile()
    End Sub

    Private Sub removeFileHistoryList(ByVal index As Integer)
        ' index is the position shared by the menu and fileHistory. The file is then rewritten in
        ' the same layout that addFileHistoryList uses.
        fileHistory.RemoveAt(index)

        ' 履歴ファイル書き出し
        openBinaryFile(Common.GetAppPath() + "\" + fileHistoryFile, FileMode.Create)
        binaryWriter.Write(CType(fileHistory.Count, Byte))
        For idx As Integer = 0 To fileHistory.Count - 1
            writeString(binaryWriter, fileHistory(idx))
        Next
        closeBinaryFile()
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub leftTimeMoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles leftTimeMoveButton.Click

        ' Each scroll step is a quarter of the circle time, so 4 steps move one full circle.
        ' Values of 4 or below go to 0; for example, 3 gives 0 and 5 gives 1.
        If graphHScrollBar.Value > 4 Then
            graphHScrollBar.Value -= 4
        Else
            graphHScrollBar.Value = 0
        End If

        ' Setting Value in code raises no Scroll, so the new position is pushed to the timelines
        ' explicitly.
        updateTimelineTimeView(graphHScrollBar.Value, graphHScrollBar.Maximum)
        refreshView()

    End Sub

    Private Sub rightTimeMoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rightTimeMoveButton.Click

        ' Near the end the value clamps to Maximum; with Maximum 56, a value of 53 becomes 56.
        If graphHScrollBar.Value < graphHScrollBar.Maximum - 4 Then
            graphHScrollBar.Value += 4
        Else
            graphHScrollBar.Value = graphHScrollBar.Maximum
        End If

        updateTimelineTimeView(graphHScrollBar.Value, graphHScrollBar.Maximum)
        refreshView()

    End Sub

    Private Sub ToolStripMenuItem_Setting_GraphShape_Ellipse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Setting_GraphShape_Ellipse.Click
        ToolStripMenuItem_Setting_GraphShape_Ellipse.Checked = True
        ToolStripMenuItem_Setting_GraphShape_TrueCircle.Checked = False

        ' Shape 1 is the ellipse and 0 is the true circle. The value goes to both event controls,
        ' and the timeline layout uses it to choose each timeline's height.
        drawGraphShape = 1
        Me.EventControl.setDrawGraphShape(drawGraphShape)
        SmpteEventControl.setDrawGraphShape(drawGraphShape)

        ' The group timelines are laid out first. updatePanelSize then runs for the main view and
        ' once more for each group timeline.
        updateProgramTimeLineListSize()

        viewMainProgramTimeLine.updatePanelSize()

        For index As Integer = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(index).updatePanelSize()
        Next

        refreshView()
    End Sub

    Private Sub ToolStripMenuItem_Setting_GraphShape_TrueCircle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Setting_GraphShape_TrueCircle.Click
        ToolStripMenuItem_Setting_GraphShape_Ellipse.Checked = False
        ToolStripMenuItem_Setting_GraphShape_TrueCircle.Checked = True

        drawGraphShape = 0
        Me.EventControl.setDrawGraphShape(drawGraphShape)
        SmpteEventControl.setDrawGraphShape(drawGraphShape)

        updateProgramTimeLineListSize()

        viewMainProgramTimeLine.updatePanelSize()

        For index As Integer = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(index).updatePanelSize()
        Next

        refreshView()
    End Sub

    Private Sub updateProgramTimeLineListSize()
        Dim paddingX As Integer = 0
        Dim paddingY As Integer = 0

        Dim canvasHeight As Integer = 0
        Dim posX As Integer = 0
        Dim posY As Integer = 0


        ' Timelines are placed three per row, each one canvas width / 3.2 wide. An ellipse is that
        ' width / 1.5 high, and a circle is as high as it is wide. On a 960-pixel canvas each is
        ' 300 wide and 200 or 300 high.
        For index As Integer = 0 To groupProgramTimeLineList.Count - 1
            paddingX += If(posX = 0, 0, 10)
            groupProgramTimeLineList(index).updateContentsDrawFlag()
            If drawGraphShape = 1 Then
                groupProgramTimeLineList(index).Size = New Size(CType(programTimeLineCanvas.Width / 3.2, Integer), CType(programTimeLineCanvas.Width / 3.2 / 1.5, Integer))
            Else
                groupProgramTimeLineList(index).Size = New Size(CType(programTimeLineCanvas.Width / 3.2, Integer), CType(programTimeLineCanvas.Width / 3.2, Integer))
            End If
            ' The position is column and row times the timeline's own size, plus 10 pixels for
            ' each gap. With 300 x 200 ellipses, the fifth timeline (row 1, column 1) lands at
            ' (310, 210).
            groupProgramTimeLineList(index).Location = New Point((groupProgramTimeLineList(index).Width * posX) + paddingX, (groupProgramTimeLineList(index).Height * posY) + paddingY)
            groupProgramTimeLineList(index).updatePanelSize()
            groupProgramTimeLineList(index).refreshView()
            posX += 1
            ' Finishing a row adds its height plus a 10-pixel gap to canvasHeight and restarts the
            ' column padding.
            If posX >= 3 Then
                posX = 0
                posY += 1
                canvasHeight += groupProgramTimeLineList(index).Size.Height + 10
                paddingX = 0
                paddingY += 10
            End If
        Next

        ' A partly filled last row, or a single short row, adds one more row height. Four ellipses
        ' 200 high give 210 + 210 = 420, exactly three give 210, and no timelines give 0.
        If (canvasHeight = 0 Or (posX Mod 3 <> 0)) AndAlso (groupProgramTimeLineList.Count > 0) Then
            canvasHeight += groupProgramTimeLineList(0).Size.Height + 10
        End If

        ' Only the height changes; the canvas keeps the width that the sizes above were taken
        ' from.
        programTimeLineCanvas.Size = New Size(programTimeLineCanvas.Width, canvasHeight)

    End Sub

    Public Sub updateTimelineTimeView(ByVal setNum As Integer, ByVal max As Integer)
        ' The same scroll value and maximum go to the main view and to every group timeline, so
        ' all views show the same time window.
        viewMainProgramTimeLine.setGraphScrollBarValue(setNum, max)
        For index As Integer = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(index).setGraphScrollBarValue(setNum, max)
        Next
    End Sub

    Private Sub TemplateViewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TemplateViewButton.Click
        ' The caption follows the toggled flag, and refreshView repaints with the new setting.
        fTemplateView = Not fTemplateView
        If fTemplateView Then
            TemplateViewButton.Text = "非表示"
        Else
            TemplateViewButton.Text = "表示"
        End If
        refreshView()
    End Sub

    Public Sub initFixtureSimulateParam()
        ' The three lists are rebuilt in parallel with setupCanvasObjects, one entry per object,
        ' starting at group -1, black and 0. They can then be indexed by the same position as the
        ' canvas objects.
        fixtureNowSimulateGroupList.Clear()
        fixtureSimulateFillColorList.Clear()
        fixtureSimulateFillColorAnotherList.Clear()
        For i As Integer = 0 To setupCanvasObjects.Count - 1
            fixtureNowSimulateGroupList.Add(-1)
            fixtureSimulateFillColorList.Add(Color.Black)
            fixtureSimulateFillColorAnotherList.Add(0)
        Next
    End Sub

    Private Sub ToolStripMenuItem_Communication_LanSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Communication_LanSetting.Click
        Using window As New LanSettingWindow
            ' The window opens with the current address, and connectSettingIP changes only when
            ' the user confirms with OK.
            window.setIpAddress(connectSettingIP)
            If window.ShowDialog() = DialogResult.OK Then
                connectSettingIP = window.getIpAddress()
            End If
        End Using
    End Sub

End Class
