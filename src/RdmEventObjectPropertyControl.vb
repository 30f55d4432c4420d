' Shows one timeline event object's name, start, duration and end as rows of a two-column
' DataGridView, and lets the user retype the start or end time. setParam must run first, because
' formatting and bounds checks read time_punc and timeline_len from the setting view.
' setObjectProperty fills the grid from an object and keeps the timeline list, while
' setReadOnlyObjectProperty only shows given strings with every value cell locked. When an edit
' ends, the handler parses the typed time code and checks it for overlap and timeline bounds. It
' then moves the object with its duration kept, records an undo entry with the old value and loop
' state, re-sorts the list and refreshes the views.
Imports System.Windows.Forms
Imports System.Collections.Generic

Public Class RdmEventObjectPropertyControl

  ''' <summary>
  ''' Row indices of the grid, in display order. MAX is the row count (4) and is also the number of
  ''' numeric fields a typed time code must split into in the end-edit handler.
  ''' </summary>
  Public Enum CELLS As Integer
    NAME = 0
    START_TIME = 1
    DURATION = 2
    END_TIME = 3
    MAX
  End Enum

  ''' <summary>
  ''' Labels for column 0, indexed by CELLS, so their order must match the enum.
  ''' </summary>
  Private CELL_STR_TABLE As String() = New String() {"パターン名", "スタート", "レンジ", "エンド"}

  Private img As System.Drawing.Image

  Private main As MainForm

  Private settingView As RdmEventTimeLineSetting

  ''' <summary>
  ''' The object being edited; the end-edit handler changes its StartTime and EndTime directly.
  ''' </summary>
  Private viewObject As RdmEventObject
  Private programList As RdmEventTimeLine
  ''' <summary>
  ''' Index supplied by the caller; it is passed to the overlap check and first stored in undo slot
  ''' 0, which is later replaced by the post-sort position.
  ''' </summary>
  Private viewObjectId As Integer

  ''' <summary>
  ''' Set by CellEnter and read by the end-edit handler; both start at 0 before any cell is entered.
  ''' </summary>
  Private selectColumn As Integer ''選択中のカラムのインデックス番号
  Private selectRow As Integer ''選択中のロウのインデックス番号

  Sub New()


    ' この呼び出しは、Windows フォーム デザイナで必要です。
    InitializeComponent()

    ' InitializeComponent() 呼び出しの後で初期化を追加します。

  End Sub

  Private Sub SimpleColorObjectPropertyControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load

  End Sub

  '親フォームを登録するメソッド
  Public Sub setParam(_main As MainForm, _evt As RdmEventTimeLineSetting)

    ' Must be set before setObjectProperty, since formatting there reads settingView.time_punc.
    main = _main
    settingView = _evt

  End Sub

  '編集しているオブジェクトのプロパティを更新するメソッド
  Public Sub clearObjectProperty()

    ' Only removes rows; viewObject, viewObjectId and programList keep their last values.
    With Me.DataGridView
      .Rows.Clear()
    End With

  End Sub

  ''' <summary>
  ''' Rows NAME and DURATION are locked, so only START_TIME and END_TIME can be edited; index and
  ''' list are kept for the end-edit checks.
  ''' </summary>
  Public Sub setObjectProperty(obj As RdmEventObject, list As RdmEventTimeLine, index As Integer, name As String)
    Dim strAry As String() = New String(2) {}

    viewObject = obj
    viewObjectId = index

    With Me.DataGridView

      .Rows.Clear()

      ' Rows are added in enum order so that a row's index equals its CELLS value, which the
      ' indexed assignments below rely on.
      For j As Integer = 0 To CELLS.MAX - 1

        strAry(0) = CELL_STR_TABLE(j)
        strAry(1) = ""
        .Rows.Add(strAry)

      Next j

      .Rows(CELLS.NAME).Cells(1).Value = name
      .Rows(CELLS.NAME).Cells(1).ReadOnly = True

      ' Integer times are shown through Common with the setting view's separator and the "H:m:s:f"
      ' pattern, the same form used later to restore a cell.
      .Rows(CELLS.START_TIME).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.StartTime, settingView.time_punc, "H:m:s:f", False)
      .Rows(CELLS.DURATION).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.Duration, settingView.time_punc, "H:m:s:f", False)
      .Rows(CELLS.DURATION).Cells(1).ReadOnly = True
      .Rows(CELLS.END_TIME).Cells(1).Value = Common.timeCodeIntegerToString(viewObject.EndTime, settingView.time_punc, "H:m:s:f", False)

    End With

    ' Needed by the end-edit handler for overlap checks, sorting and loop snapshots.
    Me.programList = list

  End Sub

  ''' <summary>
  ''' Display only: no object or list is stored, so viewObject and programList keep whatever an
  ''' earlier setObjectProperty gave them.
  ''' </summary>
  Public Sub setReadOnlyObjectProperty(startStr As String, endStr As String, durationStr As String, name As String)
    Dim strAry As String() = New String(2) {}

    With Me.DataGridView

      .Rows.Clear()

      For j As Integer = 0 To CELLS.MAX - 1

        strAry(0) = CELL_STR_TABLE(j)
        strAry(1) = ""
        .Rows.Add(strAry)

      Next j

      .Rows(CELLS.NAME).Cells(1).Value = name
      .Rows(CELLS.NAME).Cells(1).ReadOnly = True

      .Rows(CELLS.START_TIME).Cells(1).Value = startStr
      .Rows(CELLS.START_TIME).Cells(1).ReadOnly = True
      .Rows(CELLS.DURATION).Cells(1).Value = durationStr
      .Rows(CELLS.DURATION).Cells(1).ReadOnly = True
      .Rows(CELLS.END_TIME).Cells(1).Value = endStr
      .Rows(CELLS.END_TIME).Cells(1).ReadOnly = True
    End With
  End Sub


  ''' <summary>
  ''' Stores the entered cell used by the end-edit handler. It comes from the event: the selection
  ''' may not have moved to the entered cell yet.
  ''' </summary>
  Private Sub DataGridView_CellEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter

    Me.selectRow = e.RowIndex
    Me.selectColumn = e.ColumnIndex

  End Sub

  ''' <summary>
  ''' Despite its name this handles CellEndEdit. It validates the edited time, applies it to
  ''' viewObject, records undo data and refreshes; any rejection restores the previous text and
  ''' leaves the object unchanged.
  ''' </summary>
  Private Sub DataGridView_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit

    Dim timeStrAry As String()
    Dim timeStr As String = "0"
    Dim inputedStartTime As String
    Dim textBoxStr As String

    Dim intArray As New List(Of String)

    Dim fInputError As Boolean = False

    Dim unRedoObject As New UnRedoObject

    Dim isUnRedoEnable As Boolean = True

    ' Clears the flag that EditingControlShowing set when typing began in Column2.
    Me.settingView.fInputpropertyCtrl = False

    If Me.selectColumn >= 0 AndAlso Me.selectRow >= 0 Then

      inputedStartTime = ""

      ' inputedStartTime holds the formatted old value of the edited row (the old end time for
      ' END_TIME, despite its name); it restores the cell on rejection and becomes the undo's old
      ' value.
      If Me.selectRow = CELLS.START_TIME Then

        inputedStartTime = Common.timeCodeIntegerToString(viewObject.StartTime, settingView.time_punc, "H:m:s:f", False)

      ElseIf Me.selectRow = CELLS.DURATION Then

        inputedStartTime = Common.timeCodeIntegerToString(viewObject.Duration, settingView.time_punc, "H:m:s:f", False)

      ElseIf Me.selectRow = CELLS.END_TIME Then

        inputedStartTime = Common.timeCodeIntegerToString(viewObject.EndTime, settingView.time_punc, "H:m:s:f", False)

      End If

      unRedoObject.controlType = 3

      'オブジェクトの追加
      unRedoObject.objectBuffer.Add(viewObject)

      'キーのパラメータ（操作する値が１つの場合0を記録すること)
      '以下buffer0番目の要素
      unRedoObject.parameterBuffer.Add(Me.viewObjectId)
      ' Undo buffer layout: [0] object index, [1] row, [2] old time as integer, [3] 0, then the
      ' new time and 0, then the loop snapshot.
      unRedoObject.parameterBuffer.Add(Me.selectRow)
      unRedoObject.parameterBuffer.Add(Common.timeCodeStringToInteger(inputedStartTime, settingView.time_punc))
      unRedoObject.parameterBuffer.Add(0)


      ' Commits the edited cell so the value read next is current.
      Me.DataGridView.UpdateCellValue(Me.selectColumn, Me.selectRow)

      Try

        textBoxStr = If(IsDBNull(Me.DataGridView.Rows(Me.selectRow).Cells(Me.selectColumn).Value), Nothing, CType(Me.DataGridView.Rows(Me.selectRow).Cells(Me.selectColumn).Value, String))
        ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
        If textBoxStr = "" Then textBoxStr = Nothing : Me.DataGridView.Rows(Me.selectRow).Cells(Me.selectColumn).Value = Nothing

        ' A cleared cell yields Nothing and is treated as an input error; the old time goes back.
        If textBoxStr Is Nothing Then
          fInputError = True
          Exit Try
        Else
          ' The normalized text is split at ':' and then '.', and must give exactly CELLS.MAX
          ' pieces; for example "00:01:02.03" gives 00,01,02,03 and passes, while "1:2" gives two
          ' pieces and is rejected.
          timeStr = Common.analyzeStringToTimeCode(textBoxStr, settingView.time_punc)

          '数字の時刻を分解
          timeStrAry = timeStr.Trim().Split(CChar(":"))

          For timeIndex = 0 To timeStrAry.Length - 1

            If timeStrAry(timeIndex).IndexOf(CChar(".")) = -1 Then
              intArray.Add(timeStrAry(timeIndex))
            Else
              Dim spArray() As String
              spArray = timeStrAry(timeIndex).Split(CChar("."))
              For spIndex = 0 To spArray.Length - 1
                intArray.Add(spArray(spIndex))
              Next spIndex
            End If

          Next
          If intArray.Count <> CELLS.MAX Then
            Common.showOkDialog("エラー", "入力されたデータが不正です。")
            '表示を戻す
            Me.DataGridView.Rows(Me.selectRow).Cells(Me.selectColumn).Value = inputedStartTime
            '変更を通知
            Me.DataGridView.UpdateCellValue(Me.selectColumn, Me.selectRow)
            ' Leaves before the undo entry is built or any view refreshes.
            Exit Sub
          End If
        End If

        If Me.selectRow = CELLS.START_TIME Then
          ' A new start S is tested as the span S to S+Duration against other objects, then
          ' S+Duration must not exceed timeline_len; with Duration 100 and timeline_len 1000,
          ' S=950 ends at 1050 and is rejected.
          If programList.checkEventObjectTimeIntersects(Common.timeCodeStringToInteger(timeStr, settingView.time_punc), _
                                                        Common.timeCodeStringToInteger(timeStr, settingView.time_punc) + _
                                                        viewObject.Duration, viewObjectId) Then
            Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
            fInputError = True

          ElseIf (Common.timeCodeStringToInteger(timeStr, settingView.time_punc) + viewObject.Duration) > settingView.timeline_len Then
            Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
            fInputError = True
          End If
        ElseIf Me.selectRow = CELLS.END_TIME Then

          ' A new end E is tested as the span E-Duration to E; E must not exceed timeline_len and
          ' E-Duration must not be negative, so with Duration 100, E=80 is rejected.
          If programList.checkEventObjectTimeIntersects(Common.timeCodeStringToInteger(timeStr, settingView.time_punc) - viewObject.Duration, _
                                                        Common.timeCodeStringToInteger(timeStr, settingView.time_punc), viewObjectId) Then
            Common.showOkDialog("", "指定された時間には既にデータが存在します。")
            fInputError = True
          ElseIf (Common.timeCodeStringToInteger(timeStr, settingView.time_punc)) > settingView.timeline_len Then
            Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
            fInputError = True
          ElseIf (Common.timeCodeStringToInteger(timeStr, settingView.time_punc) - viewObject.Duration) < 0 Then
            Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
            fInputError = True
          End If
        End If

      Catch ex As OverflowException
        ' Only overflow from the conversions is caught here; other exceptions leave the handler.
        Common.showOkDialog("", "入力されたデータが不正です。")
        fInputError = True
      End Try

      'キャンセルされた場合は元に戻す
      If fInputError Then

        '表示を戻す
        Me.DataGridView.Rows(Me.selectRow).Cells(Me.selectColumn).Value = inputedStartTime
        '変更を通知
        Me.DataGridView.UpdateCellValue(Me.selectColumn, Me.selectRow)
        Exit Sub
      End If

      If Me.selectRow = CELLS.START_TIME Then

        ' The committed cell text is parsed again; the object then moves with its duration
        ' unchanged.
        timeStr = Common.analyzeStringToTimeCode(CType(Me.DataGridView.Rows(Me.selectRow).Cells(Me.selectColumn).Value, String), settingView.time_punc)


        viewObject.StartTime = Common.timeCodeStringToInteger(timeStr, settingView.time_punc)
        viewObject.EndTime = viewObject.StartTime + viewObject.Duration

        Me.DataGridView.Rows(CELLS.START_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, settingView.time_punc, "H:m:s:f", False)
        Me.DataGridView.Rows(CELLS.END_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, settingView.time_punc, "H:m:s:f", False)

        unRedoObject.parameterBuffer.Add(viewObject.StartTime)
        unRedoObject.parameterBuffer.Add(0)

        ' If isOverPatternNum returns False, the object and both cells go back to the old start,
        ' and isUnRedoEnable is cleared so no undo entry is saved; sorting and refreshing still
        ' run.
        If programList.isOverPatternNum(0, Nothing) = False Then
          Common.showOkDialog("", "ループサイズが変更したことにより設定可能な最大数[" & 512 & "]を超えています。")

          viewObject.StartTime = Common.timeCodeStringToInteger(inputedStartTime, settingView.time_punc)
          viewObject.EndTime = viewObject.StartTime + viewObject.Duration

          Me.DataGridView.Rows(CELLS.START_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, settingView.time_punc, "H:m:s:f", False)
          Me.DataGridView.Rows(CELLS.END_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, settingView.time_punc, "H:m:s:f", False)

          isUnRedoEnable = False
        End If
      ElseIf Me.selectRow = CELLS.END_TIME Then

        timeStr = Common.analyzeStringToTimeCode(CType(Me.DataGridView.Rows(Me.selectRow).Cells(Me.selectColumn).Value, String), settingView.time_punc)

        viewObject.EndTime = Common.timeCodeStringToInteger(timeStr, settingView.time_punc)
        ' Start is derived from the new end so the duration stays fixed.
        viewObject.StartTime = viewObject.EndTime - viewObject.Duration

        Me.DataGridView.Rows(CELLS.END_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, settingView.time_punc, "H:m:s:f", False)
        Me.DataGridView.Rows(CELLS.START_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, settingView.time_punc, "H:m:s:f", False)

        unRedoObject.parameterBuffer.Add(viewObject.EndTime)
        unRedoObject.parameterBuffer.Add(0)

        If programList.isOverPatternNum(0, Nothing) = False Then
          Common.showOkDialog("", "ループサイズが変更したことにより設定可能な最大数[" & 512 & "]を超えています。")

          ' inputedStartTime holds the old end time for this row.
          viewObject.EndTime = Common.timeCodeStringToInteger(inputedStartTime, settingView.time_punc)
          viewObject.StartTime = viewObject.EndTime - viewObject.Duration

          Me.DataGridView.Rows(CELLS.END_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.EndTime, settingView.time_punc, "H:m:s:f", False)
          Me.DataGridView.Rows(CELLS.START_TIME).Cells(Me.selectColumn).Value = Common.timeCodeIntegerToString(viewObject.StartTime, settingView.time_punc, "H:m:s:f", False)

          isUnRedoEnable = False
        End If
      End If

      'ループ状態の記録

      unRedoObject.parameterBuffer.Add(programList.eventLoopList.Count)

      ' Loop state is flattened as the loop count, then each loop's size followed by its items;
      ' for example, loops [a,b] and [c] give 2,2,a,b,1,c.
      For i = 0 To programList.eventLoopList.Count - 1

        unRedoObject.parameterBuffer.Add(programList.eventLoopList.Item(i).Count)

        For j = 0 To programList.eventLoopList.Item(i).Count - 1

          unRedoObject.parameterBuffer.Add(programList.eventLoopList.Item(i).Item(j))

        Next j
      Next i


      ' The list is re-sorted after the move, and slot 0 then receives the object's position after
      ' sorting, replacing viewObjectId.
      programList.fSort = True
      programList.sortEventObjectList()

      unRedoObject.parameterBuffer(0) = programList.eventObjectList.IndexOf(viewObject)

      If isUnRedoEnable Then
        ''アンドゥバッファへの記録
        settingView.addUndoObject(unRedoObject)
      End If

      ' The timeline list refreshes first, then the main form, then the setting view.
      programList.refreshView()
      main.refreshView()

      If settingView IsNot Nothing Then
        settingView.Refresh()
      End If
    End If
  End Sub

  Private Sub DataGridView_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
    ' Only text-box editors get the key filter. The handler is removed before it is added because
    ' the grid can hand back the same editing control, so handlers would otherwise stack.
    If TypeOf (e.Control) Is DataGridViewTextBoxEditingControl Then
      Dim grid As DataGridView = CType(sender, DataGridView)

      Dim tb As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)
      '前につけられたイベントハンドラを削除する
      RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
      '対象の列を調べるには、EditingControl.OwningColumnあるいは、
      'DataGridView.CurrentCell.OwningColumnを使う

      If grid.CurrentCell.OwningColumn.Name = "Column2" Then
        'KeyPressイベントハンドラを追加する
        AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
        ' Marks typing in progress; the end-edit handler clears it.
        Me.settingView.fInputpropertyCtrl = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Blocks every typed character except digits, backspace, ':' and '.', the characters a time code
  ''' needs.
  ''' </summary>
  Private Sub DataGridViewTextBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
    'e.KeyCharを調べる
    If ((e.KeyChar < "0"c Or e.KeyChar > "9"c) And
        (e.KeyChar <> vbBack) And
        e.KeyChar <> ":"c And
        e.KeyChar <> "."c) Then
      'キーが押されてもイベントは発生しないようにする

      e.Handled = True
    End If
  End Sub

  Public Sub updateGridView()

    ' Repaints invalidated parts of the grid at once; it does not reload any values.
    Me.DataGridView.Update()

  End Sub

End Class
