' Shows the selected timeline event in a four-row grid (name, start, duration, end) and writes
' edits to its start or end time back to the event. setParam must run first to supply the main
' form and the timeline setting view. setObjectProperty then fills the grid and remembers the
' event, its id and its owning list, which the edit handlers rely on. CellEnter records the cell
' being edited, EditingControlShowing limits keystrokes in the value column, and CellEndEdit
' parses, validates and applies the new time with the duration held fixed, then records an undo
' entry and refreshes the views.
Imports System.Windows.Forms

Public Class eventObjectPropertyControl

    ''' <summary>
    ''' These are the row labels, indexed by the CELLS values, so their order must match the enum.
    ''' </summary>
    Private CELL_STR_TABLE() As String = {"パターン名", "スタート", "レンジ", "エンド"}
    ''' <summary>
    ''' Each value is also the grid row index passed to Rows(...), and MAX is the row count, 4.
    ''' </summary>
    Enum CELLS
        NAME
        START_TIME
        DURATION
        END_TIME
        MAX
    End Enum
    Private img As Image
    Private main As MainForm
    Private settingView As EventTimeLineSetting
    Private viewObject As EventObject
    Private programList As EventTimeLine
    Private viewObjectId As Integer

    Private selectColumn As Integer
    Private selectRow As Integer

    Private Sub SimpleColorObjectPropertyControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' setObjectProperty and every edit handler use settingView, and CellEndEdit's refresh uses
    ''' main.
    ''' </summary>
    Sub setParam(ByVal _main As MainForm, ByVal _evt As EventTimeLineSetting)
        main = _main
        settingView = _evt
    End Sub

    '一覧表示を消す
    '選択対象がない場合など
    Sub clearObjectProperty()
        DataGridView.Rows.Clear()
    End Sub

    'プロパティを設定する
    Sub setObjectProperty(ByVal obj As EventObject, ByVal list As EventTimeLine, ByVal index As Integer, ByVal name As String)
        Dim cellstr(2) As String

        Dim item As Integer
        Dim s As Integer

        ' CellEndEdit edits this same object in place and identifies it to the overlap check by
        ' viewObjectId.
        viewObject = obj
        viewObjectId = index

        With DataGridView
            .Rows.Clear()

            ' Rebuilds one row per CELLS entry, with the label in column 0 and an empty value in
            ' column 1.
            For item = 0 To CELLS.MAX - 1
                cellstr(0) = CELL_STR_TABLE(item)
                cellstr(1) = ""
                .Rows.Add(cellstr)
            Next


            .Rows(CELLS.NAME).Cells(1).Value = name
            '時刻セルは「00:00:00:00」形式の文字列を手動で検証するため
            'Editableにして終了
            .Rows(CELLS.NAME).Cells(1).ReadOnly = True


            ' Start and end go through settingView's display conversion before being formatted as
            ' H:m:s:f, but the duration is formatted from its raw value.
            s = CInt(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.StartTime))
            .Rows(CELLS.START_TIME).Cells(1).Value = Common.timeCodeIntegerToString(s, settingView.time_punc, "H:m:s:f", False)

            s = viewObject.Duration
            .Rows(CELLS.DURATION).Cells(1).Value = Common.timeCodeIntegerToString(s, settingView.time_punc, "H:m:s:f", False)
            ' Because the name and duration rows are read-only, only the start and end rows can be
            ' edited, which is what CellEndEdit expects.
            .Rows(CELLS.DURATION).Cells(1).ReadOnly = True

            s = CInt(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.EndTime))
            .Rows(CELLS.END_TIME).Cells(1).Value = Common.timeCodeIntegerToString(s, settingView.time_punc, "H:m:s:f", False)

        End With

        programList = list
    End Sub

    '読み取り専用でプロパティを設定する
    Sub setReadOnlyObjectProperty(ByVal startStr As String, ByVal endStr As String, ByVal durationStr As String, ByVal name As String)
        Dim cellstr(2) As String

        Dim item As Integer

        With DataGridView
            .Rows.Clear()

            For item = 0 To CELLS.MAX - 1
                cellstr(0) = CELL_STR_TABLE(item)
                cellstr(1) = ""
                .Rows.Add(cellstr)
            Next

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

