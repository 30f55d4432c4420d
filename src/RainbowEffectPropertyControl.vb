''' <summary>
''' Edits a rainbow effect object from a program timeline in a two-column grid. setObjectProperty
''' fills five fixed rows (type name, start, range, end, color count) and then one read-only swatch
''' row per ColorTable entry, which CellPainting draws. Time and count edits are filtered by the
''' KeyPress handler and checked in the end-edit handler against the timeline and other objects.
''' Accepted edits are written back to the object and recorded as an UnRedoObject in settingView,
''' and the views are refreshed. Double-clicking a swatch row opens a user-color or palette dialog
''' chosen by the group's palette type. setParam must run before setObjectProperty, because the time
''' text is formatted with main.time_punc.
''' </summary>
Public Class RainbowEffectPropertyControl
    ''' <summary>
    ''' Labels of the fixed rows. Its length, 5, is also the row at which color rows begin, so row 5
    ''' is color 0 and row 7 is color 2.
    ''' </summary>
    Private CELL_STR_TABLE As String() = {"オブジェクト", "スタート", "レンジ", "エンド", "カラー数"}
    Private Const OBJECT_TYPE_NAME As String = "レインボーエフェクト"
    Private img As Image
    ''' <summary>
    ''' Supplies the time separator (time_punc), the palette windows, and the palette history and
    ''' user colors, each indexed by group type.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Supplies the user effect list, the timeline length limit and the undo stack, and receives
    ''' fInputpropertyCtrl while a value cell is being edited.
    ''' </summary>
    Private settingView As ProgramTimeLineSetting

    ''' <summary>
    ''' The edited effect. It is changed in place, so every accepted edit and dialog choice applies
    ''' directly to the object held by the timeline.
    ''' </summary>
    Private viewObject As RainbowEffect
    Private programList As ProgramTimeLine
    ''' <summary>
    ''' The index given to setObjectProperty. It is stored first in each undo record, and the
    ''' end-edit path then overwrites it with the object's position after sorting.
    ''' </summary>
    Private viewObjectId As Integer

    ''' <summary>
    ''' Set by CellEnter and read by the end-edit and double-click handlers. DoubleClick resets both
    ''' from the selected cells.
    ''' </summary>
    Private selectColumn As Integer
    Private selectRow As Integer
    ''' <summary>
    ''' Chosen in CellEnter. It decides both the keys the KeyPress filter lets through and how the
    ''' old value is parsed for undo.
    ''' </summary>
    Private inputMode As Integer ' 0:時間 1:数値

    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Must be called before any other member, since the formatting, painting and undo code all
    ''' dereference main and settingView.
    ''' </summary>
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        main = _main
        settingView = setting
    End Sub

    Public Sub clearObjectProperty()
        DataGridView.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds every row from obj, so it is also called after each dialog edit to show new values.
    ''' The scroll position is kept where it still fits.
    ''' </summary>
    Public Sub setObjectProperty(ByVal obj As RainbowEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)
        ' Indices 0 to 2 give three slots. Rows.Add takes them as values in column order, and only
        ' the label and an empty value are filled in.
        Dim cell_param(2) As String
        ' Read before Rows.Clear, which resets scrolling, so the view can return to the same place
        ' after the rebuild.
        Dim nowScrollIndex As Integer = Me.DataGridView.FirstDisplayedScrollingRowIndex

        viewObject = obj
        viewObjectId = index

        With DataGridView
            .Rows.Clear()

            ' テーブル作成
            For i = 0 To CELL_STR_TABLE.Length - 1
                cell_param(0) = CELL_STR_TABLE(i)
                cell_param(1) = ""
                .Rows.Add(cell_param)
            Next

            ' セルの初期化
            .Rows(0).Cells(1).Value = OBJECT_TYPE_NAME
            .Rows(0).Cells(1).ReadOnly = True

            ' Times are shown in the "H:m:s:x" layout. The end-edit handler parses this text back
            ' through analyzeStringToTimeCode.
            .Rows(1).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
            .Rows(2).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
            .Rows(3).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            ' Stored as an Integer, not text. CellBeginEdit turns it into a string before it is
            ' edited.
            .Rows(4).Cells(1).Value = obj.ColorTable.Count

            ' カラープロパティの設定
            For i = 0 To obj.ColorTable.Count - 1
                cell_param(0) = "カラー" & (i + 1).ToString()
                cell_param(1) = ""
                .Rows.Add(cell_param)
                ' Color rows are read-only, so they change only through the double-click dialogs
                ' and never through typing.
                .Rows(CELL_STR_TABLE.Length + i).Cells(1).ReadOnly = True
            Next
        End With

        ' A saved index of 0 needs no restore, and -1 (nothing shown) is skipped. An index past
        ' the new last row is skipped because the grid may now be shorter.
        If nowScrollIndex > 0 And nowScrollIndex < DataGridView.Rows.Count - 1 Then
            DataGridView.FirstDisplayedScrollingRowIndex = nowScrollIndex
        End If

        ' Assigned last. CellPainting and the handlers read programList for the palette type and
        ' overlap checks.
        programList = list
    End Sub

    ''' <summary>
    ''' Replaces only the color rows, keeping the fixed rows and their current values. It runs
    ''' through BeginInvoke after the color count changes.
    ''' </summary>
    Public Sub updatePropertyColorCell()
        Dim cell_param(2) As String
        Dim nowScrollIndex As Integer = Me.DataGridView.FirstDisplayedScrollingRowIndex

        With DataGridView
            Dim rowCount As Integer = .Rows.Count
            ' Counts down from the row count to 6 and removes the last row each time. With 8 rows
            ' it runs for 8, 7 and 6, leaving the 5 fixed rows. With 5 rows it does nothing.
            For i = rowCount To CELL_STR_TABLE.Length + 1 Step -1
                .Rows.RemoveAt(.Rows.Count - 1)
            Next

            ' カラープロパティの設定
            For i = 0 To viewObject.ColorTable.Count - 1
                cell_param(0) = "カラー" & (i + 1).ToString()
                cell_param(1) = ""
                .Rows.Add(cell_param)
                .Rows(CELL_STR_TABLE.Length + i).Cells(1).ReadOnly = True
            Next
        End With

        If nowScrollIndex > 0 And nowScrollIndex < DataGridView.Rows.Count - 1 Then
            DataGridView.FirstDisplayedScrollingRowIndex = nowScrollIndex
        End If
    End Sub

    Private Sub DataGridView_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        ' The entered cell, from the event: the selection may not have moved to it yet.
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex

        ' Only row 4, the color count, takes a plain integer. Every other row, including read-only
        ' ones, is treated as time input.
        If selectRow = 4 Then
            inputMode = 1
        Else
            inputMode = 0
        End If
    End Sub

    ''' <summary>
    ''' Draws each color row's value cell as a swatch. It also repaints a selected label cell with
    ''' the row's normal background, so the label column never shows selection.
    ''' </summary>
    Private Sub DataGridView_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim fontcolor As Color
        Dim graph As Graphics = e.Graphics
        Dim selectFlag As Boolean = False
        ' Created for every cell paint and disposed at the end of the method.
        Dim myFont As Font = New Font("MS UI Gothic", 9)
        Dim colorIndex As Integer = 0
        ' Palette type follows the group type. Types 1, 2 and 4 change how the swatch and its
        ' inner square are drawn.
        Dim paletteType As Integer = Common.getPaletteType(programList.groupType)

        ' Negative indices are header cells and are skipped. The cell is drawn only when its
        ' background is part of this paint.
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso (e.PaintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            If e.ColumnIndex = 0 Then
                ' A label cell that is selected and whose selection background is being painted is
                ' handled by the selectFlag block below.
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = DataGridViewPaintParts.SelectionBackground AndAlso (e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected Then
                    selectFlag = True
                End If
            Else
                Dim fDraw As Boolean = False
                ' Rows above 4 are color rows. The color index is the row minus 5, so row 6 uses
                ' ColorTable(1).
                If e.RowIndex > 4 Then
                    colorIndex = e.RowIndex - CELL_STR_TABLE.Length

                    ' For palette type 4 the stored color is not shown directly: its R channel is
                    ' a level applied to getUmberColor. Other types paint the stored color as is.
                    If paletteType = 4 Then
                        fontcolor = Common.getColorFromLavel(Common.getUmberColor(), viewObject.ColorTable(colorIndex).R())
                    Else
                        fontcolor = viewObject.ColorTable(colorIndex)
                    End If
                    fDraw = True
                End If

                If fDraw Then
                    ' The swatch and border stop 2 pixels short of the cell's width and height.
                    Using swatchBrush As New SolidBrush(fontcolor)
                        graph.FillRectangle(swatchBrush, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    End Using
                    graph.DrawRectangle(Pens.White, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    ' Type 4 adds a 10×10 square whose level comes from the G channel over white.
                    ' It is centred on the cell: with a width of 100 it spans X+45 to X+55.
                    If paletteType = 4 Then
                        fontcolor = Common.getColorFromLavel(Color.White, viewObject.ColorTable(colorIndex).G)
                        Using innerBrush As New SolidBrush(fontcolor)
                            graph.FillRectangle(innerBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        graph.DrawRectangle(Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    ElseIf (paletteType = 1 And programList.anotherType <> -1) Or paletteType = 2 Then
                        Using anotherBrush As New SolidBrush(Common.getAnotherColor(programList.anotherType, viewObject.AnotherTable(colorIndex)))
                            graph.FillRectangle(anotherBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        graph.DrawRectangle(Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    End If

                    ' -1 means the color is not linked to a user effect. Any other value indexes
                    ' settingView.userEffectList, and that effect's name is drawn at the top of
                    ' the swatch.
                    If viewObject.UserColorFlags(colorIndex) <> -1 Then
                        ' ユーザーカラー
                        Dim effectName As String = settingView.userEffectList(viewObject.UserColorFlags(colorIndex)).EffectName()
                        ' fontcolor is the swatch color here, or for type 4 the inner-square level
                        ' color. The text color is derived from it through ToBackColor.
                        Dim brush As New SolidBrush(Common.ToBackColor(fontcolor))
                        Common.drawStringTopCenter(graph, myFont, brush, effectName, e.CellBounds.X + (e.CellBounds.Width / 2), e.CellBounds.Y + 5)
                        brush.Dispose()
                    End If
                    ' The background is already drawn, so only the remaining parts are painted
                    ' over the swatch. Handled stops the grid from painting the cell again.
                    Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                    e.Paint(e.ClipBounds, paintParts)
                    e.Handled = True
                End If
            End If
        End If

        ' Fills the selected label cell with its row's normal color: the default back color on
        ' even rows and the alternating color on odd rows. This hides the highlight.
        If selectFlag Then
            If e.RowIndex Mod 2 = 0 Then
                Using rowBrush As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                    graph.FillRectangle(rowBrush, e.CellBounds)
                End Using
            Else
                Using altBrush As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                    graph.FillRectangle(altBrush, e.CellBounds)
                End Using
            End If
            ' The label text is drawn again because the fill covered it. For row 5 the number is 5
            ' − (5 − 1) = 1, giving "カラー1" as when the row was added.
            If e.RowIndex <= CELL_STR_TABLE.Length - 1 Then
                graph.DrawString(CELL_STR_TABLE(e.RowIndex), DataGridView.DefaultCellStyle.Font, Brushes.Black, New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))
            Else
                graph.DrawString("カラー" & (e.RowIndex - (CELL_STR_TABLE.Length - 1)).ToString(), DataGridView.DefaultCellStyle.Font, Brushes.Black, New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))
            End If
            ' Clearing the current cell here removes it from the grid while the label cell is
            ' painted.
            DataGridView.CurrentCell = Nothing
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
            ' The focus rectangle is also left out, so the repainted label cell looks fully
            ' unselected.
            paintParts = paintParts And Not DataGridViewPaintParts.Focus
            e.Paint(e.ClipBounds, paintParts)
            e.Handled = True
        End If
        myFont.Dispose()
    End Sub

    ''' <summary>
    ''' Although named CellLeave, it handles CellEndEdit. It validates the typed value for rows 1 to
    ''' 4 and then either restores the old text or applies the change and records undo.
    ''' </summary>
    Private Sub DataGridView_CellLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        Dim convList As New List(Of String)
        Dim timeNum As String = ""
        Dim timeCode As String = ""
        Dim ret As Boolean = False
        Dim inputNum As String = ""
        Dim splt As String()
        Dim undoObject As UnRedoObject = New UnRedoObject()
        Dim splt_point As String()
        Dim tmp As Integer

        ' Cleared on every end of editing. It pairs with EditingControlShowing, which sets it
        ' while a value-column editor is open.
        settingView.fInputpropertyCtrl = False

        If selectColumn >= 0 AndAlso selectRow >= 0 Then
            ' 一旦アンドゥオブジェクトで戻す
            If selectRow = 1 Then
                timeCode = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 2 Then
                timeCode = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 3 Then
                timeCode = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 4 Then
                timeCode = viewObject.ColorTable.Count
            End If

            ' Undo layout for this path: [0] object id (later its sorted index), [1] row, [2] old
            ' value, [3] 0, then the new value and 0. A count edit adds the old color table, and
            ' every edit ends with the colorLoopList snapshot.
            undoObject.controlType = 3
            undoObject.objectBuffer.Add(viewObject)
            undoObject.parameterBuffer.Add(viewObjectId)
            undoObject.parameterBuffer.Add(selectRow)
            ' In count mode the old count is parsed as an integer. Otherwise the old time text is
            ' converted to the integer time code.
            If inputMode = 1 Then
                undoObject.parameterBuffer.Add(Integer.Parse(timeCode))
            Else
                undoObject.parameterBuffer.Add(Common.timeCodeStringToInteger(timeCode, main.time_punc))
            End If

            undoObject.parameterBuffer.Add(0)

            ' Refreshes the cell so the value read next is the committed edit.
            DataGridView.UpdateCellValue(selectColumn, selectRow)
            Try
                inputNum = If(IsDBNull(DataGridView.Rows(selectRow).Cells(selectColumn).Value), Nothing, CStr(DataGridView.Rows(selectRow).Cells(selectColumn).Value))
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If inputNum = "" Then inputNum = Nothing : DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing

                ' Empty input is treated as a cancel: ret restores the old value and no undo is
                ' recorded.
                If inputNum Is Nothing Then
                    ' 入力キャンセルされた
                    ret = True
                ElseIf inputMode = 0 Then
                    ' タイムコードの文字数を検証し、不足していれば0補完する
                    timeNum = Common.analyzeStringToTimeCode(inputNum, main.time_punc)

                    ' 入力文字列をタイムコードに変換 [HH:mm:ss.f] -> HH,mm,ss,f
                    splt = timeNum.Trim().Split(":"c)
                    For i = 0 To splt.Length - 1
                        If splt(i).IndexOf("."c) = -1 Then
                            convList.Add(splt(i))
                        Else
                            splt_point = splt(i).Split("."c)
                            For j = 0 To splt_point.Length - 1
                                convList.Add(splt_point(j))
                            Next
                        End If
                    Next

                    ' チェック
                    If convList.Count() <> 4 Then
                        Common.showOkDialog("エラー", "入力されたデータが不正です。")
                        DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(timeCode, main.time_punc), main.time_punc, "H:m:s:x", False)
                        DataGridView.UpdateCellValue(selectColumn, selectRow)
                        Return
                    End If
                End If

                ' 各行で入力された値のチェック
                If selectRow = 1 Then
                    ' 始点
                    If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(timeNum, main.time_punc), Common.timeCodeStringToInteger(timeNum, main.time_punc) + viewObject.Duration, viewObjectId) Then
                        ' 重なる場合
                        Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                        ret = True
                    ElseIf Common.timeCodeStringToInteger(timeNum, main.time_punc) + viewObject.Duration > settingView.timeline_len Then
                        Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                        ret = True
                    End If
                ElseIf selectRow = 2 Then
                    ' レンジ
                    If programList.checkColorObjectTimeIntersects(viewObject.StartTime, viewObject.StartTime + Common.timeCodeStringToInteger(timeNum, main.time_punc), viewObjectId) Then
                        ' 重なる場合
                        Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                        ret = True
                    ElseIf Common.timeCodeStringToInteger(timeNum, main.time_punc) + viewObject.StartTime > settingView.timeline_len Then
                        Common.showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                        ret = True
                    ElseIf Common.timeCodeStringToInteger(timeNum, main.time_punc) = 0 Then
                        Common.showOkDialog("", "入力されたデータが不正です。")
                        ret = True
                    ElseIf Common.timeCodeStringToInteger(timeNum, main.time_punc) < viewObject.ColorTable.Count Then
                        Common.showOkDialog("", "カラー数が全体長より大きくなってしまう為、設定できませんでした。" & vbCrLf & "全体長がカラー数×0.1秒以上になるように設定してください。")
                        ret = True
                    End If
                ElseIf selectRow = 3 Then
                    ' A new end keeps the duration, so the start becomes end − duration. The
                    ' interval must not overlap other objects, must not pass timeline_len, and
                    ' must not start before 0.
                    If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(timeNum, main.time_punc) - viewObject.Duration, Common.timeCodeStringToInteger(timeNum, main.time_punc), viewObjectId) Then
                        ' 重なる場合
                        Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                        ret = True
                    ElseIf Common.timeCodeStringToInteger(timeNum, main.time_punc) > settingView.timeline_len Then
                        Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        ret = True
                    ElseIf Common.timeCodeStringToInteger(timeNum, main.time_punc) - viewObject.Duration < 0 Then
                        Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        ret = True
                    End If
                ElseIf selectRow = 4 Then
                    ' カラー数
                    If inputNum <= 0 Then
                        Common.showOkDialog("エラー", "0以下の数値は入力できません。")
                        ret = True
                    ElseIf inputNum > viewObject.Duration Then
                        Common.showOkDialog("エラー", "カラー数が長さを超える設定は出来ません。")
                        ret = True
                    End If
                End If
            Catch ex As System.OverflowException
                Common.showOkDialog("", "入力されたデータが不正です。")
                ret = True
            End Try

            If ret Then
                ' Time rows get the old time back in display form, and the count row gets the old
                ' count text. Returning here means nothing is recorded for undo.
                If inputMode = 0 Then
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(timeCode, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = timeCode
                End If
                DataGridView.UpdateCellValue(selectColumn, selectRow)

                Return
            Else
                ' 入力内容を反映

                If selectRow = 1 Then
                    ' The accepted text is parsed again from the cell, and both affected rows are
                    ' rewritten in display form.
                    timeNum = Common.analyzeStringToTimeCode(CStr(DataGridView.Rows(selectRow).Cells(selectColumn).Value()), main.time_punc)
                    viewObject.StartTime = Common.timeCodeStringToInteger(timeNum, main.time_punc)
                    ' End is derived from start plus duration. For example, start 100 with
                    ' duration 30 gives end 130.
                    viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                    DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                    DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)

                    undoObject.parameterBuffer.Add(viewObject.StartTime)
                    undoObject.parameterBuffer.Add(0)

                ElseIf selectRow = 2 Then
                    ' レンジ
                    timeNum = Common.analyzeStringToTimeCode(CStr(DataGridView.Rows(selectRow).Cells(selectColumn).Value()), main.time_punc)
                    tmp = Common.timeCodeStringToInteger(timeNum, main.time_punc) - viewObject.Duration
                    ' Changing the range keeps the start and moves the end.
                    viewObject.Duration = Common.timeCodeStringToInteger(timeNum, main.time_punc)
                    viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                    DataGridView.Rows(2).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
                    DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)

                    undoObject.parameterBuffer.Add(viewObject.Duration)
                    undoObject.parameterBuffer.Add(0)
                ElseIf selectRow = 3 Then
                    ' 終点
                    timeNum = Common.analyzeStringToTimeCode(CStr(DataGridView.Rows(selectRow).Cells(selectColumn).Value()), main.time_punc)
                    tmp = Common.timeCodeStringToInteger(timeNum, main.time_punc) - viewObject.EndTime
                    viewObject.EndTime = Common.timeCodeStringToInteger(timeNum, main.time_punc)
                    ' Changing the end moves the start by the same amount, so the duration does
                    ' not change.
                    viewObject.StartTime = viewObject.EndTime - viewObject.Duration
                    DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                    DataGridView.Rows(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)

                    undoObject.parameterBuffer.Add(viewObject.EndTime)
                    undoObject.parameterBuffer.Add(0)
                ElseIf selectRow = 4 Then
                    ' カラー数
                    undoObject.parameterBuffer.Add(CInt(DataGridView.Rows(selectRow).Cells(selectColumn).Value()))
                    undoObject.parameterBuffer.Add(0)

                    undoObject.parameterBuffer.Add(viewObject.ColorTable.Count)
                    For i = 0 To viewObject.ColorTable.Count - 1
                        undoObject.parameterBuffer.Add(viewObject.ColorTable.Item(i).ToArgb())
                    Next

                    viewObject.setColorNum(CInt(DataGridView.Rows(selectRow).Cells(selectColumn).Value()))
                    ' Row 4 is rewritten from the table after setColorNum, so it shows the count
                    ' the object actually holds.
                    DataGridView.Rows(4).Cells(selectColumn).Value = viewObject.ColorTable.Count

                    ' The rows are rebuilt once the grid has finished with the key that ended the edit.
                    Me.BeginInvoke(New MethodInvoker(AddressOf updatePropertyColorCell))
                End If

                ' 設定終了
                undoObject.parameterBuffer.Add(programList.colorLoopList.Count)
                For i = 0 To programList.colorLoopList.Count - 1
                    undoObject.parameterBuffer.Add(programList.colorLoopList.Item(i).Count)
                    For j = 0 To programList.colorLoopList.Item(i).Count - 1
                        undoObject.parameterBuffer.Add(programList.colorLoopList.Item(i).Item(j))
                    Next
                Next

                programList.fSort = True
                ' Sorting can change the object's position, so slot 0 of the undo record is set to
                ' its index after the sort.
                programList.sortColorObjectList()
                undoObject.parameterBuffer.Item(0) = programList.colorObjectList.IndexOf(viewObject)

                ' Pushed only after all fields are added, so the record is complete when it
                ' reaches the undo stack.
                settingView.addUndoObject(undoObject)

                programList.refreshView()
                main.refreshView()
                settingView.refreshView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a color chooser for a swatch row. A user-effect link records controlType 4 undo, and a
    ''' palette edit records controlType 3.
    ''' </summary>
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick
        ' Computed from the row saved by CellEnter, before the loop below updates selectRow from
        ' the selection. Fixed rows give a negative value.
        Dim colorIndex As Integer = selectRow - CELL_STR_TABLE.Length ' 一個に１色
        Dim undoObject As New UnRedoObject()
        Dim cancelFlag As Boolean = False
        Dim paletteType As Integer = Common.getPaletteType(programList.groupType)

        ' The choice dialog is disposed by Using, including on the early return for fixed rows.
        Using choiseDialog As ChoiseUserColorOrPalette = New ChoiseUserColorOrPalette()
            choiseDialog.StartPosition = FormStartPosition.CenterParent
            choiseDialog.setEnabledChoiseUser(settingView.userEffectList.Count > 0)

            If colorIndex < 0 Then
                Return
            Else
                ' When several cells are selected, the last one enumerated decides the row and
                ' column checked next.
                For Each cell As DataGridViewCell In DataGridView.SelectedCells
                    selectRow = cell.RowIndex
                    selectColumn = cell.ColumnIndex
                Next

                If selectRow >= 0 AndAlso selectColumn >= 0 AndAlso selectColumn = 1 AndAlso selectRow > 4 Then
                    ' カラーコード列　かつ　カラー設定の列
                    cancelFlag = True

                    ' 選択ダイアログを表示させる
                    If settingView.userEffectList.Count > 0 Then
                        ' ユーザーカラーが設定されている場合のみ
                        If choiseDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            If choiseDialog.isUseColorPalette() = False Then
                                ' ユーザーカラーを使う場合
                                cancelFlag = False

                                Using userColorDialog As ChoiseUserColorWindow = New ChoiseUserColorWindow()
                                    userColorDialog.setUserColorInfo(settingView.userEffectList, programList.anotherType, (paletteType = 1 And programList.anotherType <> -1) Or paletteType = 2, paletteType)
                                    userColorDialog.StartPosition = FormStartPosition.CenterParent
                                    If userColorDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                        ' Undo layout: id, color index, then the old flag, ARGB
                                        ' and another value, followed by the same three new values
                                        ' added after the change.
                                        undoObject.controlType = 4
                                        undoObject.objectBuffer.Add(viewObject)
                                        undoObject.parameterBuffer.Add(viewObjectId)
                                        undoObject.parameterBuffer.Add(colorIndex)

                                        undoObject.parameterBuffer.Add(viewObject.UserColorFlags(colorIndex))
                                        undoObject.parameterBuffer.Add(viewObject.ColorTable(colorIndex).ToArgb())
                                        undoObject.parameterBuffer.Add(viewObject.AnotherTable(colorIndex))

                                        ' Links the color to the chosen user effect and copies
                                        ' that effect's base color and another value into the
                                        ' object's tables.
                                        viewObject.UserColorFlags(colorIndex) = userColorDialog.getChoiseIndex()
                                        viewObject.ColorTable(colorIndex) = settingView.userEffectList(viewObject.UserColorFlags(colorIndex)).BaseColor()
                                        viewObject.AnotherTable(colorIndex) = settingView.userEffectList(viewObject.UserColorFlags(colorIndex)).Another()

                                        main.refreshView()
                                        settingView.refreshView()

                                        ' Undoバッファを追加
                                        Me.setObjectProperty(viewObject, programList, viewObjectId)

                                        undoObject.parameterBuffer.Add(viewObject.UserColorFlags(colorIndex))
                                        undoObject.parameterBuffer.Add(viewObject.ColorTable(colorIndex).ToArgb())
                                        undoObject.parameterBuffer.Add(viewObject.AnotherTable(colorIndex))

                                        settingView.addUndoObject(undoObject)
                                    End If
                                End Using
                            End If
                        Else
                            cancelFlag = False
                        End If
                    End If

                    If cancelFlag Then
                        ' カラーパレットを表示させる場合

                        Dim baseColor As Color = viewObject.ColorTable(colorIndex)
                        Dim another As Integer = viewObject.AnotherTable(colorIndex)

                        ' This record stores the grid row, not the color index, then the old ARGB
                        ' and another value. The new pair is added only when the palette is
                        ' confirmed.
                        undoObject.controlType = 3
                        undoObject.objectBuffer.Add(viewObject)
                        undoObject.parameterBuffer.Add(viewObjectId)
                        undoObject.parameterBuffer.Add(selectRow)
                        undoObject.parameterBuffer.Add(baseColor.ToArgb())
                        undoObject.parameterBuffer.Add(another)

                        ' Called before any palette window is shown, whichever palette type
                        ' follows.
                        main.startGroupSimulate()

                        ' Type 0 returns only an another value. The displayed color is then
                        ' derived from it through getAnotherColor.
                        If paletteType = 0 Then
                            ' RGBWカラーパレットを表示
                            main.onePaletteWindow.groupId = programList.myId
                            main.onePaletteWindow.setColorParam(another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType)

                            If main.onePaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.AnotherTable(colorIndex) = main.onePaletteWindow.getAnother()
                                viewObject.ColorTable(colorIndex) = Common.getAnotherColor(programList.anotherType, viewObject.AnotherTable(colorIndex))
                                ' Choosing from a palette sets the flag to -1, which unlinks any
                                ' user effect so its name is no longer drawn.
                                viewObject.UserColorFlags(colorIndex) = -1

                                main.refreshView()
                                settingView.refreshView()

                                Me.setObjectProperty(viewObject, programList, viewObjectId)

                                undoObject.parameterBuffer.Add(viewObject.ColorTable(colorIndex).ToArgb())
                                undoObject.parameterBuffer.Add(viewObject.AnotherTable(colorIndex))

                                settingView.addUndoObject(undoObject)
                            End If
                        ElseIf paletteType = 2 Then
                            ' RGBWパレットを表示
                            main.rgwPaletteWindow.groupId = programList.myId
                            main.rgwPaletteWindow.setColorParam(baseColor, another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))

                            If main.rgwPaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.ColorTable(colorIndex) = main.rgwPaletteWindow.getColor()
                                viewObject.AnotherTable(colorIndex) = main.rgwPaletteWindow.getAnother()
                                viewObject.UserColorFlags(colorIndex) = -1

                                main.refreshView()
                                settingView.refreshView()

                                Me.setObjectProperty(viewObject, programList, viewObjectId)

                                undoObject.parameterBuffer.Add(viewObject.ColorTable(colorIndex).ToArgb())
                                undoObject.parameterBuffer.Add(viewObject.AnotherTable(colorIndex))

                                settingView.addUndoObject(undoObject)
                            End If
                        ElseIf paletteType = 4 Then
                            ' 薄
                            main.uwPalette.groupId = programList.myId
                            main.uwPalette.setColorParam(baseColor, another, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))

                            If main.uwPalette.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.ColorTable(colorIndex) = main.uwPalette.getColor()
                                ' Type 4 keeps only the palette color and stores 0 as the another
                                ' value.
                                viewObject.AnotherTable(colorIndex) = 0
                                viewObject.UserColorFlags(colorIndex) = -1

                                main.refreshView()
                                settingView.refreshView()

                                Me.setObjectProperty(viewObject, programList, viewObjectId)

                                undoObject.parameterBuffer.Add(viewObject.ColorTable(colorIndex).ToArgb())
                                undoObject.parameterBuffer.Add(viewObject.AnotherTable(colorIndex))

                                settingView.addUndoObject(undoObject)
                            End If
                        Else
                            ' その他
                            main.paletteWindow.groupId = programList.myId
                            ' Any other palette type takes both a color and an another value from
                            ' the general palette window.
                            main.paletteWindow.setColorParam(baseColor, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType, another)

                            If main.paletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.ColorTable(colorIndex) = main.paletteWindow.getColor()
                                viewObject.AnotherTable(colorIndex) = main.paletteWindow.getAnother()
                                viewObject.UserColorFlags(colorIndex) = -1

                                main.refreshView()
                                settingView.refreshView()

                                Me.setObjectProperty(viewObject, programList, viewObjectId)

                                undoObject.parameterBuffer.Add(viewObject.ColorTable(colorIndex).ToArgb())
                                undoObject.parameterBuffer.Add(viewObject.AnotherTable(colorIndex))

                                settingView.addUndoObject(undoObject)
                            End If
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
    ''' Editing controls can be reused between cells, so the key filter is removed before it may be
    ''' added again. This keeps it from being attached twice.
    ''' </summary>
    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            ' テキストボックスなら
            Dim dg As System.Windows.Forms.DataGridView = CType(sender, System.Windows.Forms.DataGridView)
            Dim textbox As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)
            RemoveHandler textbox.KeyPress, AddressOf DataGridViewTextBox_KeyPress
            ' Only the value column gets the key filter and sets fInputpropertyCtrl. The end-edit
            ' handler clears that flag again.
            If dg.CurrentCell.OwningColumn.Name = "Column2" Then
                ' かつデータの変更列なら
                AddHandler textbox.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub

    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Time mode lets through digits, backspace, ":" and ".". Count mode lets through only
        ' digits and backspace. Handled drops any other key.
        If inputMode = 0 Then
            If ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And
            (CStr(e.KeyChar) <> vbBack) And
            ((e.KeyChar <> CChar(":")) And (e.KeyChar <> CChar("."))) Then
                e.Handled = True
            End If
        ElseIf inputMode = 1 Then
            If ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And
                            (CStr(e.KeyChar) <> vbBack) Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Control.Update repaints any areas already invalidated right away, without waiting for the
    ''' message loop.
    ''' </summary>
    Public Sub updateGridView()
        DataGridView.Update()
    End Sub
End Class
