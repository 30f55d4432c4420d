' Shows one wave effect from a timeline as a two-column property grid and writes edits back to it
' with undo records. setParam must run first, because later calls read the main form's time
' punctuation. setObjectProperty must then bind the effect, its timeline list and its index,
' because painting and editing read those fields. CellEnter fixes the row and input mode, KeyPress
' filters keys by that mode, and CellEndEdit validates the text, stores the value, queues an undo
' record, re-sorts the list and refreshes the views. Double-clicking either colour swatch row
' opens user-colour or palette dialogs, and those changes are recorded the same way.
Imports LedColorPlayer.Common

Public Class WaveEffectPropertyControl

    'ウェーブエフェクトのプロパティ(名前)
    Private CELL_STR_TABLE() As String = { _
        "オブジェクト", "スタート", "レンジ", "エンド", "フィクスチャワイド", "方向", "移動速度", "フェードイン", "フェードアウト", "移動カラー", "移動カラー R", "移動カラー G", "移動カラー B", "移動カラー", _
        "移動後カラー", "移動後カラー R", "移動後カラー G", "移動後カラー B", "移動後カラー"}
    'オブジェクトの名称
    Private Const OBJECT_TYPE_NAME As String = "ウェーブエフェクト"

    '読み込み用の画像
    Private img As Image

    ''' <summary>
    ''' Supplies the time punctuation used in every time-code conversion, the palette dialogs with
    ''' their history and user colours, group simulation and the main refresh. Set only by setParam.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Holds the user effect list, the timeline length, the undo stack and the fInputpropertyCtrl
    ''' flag that marks a text edit in progress. Set only by setParam.
    ''' </summary>
    Private settingView As ProgramTimeLineSetting
    ''' <summary>
    ''' The effect shown in the grid; every accepted edit is assigned to its properties here, and
    ''' the swatch painting reads its colours on each repaint.
    ''' </summary>
    Private viewObject As WaveEffect
    ''' <summary>
    ''' Timeline list that holds the effect. It gives groupType and anotherType for the palette
    ''' choice, the overlap check, colorLoopList for the undo snapshot, and the sort.
    ''' </summary>
    Private programList As ProgramTimeLine
    ''' <summary>
    ''' Index given by the caller; it opens each undo record, and CellEndEdit later overwrites that
    ''' first entry with the effect's position after re-sorting.
    ''' </summary>
    Private viewObjectId As Integer
    ''' <summary>
    ''' Column and row of the cell last entered (CellEnter) or double-clicked; CellEndEdit reads
    ''' these fields rather than its own event arguments, so both must be set before an edit ends.
    ''' </summary>
    Private selectColumn As Integer
    Private selectRow As Integer
    '入力モード(0は時間　1は数値　3は選択項目　4は小数)
    Private inputMode As Integer

    ''' <summary>
    ''' Nothing is filled on load; the grid has rows only once setObjectProperty has run.
    ''' </summary>
    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub


    ''' <summary>
    ''' パラメータを設定する
    ''' </summary>
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        ' Only stores the two references; setObjectProperty, painting and editing all dereference
        ' them, so this call has to come first.
        main = _main
        settingView = setting
    End Sub

    ''' <summary>
    ''' プロパティをクリアする
    ''' </summary>
    Public Sub clearObjectProperty()
        ' Only the rows go; the bound effect, list and index stay as they were until the next
        ' setObjectProperty.
        DataGridView.Rows.Clear()
    End Sub


    ''' <summary>
    ''' パラメータを設定する
    ''' </summary>
    Public Sub setObjectProperty(ByVal obj As WaveEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)
        ' One array is reused for every row: index 0 is the label, index 1 the value cell left
        ' empty until filled below, and index 2 is never set.
        Dim row(2) As String
        'スクロールバーの位置を記憶
        Dim scrollPos As Integer = DataGridView.FirstDisplayedScrollingRowIndex
        viewObject = obj
        viewObjectId = index
        programList = list

        ' fNeed is set True on each pass, so every one of rows 0–8 is added.
        Dim fNeed As Boolean
        Dim loop1 As Integer
        ' The palette kind decides which rows show and what their values hold; the kinds handled
        ' in this file are 0, 1, 2 and 4, with any other value taking the else paths.
        Dim paletteType As Integer = getPaletteType(programList.groupType)
        Dim val As String

        With DataGridView
            .Rows.Clear()
            ' Row index equals CELL_STR_TABLE index for all 19 rows, because they are added in
            ' table order; CellEnter's mode table, CellEndEdit's row tests and the label redraw in
            ' CellPainting all depend on that order.
            For loop1 = 0 To 8
                fNeed = True
                val = CELL_STR_TABLE(loop1)
                If fNeed Then
                    row(0) = val
                    row(1) = ""
                    .Rows.Add(CType(row, Object()))
                End If
            Next

            ' Rows 9–12 are the move-colour swatch and its three channel rows; their values are
            ' filled after the visibility pass.
            val = CELL_STR_TABLE(9)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(10)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(11)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(12)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(13)
            ' anotherType -1 means no extra colour kind; otherwise the row 13 label gains a space
            ' and the first character of that kind's PrimaryColorName.
            If programList.anotherType <> -1 Then
                val &= " " + common.PrimaryColorName(programList.anotherType).Substring(0, 1)
            End If

            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            ' Rows 14–17 mirror rows 9–12 for the after colour.
            val = CELL_STR_TABLE(14)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(15)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(16)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(17)
            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            val = CELL_STR_TABLE(18)
            ' The same suffix rule as row 13 is applied to the row 18 label.
            If programList.anotherType <> -1 Then
                val &= " " + common.PrimaryColorName(programList.anotherType).Substring(0, 1)
            End If

            row(0) = val
            row(1) = ""
            .Rows.Add(CType(row, Object()))

            ' Kind 0 hides every channel row (10–13 and 15–18), leaving only the swatch rows. Kind
            ' 2 hides the blue rows 12 and 17. Every other kind hides the extra rows 13 and 18
            ' unless groupType is 1. Kind 4 takes that last path and later also hides rows 12 and
            ' 17.
            If paletteType = 0 Then
                .Rows(10).Visible = False
                .Rows(11).Visible = False
                .Rows(12).Visible = False
                .Rows(13).Visible = False
                .Rows(15).Visible = False
                .Rows(16).Visible = False
                .Rows(17).Visible = False
                .Rows(18).Visible = False
            ElseIf paletteType = 2 Then
                .Rows(17).Visible = False
                .Rows(12).Visible = False
            Else
                If programList.groupType <> 1 Then
                    .Rows(13).Visible = False
                    .Rows(18).Visible = False
                End If
            End If

            'オブジェクト名
            .Rows(0).Cells(1).Value = OBJECT_TYPE_NAME
            ' Row 0 names the object type and cannot be edited; rows 9 and 14 are made read-only
            ' further down, so these three rows never reach an edit.
            .Rows(0).Cells(1).ReadOnly = True
            '開始時間
            .Rows(1).Cells(1).Value = timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
            '全体長
            .Rows(2).Cells(1).Value = timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
            '終了時間
            .Rows(3).Cells(1).Value = timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            'fixtureNum
            .Rows(4).Cells(1).Value = viewObject.MoveFixtureNum

            'エフェクトパターンのコンボボックスを設定
            DataGridView.Item(1, 5) = New DataGridViewComboBoxCell
            ' Row 5 becomes a combo cell each time the grid is built, because Rows.Clear removed
            ' the previous one; its two item strings are matched again in CellEndEdit.
            DataGridView.Item(1, 5).ReadOnly = False
            CType(DataGridView.Item(1, 5), DataGridViewComboBoxCell).Items.Add("昇順")
            CType(DataGridView.Item(1, 5), DataGridViewComboBoxCell).Items.Add("降順")
            ' A DirInfo of 0 selects the ascending entry and any other value selects descending;
            ' CellEndEdit stores 1 for descending and 0 otherwise.
            CType(DataGridView.Item(1, 5), DataGridViewComboBoxCell).Value = If(obj.DirInfo = 0, "昇順", "降順")

            '移動速度
            .Rows(6).Cells(1).Value = obj.MoveSpeed.ToString("N1")
            'Fin
            .Rows(7).Cells(1).Value = obj.FadeIn.ToString("N1")
            'Fout
            .Rows(8).Cells(1).Value = obj.FadeOut.ToString("N1")

            'keep color
            .Rows(9).Cells(1).ReadOnly = True
            ' Kind 1 shows the three channels of MoveColor, and the extra value only for groupType
            ' 1. Kind 0 and unlisted kinds leave these cells empty.
            If paletteType = 1 Then

                .Rows(10).Cells(1).Value = obj.MoveColor.R
                .Rows(11).Cells(1).Value = obj.MoveColor.G
                .Rows(12).Cells(1).Value = obj.MoveColor.B
                If programList.groupType = 1 Then
                    .Rows(13).Cells(1).Value = obj.MoveColorAnother
                End If
            ElseIf paletteType = 2 Then
                .Rows(10).Cells(1).Value = obj.MoveColor.R
                .Rows(11).Cells(1).Value = obj.MoveColor.G
                ' The blue row is hidden for kind 2, so the cell only gets 0 to hold a value.
                .Rows(12).Cells(1).Value = 0
                .Rows(13).Cells(1).Value = obj.MoveColorAnother
            ElseIf paletteType = 4 Then
                ' Kind 4 keeps two levels in the colour's channels: R is shown under the Umber
                ' label and G under the White label, for both the move rows (10, 11) and the after
                ' rows (15, 16). The after rows are filled here, so the block below skips kind 4.
                .Rows(10).Cells(0).Value = "Umber"
                .Rows(10).Cells(1).Value = obj.MoveColor.R
                .Rows(11).Cells(0).Value = "White"
                .Rows(11).Cells(1).Value = obj.MoveColor.G
                .Rows(12).Visible = False
                .Rows(15).Cells(0).Value = "Umber"
                .Rows(15).Cells(1).Value = obj.AfterColor.R
                .Rows(16).Cells(0).Value = "White"
                .Rows(16).Cells(1).Value = obj.AfterColor.G
                .Rows(17).Visible = False
            End If

            'after color 
            .Rows(14).Cells(1).ReadOnly = True
            ' Mirrors the move-colour fill for the after colour; kinds 1 and 2 are the only ones
            ' handled here.
            If paletteType = 1 Then
                .Rows(15).Cells(1).Value = obj.AfterColor.R
                .Rows(16).Cells(1).Value = obj.AfterColor.G
                .Rows(17).Cells(1).Value = obj.AfterColor.B

                If programList.groupType = 1 Then
                    .Rows(18).Cells(1).Value = obj.AfterColorAnother
                End If
            ElseIf paletteType = 2 Then
                .Rows(15).Cells(1).Value = obj.AfterColor.R
                .Rows(16).Cells(1).Value = obj.AfterColor.G
                .Rows(17).Cells(1).Value = 0
                .Rows(18).Cells(1).Value = obj.AfterColorAnother
            End If
        End With

        'スクロールバーの位置を復元
        If scrollPos > 0 And scrollPos < (DataGridView.Rows.Count - 1) Then
            ' Restored only when strictly between 0 and the last row. With 19 rows, positions 1–17
            ' are put back; 0 needs no change, and 18 or a -1 from an empty grid is skipped.
            DataGridView.FirstDisplayedScrollingRowIndex = CInt(scrollPos)
        End If
    End Sub

    ''' <summary>
    ''' セルが選択された時
    ''' </summary>
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        ' The entered cell, from the event: the selection may not have moved to it yet.
        selectRow = e.RowIndex
        ' The mode chosen here drives the key filter and the parse in CellEndEdit. Rows 4 and
        ' 10–18 are whole numbers, row 5 is the direction list, and rows 6–8 are decimals. Every
        ' other row gets the time mode 0; rows 0, 9 and 14 fall there too but are read-only.
        selectColumn = e.ColumnIndex

        '入力モードを確定
        Select Case selectRow
            Case 4, 10, 11, 12, 13, 15, 16, 17, 18
                '文字列
                inputMode = 1
            Case 5
                'enumerate
                inputMode = 3
            Case 6, 7, 8
                '文字列(小数)
                inputMode = 4
            Case Else
                '文字列（時間）
                inputMode = 0
        End Select
    End Sub

    ''' <summary>
    ''' DataGridViewのセル描画イベント
    ''' 選択中のセルを別の色で表示する
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">DataGridViewCellPaintingEventArgs</param>
    Private Sub DataGridView_CellPainting(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) _
                Handles DataGridView.CellPainting
        'グラフィックスオブジェクトを取得
        Dim g As Graphics = e.Graphics
        '選択されているか調べる
        Dim fSelected As Boolean = False
        ' Set only for the value cells of rows 9 and 14, which are painted as colour swatches
        ' instead of text.
        Dim fColor As Boolean = False
        Dim fillColor As Color
        ' A new font is made on each paint call and disposed at the end; it is used only to draw a
        ' user colour's name on a swatch.
        Dim font As Font = New System.Drawing.Font("MS UI Gothic", 9)
        ' Read on every paint, so programList must already be bound by setObjectProperty before
        ' the grid first paints a row.
        Dim paletteType As Integer = getPaletteType(programList.groupType)

        '列ヘッダーでもなく、行ヘッダーでもない時
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso _
                (e.PaintParts And DataGridViewPaintParts.Background) = _
                DataGridViewPaintParts.Background Then

            ' For a label cell, fSelected records that it is drawn in the selected state; the
            ' block further down then paints it as unselected.
            If e.ColumnIndex = 0 Then
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = _
                        DataGridViewPaintParts.SelectionBackground AndAlso _
                        (e.State And DataGridViewElementStates.Selected) = _
                        DataGridViewElementStates.Selected Then
                    fSelected = True
                End If
            Else
                ' In kind 4, the R channel of MoveColor is an umber level and is turned into a
                ' colour by getColorFromLavel; otherwise MoveColor is painted as it is.
                If e.RowIndex = 9 Then
                    'keep color
                    If paletteType = 4 Then
                        fillColor = getColorFromLavel(getUmberColor, viewObject.MoveColor.R)

                    Else
                        fillColor = viewObject.MoveColor
                    End If

                    fColor = True

                ElseIf e.RowIndex = 14 Then
                    'after color
                    If paletteType = 4 Then
                        ' After-colour swatch; same rule as row 9, reading AfterColor.
                        fillColor = getColorFromLavel(getUmberColor, viewObject.AfterColor.R)
                    Else
                        fillColor = viewObject.AfterColor
                    End If

                    fColor = True

                End If

                ' The swatch is filled and outlined 2 pixels short of the cell's width and height,
                ' leaving a gap to the next cell.
                If fColor Then
                    '全体を塗りつぶす
                    Using swatchBrush As New SolidBrush(fillColor)
                        g.FillRectangle( _
                            swatchBrush, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
                    End Using

                    '枠を描く
                    g.DrawRectangle( _
                        Pens.White, e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    ' A 10×10 square is centred on the swatch. For a cell at X=100 with Width=80,
                    ' the left edge is 100+40−5=135, so the square spans 135–145 around the centre
                    ' at 140. Kind 4 draws the white level from G there. Kind 2, and kind 1 with
                    ' an extra colour kind, draw the extra value there.
                    If e.RowIndex = 9 Then
                        If paletteType = 4 Then
                            fillColor = getColorFromLavel(Color.White, viewObject.MoveColor.G)
                            Using innerBrush As New SolidBrush(fillColor)
                                g.FillRectangle( _
                                    innerBrush, (e.CellBounds.X + (e.CellBounds.Width >> 1) - 5), (e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5), 10, 10)
                            End Using
                            '枠を描く
                            g.DrawRectangle( _
                                Pens.Black, (e.CellBounds.X + (e.CellBounds.Width >> 1) - 5), (e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5), 10, 10)
                        ElseIf (paletteType = 1 And programList.anotherType <> -1) Or paletteType = 2 Then
                            '全体を塗りつぶす
                            Using anotherBrush As New SolidBrush(getAnotherColor(programList.anotherType, viewObject.MoveColorAnother))
                                g.FillRectangle( _
                                    anotherBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                            End Using

                            '枠を描く
                            g.DrawRectangle( _
                                Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End If

                        'ユーザーカラー
                        If viewObject.MoveColorUserColor <> -1 Then
                            ' MoveColorUserColor is an index into userEffectList, with -1 for
                            ' none. The name's text colour comes from ToBackColor of fillColor,
                            ' which is the inner square colour for kind 4 and the outer swatch
                            ' colour otherwise.
                            Dim name As String = settingView.userEffectList(viewObject.MoveColorUserColor).EffectName
                            Dim brush As SolidBrush = New SolidBrush(ToBackColor(fillColor))
                            Common.drawStringTopCenter(g, font, brush, name, (e.CellBounds.X + (e.CellBounds.Width) / 2), e.CellBounds.Y + 5)
                            brush.Dispose()
                        End If

                    ElseIf e.RowIndex = 14 Then
                        'after color
                        If paletteType = 4 Then
                            fillColor = getColorFromLavel(Color.White, viewObject.AfterColor.G)
                            Using innerBrush As New SolidBrush(fillColor)
                                g.FillRectangle( _
                                    innerBrush, (e.CellBounds.X + (e.CellBounds.Width >> 1) - 5), (e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5), 10, 10)
                            End Using
                            '枠を描く
                            g.DrawRectangle( _
                                Pens.Black, (e.CellBounds.X + (e.CellBounds.Width >> 1) - 5), (e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5), 10, 10)
                        ElseIf (paletteType = 1 And programList.anotherType <> -1) Or paletteType = 2 Then
                            '全体を塗りつぶす
                            Using anotherBrush As New SolidBrush(getAnotherColor(programList.anotherType, viewObject.AfterColorAnother))
                                g.FillRectangle( _
                                    anotherBrush, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                            End Using

                            '枠を描く
                            g.DrawRectangle( _
                                Pens.Black, e.CellBounds.X + (e.CellBounds.Width >> 1) - 5, e.CellBounds.Y + (e.CellBounds.Height >> 1) - 5, 10, 10)
                        End If
                        If viewObject.AfterColorUserColor <> -1 Then
                            ' Same name drawing as row 9, using AfterColorUserColor.
                            Dim name As String = settingView.userEffectList(viewObject.AfterColorUserColor).EffectName
                            Dim brush As SolidBrush = New SolidBrush(ToBackColor(fillColor))
                            Common.drawStringTopCenter(g, font, brush, name, (e.CellBounds.X + (e.CellBounds.Width) / 2), e.CellBounds.Y + 5)
                            brush.Dispose()
                        End If
                    End If

                    '背景以外が描画されるようにする (フォーカスは描画されない)
                    Dim paintParts As DataGridViewPaintParts = _
                        e.PaintParts And Not DataGridViewPaintParts.Background
                    '残りの部分を描画する
                    e.Paint(e.ClipBounds, paintParts)

                    'e.Paintの呼び出しより後でなければいけない
                    e.Handled = True

                End If
            End If

            ' Non-swatch cells are painted with their own row shading, counting only visible rows
            ' up to this one. Example: in kind 0 rows 10–13 are hidden, so row 14 counts 11 (rows
            ' 0–9 plus itself), which is odd and gets the default back colour. Row 1 counts 2 and
            ' gets the alternating colour.
            If fColor = False Then
                '表示されている行数
                Dim count As Integer = 0
                For i = 0 To e.RowIndex
                    If DataGridView.Rows(i).Visible Then
                        count += 1
                    End If
                Next

                '選択されていれば選択されていないはず
                If fSelected Then
                    ' A selected label cell gets the plain row shading and its text drawn from
                    ' CELL_STR_TABLE by row index. ContentForeground is then left out so the grid
                    ' does not draw the text a second time.
                    If count Mod 2 = 0 Then
                        '行の背景色(奇数行)
                        Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    Else
                        'オリジナルの選択されていない時の背景色
                        Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    End If

                    '文字を描く
                    g.DrawString(CELL_STR_TABLE(e.RowIndex), DataGridView.DefaultCellStyle.Font, _
                        System.Drawing.Brushes.Black, _
                        New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))

                    '背景以外が描画されるようにする
                    Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                    '文字は描画されないようにする
                    paintParts = paintParts And Not DataGridViewPaintParts.ContentForeground
                    '残りの部分を描画する
                    e.Paint(e.ClipBounds, paintParts)

                    'e.Paintの呼び出しより後でなければいけない
                    e.Handled = True
                Else
                    ' An unselected cell gets the row shading painted here; the first selected
                    ' cell keeps the grid's default painting, so only it shows the selection
                    ' highlight.
                    Dim fDraw As Boolean = True

                    ' Only SelectedCells(0) is compared, so with several cells selected, the
                    ' others are shaded as unselected.
                    If DataGridView.SelectedCells.Count > 0 Then
                        If DataGridView.SelectedCells(0).RowIndex = e.RowIndex And _
                                DataGridView.SelectedCells(0).ColumnIndex = e.ColumnIndex Then
                            fDraw = False
                        End If
                    End If

                    If fDraw Then
                        If count Mod 2 = 0 Then
                            '行の背景色(奇数行)
                            Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                                g.FillRectangle(br, e.CellBounds)
                            End Using
                        Else
                            'オリジナルの選択されていない時の背景色
                            Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                                g.FillRectangle(br, e.CellBounds)
                            End Using
                        End If

                        '背景以外が描画されるようにする (フォーカスは描画されない)
                        Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Background

                        '残りの部分を描画する
                        e.Paint(e.ClipBounds, paintParts)

                        'e.Paintの呼び出しより後でなければいけない
                        e.Handled = True
                    End If
                End If
            End If
        End If
        ' Disposed on every path, including those where the grid paints the cell itself.
        font.Dispose()
    End Sub
    ''' <summary>
    ''' DataGridViewのセル変更終了イベント
    ''' 更新ボタンがクリックされた時も実行される
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">DataGridViewCellEventArgs</param>
    ''' <remarks>セルから離れた時に変更終了イベントが発生する</remarks>
    Private Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit

        ' patternList collects the parts of a time code; the edit is accepted only when there are
        ' exactly four.
        Dim patternList As List(Of String) = New List(Of String)
        Dim val16 As Integer
        Dim loop1 As Integer
        Dim str As String
        Dim paramStr As String = ""
        Dim beforeStr As String = ""
        Dim fError As Boolean = False
        Dim loop3 As Integer
        ' Undo record built as the edit goes: controlType 3, the effect in objectBuffer, then in
        ' parameterBuffer the index, the row, the old value and 0, then the new value and 0, then
        ' a snapshot of colorLoopList.
        Dim paramBuf As UnRedoObject = New UnRedoObject
        Dim floatVal As Single

        ' Clears the flag that EditingControlShowing set when a text edit began.
        settingView.fInputpropertyCtrl = False
        ' Uses the row and column saved by CellEnter. Each branch below is chosen by row number,
        ' matching the fixed row order built in setObjectProperty.
        If selectColumn >= 0 AndAlso selectRow >= 0 Then
            '現在の値を取得
            If selectRow = 1 Then
                beforeStr = Common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 2 Then
                beforeStr = Common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 3 Then
                beforeStr = Common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 5 Then
                beforeStr = viewObject.DirInfo
            ElseIf selectRow = 6 Then
                beforeStr = viewObject.MoveSpeed.ToString("N1")
            ElseIf selectRow = 7 Then
                beforeStr = viewObject.FadeIn.ToString("N1")
            ElseIf selectRow = 8 Then
                beforeStr = viewObject.FadeOut.ToString("N1")
            ElseIf selectRow = 10 Then
                beforeStr = viewObject.MoveColor.R
            ElseIf selectRow = 11 Then
                beforeStr = viewObject.MoveColor.G
            ElseIf selectRow = 12 Then
                beforeStr = viewObject.MoveColor.B
            ElseIf selectRow = 13 Then
                beforeStr = viewObject.MoveColorAnother
            ElseIf selectRow = 15 Then
                beforeStr = viewObject.AfterColor.R
            ElseIf selectRow = 16 Then
                beforeStr = viewObject.AfterColor.G
            ElseIf selectRow = 17 Then
                beforeStr = viewObject.AfterColor.B
            ElseIf selectRow = 18 Then
                beforeStr = viewObject.AfterColorAnother
            ElseIf selectRow = 4 Then
                beforeStr = viewObject.MoveFixtureNum
            End If

            ' Index, row and old value go in before any validation; the record is only handed to
            ' settingView when the edit succeeds.
            paramBuf.controlType = 3
            paramBuf.objectBuffer.Add(viewObject)
            paramBuf.parameterBuffer.Add(viewObjectId)
            paramBuf.parameterBuffer.Add(selectRow)

            ' The old value is stored as an Integer in one of three forms. Modes 1 and 3 parse the
            ' text. Mode 4 keeps the Single's bit pattern, so 12.5 is stored as its IEEE bits, not
            ' as 12 or 13. Time rows store the time-code integer.
            Select Case inputMode
                Case 1, 3
                    paramBuf.parameterBuffer.Add(Integer.Parse(beforeStr))
                Case 4
                    ' Decimal rows keep the Single's bits in the undo record, so undo and redo
                    ' give the value back exact.
                    paramBuf.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(Single.Parse(beforeStr)), 0))
                Case Else
                    paramBuf.parameterBuffer.Add(timeCodeStringToInteger(beforeStr, main.time_punc))
            End Select

            ' A 0 follows the old value, just as a 0 follows the new value further down.
            paramBuf.parameterBuffer.Add(0)
            ' Makes the grid take up the edited value before it is read below.
            DataGridView.UpdateCellValue(CInt(selectColumn), CInt(selectRow))

            Try
                ' DBNull becomes Nothing; any other value is converted to a String implicitly.
                str = If(IsDBNull(DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value), Nothing, DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value)
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If str = "" Then str = Nothing : DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value = Nothing
                ' An emptied cell is an error and is restored from beforeStr below.
                If str Is Nothing Then
                    fError = True
                Else
                    ' The text is normalised by analyzeStringToTimeCode and then split on ':' and
                    ' on '.' inside each part. "00:01:02:05" and "00:01:02.05" both give four
                    ' parts; "01:02" gives two and is rejected.
                    If inputMode = 0 Then
                        paramStr = common.analyzeStringToTimeCode(str, main.time_punc)

                        Dim duraTimeStr() As String = paramStr.Trim.Split(":")
                        For loop1 = 0 To duraTimeStr.Length - 1
                            If duraTimeStr(loop1).IndexOf("."c) = -1 Then
                                patternList.Add(duraTimeStr(loop1))
                            Else
                                Dim duraTimeStr2() As String = duraTimeStr(loop1).Split(".")
                                For loop2 = 0 To duraTimeStr2.Length - 1
                                    patternList.Add(duraTimeStr2(loop2))
                                Next
                            End If
                        Next

                        ' A wrong part count shows a dialog, puts back the old time and leaves at
                        ' once, without the fError path and without any undo record.
                        If patternList.Count <> 4 Then
                            Common.showOkDialog("エラー", "入力されたデータが不正です。")
                            DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value = _
                                common.timeCodeIntegerToString(common.timeCodeStringToInteger(beforeStr, main.time_punc), main.time_punc, "H:m:s:x", False)
                            DataGridView.UpdateCellValue(CInt(selectColumn), CInt(selectRow))
                            Exit Sub
                        Else
                            'データが十分な場合

                            If selectRow = 1 Then
                                '開始時間を求める
                                If programList.checkColorObjectTimeIntersects( _
                                    common.timeCodeStringToInteger(paramStr, main.time_punc), common.timeCodeStringToInteger(paramStr, main.time_punc) + viewObject.Duration, _
                                    viewObjectId) Then
                                    '指定された時間には既にデータが存在します。
                                    Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                                    ' Row 1 moves the start and keeps the duration; it is rejected
                                    ' if the new span overlaps another object in the list (this
                                    ' one is excluded by its id) or ends past timeline_len. With
                                    ' duration 500 and length 10000, a start of 9600 ends at 10100
                                    ' and is refused.
                                    fError = True
                                ElseIf common.timeCodeStringToInteger(paramStr, main.time_punc) + viewObject.Duration > settingView.timeline_len Then
                                    '指定された時間は配置可能な時間ではありません。
                                    Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                                    fError = True
                                End If
                            ElseIf selectRow = 2 Then
                                '全体長
                                If programList.checkColorObjectTimeIntersects( _
                                    viewObject.StartTime, viewObject.StartTime + common.timeCodeStringToInteger(paramStr, main.time_punc), _
                                    viewObjectId) Then
                                    '指定された時間には既にデータが存在します。
                                    Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                                    ' Row 2 keeps the start and changes the length; an overlap, an
                                    ' end past timeline_len, or a zero length is refused.
                                    fError = True
                                ElseIf common.timeCodeStringToInteger(paramStr, main.time_punc) + viewObject.StartTime > settingView.timeline_len Then
                                    '指定された時間は配置可能な時間ではありません。
                                    Common.showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                                    fError = True
                                ElseIf common.timeCodeStringToInteger(paramStr, main.time_punc) = 0 Then
                                    Common.showOkDialog("", "入力されたデータが不正です。")
                                    fError = True
                                End If
                            ElseIf selectRow = 3 Then
                                '終了時間(全体長を変更する)
                                If programList.checkColorObjectTimeIntersects( _
                                    common.timeCodeStringToInteger(paramStr, main.time_punc) - viewObject.Duration, common.timeCodeStringToInteger(paramStr, main.time_punc), _
                                    viewObjectId) Then
                                    '指定された時間には既にデータが存在します。
                                    Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                                    ' Row 3 keeps the length and moves the start to end minus
                                    ' duration; the span may not overlap, end past timeline_len,
                                    ' or start before 0.
                                    fError = True
                                ElseIf common.timeCodeStringToInteger(paramStr, main.time_punc) > settingView.timeline_len Then
                                    '指定された時間は配置可能な時間ではありません。
                                    Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                    fError = True
                                ElseIf common.timeCodeStringToInteger(paramStr, main.time_punc) - viewObject.Duration < 0 Then
                                    '指定された時間は配置可能な時間ではありません。
                                    Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                                    fError = True
                                End If
                            End If
                        End If
                    ElseIf inputMode = 1 Then
                        ' Whole-number rows convert the cell value implicitly. Non-numeric text
                        ' raises InvalidCastException and a too-large value raises
                        ' OverflowException; both are caught below as invalid input. Colour rows
                        ' accept 0–255, so 256 is refused.
                        If selectRow = 10 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 11 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 12 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 13 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 15 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 16 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 17 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 18 Then
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 < 0 Or val16 > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                fError = True
                            End If
                        ElseIf selectRow = 4 Then
                            ' Row 4 accepts 1–300: 0 and 301 are refused, 300 is accepted.
                            val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                            If val16 <= 0 Or val16 > 300 Then
                                Common.showOkDialog("エラー", "フィクスチャワイドは1～" + CStr(300) + "で設定して下さい。")
                                fError = True
                            End If
                        End If
                    ElseIf inputMode = 4 Then
                        ' Decimal rows accept 0–100. Text that does not parse sets the error with
                        ' no dialog, and the old value comes back silently.
                        If selectRow = 6 Then
                            If Single.TryParse(Me.DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value, floatVal) Then
                                If floatVal < 0 Or floatVal > 100.0 Then
                                    Common.showOkDialog("エラー", "移動速度は100.0以下で入力して下さい。")
                                    fError = True
                                End If
                            Else
                                fError = True
                            End If
                        ElseIf selectRow = 7 Then
                            If Single.TryParse(Me.DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value, floatVal) Then
                                If floatVal < 0 Or floatVal > 100.0 Then
                                    Common.showOkDialog("エラー", "フェードインは100.0以下で入力して下さい。")
                                    fError = True
                                End If
                            Else
                                fError = True
                            End If
                        ElseIf selectRow = 8 Then
                            If Single.TryParse(Me.DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value, floatVal) Then
                                If floatVal < 0 Or floatVal > 100.0 Then
                                    Common.showOkDialog("エラー", "フェードアウトは100.0以下で入力して下さい。")
                                    fError = True
                                End If
                            Else
                                fError = True
                            End If
                        End If
                    End If
                End If
            Catch ex As OverflowException
                '入力された値がオーバーフローしているとき
                Common.showOkDialog("", "入力されたデータが不正です。")
                ' Both caught exceptions lead to the same restore as any other error below.
                fError = True
            Catch ex As InvalidCastException
                Common.showOkDialog("", "入力されたデータが不正です。")
                fError = True
            End Try

            If fError Then
                ' Time rows are put back in display format by converting beforeStr to an integer
                ' and back. Other rows get beforeStr itself, such as "12.5" for a decimal or "3"
                ' for a channel.
                If inputMode = 0 Then
                    'エラーがある場合
                    DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value = _
                        common.timeCodeIntegerToString(common.timeCodeStringToInteger(beforeStr, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value = beforeStr
                End If
                DataGridView.UpdateCellValue(CInt(selectColumn), CInt(selectRow))
            Else
                'タイムコードの場合
                If selectRow = 1 Then
                    '開始時間を求める
                    paramStr = common.analyzeStringToTimeCode(Me.DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value, main.time_punc)
                    ' Row 1 sets the start, recomputes the end from the unchanged duration, and
                    ' rewrites both cells in display format.
                    viewObject.StartTime = common.timeCodeStringToInteger(paramStr, main.time_punc)
                    viewObject.EndTime = viewObject.StartTime + viewObject.Duration

                    '書式を正規化する
                    DataGridView.Rows(1).Cells(CInt(selectColumn)).Value = common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                    '書式を正規化する
                    DataGridView.Rows(3).Cells(CInt(selectColumn)).Value = common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                    paramBuf.parameterBuffer.Add(viewObject.StartTime)
                    paramBuf.parameterBuffer.Add(0)
                ElseIf selectRow = 2 Then
                    '全体長
                    paramStr = common.analyzeStringToTimeCode(Me.DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value, main.time_punc)
                    val16 = common.timeCodeStringToInteger(paramStr, main.time_punc) - viewObject.Duration
                    ' Row 2 changes the duration and recomputes the end; the start stays where it
                    ' was.
                    viewObject.Duration = common.timeCodeStringToInteger(paramStr, main.time_punc)
                    viewObject.EndTime = viewObject.StartTime + viewObject.Duration

                    '書式を正規化する
                    DataGridView.Rows(2).Cells(CInt(selectColumn)).Value = common.timeCodeIntegerToString(viewObject.Duration, main.time_punc, "H:m:s:x", False)
                    '書式を正規化する
                    DataGridView.Rows(3).Cells(CInt(selectColumn)).Value = common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                    paramBuf.parameterBuffer.Add(viewObject.Duration)
                    paramBuf.parameterBuffer.Add(0)
                ElseIf selectRow = 3 Then
                    '終了時間(全体長を変更する)
                    paramStr = common.analyzeStringToTimeCode(Me.DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value, main.time_punc)
                    val16 = common.timeCodeStringToInteger(paramStr, main.time_punc) - viewObject.EndTime

                    ' Row 3 sets the end and moves the start so that the duration is unchanged,
                    ' which shifts the whole object; rows 3 and 1 are rewritten.
                    viewObject.EndTime = common.timeCodeStringToInteger(paramStr, main.time_punc)
                    viewObject.StartTime = viewObject.EndTime - viewObject.Duration
                    '書式を正規化する
                    DataGridView.Rows(3).Cells(CInt(selectColumn)).Value = common.timeCodeIntegerToString(viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                    '書式を正規化する
                    DataGridView.Rows(1).Cells(CInt(selectColumn)).Value = common.timeCodeIntegerToString(viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                    paramBuf.parameterBuffer.Add(viewObject.EndTime)
                    paramBuf.parameterBuffer.Add(0)
                    '上記以外の時パターン
                ElseIf selectRow = 5 Then
                    ' Only the descending label stores 1; any other combo text stores 0.
                    If DataGridView.Rows(selectRow).Cells(selectColumn).Value = "降順" Then
                        viewObject.DirInfo = 1
                    Else
                        viewObject.DirInfo = 0
                    End If
                    paramBuf.parameterBuffer.Add(viewObject.DirInfo)
                    paramBuf.parameterBuffer.Add(0)
                ElseIf selectRow = 6 Then
                    '移動速度
                    viewObject.MoveSpeed = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    '書式を正規化する
                    DataGridView.Rows(6).Cells(CInt(selectColumn)).Value = viewObject.MoveSpeed.ToString("N1")
                    ' The new decimal is stored as its bit pattern, the same as the old value
                    ' above, so both ends of the record convert back exactly.
                    paramBuf.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(viewObject.MoveSpeed), 0))
                    paramBuf.parameterBuffer.Add(0)
                ElseIf selectRow = 7 Then
                    'フェードイン
                    viewObject.FadeIn = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    '書式を正規化する
                    DataGridView.Rows(7).Cells(CInt(selectColumn)).Value = viewObject.FadeIn.ToString("N1")

                    paramBuf.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(viewObject.FadeIn), 0))
                    paramBuf.parameterBuffer.Add(0)
                ElseIf selectRow = 8 Then
                    'フェードアウト
                    viewObject.FadeOut = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    '書式を正規化する
                    DataGridView.Rows(8).Cells(CInt(selectColumn)).Value = viewObject.FadeOut.ToString("N1")

                    paramBuf.parameterBuffer.Add(BitConverter.ToInt32(BitConverter.GetBytes(viewObject.FadeOut), 0))
                    paramBuf.parameterBuffer.Add(0)
                ElseIf selectRow = 10 Then
                    '移動色赤
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    ' One channel is replaced and the other two are kept; FromArgb with three
                    ' arguments gives a fully opaque colour. Clearing MoveColorUserColor to -1
                    ' drops the user-colour link, so the swatch stops drawing that colour's name.
                    viewObject.MoveColor = Color.FromArgb(val16, viewObject.MoveColor.G, viewObject.MoveColor.B)
                    viewObject.MoveColorUserColor = -1
                    '書式を正規化する
                    DataGridView.Rows(10).Cells(CInt(selectColumn)).Value = val16
                    ' Refresh repaints the swatch in row 9 at once with the new channel.
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                    '移動色緑
                ElseIf selectRow = 11 Then
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    viewObject.MoveColor = Color.FromArgb(viewObject.MoveColor.R, val16, viewObject.MoveColor.B)
                    viewObject.MoveColorUserColor = -1
                    '書式を正規化する
                    DataGridView.Rows(11).Cells(CInt(selectColumn)).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                    '移動色青
                ElseIf selectRow = 12 Then
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    viewObject.MoveColor = Color.FromArgb(viewObject.MoveColor.R, viewObject.MoveColor.G, val16)
                    viewObject.MoveColorUserColor = -1
                    '書式を正規化する
                    DataGridView.Rows(12).Cells(CInt(selectColumn)).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                    '移動色
                ElseIf selectRow = 13 Then
                    val16 = DataGridView.Rows(CInt(selectRow)).Cells(CInt(selectColumn)).Value

                    ' Row 13 edits the extra colour value directly; MoveColor itself is not
                    ' changed here.
                    viewObject.MoveColorAnother = val16
                    viewObject.MoveColorUserColor = -1
                    '書式を正規化する
                    DataGridView.Rows(13).Cells(CInt(selectColumn)).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                    '終了色赤
                ElseIf selectRow = 15 Then
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value

                    ' After-colour channel edits follow the same rule as the move colour, and
                    ' clear AfterColorUserColor.
                    viewObject.AfterColor = Color.FromArgb(val16, viewObject.AfterColor.G, viewObject.AfterColor.B)
                    viewObject.AfterColorUserColor = -1
                    '書式を正規化する
                    Me.DataGridView.Rows(15).Cells(selectColumn).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                    '終了色緑
                ElseIf selectRow = 16 Then
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    viewObject.AfterColor = Color.FromArgb(viewObject.AfterColor.R, val16, viewObject.AfterColor.B)
                    viewObject.AfterColorUserColor = -1
                    '書式を正規化する
                    Me.DataGridView.Rows(16).Cells(selectColumn).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                    '終了色青
                ElseIf selectRow = 17 Then
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    viewObject.AfterColor = Color.FromArgb(viewObject.AfterColor.R, viewObject.AfterColor.G, val16)
                    viewObject.AfterColorUserColor = -1
                    '書式を正規化する
                    Me.DataGridView.Rows(17).Cells(selectColumn).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                    '終了色
                ElseIf selectRow = 18 Then
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value

                    ' Row 18 edits the after colour's extra value directly.
                    viewObject.AfterColorAnother = val16
                    viewObject.AfterColorUserColor = -1
                    '書式を正規化する
                    DataGridView.Rows(18).Cells(CInt(selectColumn)).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                ElseIf selectRow = 4 Then
                    val16 = DataGridView.Rows(selectRow).Cells(selectColumn).Value

                    ' Fixture width is stored as entered once it has passed the 1–300 check.
                    viewObject.MoveFixtureNum = val16
                    '書式を正規化する
                    DataGridView.Rows(4).Cells(CInt(selectColumn)).Value = val16
                    Me.DataGridView.Refresh()
                    paramBuf.parameterBuffer.Add(val16)
                    paramBuf.parameterBuffer.Add(0)
                Else
                    '変化なし
                End If

                '現在の配置を取得
                paramBuf.parameterBuffer.Add(programList.colorLoopList.Count)
                ' Snapshot of colorLoopList after the new value: the outer count, then for each
                ' inner list its count followed by its items.
                For loop2 = 0 To programList.colorLoopList.Count - 1
                    paramBuf.parameterBuffer.Add(programList.colorLoopList(loop2).Count)
                    For loop3 = 0 To programList.colorLoopList(loop2).Count - 1
                        paramBuf.parameterBuffer.Add(programList.colorLoopList(loop2).Item(loop3))
                    Next
                Next

                '現在のプログラムに適応
                programList.fSort = True
                ' Sorting can change the effect's position in colorObjectList, so the first undo
                ' entry is replaced by its index after the sort instead of the index passed in.
                programList.sortColorObjectList()
                '値の再設定
                paramBuf.parameterBuffer(0) = programList.colorObjectList.IndexOf(viewObject)

                '追加
                settingView.addUndoObject(paramBuf)
                '再描画
                programList.refreshView()
                ' The timeline list, main view and setting view are refreshed only after the undo
                ' record is queued.
                main.refreshView()
                settingView.refreshView()
            End If
        End If
    End Sub

    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick
        Dim afterAnother As Integer
        Dim afterColor As Color
        Dim fOk As Boolean = False
        ' Palette kind chooses which palette dialog opens below, matching the kinds used when the
        ' grid was built.
        Dim paletteType As Integer = getPaletteType(programList.groupType)
        Dim paramBuf As UnRedoObject = New UnRedoObject
        'ユーザーカラー・パレット選択ダイアログを表示する
        Using choiseDlg As ChoiseUserColorOrPalette = New ChoiseUserColorOrPalette
            Dim fAnother As Boolean

            choiseDlg.StartPosition = FormStartPosition.CenterParent
            ' The user-colour choice is offered only when at least one user colour exists.
            choiseDlg.setEnabledChoiseUser(settingView.userEffectList.Count > 0)

            ' The loop keeps the last cell in SelectedCells, so with one cell selected the row and
            ' column are that cell's.
            For Each c As DataGridViewCell In Me.DataGridView.SelectedCells
                selectRow = c.RowIndex
                selectColumn = c.ColumnIndex
            Next

            ' Only the value cells of the two swatch rows, 9 and 14, react to a double-click.
            If selectRow >= 0 AndAlso selectColumn >= 0 AndAlso selectColumn = 1 AndAlso (selectRow = 9 Or selectRow = 14) Then
                fOk = True
                'ユーザーカラーの登録数を確認する
                If settingView.userEffectList.Count > 0 Then
                    'ユーザーカラーを選択するか調べる
                    If choiseDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                        If choiseDlg.isUseColorPalette = False Then
                            ' Choosing a user colour clears fOk, so the palette dialog below does
                            ' not open as well.
                            fOk = False
                            'ユーザーの選択ダイアログを表示する
                            Using resultDlg As ChoiseUserColorWindow = New ChoiseUserColorWindow
                                ' The extra-colour flag uses the same test as the inner square in
                                ' CellPainting: kind 2, or kind 1 with an extra colour kind.
                                fAnother = (paletteType = 1 And programList.anotherType <> -1) Or paletteType = 2
                                resultDlg.setUserColorInfo(settingView.userEffectList, programList.anotherType, fAnother, paletteType)

                                resultDlg.StartPosition = FormStartPosition.CenterParent
                                If resultDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                                    'キーフレームのプロパティを記録(ユーザーカラー)
                                    'ユーザーカラーの設定をパラメータに保存
                                    If selectRow = 9 Then
                                        ' User-colour undo record (controlType 4): index and row,
                                        ' then the old user index, old ARGB value and old extra
                                        ' value, then the same three after the change. It has no
                                        ' layout snapshot and causes no re-sort.
                                        paramBuf.controlType = 4
                                        paramBuf.objectBuffer.Add(viewObject)
                                        paramBuf.parameterBuffer.Add(viewObjectId)
                                        paramBuf.parameterBuffer.Add(9)
                                        paramBuf.parameterBuffer.Add(viewObject.MoveColorUserColor)
                                        paramBuf.parameterBuffer.Add(viewObject.MoveColor.ToArgb)
                                        paramBuf.parameterBuffer.Add(viewObject.MoveColorAnother)

                                        ' The chosen user effect's BaseColor and Another are
                                        ' copied onto the move colour, and its index is kept so
                                        ' the swatch shows the effect's name.
                                        viewObject.MoveColorUserColor = resultDlg.getChoiseIndex
                                        viewObject.MoveColor = settingView.userEffectList(viewObject.MoveColorUserColor).BaseColor
                                        viewObject.MoveColorAnother = settingView.userEffectList(viewObject.MoveColorUserColor).Another
                                        main.refreshView()

                                        settingView.refreshView()
                                        paramBuf.parameterBuffer.Add(viewObject.MoveColorUserColor)
                                        paramBuf.parameterBuffer.Add(viewObject.MoveColor.ToArgb)
                                        paramBuf.parameterBuffer.Add(viewObject.MoveColorAnother)
                                        settingView.addUndoObject(paramBuf)
                                        ' Rebuilding the grid shows the copied channel values and
                                        ' repaints the swatch.
                                        setObjectProperty(viewObject, programList, viewObjectId)

                                    ElseIf selectRow = 14 Then
                                        paramBuf.controlType = 4
                                        paramBuf.objectBuffer.Add(viewObject)
                                        paramBuf.parameterBuffer.Add(viewObjectId)
                                        paramBuf.parameterBuffer.Add(14)
                                        paramBuf.parameterBuffer.Add(viewObject.AfterColorUserColor)
                                        paramBuf.parameterBuffer.Add(viewObject.AfterColor.ToArgb)
                                        paramBuf.parameterBuffer.Add(viewObject.AfterColorAnother)


                                        ' Same steps as row 9, applied to the after colour.
                                        viewObject.AfterColorUserColor = resultDlg.getChoiseIndex
                                        viewObject.AfterColor = settingView.userEffectList(viewObject.AfterColorUserColor).BaseColor
                                        viewObject.AfterColorAnother = settingView.userEffectList(viewObject.AfterColorUserColor).Another
                                        main.refreshView()
                                        settingView.refreshView()
                                        paramBuf.parameterBuffer.Add(viewObject.AfterColorUserColor)
                                        paramBuf.parameterBuffer.Add(viewObject.AfterColor.ToArgb)
                                        paramBuf.parameterBuffer.Add(viewObject.AfterColorAnother)
                                        settingView.addUndoObject(paramBuf)
                                        setObjectProperty(viewObject, programList, viewObjectId)
                                    End If
                                End If
                            End Using
                        End If
                    Else
                        'キャンセルされた時
                        fOk = False
                    End If
                End If

                If fOk Then
                    ' Group simulation is started before any palette opens.
                    main.startGroupSimulate()
                    '移動
                    If selectRow = 9 Then
                        ' Palette undo record (controlType 3): index, row, old ARGB value and old
                        ' extra value. The new pair is added only when the dialog returns OK, and
                        ' only then is the record queued, so a cancel leaves no record.
                        afterColor = viewObject.MoveColor
                        afterAnother = viewObject.MoveColorAnother
                        paramBuf.controlType = 3
                        paramBuf.objectBuffer.Add(viewObject)
                        paramBuf.parameterBuffer.Add(viewObjectId)
                        paramBuf.parameterBuffer.Add(9)
                        paramBuf.parameterBuffer.Add(afterColor.ToArgb)
                        paramBuf.parameterBuffer.Add(afterAnother)

                        If paletteType = 0 Then
                            '１色
                            main.onePaletteWindow.groupId = programList.myId
                            ' Kind 0 palette returns only an extra value; the colour itself is
                            ' derived from it with getAnotherColor.
                            main.onePaletteWindow.setColorParam(afterAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType)
                            If main.onePaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.MoveColorUserColor = -1
                                viewObject.MoveColorAnother = main.onePaletteWindow.getAnother
                                viewObject.MoveColor = common.getAnotherColor(programList.anotherType, viewObject.MoveColorAnother)
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColorAnother)
                                settingView.addUndoObject(paramBuf)
                            End If
                        ElseIf paletteType = 2 Then


                            main.rgwPaletteWindow.groupId = programList.myId
                            ' Kind 2 palette returns both a colour and an extra value.
                            main.rgwPaletteWindow.setColorParam(afterColor, afterAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                            'マルチの場合
                            If main.rgwPaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.MoveColorUserColor = -1
                                viewObject.MoveColor = main.rgwPaletteWindow.getColor
                                viewObject.MoveColorAnother = main.rgwPaletteWindow.getAnother
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColorAnother)
                                settingView.addUndoObject(paramBuf)
                            End If
                        ElseIf paletteType = 4 Then
                            'UW
                            main.uwPalette.groupId = programList.myId
                            ' Kind 4 palette returns the colour, whose R and G are the umber and
                            ' white levels; the extra value is set to 0.
                            main.uwPalette.setColorParam(afterColor, afterAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                            'マルチの場合
                            If main.uwPalette.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.MoveColorUserColor = -1
                                viewObject.MoveColor = main.uwPalette.getColor
                                viewObject.MoveColorAnother = 0
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColorAnother)
                                settingView.addUndoObject(paramBuf)
                            End If
                        Else
                            '全色
                            main.paletteWindow.groupId = programList.myId
                            ' Every other kind uses the full palette, started from the current
                            ' colour and extra value.
                            main.paletteWindow.setColorParam(viewObject.MoveColor, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType, viewObject.MoveColorAnother)
                            'マルチの場合
                            If main.paletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                ' In each palette branch, OK clears the user-colour link before
                                ' storing the new values, so the swatch no longer shows a user
                                ' colour's name.
                                viewObject.MoveColorUserColor = -1
                                viewObject.MoveColor = main.paletteWindow.getColor
                                viewObject.MoveColorAnother = main.paletteWindow.getAnother
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.MoveColorAnother)
                                settingView.addUndoObject(paramBuf)
                            End If
                        End If
                        '終了色
                    ElseIf selectRow = 14 Then
                        afterColor = viewObject.AfterColor
                        afterAnother = viewObject.AfterColorAnother
                        paramBuf.controlType = 3
                        paramBuf.objectBuffer.Add(viewObject)
                        paramBuf.parameterBuffer.Add(viewObjectId)
                        ' The after-colour record takes the row from selectRow, which is 14 on
                        ' this path.
                        paramBuf.parameterBuffer.Add(selectRow)
                        paramBuf.parameterBuffer.Add(afterColor.ToArgb)
                        paramBuf.parameterBuffer.Add(afterAnother)

                        If paletteType = 0 Then
                            '１色
                            main.onePaletteWindow.groupId = programList.myId
                            ' The after-colour palette branches follow the same four kinds as the
                            ' move colour, writing AfterColor and AfterColorAnother.
                            main.onePaletteWindow.setColorParam(afterAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType)
                            If main.onePaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.AfterColorUserColor = -1
                                viewObject.AfterColorAnother = main.onePaletteWindow.getAnother
                                viewObject.AfterColor = common.getAnotherColor(programList.anotherType, viewObject.AfterColorAnother)
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColorAnother)
                                settingView.addUndoObject(paramBuf)
                            End If
                        ElseIf paletteType = 2 Then
                            'マルチの場合
                            main.rgwPaletteWindow.groupId = programList.myId
                            main.rgwPaletteWindow.setColorParam(afterColor, afterAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                            If main.rgwPaletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.AfterColorUserColor = -1
                                viewObject.AfterColor = main.rgwPaletteWindow.getColor
                                viewObject.AfterColorAnother = main.rgwPaletteWindow.getAnother
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColorAnother)
                                settingView.addUndoObject(paramBuf)
                            End If
                        ElseIf paletteType = 4 Then
                            'UW
                            main.uwPalette.groupId = programList.myId
                            main.uwPalette.setColorParam(afterColor, afterAnother, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType))
                            If main.uwPalette.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.AfterColorUserColor = -1
                                viewObject.AfterColor = main.uwPalette.getColor
                                ' As with the move colour, the UW palette sets the extra value to
                                ' 0.
                                viewObject.AfterColorAnother = 0
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColorAnother)
                                settingView.addUndoObject(paramBuf)
                            End If
                        Else
                            '全色
                            main.paletteWindow.groupId = programList.myId
                            main.paletteWindow.setColorParam(viewObject.AfterColor, main.paletteHistory(programList.groupType), main.paletteUserColor(programList.groupType), programList.anotherType, viewObject.AfterColorAnother)
                            'マルチの場合
                            If main.paletteWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                viewObject.AfterColorUserColor = -1
                                viewObject.AfterColor = main.paletteWindow.getColor
                                viewObject.AfterColorAnother = main.paletteWindow.getAnother
                                main.refreshView()
                                settingView.refreshView()
                                setObjectProperty(viewObject, programList, viewObjectId)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColor.ToArgb)
                                paramBuf.parameterBuffer.Add(viewObject.AfterColorAnother)
                                settingView.addUndoObject(paramBuf)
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
            ' The value is turned into a String before the editor opens, so CellEndEdit's implicit
            ' conversions and parses work on text.
            .Value = CStr(.Value)
        End With
    End Sub

    ''' <summary>
    ''' テキストボックス入力が始まった時(テキストボックス入力が始まった通知が来ない)
    ''' </summary>
    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        'テキストボックスの時イベントハンドラを追加
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            ' Only text editors get the key filter; the combo cell in row 5 is not filtered.
            Dim dgv As DataGridView = _
                DirectCast(sender, DataGridView)
            Dim tb As DataGridViewTextBoxEditingControl = e.Control
            '以下一度削除しているのは複数個追加されるのを防ぐため
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
            ' The filter and the in-progress flag apply only when the current cell is in the
            ' column named "Column2"; the flag is cleared again when the edit ends.
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' 値を数字のみに制限する
    ''' </summary>
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        '数字しか入力できなくしています
        If inputMode = 0 Then
            ' Time mode allows digits, backspace, ':' and '.'. Whole-number mode allows digits and
            ' backspace, so a '-' is swallowed and negative values cannot be typed. Decimal mode
            ' also allows '.'. Mode 3 is not filtered.
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                e.KeyChar <> vbBack And _
                e.KeyChar <> ":"c And _
                e.KeyChar <> "."c Then
                e.Handled = True
            End If
        ElseIf inputMode = 1 Then
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                e.KeyChar <> vbBack Then
                e.Handled = True
            End If
        ElseIf inputMode = 4 Then
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                e.KeyChar <> vbBack And _
                e.KeyChar <> "."c Then
                e.Handled = True
            End If
        End If
    End Sub
    Public Sub updateGridView()
        ' Update makes the grid paint any invalidated area at once, without queuing a new
        ' invalidation.
        DataGridView.Update()
    End Sub

    Private Sub DataGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.SelectionChanged
        ' Label cells in column 0 never stay current: selecting one clears the current cell, so
        ' editing only happens in the value column.
        If DataGridView.CurrentCell IsNot Nothing AndAlso DataGridView.CurrentCell.ColumnIndex = 0 Then
            DataGridView.CurrentCell = Nothing
        End If
    End Sub

End Class