End Class

Partial Class eventObjectPropertyControl

    Private Sub DataGridView_CellEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        'データグリッドでセル位置を変更した時
        'クリックされたセルの行番号と列番号を取得
        ' The row and column kept here tell CellEndEdit which field was edited. They come from the
        ' event: the selection may not have moved to the entered cell yet.
        selectRow = e.RowIndex
        selectColumn = e.ColumnIndex
    End Sub

    ''' <summary>
    ''' Runs on CellEndEdit despite its name. It formats the event's stored value for the edited
    ''' row, starts an undo record and parses the new cell text. Input that is empty, does not split
    ''' into four fields, overlaps another event or falls outside the timeline is rejected: the old
    ''' value is written back and the handler returns without undo or refresh. Otherwise it moves
    ''' the event with its duration fixed, completes the undo record, re-sorts the list and
    ''' refreshes the views.
    ''' </summary>
    Private Sub DataGridView_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit

        Dim tempTimeCodeInt As Integer

        Dim beforeInputStr As String
        Dim afterInputStr As String
        Dim afterInputStrArray() As String
        Dim beforeTimeCodeStr As String

        Dim afterTimecodeValues As New List(Of String)

        afterInputStr = "0"
        beforeInputStr = ""
        Dim badInputFlag As Boolean = False
        Dim undoObject As New UnRedoObject
        Dim fSetUnRedoParameter As Boolean = True

        ' Clears the editing flag set in EditingControlShowing, and this runs on every call.
        settingView.fInputpropertyCtrl = False

        '【注意】
        'データグリッドは内部的に別処理があるため、以下の処理は
        'プロパティメニューを選択して値を入力した場合等
        '行カーソルを移動した際の挙動にも注意せよ

        '列、行番号の選択無効時（-1）は選択セル値をUndoしない
        '入力チェックを行い、チェックを通った場合値を更新する
        If selectColumn >= 0 AndAlso selectRow >= 0 Then

            ' beforeInputStr comes from the stored event rather than the cell, so it is the value
            ' to restore on rejection.
            If selectRow = CELLS.START_TIME Then
                beforeInputStr = Common.timeCodeIntegerToString(viewObject.StartTime, settingView.time_punc, "H:m:s:f", False)
            ElseIf selectRow = CELLS.DURATION Then
                beforeInputStr = Common.timeCodeIntegerToString(viewObject.Duration, settingView.time_punc, "H:m:s:f", False)
            ElseIf selectRow = CELLS.END_TIME Then
                beforeInputStr = Common.timeCodeIntegerToString(viewObject.EndTime, settingView.time_punc, "H:m:s:f", False)
            End If

            'コントロールのUndoはセルの値を変更しようとした時
            'セルの実データを変更する前に格納
            undoObject.controlType = EVENT_UNREDO_CTRL_TYPE.CHANGE_PROPERTY
            '選択データ数
            undoObject.objectBuffer.Add(viewObject)
            'コントロールの設定に必要なパラメータを逆方向への変更後の情報で格納する
            '※ビデオでの実態は未実施
            '※逆方向への処理は、ここで設定するパラメータを使用し、通常処理と同様異なることもあるので注意せよ
            undoObject.parameterBuffer.Add(viewObjectId)
            ' The parameterBuffer layout is: [0] event id (replaced after sorting), [1] edited
            ' row, [2] old time as an integer, [3] 0, then [4] new time and [5] 0, then the
            ' loop-list snapshot.
            undoObject.parameterBuffer.Add(selectRow) '変更対象が行cell番号
            undoObject.parameterBuffer.Add(Common.timeCodeStringToInteger(beforeInputStr, settingView.time_punc))
            '変更時同期フォーマッタモードの内部値
            'Undo後（＝beforeTimeCode）に変更後の値。変更値をセットするフォーマッタモードで持つ必要がある
            undoObject.parameterBuffer.Add(0)
            '同期フォーマッタモード格納後、Undoに備えて現在の入力データをシングルタイムコードに一度解析する必要がある

            DataGridView.UpdateCellValue(selectColumn, selectRow)

            '入力冒頭nullチェック
            Try
                ' A DBNull value, or empty text on the next line, marks the input as bad instead
                ' of raising an error.
                beforeTimeCodeStr = If(IsDBNull(DataGridView.Rows(selectRow).Cells(selectColumn).Value), Nothing, DataGridView.Rows(selectRow).Cells(selectColumn).Value)
                ' An emptied cell reads as DBNull on .NET and "" under Mono; both are taken as Nothing.
                If beforeTimeCodeStr = "" Then beforeTimeCodeStr = Nothing : DataGridView.Rows(selectRow).Cells(selectColumn).Value = Nothing
                If beforeTimeCodeStr Is Nothing Then
                    badInputFlag = True
                Else
                    ' tempTimeCodeInt is the candidate time after normalization and settingView's
                    ' day-across conversion, and the range checks below use it.
                    afterInputStr = Common.analyzeStringToTimeCode(beforeTimeCodeStr, settingView.time_punc)
                    tempTimeCodeInt = settingView.getConsideringDayAcrossTimeNum(Common.timeCodeStringToInteger(afterInputStr, settingView.time_punc))

                    '同期フォーマッタでキャスト
                    '0:0:0:0  or 0:0:0.0 のように区切りを混合して入力されたデータも
                    '各桁の区切りを変換した値に直すことによって適切に同期反映
                    Dim strTime() As String
                    Dim trimedTimeStr As String
                    trimedTimeStr = afterInputStr.Trim
                    ' The normalized string is split on ':' and each piece again on '.', so mixed
                    ' separators count alike. '0:0:0.0' gives 0, 0, 0, 0 (four fields, accepted),
                    ' while '1:2:3' gives three fields and is rejected.
                    strTime = trimedTimeStr.Split(":")

                    Dim atoCount As Integer
                    For atoCount = 0 To strTime.Length - 1
                        If strTime(atoCount).IndexOf("."c) = -1 Then
                            afterTimecodeValues.Add(strTime(atoCount))
                        Else
                            Dim temp() As String
                            temp = strTime(atoCount).Split(".")
                            Dim bloodCount As Integer
                            For bloodCount = 0 To temp.Length - 1
                                afterTimecodeValues.Add(temp(bloodCount))
                            Next
                        End If
                    Next

                    ' A wrong field count restores the old value and leaves at once, so no undo
                    ' entry is added and nothing is refreshed.
                    If afterTimecodeValues.Count <> 4 Then
                        Common.showOkDialog("エラー", "入力されたデータが不正です。")
                        DataGridView.Rows(selectRow).Cells(selectColumn).Value _
                            = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum( _
                                                                Common.timeCodeStringToInteger(beforeInputStr, settingView.time_punc) _
                                                            ), settingView.time_punc, "H:m:s:f", False)
                        DataGridView.UpdateCellValue(selectColumn, selectRow)
                        Exit Sub
                    End If
                End If

                'セルの値を単一整数タイムコードに合わせてフォーマット
                '各データの再設定とセルの値再設定は入力種別に異なる

                If selectRow = CELLS.START_TIME Then

                    ' A new start t must leave room for the whole duration. The span [t, t +
                    ' Duration] must not overlap another event (viewObjectId excludes this one)
                    ' and must end within timeline_len. With Duration 300 and timeline_len 1000, t
                    ' = 800 fails because 1100 > 1000.
                    If programList.checkEventObjectTimeIntersects(tempTimeCodeInt, tempTimeCodeInt + viewObject.Duration, viewObjectId) = True Then
                        Common.showOkDialog("エラー", "指定された時間には既にデータが存在します。")
                        badInputFlag = True
                        ' Exit Try skips the remaining checks and falls through to the restore
                        ' below.
                        Exit Try
                    End If
                    If tempTimeCodeInt + viewObject.Duration > settingView.timeline_len Then
                        Common.showOkDialog("エラー", "指定された時間は配置可能な時間ではありません。")
                        badInputFlag = True
                        Exit Try
                    End If

                ElseIf selectRow = CELLS.END_TIME Then
                    ' For a new end t the span is [t - Duration, t]. It must not overlap another
                    ' event, must end by timeline_len and must start at or after 0. For example,
                    ' Duration 300 with t = 200 gives a start of -100 and is rejected.
                    If programList.checkEventObjectTimeIntersects(tempTimeCodeInt - viewObject.Duration, tempTimeCodeInt, viewObjectId) = True Then
                        Common.showOkDialog("", "指定された時間には既にデータが存在します。")
                        badInputFlag = True
                        Exit Try
                    End If
                    If tempTimeCodeInt > settingView.timeline_len Then
                        Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        badInputFlag = True
                        Exit Try
                    End If
                    If tempTimeCodeInt - viewObject.Duration < 0 Then
                        Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
                        badInputFlag = True
                        Exit Try
                    End If
                End If
            Catch ex As OverflowException
                ' An overflow anywhere in the parsing and checks above is handled like any other
                ' bad input.
                Common.showOkDialog("", "入力されたデータが不正です。")
                badInputFlag = True
                Exit Try
            End Try

            If badInputFlag = True Then
                ' The old value is rebuilt from beforeInputStr through the integer and display
                ' conversions, so the cell shows it in the same form setObjectProperty uses.
                DataGridView.Rows(selectRow).Cells(selectColumn).Value _
                    = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum( _
                                                        Common.timeCodeStringToInteger(beforeInputStr, settingView.time_punc) _
                                                    ), settingView.time_punc, "H:m:s:f", False)
                DataGridView.UpdateCellValue(selectColumn, selectRow)
                Exit Sub
            End If

            If selectRow = CELLS.START_TIME Then

                ' The cell is parsed again the same way as above. The result becomes the start and
                ' the end follows it, e.g. start 500 with Duration 300 gives end 800.
                afterInputStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, settingView.time_punc)
                viewObject.StartTime = settingView.getConsideringDayAcrossTimeNum(Common.timeCodeStringToInteger(afterInputStr, settingView.time_punc))
                viewObject.EndTime = viewObject.StartTime + viewObject.Duration

                '他のデータの再フォーマットと再表示
                DataGridView.Rows(CELLS.START_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.StartTime), settingView.time_punc, "H:m:s:f", False)
                DataGridView.Rows(CELLS.END_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.EndTime), settingView.time_punc, "H:m:s:f", False)

                undoObject.parameterBuffer.Add(viewObject.StartTime)
                undoObject.parameterBuffer.Add(0)

                'メインウィンドウとイベントウィンドウにデータテーブルの抽出と表示更新の命令を送る
                '全てのセルを検査し、単一タイムコードをもとに読み込み、表示する

                'Undoはシーク時に
                If programList.isOverPatternNum(0, Nothing) = False Then
                    Common.showOkDialog("", "ループサイズが変更したことにより設定可能な最大数[" & 512 & "]を超えています。")
                    ' beforeInputStr was formatted from the raw stored start, so converting it
                    ' straight back without the day-across conversion restores the original value.
                    viewObject.StartTime = Common.timeCodeStringToInteger(beforeInputStr, settingView.time_punc)
                    viewObject.EndTime = viewObject.StartTime + viewObject.Duration

                    '他のデータの再フォーマットと再表示
                    DataGridView.Rows(CELLS.START_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.StartTime), settingView.time_punc, "H:m:s:f", False)
                    DataGridView.Rows(CELLS.END_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.EndTime), settingView.time_punc, "H:m:s:f", False)

                    fSetUnRedoParameter = False
                End If

            ElseIf selectRow = CELLS.END_TIME Then

                ' Mirrors the start branch: the parsed value becomes the end and the start is the
                ' end minus Duration.
                afterInputStr = Common.analyzeStringToTimeCode(DataGridView.Rows(selectRow).Cells(selectColumn).Value, settingView.time_punc)
                viewObject.EndTime = settingView.getConsideringDayAcrossTimeNum(Common.timeCodeStringToInteger(afterInputStr, settingView.time_punc))
                viewObject.StartTime = viewObject.EndTime - viewObject.Duration

                '他のデータの再フォーマットと再表示
                DataGridView.Rows(CELLS.END_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.EndTime), settingView.time_punc, "H:m:s:f", False)
                DataGridView.Rows(CELLS.START_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.StartTime), settingView.time_punc, "H:m:s:f", False)

                undoObject.parameterBuffer.Add(viewObject.EndTime)
                undoObject.parameterBuffer.Add(0)

                ' Applies the same limit check and revert as the start branch, here to the end.
                If programList.isOverPatternNum(0, Nothing) = False Then
                    Common.showOkDialog("", "ループサイズが変更したことにより設定可能な最大数[" & 512 & "]を超えています。")
                    viewObject.EndTime = Common.timeCodeStringToInteger(beforeInputStr, settingView.time_punc)
                    viewObject.StartTime = viewObject.EndTime - viewObject.Duration

                    '他のデータの再フォーマットと再表示
                    DataGridView.Rows(CELLS.END_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.EndTime), settingView.time_punc, "H:m:s:f", False)
                    DataGridView.Rows(CELLS.START_TIME).Cells(selectColumn).Value = Common.timeCodeIntegerToString(settingView.getConsideringDayAcrossDisplayTimeNum(viewObject.StartTime), settingView.time_punc, "H:m:s:f", False)

                    fSetUnRedoParameter = False
                End If

            End If

            '間を空けてUndo値を追加
            undoObject.parameterBuffer.Add(programList.eventLoopList.Count)
            Dim c As Integer
            Dim lc As Integer
            For c = 0 To programList.eventLoopList.Count - 1
                undoObject.parameterBuffer.Add(programList.eventLoopList(c).Count)
                For lc = 0 To programList.eventLoopList(c).Count - 1
                    undoObject.parameterBuffer.Add(programList.eventLoopList(c).Item(lc))
                Next
            Next

            ' After sorting, slot 0 is overwritten with the event's new position, found by
            ' reference, so the undo entry refers to the sorted order.
            programList.fSort = True
            programList.sortEventObjectList()
            undoObject.parameterBuffer(0) = programList.eventObjectList.IndexOf(viewObject)

            ' The undo entry is skipped only when the pattern limit forced a revert.
            If fSetUnRedoParameter = True Then
                settingView.addUndoObject(undoObject)
            End If

            'イベントはプロパティコントロールのみに発生するので描画更新
            programList.refreshView()
            main.refreshView()
            If settingView IsNot Nothing Then
                settingView.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid reuses its text box editing control, so the key filter is removed first and
    ''' attached again only for Column2 cells; editing any other column leaves no filter.
    ''' fInputpropertyCtrl stays True until CellEndEdit clears it.
    ''' </summary>
    Private Sub DataGridView_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        'テキストデータ入力を検査
        Dim Tb As DataGridView

        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then

            Tb = DirectCast(sender, DataGridView)
            Dim tbt As DataGridViewTextBoxEditingControl = DirectCast((e.Control), DataGridViewTextBoxEditingControl)

            '検査用ハンドラの重複を抑制
            RemoveHandler tbt.KeyPress, AddressOf DataGridViewTextBox_KeyPress

            If Tb.CurrentCell.OwningColumn.Name = "Column2" Then
                AddHandler tbt.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                settingView.fInputpropertyCtrl = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Only typed characters are filtered, and digits, ':' and '.' can still form a malformed code,
    ''' so CellEndEdit validates the text again.
    ''' </summary>
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        '0～9と、バックスペースキー、コロン、ピリオド以外の時は、イベントをキャンセルする
        If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And
            e.KeyChar <> vbBack And
            e.KeyChar <> ":"c And e.KeyChar <> "."c Then
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Control.Update repaints only areas already invalidated and does not reload values from
    ''' viewObject.
    ''' </summary>
    Public Sub updateGridView()
        Me.DataGridView.Update()
    End Sub

End Class
