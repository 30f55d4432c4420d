''' <summary>
''' Shows one random-effect object's properties in a two-column grid (labels and values) and writes
''' edits back to that object. setParam stores the main form and timeline-setting view.
''' setObjectProperty then stores the object, its list and its index, and rebuilds fourteen fixed
''' rows, hiding colour rows by palette type. CellEnter and DoubleClick record the selected row and
''' column, and CellEnter picks an input mode; the key filter and the end-edit handler both read
''' that shared state. A committed edit is checked, applied, recorded as an undo entry, re-sorted
''' and refreshed. Double-clicking the swatch row instead opens user-colour or palette dialogs that
''' set the colour and its undo entry.
''' </summary>
Public Class RandomEffectPropertyControl
    ''' <summary>
    ''' Row labels in grid order: the index here is the grid row index, since rows are added in this
    ''' order and every other method addresses them by number. CellPainting also redraws a selected
    ''' label cell's text from this table.
    ''' </summary>
    Private CELL_STR_TABLE() As String = {"オブジェクト", "スタート", "レンジ", "エンド", "モード", "フィクスチャ数", "移動速度", "フェードイン", "フェードアウト", _
                                              "カラー", "カラー R", "カラー G", "カラー B", "カラー"}
    ''' <summary>
    ''' Fixed text shown read-only in row 0.
    ''' </summary>
    Private Const OBJECT_TYPE_NAME As String = "ランダムエフェクト"
    Private img As Image
    ''' <summary>
    ''' Set by setParam; supplies the time punctuation, the palette windows, the palette history and
    ''' view refresh, so setParam must run before any other call.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Set by setParam; holds the user effect list, the timeline length, the undo stack and the
    ''' editing flag that EditingControlShowing sets and end-edit clears.
    ''' </summary>
    Private settingView As ProgramTimeLineSetting
    ''' <summary>
    ''' The object shown, set by setObjectProperty; the end-edit and double-click handlers change
    ''' its fields in place.
    ''' </summary>
    Private viewObject As RandomEffect
    Private programList As ProgramTimeLine
    ''' <summary>
    ''' Index given to setObjectProperty; it is passed to checkColorObjectTimeIntersects and written
    ''' as the first undo parameter before the end-edit handler replaces it with the post-sort
    ''' index.
    ''' </summary>
    Private viewObjectId As Integer
    ''' <summary>
    ''' Current cell position, set by CellEnter and again by DoubleClick from the selected cells;
    ''' the end-edit handler reads it to know which property was edited.
    ''' </summary>
    Private selectColumn As Integer
    Private selectRow As Integer
    ''' <summary>
    ''' Parsing and key-filter mode chosen from the row: 0 time code, 1 integer, 3 mode combo box, 4
    ''' one-decimal number.
    ''' </summary>
    Private inputMode As Integer

    ''' <summary>
    ''' Nothing is set up on load; the grid stays empty until setObjectProperty is called.
    ''' </summary>
    Private Sub RandomEffectPropertyControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Must be called before setObjectProperty, which formats times with main.time_punc.
    ''' </summary>
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        main = _main
        settingView = setting
    End Sub

    ''' <summary>
    ''' Only empties the grid; the stored object, list and index keep their values, so CellPainting
    ''' still finds programList set.
    ''' </summary>
    Public Sub clearObjectProperty()
        Me.DataGridView.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds all rows from scratch on every call, which is why the colour dialogs call it again
    ''' after changing the object. It also stores the object, list and index that the event handlers
    ''' later edit.
    ''' </summary>
    Public Sub setObjectProperty(ByVal obj As RandomEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)
        ' Row template: element 0 takes the label, element 1 an empty value filled in further
        ' down.
        Dim param(2) As String
        Dim view As Boolean
        Dim row As Integer
        Dim type As Integer
        Dim firsIndex As Integer
        Dim view_str As String
        Dim dateGrid As DataGridView

        ' Saved before Rows.Clear so the scroll position can be restored once the rows are back.
        firsIndex = Me.DataGridView.FirstDisplayedScrollingRowIndex
        viewObject = obj
        viewObjectId = index
        programList = list
        ' Palette type from the list's group type; it decides which colour rows show and how rows
        ' 10 to 13 are filled.
        type = getPaletteType(programList.groupType)

        dateGrid = Me.DataGridView
        dateGrid.Rows.Clear()
        ' Adds rows 0 to 8 in table order; view is set True on each pass, so every one is added
        ' and row numbers match table indexes.
        For row = 0 To 8
            view = True
            view_str = CELL_STR_TABLE(row)
            If view Then
                param(0) = view_str
                param(1) = ""
                dateGrid.Rows.Add(param)
            End If
        Next row

        ' Rows 9 to 13 are added one by one, keeping the same one-to-one mapping between table
        ' index and row index.
        view_str = CELL_STR_TABLE(9)
        param(0) = view_str
        param(1) = ""
        dateGrid.Rows.Add(param)

        view_str = CELL_STR_TABLE(10)
        param(0) = view_str
        param(1) = ""
        dateGrid.Rows.Add(param)

        view_str = CELL_STR_TABLE(11)
        param(0) = view_str
        param(1) = ""
        dateGrid.Rows.Add(param)

        view_str = CELL_STR_TABLE(12)
        param(0) = view_str
        param(1) = ""
        dateGrid.Rows.Add(param)

        view_str = CELL_STR_TABLE(13)
        ' When the list has an anotherType, row 13's label gets a space and the first character of
        ' PrimaryColorName for that type.
        If programList.anotherType <> -1 Then view_str += " " + PrimaryColorName(programList.anotherType).Substring(0, 1)
        param(0) = view_str
        param(1) = ""
        dateGrid.Rows.Add(param)

        ' The swatch row cannot be typed into; its colour changes only through the double-click
        ' dialogs.
        dateGrid.Rows(9).Cells(1).ReadOnly = True

        ' Type 0 hides all four channel rows. Type 2 hides only row 12. Any other type hides row
        ' 13 unless groupType is 1; type 4 later also hides rows 12 and 13. For example, type 1
        ' with groupType 1 shows rows 10 to 13.
        If type = 0 Then
            dateGrid.Rows(10).Visible = False
            dateGrid.Rows(11).Visible = False
            dateGrid.Rows(12).Visible = False
            dateGrid.Rows(13).Visible = False
        ElseIf type = 2 Then
            dateGrid.Rows(12).Visible = False
        ElseIf programList.groupType <> 1 Then
            dateGrid.Rows(13).Visible = False
        End If

        '①オブジェクト
        dateGrid.Rows(0).Cells(1).Value = OBJECT_TYPE_NAME
        ' Row 0 holds fixed text and is never editable.
        dateGrid.Rows(0).Cells(1).ReadOnly = True
        '②スタート
        dateGrid.Rows(1).Cells(1).Value = timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
        '③レンジ
        dateGrid.Rows(2).Cells(1).Value = timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)

        '④エンド
        dateGrid.Rows(3).Cells(1).Value = timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
        ' Fixture count is shown as stored; speed and fades are shown with one decimal ("N1"),
        ' matching what the end-edit handler writes back.
        dateGrid.Rows(5).Cells(1).Value = viewObject.FixtureNum
        dateGrid.Rows(6).Cells(1).Value = viewObject.MoveSpeed.ToString("N1")
        dateGrid.Rows(7).Cells(1).Value = viewObject.FadeIn.ToString("N1")
        dateGrid.Rows(8).Cells(1).Value = viewObject.FadeOut.ToString("N1")

        ' Type 1 shows R, G and B, plus Another only for groupType 1. Type 2 shows R, G and
        ' Another, with 0 in the hidden B row. Type 4 relabels rows 10 and 11 and shows R and G
        ' there as levels. Type 0 leaves these rows empty.
        If type = 1 Then
            dateGrid.Rows(10).Cells(1).Value = obj.BaseColor.R
            dateGrid.Rows(11).Cells(1).Value = obj.BaseColor.G
            dateGrid.Rows(12).Cells(1).Value = obj.BaseColor.B
            If programList.groupType = 1 Then
                dateGrid.Rows(13).Cells(1).Value = obj.Another
            End If
        ElseIf type = 2 Then
            dateGrid.Rows(10).Cells(1).Value = obj.BaseColor.R
            dateGrid.Rows(11).Cells(1).Value = obj.BaseColor.G
            dateGrid.Rows(12).Cells(1).Value = 0
            dateGrid.Rows(13).Cells(1).Value = obj.Another
        ElseIf type = 4 Then
            dateGrid.Rows(10).Cells(0).Value = "Umber"
            dateGrid.Rows(10).Cells(1).Value = obj.BaseColor.R
            dateGrid.Rows(11).Cells(0).Value = "White"
            dateGrid.Rows(11).Cells(1).Value = obj.BaseColor.G

            dateGrid.Rows(12).Cells(1).Value = 0
            dateGrid.Rows(12).Visible = False
            dateGrid.Rows(13).Visible = False
        End If

        ' Row 4's value cell is replaced with a two-item combo box on every rebuild. Mode 0
        ' selects the first item and any other mode the second; the end-edit handler maps the
        ' first item back to 0 and anything else to 1.
        Me.DataGridView.Item(1, 4) = New DataGridViewComboBoxCell()
        Me.DataGridView.Item(1, 4).ReadOnly = False
        CType(Me.DataGridView.Item(1, 4), DataGridViewComboBoxCell).Items.Add("カラー")
        CType(Me.DataGridView.Item(1, 4), DataGridViewComboBoxCell).Items.Add("ランダム")
        CType(Me.DataGridView.Item(1, 4), DataGridViewComboBoxCell).Value = If(obj.Mode = 0, "カラー", "ランダム")
        dateGrid = Nothing

        ' Restores the saved scroll row only when it is above 0 and below the last row index. With
        ' 14 rows, saved indexes 1 through 12 are restored; 0 needs no restore.
        If firsIndex > 0 And firsIndex < Me.DataGridView.Rows.Count - 1 Then
            Me.DataGridView.FirstDisplayedScrollingRowIndex = firsIndex
        End If
    End Sub

    ''' <summary>
    ''' Maps the entered row to an input mode. Rows 5 and 10 to 13 take integers, 6 to 8 take
    ''' decimals, and 4 is the mode combo box. Rows 0 to 3 and 9 fall to time-code mode 0, although
    ''' rows 0 and 9 are read-only.
    ''' </summary>
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex
        Select Case selectRow
            Case 5, 10, 11, 12, 13
                inputMode = 1
            Case 6, 7, 8
                inputMode = 4
            Case 4
                inputMode = 3
            Case Else
                inputMode = 0
        End Select
    End Sub

    ''' <summary>
    ''' Paints row 9's value cell as a colour swatch. Other cells are filled with row stripes
    ''' counted over visible rows only, so hidden colour rows don't break the alternation. The
    ''' selected value cell is left to default painting, so its selection highlight still shows.
    ''' </summary>
    Private Sub DataGridView_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim g As Graphics = e.Graphics
        Dim selectFlag As Boolean = False
        Dim backColor As Boolean = False
        Dim colorVal As Color
        Dim col As Integer
        Dim rgbStr As String
        Dim cellbrush As SolidBrush
        Dim drawIndex As Integer
        Dim row As Integer
        Dim rowvisibleCount As Integer
        Dim same_color As Boolean
        ' Created on each paint and disposed on both the early return and the normal end.
        Dim st_font As Font = New System.Drawing.Font("MS UI Gothic", 9)
        Dim palletType As Integer
        Dim dataGrid As DataGridView

        dataGrid = Me.DataGridView
        ' Before setObjectProperty has run, painting falls through to the grid's default.
        If programList Is Nothing Then
            st_font.Dispose()
            Return
        End If

        palletType = getPaletteType(programList.groupType)

        ' Skips header cells (index -1) and any pass that does not paint the background.
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso (e.PaintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            If (e.ColumnIndex = 0) Then
                ' Marks a selected label cell so it is painted with its stripe colour instead of
                ' the selection colour.
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = DataGridViewPaintParts.SelectionBackground AndAlso (e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected Then
                    selectFlag = True
                End If
            Else
                ' Swatch base colour: palette type 4 uses getColorFromLavel on the umber colour
                ' with R as the level; every other type uses BaseColor as is.
                If e.RowIndex = 9 Then
                    If palletType = 4 Then
                        colorVal = getColorFromLavel(getUmberColor(), viewObject.BaseColor.R)
                    Else
                        colorVal = viewObject.BaseColor
                    End If
                    backColor = True
                End If
                If backColor Then
                    Using swatchBrush As New SolidBrush(colorVal)
                        ' The swatch is drawn 2 pixels short of the cell in each direction, with a
                        ' white outline over the same rectangle.
                        g.FillRectangle(swatchBrush, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    End Using
                    g.DrawRectangle(System.Drawing.Pens.White, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    ' A 10x10 square is centred in the swatch. Its left edge is X + Width>>1 - 5,
                    ' so a 100-pixel-wide cell gets a square spanning X+45 to X+55. Type 4 fills
                    ' it with the white level from G.
                    If palletType = 4 Then
                        colorVal = getColorFromLavel(System.Drawing.Color.White, viewObject.BaseColor.G)

                        Using innerBrush As New SolidBrush(colorVal)
                            g.FillRectangle(innerBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(System.Drawing.Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    ElseIf palletType = 1 And programList.anotherType <> -1 Or palletType = 2 Then
                        Using anotherBrush As New SolidBrush(getAnotherColor(programList.anotherType, viewObject.Another))
                            g.FillRectangle(anotherBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(System.Drawing.Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    End If

                    ' When the object uses a user effect, its name is drawn top-centred. The text
                    ' colour is ToBackColor of colorVal, which is the white level for type 4 and
                    ' the outer swatch colour otherwise.
                    If viewObject.UserColorFlag <> -1 Then
                        rgbStr = settingView.userEffectList(viewObject.UserColorFlag).EffectName
                        cellbrush = New System.Drawing.SolidBrush(ToBackColor(colorVal))
                        drawStringTopCenter(g, st_font, cellbrush, rgbStr, e.CellBounds.X + e.CellBounds.Width / 2, e.CellBounds.Y + 5)
                        cellbrush.Dispose()
                    End If

                    ' Paints borders and content but not the background, so the swatch stays
                    ' underneath; Handled stops the default paint from covering it.
                    Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                    e.Paint(e.ClipBounds, paintParts)
                    e.Handled = True
                End If
            End If

            ' Counts visible rows from 0 up to this row inclusive, and an even count takes the
            ' alternating colour. With row 12 hidden, row 11 counts 12 (alternating) and row 13
            ' counts 13 (default), so the stripe continues across the gap.
            If Not backColor Then
                rowvisibleCount = 0
                For drawIndex = 0 To e.RowIndex
                    If dataGrid.Rows.Item(drawIndex).Visible Then
                        rowvisibleCount += 1
                    End If
                Next

                ' A selected label cell gets its stripe colour, and its label is redrawn from the
                ' table at offset (1, 4). Content foreground is left out of the default paint so
                ' the label is not drawn twice.
                If selectFlag Then
                    If rowvisibleCount Mod 2 = 0 Then
                        Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    Else
                        Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    End If

                    g.DrawString(CELL_STR_TABLE(e.RowIndex), Me.DataGridView.DefaultCellStyle.Font, Brushes.Black, New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))
                    Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                    paintParts = paintParts And Not DataGridViewPaintParts.ContentForeground
                    e.Paint(e.ClipBounds, paintParts)
                    e.Handled = True
                Else
                    ' Every value cell except the first selected one is painted with its stripe
                    ' colour. That selected cell is not handled, so the grid paints it with
                    ' selection colours.
                    same_color = True
                    If Me.DataGridView.SelectedCells.Count > 0 Then
                        If ((Me.DataGridView.SelectedCells(0).RowIndex = e.RowIndex) And (Me.DataGridView.SelectedCells(0).ColumnIndex = e.ColumnIndex)) Then
                            same_color = False
                        End If
                    End If
                    If same_color Then
                        If rowvisibleCount Mod 2 = 0 Then
                            Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                                g.FillRectangle(br, e.CellBounds)
                            End Using
                        Else
                            Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                                g.FillRectangle(br, e.CellBounds)
                            End Using
                        End If
                        Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                        e.Paint(e.ClipBounds, paintParts)
                        e.Handled = True
                    End If
                End If
            End If
        End If
        ' Reached on every path after programList is set, including the swatch and stripe paths
        ' that set Handled.
        st_font.Dispose()
    End Sub

    ''' <summary>
    ''' Runs at end of edit. It clears the editing flag and records the old value as text and as an
    ''' undo value, then reads and checks the new text. On any failure it puts the old value back
    ''' and returns without touching the object or the undo stack. On success it applies the value,
    ''' finishes the undo entry with a snapshot of the loop lists, re-sorts, and refreshes all
    ''' views.
    ''' </summary>
    Private Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        Dim result As Integer
        Dim str As String
        Dim sa() As String
        Dim strbld1 As New List(Of String)
        Dim timecode As String = ""
        Dim str_timecode As String = ""
        Dim error_flag As Boolean = False
        Dim vals As Single
        Dim updateBuff As UnRedoObject = New UnRedoObject

        ' Clears the flag that EditingControlShowing set when a text cell began editing.
        settingView.fInputpropertyCtrl = False

        If selectColumn >= 0 AndAlso selectRow >= 0 Then
            ' str_timecode takes the current value as text; it becomes the undo entry's old value
            ' and is what a rejected edit restores. Time rows use "H:m:s:f" here rather than the
            ' "H:m:s:x" display form.
            If selectRow = 1 Then
                str_timecode = timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 2 Then
                str_timecode = timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 3 Then
                str_timecode = timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 5 Then
                str_timecode = viewObject.FixtureNum
            ElseIf selectRow = 6 Then
                str_timecode = viewObject.MoveSpeed.ToString("N1")
            ElseIf selectRow = 7 Then
                str_timecode = viewObject.FadeIn.ToString("N1")
            ElseIf selectRow = 8 Then
                str_timecode = viewObject.FadeOut.ToString("N1")
            ElseIf selectRow = 10 Then
                str_timecode = viewObject.BaseColor.R
            ElseIf selectRow = 11 Then
                str_timecode = viewObject.BaseColor.G
            ElseIf selectRow = 12 Then
                str_timecode = viewObject.BaseColor.B
            ElseIf selectRow = 13 Then
                str_timecode = viewObject.Another
            ElseIf selectRow = 4 Then
                str_timecode = viewObject.Mode
            End If

            ' Undo parameters, in order: object index (replaced after sorting), row, old value, 0.
            ' Then come the new value and 0, then the loop-list snapshot.
            updateBuff.controlType = 3
            updateBuff.objectBuffer.Add(viewObject)
            updateBuff.parameterBuffer.Add(viewObjectId)
            updateBuff.parameterBuffer.Add(selectRow)
            ' Old value encoding: modes 1 and 3 parse the text as an integer, mode 0 converts the
            ' time code with timeCodeStringToInteger.
            Select Case inputMode
                Case 1, 3
                    updateBuff.parameterBuffer.Add(Integer.Parse(str_timecode))
                Case 4
                    ' Speed and fades go into the undo entry as the Single's bits, so undo and
                    ' redo give the value back exact.
                    updateBuff.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(Single.Parse(str_timecode)), 0))
                Case 0
                    updateBuff.parameterBuffer.Add(timeCodeStringToInteger(str_timecode, main.time_punc))
            End Select
            updateBuff.parameterBuffer.Add(0)

            ' Commits the editing control's text to the cell before it is read.
            DataGridView.UpdateCellValue(selectColumn, selectRow)
            Try
                ' A DBNull cell becomes Nothing; any other value is cast to String.
                str = If(IsDBNull(DataGridView.Rows(selectRow).Cells(selectColumn).Value), Nothing, CType(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String))
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If str = "" Then str = Nothing : DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing
                ' Empty input jumps past all checks to the error path, which restores the old
                ' value.
                If str Is Nothing Then
                    error_flag = True
                    GoTo endpoint
                End If

                ' The normalised time code is split on ':' and then on '.', and exactly four parts
                ' are required. If timecode is "00:01:02.10", that gives 00, 01, 02 and 10, so it
                ' passes; "01:02" gives two parts and fails.
                If inputMode = 0 Then
                    timecode = analyzeStringToTimeCode(str, main.time_punc)
                    sa = timecode.Trim.Split(":"c)
                    For row = 0 To sa.Length - 1 Step 1
                        If sa(row).IndexOf("."c) = -1 Then
                            strbld1.Add(sa(row))
                        Else
                            Dim str_dot_array() As String = sa(row).Split("."c)
                            For col = 0 To str_dot_array.Length - 1
                                strbld1.Add(str_dot_array(col))
                            Next
                        End If
                    Next
                    ' A malformed time code restores the old value in display form and returns
                    ' directly, so no undo entry is pushed.
                    If strbld1.Count <> 4 Then
                        showOkDialog("エラー", "入力されたデータが不正です。")
                        Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = timeCodeIntegerToString(timeCodeStringToInteger(str_timecode, main.time_punc), main.time_punc, "H:m:s:x", False)
                        DataGridView.UpdateCellValue(selectColumn, selectRow)
                        Return
                    End If
                    ' A new start, together with the current duration, must not overlap another
                    ' object in the list and must end within timeline_len.
                    If selectRow = 1 Then
                        If programList.checkColorObjectTimeIntersects(timeCodeStringToInteger(timecode, main.time_punc), timeCodeStringToInteger(timecode, main.time_punc) + viewObject.Duration, viewObjectId) Then
                            showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                            error_flag = True
                        ElseIf timeCodeStringToInteger(timecode, main.time_punc) + viewObject.Duration > settingView.timeline_len Then
                            showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                            error_flag = True
                        End If

                    ElseIf selectRow = 2 Then
                        If programList.checkColorObjectTimeIntersects(viewObject.StartTime, viewObject.StartTime + timeCodeStringToInteger(timecode, main.time_punc), viewObjectId) Then
                            showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                            error_flag = True
                        ElseIf timeCodeStringToInteger(timecode, main.time_punc) + viewObject.StartTime > settingView.timeline_len Then
                            showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                            error_flag = True
                        ElseIf timeCodeStringToInteger(timecode, main.time_punc) = 0 Then
                            showOkDialog("", "入力されたデータが不正です。")
                            error_flag = True
                        End If
                    ElseIf selectRow = 3 Then
                        If programList.checkColorObjectTimeIntersects(timeCodeStringToInteger(timecode, main.time_punc) - viewObject.Duration, timeCodeStringToInteger(timecode, main.time_punc), viewObjectId) Then
                            showOkDialog("", "指定された時間には既にデータが存在します。")
                            error_flag = True
                        ElseIf timeCodeStringToInteger(timecode, main.time_punc) > settingView.timeline_len Then
                            showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                            error_flag = True
                        ElseIf timeCodeStringToInteger(timecode, main.time_punc) - viewObject.Duration < 0 Then
                            showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                            error_flag = True
                        End If
                    End If
                ElseIf inputMode = 1 Then
                    ' Fixture count must be 1 to 300. CInt on text too large for Integer throws
                    ' OverflowException, which is caught below and treated as bad input.
                    If selectRow = 5 Then
                        result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                        If result <= 0 Or result > 300 Then
                            showOkDialog("エラー", "フィクスチャ数は1～" + CType(300, String) + "で設定して下さい。")
                            error_flag = True
                        End If
                    ElseIf selectRow = 10 Then
                        ' Colour channel and Another rows all take 0 to 255; rows 10 to 13 repeat
                        ' the same check.
                        result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                        If result < 0 Or result > 255 Then
                            showOkDialog("エラー", "入力された値が規定値外です。")
                            error_flag = True
                        End If
                    ElseIf selectRow = 11 Then
                        result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                        If result < 0 Or result > 255 Then
                            showOkDialog("エラー", "入力された値が規定値外です。")
                            error_flag = True
                        End If
                    ElseIf selectRow = 12 Then
                        result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                        If result < 0 Or result > 255 Then
                            showOkDialog("エラー", "入力された値が規定値外です。")
                            error_flag = True
                        End If
                    ElseIf selectRow = 13 Then
                        result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                        If result < 0 Or result > 255 Then
                            showOkDialog("エラー", "入力された値が規定値外です。")
                            error_flag = True
                        End If
                    End If

                ElseIf inputMode = 4 Then
                    ' Speed and fades must parse as Single and lie in 0 to 100.0. "12.5" passes
                    ' and "100.1" is refused with a message; text that fails to parse, such as
                    ' "1.2.", is refused without one.
                    If selectRow = 6 Then
                        If Single.TryParse(CType(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), vals) Then
                            If vals < 0 Or vals > 100.0 Then
                                showOkDialog("エラー", "移動速度は100.0以下で入力して下さい。")
                                error_flag = True
                            End If
                        Else
                            error_flag = True
                        End If
                    ElseIf selectRow = 7 Then
                        If Single.TryParse(CType(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), vals) Then
                            If vals < 0 Or vals > 100.0 Then
                                showOkDialog("エラー", "フェードインは100.0以下で入力して下さい。")
                                error_flag = True
                            End If
                        Else
                            error_flag = True
                        End If
                    ElseIf selectRow = 8 Then
                        If Single.TryParse(CType(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), vals) Then
                            If vals < 0 Or vals > 100.0 Then
                                showOkDialog("エラー", "フェードアウトは100.0以下で入力して下さい。")
                                error_flag = True
                            End If
                        Else
                            error_flag = True
                        End If
                    End If
                End If
            Catch ex As OverflowException
                showOkDialog("", "入力されたデータが不正です。")
                error_flag = True
            End Try
