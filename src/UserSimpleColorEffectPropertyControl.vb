' Shows one user colour effect's timing in a two-column DataGridView, lets the user edit the
' times, and paints the effect's colour as a swatch. setParam must run first to supply the main
' form and timeline settings. setObjectProperty then fills seven fixed rows from the object and
' remembers the timeline list. CellEnter records which cell is being edited, and the CellEndEdit
' handler parses the typed time, checks it against the timeline length and the other objects,
' writes it into the object, registers an undo entry and refreshes the list, main form and
' settings views. While a value cell is edited, a KeyPress filter limits typing to digits, colons,
' dots and backspace.
Imports LedColorPlayer.Common

Public Class UserSimpleColorEffectPropertyControl

    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' フィールド
    '-----------------------------------------------------------------------------------------------------------------------------
    Dim CELL_STR_TABLE() As String = {"オブジェクト", "オブジェクト名", "スタート", "レンジ", "エンド", "フェードイン", "カラー"}  ' グリッド文字列一覧
    Const OBJECT_TYPE_NAME As String = "ユーザーカラー"             ' オブジェクトタイプ文字列
    Dim img As Image
    Dim main As MainForm
    Dim settingView As ProgramTimeLineSetting
    Dim viewObject As UserSimpleColorEffect  ' 閲覧中のオブジェクト
    Dim programList As ProgramTimeLine
    ''' <summary>
    ''' Index the caller passed for the object; it goes to the intersection checks with the
    ''' candidate times and into the first undo slot until replaced by the sorted position.
    ''' </summary>
    Dim viewObjectId As Integer
    ''' <summary>
    ''' Set on CellEnter and read later by the end-edit handler, which ignores its own event
    ''' arguments and relies on these two fields instead.
    ''' </summary>
    Dim selectColumn As Integer
    Dim selectRow As Integer

    ''' <summary>
    ''' 1 when the End row was entered, otherwise 0; it only decides how a rejected value is written
    ''' back into the cell.
    ''' </summary>
    Dim inputMode As Integer

    '-----------------------------------------------------------------------------------------------------------------------------
    ' 初期化
    ' main:主処理のインスタンス,setting:設定のインスタンス
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        ' Must be called before setObjectProperty and any edit, since both read main.time_punc and
        ' settingView.
        main = _main
        settingView = setting
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' オブジェクトプロパティ消去
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Sub clearObjectProperty()
        ' Only the rows are removed; viewObject and programList keep their last values until the
        ' next setObjectProperty.
        Me.DataGridView.Rows.Clear()
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' オブジェクトプロパティ設定
    ' obj:閲覧中のオブジェクト,list:表示中のプログラムリスト,index:オブジェクトのid(オセロコントロールで選択されたレイヤー上でのインデックス)
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Sub setObjectProperty(ByVal obj As UserSimpleColorEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)
        ' Three slots, of which only the first two are filled per row, giving a label cell and an
        ' empty value cell.
        Dim str(2) As String

        viewObject = obj
        viewObjectId = index

        With Me.DataGridView
            ' Rows are rebuilt from scratch on every call, so calling this again for another
            ' object leaves no stale rows.
            .Rows.Clear()
            '項目の列追加(プロパティ名)
            For i = 0 To 6
                str(0) = CELL_STR_TABLE(i)
                str(1) = ""
                .Rows.Add(str)
            Next

            ' Rows 0, 1 and 6 are read-only; rows 2 to 5 (start, range, end, fade-in) hold the
            ' editable times in "H:m:s:x" form. Row 6 gets no text because CellPainting draws its
            ' colour.
            .Rows(0).Cells(1).Value = OBJECT_TYPE_NAME
            .Rows(0).Cells(1).ReadOnly = True
            ' The name comes from settingView.userEffectList indexed by the object's
            ' UserEffectIndex, so that index must be in range for the list.
            .Rows(1).Cells(1).Value = settingView.userEffectList(viewObject.UserEffectIndex).EffectName
            .Rows(1).Cells(1).ReadOnly = True
            .Rows(2).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
            .Rows(3).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
            .Rows(4).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            .Rows(5).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:x", False)
            .Rows(6).Cells(1).ReadOnly = True
        End With

        ' Stored after the rows are built; the painter and the end-edit handler both read
        ' programList.
        programList = list
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' 選択行が変更されたとき
    '-----------------------------------------------------------------------------------------------------------------------------
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        ' The entered cell, from the event: the selection may not have moved to it yet.
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex

        ' Only the End row switches inputMode, which makes a rejected End value go back as the raw
        ' backup text rather than a reformatted one.
        If selectRow = 4 Then
            inputMode = 1
        Else
            inputMode = 0
        End If
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' DataGridViewCell描画
    '-----------------------------------------------------------------------------------------------------------------------------
    Private Sub DataGridView_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim g As Graphics = e.Graphics
        Dim selectedDraw As Boolean = False
        Dim userColor As System.Drawing.Color

        ' Handles only body cells whose background is being painted; header cells arrive with a
        ' negative row or column index and fall through to default painting.
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso (e.PaintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            If e.ColumnIndex = 0 Then  '一列目は独自に描画
                ' A selected label cell is only flagged here; the block at the end repaints it
                ' without the selection highlight.
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = DataGridViewPaintParts.SelectionBackground AndAlso (e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected Then
                    selectedDraw = True
                End If
            Else
                Dim f As Boolean = False

                Select Case e.RowIndex
                    Case 6    'カラー
                        ' With palette type 4 the swatch colour comes from getColorFromLavel using
                        ' getUmberColor and the red byte of BaseColor; any other palette shows
                        ' BaseColor directly.
                        If Common.getPaletteType(programList.groupType) = 4 Then
                            userColor = Common.getColorFromLavel(getUmberColor, viewObject.BaseColor.R)
                        Else
                            userColor = viewObject.BaseColor
                        End If
                        f = True
                End Select

                If f Then
                    Using swatchBrush As New SolidBrush(userColor)
                        ' The swatch and its white outline stop 2 pixels short of the right and
                        ' bottom cell edges.
                        g.FillRectangle(swatchBrush, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    End Using
                    g.DrawRectangle(Pens.White, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    ' The overlay is a 10x10 square centred in the cell: for a cell at (0,0) sized
                    ' 100x22, Width>>1 is 50 and Height>>1 is 11, so it spans (45,6) to (55,16).
                    ' Palette type 4 fills it with white scaled by the green byte of BaseColor.
                    If Common.getPaletteType(programList.groupType) = 4 Then
                        'Sat値
                        Using satBrush As New SolidBrush(Common.getColorFromLavel(System.Drawing.Color.White, viewObject.BaseColor.G))
                            g.FillRectangle(satBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    ElseIf Common.getPaletteType(programList.groupType) = 1 And (programList.anotherType <> -1) Then
                        'RGBブロックの場合黄色参照
                        Using anotherBrush As New SolidBrush(Common.getAnotherColor(programList.anotherType, viewObject.Another))
                            g.FillRectangle(anotherBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End Using
                        g.DrawRectangle(Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                    End If

                    ' The remaining parts are painted without the background so the swatch
                    ' survives, and Handled stops the grid from painting the cell again.
                    Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                    e.Paint(e.ClipBounds, paintParts)
                    e.Handled = True
                End If
            End If
        End If

        '選択セル描画
        If selectedDraw Then
            ' Even rows take the default back colour and odd rows the alternating one, matching
            ' the grid's own striping, so the label cell looks unselected.
            If e.RowIndex Mod 2 = 0 Then
                Using backBrush As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                    g.FillRectangle(backBrush, e.CellBounds)
                End Using
            Else
                Using altBackBrush As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                    g.FillRectangle(altBackBrush, e.CellBounds)
                End Using
            End If
            ' The label is redrawn by hand from CELL_STR_TABLE, offset 1 pixel right and 4 down,
            ' because the fill above covered it.
            g.DrawString(CELL_STR_TABLE(e.RowIndex), (DataGridView.DefaultCellStyle.Font), Brushes.Black, New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))

            ' With no current cell left after a label cell is selected, that cell does not stay
            ' current.
            DataGridView.CurrentCell = Nothing

            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background

            '選択をはずす(but,2回目は描画されない)
            paintParts = paintParts And Not DataGridViewPaintParts.SelectionBackground

            e.Paint(e.ClipBounds, paintParts)
            e.Handled = True
        End If
    End Sub


    '-----------------------------------------------------------------------------------------------------------------------------
    ' プロパティの値が変更されたとき
    '-----------------------------------------------------------------------------------------------------------------------
    Private Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        ' Bound to CellEndEdit despite its name, so it runs once per committed edit and works on
        ' the row and column recorded by CellEnter.
        Dim backupValueStr As String = ""
        Dim value As String
        Dim answerError As Boolean = False
        Dim values() As String
        Dim strList As New List(Of String)

        ' Resets the flag that EditingControlShowing sets when a value cell starts editing.
        settingView.fInputpropertyCtrl = False

        ' Skips the handler when no body cell has been entered, since indexes below zero belong to
        ' headers.
        If selectColumn >= 0 AndAlso selectRow >= 0 Then
            ' The object's current value is captured as "H:m:s:f" text; it feeds the undo entry
            ' and is used to restore the cell when the new value is refused.
            If selectRow = 2 Then
                backupValueStr = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 3 Then
                backupValueStr = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 4 Then
                backupValueStr = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 5 Then
                backupValueStr = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:f", False)
            End If

            '--------------------------
            'アンドゥ用バッファ作成
            '--------------------------
            Dim undoObj As New UnRedoObject

            ' Undo layout: slot 0 object index (replaced after sorting), slot 1 row, slot 2 old
            ' value, slot 3 zero. On success come the new value, another zero, then a
            ' colorLoopList snapshot. The entry is only registered on success; refused edits drop
            ' it.
            undoObj.controlType = 3       ' カラーのプロパティに関する命令
            undoObj.objectBuffer.Add(viewObject)
            undoObj.parameterBuffer.Add(viewObjectId)
            undoObj.parameterBuffer.Add(selectRow)
            undoObj.parameterBuffer.Add(Common.timeCodeStringToInteger(backupValueStr, main.time_punc))
            undoObj.parameterBuffer.Add(0)  '書き込み先開始インデックス

            '---------------------------
            'グリッドセルを更新(入力された内容を書き込む)
            '---------------------------
            Me.DataGridView.UpdateCellValue(selectColumn, selectRow)

            '----------------------------
            'データグリッドから読み込み
            '----------------------------
            Try
                Dim strValue As String = TryCast(DataGridView.Rows(selectRow).Cells(selectColumn).Value, String)
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If strValue = "" Then strValue = Nothing : DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing

                If strValue Is Nothing Then
                    answerError = True
                    Exit Try
                End If

                ' The text is normalised by analyzeStringToTimeCode before splitting, and the
                ' normalised string is what every check below converts.
                value = Common.analyzeStringToTimeCode(strValue, main.time_punc)

                ' Splits on colons, then splits any piece holding a dot again. If value were
                ' "0:01:02.5" this gives "0", "01", "02", "5", four pieces, and is accepted;
                ' "1:02" gives two pieces and is refused.
                values = value.Trim().Split(":")
                For i As Integer = 0 To values.Length - 1
                    If values(i).IndexOf("."c) = -1 Then
                        strList.Add(values(i))
                    Else
                        Dim values2() As String = values(i).Split(".")

                        For j As Integer = 0 To values2.Length - 1
                            strList.Add(values2(j))
                        Next
                    End If
                Next

                If strList.Count <> 4 Then  '時間部分が整数以外の場合弾く
                    ' This refusal leaves the handler at once, so no undo entry is made and the
                    ' cell is restored in "H:m:s:f" form whatever inputMode is.
                    showOkDialog("", "入力されたデータが不正です。")

                    '値を復帰
                    Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(timeCodeStringToInteger(backupValueStr, main.time_punc), main.time_punc, "H:m:s:f", False)
                    Me.DataGridView.UpdateCellValue(selectColumn, selectRow)
                    Exit Sub
                End If

                'オブジェクト配置エラーチェック
                If selectRow = 2 Then
                    'オブジェクトの開始時間
                    If programList.checkColorObjectTimeIntersects(timeCodeStringToInteger(value, main.time_punc), timeCodeStringToInteger(value, main.time_punc) + viewObject.Duration, viewObjectId) Then
                        showOkDialog("", "指定された時間には既にデータが存在します。")
                        answerError = True
                    ElseIf timeCodeStringToInteger(value, main.time_punc) + viewObject.Duration > settingView.timeline_len Then
                        showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        answerError = True
                    End If
                ElseIf selectRow = 3 Then
                    'オブジェクトのレンジ
                    If programList.checkColorObjectTimeIntersects(viewObject.StartTime, viewObject.StartTime + timeCodeStringToInteger(value, main.time_punc), viewObjectId) Then
                        showOkDialog("", "指定された時間には既にデータが存在します。")
                        answerError = True
                    ElseIf timeCodeStringToInteger(value, main.time_punc) + viewObject.StartTime > settingView.timeline_len Then
                        showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                        answerError = True
                    ElseIf timeCodeStringToInteger(value, main.time_punc) = 0 Then
                        showOkDialog("", "入力されたデータが不正です。")
                        answerError = True
                    End If
                ElseIf selectRow = 4 Then
                    'オブジェクトのエンド
                    If programList.checkColorObjectTimeIntersects(timeCodeStringToInteger(value, main.time_punc) - viewObject.Duration, timeCodeStringToInteger(value, main.time_punc), viewObjectId) Then
                        showOkDialog("", "指定された時間には既にデータが存在します。")
                        answerError = True
                    ElseIf timeCodeStringToInteger(value, main.time_punc) > settingView.timeline_len Then
                        showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        answerError = True
                    ElseIf timeCodeStringToInteger(value, main.time_punc) - viewObject.Duration < 0 Then
                        showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        answerError = True
                    End If
                ElseIf selectRow = 5 Then
                    'フェードイン
                    If timeCodeStringToInteger(value, main.time_punc) > viewObject.Duration Then
                        showOkDialog("", "フェードインが全体時間を超えます。")
                        answerError = True
                    End If
                End If
            Catch ex As System.OverflowException
                ' Only an OverflowException raised in the block above becomes this message; it
                ' sets answerError so the cell is restored like any other refusal.
                showOkDialog("", "入力されたデータが不正です。")
                answerError = True
            End Try

            If answerError Then
                ' Outside the End row, the backup is converted back and shown in "H:m:s:x" form;
                ' for the End row the "H:m:s:f" backup text is put back unchanged.
                If inputMode = 0 Then
                    '値を復帰
                    Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(timeCodeStringToInteger(backupValueStr, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = backupValueStr
                End If
                Me.DataGridView.UpdateCellValue(selectColumn, selectRow)
            Else
                '更新する
                If selectRow = 2 Then
                    'オブジェクトのスタート
                    value = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)   '文字列解析
                    ' Moving the start keeps Duration and shifts EndTime by the same amount, so
                    ' the object slides along the timeline.
                    viewObject.StartTime = Common.timeCodeStringToInteger(value, main.time_punc)
                    viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                    DataGridView.Rows(2).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    undoObj.parameterBuffer.Add(viewObject.StartTime)   '元に戻すデータ
                    undoObj.parameterBuffer.Add(0)  '書き込み先開始インデックス(常に単一書き込み対象)
                ElseIf selectRow = 3 Then
                    'オブジェクトのレンジ
                    Dim fadeInPos As Double = (viewObject.FadeInTime / (viewObject.Duration / 100.0))
                    Dim fadeInRange As Integer
                    value = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)   '文字列解析
                    fadeInRange = Common.timeCodeStringToInteger(value, main.time_punc) - viewObject.Duration
                    viewObject.Duration = Common.timeCodeStringToInteger(value, main.time_punc)
                    viewObject.EndTime = viewObject.StartTime + viewObject.Duration
                    viewObject.FadeInTime = fadeInPos * (viewObject.Duration / 100.0)
                    DataGridView.Rows(3).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    DataGridView.Rows(5).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    undoObj.parameterBuffer.Add(viewObject.Duration)   '元に戻すデータ
                    undoObj.parameterBuffer.Add(0)  '書き込み先開始インデックス(常に単一書き込み対象)
                ElseIf selectRow = 4 Then
                    'オブジェクトのエンド
                    value = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)   '文字列解析
                    Dim fadeInRange As Integer = Common.timeCodeStringToInteger(value, main.time_punc) - viewObject.EndTime
                    ' Moving the end keeps Duration and recomputes StartTime from it, the mirror
                    ' of the start case.
                    viewObject.EndTime = Common.timeCodeStringToInteger(value, main.time_punc)
                    viewObject.StartTime = viewObject.EndTime - viewObject.Duration
                    DataGridView.Rows(4).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    DataGridView.Rows(2).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    undoObj.parameterBuffer.Add(viewObject.EndTime)   '元に戻すデータ
                    undoObj.parameterBuffer.Add(0)  '書き込み先開始インデックス(常に単一書き込み対象)
                ElseIf selectRow = 5 Then
                    'フェードイン
                    value = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)   '文字列解析
                    ' Only the fade-in changes; start, range and end are left as they were.
                    viewObject.FadeInTime = Common.timeCodeStringToInteger(value, main.time_punc)
                    DataGridView.Rows(5).Cells(selectColumn).Value = Common.timeCodeIntegerToString(viewObject.FadeInTime, main.time_punc, "H:m:s:x", False)    '他のデータとの整合性を取るため丸める
                    undoObj.parameterBuffer.Add(viewObject.FadeInTime)   '元に戻すデータ
                    undoObj.parameterBuffer.Add(0)  '書き込み先開始インデックス(常に単一書き込み対象)
                End If

                '------------------------------
                '現在のコントロール情報を保存
                '------------------------------
                undoObj.parameterBuffer.Add(programList.colorLoopList.Count)

                ' Snapshot of colorLoopList after the list count: each inner list's count followed
                ' by its items, so lists of differing lengths can be rebuilt. Lists [[5,7],[9]]
                ' become 2, 2, 5, 7, 1, 9.
                For i As Integer = 0 To programList.colorLoopList.Count - 1
                    undoObj.parameterBuffer.Add(programList.colorLoopList(i).Count)

                    For j As Integer = 0 To programList.colorLoopList(i).Count - 1
                        undoObj.parameterBuffer.Add(programList.colorLoopList(i)(j))
                    Next
                Next

                '内部情報更新
                programList.fSort = True
                ' fSort is set before sorting; a changed start or end can move the object to
                ' another position in colorObjectList.
                programList.sortColorObjectList()

                ' Slot 0 gets the object's position after sorting, replacing the index given by
                ' the caller, so the undo entry points at where the object now sits.
                undoObj.parameterBuffer(0) = programList.colorObjectList.IndexOf(viewObject)

                settingView.addUndoObject(undoObj)


                '更新終了
                programList.refreshView()
                ' Views are refreshed only after the undo entry is registered, so every edit that
                ' reaches them has an undo record.
                main.refreshView()
                settingView.refreshView()
            End If
        End If
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' ダブルクリック
    '-----------------------------------------------------------------------------------------------------------------------------
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' コントロールがセルのエディタコントロールの表示を要求したとき発生。[https://msdn.microsoft.com/ja-jp/library/system.windows.forms.datagridview.editingcontrolshowing(v=vs.110).aspx]
    '-----------------------------------------------------------------------------------------------------------------------------
    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        Dim c As Integer
        Dim r As Integer

        For Each cell As DataGridViewCell In DataGridView.SelectedCells
            r = cell.RowIndex
            c = cell.ColumnIndex
        Next

        ' Only text box editors get the key filter; other editor types pass through untouched.
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            ' DataGridView reuses one editing control across cells, so the handler is removed
            ' first and added back only when needed, which keeps it from stacking or staying on
            ' other columns.
            Dim tb As DataGridViewTextBoxEditingControl = DirectCast(e.Control, DataGridViewTextBoxEditingControl)

            'イベントハンドラを削除
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress

            ' Only cells in the column named "Column2" get the filter and raise
            ' fInputpropertyCtrl, which the end-edit handler lowers again.
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then    '数値[TextBox]のみ
                '入力された文字の削除
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub


    '-----------------------------------------------------------------------------------------------------------------------------
    ' DataGridViewのTextBoxで使うKeyPressEventHandlerイベントハンドラ
    '-----------------------------------------------------------------------------------------------------------------------------
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Passes '0' to '9', backspace, ':' and '.'; any other key, such as a letter or a minus
        ' sign, is swallowed, so typing "1a:2" leaves "1:2" in the cell.
        If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack And e.KeyChar <> ":"c And e.KeyChar <> "."c Then
            'イベントをキャンセルする
            'キーを押しても文字が入力されない
            e.Handled = True
        End If
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------
    ' グリッドのビューを更新する
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Sub updateGridView()
        ' Repaints pending invalidated regions at once; it does not reload values from the object,
        ' which needs setObjectProperty.
        DataGridView.Update()
    End Sub
End Class
