' Shows and edits one SimpleColorEffect of a ProgramTimeLine in a two-column DataGridView.
' setParam must run before setObjectProperty, because filling and editing the grid read
' main.time_punc and report to settingView. CellEnter records the selected cell and its input
' mode, and both the key filter and the end-edit handler read that shared state. An edit is
' checked against the timeline and the neighbouring color objects, written into the object, pushed
' as an undo entry and followed by a refresh of every view. Double-clicking the swatch row opens
' the palette dialog for the group's palette type, and CellPainting draws that swatch and the row
' stripes itself.
Imports System.ComponentModel
Public Class SimpleColorEffectPropertyControl

    ''' <summary>
    ''' Labels indexed by grid row. setObjectProperty appends a letter to index 9, and CellPainting
    ''' reads this table by row index to redraw a selected label cell, so the order must match rows
    ''' 0 to 9.
    ''' </summary>
    Private CELL_STR_TABLE() As String = {"オブジェクト", "スタート", "レンジ", "エンド", "フェードイン", "カラー", "カラー R", "カラー G", "カラー B", "カラー "}
    ''' <summary>
    ''' Shown as the read-only value of row 0.
    ''' </summary>
    Private Const OBJECT_TYPE_NAME As String = "シンプルカラー"
    Private img As Image
    ''' <summary>
    ''' Supplies time_punc for every time-code conversion, plus the palette dialogs, palette history
    ''' and user colors.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Receives undo entries and holds fInputpropertyCtrl, which is set while a value cell is being
    ''' typed into and cleared at end of edit.
    ''' </summary>
    Private settingView As ProgramTimeLineSetting
    ''' <summary>
    ''' The object is edited in place: the end-edit and double-click handlers assign its times and
    ''' colors directly.
    ''' </summary>
    Private viewObject As SimpleColorEffect
    Private programList As ProgramTimeLine
    ''' <summary>
    ''' Stored first in each undo entry. After an edit commits, that slot is replaced with the
    ''' object's position in the sorted colorObjectList.
    ''' </summary>
    Private viewObjectId As Integer
    ''' <summary>
    ''' Written only by CellEnter. The end-edit handler acts on this recorded cell, not on the
    ''' event's own indexes. inputMode 1 means a 0-255 number and 0 means a time code.
    ''' </summary>
    Private selectColumn, selectRow, inputMode As Integer

    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Must be called before any object is shown, because setObjectProperty dereferences main at
    ''' once.
    ''' </summary>
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        main = _main
        settingView = setting
    End Sub


    ''' <summary>
    ''' Leaves viewObject and programList in place, so CellPainting can still read them for the
    ''' swatch row.
    ''' </summary>
    Public Sub clearObjectProperty()
        DataGridView.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds every row from scratch and is also called after a palette dialog closes with OK, so
    ''' the grid shows the new color. Row indexes are fixed from 0 to 9 as long as row 9 is added
    ''' last.
    ''' </summary>
    Public Sub setObjectProperty(ByVal obj As SimpleColorEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)
        viewObject = obj
        viewObjectId = index
        programList = list

        Dim row As Boolean
        Dim max As Integer
        Dim name As String
        Dim s(2) As String


        With DataGridView

            .Rows.Clear()


            If Common.getPaletteType(programList.groupType) = 0 Then
                max = 5
            Else
                max = 9
            End If
            ' Ten candidate rows. Row 9 is added only when groupType is 1, 2 or 4, and the value
            ' writes below touch row 9 only under those same group types.
            For i = 0 To 9
                row = True

                name = CELL_STR_TABLE(i)
                If i = 9 Then
                    If programList.groupType = 1 Or programList.groupType = 2 Then
                        ' The label becomes the base text plus the first character of
                        ' PrimaryColorName for the timeline's anotherType.
                        name = CELL_STR_TABLE(i) & Common.PrimaryColorName(programList.anotherType).Substring(0, 1)
                    ElseIf programList.groupType = 4 Then
                        name = CELL_STR_TABLE(i) & Common.PrimaryColorName(programList.anotherType).Substring(0, 1)
                    Else
                        row = False
                    End If
                End If

                If row Then
                    s(0) = name
                    s(1) = ""
                    .Rows.Add(s)
                    ' Palette type 0 hides rows 6 to 8 but keeps rows 5 and 9. With groupType 1
                    ' and palette type 0, the visible rows are 0 to 5 and 9.
                    If Common.getPaletteType(programList.groupType) = 0 And i > 5 And i <> 9 Then
                        .Rows(.Rows.Count - 1).Visible = False
                    End If
                End If
            Next
            With DataGridView.Rows(0)
                .Cells(1).Value = OBJECT_TYPE_NAME
                .Cells(1).ReadOnly = True
            End With
            ' Times are shown in the "H:m:s:x" format. The end-edit handler builds undo values in
            ' "H:m:s:f" instead.
            DataGridView.Rows(1).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
            DataGridView.Rows(2).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
            DataGridView.Rows(3).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            DataGridView.Rows(4).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:x", False)
            ' Row 5 has no text value. It is the swatch that CellPainting fills, and it changes
            ' only through a double-click, never by typing.
            DataGridView.Rows(5).Cells(1).ReadOnly = True
            DataGridView.Rows(6).Cells(1).Value = obj.BaseColor.R
            DataGridView.Rows(7).Cells(1).Value = obj.BaseColor.G
            ' groupType 4 hides the blue row and leaves it empty.
            If programList.groupType <> 4 Then
                DataGridView.Rows(8).Cells(1).Value = obj.BaseColor.B
            Else
                DataGridView.Rows(8).Visible = False
            End If

            If programList.groupType = 1 Or programList.groupType = 2 Then
                DataGridView.Rows(9).Cells(1).Value = obj.Another
            ElseIf programList.groupType = 4 Then
                DataGridView.Rows(9).Cells(1).Value = obj.Another
            End If

            ' Palette type 4 reuses rows 6 and 7 under new captions and hides row 8. CellPainting
            ' treats R as a level on the umber color for this type.
            If Common.getPaletteType(programList.groupType) = 4 Then
                DataGridView.Rows(6).Cells(0).Value = "Umber"
                DataGridView.Rows(7).Cells(0).Value = "White"
                DataGridView.Rows(8).Visible = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps the entered cell, from the event. Rows 6 to 9 hold 0-255 numbers (inputMode
    ''' 1); the rest hold time codes (inputMode 0).
    ''' </summary>
    Private Sub DataGridView_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex
        ' Rows 0 and 5 also get mode 0, but both are read-only, so no edit ends on them.
        Select Case selectRow
            Case 6, 7, 8, 9
                inputMode = 1
            Case Else
                inputMode = 0
        End Select
    End Sub

    ''' <summary>
    ''' Paints by hand only when the background part is requested for a real cell. Otherwise, or
    ''' when no branch sets e.Handled, the grid paints the cell normally.
    ''' </summary>
    Private Sub DataGridView_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim g As Graphics = e.Graphics
        Dim c As Color
        Dim pp As DataGridViewPaintParts
        Dim b, p, flag As Boolean
        b = False
        p = False
        If e.ColumnIndex >= 0 AndAlso _
           e.RowIndex >= 0 AndAlso _
           (e.PaintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            If e.ColumnIndex = 0 Then
                ' A selected label cell is flagged so its selection highlight can be replaced by
                ' the plain stripe color below.
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = DataGridViewPaintParts.SelectionBackground AndAlso _
                   (e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected Then
                    b = True
                End If
            Else
                If e.RowIndex = 5 Then
                    If Common.getPaletteType(programList.groupType) = 4 Then
                        ' For palette type 4 the swatch is the umber color at the level held in
                        ' BaseColor.R. Every other type paints BaseColor as it is.
                        c = Common.getColorFromLavel(Common.getUmberColor(), viewObject.BaseColor.R)
                    Else
                        c = viewObject.BaseColor
                    End If
                    p = True
                End If
                If p Then
                    ' The fill and the white border are both 2 pixels smaller than the cell, which
                    ' leaves a gap between neighbouring swatches.
                    Using br As New SolidBrush(c)
                        g.FillRectangle( _
                                     br, _
                                     e.CellBounds.X, _
                                     e.CellBounds.Y, _
                                     e.CellBounds.Width - 2, _
                                     e.CellBounds.Height - 2)
                    End Using
                    g.DrawRectangle( _
                                   Pens.White, _
                                   e.CellBounds.X, _
                                   e.CellBounds.Y, _
                                   e.CellBounds.Width - 2, _
                                   e.CellBounds.Height - 2)
                    ' Everything but the background is painted on top, and Handled stops the grid
                    ' from painting over the swatch.
                    pp = e.PaintParts And Not DataGridViewPaintParts.Background
                    e.Paint(e.ClipBounds, pp)
                    e.Handled = True
                End If
            End If
            If Not p Then
                Dim c2, i As Integer
                c2 = 0
                ' The stripe comes from counting the visible rows up to and including this one, so
                ' hidden rows do not break the alternation. With rows 6 to 8 hidden, row 9 is the
                ' seventh visible row.
                For i = 0 To e.RowIndex
                    If DataGridView.Rows(i).Visible Then
                        c2 = c2 + 1
                    End If
                Next
                If b Then
                    ' The count starts at 1, so the first visible row gets the default color and
                    ' the second the alternating one. Row 9 in the example above, with a count of
                    ' 7, gets DefaultCellStyle.
                    If ((c2) Mod 2 = 0) Then
                        Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    Else
                        Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    End If
                    ' The label is redrawn from CELL_STR_TABLE at a 1 by 4 pixel offset, in black
                    ' on the stripe color.
                    g.DrawString( _
                                 CELL_STR_TABLE(e.RowIndex), _
                                 DataGridView.DefaultCellStyle.Font, _
                                 Brushes.Black, _
                                 New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))
                    pp = e.PaintParts And Not DataGridViewPaintParts.Background
                    ' The error icon is left out as well as the background.
                    pp = pp And Not DataGridViewPaintParts.ErrorIcon
                    e.Paint(e.ClipBounds, pp)
                    e.Handled = True
                Else
                    flag = True
                    ' Only the first selected cell is left to default painting, so it keeps its
                    ' highlight. Every other cell is striped by hand.
                    If DataGridView.SelectedCells.Count > 0 Then
                        If DataGridView.SelectedCells(0).RowIndex = e.RowIndex And _
                           DataGridView.SelectedCells(0).ColumnIndex = e.ColumnIndex Then
                            flag = False
                        End If
                    End If
                    If flag Then
                        If ((c2) Mod 2 = 0) Then
                            Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                                g.FillRectangle(br, e.CellBounds)
                            End Using
                        Else
                            Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                                g.FillRectangle(br, e.CellBounds)
                            End Using
                        End If
                        pp = e.PaintParts And Not DataGridViewPaintParts.Background
                        e.Paint(e.ClipBounds, pp)
                        e.Handled = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on CellEndEdit. It checks and commits the value of the cell that CellEnter recorded. An
    ''' empty or bad entry restores the previous value and adds no undo entry.
    ''' </summary>
    Private Sub DataGridView_CellLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        Dim buf As New List(Of String)
        Dim timecodeStr, s() As String
        Dim timecodeD As Double
        Dim val, i, j As Integer
        Dim errorflag As Boolean
        Dim currentValue As String
        Dim undoObj As UnRedoObject
        Dim beforeValue As String

        beforeValue = ""
        errorflag = False

        ' Clears the flag that EditingControlShowing set when typing began.
        settingView.fInputpropertyCtrl = False


        If selectColumn >= 0 AndAlso selectRow >= 0 Then
            ' The previous value is read from the object, not the grid. Times use "H:m:s:f" so
            ' that timeCodeStringToInteger can turn them back into integers.
            If selectRow = 1 Then
                beforeValue = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 2 Then
                beforeValue = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 3 Then
                beforeValue = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 4 Then
                beforeValue = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 6 Then
                beforeValue = viewObject.BaseColor.R
            ElseIf selectRow = 7 Then
                beforeValue = viewObject.BaseColor.G
            ElseIf selectRow = 8 Then
                beforeValue = viewObject.BaseColor.B
            ElseIf selectRow = 9 Then
                beforeValue = viewObject.Another
            End If

            ' Undo layout: object index, row, old value and 0, then the new value and 0 once
            ' committed, then a snapshot of colorLoopList. Double-click entries use the same
            ' controlType 3.
            undoObj = New UnRedoObject
            undoObj.controlType = 3
            undoObj.objectBuffer.Add(viewObject)
            undoObj.parameterBuffer.Add(viewObjectId)
            undoObj.parameterBuffer.Add(selectRow)
            ' Color rows store the old value as a parsed integer. Time rows store it as a
            ' time-code integer.
            undoObj.parameterBuffer.Add(If(inputMode = 1, Integer.Parse(beforeValue), Common.timeCodeStringToInteger(beforeValue, main.time_punc)))
            undoObj.parameterBuffer.Add(0)

            With DataGridView
                ' Pulls the committed cell value before it is read below.
                .UpdateCellValue(selectColumn, selectRow)
                Try
                    currentValue = If(IsDBNull(DataGridView.Rows(selectRow).Cells(selectColumn).Value), Nothing, DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                    ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                    If currentValue = "" Then currentValue = Nothing : DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing
                    If currentValue Is Nothing Then
                        errorflag = True
                        Exit Try
                    ElseIf inputMode = 0 Then
                        ' The normalized text is split on ':' and then '.', and it must give
                        ' exactly four pieces. "00:01:02.50" gives 00, 01, 02 and 50, while
                        ' "01:02" gives two pieces and is refused.
                        timecodeStr = Common.analyzeStringToTimeCode(currentValue, main.time_punc)
                        s = timecodeStr.Trim.Split(":"c)
                        For i = 0 To s.Length - 1
                            If s(i).IndexOf("."c) = -1 Then
                                buf.Add(s(i))
                            Else
                                For Each work2 In s(i).Split("."c)
                                    buf.Add(work2)
                                Next
                            End If
                        Next

                        If buf.Count <> 4 Then
                            Common.showOkDialog("", "入力されたデータが不正です。")
                            ' Restores the old time and leaves at once, so no undo entry is made
                            ' and no view is refreshed.
                            DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(beforeValue, main.time_punc), main.time_punc, "H:m:s:x", False)
                            DataGridView.UpdateCellValue(selectColumn, selectRow)
                            Exit Sub
                        End If
                        If selectRow = 1 Then
                            ' A new start keeps the duration. The span from start to start plus
                            ' Duration must not overlap another color object, with this object
                            ' excluded by viewObjectId, and must end within timeline_len. With
                            ' timeline_len 1000 and Duration 200, a start of 900 ends at 1100 and
                            ' is refused.
                            If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(timecodeStr, main.time_punc), Common.timeCodeStringToInteger(timecodeStr, main.time_punc) + viewObject.Duration, viewObjectId) Then
                                Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                                errorflag = True
                            ElseIf Common.timeCodeStringToInteger(timecodeStr, main.time_punc) + viewObject.Duration > settingView.timeline_len Then
                                Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                errorflag = True
                            End If
                        ElseIf selectRow = 2 Then
                            ' A new duration keeps the start. It is checked for overlap and for
                            ' start plus duration within timeline_len, and a zero duration is
                            ' refused.
                            If programList.checkColorObjectTimeIntersects(viewObject.StartTime, viewObject.StartTime + Common.timeCodeStringToInteger(timecodeStr, main.time_punc), viewObjectId) Then
                                Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                                errorflag = True
                            ElseIf Common.timeCodeStringToInteger(timecodeStr, main.time_punc) + viewObject.StartTime > settingView.timeline_len Then
                                Common.showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                                errorflag = True
                            ElseIf Common.timeCodeStringToInteger(timecodeStr, main.time_punc) = 0 Then
                                Common.showOkDialog("", "入力されたデータが不正です。")
                                errorflag = True
                            End If
                        ElseIf selectRow = 3 Then
                            ' A new end keeps the duration, so the start becomes end minus
                            ' Duration. The end must stay within timeline_len, and the start must
                            ' not fall below 0.
                            If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(timecodeStr, main.time_punc) - viewObject.Duration, Common.timeCodeStringToInteger(timecodeStr, main.time_punc), viewObjectId) Then
                                Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                                errorflag = True
                            ElseIf Common.timeCodeStringToInteger(timecodeStr, main.time_punc) > settingView.timeline_len Then
                                Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                errorflag = True
                            ElseIf Common.timeCodeStringToInteger(timecodeStr, main.time_punc) - viewObject.Duration < 0 Then
                                Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                errorflag = True
                            End If
                        ElseIf selectRow = 4 Then
                            ' The fade-in may equal the duration but not exceed it.
                            If Common.timeCodeStringToInteger(timecodeStr, main.time_punc) > viewObject.Duration Then
                                Common.showOkDialog("", "フェードインがデータ長を超えます。")
                                errorflag = True
                            End If
                        End If
                    ElseIf inputMode = 1 Then
                        If selectRow = 6 Then
                            ' The cell holds text from CellBeginEdit and is converted on
                            ' assignment. Non-numeric text raises InvalidCastException and
                            ' oversized digits raise OverflowException, and both are caught below
                            ' as invalid input. The parsed value is kept in val for the undo
                            ' entry.
                            val = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                            ' Each channel, and the row 9 value, must lie between 0 and 255
                            ' inclusive.
                            If val < 0 Or val > 255 Then
                                Common.showOkDialog("", "入力された値が規定値外です。")
                                errorflag = True
                            End If
                        ElseIf selectRow = 7 Then
                            val = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                            If val < 0 Or val > 255 Then
                                Common.showOkDialog("", "入力された値が規定値外です。")
                                errorflag = True
                            End If
                        ElseIf selectRow = 8 Then
                            val = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                            If val < 0 Or val > 255 Then
                                Common.showOkDialog("", "入力された値が規定値外です。")
                                errorflag = True
                            End If
                        ElseIf selectRow = 9 Then
                            val = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                            If val < 0 Or val > 255 Then
                                Common.showOkDialog("", "入力された値が規定値外です。")
                                errorflag = True
                            End If
                        End If
                    End If
                Catch ex As OverflowException
                    Common.showOkDialog("", "入力されたデータが不正です。")
                    errorflag = True
                Catch ex As InvalidCastException
                    Common.showOkDialog("", "入力されたデータが不正です。")
                    errorflag = True
                End Try
                ' Commit path. Each branch writes the object, reformats the affected rows in
                ' "H:m:s:x" and appends the new value plus 0 to the undo entry.
                If Not errorflag Then
                    If selectRow = 1 Then
                        timecodeStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                        viewObject.StartTime = Common.timeCodeStringToInteger(timecodeStr, main.time_punc)
                        ' Moving the start moves the end by the same amount, and the duration is
                        ' unchanged.
                        viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                        DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                        DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                        undoObj.parameterBuffer.Add(viewObject.StartTime)
                        undoObj.parameterBuffer.Add(0)
                    ElseIf selectRow = 2 Then
                        ' The fade-in is kept as a percentage of the duration. A fade-in of 50
                        ' over 200 is 25 percent, so a new duration of 400 gives a fade-in of 100.
                        timecodeD = viewObject.FadeInTime / (viewObject.Duration / 100)
                        timecodeStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                        val = Common.timeCodeStringToInteger(timecodeStr, main.time_punc) - viewObject.Duration
                        viewObject.Duration = Common.timeCodeStringToInteger(timecodeStr, main.time_punc)
                        viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                        viewObject.FadeInTime = timecodeD * (viewObject.Duration / 100)
                        DataGridView.Rows(2).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
                        DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                        DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:x", False)
                        undoObj.parameterBuffer.Add(viewObject.Duration)
                        undoObj.parameterBuffer.Add(0)
                    ElseIf selectRow = 3 Then
                        timecodeStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                        val = Common.timeCodeStringToInteger(timecodeStr, main.time_punc) - viewObject.EndTime
                        viewObject.EndTime = Common.timeCodeStringToInteger(timecodeStr, main.time_punc)
                        ' Moving the end moves the start, and the duration is unchanged.
                        viewObject.StartTime = viewObject.EndTime - viewObject.Duration
                        DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                        DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                        undoObj.parameterBuffer.Add(viewObject.EndTime)
                        undoObj.parameterBuffer.Add(0)
                    ElseIf selectRow = 4 Then
                        timecodeStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                        viewObject.FadeInTime = Common.timeCodeStringToInteger(timecodeStr, main.time_punc)
                        DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:x", False)
                        undoObj.parameterBuffer.Add(viewObject.FadeInTime)
                        undoObj.parameterBuffer.Add(0)
                    ElseIf selectRow = 6 Then
                        ' The three-argument Color.FromArgb makes an opaque color. Only the edited
                        ' channel changes.
                        viewObject.BaseColor = Color.FromArgb( _
                                            DataGridView.Rows(selectRow).Cells(selectColumn).Value, _
                                            viewObject.BaseColor.G, _
                                            viewObject.BaseColor.B)
                        DataGridView.Rows(6).Cells(selectColumn).Value = viewObject.BaseColor.R
                        ' Refresh repaints row 5, so the swatch shows the new channel value.
                        DataGridView.Refresh()
                        undoObj.parameterBuffer.Add(val)
                        undoObj.parameterBuffer.Add(0)
                    ElseIf selectRow = 7 Then
                        viewObject.BaseColor = Color.FromArgb( _
                                            viewObject.BaseColor.R, _
                                            DataGridView.Rows(selectRow).Cells(selectColumn).Value, _
                                            viewObject.BaseColor.B)
                        DataGridView.Rows(7).Cells(selectColumn).Value = viewObject.BaseColor.G
                        DataGridView.Refresh()
                        undoObj.parameterBuffer.Add(val)
                        undoObj.parameterBuffer.Add(0)
                    ElseIf selectRow = 8 Then
                        viewObject.BaseColor = Color.FromArgb( _
                                            viewObject.BaseColor.R, _
                                            viewObject.BaseColor.G, _
                                            DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                        DataGridView.Rows(8).Cells(selectColumn).Value = viewObject.BaseColor.B
                        DataGridView.Refresh()
                        undoObj.parameterBuffer.Add(val)
                        undoObj.parameterBuffer.Add(0)
                    ElseIf selectRow = 9 Then
                        viewObject.Another = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                        ' For groupType 2, BaseColor becomes the gray for the row 9 value, so 128
                        ' gives (128, 128, 128).
                        If programList.groupType = 2 Then
                            viewObject.BaseColor = Color.FromArgb(viewObject.Another, viewObject.Another, viewObject.Another)
                        End If
                        DataGridView.Rows(9).Cells(selectColumn).Value = viewObject.Another
                        DataGridView.Refresh()
                        undoObj.parameterBuffer.Add(val)
                        undoObj.parameterBuffer.Add(0)
                    End If
                    ' Snapshot layout: the number of loop lists, then for each list its item count
                    ' followed by its items.
                    undoObj.parameterBuffer.Add(programList.colorLoopList.Count)
                    For i = 0 To programList.colorLoopList.Count - 1
                        undoObj.parameterBuffer.Add(programList.colorLoopList.Item(i).Count)
                        For j = 0 To programList.colorLoopList.Item(i).Count - 1
                            undoObj.parameterBuffer.Add(programList.colorLoopList.Item(i).Item(j))
                        Next
                    Next
                    ' Sorting can move the object, so the undo entry's first slot is set to its
                    ' index after the sort.
                    programList.fSort = True
                    programList.sortColorObjectList()
                    undoObj.parameterBuffer(0) = programList.colorObjectList.IndexOf(viewObject)
                    settingView.addUndoObject(undoObj)
                    programList.refreshView()
                    main.refreshView()
                    settingView.refreshView()
                Else
                    ' Time rows go back to display format, converted from the "f" string. Numeric
                    ' rows get the old value back as it was.
                    If inputMode = 0 Then
                        DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(beforeValue, main.time_punc), main.time_punc, "H:m:s:x", False)
                    Else
                        DataGridView.Rows(selectRow).Cells(selectColumn).Value = beforeValue
                    End If
                    DataGridView.UpdateCellValue(selectColumn, selectRow)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a double-click of the value cell of row 5. The indexes come from the last
    ''' selected cell. With no selection both stay 0, which fails the column test.
    ''' </summary>
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick
        Dim column, row As Integer
        Dim selectObj As UnRedoObject

        selectObj = New UnRedoObject()

        For Each dc As DataGridViewCell In DataGridView.SelectedCells
            row = dc.RowIndex
            column = dc.ColumnIndex
        Next

        If row >= 0 AndAlso column >= 0 Then
            If column = 1 AndAlso row = 5 Then
                ' Called as soon as the swatch is double-clicked, before the dialog opens and
                ' whatever its result.
                main.startGroupSimulate()

                ' This undo entry holds the old ARGB and Another after the row. The new pair is
                ' appended only when a dialog returns OK, so a cancel records nothing.
                selectObj.controlType = 3
                selectObj.objectBuffer.Add(viewObject)
                selectObj.parameterBuffer.Add(viewObjectId)
                selectObj.parameterBuffer.Add(row)
                selectObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                selectObj.parameterBuffer.Add(viewObject.Another)

                ' Palette type 0 returns only Another, and BaseColor is then derived from it by
                ' getAnotherColor with the timeline's anotherType.
                If Common.getPaletteType(programList.groupType) = 0 Then
                    main.onePaletteWindow.groupId = programList.myId
                    main.onePaletteWindow.setColorParam( _
                                                        viewObject.Another, _
                                                        main.paletteHistory(programList.groupType), _
                                                        main.paletteUserColor(programList.groupType), _
                                                        programList.anotherType _
                                                       )
                    If main.onePaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        viewObject.Another = main.onePaletteWindow.getAnother()
                        viewObject.BaseColor = Common.getAnotherColor(programList.anotherType, viewObject.Another)
                        main.refreshView()
                        settingView.refreshView()
                        ' Rebuilds the grid so the rows show the values just chosen.
                        setObjectProperty(viewObject, programList, viewObjectId)
                        selectObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                        selectObj.parameterBuffer.Add(viewObject.Another)
                        settingView.addUndoObject(selectObj)
                    End If
                ElseIf Common.getPaletteType(programList.groupType) = 2 Then
                    main.rgwPaletteWindow.groupId = programList.myId
                    main.rgwPaletteWindow.setColorParam( _
                                                        viewObject.BaseColor, _
                                                        viewObject.Another, _
                                                        main.paletteHistory(programList.groupType), _
                                                        main.paletteUserColor(programList.groupType) _
                                                       )
                    If main.rgwPaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        viewObject.BaseColor = main.rgwPaletteWindow.getColor()
                        viewObject.Another = main.rgwPaletteWindow.getAnother()
                        main.refreshView()
                        settingView.refreshView()
                        setObjectProperty(viewObject, programList, viewObjectId)
                        selectObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                        selectObj.parameterBuffer.Add(viewObject.Another)
                        settingView.addUndoObject(selectObj)
                    End If
                ElseIf Common.getPaletteType(programList.groupType) = 4 Then
                    main.uwPalette.groupId = programList.myId
                    main.uwPalette.setColorParam( _
                                                viewObject.BaseColor, _
                                                viewObject.Another, _
                                                main.paletteHistory(programList.groupType), _
                                                main.paletteUserColor(programList.groupType)
                                                )
                    If main.uwPalette.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        viewObject.BaseColor = main.uwPalette.getColor()
                        viewObject.Another = 0
                        main.refreshView()
                        settingView.refreshView()
                        setObjectProperty(viewObject, programList, viewObjectId)
                        selectObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                        selectObj.parameterBuffer.Add(viewObject.Another)
                        settingView.addUndoObject(selectObj)
                    End If
                Else
                    ' Every other palette type uses the general palette window, which returns both
                    ' the color and Another.
                    main.paletteWindow.groupId = programList.myId
                    main.paletteWindow.setColorParam( _
                                                     viewObject.BaseColor, _
                                                     main.paletteHistory(programList.groupType), _
                                                     main.paletteUserColor(programList.groupType), _
                                                     programList.anotherType, _
                                                     viewObject.Another
                                                    )
                    If main.paletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        viewObject.BaseColor = main.paletteWindow.getColor()
                        viewObject.Another = main.paletteWindow.getAnother()
                        main.refreshView()
                        settingView.refreshView()
                        setObjectProperty(viewObject, programList, viewObjectId)
                        selectObj.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                        selectObj.parameterBuffer.Add(viewObject.Another)
                        settingView.addUndoObject(selectObj)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub DataGridView_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles DataGridView.CellBeginEdit
        ' A number is edited as text, as .NET parses these cells, so the end-edit checks see the input.
        With DataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
            .Value = CStr(.Value)
        End With
    End Sub

    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        Dim column, row As Integer
        Dim dgv As DataGridView
        Dim tb As DataGridViewTextBoxEditingControl
        For Each dc As DataGridViewCell In DataGridView.SelectedCells
            row = dc.RowIndex
            column = dc.ColumnIndex
        Next

        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            dgv = DirectCast(sender, DataGridView)
            tb = DirectCast(e.Control, DataGridViewTextBoxEditingControl)

            ' The handler is removed before it may be added again, because the grid reuses one
            ' editing control. Without this, KeyPress would be subscribed again each time typing
            ' began.
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
            ' Only the value column "Column2" gets the key filter and marks input as in progress.
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters keys by the inputMode that CellEnter set. A key that is not allowed is swallowed by
    ''' setting Handled.
    ''' </summary>
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If inputMode = 0 Then
            ' Not covers the whole comparison with False, so this is true for a non-digit. Mode 0
            ' lets through digits, backspace, ':' and '.', so 'a' is dropped and '5' passes.
            If Not (e.KeyChar < "0"c OrElse e.KeyChar > "9"c) = False AndAlso _
               e.KeyChar <> ControlChars.Back AndAlso _
               e.KeyChar <> ":"c AndAlso _
               e.KeyChar <> "."c Then
                e.Handled = True
            End If
        ElseIf inputMode = 1 Then
            ' Mode 1 allows only digits and backspace.
            If Not (e.KeyChar < "0"c OrElse e.KeyChar > "9"c) = False AndAlso _
               e.KeyChar <> ControlChars.Back Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Control.Update repaints any invalidated parts of the grid at once instead of waiting for the
    ''' message loop.
    ''' </summary>
    Public Sub updateGridView()
        DataGridView.Update()
    End Sub

    ''' <summary>
    ''' Stops the label column from holding the current cell. Setting CurrentCell to Nothing raises
    ''' this event again, and the IsNot Nothing check ends that second pass.
    ''' </summary>
    Private Sub DataGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.SelectionChanged
        If DataGridView.CurrentCell IsNot Nothing AndAlso DataGridView.CurrentCell.ColumnIndex = 0 Then
            DataGridView.CurrentCell = Nothing
        End If
    End Sub
End Class
