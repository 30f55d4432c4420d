' Shows one RandomFlashEffect as a five-row property grid and writes checked edits back to it.
' setParam must run first to supply the main form and timeline setting. setObjectProperty then
' binds the effect, its id and its ProgramTimeLine, and fills the rows. CellEnter records the cell
' and input mode, and EditingControlShowing attaches a key filter for that mode. CellEndEdit
' checks the text and either rolls the cell back or updates the effect, records an undo entry,
' re-sorts the list and refreshes the views. Row indices 0 to 4 are fixed and shared by all
' handlers.
Option Explicit On
Option Strict Off

Public Class RandomFlashEffectPropertyControl

    Private Const OBJECT_TYPE_NAME As String = "ランダムカラーフラッシュ"

    ''' <summary>
    ''' Row labels in grid order: index i is row i in every handler, and the painting code reads a
    ''' label by row index, so the grid cannot hold more rows than this table.
    ''' </summary>
    Private CELL_STR_TABLE() As String = New String() {"オブジェクト", "スタート", "レンジ", "エンド", "フラッシュスピード"}
    ''' <summary>
    ''' Last entered cell, kept by CellEnter and read by CellEndEdit instead of that event's own
    ''' indices.
    ''' </summary>
    Private selectColumn As Integer
    Private selectRow As Integer
    ''' <summary>
    ''' 0 accepts time text (digits, colon, period) and 1 accepts digits only, which is used for
    ''' flash speed.
    ''' </summary>
    Private inputMode As Integer

    Private img As Image

    Private main As MainForm
    Private settingView As ProgramTimeLineSetting
    Private viewObject As RandomFlashEffect
    Private programList As ProgramTimeLine
    Private viewObjectId As Integer

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します

    End Sub

    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        Me.main = _main
        Me.settingView = setting
    End Sub

    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub clearObjectProperty()
        Me.DataGridView.Rows.Clear()
    End Sub

    Public Sub setObjectProperty(ByVal obj As RandomFlashEffect, ByVal list As ProgramTimeLine, ByVal index As Integer)
        ' Three slots, but only the label and value columns are filled for each row.
        Dim row(2) As String

        Me.viewObject = obj
        viewObjectId = index

        With Me.DataGridView
            .Rows.Clear()

            For i As Integer = 0 To 4
                row(0) = CELL_STR_TABLE(i)
                row(1) = ""
                .Rows.Add(row)
            Next

            .Rows(0).Cells(1).Value = OBJECT_TYPE_NAME
            .Rows(0).Cells(1).ReadOnly = True
            ' Times are shown in the H:m:s:x display format using the main form's time_punc, so
            ' setParam must have run before this.
            .Rows(1).Cells(1).Value = timeCodeIntegerToString(Me.viewObject.StartTime, main.time_punc, "H:m:s:x", False)
            .Rows(2).Cells(1).Value = timeCodeIntegerToString(Me.viewObject.Duration, main.time_punc, "H:m:s:x", False)
            .Rows(3).Cells(1).Value = timeCodeIntegerToString(Me.viewObject.EndTime, main.time_punc, "H:m:s:x", False)
            .Rows(4).Cells(1).Value = obj.TimeRate
        End With
        ' The list is stored last, but CellEndEdit needs it for overlap checks, sorting and the
        ' undo snapshot.
        Me.programList = list

    End Sub

    ''' <summary>
    ''' Keeps the entered cell for the edit handler. Row 4 switches the key filter to digits
    ''' only.
    ''' </summary>
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex
        If selectRow = 4 Then
            inputMode = 1
        Else
            inputMode = 0
        End If
    End Sub

    Private Sub DataGridView_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim isFilled As Boolean = False
        Dim g As Graphics = e.Graphics
        Dim fillBrush As Color
        Dim isSelectedPainting As Boolean = False

        ' Custom painting applies only to body cells whose background is being drawn, and header
        ' cells fall through to default painting.
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso _
            (e.PaintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then

            'セルの背景を塗りつぶす
            If e.ColumnIndex = 0 Then
                ' A label cell counts as selected only when the selection background is requested
                ' and its state is Selected.
                If ((e.PaintParts And DataGridViewPaintParts.SelectionBackground) = _
                    DataGridViewPaintParts.SelectionBackground) AndAlso _
                    ((e.State And DataGridViewElementStates.Selected) = _
                    DataGridViewElementStates.Selected) Then
                    isSelectedPainting = True
                End If
            Else

                If isFilled Then

                    'セルを塗りつぶす
                    g.FillRectangle(New SolidBrush(fillBrush), _
                        e.CellBounds.X, e.CellBounds.Y, _
                        e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    '枠線を描画する
                    g.DrawRectangle(Pens.White, _
                        e.CellBounds.X, e.CellBounds.Y, _
                        e.CellBounds.Width - 2, e.CellBounds.Height - 2)

                    '残りの部分を描画する
                    Dim parts As DataGridViewPaintParts = _
                        e.PaintParts And (Not DataGridViewPaintParts.Background)
                    e.Paint(e.ClipBounds, parts)
                    e.Handled = True
                End If

            End If
        End If

        ' The selected label cell is repainted as unselected, with the row's normal background
        ' (default style on even rows, alternating style on odd rows) and the label text in black.
        If isSelectedPainting Then
            'セルを塗りつぶす
            If e.RowIndex Mod 2 = 0 Then
                Using bgBrush As New SolidBrush(Me.DataGridView.DefaultCellStyle.BackColor)
                    g.FillRectangle(bgBrush, e.CellBounds)
                End Using

            Else
                Using bgBrush As New SolidBrush(Me.DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                    g.FillRectangle(bgBrush, e.CellBounds)
                End Using
            End If
            '文字列を描画する
            g.DrawString(CELL_STR_TABLE(e.RowIndex), _
                            Me.DataGridView.DefaultCellStyle.Font, _
                                Brushes.Black, _
                                New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))

            ' Clearing the current cell drops the selection, so the label column does not stay
            ' current.
            Me.DataGridView.CurrentCell = Nothing

            '残りの部分を描画する
            Dim parts As DataGridViewPaintParts = _
                e.PaintParts And (Not DataGridViewPaintParts.Background)
            ' Focus is removed as well so no focus rectangle is drawn on the label cell, and
            ' Handled stops default painting from overwriting this.
            parts = parts And (Not DataGridViewPaintParts.Focus)
            e.Paint(e.ClipBounds, parts)
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Runs on CellEndEdit despite its name, using the cell recorded by CellEnter rather than the
    ''' event arguments.
    ''' </summary>
    Private Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        Dim parts As New List(Of String)
        Dim ary() As String
        Dim newTime As String = ""
        Dim oldTime As String = ""
        Dim isError As Boolean = False
        Dim s As UnRedoObject = New UnRedoObject()

        ' Ends the typing state set by EditingControlShowing before any checks, so it is cleared
        ' even when the edit is rejected.
        settingView.fInputpropertyCtrl = False

        If selectColumn >= 0 AndAlso selectRow >= 0 Then

            ' The old value is captured in H:m:s:f form before the cell is read, both for the undo
            ' entry and to restore the cell on rejection. For row 4 the integer rate is held as
            ' text (Option Strict is off) and parsed back below.
            If selectRow = 1 Then
                oldTime = timeCodeIntegerToString(Me.viewObject.StartTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 2 Then
                oldTime = timeCodeIntegerToString(Me.viewObject.Duration, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 3 Then
                oldTime = timeCodeIntegerToString(Me.viewObject.EndTime, main.time_punc, "H:m:s:f", False)
            ElseIf selectRow = 4 Then
                oldTime = Me.viewObject.TimeRate
            End If

            ' Undo entry layout: objectBuffer holds the effect. parameterBuffer holds the object
            ' index, the row, the old value and 0; after a successful edit it also holds the new
            ' value and 0, then the colorLoopList snapshot.
            s.controlType = 3
            s.objectBuffer.Add(Me.viewObject)
            s.parameterBuffer.Add(Me.viewObjectId)
            s.parameterBuffer.Add(selectRow)
            s.parameterBuffer.Add(If(selectRow = 4, Integer.Parse(oldTime), timeCodeStringToInteger(oldTime, main.time_punc)))
            s.parameterBuffer.Add(0)

            Me.DataGridView.UpdateCellValue(selectColumn, selectRow)

            'プロパティ書き換え
            Try
                Dim newVal As String

                ' DBNull from an emptied cell becomes Nothing, which is rejected below.
                newVal = If(IsDBNull(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value), Nothing, Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If newVal = "" Then newVal = Nothing : Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing
                If newVal Is Nothing Then
                    isError = True
                ElseIf inputMode = 0 Then
                    ' For time rows, the text converted by analyzeStringToTimeCode is split on
                    ' colons and periods and must give exactly four parts. For example,
                    ' 00:01:23.50 gives 00, 01, 23, 50 and passes, while 01:23.50 gives three
                    ' parts and is rejected.
                    newTime = analyzeStringToTimeCode(newVal, main.time_punc)
                    ary = CType(newTime.Trim().Split(":"c), String())
                    For i = 0 To (ary.Length - 1)
                        If ary(i).IndexOf("."c) = -1 Then
                            parts.Add(ary(i))
                        Else
                            For Each j In ary(i).Split("."c)
                                parts.Add(j)
                            Next
                        End If
                    Next
                    If parts.Count() <> 4 Then
                        showOkDialog("", "入力されたデータが不正です。")
                        ' A malformed time is put back from oldTime in display format, and the
                        ' method returns before any undo entry is recorded.
                        Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = _
                        timeCodeIntegerToString(timeCodeStringToInteger(
                        oldTime, main.time_punc), main.time_punc, "H:m:s:x", False)
                        Me.DataGridView.UpdateCellValue(selectColumn, selectRow)
                        Return
                    End If
                End If

                ' Each row is checked for overlap through checkColorObjectTimeIntersects with this
                ' object's id, and against the timeline length. The first failure shows a message
                ' and exits the Try with isError set.
                If selectRow = 1 Then
                    ' A new start keeps the duration, so the checked span runs from start to start
                    ' plus Duration. For example, start 300 with duration 50 checks 300 to 350,
                    ' and 350 must not exceed timeline_len.
                    If programList.checkColorObjectTimeIntersects(timeCodeStringToInteger(newTime, main.time_punc),
                                                timeCodeStringToInteger(newTime, main.time_punc) + Me.viewObject.Duration, viewObjectId) Then
                        showOkDialog("", "指定された時間には既にデータが存在します。")
                        isError = True
                        Exit Try
                    End If
                    If (timeCodeStringToInteger(newTime, main.time_punc) + Me.viewObject.Duration) > settingView.timeline_len Then
                        showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        isError = True
                        Exit Try
                    End If
                ElseIf selectRow = 2 Then
                    If programList.checkColorObjectTimeIntersects(Me.viewObject.StartTime,
                                        Me.viewObject.StartTime + timeCodeStringToInteger(newTime, main.time_punc), viewObjectId) Then
                        showOkDialog("", "指定された時間には既にデータが存在します。")
                        isError = True
                        Exit Try
                    End If
                    If (timeCodeStringToInteger(newTime, main.time_punc) + Me.viewObject.StartTime) > settingView.timeline_len Then
                        showOkDialog("", "スタート時間+全体長が設定可能範囲を超えます。")
                        isError = True
                        Exit Try
                    End If
                    ' A zero duration is rejected, since the overlap and length checks above do
                    ' not catch it.
                    If timeCodeStringToInteger(newTime, main.time_punc) = 0 Then
                        showOkDialog("", "入力されたデータが不正です。")
                        isError = True
                        Exit Try
                    End If

                ElseIf selectRow = 3 Then
                    ' A new end keeps the duration, so the derived start is end minus Duration and
                    ' must not be negative. For example, end 40 with duration 50 gives -10 and is
                    ' rejected.
                    If programList.checkColorObjectTimeIntersects((timeCodeStringToInteger(newTime, main.time_punc) - Me.viewObject.Duration),
                                                timeCodeStringToInteger(newTime, main.time_punc), viewObjectId) Then
                        showOkDialog("", "指定された時間には既にデータが存在します。")
                        isError = True
                        Exit Try
                    End If
                    If timeCodeStringToInteger(newTime, main.time_punc) > settingView.timeline_len Then
                        showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        isError = True
                        Exit Try
                    End If
                    If (timeCodeStringToInteger(newTime, main.time_punc) - Me.viewObject.Duration) < 0 Then
                        showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        isError = True
                        Exit Try
                    End If

                ElseIf selectRow = 4 Then
                    ' newVal is text compared late-bound with a number, and values above 864000
                    ' are rejected; the key filter already keeps out signs and non-digits.
                    If newVal > 864000 Then
                        showOkDialog("", "フラッシュスピードは0～" & 864000 & "間で設定して下さい")
                        isError = True
                        Exit Try
                    End If
                End If
            Catch ex As OverflowException
                showOkDialog("", "入力されたデータが不正です。")
                isError = True
            End Try

            If isError Then
                ' Time rows are restored by reformatting oldTime into display form, while flash
                ' speed gets its old number text back.
                If inputMode = 0 Then
                    Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = timeCodeIntegerToString( _
                timeCodeStringToInteger(oldTime, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value = oldTime
                End If
                Me.DataGridView.UpdateCellValue(selectColumn, selectRow)
                Return
            End If

            ' Start edit: End follows Start plus Duration, so new start 300 with duration 50 gives
            ' end 350, and both rows are rewritten in display format.
            If selectRow = 1 Then
                newTime = analyzeStringToTimeCode(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                Me.viewObject.StartTime = timeCodeStringToInteger(newTime, main.time_punc)
                Me.viewObject.EndTime = Me.viewObject.StartTime + Me.viewObject.Duration
                Me.DataGridView.Rows(1).Cells(selectColumn).Value = timeCodeIntegerToString(Me.viewObject.StartTime, main.time_punc, "H:m:s:x", False)
                Me.DataGridView.Rows(3).Cells(selectColumn).Value = timeCodeIntegerToString(Me.viewObject.EndTime, main.time_punc, "H:m:s:x", False)

                s.parameterBuffer.Add(Me.viewObject.StartTime)
                s.parameterBuffer.Add(0)
            ElseIf selectRow = 2 Then
                newTime = analyzeStringToTimeCode(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                Dim sabun As Integer = timeCodeStringToInteger(newTime, main.time_punc) - Me.viewObject.Duration
                Me.viewObject.Duration = timeCodeStringToInteger(newTime, main.time_punc)
                Me.viewObject.EndTime = Me.viewObject.StartTime + Me.viewObject.Duration
                Me.DataGridView.Rows(2).Cells(selectColumn).Value = timeCodeIntegerToString(Me.viewObject.Duration, main.time_punc, "H:m:s:x", False)
                Me.DataGridView.Rows(3).Cells(selectColumn).Value = timeCodeIntegerToString(Me.viewObject.EndTime, main.time_punc, "H:m:s:x", False)

                s.parameterBuffer.Add(Me.viewObject.Duration)
                s.parameterBuffer.Add(0)
            ElseIf selectRow = 3 Then
                newTime = analyzeStringToTimeCode(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value, main.time_punc)
                Dim sabun As Integer = timeCodeStringToInteger(newTime, main.time_punc) - Me.viewObject.EndTime
                Me.viewObject.EndTime = timeCodeStringToInteger(newTime, main.time_punc)
                Me.viewObject.StartTime = Me.viewObject.EndTime - Me.viewObject.Duration
                Me.DataGridView.Rows(3).Cells(selectColumn).Value = timeCodeIntegerToString(Me.viewObject.EndTime, main.time_punc, "H:m:s:x", False)
                Me.DataGridView.Rows(1).Cells(selectColumn).Value = timeCodeIntegerToString(Me.viewObject.StartTime, main.time_punc, "H:m:s:x", False)

                s.parameterBuffer.Add(Me.viewObject.EndTime)
                s.parameterBuffer.Add(0)

            ElseIf selectRow = 4 Then
                ' The cell text is converted to an integer and written back, so the cell shows the
                ' parsed number.
                Me.viewObject.TimeRate = CInt(Me.DataGridView.Rows(selectRow).Cells(selectColumn).Value)

                Me.DataGridView.Rows(4).Cells(selectColumn).Value = Me.viewObject.TimeRate

                s.parameterBuffer.Add(Me.viewObject.TimeRate)
                s.parameterBuffer.Add(0)
            End If

            ' Appends a snapshot of colorLoopList: the outer count, then for each inner list its
            ' count followed by its items.
            s.parameterBuffer.Add(programList.colorLoopList.Count)
            For c1 As Integer = 0 To programList.colorLoopList.Count - 1
                s.parameterBuffer.Add(programList.colorLoopList(c1).Count)
                For c2 As Integer = 0 To programList.colorLoopList(c1).Count - 1
                    s.parameterBuffer.Add(programList.colorLoopList(c1).Item(c2))
                Next
            Next

            ' Sorting can move the effect within colorObjectList, so the undo entry's first slot
            ' is replaced with its index after sorting instead of the id captured earlier.
            programList.fSort = True
            programList.sortColorObjectList()
            s.parameterBuffer(0) = programList.colorObjectList.IndexOf(Me.viewObject)

            ' The undo entry is stored only after every change is applied, and then the timeline,
            ' main form and setting views are redrawn.
            settingView.addUndoObject(s)
            programList.refreshView()
            main.refreshView()
            settingView.refreshView()
        End If
    End Sub

    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick

        Dim cell As DataGridViewCell
        Dim a, b As Integer
        ' After the loop, a and b hold the column and row of the last cell in SelectedCells.
        For Each cell In DataGridView.SelectedCells
            b = cell.RowIndex
            a = cell.ColumnIndex
        Next
    End Sub

    Private Sub DataGridView_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles DataGridView.CellBeginEdit
        ' A number is edited as text, as .NET parses these cells, so the end-edit checks see the input.
        With DataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
            .Value = CStr(.Value)
        End With
    End Sub

    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            Dim tb As DataGridViewTextBoxEditingControl = _
                DirectCast(e.Control, DataGridViewTextBoxEditingControl)

            ' The editing text box is reused across cells, so the filter is removed first to keep
            ' it from being attached more than once.
            RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress

            ' Only cells in the column named Column2 get the key filter and mark the setting view
            ' as receiving typed input.
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Setting Handled drops the keystroke: mode 0 keeps digits, backspace, colon and period,
        ' and mode 1 keeps digits and backspace.
        If inputMode = 0 Then
            If ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And _
           e.KeyChar <> vbBack And _
           e.KeyChar <> ":"c And _
           e.KeyChar <> "."c Then
                e.Handled = True
            End If
        ElseIf inputMode = 1 Then
            If ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And _
            e.KeyChar <> vbBack Then
                e.Handled = True
            End If
        End If

    End Sub
    Public Sub updateGridView()
        ' Forces the grid to repaint any invalidated areas right away.
        Me.DataGridView.Update()
    End Sub
End Class