' Reached by fall-through or by the GoTo for empty input.
endpoint:

            If error_flag Then
                ' Time rows get the old value back in display form; other rows get the old text
                ' unchanged.
                If inputMode = 0 Then
                    Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = timeCodeIntegerToString(timeCodeStringToInteger(str_timecode, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = str_timecode
                End If
                DataGridView.UpdateCellValue(selectColumn, selectRow)
                Return
            End If
            ' A start change keeps the duration and moves the end: start 100 with duration 50
            ' gives end 150. Both rows are redrawn in display form.
            If selectRow = 1 Then
                timecode = analyzeStringToTimeCode(CType(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), main.time_punc)
                viewObject.StartTime = timeCodeStringToInteger(timecode, main.time_punc)
                viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                Me.DataGridView.Rows(1).Cells(selectColumn).Value = timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                Me.DataGridView.Rows(3).Cells(selectColumn).Value = timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                updateBuff.parameterBuffer.Add(viewObject.StartTime)
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 2 Then
                timecode = analyzeStringToTimeCode(CType(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), main.time_punc)
                result = timeCodeStringToInteger(timecode, main.time_punc) - viewObject.Duration
                viewObject.Duration = timeCodeStringToInteger(timecode, main.time_punc)
                viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                Me.DataGridView.Rows(2).Cells(selectColumn).Value = timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
                Me.DataGridView.Rows(3).Cells(selectColumn).Value = timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                updateBuff.parameterBuffer.Add(viewObject.Duration)
                updateBuff.parameterBuffer.Add(0)

            ElseIf selectRow = 3 Then
                ' An end change keeps the duration and moves the start back: end 300 with duration
                ' 50 gives start 250.
                timecode = analyzeStringToTimeCode(CType(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), main.time_punc)
                result = timeCodeStringToInteger(timecode, main.time_punc) - viewObject.EndTime
                viewObject.EndTime = timeCodeStringToInteger(timecode, main.time_punc)
                viewObject.StartTime = viewObject.EndTime - viewObject.Duration
                Me.DataGridView.Rows(3).Cells(selectColumn).Value = timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                Me.DataGridView.Rows(1).Cells(selectColumn).Value = timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                updateBuff.parameterBuffer.Add(viewObject.EndTime)
                updateBuff.parameterBuffer.Add(0)

            ElseIf selectRow = 5 Then
                viewObject.FixtureNum = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = viewObject.FixtureNum
                updateBuff.parameterBuffer.Add(viewObject.FixtureNum)
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 6 Then
                viewObject.MoveSpeed = CSng(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = viewObject.MoveSpeed.ToString("N1")
                updateBuff.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(viewObject.MoveSpeed), 0))
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 7 Then
                viewObject.FadeIn = CSng(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = viewObject.FadeIn.ToString("N1")
                updateBuff.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(viewObject.FadeIn), 0))
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 8 Then
                viewObject.FadeOut = CSng(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = viewObject.FadeOut.ToString("N1")
                updateBuff.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(viewObject.FadeOut), 0))
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 10 Then
                result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                viewObject.BaseColor = Color.FromArgb(result, CInt(viewObject.BaseColor.G), CInt(viewObject.BaseColor.B))
                viewObject.UserColorFlag = -1
                Me.DataGridView.Rows(10).Cells(selectColumn).Value = result
                DataGridView.Refresh()
                updateBuff.parameterBuffer.Add(result)
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 11 Then
                result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                viewObject.BaseColor = Color.FromArgb(CInt(viewObject.BaseColor.R), result, CInt(viewObject.BaseColor.B))
                viewObject.UserColorFlag = -1
                Me.DataGridView.Rows(11).Cells(selectColumn).Value = result
                DataGridView.Refresh()
                updateBuff.parameterBuffer.Add(result)
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 12 Then
                result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                viewObject.BaseColor = Color.FromArgb(CInt(viewObject.BaseColor.R), CInt(viewObject.BaseColor.G), result)
                viewObject.UserColorFlag = -1
                Me.DataGridView.Rows(12).Cells(selectColumn).Value = result
                DataGridView.Refresh()
                updateBuff.parameterBuffer.Add(result)
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 13 Then
                result = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                viewObject.Another = result
                viewObject.UserColorFlag = -1
                Me.DataGridView.Rows(13).Cells(selectColumn).Value = result
                DataGridView.Refresh()
                updateBuff.parameterBuffer.Add(result)
                updateBuff.parameterBuffer.Add(0)
            ElseIf selectRow = 4 Then
                viewObject.Mode = If(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = "カラー", 0, 1)
                updateBuff.parameterBuffer.Add(viewObject.Mode)
                updateBuff.parameterBuffer.Add(0)
            End If
            ' Loop-list snapshot: the number of lists, then each list's count followed by its
            ' items. Lists [3, 5] and [7] give 2, 2, 3, 5, 1, 7.
            updateBuff.parameterBuffer.Add(programList.colorLoopList.Count)
            For col = 0 To programList.colorLoopList.Count - 1
                updateBuff.parameterBuffer.Add(programList.colorLoopList(col).Count)
                For row = 0 To programList.colorLoopList(col).Count - 1
                    updateBuff.parameterBuffer.Add(programList.colorLoopList(col).Item(row))
                Next
            Next

            ' After sorting, parameter 0 is overwritten with the object's index in
            ' colorObjectList, so the undo entry points at where the object now sits.
            programList.fSort = True
            programList.sortColorObjectList()
            updateBuff.parameterBuffer(0) = programList.colorObjectList.IndexOf(viewObject)
            settingView.addUndoObject(updateBuff)

            ' The list, main form and setting view are all redrawn to show the new value.
            programList.refreshView()
            main.refreshView()
            settingView.refreshView()
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a double-click of row 9's value cell. With user effects available it first
    ''' offers user colour or palette; cancelling that first dialog changes nothing. Without user
    ''' effects it goes straight to the palette that matches the palette type.
    ''' </summary>
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick
        Dim changeFlag As Boolean = False
        Dim pallettype As Integer
        Dim updateObject As UnRedoObject = New UnRedoObject

        pallettype = getPaletteType(programList.groupType)

        Using choiseDlg As New ChoiseUserColorOrPalette()
            choiseDlg.StartPosition = FormStartPosition.CenterParent
            choiseDlg.setEnabledChoiseUser(settingView.userEffectList.Count > 0)
            Dim select_cell As DataGridViewCell
            ' Leaves the position of the last cell in SelectedCells in the shared fields,
            ' overwriting what CellEnter stored.
            For Each select_cell In Me.DataGridView.SelectedCells
                selectRow = select_cell.RowIndex
                selectColumn = select_cell.ColumnIndex
            Next
            If selectRow >= 0 AndAlso selectColumn >= 0 Then
                If selectColumn = 1 AndAlso (selectRow = 9) Then
                    Dim oldColorVal As Color
                    Dim oldAnother As Integer
                    changeFlag = True

                    ' The choice dialog appears only when user effects exist; otherwise changeFlag
                    ' stays True and the palette path runs.
                    If settingView.userEffectList.Count > 0 Then
                        If choiseDlg.ShowDialog() = DialogResult.OK Then
                            If Not choiseDlg.isUseColorPalette() Then
                                changeFlag = False
                                Using choiseColor As New ChoiseUserColorWindow
                                    ' The third argument uses the same test as the painting code,
                                    ' so the window shows an inner colour only for type 1 with an
                                    ' anotherType set, or for type 2.
                                    choiseColor.setUserColorInfo(settingView.userEffectList, programList.anotherType, pallettype = 1 And programList.anotherType <> -1 Or pallettype = 2, pallettype)
                                    choiseColor.StartPosition = FormStartPosition.CenterParent
                                    If choiseColor.ShowDialog() = DialogResult.OK Then
                                        ' User-colour undo entry (controlType 4): index, 0, the
                                        ' old flag, ARGB and Another, then the new flag, ARGB and
                                        ' Another. Cancelling the window pushes nothing.
                                        updateObject.controlType = 4
                                        updateObject.objectBuffer.Add(viewObject)
                                        updateObject.parameterBuffer.Add(viewObjectId)
                                        updateObject.parameterBuffer.Add(0)
                                        updateObject.parameterBuffer.Add(viewObject.UserColorFlag)
                                        updateObject.parameterBuffer.Add(viewObject.BaseColor.ToArgb)
                                        updateObject.parameterBuffer.Add(viewObject.Another)
                                        ' The chosen index is kept in UserColorFlag, so the swatch
                                        ' shows that effect's name. Its colour and Another are
                                        ' copied onto the object.
                                        viewObject.UserColorFlag = choiseColor.getChoiseIndex
                                        viewObject.BaseColor = settingView.userEffectList(viewObject.UserColorFlag).BaseColor
                                        viewObject.Another = settingView.userEffectList(viewObject.UserColorFlag).Another
                                        main.refreshView()
                                        settingView.refreshView()
                                        updateObject.parameterBuffer.Add(viewObject.UserColorFlag)
                                        updateObject.parameterBuffer.Add(viewObject.BaseColor.ToArgb)
                                        updateObject.parameterBuffer.Add(viewObject.Another)
                                        settingView.addUndoObject(updateObject)
                                        setObjectProperty(viewObject, programList, viewObjectId)
                                    End If
                                End Using
                            End If
                        Else
                            changeFlag = False
                        End If
                    End If

                    If changeFlag Then
                        ' Palette undo entry (controlType 3): index, row 9, old ARGB and old
                        ' Another. The new ARGB and Another are appended and pushed only when the
                        ' dialog returns OK.
                        main.startGroupSimulate()
                        oldColorVal = viewObject.BaseColor
                        oldAnother = viewObject.Another

                        updateObject.controlType = 3
                        updateObject.objectBuffer.Add(viewObject)
                        updateObject.parameterBuffer.Add(viewObjectId)
                        updateObject.parameterBuffer.Add(selectRow)
                        updateObject.parameterBuffer.Add(oldColorVal.ToArgb)
                        updateObject.parameterBuffer.Add(oldAnother)
                        ' Type 0 picks only Another; BaseColor is then derived from it with
                        ' getAnotherColor.
                        If pallettype = 0 Then
                            main.onePaletteWindow.groupId = programList.myId
                            main.onePaletteWindow.setColorParam(oldAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType)
                            If main.onePaletteWindow.ShowDialog() = DialogResult.OK Then
                                viewObject.UserColorFlag = -1
                                viewObject.Another = main.onePaletteWindow.getAnother
                                viewObject.BaseColor = getAnotherColor(programList.anotherType, viewObject.Another)
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                updateObject.parameterBuffer.Add(viewObject.BaseColor.ToArgb)
                                updateObject.parameterBuffer.Add(viewObject.Another)
                                settingView.addUndoObject(updateObject)
                            End If
                        ElseIf pallettype = 2 Then
                            main.rgwPaletteWindow.groupId = programList.myId
                            main.rgwPaletteWindow.setColorParam(oldColorVal, oldAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                            If main.rgwPaletteWindow.ShowDialog() = DialogResult.OK Then
                                viewObject.UserColorFlag = -1
                                viewObject.BaseColor = main.rgwPaletteWindow.getColor
                                viewObject.Another = main.rgwPaletteWindow.getAnother
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                updateObject.parameterBuffer.Add(viewObject.BaseColor.ToArgb)
                                updateObject.parameterBuffer.Add(viewObject.Another)
                                settingView.addUndoObject(updateObject)
                            End If
                        ElseIf pallettype = 4 Then
                            main.uwPalette.groupId = programList.myId
                            main.uwPalette.setColorParam(oldColorVal, oldAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                            If main.uwPalette.ShowDialog() = DialogResult.OK Then
                                viewObject.UserColorFlag = -1
                                viewObject.BaseColor = main.uwPalette.getColor
                                viewObject.Another = 0
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                updateObject.parameterBuffer.Add(viewObject.BaseColor.ToArgb)
                                updateObject.parameterBuffer.Add(viewObject.Another)
                                settingView.addUndoObject(updateObject)
                            End If
                        Else
                            main.paletteWindow.groupId = programList.myId
                            main.paletteWindow.setColorParam(viewObject.BaseColor, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType, viewObject.Another)
                            If main.paletteWindow.ShowDialog() = DialogResult.OK Then
                                viewObject.UserColorFlag = -1
                                viewObject.BaseColor = main.paletteWindow.getColor
                                viewObject.Another = main.paletteWindow.getAnother
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                updateObject.parameterBuffer.Add(viewObject.BaseColor.ToArgb)
                                updateObject.parameterBuffer.Add(viewObject.Another)
                                settingView.addUndoObject(updateObject)
                            End If
                        End If
                    End If
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' DataGridView raises this only for editable cells, so rows 0 and 9 never reach it.
    ''' </summary>
    Private Sub DataGridView_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles DataGridView.CellBeginEdit
        ' A number is edited as text, as .NET parses these cells, so the end-edit checks see the input.
        With DataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
            .Value = CStr(.Value)
        End With
    End Sub

    ''' <summary>
    ''' The editing text box can be reused between cells, so the filter is removed before being
    ''' added again; this keeps a single KeyPress handler attached. Row 4's combo box is not a text
    ''' box and gets no filter.
    ''' </summary>
    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim dgv As DataGridView = CType(sender, DataGridView)
            Dim tb As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)

            ' 現在のイベント ハンドラを削除
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress

            ' Only the value column gets the key filter and sets the editing flag that the
            ' end-edit handler clears.
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blocks keys according to the mode CellEnter chose. Mode 0 allows digits, backspace, ':' and
    ''' '.'; mode 1 allows digits and backspace; mode 4 allows digits, backspace and '.'. Mode 3 is
    ''' not filtered.
    ''' </summary>
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If inputMode = 0 Then
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack And e.KeyChar <> ":"c And e.KeyChar <> "."c Then
                e.Handled = True
            End If
        ElseIf inputMode = 1 Then
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack Then
                e.Handled = True
            End If
        ElseIf inputMode = 4 Then
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack And e.KeyChar <> "."c Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paints any invalidated areas of the grid right away instead of waiting for the message loop.
    ''' </summary>
    Public Sub updateGridView()
        DataGridView.Update()
    End Sub

    ''' <summary>
    ''' A label cell cannot stay current: selecting one clears CurrentCell, so only the value column
    ''' is left for editing.
    ''' </summary>
    Private Sub DataGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.SelectionChanged
        If Me.DataGridView.CurrentCell IsNot Nothing AndAlso Me.DataGridView.CurrentCell.ColumnIndex = 0 Then
            Me.DataGridView.CurrentCell = Nothing
        End If
    End Sub
End Class
