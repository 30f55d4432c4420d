''' <summary>
''' Shows and edits one ChaseEffect in a two-column grid. The grid has the nine fixed rows named by
''' CELL_STR_TABLE, followed by one row per entry in the effect's ColorTable. setParam must first
''' supply the main form and timeline setting, and setObjectProperty then binds the effect, its
''' ProgramTimeLine and its index. CellEnter records the chosen cell and an input mode, which both
''' the key filter and the end-edit handler read. End-edit validates the text, writes it into the
''' effect, records an undo entry and re-sorts the timeline. Double-clicking a colour row opens a
''' user-effect or palette dialog, while CellPainting draws each colour row from the effect's tables
''' rather than from cell text.
''' </summary>
Public Class ChaseEffectPropertyControl
    Private Const OBJECT_TYPE_NAME As String = "チェイスエフェクト"

    ''' <summary>
    ''' Labels of the fixed rows, in row order. Its length (9) is also the index of the first colour
    ''' row everywhere below, so row 9 shows ColorTable(0), row 10 ColorTable(1), and so on. The
    ''' handlers hard-code rows 1 to 8 by position, so reordering this table changes what they edit.
    ''' </summary>
    Private CELL_STR_TABLE() As String = {"オブジェクト", "スタート", "レンジ", "エンド", "フェード", "方向", "カラー補完", "フィクスチャワイド", "カラー数"}
    Private CELL_DELAY_TABLE() As String = {"10", "9", "8", "7", "6", "5", "4", "3", "2", "1"}

    Dim img As Image
    Dim main As MainForm
    Dim settingView As ProgramTimeLineSetting

    Dim viewObject As ChaseEffect
    Dim programList As ProgramTimeLine
    ''' <summary>
    ''' Index given to setObjectProperty. It is stored as the first undo parameter and passed to
    ''' checkColorObjectTimeIntersects along with each candidate interval.
    ''' </summary>
    Dim viewObjectId As Integer
    ''' <summary>
    ''' The row and column here are set by CellEnter, or by DoubleClick from the selected cells. The
    ''' end-edit handler works on this cell rather than on its own event arguments, and returns at
    ''' once if either index is negative.
    ''' </summary>
    Dim selectColumn As Integer
    Dim selectRow As Integer
    Dim inputMode As Integer ' 0:TimeCode 1:Number 3:ComboBox

    Private dirComboBox As DataGridViewComboBoxColumn
    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Must run before setObjectProperty. The time-code formatting there and in end-edit reads
    ''' main.time_punc, and validation, undo and refresh go through settingView.
    ''' </summary>
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        main = _main
        settingView = setting
    End Sub


    '   カラーオブジェクトのプロパティをクリア
    Public Sub clearObjectProperty()
        ' Removes every row, fixed and colour alike; setObjectProperty rebuilds them all.
        DataGridView.Rows.Clear()
    End Sub

    '   オブジェクトのプロパティ表示
    Public Sub setObjectProperty(ByVal obj As ChaseEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)
        Dim data(2) As String
        ' Saved so the view can return to the same place after the rows are rebuilt below.
        Dim scroll As Integer = DataGridView.FirstDisplayedScrollingRowIndex

        ' The effect and its index are kept for the end-edit, paint and double-click handlers,
        ' while programList is only set at the very end.
        viewObject = obj
        viewObjectId = index

        With DataGridView
            .Rows.Clear()
            ' Adds one row per CELL_STR_TABLE label with an empty value; the values are then
            ' filled in below by fixed row number.
            For i As Integer = 0 To CELL_STR_TABLE.Length - 1
                data(0) = CELL_STR_TABLE(i)
                data(1) = ""
                .Rows.Add(data)
            Next
            ' Row 0 only names the object type and can't be edited.
            .Rows(0).Cells(1).Value = OBJECT_TYPE_NAME : .Rows(0).Cells(1).ReadOnly = True

            ' Times are shown in the "H:m:s:x" format, while end-edit reads the old value back in
            ' "H:m:s:f". Both use main.time_punc as the separator.
            .Rows(1).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)

            .Rows(2).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)

            .Rows(3).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)

            .Rows(4).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.FadeTime, main.time_punc, "H:m:s:x", False)
            ' Rows 8 and 7 are filled out of table order: the colour count comes from
            ' ColorTable.Count and the fixture width from FixtureWidth.
            .Rows(8).Cells(1).Value = obj.ColorTable.Count
            .Rows(7).Cells(1).Value = obj.FixtureWidth

            ' Fresh combo cells replace the direction and complement cells on every call, after
            ' the rows were cleared, so their item lists never build up. DirInfo 0 shows "昇順" and
            ' any other value "降順"; end-edit maps these back to 0 and 1.
            Me.DataGridView(1, 5) = New DataGridViewComboBoxCell()
            Me.DataGridView(1, 5).ReadOnly = False
            CType(Me.DataGridView(1, 5), DataGridViewComboBoxCell).Items.Add("昇順")
            CType(Me.DataGridView(1, 5), DataGridViewComboBoxCell).Items.Add("降順")
            CType(Me.DataGridView(1, 5), DataGridViewComboBoxCell).Value = If(obj.DirInfo = 0, "昇順", "降順")


            ' ColorComplement 0 shows "なし" and anything else "あり"; end-edit stores 1 only for
            ' "あり".
            Me.DataGridView(1, 6) = New DataGridViewComboBoxCell()
            Me.DataGridView(1, 6).ReadOnly = False
            CType(Me.DataGridView(1, 6), DataGridViewComboBoxCell).Items.Add("なし")
            CType(Me.DataGridView(1, 6), DataGridViewComboBoxCell).Items.Add("あり")
            CType(Me.DataGridView(1, 6), DataGridViewComboBoxCell).Value = If(obj.ColorComplement = 0, "なし", "あり")

            ' Adds one read-only row per colour, numbered from 1: with three colours, rows 9, 10
            ' and 11 read カラー1 to カラー3. Their cells stay empty because CellPainting draws the
            ' colour.
            For i As Integer = 0 To obj.ColorTable.Count - 1
                data(0) = "カラー" & (i + 1)
                data(1) = ""
                .Rows.Add(data)
                .Rows(CELL_STR_TABLE.Length + i).Cells(1).ReadOnly = True
            Next
        End With
        ' The saved position is only reapplied when it is above 0 and below the last row index.
        ' With 12 rows, a saved 5 is restored, while a saved 0 or 11 is ignored.
        If scroll > 0 And scroll < DataGridView.Rows.Count - 1 Then
            DataGridView.FirstDisplayedScrollingRowIndex = scroll
        End If
        ' CellPainting reads programList.groupType on every paint, so painting depends on this
        ' having been set.
        programList = list
    End Sub


    ''' <summary>
    ''' Rebuilds only the colour rows after the colour count changes, leaving rows 0 to 8 and their
    ''' values alone. End-edit schedules it through BeginInvoke rather than calling it during the
    ''' edit.
    ''' </summary>
    Public Sub updatePropertyColorCell()
        Dim data(2) As String
        Dim scroll As Integer = DataGridView.FirstDisplayedScrollingRowIndex

        With DataGridView
            ' Removes Rows.Count - 9 rows from the end, which is every colour row. With 12 rows
            ' the loop runs for i = 1 to 3 and leaves the 9 fixed rows; with exactly 9 rows the
            ' range 1 to 0 is empty.
            For i As Integer = 1 To .Rows.Count - 9
                .Rows.RemoveAt(.Rows.Count - 1)
            Next
            ' New rows get the same labels and read-only rule as in setObjectProperty, sized from
            ' the current ColorTable.
            For i As Integer = 0 To viewObject.ColorTable.Count - 1
                data(0) = "カラー" & (i + 1)
                data(1) = ""
                .Rows.Add(data)
                .Rows(CELL_STR_TABLE.Length + i).Cells(1).ReadOnly = True
            Next
        End With
        If scroll > 0 And scroll < DataGridView.Rows.Count - 1 Then
            DataGridView.FirstDisplayedScrollingRowIndex = scroll
        End If
    End Sub

    '   DataGridView CellEnter Process
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter

        ' The entered cell, from the event (the selection may not have moved yet). Its row and
        ' column are used later by end-edit and double-click.
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex
        ' Rows 7 and 8 take plain numbers, and rows 5 and 6 are combo boxes. Every other row,
        ' including row 0 and the colour rows, is treated as a time code. The key filter and
        ' end-edit both branch on this mode.
        If selectRow = 8 Or selectRow = 7 Then
            inputMode = 1
        ElseIf selectRow = 5 Or selectRow = 6 Then
            inputMode = 3
        Else
            inputMode = 0
        End If
    End Sub
    
    '   DataGridView CellPaint Process
    Private Sub DataGridView_CellPainting(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim g As Graphics = e.Graphics
        Dim fSelectColor As Boolean = False
        Dim cellColor As Color
        Dim index As Integer = 0
        ' Created on each paint call and disposed at the end of the method; it is only used to
        ' draw a user-effect name.
        Dim newFont As New Font("MS UI Gothic", 9)
        ' The palette type derived from the group type decides how a colour row is drawn. Type 4
        ' uses two bytes of the stored colour, while type 1 (with anotherType not -1) and type 2
        ' add a small square for the another value.
        Dim paletteType As Integer = Common.getPaletteType(programList.groupType)
        'デフォルトの描画が必要な場合
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso _
            (e.PaintParts And DataGridViewPaintParts.Background) = _
            DataGridViewPaintParts.Background Then
            ' Column 0 is only flagged here; its repaint without selection colour happens after
            ' this block.
            If e.ColumnIndex = 0 Then
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) _
                    = DataGridViewPaintParts.SelectionBackground AndAlso _
                    (e.State And DataGridViewElementStates.Selected) = _
                    DataGridViewElementStates.Selected Then
                    fSelectColor = True
                End If
            Else
                'パーツをすべて描画する場合
                Dim bColor As Boolean = False
                ' Only colour rows (index 9 and up) are drawn by hand; the fixed rows in column 1
                ' fall through to default painting. Row 10, for example, maps to colour index 1.
                If e.RowIndex > CELL_STR_TABLE.Length - 1 Then
                    index = e.RowIndex - CELL_STR_TABLE.Length
                    If paletteType = 4 Then
                        ' With palette type 4, the cell is filled with getColorFromLavel of
                        ' getUmberColor and the stored colour's R byte. The G byte drives the
                        ' centre square below.
                        cellColor = Common.getColorFromLavel(Common.getUmberColor(), viewObject.ColorTable(index).R)
                    Else
                        cellColor = viewObject.ColorTable(index)
                    End If
                    bColor = True
                End If
                '背景を塗る
                If bColor Then
                    ' The fill leaves a 2-pixel margin on the right and bottom, matching the white
                    ' outline drawn after it.
                    Using fillBrush As New SolidBrush(cellColor)
                        g.FillRectangle(fillBrush, _
                            e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    End Using
                    ' The 10 by 10 square is centred by halving width and height with a right
                    ' shift and stepping back 5 pixels. For a 120 by 22 cell at the origin, the
                    ' square starts at (55, 6).
                    If paletteType = 4 Then
                        cellColor = Common.getColorFromLavel(Color.White, viewObject.ColorTable(index).G)

                        Using centerBrush As New SolidBrush(cellColor)
                            g.FillRectangle(centerBrush, _
                                e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(Pens.Black, _
                            e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    ElseIf paletteType = 1 And Not (programList.anotherType = -1) Or paletteType = 2 Then
                        Using anotherBrush As New SolidBrush(Common.getAnotherColor(programList.anotherType, viewObject.AnotherTable(index)))
                            g.FillRectangle(anotherBrush, _
                                e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(Pens.Black, _
                            e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    End If

                    g.DrawRectangle(Pens.White, _
                        e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    ' Default painting still runs afterwards for everything except the background,
                    ' so the grid draws its remaining parts over the hand-filled colour.
                    Dim _PaintParts As DataGridViewPaintParts = _
                        e.PaintParts And Not DataGridViewPaintParts.Background
                    'ユーザー情報があったら再描画
                    If viewObject.UserColorFlags(index) <> -1 Then
                        Dim colorUserStr As String = settingView.userEffectList(viewObject.UserColorFlags(index)).EffectName
                        Dim centerColor As New SolidBrush(Common.ToBackColor(cellColor))
                        Common.drawStringTopCenter(g, newFont, centerColor, colorUserStr, e.CellBounds.X + e.CellBounds.Width / 2, e.CellBounds.Y + 5)
                        centerColor.Dispose()
                    End If

                    e.Paint(e.ClipBounds, _PaintParts)
                    ' Marking the event handled stops the grid from painting the cell again over
                    ' the custom drawing.
                    e.Handled = True
                End If
            End If
        End If

        '描画が必要なものを塗る
        If fSelectColor Then
            ' Even rows use the default back colour and odd rows the alternating one, matching the
            ' grid's own striping.
            If e.RowIndex Mod 2 = 0 Then
                Using backBrush As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                    g.FillRectangle(backBrush, e.CellBounds)
                End Using
            Else
                Using altBrush As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                    g.FillRectangle(altBrush, e.CellBounds)
                End Using
            End If
            If e.RowIndex <= CELL_STR_TABLE.Length - 1 Then
                g.DrawString(CELL_STR_TABLE(e.RowIndex), DataGridView.DefaultCellStyle.Font, _
                    Brushes.Black, New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))
            Else
                ' The & binds more loosely than -, so the number is RowIndex - 8. Row 9 reads
                ' カラー1, the same label setObjectProperty gives it.
                g.DrawString("カラー" & e.RowIndex - (CELL_STR_TABLE.Length - 1), DataGridView.DefaultCellStyle.Font, _
                    Brushes.Black, New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))
            End If
            DataGridView.CurrentCell = Nothing
            Dim _PaintParts As DataGridViewPaintParts = _
                e.PaintParts And Not DataGridViewPaintParts.Background
            ' Content foreground is left out because the label text was already drawn above.
            _PaintParts = _PaintParts And Not DataGridViewPaintParts.ContentForeground
            e.Paint(e.ClipBounds, _PaintParts)
            e.Handled = True
        End If

        newFont.Dispose()
    End Sub

    '   DataGridView CellLeave Process
    Private Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        Dim timeCode As String = ""
        Dim timeCodeNum As Integer
        Dim preString As String = ""
        Dim strBuff() As String
        Dim timeCodeBuff As New List(Of String)
        Dim focusOutFlag As Boolean = False
        Dim span As Integer

        Dim unredoObj As New UnRedoObject

        ' Clears the flag set by EditingControlShowing when a text editor opened in Column2.
        settingView.fInputpropertyCtrl = False

        If selectColumn < 0 OrElse selectRow < 0 Then
            Return
        End If

        ' The old value is captured as text before the cell is read: times as "H:m:s:f" strings
        ' and other rows as the integer rendered as a string. It feeds both the undo entry and any
        ' restore of the cell.
        If selectRow = 1 Then
            preString = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
        ElseIf selectRow = 2 Then
            preString = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
        ElseIf selectRow = 3 Then
            preString = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
        ElseIf selectRow = 4 Then
            preString = Common.timeCodeIntegerToString(viewObject.FadeTime, main.time_punc, "H:m:s:f", False)
        ElseIf selectRow = 5 Then
            preString = CType(viewObject.DirInfo, String)
        ElseIf selectRow = 6 Then
            preString = CType(viewObject.ColorComplement, String)
        ElseIf selectRow = 8 Then
            preString = CType(viewObject.ColorTable.Count, String)
        ElseIf selectRow = 7 Then
            preString = CType(viewObject.FixtureWidth, String)
        End If

        ' Undo layout for controlType 3: viewObjectId (replaced by the sorted index near the end),
        ' the row, the old value and 0. The new value and 0 are added per row below, followed by
        ' the colorLoopList snapshot. Row 8 also inserts the old colour table before the snapshot.
        With unredoObj
            .controlType = 3
            .objectBuffer.Add(viewObject)
            .parameterBuffer.Add(viewObjectId)
            .parameterBuffer.Add(selectRow)   ' sub id
            ' Time rows store the old value as an integer time code, while combo and number rows
            ' parse preString straight back to Integer.
            If inputMode = 0 Then
                .parameterBuffer.Add(Common.timeCodeStringToInteger(preString, main.time_punc))
            Else
                .parameterBuffer.Add(Integer.Parse(preString))
            End If
            .parameterBuffer.Add(0)   ' sub id 2
        End With
        DataGridView.UpdateCellValue(selectColumn, selectRow)

        Dim inputText As String

        Try
            If Not IsDBNull(DataGridView.Rows(selectRow).Cells(selectColumn).Value) Then
                inputText = CType(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String)
            End If
            ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
            If inputText = "" Then inputText = Nothing : DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing
            ' Empty input is not treated as an error; it just restores the previous value.
            If inputText Is Nothing Then
                focusOutFlag = True
            ElseIf inputMode = 0 Then
                '入力されたタイムコードを秒ミリ秒で取得
                timeCode = Common.analyzeStringToTimeCode(inputText, main.time_punc)
                ' The time code is split on ':' and then on '.', and exactly four parts are
                ' required. A result of "0:01:02.50" gives 0, 01, 02 and 50, while "01:02" gives
                ' only two parts and is rejected.
                strBuff = timeCode.Trim().Split(":"c)
                For n As Integer = 0 To strBuff.Length - 1
                    If strBuff(n).IndexOf("."c) = -1 Then
                        timeCodeBuff.Add(strBuff(n))
                    Else
                        Dim st As String() = strBuff(n).Split("."c)
                        For k As Integer = 0 To st.Length - 1
                            timeCodeBuff.Add(st(k))
                        Next
                    End If
                Next
                If timeCodeBuff.Count <> 4 Then
                    Common.showOkDialog("エラー", "入力されたデータが不正です。")
                    ' The cell is reset from preString, converted to an integer and formatted
                    ' again in the display format. The handler then returns without touching the
                    ' effect or the undo list.
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(preString, main.time_punc), main.time_punc, "H:m:s:x", False)
                    DataGridView.UpdateCellValue(selectColumn, selectRow)
                    Return
                End If
            End If

            If selectRow = 1 Then ' スタート
                ' A new start is checked as the interval from start to start + Duration against
                ' checkColorObjectTimeIntersects, and that end must not pass timeline_len.
                timeCodeNum = Common.timeCodeStringToInteger(timeCode, main.time_punc)
                If programList.checkColorObjectTimeIntersects(timeCodeNum, timeCodeNum + viewObject.Duration, viewObjectId) Then
                    Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                    focusOutFlag = True
                ElseIf (timeCodeNum + viewObject.Duration) > settingView.timeline_len Then
                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                    focusOutFlag = True
                End If
            ElseIf selectRow = 2 Then ' 範囲
                ' A new duration keeps the start fixed. It must not overlap other objects, must
                ' keep start + duration within timeline_len, and must not be zero.
                timeCodeNum = Common.timeCodeStringToInteger(timeCode, main.time_punc)
                If programList.checkColorObjectTimeIntersects(viewObject.StartTime, viewObject.StartTime + timeCodeNum, viewObjectId) Then
                    Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                    focusOutFlag = True
                ElseIf (Common.timeCodeStringToInteger(timeCode, main.time_punc) + viewObject.StartTime) > settingView.timeline_len Then
                    Common.showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                    focusOutFlag = True
                ElseIf Common.timeCodeStringToInteger(timeCode, main.time_punc) = 0 Then
                    Common.showOkDialog("", "入力されたデータが不正です。")
                    focusOutFlag = True
                End If
            ElseIf selectRow = 3 Then ' エンド
                ' A new end keeps the duration fixed, so the implied start is end - Duration. For
                ' example, end 500 with Duration 200 is checked as 300 to 500, and it is rejected
                ' if that start falls below 0.
                If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(timeCode, main.time_punc) - viewObject.Duration, Common.timeCodeStringToInteger(timeCode, main.time_punc), viewObjectId) Then
                    Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                    focusOutFlag = True
                ElseIf Common.timeCodeStringToInteger(timeCode, main.time_punc) > settingView.timeline_len Then
                    Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                    focusOutFlag = True
                ElseIf (Common.timeCodeStringToInteger(timeCode, main.time_punc) - viewObject.Duration) < 0 Then
                    Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                    focusOutFlag = True
                End If
            ElseIf selectRow = 4 Then ' フェード
            ElseIf selectRow = 8 Then
                ' The colour count must be above 0 and at most 20. The cell is reset to preString
                ' here as well as in the focus-out block.
                If CType(inputText, Double) <= 0 Then
                    Common.showOkDialog("エラー", "0以下の数値は入力できません。")
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = preString
                    DataGridView.UpdateCellValue(selectColumn, selectRow)
                    focusOutFlag = True
                ElseIf CType(inputText, Double) > 20 Then
                    Common.showOkDialog("", "設定可能な最大数[" & 20 & "]を超えています。")
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = preString
                    DataGridView.UpdateCellValue(selectColumn, selectRow)
                    focusOutFlag = True
                End If
            ElseIf selectRow = 7 Then 'フィクスチャワイド
                ' The fixture width must lie within 1 to 50 as a number, so 0 or 51 is rejected.
                If CType(inputText, Double) <= 0 Or CType(inputText, Double) > 50 Then
                    Common.showOkDialog("エラー", "1から" & CStr(50) & "の数値で入力して下さい。")
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = preString
                    DataGridView.UpdateCellValue(selectColumn, selectRow)
                    focusOutFlag = True
                End If
            End If
        Catch ex As OverflowException
            ' An overflowing value is treated like any other rejection, and the cell is restored
            ' below.
            Common.showOkDialog("", "入力されたデータが不正です。")
            focusOutFlag = True
        End Try

        Dim i As Integer
        Dim j As Integer

        ' Every rejection lands here. Time rows are rewritten in the display format from
        ' preString, other rows with preString as is, and nothing is changed or recorded for undo.
        If focusOutFlag Then
            If inputMode = 0 Then
                DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(preString, main.time_punc), main.time_punc, "H:m:s:x", False)
            Else
                DataGridView.Rows(selectRow).Cells(selectColumn).Value = preString
            End If
            DataGridView.UpdateCellValue(selectColumn, selectRow)
            Return
        End If

        '正常だったのでオブジェクトを更新
        If selectRow = 1 Then ' スタート
            ' The cell is parsed again from its value rather than reusing timeCodeNum. The end
            ' follows as start + Duration, and updateFadeTime runs after both are set.
            timeCode = Common.analyzeStringToTimeCode(CType(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), main.time_punc)
            viewObject.StartTime = Common.timeCodeStringToInteger(timeCode, main.time_punc)

            viewObject.EndTime = viewObject.StartTime + viewObject.Duration

            viewObject.updateFadeTime()

            ' Rows 1 and 3 are rewritten from the object, so the cells show its values in the
            ' display format.
            DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
            DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)

            'undo group
            unredoObj.parameterBuffer.Add(viewObject.StartTime)   ' 代入後の値
            unredoObj.parameterBuffer.Add(0)
        ElseIf selectRow = 2 Then
            timeCode = Common.analyzeStringToTimeCode(CType(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), main.time_punc)
            span = Common.timeCodeStringToInteger(timeCode, main.time_punc) - viewObject.Duration
            ' Changing the duration moves the end, not the start. The fade row is rewritten too,
            ' after updateFadeTime has run.
            viewObject.Duration = Common.timeCodeStringToInteger(timeCode, main.time_punc)

            viewObject.EndTime = viewObject.StartTime + viewObject.Duration

            viewObject.updateFadeTime()

            DataGridView.Rows(2).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
            DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.FadeTime, main.time_punc, "H:m:s:x", False)

            'undo group
            unredoObj.parameterBuffer.Add(viewObject.Duration)   ' 代入後の値
            unredoObj.parameterBuffer.Add(0)
        ElseIf selectRow = 3 Then
            timeCode = Common.analyzeStringToTimeCode(CType(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), main.time_punc)
            span = Common.timeCodeStringToInteger(timeCode, main.time_punc) - viewObject.EndTime
            ' Changing the end moves the start, so the duration stays the same.
            viewObject.EndTime = Common.timeCodeStringToInteger(timeCode, main.time_punc)
            viewObject.StartTime = viewObject.EndTime - viewObject.Duration
            viewObject.updateFadeTime()

            DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)

            'undo group
            unredoObj.parameterBuffer.Add(viewObject.EndTime)   ' 代入後の値
            unredoObj.parameterBuffer.Add(0)
        ElseIf selectRow = 4 Then
            timeCode = Common.analyzeStringToTimeCode(CType(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String), main.time_punc)
            ' The fade uses updateChaseFadePer instead of updateFadeTime, and only the fade row is
            ' rewritten.
            viewObject.FadeTime = Common.timeCodeStringToInteger(timeCode, main.time_punc)
            viewObject.updateChaseFadePer()
            DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.FadeTime, main.time_punc, "H:m:s:x", False)

            'undo group
            unredoObj.parameterBuffer.Add(viewObject.FadeTime)   ' 代入後の値
            unredoObj.parameterBuffer.Add(0)
        ElseIf selectRow = 5 Then
            ' Only "降順" maps to 1; any other text gives 0.
            If DataGridView.Rows(selectRow).Cells(selectColumn).Value = "降順" Then
                viewObject.DirInfo = 1
            Else
                viewObject.DirInfo = 0
            End If
            'undo group
            unredoObj.parameterBuffer.Add(viewObject.DirInfo)   ' 代入後の値
            unredoObj.parameterBuffer.Add(0)
        ElseIf selectRow = 6 Then
            viewObject.ColorComplement = If(DataGridView.Rows(selectRow).Cells(selectColumn).Value = "あり", 1, 0)
            'undo group
            unredoObj.parameterBuffer.Add(viewObject.ColorComplement)   ' 代入後の値
            unredoObj.parameterBuffer.Add(0)
        ElseIf selectRow = 7 Then
            ' Parsed as Integer here, after the Double range check above.
            viewObject.FixtureWidth = Integer.Parse(CType(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String))
            'undo group
            unredoObj.parameterBuffer.Add(viewObject.FixtureWidth)
            unredoObj.parameterBuffer.Add(0)
        ElseIf selectRow = 8 Then
            ' For the colour-count row, the new value is the cell text as typed. The old table
            ' (count, then each ARGB) is captured before setColorNum changes it.
            unredoObj.parameterBuffer.Add(DataGridView.Rows(selectRow).Cells(selectColumn).Value) ' 代入後の値
            unredoObj.parameterBuffer.Add(0)

            '色テーブルをundoObjに登録
            unredoObj.parameterBuffer.Add(viewObject.ColorTable.Count)
            ' The old table is stored as its count followed by each colour as ARGB, so undo has
            ' the previous colours. With 3 colours this adds 4 values.
            For i = 0 To viewObject.ColorTable.Count - 1
                unredoObj.parameterBuffer.Add(viewObject.ColorTable(i).ToArgb)
            Next

            ' setColorNum receives the cell value as entered. The count row is then rewritten from
            ' ColorTable.Count so it shows what the object actually holds.
            viewObject.setColorNum(DataGridView.Rows(selectRow).Cells(selectColumn).Value)
            DataGridView.Rows(8).Cells(selectColumn).Value = viewObject.ColorTable.Count

            ' The fade time is refreshed after the count changes and shown again in row 4.
            viewObject.updateFadeTime()

            DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.FadeTime, main.time_punc, "H:m:s:x", False)

            ' The rows are rebuilt once the grid has finished with the key that ended the edit.
            Me.BeginInvoke(New MethodInvoker(AddressOf updatePropertyColorCell))
        End If

        'undo グループオブジェクトの配列情報を保存
        unredoObj.parameterBuffer.Add(programList.colorLoopList.Count)
        ' Snapshot of colorLoopList taken before sorting: the outer count, then each inner list's
        ' count and entries. Lists of sizes 2 and 1 add 1 + (1 + 2) + (1 + 1) = 6 values.
        For i = 0 To programList.colorLoopList.Count - 1
            unredoObj.parameterBuffer.Add(programList.colorLoopList(i).Count)
            For j = 0 To programList.colorLoopList(i).Count - 1
                unredoObj.parameterBuffer.Add(programList.colorLoopList(i)(j))
            Next
        Next

        ' The list is sorted after the change, so parameterBuffer(0) is then overwritten with the
        ' effect's new position in colorObjectList in place of the id it was given.
        programList.fSort = True
        programList.sortColorObjectList()

        unredoObj.parameterBuffer(0) = (programList.colorObjectList.IndexOf(viewObject))

        ' The undo entry is only added once validation has passed, because every rejection path
        ' returned earlier.
        settingView.addUndoObject(unredoObj)

        ' After the undo entry is stored, the timeline, main and setting views are refreshed in
        ' that order.
        programList.refreshView()
        main.refreshView()
        settingView.refreshView()

    End Sub


    '   Double Click Event
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick
        ' Colour rows start at 9, so row 11 gives palette index 2. The fixed rows give a negative
        ' index, and the handler returns.
        Dim paletteId As Integer = selectRow - CELL_STR_TABLE.Length
        Dim baseColor As Color
        Dim another As Integer
        Dim canPaletteDisp As Boolean
        Dim unredoObj As New UnRedoObject
        Dim inputUserColor As Boolean = False
        Dim paletteType As Integer = Common.getPaletteType(programList.groupType)

        Using colorSelectDialog As New ChoiseUserColorOrPalette
            With colorSelectDialog
                .StartPosition = FormStartPosition.CenterParent
                ' The user-effect choice is only enabled when at least one user effect exists.
                .setEnabledChoiseUser(settingView.userEffectList.Count > 0)
            End With

            If paletteId < 0 Then
                Return
            End If

            Dim celll As DataGridViewCell
            ' selectRow and selectColumn are overwritten with the last cell in SelectedCells. The
            ' check below needs that cell to be in column 1 and on a colour row.
            For Each celll In DataGridView.SelectedCells
                selectRow = celll.RowIndex
                selectColumn = celll.ColumnIndex
            Next

            If selectRow >= 0 AndAlso selectColumn >= 0 AndAlso _
                selectColumn = 1 AndAlso selectRow > CELL_STR_TABLE.Length - 1 Then

                ' inputUserColor stays True only when the palette path below should run. That
                ' happens when there are no user effects, or when the chooser returns OK with the
                ' palette option.
                inputUserColor = True
                If settingView.userEffectList.Count > 0 Then
                    If colorSelectDialog.ShowDialog() = DialogResult.OK Then
                        If colorSelectDialog.isUseColorPalette() = False Then
                            inputUserColor = False
                            Using dialog As New ChoiseUserColorWindow
                                ' Uses the same test as CellPainting: palette type 1 with
                                ' anotherType not -1, or type 2.
                                canPaletteDisp = paletteType = 1 And Not (programList.anotherType = -1) _
                                    Or paletteType = 2
                                dialog.setUserColorInfo(settingView.userEffectList, programList.anotherType, canPaletteDisp, paletteType)
                                dialog.StartPosition = FormStartPosition.CenterParent
                                If dialog.ShowDialog() = DialogResult.OK Then
                                    'undo値を設定
                                    unredoObj.controlType = 4
                                    unredoObj.objectBuffer.Add(viewObject)
                                    unredoObj.parameterBuffer.Add(viewObjectId)
                                    unredoObj.parameterBuffer.Add(paletteId)
                                    unredoObj.parameterBuffer.Add(viewObject.UserColorFlags(paletteId))
                                    unredoObj.parameterBuffer.Add(viewObject.ColorTable(paletteId).ToArgb)
                                    unredoObj.parameterBuffer.Add(viewObject.AnotherTable(paletteId))

                                    ' The chosen index links the colour to a user effect, and that
                                    ' effect's BaseColor and Another are copied into the tables.
                                    viewObject.UserColorFlags(paletteId) = dialog.getChoiseIndex()
                                    viewObject.ColorTable(paletteId) = settingView.userEffectList(viewObject.UserColorFlags(paletteId)).BaseColor
                                    viewObject.AnotherTable(paletteId) = settingView.userEffectList(viewObject.UserColorFlags(paletteId)).Another
                                    main.refreshView()
                                    settingView.refreshView()
                                    ' setObjectProperty rebuilds the whole grid, so the changed
                                    ' colour row is repainted from the new values.
                                    setObjectProperty(viewObject, programList, viewObjectId)

                                    'undo値を再設定
                                    unredoObj.parameterBuffer.Add(viewObject.UserColorFlags(paletteId))
                                    unredoObj.parameterBuffer.Add(viewObject.ColorTable(paletteId).ToArgb)
                                    unredoObj.parameterBuffer.Add(viewObject.AnotherTable(paletteId))

                                    settingView.addUndoObject(unredoObj)
                                End If
                            End Using
                        End If
                    Else
                        inputUserColor = False
                    End If
                End If

                If inputUserColor Then
                    baseColor = viewObject.ColorTable(paletteId)
                    another = viewObject.AnotherTable(paletteId)

                    main.startGroupSimulate()

                    ' Undo layout here: viewObjectId, the colour row, the old ARGB and another,
                    ' then the new ARGB and another once a dialog returns OK. A cancelled dialog
                    ' leaves the entry unrecorded.
                    unredoObj.controlType = 3
                    unredoObj.objectBuffer.Add(viewObject)
                    unredoObj.parameterBuffer.Add(viewObjectId)   ' local index
                    unredoObj.parameterBuffer.Add(selectRow)      ' sub index
                    unredoObj.parameterBuffer.Add(baseColor.ToArgb)   ' input before color
                    unredoObj.parameterBuffer.Add(another)        ' input before another
                    ' The window depends on the palette type. Type 0 picks only an another value
                    ' and derives the colour with getAnotherColor, type 2 returns both, and type 4
                    ' returns a colour and resets another to 0. Any other type uses the general
                    ' palette.
                    If paletteType = 0 Then
                        main.onePaletteWindow.groupId = programList.myId
                        main.onePaletteWindow.setColorParam(another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType)
                        If main.onePaletteWindow.ShowDialog() = DialogResult.OK Then
                            ' Choosing from any palette sets the flag to -1, which unlinks the
                            ' user effect, so CellPainting no longer prints its name.
                            viewObject.UserColorFlags(paletteId) = -1
                            viewObject.AnotherTable(paletteId) = main.onePaletteWindow.getAnother()
                            viewObject.ColorTable(paletteId) = Common.getAnotherColor(programList.anotherType, viewObject.AnotherTable(paletteId))
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.ColorTable(paletteId).ToArgb)   ' input after color
                            unredoObj.parameterBuffer.Add(viewObject.AnotherTable(paletteId))   ' input after another
                            settingView.addUndoObject(unredoObj)
                        End If
                    ElseIf paletteType = 2 Then
                        main.rgwPaletteWindow.groupId = programList.myId
                        main.rgwPaletteWindow.setColorParam(baseColor, another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                        If main.rgwPaletteWindow.ShowDialog() = DialogResult.OK Then
                            viewObject.ColorTable(paletteId) = main.rgwPaletteWindow.getColor()
                            viewObject.AnotherTable(paletteId) = main.rgwPaletteWindow.getAnother()
                            viewObject.UserColorFlags(paletteId) = -1
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.ColorTable(paletteId).ToArgb) ' input after color
                            unredoObj.parameterBuffer.Add(viewObject.AnotherTable(paletteId)) ' input after another
                            settingView.addUndoObject(unredoObj)
                        End If
                    ElseIf paletteType = 4 Then
                        main.uwPalette.groupId = programList.myId
                        main.uwPalette.setColorParam(baseColor, another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                        If main.uwPalette.ShowDialog() = DialogResult.OK Then
                            viewObject.ColorTable(paletteId) = main.uwPalette.getColor()
                            viewObject.AnotherTable(paletteId) = 0
                            viewObject.UserColorFlags(paletteId) = -1
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.ColorTable(paletteId).ToArgb) ' input after color
                            unredoObj.parameterBuffer.Add(viewObject.AnotherTable(paletteId)) ' input after another
                            settingView.addUndoObject(unredoObj)
                        End If
                    Else
                        main.paletteWindow.groupId = programList.myId
                        main.paletteWindow.setColorParam(baseColor, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType, another)
                        If main.paletteWindow.ShowDialog() = DialogResult.OK Then
                            viewObject.UserColorFlags(paletteId) = -1
                            viewObject.ColorTable(paletteId) = main.paletteWindow.getColor()
                            viewObject.AnotherTable(paletteId) = main.paletteWindow.getAnother()
                            main.refreshView()
                            settingView.refreshView()
                            setObjectProperty(viewObject, programList, viewObjectId)
                            unredoObj.parameterBuffer.Add(viewObject.ColorTable(paletteId).ToArgb)   ' input after color
                            unredoObj.parameterBuffer.Add(viewObject.AnotherTable(paletteId))   ' input after another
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

    '   DataGridView EditingControlShowing Process
    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        'DataGrid用の新しいコントロールから個別比較
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim dgv As DataGridView = CType(sender, DataGridView)
            Dim tb As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)

            ' Removing the handler first keeps it from being attached twice when the grid hands
            ' back the same editing TextBox for a later edit. Cells outside Column2 then get no
            ' key filter.
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress

            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                ' Cleared again at the start of the end-edit handler.
                settingView.fInputpropertyCtrl = True
            End If


        End If
    End Sub
    '   DataGridView Textbox KeyPress Process
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        'KeyPressイベントハンドラ
        'e.Handledをfalse(初期値)にすると、マスク処理が実行され、_
        '無効な文字だったときは、Beep音が鳴る
        'e.Handledをtrueにすると、マスク処理が実行されない
        If inputMode = 0 Then
            ' Characters are compared by code, so everything outside '0' to '9' is dropped except
            ' backspace, ':' and '.'. Mode 3 cells get no filtering.
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                e.KeyChar <> vbBack And _
                e.KeyChar <> ":"c And _
                e.KeyChar <> "."c Then
                '0～9とBackspaceと区切り文字以外は無効にする
                e.Handled = True
            Else
                'e.Handled=Falseなら数値入力等が有効になる=マスク処理実行
            End If
        ElseIf inputMode = 1 Then
            ' Number rows accept only digits and backspace, so a minus sign or decimal point can't
            ' be typed.
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                e.KeyChar <> vbBack Then

                e.Handled = True
            Else
                'e.Handled=Falseなら数値入力等が有効になる=マスク処理実行
            End If
        End If
    End Sub

    '   Update DataGridView
    Public Sub updateGridView()
        ' Redraws the grid's invalidated areas now, without rebuilding any rows.
        DataGridView.Update()
    End Sub

End Class
