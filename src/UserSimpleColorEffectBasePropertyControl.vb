' Shows and edits one user color effect in a two-column DataGridView property grid, with labels in
' column 0 and values in column 1. setParam must run first so that edits can reach the main form
' and the timeline setting view. setObjectProperty then binds an effect, its timeline and its
' index, and rebuilds the rows according to the timeline's palette type. A typed edit passes
' through CellEnter (records the cell and input mode), CellBeginEdit (turns the value into text),
' EditingControlShowing (attaches key and text filters) and the CellEndEdit handler, which
' validates the input, writes it into the effect, refreshes the setting view and pushes an undo
' record. Double-clicking the swatch row opens a palette dialog chosen by palette type, and
' CellPainting draws the swatch and the striped row backgrounds.
Imports System.Text

Public Class UserSimpleColorEffectBasePropertyControl

    ''' <summary>
    ''' Row labels indexed by grid row: 0 type, 1 name, 2 color swatch, 3 to 5 the R, G and B
    ''' channels. Entry 6 is only a prefix, which setObjectProperty completes with the first
    ''' character of the timeline's primary color name. CellPainting also reads this table by row
    ''' index when it draws a selected label cell.
    ''' </summary>
    Private CELL_STR_TABLE() As String = New String() {"オブジェクト", "オブジェクト名", "カラー", "カラー R", "カラー G", "カラー B", "カラー "}

    Private Const OBJECT_TYPE_NAME As String = "ユーザーカラー"
    Private img As Image


    ''' <summary>
    ''' Supplies the palette dialogs, the palette history and user colors per group type, and the
    ''' time separator used when a time-code value is reverted.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Receives every committed change through updateUserEffectParameter, refreshView and
    ''' addUndoObject, and holds the fInputpropertyCtrl flag this control toggles while a cell is
    ''' being edited.
    ''' </summary>
    Private settingView As ProgramTimeLineSetting
    ''' <summary>
    ''' The effect being shown; edits are written straight into this object, and it is stored as the
    ''' first object of each undo record.
    ''' </summary>
    Private viewObject As UserSimpleColorEffectBase
    ''' <summary>
    ''' Index passed to setObjectProperty and stored as the first parameter of each undo record.
    ''' </summary>
    Private viewObjectId As Integer
    ''' <summary>
    ''' Its groupType, anotherType and myId decide which rows exist, how row 6 is labelled and which
    ''' palette dialog opens.
    ''' </summary>
    Private programTimeLine As ProgramTimeLine


    ''' <summary>
    ''' Set by CellEnter and read by the CellEndEdit handler; DoubleClick and EditingControlShowing
    ''' declare locals with the same names, so they neither read nor change these fields.
    ''' </summary>
    Private selectColumn As Integer
    Private selectRow As Integer
    ''' <summary>
    ''' 0 until CellEnter first runs on row 1 or rows 3 to 6 (time-code keys allowed, time-code
    ''' revert), 1 for the numeric rows 3 to 6 (digits only, 0 to 255 check), 2 for the name row (no
    ''' key filter). Rows 0 and 2 leave the previous mode in place.
    ''' </summary>
    Private inputMode As Integer

    Private Sub SimpleColorObjectPropertyControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Must be called before any edit or double-click, because those handlers dereference main and
    ''' settingView without checks.
    ''' </summary>
    Public Sub setParam(ByVal _main As MainForm, ByVal setting As ProgramTimeLineSetting)
        main = _main
        settingView = setting
    End Sub

    '-----------------------------------------------------------------------
    ' タイトル : clearObjectProperty
    ' 機能     : オブジェクトプロパティをクリア
    ' 返り値   : なし
    ' 機能説明 : なし
    ' 備考     : なし
    '-----------------------------------------------------------------------
    Public Sub clearObjectProperty()
        ' Only the rows are removed; the bound effect, timeline and index stay set.
        With DataGridView
            .Rows.Clear()
        End With
    End Sub

    '-----------------------------------------------------------------------
    ' タイトル : setObjectProperty
    ' 機能     : オブジェクトプロパティをセット
    ' 返り値   : なし
    ' 機能説明 : なし
    ' 備考     : なし
    '-----------------------------------------------------------------------
    Public Sub setObjectProperty(ByVal obj As UserSimpleColorEffectBase, _
                                 ByVal timeline As ProgramTimeLine, _
                                 ByVal index As Integer)

        Dim row_data(2) As String

        viewObject = obj
        viewObjectId = index
        programTimeLine = timeline

        ' Palette type drives both the number of rows and which of them are filled or hidden
        ' below.
        Dim paletteType As Integer = Common.getPaletteType(programTimeLine.groupType)
        Dim maxRow As Integer

        With DataGridView

            .Rows.Clear()

            ' Palette type 0 gets only rows 0 to 2 (type, name, swatch); every other type also
            ' gets the channel rows 3 to 5 and possibly row 6.
            If Common.getPaletteType(programTimeLine.groupType) = 0 Then
                maxRow = 2
            Else
                maxRow = 6
            End If

            For idx As Integer = 0 To maxRow

                Dim flg As Boolean = True

                Dim str As String = CELL_STR_TABLE(idx)

                ' Row 6 is created only for group types 1 and 4; for any other group with a
                ' nonzero palette type the grid ends at row 5.
                If idx = 6 Then
                    If programTimeLine.groupType = 1 Then
                        str = CELL_STR_TABLE(idx) & Common.PrimaryColorName(programTimeLine.anotherType).Substring(0, 1)
                    ElseIf programTimeLine.groupType = 4 Then
                        str = CELL_STR_TABLE(idx) & Common.PrimaryColorName(programTimeLine.anotherType).Substring(0, 1)
                    Else
                        flg = False
                    End If
                End If

                ' Rows are added in index order, so grid row numbers match CELL_STR_TABLE indices
                ' for the rows that exist.
                If flg = True Then
                    row_data(0) = str
                    row_data(1) = ""
                    .Rows.Add(row_data)
                End If

            Next

            '●0行目
            .Rows(0).Cells(1).Value = OBJECT_TYPE_NAME
            ' Rows 0 and 2 are read-only; the swatch in row 2 changes only through the
            ' double-click palette dialogs.
            .Rows(0).Cells(1).ReadOnly = True

            '●1行目
            .Rows(1).Cells(1).Value = obj.EffectName

            '●2行目
            .Rows(2).Cells(1).ReadOnly = True

            '分離設定フラグの判断
            Select Case paletteType
                ' Palette type 1 shows all three channels; row 6 gets a value only for group type
                ' 1, so for group type 4 it is left blank.
                Case 1
                    'カラーオブジェクト
                    '●3行目
                    .Rows(3).Cells(1).Value = obj.BaseColor.R
                    '●4行目
                    .Rows(4).Cells(1).Value = obj.BaseColor.G
                    '●5行目
                    .Rows(5).Cells(1).Value = obj.BaseColor.B
                    If programTimeLine.groupType = 1 Then
                        '●6行目
                        .Rows(6).Cells(1).Value = obj.Another
                    End If

                ' Palette type 2 keeps B in the effect but hides its row, showing R, G and the
                ' Another value. Writing row 6 here requires the timeline's group type to be 1 or
                ' 4, the only types for which that row is created.
                Case 2
                    '●3行目
                    .Rows(3).Cells(1).Value = obj.BaseColor.R
                    '●4行目
                    .Rows(4).Cells(1).Value = obj.BaseColor.G
                    '●5行目
                    .Rows(5).Cells(1).Value = obj.BaseColor.B
                    .Rows(5).Visible = False

                    '●6行目
                    .Rows(6).Cells(1).Value = obj.Another

                ' Palette type 4 relabels rows 3 and 4 and shows the R and G channels as their
                ' values; row 5 is hidden and row 6, if present, is left blank.
                Case 4
                    '●3行目
                    .Rows(3).Cells(1).Value = obj.BaseColor.R
                    '●4行目
                    .Rows(4).Cells(1).Value = obj.BaseColor.G
                    .Rows(3).Cells(0).Value = "Umber"
                    .Rows(4).Cells(0).Value = "White"
                    '●5行目
                    .Rows(5).Visible = False
            End Select
        End With

    End Sub

    '----------------------------------------------------------------------
    ' タイトル : DataGridView_CellEnter
    ' 機能     : グリッドビューのセルエンター
    ' 返り値   : なし
    ' 機能説明 : なし
    ' 備考     : なし
    '----------------------------------------------------------------------
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEnter
        ' The entered cell, from the event: the selection may not have moved to it yet.
        selectRow = e.RowIndex
        ' Rows 1 and 3 to 6 are the editable ones, so only they change the input mode that the key
        ' filter and the end-edit checks use.
        selectColumn = e.ColumnIndex

        Select Case selectRow
            Case 3, 4, 5, 6
                inputMode = 1
            Case 1
                inputMode = 2
        End Select
    End Sub

    '----------------------------------------------------------------------
    ' タイトル : DataGridView_CellLeave
    ' 機能     : グリッドビューのセルリーブ（カーソル移動など）
    ' 返り値   : なし
    ' 機能説明 : なし
    ' 備考     : なし
    '----------------------------------------------------------------------
    Private Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView.CellEndEdit
        ' Runs when a cell edit ends (it handles CellEndEdit). It snapshots the old value and an
        ' undo record, reads and validates the new text, and then either restores the old value or
        ' writes the new one into the effect, refreshes the setting view and pushes the undo
        ' record.
        Dim modify_flg As Boolean
        Dim input_str As String
        Dim old_str As String
        Dim value As Integer
        Dim unRedoBuffer As UnRedoObject

        Dim timeCodes As List(Of String) = New List(Of String)

        input_str = ""
        old_str = ""
        modify_flg = False

        unRedoBuffer = New UnRedoObject

        ' Clears the flag that EditingControlShowing set when the text editor appeared.
        settingView.fInputpropertyCtrl = False

        If selectColumn >= 0 AndAlso selectRow >= 0 Then
            '●1行目
            If selectRow = 1 Then
                ' The old value is kept as text; channels and Another are converted from Integer,
                ' so a revert puts back, for example, "128".
                old_str = viewObject.EffectName
            ElseIf selectRow = 3 Then
                old_str = viewObject.BaseColor.R
            ElseIf selectRow = 4 Then
                old_str = viewObject.BaseColor.G
            ElseIf selectRow = 5 Then
                old_str = viewObject.BaseColor.B
            ElseIf selectRow = 6 Then
                old_str = viewObject.Another
            End If

            ' Undo record layout: objectBuffer is (effect, old name, new name) and parameterBuffer
            ' is (index, old R, new R, old G, new G, old B, new B, old Another, new Another). The
            ' new-value slots start as "" and 0 and are filled only on commit.
            unRedoBuffer = New UnRedoObject
            With unRedoBuffer
                .controlType = 14
                .objectBuffer.Add(viewObject)
                .objectBuffer.Add(viewObject.EffectName)
                .objectBuffer.Add("")
                .parameterBuffer.Add(viewObjectId)
                .parameterBuffer.Add(viewObject.BaseColor.R)
                .parameterBuffer.Add(0)
                .parameterBuffer.Add(viewObject.BaseColor.G)
                .parameterBuffer.Add(0)
                .parameterBuffer.Add(viewObject.BaseColor.B)
                .parameterBuffer.Add(0)
                .parameterBuffer.Add(viewObject.Another)
                .parameterBuffer.Add(0)
            End With


            ' Makes the grid re-read the edited cell before its value is taken.
            DataGridView.UpdateCellValue(selectColumn, selectRow)

            Try
                With DataGridView
                    ' If the cell holds something that cannot be assigned to a String, the
                    ' InvalidCastException is caught below and the old value is restored.
                    input_str = .Rows(selectRow).Cells(selectColumn).Value
                    ' Mono reads an emptied cell as "" (taken as Nothing); .NET reads DBNull, caught below.
                    If input_str = "" Then input_str = Nothing : .Rows(selectRow).Cells(selectColumn).Value = Nothing

                    ' An emptied cell is never committed; it is restored to the old value.
                    If input_str Is Nothing Then
                        modify_flg = True
                    ElseIf input_str.Length = 0 Then
                        modify_flg = True
                    End If

                    If inputMode = 1 Then
                        If selectRow = 3 Then
                            ' Assigning the cell text to an Integer converts it: "300" converts
                            ' and then fails the range check, letters raise InvalidCastException,
                            ' and a digit string too large for Integer raises OverflowException.
                            ' Both exceptions restore the old value.
                            value = .Rows(selectRow).Cells(selectColumn).Value
                            If value < 0 Or value > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                modify_flg = True
                            End If
                        ElseIf selectRow = 4 Then
                            value = .Rows(selectRow).Cells(selectColumn).Value
                            If value < 0 Or value > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                modify_flg = True
                            End If
                        ElseIf selectRow = 5 Then
                            value = .Rows(selectRow).Cells(selectColumn).Value
                            If value < 0 Or value > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                modify_flg = True
                            End If
                        ElseIf selectRow = 6 Then
                            value = .Rows(selectRow).Cells(selectColumn).Value
                            If value < 0 Or value > 255 Then
                                Common.showOkDialog("エラー", "入力された値が規定値外です。")
                                modify_flg = True
                            End If
                        End If
                    End If
                End With
            Catch ex As OverflowException
                Common.showOkDialog("", "入力されたデータが不正です。")
                modify_flg = True
            Catch ex As InvalidCastException
                Common.showOkDialog("", "入力されたデータが不正です。")
                modify_flg = True
            End Try

            ' Rejected input: the cell gets its old value back and the effect, the setting view
            ' and the undo stack are left untouched.
            If modify_flg = True Then
                If inputMode = 0 Then
                    ' Mode 0 is active only before CellEnter has reached an editable row; the old
                    ' text is passed through a time-code round trip with main.time_punc so that it
                    ' is shown in H:m:s:x form.
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = Common.timeCodeIntegerToString(Common.timeCodeStringToInteger(old_str, main.time_punc), main.time_punc, "H:m:s:x", False)
                Else
                    DataGridView.Rows(selectRow).Cells(selectColumn).Value = old_str
                End If

                DataGridView.UpdateCellValue(selectColumn, selectRow)

            Else
                ' Accepted input: only the edited row's field of the effect changes.
                If selectRow = 1 Then
                    '●1行目
                    viewObject.EffectName = input_str
                    DataGridView.Rows(1).Cells(selectColumn).Value = input_str

                ElseIf selectRow = 3 Then
                    '●3行目
                    value = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    ' FromArgb with three channels rebuilds an opaque color with one channel
                    ' replaced; for example, (10, 20, 30) with 200 entered in row 3 becomes (200,
                    ' 20, 30).
                    viewObject.BaseColor = System.Drawing.Color.FromArgb(value, viewObject.BaseColor.G, viewObject.BaseColor.B)
                    ' Writes the converted Integer back, replacing the text CellBeginEdit put in,
                    ' so "007" is shown as 7.
                    DataGridView.Rows(3).Cells(selectColumn).Value = value
                    DataGridView.Refresh()

                ElseIf selectRow = 4 Then
                    '●4行目
                    value = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    viewObject.BaseColor = System.Drawing.Color.FromArgb(viewObject.BaseColor.R, value, viewObject.BaseColor.B)
                    DataGridView.Rows(4).Cells(selectColumn).Value = value
                    DataGridView.Refresh()

                ElseIf selectRow = 5 Then
                    '●5行目
                    value = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    viewObject.BaseColor = System.Drawing.Color.FromArgb(viewObject.BaseColor.R, viewObject.BaseColor.G, value)
                    DataGridView.Rows(5).Cells(selectColumn).Value = value
                    DataGridView.Refresh()

                ElseIf selectRow = 6 Then
                    '●6行目
                    value = DataGridView.Rows(selectRow).Cells(selectColumn).Value
                    viewObject.Another = value
                    DataGridView.Rows(6).Cells(selectColumn).Value = value
                    DataGridView.Refresh()

                End If

                ' Fills the new-value slots (object 2, parameters 2, 4, 6 and 8) from the effect,
                ' which now holds the committed value.
                unRedoBuffer.objectBuffer(2) = viewObject.EffectName
                unRedoBuffer.parameterBuffer(2) = viewObject.BaseColor.R
                unRedoBuffer.parameterBuffer(4) = viewObject.BaseColor.G
                unRedoBuffer.parameterBuffer(6) = viewObject.BaseColor.B
                unRedoBuffer.parameterBuffer(8) = viewObject.Another

                ' The effect parameters are pushed and the view refreshed before the undo record
                ' is added.
                settingView.updateUserEffectParameter(False)
                settingView.refreshView()
                settingView.addUndoObject(unRedoBuffer)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a palette dialog for the swatch cell (row 2, column 1) only. On OK it writes the
    ''' chosen color and Another value into the effect, rebuilds the grid and pushes an undo record;
    ''' on cancel nothing is changed.
    ''' </summary>
    Private Sub DataGridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.DoubleClick
        Dim timePunc As Integer
        Dim selectColumn As Integer
        Dim selectRow As Integer
        Dim unRedoBuffer As UnRedoObject

        unRedoBuffer = New UnRedoObject

        ' timePunc holds the palette type here and selects which palette dialog opens.
        timePunc = Common.getPaletteType(programTimeLine.groupType)

        'Cell情報の取得
        For Each objCell As DataGridViewCell In DataGridView.SelectedCells
            ' With several selected cells the last one enumerated wins; with none, both stay 0 and
            ' the swatch test below fails.
            selectRow = objCell.RowIndex
            selectColumn = objCell.ColumnIndex
        Next

        '選択したcell位置が正しい場合
        If selectRow >= 0 AndAlso selectColumn >= 0 Then
            If selectColumn = 1 AndAlso selectRow = 2 Then

                '●2行目
                With unRedoBuffer
                    ' Same undo layout as the CellEndEdit handler, with the new-value slots set to
                    ' "" and 0 until OK.
                    .controlType = 14
                    .objectBuffer.Add(viewObject)
                    .objectBuffer.Add(viewObject.EffectName)
                    .objectBuffer.Add("")
                    .parameterBuffer.Add(viewObjectId)
                    .parameterBuffer.Add(viewObject.BaseColor.R)
                    .parameterBuffer.Add(0)
                    .parameterBuffer.Add(viewObject.BaseColor.G)
                    .parameterBuffer.Add(0)
                    .parameterBuffer.Add(viewObject.BaseColor.B)
                    .parameterBuffer.Add(0)
                    .parameterBuffer.Add(viewObject.Another)
                    .parameterBuffer.Add(0)
                End With

                ' Runs before the dialog opens and whatever button closes it.
                main.startGroupSimulate()

                ' Palette type 0 edits only the Another value; the color is then derived from it
                ' together with the timeline's anotherType.
                If timePunc = 0 Then
                    main.onePaletteWindow.groupId = programTimeLine.myId
                    main.onePaletteWindow.setColorParam(viewObject.Another, _
                                                        main.paletteHistory(programTimeLine.groupType), _
                                                        main.paletteUserColor(programTimeLine.groupType), _
                                                        programTimeLine.anotherType)
                    If main.onePaletteWindow.ShowDialog() = DialogResult.OK Then
                        viewObject.Another = main.onePaletteWindow.getAnother()

                        '白割をラベルで変換する
                        viewObject.BaseColor = Common.getAnotherColor(programTimeLine.anotherType, viewObject.Another)

                        ' The grid is rebuilt after the effect changes so that the channel cells
                        ' show the new values.
                        settingView.updateUserEffectParameter(False)
                        settingView.refreshView()
                        setObjectProperty(viewObject, programTimeLine, viewObjectId)
                        unRedoBuffer.objectBuffer(2) = viewObject.EffectName
                        unRedoBuffer.parameterBuffer(2) = viewObject.BaseColor.R
                        unRedoBuffer.parameterBuffer(4) = viewObject.BaseColor.G
                        unRedoBuffer.parameterBuffer(6) = viewObject.BaseColor.B
                        unRedoBuffer.parameterBuffer(8) = viewObject.Another

                        settingView.addUndoObject(unRedoBuffer)

                    End If
                ElseIf timePunc = 2 Then
                    ' Palette type 2 edits both the color and Another. Its undo record appends the
                    ' ARGB value and Another as parameters 9 and 10, leaving the new-value slots
                    ' 2, 4, 6 and 8 at 0. It refreshes through main instead of calling
                    ' updateUserEffectParameter.
                    main.rgwPaletteWindow.groupId = programTimeLine.myId
                    main.rgwPaletteWindow.setColorParam(viewObject.BaseColor, _
                                                         viewObject.Another, _
                                                         main.paletteHistory(programTimeLine.groupType), _
                                                         main.paletteUserColor(programTimeLine.groupType))
                    If main.rgwPaletteWindow.ShowDialog() = DialogResult.OK Then
                        viewObject.BaseColor = main.rgwPaletteWindow.getColor()
                        viewObject.Another = main.rgwPaletteWindow.getAnother()

                        main.refreshView()

                        settingView.refreshView()
                        setObjectProperty(viewObject, programTimeLine, viewObjectId)
                        unRedoBuffer.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                        unRedoBuffer.parameterBuffer.Add(viewObject.Another)

                        settingView.addUndoObject(unRedoBuffer)

                    End If
                ElseIf timePunc = 4 Then
                    ' Palette type 4 takes only a color from its dialog and always resets Another
                    ' to 0; its undo record is built the same way as for type 2.
                    main.uwPalette.groupId = programTimeLine.myId
                    main.uwPalette.setColorParam(viewObject.BaseColor, _
                                                         viewObject.Another, _
                                                         main.paletteHistory(programTimeLine.groupType), _
                                                         main.paletteUserColor(programTimeLine.groupType))
                    If main.uwPalette.ShowDialog() = DialogResult.OK Then
                        viewObject.BaseColor = main.uwPalette.getColor()
                        viewObject.Another = 0

                        main.refreshView()

                        settingView.refreshView()
                        setObjectProperty(viewObject, programTimeLine, viewObjectId)
                        unRedoBuffer.parameterBuffer.Add(viewObject.BaseColor.ToArgb())
                        unRedoBuffer.parameterBuffer.Add(viewObject.Another)

                        settingView.addUndoObject(unRedoBuffer)

                    End If
                Else
                    ' Every other palette type, 1 included, uses the general palette, which edits
                    ' both the color and Another and fills the undo slots like the CellEndEdit
                    ' handler.
                    main.paletteWindow.groupId = programTimeLine.myId
                    main.paletteWindow.setColorParam(viewObject.BaseColor, _
                                                     main.paletteHistory(programTimeLine.groupType), _
                                                     main.paletteUserColor(programTimeLine.groupType), _
                                                     programTimeLine.anotherType, _
                                                     viewObject.Another)
                    If main.paletteWindow.ShowDialog() = DialogResult.OK Then
                        viewObject.BaseColor = main.paletteWindow.getColor()
                        viewObject.Another = main.paletteWindow.getAnother()

                        settingView.updateUserEffectParameter(False)
                        settingView.refreshView()
                        setObjectProperty(viewObject, programTimeLine, viewObjectId)
                        unRedoBuffer.objectBuffer(2) = viewObject.EffectName
                        unRedoBuffer.parameterBuffer(2) = viewObject.BaseColor.R
                        unRedoBuffer.parameterBuffer(4) = viewObject.BaseColor.G
                        unRedoBuffer.parameterBuffer(6) = viewObject.BaseColor.B
                        unRedoBuffer.parameterBuffer(8) = viewObject.Another

                        settingView.addUndoObject(unRedoBuffer)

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

    ''' <summary>
    ''' editcontrolにevent追加
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">DataGridViewEditingControlShowingEventArgs</param>
    ''' <remarks></remarks>
    Private Sub DataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView.EditingControlShowing
        ' Attaches the key filter and the text filter to the text editor of value-column cells and
        ' marks the setting view as having a property edit in progress.
        Dim objCell As DataGridViewCell

        Dim selectColumn As Integer
        Dim selectRow As Integer

        '選択CELL位置取得
        For Each objCell In DataGridView.SelectedCells
            selectRow = objCell.RowIndex
            selectColumn = objCell.ColumnIndex
        Next

        '入力可能テキストの場合の処理
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then

            Dim dgv As DataGridView = CType(sender, DataGridView)
            Dim tb As DataGridViewTextBoxEditingControl
            tb = CType(e.Control, DataGridViewTextBoxEditingControl)

            ' Only the column named "Column2" gets the filters; an editor in any other column
            ' keeps its default key handling.
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then
                '入力時のイベントを追加
                RemoveHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                ' The grid reuses its editing control, so each handler is removed before it is
                ' added again; otherwise every new edit would attach another copy. Removing a
                ' handler that is not attached does nothing.
                RemoveHandler tb.TextChanged, AddressOf DataGridViewTextBox_TextChanged
                AddHandler tb.KeyPress, AddressOf DataGridViewTextBox_KeyPress
                AddHandler tb.TextChanged, AddressOf DataGridViewTextBox_TextChanged
                settingView.fInputpropertyCtrl = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' キー入力イベント
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">KeyPressEventArgs</param>
    ''' <remarks></remarks>
    Private Sub DataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Each key the filter rejects is cancelled by setting Handled. Mode 0 accepts digits,
        ' Backspace, colon and period; mode 1 accepts digits and Backspace; mode 2 applies no
        ' filter.
        If inputMode = 0 Then
            If ((e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                                e.KeyChar <> vbBack And _
                                e.KeyChar <> ":"c And _
                                e.KeyChar <> "."c) Then
                e.Handled = True 'イベントをキャンセル
            End If
        ElseIf inputMode = 1 Then
            If ((e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                                e.KeyChar <> vbBack) Then
                e.Handled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' テキストの入力状態チェック
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DataGridViewTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Counts the characters dropped at or before the caret, so the caret can be moved back by
        ' that many places.
        Dim hanCnt As Integer = 0
        Dim c As String, s As String

        Dim tb As DataGridViewTextBoxEditingControl = CType(sender, DataGridViewTextBoxEditingControl)

        Const encodingName As String = "Shift_JIS"
        ' A character that encodes to one byte in Shift_JIS is treated as half-width and kept; any
        ' other character is dropped.
        Dim enc As Encoding = Encoding.GetEncoding(encodingName)

        s = String.Empty
        Dim org_txt As String = tb.Text

        ' The caret position is read before Text is replaced, because the assignment below resets
        ' it.
        Dim selStart As Integer = tb.SelectionStart

        'コントロールのテキスト内で変更が生じた時に値がtrueになる値
        If tb.Modified = False Then Return

        ' Changes that the control does not flag as Modified are skipped before this loop.
        For i As Integer = 1 To org_txt.Length
            c = Mid(org_txt, i, 1)

            '文字が全角やったら
            c = StrConv(c, VbStrConv.Narrow)

            ' StrConv Narrow runs first, so a full-width digit such as "１" becomes "1" and is
            ' kept, while a character with no narrow form still takes two bytes and is dropped.
            If enc.GetByteCount(c) = 1 Then
                '半角
                s = s + c
            ElseIf i <= selStart Then
                '全角
                hanCnt += 1

            End If
        Next

        tb.Text = s
        ' The caret moves back one place per dropped character before it. For example, typing
        ' "1漢" with the caret at 2 leaves "1" and the caret at 1.
        tb.SelectionStart = selStart - hanCnt

    End Sub

    '----------------------------------------------------------------------
    ' タイトル : updateGridView
    ' 機能     : オブジェクトプロパティグリッドビュー更新
    ' 返り値   : なし
    ' 機能説明 : なし
    ' 備考     : なし
    '----------------------------------------------------------------------
    Public Sub updateGridView()

        ' Update only repaints regions that are already invalidated; it does not re-read the
        ' effect, which setObjectProperty does.
        DataGridView.Update()

    End Sub

    Private Sub DataGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.SelectionChanged

        ' The label column cannot keep the current cell: selecting it clears the current cell, so
        ' labels are never edited or highlighted.
        If DataGridView.CurrentCell IsNot Nothing AndAlso DataGridView.CurrentCell.ColumnIndex = 0 Then
            DataGridView.CurrentCell = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Paints the row 2 swatch in the effect's color and, for every other cell, a background
    ''' striped by visible-row position, so that hidden rows do not break the stripe pattern.
    ''' </summary>
    Private Sub DataGridView_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView.CellPainting
        Dim g As Graphics = e.Graphics
        Dim c As Color
        Dim paintParts As DataGridViewPaintParts
        Dim isDrawPalette As Boolean = False
        Dim isDrawBackColor As Boolean = False

        '列もしくは行が0より小さい場合、または既に描画されている場合
        If (e.ColumnIndex < 0 OrElse _
            e.RowIndex < 0 OrElse _
            (e.PaintParts And DataGridViewPaintParts.Background) <> _
            DataGridViewPaintParts.Background) Then
            ' Header cells (index -1) and paint calls that do not include the background are left
            ' to default painting.
            Return
        End If

        '選択された項目の描画はしない
        If (e.ColumnIndex = 0) Then
            ' A selected label cell is repainted without the selection highlight.
            If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = _
                DataGridViewPaintParts.SelectionBackground AndAlso _
               (e.State And DataGridViewElementStates.Selected) = _
                DataGridViewElementStates.Selected Then
                isDrawBackColor = True
            End If
        Else
            ' Row 2 holds no text value; its value cells show the color. Palette type 4 derives
            ' that color from the umber base and the R channel, and every other type uses
            ' BaseColor directly.
            If e.RowIndex = 2 Then
                If Common.getPaletteType(programTimeLine.groupType) = 4 Then
                    c = Common.getColorFromLavel(Common.getUmberColor(), viewObject.BaseColor.R)
                Else
                    c = viewObject.BaseColor
                End If
                isDrawPalette = True
            End If
            If isDrawPalette = True Then
                Using br As New SolidBrush(c)
                    ' Fills and outlines a rectangle 2 pixels smaller than the cell, so a thin
                    ' strip of the cell background remains on the right and bottom edges.
                    g.FillRectangle(br, _
                                  e.CellBounds.X, _
                                  e.CellBounds.Y, _
                                  e.CellBounds.Width - 2, _
                                  e.CellBounds.Height - 2)
                End Using
                g.DrawRectangle(System.Drawing.Pens.White, _
                              e.CellBounds.X, _
                              e.CellBounds.Y, _
                              e.CellBounds.Width - 2, _
                              e.CellBounds.Height - 2)

                ' The rest of the cell is painted without its background so the swatch is not
                ' covered, and Handled stops the default painting.
                paintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                e.Paint(e.ClipBounds, paintParts)
                e.Handled = True
            End If
        End If

        If isDrawPalette = False Then
            ' Counts visible rows up to and including this one; for example, with row 5 hidden,
            ' row 6 counts 6 (rows 0 to 4 and 6), which is even and gets the alternating color, as
            ' the sixth visible row should.
            Dim cntVisibleRow As Integer = 0
            For rowIndex As Integer = 0 To e.RowIndex
                If DataGridView.Rows(rowIndex).Visible = True Then
                    cntVisibleRow += 1
                End If
            Next

            If isDrawBackColor = True Then
                If cntVisibleRow Mod 2 = 0 Then
                    Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                        g.FillRectangle(br, e.CellBounds)
                    End Using
                Else
                    Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                        g.FillRectangle(br, e.CellBounds)
                    End Using
                End If
                ' The label is drawn by hand from CELL_STR_TABLE at a 1 by 4 pixel offset, and
                ' ContentForeground is removed from the parts below so the grid does not draw the
                ' text a second time.
                g.DrawString(CELL_STR_TABLE(e.RowIndex), _
                             DataGridView.DefaultCellStyle.Font, _
                             System.Drawing.Brushes.Black, _
                             New Point(e.CellBounds.X + 1, e.CellBounds.Y + 4))

                paintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                paintParts = paintParts And Not DataGridViewPaintParts.ContentForeground
                e.Paint(e.ClipBounds, paintParts)
                e.Handled = True
            Else
                Dim isDrawBackColor2 As Boolean = True

                ' The first selected cell is left to the grid's default painting so that it keeps
                ' its selection highlight; all other cells get the stripe color.
                If DataGridView.SelectedCells.Count > 0 AndAlso ((DataGridView.SelectedCells(0).RowIndex = e.RowIndex) And (DataGridView.SelectedCells(0).ColumnIndex = e.ColumnIndex)) = True Then
                    isDrawBackColor2 = False
                End If

                If isDrawBackColor2 = True Then
                    If cntVisibleRow Mod 2 = 0 Then
                        Using br As New SolidBrush(DataGridView.AlternatingRowsDefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    Else
                        Using br As New SolidBrush(DataGridView.DefaultCellStyle.BackColor)
                            g.FillRectangle(br, e.CellBounds)
                        End Using
                    End If

                    paintParts = e.PaintParts And Not DataGridViewPaintParts.Background
                    e.Paint(e.ClipBounds, paintParts)
                    e.Handled = True
                End If
            End If

        End If

    End Sub

End Class
