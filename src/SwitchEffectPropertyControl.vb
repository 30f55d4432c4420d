''' <summary>
''' Shows the timing and on/off state of one switch effect object in a five-row label/value grid,
''' and writes accepted edits back to that object. setParam must run first to supply the main form
''' and the timeline settings. setObjectProperty then binds an object, its timeline list and its
''' index, and fills the rows. CellEnter records the current row, column and input mode in fields
''' that the key filter and the end-edit handler read later. When an edit ends, the new value is
''' checked against the timeline and then either rolled back into the cell or applied to the object,
''' which also records an undo entry, refreshes the views and re-sorts the list.
''' </summary>
Public Class SwitchEffectPropertyControl

    ''' <summary>
    ''' Row labels in grid order, so each index equals its row index. CellPainting reuses them by
    ''' row index to redraw the label text of a selected row.
    ''' </summary>
    Private CELL_STR_TABLE() As String = New String() {"オブジェクト", "スタート", "レンジ", "エンド", "状態"}

    ''' <summary>
    ''' Fixed text for row 0, whose value cell is set read-only.
    ''' </summary>
    Private Const OBJECT_TYPE_NAME As String = "スイッチ"

    Private img As Image
    Private main As MainForm
    Private settingView As ProgramTimeLineSetting

    'ビューオブジェクト
    Private viewObject As SimpleColorEffect
    'プログラムリスト
    Private programList As ProgramTimeLine
    ''' <summary>
    ''' Position of viewObject in programList. It is passed to the overlap check so the object is
    ''' not tested against itself, and it is stored in the undo entry.
    ''' </summary>
    Private viewObjectId As Integer
    'DGV操作
    Private selectColumn As Integer
    ''' <summary>
    ''' Set in CellEnter and read by the key filter and the end-edit handler. The end-edit handler
    ''' acts on this recorded cell, not on the event's own indices.
    ''' </summary>
    Private selectRow As Integer
    'DGVのテキストボックスのモード　0:時間　1:数値
    Private inputMode As Integer

    Private Sub SwitchEffectPropertyControl_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Must run before setObjectProperty, which reads main.time_punc, and before any edit ends,
    ''' since the end-edit handler uses settingView.
    ''' </summary>
    Public Sub setParam(_main As MainForm, setting As ProgramTimeLineSetting)
        main = _main
        settingView = setting
    End Sub

    'dgv初期化
    Public Sub clearObjectProperty()
        Me.DataGridView.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds every row on each call, so any edit still pending in the grid is discarded. The
    ''' object, list and index are kept for the later end-edit handler.
    ''' </summary>
    Public Sub setObjectProperty(obj As SimpleColorEffect, list As ProgramTimeLine, index As Integer)
        Dim cell_str As String
        Dim obj_arr(2) As String
        Dim dgv As DataGridView

        viewObject = obj
        viewObjectId = index
        Me.programList = list

        dgv = Me.DataGridView
        'dgvに反映させる対象を設定
        dgv.Rows.Clear()
        ' Five rows, one per CELL_STR_TABLE label; only the first two slots of obj_arr are filled
        ' per row.
        For i As Integer = 0 To 4
            cell_str = CELL_STR_TABLE(i)
            obj_arr(0) = cell_str
            obj_arr(1) = ""
            dgv.Rows.Add(obj_arr)
        Next

        dgv.Rows.Item(0).Cells(1).Value = OBJECT_TYPE_NAME
        dgv.Rows.Item(0).Cells(1).ReadOnly = True
        ' Rows 1 to 3 show the object's integer start, duration and end as text in "H:m:s:x"
        ' format, using the main form's separator, and stay editable.
        dgv.Rows.Item(1).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
        dgv.Rows.Item(1).Cells(1).ReadOnly = False
        dgv.Rows.Item(2).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
        dgv.Rows.Item(2).Cells(1).ReadOnly = False
        dgv.Rows.Item(3).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
        dgv.Rows.Item(3).Cells(1).ReadOnly = False

        ' Row 4's value cell becomes a combo box. An Another of 255 shows ON; any other value,
        ' including 0, shows OFF.
        DataGridView.Item(1, 4) = New DataGridViewComboBoxCell
        DataGridView.Item(1, 4).ReadOnly = False
        CType(DataGridView(1, 4), DataGridViewComboBoxCell).Items.Add("ON")
        CType(DataGridView(1, 4), DataGridViewComboBoxCell).Items.Add("OFF")
        CType(DataGridView(1, 4), DataGridViewComboBoxCell).Value = If(obj.Another = 255, "ON", "OFF")

        dgv = Nothing
    End Sub

    ''' <summary>
    ''' Records the entered cell, from the event. Rows 0 to 3 get timecode
    ''' mode 0 and row 4 gets mode 3. Mode 3 skips key filtering and timecode validation.
    ''' </summary>
    Private Sub DataGridView_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView.CellEnter

        ' Rows 0 to 3 get mode 0 and row 4 gets mode 3, as described above.
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex
        inputMode = 0
        If selectRow = 4 Then
            'BOOL
            inputMode = 3
        End If

    End Sub

    Private Sub DataGridView_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim g As Graphics = e.Graphics
        Dim selected As Boolean = False

        'セルが表示されるときは常に呼ばれる
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso
            (e.PaintParts And DataGridViewPaintParts.Background) =
            DataGridViewPaintParts.Background Then

            ' A label cell is only marked as selected here; the actual redraw happens in the
            ' selected block below.
            If e.ColumnIndex = 0 Then
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) =
                DataGridViewPaintParts.SelectionBackground AndAlso _
                (e.State And DataGridViewElementStates.Selected) =
                DataGridViewElementStates.Selected Then
                    selected = True
                End If
            Else

                'デフォルトの背景色で、枠線は描画する
                Dim colorFlag As Boolean = False
                Dim color As Color
                ' A row at index 5 would take its fill from the object's BaseColor. The five rows
                ' built by setObjectProperty are indices 0 to 4.
                If e.RowIndex = 5 Then
                    color = viewObject.BaseColor
                    colorFlag = True
                End If

                ' The fill and the white frame are drawn 2 pixels short of the cell's width and
                ' height, so the grid's right and bottom lines stay visible.
                If colorFlag Then
                    '背景色で塗りつぶす
                    g.FillRectangle(New SolidBrush(color),
                              e.CellBounds.X, e.CellBounds.Y,
                              e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    '枠線を描く
                    'セルは、上にも左にも罫線を描くようにしているが、
                    '右端と下端の点のみ描かれるようになる
                    g.DrawRectangle(System.Drawing.Pens.White,
                              e.CellBounds.X, e.CellBounds.Y,
                              e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    'セルの背景を描画する部分は既に描画したので、残りの部分を描画する
                    Dim paintParts As DataGridViewPaintParts = _
                e.PaintParts And Not DataGridViewPaintParts.Background
                    ' Paints every part except the background, which was already filled. Marking
                    ' the event handled then stops the default painting from covering the fill.
                    e.Paint(e.ClipBounds, paintParts)

                    'セルは描画されているものとする
                    e.Handled = True
                End If
            End If
        End If

        ' A selected label cell is repainted with its row's normal background, so column 0 never
        ' shows the highlight. Even rows use DefaultCellStyle and odd rows use
        ' AlternatingRowsDefaultCellStyle; for example, a selected row 3 gets the alternating
        ' color.
        If selected Then
            '選択されている
            If e.RowIndex Mod 2 = 0 Then
                '偶数行なので、デフォルトのセルスタイルの背景色
                Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                    g.FillRectangle(br, e.CellBounds)
                End Using
            Else
                '奇数行なのでAlternatingRowの背景色
                Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                    g.FillRectangle(br, e.CellBounds)
                End Using
            End If
            '文字を描く
            '背景色を変更したので文字色も変える
            g.DrawString(CELL_STR_TABLE(e.RowIndex),
                DataGridView.DefaultCellStyle.Font,
                Brushes.Black, e.CellBounds.X + 1, e.CellBounds.Y + 4)
            ' Clears the grid's current cell, so the label cell does not stay current after it has
            ' been clicked.
            DataGridView.CurrentCell = Nothing
            Dim paintParts As DataGridViewPaintParts = _
                e.PaintParts And Not DataGridViewPaintParts.Background And Not DataGridViewPaintParts.ContentForeground
            ' Background and content foreground are left out because both were drawn just above;
            ' the border and other parts still come from the default painter.
            e.Paint(e.ClipBounds, paintParts)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on CellEndEdit. It captures the pre-edit value, builds an undo entry, validates the new
    ''' text, and then either restores the old value and returns, or applies the change.
    ''' </summary>
    Private Sub DataGridView_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        Dim dataStr As String = ""
        Dim arr() As String
        Dim strHoldValue As String
        Dim bRollbackFlag As Boolean = False
        Dim value_str As String
        Dim oldFadeRate As Double
        Dim dif As Integer
        Dim unRedoObj As UnRedoObject

        'プロパティ表示ウィンドウにフォーカスが戻った
        Dim tmpStrList As New List(Of String)
        ' Clears the flag that EditingControlShowing set when text input began in this control.
        settingView.fInputpropertyCtrl = False

        ' Header indices are negative and skip all processing.
        If selectColumn >= 0 AndAlso selectRow >= 0 Then
            ' dataStr keeps the pre-edit value, which is used for the undo entry and for rollback.
            ' Time rows use "H:m:s:f" here, while the grid shows "H:m:s:x"; row 4 holds Another as
            ' text, for example "255".
            If selectRow = 1 Then
                dataStr = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 2 Then
                dataStr = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 3 Then
                dataStr = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 4 Then
                dataStr = viewObject.Another
            End If

            ' Undo entry layout: object, index, row, old value, 0, and after a successful apply
            ' the new value and 0. On any rollback or early return the entry is dropped and never
            ' added.
            unRedoObj = New UnRedoObject
            unRedoObj.controlType = 3
            unRedoObj.objectBuffer.Add(viewObject)
            unRedoObj.parameterBuffer.Add(viewObjectId)
            unRedoObj.parameterBuffer.Add(selectRow)

            If inputMode = 0 Then
                unRedoObj.parameterBuffer.Add(Common.timeCodeStringToInteger(dataStr, main.time_punc))
            Else
                ' Mode 3 (row 4) parses the stored Another text back into an integer.
                unRedoObj.parameterBuffer.Add(Int32.Parse(dataStr))
            End If
            unRedoObj.parameterBuffer.Add(0)

            ' Refreshes the edited cell before its value is read below.
            DataGridView.UpdateCellValue(selectColumn, selectRow)

            Try

                ' A DBNull cell value is read as Nothing.
                strHoldValue = If(IsDBNull(DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value), Nothing, DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value)
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If strHoldValue = "" Then strHoldValue = Nothing : DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value = Nothing
                ' An emptied cell takes the rollback path, which restores the old value.
                If strHoldValue Is Nothing Then
                    bRollbackFlag = True
                Else
                    If inputMode = 0 Then
                        ' The normalized text is split on ':' and then each piece on '.', and
                        ' exactly four parts must result. For example, "0:1:2.5" yields 0, 1, 2
                        ' and 5 and passes, while "1:2" yields two parts and is rejected.
                        value_str = Common.analyzeStringToTimeCode(strHoldValue, main.time_punc)

                        arr = value_str.Trim.Split(":"c)
                        For n = 0 To arr.Length - 1
                            If arr(n).IndexOf("."c) = -1 Then
                                tmpStrList.Add(arr(n))
                            Else
                                Dim arr2() As String = arr(n).Split("."c)
                                For j = 0 To arr2.Length - 1
                                    tmpStrList.Add(arr2(j))
                                Next
                            End If
                        Next

                        ' A wrong part count shows a dialog, writes the old value back, and
                        ' returns at once without an undo entry.
                        If tmpStrList.Count <> 4 Then
                            Common.showOkDialog("", "入力されたデータが不正です。")
                            'ロールバック
                            DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(dataStr, main.time_punc), main.time_punc, "H:m:s:x", False)
                            DataGridView.UpdateCellValue(selectColumn, selectRow)
                            Return
                        End If

                        ' A new start keeps the current duration. For example, with duration 100
                        ' and timeline_len 1000, start 950 would end at 1050 and is rejected;
                        ' overlap with other objects is rejected too.
                        If selectRow = 1 Then
                            If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(value_str, main.time_punc), Common.timeCodeStringToInteger(value_str, main.time_punc) + viewObject.Duration, viewObjectId) Then
                                Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                                bRollbackFlag = True
                            ElseIf Common.timeCodeStringToInteger(value_str, main.time_punc) + viewObject.Duration > settingView.timeline_len Then
                                Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                bRollbackFlag = True
                            End If
                        ElseIf selectRow = 2 Then
                            ' A new duration keeps the current start. It is rejected when it
                            ' overlaps another object, when start plus duration exceeds
                            ' timeline_len, or when it is zero.
                            If programList.checkColorObjectTimeIntersects(viewObject.StartTime, viewObject.StartTime + Common.timeCodeStringToInteger(value_str, main.time_punc), viewObjectId) Then
                                Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                                bRollbackFlag = True
                            ElseIf Common.timeCodeStringToInteger(value_str, main.time_punc) + viewObject.StartTime > settingView.timeline_len Then
                                Common.showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                                bRollbackFlag = True
                            ElseIf Common.timeCodeStringToInteger(value_str, main.time_punc) = 0 Then
                                Common.showOkDialog("", "入力されたデータが不正です。")
                                bRollbackFlag = True
                            End If
                        ElseIf selectRow = 3 Then
                            ' A new end keeps the current duration, so the implied start is the
                            ' end minus the duration. That start must not be negative and the end
                            ' must not exceed timeline_len; for example, end 50 with duration 100
                            ' is rejected.
                            If programList.checkColorObjectTimeIntersects(Common.timeCodeStringToInteger(value_str, main.time_punc) - viewObject.Duration, Common.timeCodeStringToInteger(value_str, main.time_punc), viewObjectId) Then
                                Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                                bRollbackFlag = True
                            ElseIf Common.timeCodeStringToInteger(value_str, main.time_punc) - viewObject.Duration < 0 Then
                                Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                bRollbackFlag = True
                            ElseIf Common.timeCodeStringToInteger(value_str, main.time_punc) > settingView.timeline_len Then
                                Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                bRollbackFlag = True
                            End If
                        End If
                    End If
                End If
            Catch ex As OverflowException
                ' An overflow during time code conversion is treated as invalid input and rolled
                ' back.
                Common.showOkDialog("", "入力されたデータが不正です。")
                bRollbackFlag = True
            End Try

            ' Time rows are restored by converting dataStr to an integer and reformatting it in
            ' the grid's "H:m:s:x" format. Row 4 gets dataStr back as stored.
            If bRollbackFlag Then
                If inputMode = 0 Then
                    DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(dataStr, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value = dataStr
                End If
                DataGridView.UpdateCellValue(selectColumn, selectRow)
                Return
            End If

            ' Each branch reads the cell again, updates the object, and keeps EndTime equal to
            ' StartTime plus Duration. It then rewrites the affected rows and appends the new
            ' value and 0 to the undo entry.
            If selectRow = 1 Then
                'スタート値

                value_str = Common.analyzeStringToTimeCode(DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value, main.time_punc)
                viewObject.StartTime = Common.timeCodeStringToInteger(value_str, main.time_punc)
                ' Duration is unchanged, so changing the start shifts the whole object.
                viewObject.EndTime = viewObject.StartTime + viewObject.Duration

                DataGridView.Rows.Item(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                DataGridView.Rows.Item(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)

                unRedoObj.parameterBuffer.Add(viewObject.StartTime)
                unRedoObj.parameterBuffer.Add(0)

            ElseIf selectRow = 2 Then
                'レンジ値

                oldFadeRate = viewObject.FadeInTime / (viewObject.Duration / 100)
                value_str = Common.analyzeStringToTimeCode(DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value, main.time_punc)
                dif = Common.timeCodeStringToInteger(value_str, main.time_punc) - viewObject.Duration
                viewObject.Duration = Common.timeCodeStringToInteger(value_str, main.time_punc)
                viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                ' The fade-in keeps the same percentage of the duration. For example, fade 25 over
                ' duration 100 gives rate 25, and a new duration of 200 gives fade 50.
                viewObject.FadeInTime = (oldFadeRate * (viewObject.Duration / 100))

                DataGridView.Rows.Item(2).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
                DataGridView.Rows.Item(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)

                unRedoObj.parameterBuffer.Add(viewObject.Duration)
                unRedoObj.parameterBuffer.Add(0)

            ElseIf selectRow = 3 Then
                'エンド値

                value_str = Common.analyzeStringToTimeCode(DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value, main.time_punc)
                dif = Common.timeCodeStringToInteger(value_str, main.time_punc) - viewObject.EndTime

                viewObject.EndTime = Common.timeCodeStringToInteger(value_str, main.time_punc)
                ' Duration is unchanged, so the start moves with the new end.
                viewObject.StartTime = viewObject.EndTime - viewObject.Duration
                DataGridView.Rows.Item(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                DataGridView.Rows.Item(1).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)

                unRedoObj.parameterBuffer.Add(viewObject.EndTime)
                unRedoObj.parameterBuffer.Add(0)


            ElseIf selectRow = 4 Then
                'Bool
                If DataGridView.Rows.Item(selectRow).Cells(selectColumn).Value = "ON" Then
                    ' ON stores 255 and anything else stores 0. BaseColor is then recomputed from
                    ' the list's anotherType and the new value.
                    viewObject.Another = 255
                Else
                    viewObject.Another = 0
                End If
                viewObject.BaseColor = Common.getAnotherColor(programList.anotherType, viewObject.Another)
                unRedoObj.parameterBuffer.Add(viewObject.Another)
                unRedoObj.parameterBuffer.Add(0)
            End If

            ' The undo entry is added only after a successful apply, and then the list, main and
            ' settings views are refreshed.
            settingView.addUndoObject(unRedoObj)
            programList.refreshView()
            main.refreshView()
            settingView.refreshView()

            ' The list is re-sorted because a new start or end time can change the object's
            ' position in it.
            programList.fSort = True
            programList.sortColorObjectList()

        End If

    End Sub

    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) _
    Handles DataGridView.EditingControlShowing
        Dim columnIndex, rowIndex As Integer
        For Each cell As DataGridViewCell In DataGridView.SelectedCells
            rowIndex = cell.RowIndex
            columnIndex = cell.ColumnIndex
        Next cell

        '表示されているコントロールがDataGridViewTextBoxEditingControlか調べる
        '表示されているコントロールは、e.Control.GetType().FullNameで取得することもできる
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then

            Dim dgv As DataGridView = DirectCast(sender, DataGridView)

            '編集のために表示されているコントロールを取得
            Dim tb As DataGridViewTextBoxEditingControl = _
                DirectCast(e.Control, DataGridViewTextBoxEditingControl)

            '前に追加したイベントハンドラを削除
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
            '編集のために表示されているコントロールのKeyPressイベントハンドラを追加
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                ' The grid reuses its text editing control, so the handler is removed before it is
                ' attached. This keeps a single key filter on the control. It is attached only
                ' when the current cell is in "Column2", which also sets the input flag that the
                ' end-edit handler clears.
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mode 0 allows only digits, backspace, ':' and '.'; mode 1 allows digits and backspace. Mode
    ''' 3 is not filtered. Setting Handled drops the typed character.
    ''' </summary>
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'タイムコードの入力は数字とコロンに制限する
        '「:」は、IMEオフで「;」の位置のキー
        If inputMode = 0 Then
            If (e.KeyChar < "0"c Or "9"c < e.KeyChar) And
               e.KeyChar <> vbBack And
               e.KeyChar <> ":"c And
               e.KeyChar <> "."c Then
                '押されたキーが 0～9でない場合は、イベントをキャンセルする
                e.Handled = True
            End If
        ElseIf inputMode = 1 Then
            If (e.KeyChar < "0"c Or "9"c < e.KeyChar) And
                e.KeyChar <> vbBack Then
                '押されたキーが 0～9でない場合は、イベントをキャンセルする
                e.Handled = True
            End If
        End If
    End Sub

    '値が外部から書き換わった時にグリッドも書き換える
    Public Sub updateGridView()
        ' Only repaints regions already marked invalid; it does not reload cell values from
        ' viewObject.
        DataGridView.Update()
    End Sub

End Class
