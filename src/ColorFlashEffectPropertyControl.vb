' Shows and edits one colour-flash effect on a timeline as a two-column property grid, one row per
' property, with value column labelled by the matching table entry. setParam must come first,
' since it supplies the main form and timeline settings that all later code reads.
' setObjectProperty then binds the effect, its timeline and its index, and rebuilds the rows. Cell
' entry records the selected row and an input mode; the key filter and the end-edit handler both
' read that shared state. Accepted edits and colour-dialog choices change the effect in place,
' push an undo record to the settings view, and refresh the views.
Imports System.Windows.Forms

Public Class ColorFlashEffectPropertyControl

    ''' <summary>
    ''' Shown in row 0 of the value column, which setObjectProperty makes read-only.
    ''' </summary>
    Private Const OBJECT_TYPE_NAME = "固定カラーフラッシュ"
    Private img As Image

    ''' <summary>
    ''' Set by setParam; supplies the timecode separator time_punc, the palette windows and their
    ''' history. setObjectProperty reads it at once, so setParam has to run before it.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Holds the timeline length, the user effect list, the undo stack and the fInputpropertyCtrl
    ''' flag that is raised while a value cell is being edited.
    ''' </summary>
    Private settingView As ProgramTimeLineSetting
    ''' <summary>
    ''' Bound by setObjectProperty; every accepted edit writes to this same instance rather than to
    ''' a copy made here.
    ''' </summary>
    Private viewObject As ColorFlashEffect
    Private programList As ProgramTimeLine
    ''' <summary>
    ''' Index the caller passed in; it becomes the first entry of each undo record and is excluded
    ''' from the overlap checks.
    ''' </summary>
    Private viewObjectId As Integer
    ''' <summary>
    ''' Set on cell entry and again by the double-click handler. The end-edit handler works from
    ''' these fields, not from its own event arguments.
    ''' </summary>
    Private selectColumn As Integer
    Private selectRow As Integer
    ''' <summary>
    ''' Index matches the grid row index, so row n is labelled by entry n. The last entry is only a
    ''' prefix that setObjectProperty completes per group type.
    ''' </summary>
    Private CELL_STR_TABLE() As String = {"オブジェクト", _
                                          "スタート", _
                                          "レンジ", _
                                          "エンド", _
                                          "フラッシュスピード", _
                                          "カラー", _
                                          "カラー R", _
                                          "カラー G", _
                                          "カラー B", _
                                          "カラー "}
    ''' <summary>
    ''' 0 means a timecode cell (digits, ':' and '.'), 1 means a plain integer cell (digits only).
    ''' </summary>
    Private inputMode As Integer

    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>
    ''' Stores the owners only; it does not touch the grid, so setObjectProperty is still needed to
    ''' show anything.
    ''' </summary>
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        main = _main
        settingView = setting
    End Sub

    ''' <summary>
    ''' Empties the grid. The bound effect and timeline stay as they are, so the handlers still
    ''' point at the last object.
    ''' </summary>
    Public Sub clearObjectProperty()
        DataGridView.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch for obj and records obj, list and index as the current
    ''' binding. Labels are added first, then values are filled by row index, so every later index
    ''' has to match the row count produced by the loop.
    ''' </summary>
    Public Sub setObjectProperty(ByVal obj As ColorFlashEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)

        Dim sp As Integer
        Dim ep As Integer
        Dim writeFlag As Boolean
        Dim cellName As String
        Dim paletteType As Integer
        Dim row(2) As String

        viewObject = obj
        viewObjectId = index
        programList = list

        paletteType = Common.getPaletteType(programList.groupType)
        With DataGridView
            .Rows.Clear()
            ' Palette type 0 gets rows 0 to 5 only, so its colour can be changed only by
            ' double-clicking the swatch in row 5.
            If Common.getPaletteType(programList.groupType) = 0 Then
                ep = 5
            Else
                ep = 9
            End If
            ' Adds one row per table entry. Row 9 is skipped through writeFlag, so the grid ends
            ' up with 6, 9 or 10 rows.
            For sp = 0 To ep Step 1
                writeFlag = True
                cellName = CELL_STR_TABLE(sp)
                ' Row 9 is added only for RGBW and RGW groups, its label taking
                ' the first letter of the primary colour name; for other groups the grid ends at
                ' row 8.
                If sp = 9 Then
                    If programList.groupType = Def.FIXTURE_ATTRIBUTE.RGBW Then
                        cellName &= Common.PrimaryColorName(programList.anotherType).Substring(0, 1)
                    ElseIf programList.groupType = Def.FIXTURE_ATTRIBUTE.RGW Then
                        cellName &= Common.PrimaryColorName(programList.anotherType).Substring(0, 1)
                    Else
                        writeFlag = False
                    End If
                End If
                If writeFlag Then
                    row(0) = cellName
                    row(1) = ""
                    .Rows.Add(row)
                End If
            Next

            ' Rows 1 to 3 show start, duration and end as timecodes in the "H:m:s:x" form, using
            ' the main form's separator.
            .Rows(0).Cells(1).Value = OBJECT_TYPE_NAME
            .Rows(0).Cells(1).ReadOnly = True
            .Rows(1).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
            .Rows(2).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
            .Rows(3).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            .Rows(4).Cells(1).Value = obj.TimeRate
            ' Row 5 holds no value; CellPainting draws the colour swatch there, and a double-click
            ' on it opens the colour dialogs.
            .Rows(5).Cells(1).ReadOnly = True

            ' The component rows are filled only for the full, RGW and UW palette types. Palette
            ' type 0 has no rows past 5, so none of these branches may apply to it.
            If Common.getPaletteType(programList.groupType) = PALETTE_TYPE.FULL Then
                .Rows(6).Cells(1).Value = obj.BaseColor.R
                .Rows(7).Cells(1).Value = obj.BaseColor.G
                .Rows(8).Cells(1).Value = obj.BaseColor.B
                If programList.groupType = Def.FIXTURE_ATTRIBUTE.RGBW Then
                    .Rows(9).Cells(1).Value = obj.Another
                End If
            ElseIf paletteType = PALETTE_TYPE.RGW Then
                .Rows(6).Cells(1).Value = obj.BaseColor.R
                .Rows(7).Cells(1).Value = obj.BaseColor.G
                .Rows(8).Cells(1).Value = obj.BaseColor.B
                ' RGW keeps the blue row in the grid so that the "another" value stays at index 9,
                ' but hides it from view.
                .Rows(8).Visible = False
                .Rows(9).Cells(1).Value = obj.Another
            ElseIf paletteType = PALETTE_TYPE.UW Then
                .Rows(6).Cells(1).Value = obj.BaseColor.R
                .Rows(7).Cells(1).Value = obj.BaseColor.G
                ' UW reuses the red and green rows as its two levels and relabels them. The blue
                ' row is hidden, and no row 9 exists for this type.
                .Rows(6).Cells(0).Value = "Umber"
                .Rows(7).Cells(0).Value = "White"
                .Rows(8).Visible = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps the entered cell, from the event. Rows 4 and 6 to 9 take plain integers
    ''' (mode 1); the others take timecodes (mode 0). The key filter and the end-edit handler both
    ''' branch on this mode.
    ''' </summary>
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex
        Select Case selectRow
            Case 4, 6, 7, 8, 9
                inputMode = 1
            Case Else
                inputMode = 0
        End Select
    End Sub

    ''' <summary>
    ''' Custom painting for the whole grid: the colour swatch in row 5, striped backgrounds counted
    ''' over visible rows only, and label cells that never show the selection highlight. When a
    ''' branch does its own drawing it sets e.Handled, and the grid then skips its default painting.
    ''' </summary>
    Private Sub DataGridView_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting

        Dim g As Graphics = e.Graphics
        Dim flag As Boolean
        Dim sb As SolidBrush
        Dim cellColor As Color
        Dim strName As String
        Dim foreFlag As Boolean
        Dim stringFont As Font
        Dim paletteType As Integer

        flag = False
        foreFlag = False

        ' A new font is made on every paint call and disposed at the end of the method. It is used
        ' only for the user effect name drawn on the swatch.
        stringFont = New Font("MS UI Gothic", 9)
        paletteType = Common.getPaletteType(programList.groupType)

        ' Header cells (index -1) and paint passes that do not include the background are left to
        ' the grid's default painting.
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso (e.PaintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            If (e.ColumnIndex = 0) Then
                ' flag marks a label cell that is currently selected. It is repainted below as if
                ' it were not selected.
                If ((e.PaintParts And DataGridViewPaintParts.SelectionBackground) = DataGridViewPaintParts.SelectionBackground AndAlso (e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected) Then
                    flag = True
                End If
            Else
                If (e.RowIndex = 5) Then
                    If Common.getPaletteType(programList.groupType) = PALETTE_TYPE.UW Then
                        ' For UW the outer swatch is the umber colour at the level stored in R.
                        ' The white level in G is drawn afterwards as a small inner square.
                        cellColor = Common.getColorFromLavel(Common.getUmberColor(), viewObject.BaseColor.R)
                    Else
                        cellColor = viewObject.BaseColor
                    End If
                    foreFlag = True
                End If
                If foreFlag Then
                    Using swatchBrush As New SolidBrush(cellColor)
                        ' Drawn 2 pixels smaller than the cell, so the grid line of the cell stays
                        ' visible around the white frame.
                        g.FillRectangle(swatchBrush, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    End Using
                    g.DrawRectangle(Pens.White, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    If paletteType = PALETTE_TYPE.UW Then
                        cellColor = Common.getColorFromLavel(Color.White, viewObject.BaseColor.G)
                        Using innerBrush As New SolidBrush(cellColor)
                            ' The square is 10x10 and centred by halving the size with a shift.
                            ' For a 100x22 cell it starts at X+45, Y+6.
                            g.FillRectangle(innerBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    ElseIf (paletteType = PALETTE_TYPE.FULL And programList.anotherType <> -1) Or paletteType = PALETTE_TYPE.RGW Then
                        Using anotherBrush As New SolidBrush(Common.getAnotherColor(programList.anotherType, viewObject.Another))
                            g.FillRectangle(anotherBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    End If
                    ' When the colour came from a user effect (UserColorFlag is its index), that
                    ' effect's name is drawn near the top of the swatch. The text brush comes from
                    ' ToBackColor of the last fill colour.
                    If viewObject.UserColorFlag <> -1 Then
                        strName = settingView.userEffectList(viewObject.UserColorFlag).EffectName
                        sb = New SolidBrush(Common.ToBackColor(cellColor))
                        Common.drawStringTopCenter(g, stringFont, sb, strName, e.CellBounds.X + e.CellBounds.Width / 2, e.CellBounds.Y + 5)
                        sb.Dispose()
                    End If
                    ' The background has already been drawn, so only the remaining parts (border,
                    ' content) are painted by the grid.
                    Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                    e.Paint(e.ClipBounds, paintParts)
                    e.Handled = True
                End If
            End If
            ' Every cell except the swatch gets a stripe colour chosen by its position among the
            ' visible rows.
            If Not foreFlag Then
                Dim cnt As Integer = 0
                ' cnt counts the visible rows up to and including this one. In an RGW grid row 8
                ' is hidden, so row 9 gets cnt 9 (odd, the default colour), just as if row 8 were
                ' not there.
                For i As Integer = 0 To e.RowIndex Step 1
                    If DataGridView.Rows(i).Visible Then
                        cnt += 1
                    End If
                Next

                If flag Then
                    If ((cnt Mod 2) = 0) Then
                        Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    Else
                        Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    End If
                    ' The label is drawn directly from the table by row index, because selection
                    ' background painting is suppressed for this cell.
                    g.DrawString(CELL_STR_TABLE(e.RowIndex), DataGridView.DefaultCellStyle.Font, Brushes.Black, New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))

                    Dim paintParts As DataGridViewPaintParts = (e.PaintParts And Not DataGridViewPaintParts.Background)
                    ' Selection background is removed as well, so a selected label cell looks the
                    ' same as an unselected one.
                    paintParts = (paintParts And Not DataGridViewPaintParts.SelectionBackground)
                    e.Paint(e.ClipBounds, paintParts)
                    e.Handled = True
                Else
                    Dim paintFlag As Boolean = True
                    ' The first selected cell is left to the grid's own painting, so it keeps the
                    ' standard selection highlight.
                    If DataGridView.SelectedCells.Count > 0 Then
                        If DataGridView.SelectedCells(0).RowIndex = e.RowIndex And DataGridView.SelectedCells(0).ColumnIndex = e.ColumnIndex Then
                            paintFlag = False
                        End If
                    End If
                    If paintFlag Then
                        If ((cnt Mod 2) = 0) Then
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
        stringFont.Dispose()
    End Sub

    ''' <summary>
    ''' Validates and applies an edit once it ends, using the row and mode recorded on cell entry.
    ''' An accepted edit stores the old and new values in an undo record, re-sorts the timeline and
    ''' refreshes all views. A rejected one restores the cell to the old value and records nothing.
    ''' </summary>
    Private Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        Dim startTimeList As New List(Of String)
        Dim timeStr As String = ""
        Dim oldStr As String = ""
        Dim errorFlag As Boolean = False
        Dim tempData As String
        Dim tempVal As Integer
        Dim tempValInt As Integer
        Dim unredoObj As New UnRedoObject()

        ' Lowered here and raised in EditingControlShowing, so the flag is set only while a value
        ' cell is being edited.
        settingView.fInputpropertyCtrl = False
        If (selectColumn >= 0 AndAlso selectRow >= 0) Then
            ' The old value is taken from the effect, not from the cell, because the cell already
            ' holds the new text at this point.
            If (selectRow = 1) Then
                oldStr = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf (selectRow = 2) Then
                oldStr = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf (selectRow = 3) Then
                oldStr = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf (selectRow = 4) Then
                oldStr = viewObject.TimeRate & ""
            ElseIf (selectRow = 6) Then
                oldStr = viewObject.BaseColor.R & ""
            ElseIf (selectRow = 7) Then
                oldStr = viewObject.BaseColor.G & ""
            ElseIf (selectRow = 8) Then
                oldStr = viewObject.BaseColor.B & ""
            ElseIf (selectRow = 9) Then
                oldStr = viewObject.Another & ""
            End If
            ' Undo record layout (type 3): object; then the parameters object index, row, old
            ' value, 0, new value, 0; then the colour loop snapshot. The new value and the
            ' snapshot are appended only after the edit is accepted.
            unredoObj.controlType = 3
            unredoObj.objectBuffer.Add(viewObject)
            unredoObj.parameterBuffer.Add(viewObjectId)
            unredoObj.parameterBuffer.Add(selectRow)
            ' The old value is stored as an integer: a parsed number in mode 1, or a timecode
            ' converted to an integer in mode 0.
            unredoObj.parameterBuffer.Add(If(inputMode = 1, Integer.Parse(oldStr), Common.timeCodeStringToInteger(oldStr, main.time_punc)))
            unredoObj.parameterBuffer.Add(0)

            ' Pushes the edited value into the cell before it is read back below.
            DataGridView.UpdateCellValue(selectColumn, selectRow)
            Try
                tempData = If(IsDBNull(DataGridView.Rows(selectRow).Cells(selectColumn).Value), Nothing, DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If tempData = "" Then tempData = Nothing : DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing
                If tempData Is Nothing Then
                    errorFlag = True
                    Exit Try
                End If
                ' Timecode rows: the text is normalised by analyzeStringToTimeCode, checked for
                ' shape, and then checked against the timeline.
                If inputMode = 0 Then
                    timeStr = Common.analyzeStringToTimeCode(tempData, main.time_punc)
                    ' Fields are split on ':' and then on '.'. For example "0:1:2.3" becomes 0, 1,
                    ' 2 and 3, which is four parts and passes the check.
                    Dim strList() As String = timeStr.Trim().Split(":")
                    For i As Integer = 0 To strList.Length - 1 Step 1
                        If strList(i).IndexOf(".") = -1 Then
                            startTimeList.Add(strList(i))
                        Else
                            Dim valList() As String
                            valList = strList(i).Split(".")
                            For m As Integer = 0 To valList.Length - 1 Step 1
                                startTimeList.Add(valList(m))
                            Next
                        End If
                    Next
                    ' Any count other than four restores the old timecode and returns at once,
                    ' without an undo record or a refresh.
                    If startTimeList.Count <> 4 Then
                        Common.showOkDialog("エラー", "入力されたデータが不正です。")
                        DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(oldStr, main.time_punc), main.time_punc, "H:m:s:x", False)
                        DataGridView.UpdateCellValue(selectColumn, selectRow)
                        Exit Sub
                    End If

                    ' A new start keeps the duration. The span from the new start to the new start
                    ' plus duration must not overlap another object (this one excluded) and must
                    ' end within timeline_len.
                    If (selectRow = 1) Then
                        If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(timeStr, main.time_punc), Common.timeCodeStringToInteger(timeStr, main.time_punc) + viewObject.Duration, viewObjectId) Then
                            Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                            errorFlag = True
                        ElseIf (Common.timeCodeStringToInteger(timeStr, main.time_punc) + viewObject.Duration > settingView.timeline_len) Then
                            Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                            errorFlag = True
                        End If
                    ElseIf (selectRow = 2) Then
                        If programList.checkColorObjectTimeIntersects(viewObject.StartTime, viewObject.StartTime + Common.timeCodeStringToInteger(timeStr, main.time_punc), viewObjectId) Then
                            Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                            errorFlag = True
                        ElseIf (Common.timeCodeStringToInteger(timeStr, main.time_punc) + viewObject.StartTime > settingView.timeline_len) Then
                            Common.showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                            errorFlag = True
                        ElseIf (Common.timeCodeStringToInteger(timeStr, main.time_punc) = 0) Then
                            Common.showOkDialog("", "入力されたデータが不正です。")
                            errorFlag = True
                        End If
                    ElseIf (selectRow = 3) Then
                        ' A new end keeps the duration, so the span checked is from the new end
                        ' minus duration to the new end. It must not overlap, must not pass
                        ' timeline_len, and must not start before 0.
                        If (programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(timeStr, main.time_punc) - viewObject.Duration, Common.timeCodeStringToInteger(timeStr, main.time_punc), viewObjectId)) Then
                            Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                            errorFlag = True
                        ElseIf (Common.timeCodeStringToInteger(timeStr, main.time_punc) > settingView.timeline_len) Then
                            Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                            errorFlag = True
                        ElseIf (Common.timeCodeStringToInteger(timeStr, main.time_punc) - viewObject.Duration < 0) Then
                            Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                            errorFlag = True
                        End If
                    End If
                ElseIf (inputMode = 1) Then
                    If (selectRow = 4) Then
                        ' Only the upper bound is checked. The key filter admits digits only, and
                        ' text that cannot convert raises InvalidCastException, which is caught
                        ' below.
                        If (CDbl(tempData) > 864000) Then
                            Common.showOkDialog("エラー", "フラッシュスピードは0～" & 864000 & "間で設定して下さい")
                            errorFlag = True
                        End If
                    ElseIf (selectRow = 6) Then
                        ' Assigning the cell value to an Integer converts the text. Text out of
                        ' Integer range throws OverflowException, and the 0 to 255 test then
                        ' catches smaller values outside a byte.
                        tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                        If tempVal < 0 Or tempVal > 255 Then
                            Common.showOkDialog("エラー", "入力された値が規定値外です。")
                            errorFlag = True
                        End If
                    ElseIf (selectRow = 7) Then
                        tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                        If tempVal < 0 Or tempVal > 255 Then
                            Common.showOkDialog("エラー", "入力された値が規定値外です。")
                            errorFlag = True
                        End If
                    ElseIf (selectRow = 8) Then
                        tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                        If tempVal < 0 Or tempVal > 255 Then
                            Common.showOkDialog("エラー", "入力された値が規定値外です。")
                            errorFlag = True
                        End If
                    ElseIf (selectRow = 9) Then
                        tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                        If tempVal < 0 Or tempVal > 255 Then
                            Common.showOkDialog("エラー", "入力された値が規定値外です。")
                            errorFlag = True
                        End If
                    End If
                End If
            Catch ex As OverflowException
                Common.showOkDialog("", "入力されたデータが不正です。")
                errorFlag = True
            Catch ex As InvalidCastException
                Common.showOkDialog("", "入力されたデータが不正です。")
                errorFlag = True
            End Try
            ' Any rejected input restores the previous value, as a timecode in mode 0 or as the
            ' plain number in mode 1, and leaves without an undo record.
            If errorFlag Then
                If inputMode = 0 Then
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(oldStr, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = oldStr
                End If
                DataGridView.UpdateCellValue(selectColumn, selectRow)
                Exit Sub
            End If

            ' Start is re-parsed from the cell and the end follows it. For example, with duration
            ' 500, entering start 1000 gives end 1500, and rows 1 and 3 are rewritten.
            If (selectRow = 1) Then
                timeStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                viewObject.StartTime = Common.timeCodeStringToInteger(timeStr, main.time_punc)
                viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                unredoObj.parameterBuffer.Add(viewObject.StartTime)
                unredoObj.parameterBuffer.Add(0)
            ElseIf (selectRow = 2) Then
                timeStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                tempValInt = Common.timeCodeStringToInteger(timeStr, main.time_punc) - viewObject.Duration
                viewObject.Duration = Common.timeCodeStringToInteger(timeStr, main.time_punc)
                viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                DataGridView.Rows(2).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
                DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                unredoObj.parameterBuffer.Add(viewObject.Duration)
                unredoObj.parameterBuffer.Add(0)
            ElseIf (selectRow = 3) Then
                timeStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                tempValInt = Common.timeCodeStringToInteger(timeStr, main.time_punc) - viewObject.EndTime
                viewObject.EndTime = Common.timeCodeStringToInteger(timeStr, main.time_punc)
                viewObject.StartTime = viewObject.EndTime - viewObject.Duration
                DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                unredoObj.parameterBuffer.Add(viewObject.EndTime)
                unredoObj.parameterBuffer.Add(0)
            ElseIf (selectRow = 4) Then
                viewObject.TimeRate = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                DataGridView.Rows(4).Cells(selectColumn).Value = viewObject.TimeRate
                unredoObj.parameterBuffer.Add(viewObject.TimeRate)
                unredoObj.parameterBuffer.Add(0)
            ElseIf (selectRow = 6) Then
                tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                ' Color.FromArgb with three arguments rebuilds the colour as fully opaque,
                ' changing one channel and keeping the other two.
                viewObject.BaseColor = Color.FromArgb(tempVal, viewObject.BaseColor.G, viewObject.BaseColor.B)
                ' A manual channel edit detaches the colour from any user effect, so the swatch
                ' stops drawing that effect's name. Refresh repaints the swatch with the new
                ' colour.
                viewObject.UserColorFlag = -1
                DataGridView.Rows(6).Cells(selectColumn).Value = tempVal
                DataGridView.Refresh()
                unredoObj.parameterBuffer.Add(tempVal)
                unredoObj.parameterBuffer.Add(0)
            ElseIf (selectRow = 7) Then
                tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                viewObject.BaseColor = Color.FromArgb(viewObject.BaseColor.R, tempVal, viewObject.BaseColor.B)
                viewObject.UserColorFlag = -1
                DataGridView.Rows(7).Cells(selectColumn).Value = tempVal
                DataGridView.Refresh()
                unredoObj.parameterBuffer.Add(tempVal)
                unredoObj.parameterBuffer.Add(0)
            ElseIf (selectRow = 8) Then
                tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                viewObject.BaseColor = Color.FromArgb(viewObject.BaseColor.R, viewObject.BaseColor.G, tempVal)
                viewObject.UserColorFlag = -1
                DataGridView.Rows(8).Cells(selectColumn).Value = tempVal
                DataGridView.Refresh()
                unredoObj.parameterBuffer.Add(tempVal)
                unredoObj.parameterBuffer.Add(0)
            ElseIf (selectRow = 9) Then
                tempVal = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                viewObject.Another = tempVal
                viewObject.UserColorFlag = -1
                DataGridView.Rows(9).Cells(selectColumn).Value = tempVal
                DataGridView.Refresh()
                unredoObj.parameterBuffer.Add(tempVal)
                unredoObj.parameterBuffer.Add(0)
            End If

            ' Snapshot of the timeline's colour loop lists: first the number of lists, then, for
            ' each list, its length followed by its items.
            unredoObj.parameterBuffer.Add(programList.colorLoopList.Count)
            For i As Integer = 0 To programList.colorLoopList.Count - 1 Step 1
                unredoObj.parameterBuffer.Add(programList.colorLoopList(i).Count)
                For m As Integer = 0 To programList.colorLoopList(i).Count - 1 Step 1
                    unredoObj.parameterBuffer.Add(programList.colorLoopList(i)(m))
                Next
            Next

            ' Sorting can move the effect within colorObjectList, so the record's first parameter
            ' is replaced by the effect's index after the sort.
            programList.fSort = True
            programList.sortColorObjectList()
            unredoObj.parameterBuffer(0) = programList.colorObjectList.IndexOf(viewObject)

            ' Only an accepted edit reaches this point, so only accepted edits are pushed to the
            ' undo stack and refresh the three views.
            settingView.addUndoObject(unredoObj)
            programList.refreshView()
            main.refreshView()
            settingView.refreshView()
        End If
    End Sub

    ''' <summary>
    ''' Opens colour selection when the swatch cell (row 5, value column) is double-clicked. It can
    ''' either pick a user effect or open the palette window that matches the group's palette type.
    ''' Each confirmed choice writes an undo record with the old and new colour, and then rebuilds
    ''' the grid.
    ''' </summary>
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick
        Dim dgvc As DataGridViewCell
        Dim oldColor As Color
        Dim another As Integer
        Dim paintFlag As Boolean = False
        Dim paletteType As Integer
        Dim unredoObj As New UnRedoObject()

        paletteType = Common.getPaletteType(programList.groupType)
        Using dialog As New ChoiseUserColorOrPalette
            dialog.StartPosition = FormStartPosition.CenterParent
            dialog.setEnabledChoiseUser(settingView.userEffectList.Count > 0)
            ' With several cells selected, the last one in the enumeration decides the row and
            ' column.
            For Each dgvc In Me.DataGridView.SelectedCells
                selectRow = dgvc.RowIndex
                selectColumn = dgvc.ColumnIndex
            Next
            If selectRow >= 0 AndAlso selectColumn >= 0 AndAlso selectColumn = 1 AndAlso selectRow = 5 Then
                paintFlag = True
                ' The choice dialog appears only when user effects exist. Cancelling it clears
                ' paintFlag, so nothing changes. Without user effects the palette opens directly.
                If settingView.userEffectList.Count > 0 Then
                    If dialog.ShowDialog() = DialogResult.OK Then
                        If dialog.isUseColorPalette() = False Then
                            paintFlag = False
                            Using usercolor As New ChoiseUserColorWindow
                                ' The flag passed here is true for the full palette when
                                ' anotherType is not -1, and for RGW. This is the same test
                                ' CellPainting uses to draw the inner square.
                                usercolor.setUserColorInfo(settingView.userEffectList, programList.anotherType, (paletteType = PALETTE_TYPE.FULL And programList.anotherType <> -1) Or paletteType = PALETTE_TYPE.RGW, paletteType)
                                usercolor.StartPosition = FormStartPosition.CenterParent
                                If usercolor.ShowDialog() = DialogResult.OK Then
                                    ' Undo record layout (type 4): object; then the parameters
                                    ' index, 0, old user effect index, old ARGB, old Another, new
                                    ' user effect index, new ARGB, new Another.
                                    unredoObj.controlType = 4
                                    unredoObj.objectBuffer.Add(viewObject)
                                    unredoObj.parameterBuffer.Add(viewObjectId)
                                    unredoObj.parameterBuffer.Add(0)
                                    unredoObj.parameterBuffer.Add(viewObject.UserColorFlag)
                                    unredoObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                                    unredoObj.parameterBuffer.Add(viewObject.Another)
                                    ' The effect takes both its colour and its Another value from
                                    ' the chosen user effect, and remembers that effect's index so
                                    ' the swatch shows its name.
                                    viewObject.UserColorFlag = usercolor.getChoiseIndex()
                                    viewObject.BaseColor = settingView.userEffectList(viewObject.UserColorFlag).BaseColor
                                    viewObject.Another = settingView.userEffectList(viewObject.UserColorFlag).Another
                                    main.refreshView()
                                    settingView.refreshView()

                                    unredoObj.parameterBuffer.Add(viewObject.UserColorFlag)
                                    unredoObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                                    unredoObj.parameterBuffer.Add(viewObject.Another)
                                    settingView.addUndoObject(unredoObj)
                                    setObjectProperty(viewObject, programList, viewObjectId)
                                End If
                            End Using
                        End If
                    Else
                        paintFlag = False
                    End If
                End If

                If paintFlag Then
                    main.startGroupSimulate()
                    oldColor = viewObject.BaseColor
                    another = viewObject.Another
                    ' Undo record layout (type 3) for a palette change: index, row 5, old ARGB,
                    ' old Another, followed by the new ARGB and new Another. It is pushed only
                    ' when the palette returns OK.
                    unredoObj.controlType = 3
                    unredoObj.objectBuffer.Add(viewObject)
                    unredoObj.parameterBuffer.Add(viewObjectId)
                    unredoObj.parameterBuffer.Add(selectRow)
                    unredoObj.parameterBuffer.Add(oldColor.ToArgb)
                    unredoObj.parameterBuffer.Add(another)
                    ' Palette type 0 picks only the Another value. The base colour is then derived
                    ' from it by getAnotherColor.
                    If (paletteType = 0) Then
                        main.onePaletteWindow.groupId = programList.myId
                        main.onePaletteWindow.setColorParam(another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType)
                        If (main.onePaletteWindow.ShowDialog() = DialogResult.OK) Then
                            viewObject.UserColorFlag = -1
                            viewObject.Another = main.onePaletteWindow.getAnother
                            viewObject.BaseColor = Common.getAnotherColor(programList.anotherType, viewObject.Another)
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                            unredoObj.parameterBuffer.Add(viewObject.Another)
                            settingView.addUndoObject(unredoObj)
                        End If
                    ElseIf (paletteType = PALETTE_TYPE.RGW) Then
                        main.rgwPaletteWindow.groupId = programList.myId
                        main.rgwPaletteWindow.setColorParam(oldColor, another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                        If (main.rgwPaletteWindow.ShowDialog() = DialogResult.OK) Then
                            viewObject.UserColorFlag = -1
                            viewObject.BaseColor = main.rgwPaletteWindow.getColor
                            viewObject.Another = main.rgwPaletteWindow.getAnother
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                            unredoObj.parameterBuffer.Add(viewObject.Another)
                            settingView.addUndoObject(unredoObj)
                        End If
                    ElseIf (paletteType = PALETTE_TYPE.UW) Then
                        main.uwPalette.groupId = programList.myId
                        main.uwPalette.setColorParam(oldColor, another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                        If (main.uwPalette.ShowDialog() = DialogResult.OK) Then
                            viewObject.UserColorFlag = -1
                            viewObject.BaseColor = main.uwPalette.getColor
                            viewObject.Another = 0
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                            unredoObj.parameterBuffer.Add(viewObject.Another)
                            settingView.addUndoObject(unredoObj)
                        End If
                    Else
                        'カラー選択
                        main.paletteWindow.groupId = programList.myId
                        main.paletteWindow.setColorParam(viewObject.BaseColor, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType, viewObject.Another)
                        If (main.paletteWindow.ShowDialog() = DialogResult.OK) Then
                            viewObject.UserColorFlag = -1
                            viewObject.BaseColor = main.paletteWindow.getColor
                            viewObject.Another = main.paletteWindow.getAnother
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                            unredoObj.parameterBuffer.Add(viewObject.Another)
                            settingView.addUndoObject(unredoObj)
                        End If
                    End If
                End If
            End If
        End Using
    End Sub

    Private Sub DataGridView_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles DataGridView.CellBeginEdit
        ' A number is edited as text, as .NET parses these cells, so the end-edit checks see the input.
        With DataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
            .Value = CStr(.Value)
        End With
    End Sub

    ''' <summary>
    ''' The key filter is attached only while a cell of the column named "Column2" is being edited,
    ''' and the input flag is raised at the same moment.
    ''' </summary>
    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim dgv As DataGridView = CType(sender, DataGridView)
            Dim tb As DataGridViewTextBoxEditingControl =
                        CType(e.Control, DataGridViewTextBoxEditingControl)
            ' The editing text box is reused between edits, so the handler is removed first.
            ' Otherwise it would be attached once more on every edit.
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handled = True drops the typed character. Timecode cells accept digits, backspace, ':' and
    ''' '.'; integer cells accept digits and backspace only. End-edit validation still parses
    ''' whatever text remains in the cell.
    ''' </summary>
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If inputMode = 0 Then
            If ((e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack And e.KeyChar <> ":"c And e.KeyChar <> "."c) Then
                e.Handled = True
            End If
        ElseIf inputMode = 1 Then
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Update only repaints regions that are already invalidated. It does not reload any values
    ''' from the effect.
    ''' </summary>
    Public Sub updateGridView()
        DataGridView.Update()
    End Sub


    ''' <summary>
    ''' Moving the current cell onto a label clears it, so keyboard focus and editing can never
    ''' start in the label column.
    ''' </summary>
    Private Sub DataGridView_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView.SelectionChanged
        If Me.DataGridView.CurrentCell IsNot Nothing AndAlso Me.DataGridView.CurrentCell.ColumnIndex = 0 Then
            Me.DataGridView.CurrentCell = Nothing
        End If
    End Sub

End Class
