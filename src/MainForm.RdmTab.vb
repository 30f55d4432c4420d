' Exports the patch layout to two Shift_JIS CSV files in the project's folder, opens the
' other-project capture dialog, renames groups and drives the RDM tab. The fixture CSV walks
' patchAddrMapData in physical order and looks up each patched object's channel count and
' attribute by itemId; the scene CSV lists event, SMPTE and pattern timelines with an area bitmask
' from getPatternTargetArea. Both exports go through writeCsvFile, and a False return ends the
' export at once. The RDM buttons either edit InTuAddress values held in RdmDeviceList locally, or
' check their input and then call openCommunicationWindow(2) before starting a background worker.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Xml.Serialization

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'パッチング情報

    'XMLに保存する値

    ' SETUPウィンドウの部屋中断図オブジェクトを格納

    '作成された グループ情報を保持

    '自動シーン読み込みバッファ


    'RDMデバイス情報

#Region "パッチ設定CSV出力処理"

    Private Sub ToolStripMenuItem_Function_ExportItacsCsv_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Function_ExportItacsCsv.Click
        '未保存状態
        If Me.filePath.Equals("無題") Then
            ' Both output paths come from the directory of filePath, so an unsaved project has
            ' nowhere to write and the export quietly does nothing.
            Exit Sub
        End If

        Dim dialog As New CsvDefaultSettingWindow
        ' Any result other than Cancel continues; the dialog's values are read before it is
        ' disposed.
        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
            dialog.Dispose()
            Exit Sub
        End If

        Dim startAddr As Integer = dialog.getStartIndexNum()
        Dim onDeviceCode As String = dialog.getOnBmpText
        Dim offDeviceCode As String = dialog.getOffBmpText
        Dim errorDeviceCode As String = dialog.getErrorBmpText
        Dim DmxDeviceCode As String = dialog.getDmxBmpText
        Dim TableText As String = dialog.getTableText()
        dialog.Dispose()

        ' Everything up to the last backslash is kept, so a project at C:\p\a.xml exports to
        ' C:\p\ColorController_fixture.csv.
        Dim exportFilePath As String = Me.filePath.Substring(0, Me.filePath.LastIndexOf("\"c)) + "\ColorController_fixture.csv"
        Dim csvStr As String = "系統番号,個別回路番号,個別回路名称,ON時BMP,OFF時BMP,エラー時BMP,機器種別,実系統番号,実回路番号,機器区分,器具特性テーブルファイル名,初期照度補正,調光下限値,割付ON-OFF制御回路対応系統,割付ON-OFF制御回路対応,DMX端末故障検出,割付ON-OFF制御回路設定系統,割付ON-OFF制御回路設定,DMXシーン・パターン再生中BMP" + vbCrLf

        Dim phisical_index As Integer

        Const ITACS_R_PREF = "W×4ch_"
        Const ITACS_G_PREF = "RGB_"
        Const ITACS_B_PREF = "RGBW_"
        ' Each name counter starts at 1 and is shared by all rows of its prefix; insertSensorFlag
        ' counts down the rows left before the current counter moves on.
        Dim gCnt As Integer = 1
        Dim bCnt As Integer = 1
        Dim rCnt As Integer = 1
        Dim sensorPref As String = "SW"
        Dim sensorCnt As Integer = 1
        Dim insertSensorFlag As Integer = 0

        ' Index i is the physical address minus one, and a value other than -1 indexes
        ' setupCanvasObjects.
        For i = 0 To patchAddrMapData.Count() - 1
            phisical_index = i + 1
            Dim item_address As Integer = 1
            ' Unpatched addresses write no row and, because Continue For skips the increment
            ' below, do not advance startAddr either.
            If (patchAddrMapData(i) = -1) Then
                Continue For
            End If

            ' A channel count of 0 writes nothing but still advances startAddr, unlike an
            ' unpatched address.
            Select Case setupObjectChannelNums(Me.setupCanvasObjects(patchAddrMapData(i)).itemId)
                Case 0

                Case 1
                    ' Attribute 3 gives a sensor row named SW1, SW2 and so on, with equipment
                    ' class 1 and no table; it also resets insertSensorFlag, so the next light row
                    ' starts a fresh name.
                    If setupObjectAttr(Me.setupCanvasObjects(patchAddrMapData(i)).itemId) = 3 Then
                        csvStr += item_address & "," & startAddr & "," & sensorPref & sensorCnt & "," & onDeviceCode & "," & offDeviceCode & "," & errorDeviceCode & ",4,1," & phisical_index & ",1,,,,,,,,," & DmxDeviceCode & vbCrLf
                        insertSensorFlag = 0
                        sensorCnt += 1 'IDインクリメント
                    Else
                        csvStr += item_address & "," & startAddr & "," & ITACS_R_PREF & rCnt & "," & onDeviceCode & "," & offDeviceCode & "," & errorDeviceCode & ",4,1," & phisical_index & ",2," & TableText & ",1,0,,,2,,," & DmxDeviceCode & vbCrLf
                        ' The first row sets the flag to 3 and the next three count it down, so
                        ' four single-channel rows share one name (W×4ch_1 four times, then
                        ' W×4ch_2). The name is written before the counter changes.
                        If (insertSensorFlag = 0) Then
                            insertSensorFlag = 3
                        Else
                            insertSensorFlag -= 1  '1減らす
                            If (insertSensorFlag <= 0) Then
                                rCnt += 1 ' ポインタを進める
                            End If
                        End If
                    End If
                Case 3
                    csvStr += item_address & "," & startAddr & "," & ITACS_G_PREF & gCnt & "," & onDeviceCode & "," & offDeviceCode & "," & errorDeviceCode & ",4,1," & phisical_index & ",2," & TableText & ",1,0,,,2,,," & DmxDeviceCode & vbCrLf
                    ' Starting at 2 makes three rows share a name: flag 0→2 keeps RGB_1, 2→1 keeps
                    ' it, 1→0 writes RGB_1 and moves gCnt to 2. The flag is shared by all types,
                    ' so mixing channel counts changes the grouping.
                    If (insertSensorFlag = 0) Then
                        insertSensorFlag = 2
                    Else
                        insertSensorFlag -= 1  '1減らす
                        If (insertSensorFlag <= 0) Then
                            gCnt += 1 ' ポインタを進める
                        End If
                    End If
                Case 4
                    csvStr += item_address & "," & startAddr & "," & ITACS_B_PREF & bCnt & "," & onDeviceCode & "," & offDeviceCode & "," & errorDeviceCode & ",4,1," & phisical_index & ",2," & TableText & ",1,0,,,2,,," & DmxDeviceCode & vbCrLf
                    ' Same count as the single-channel case: four rows share each RGBW_ number.
                    If (insertSensorFlag = 0) Then
                        insertSensorFlag = 3
                    Else
                        insertSensorFlag -= 1  '1減らす
                        If (insertSensorFlag <= 0) Then
                            bCnt += 1 ' ポインタを進める
                        End If
                    End If
            End Select

            ' Every row written, sensor or zero-channel, takes one address; starting at 511 the
            ' rows get 511, 512 and then 1.
            startAddr += 1

            'ドラゴン連動 512以上はプリセット再生できない
            If startAddr > 512 Then
                startAddr = 1
            End If

        Next i
        ' The fixture file is written first; if it fails, the scene file is not attempted.
        If Not writeCsvFile(exportFilePath, csvStr) Then Exit Sub

        exportFilePath = Me.filePath.Substring(0, Me.filePath.LastIndexOf("\"c)) + "\ColorController_pattern_scene.csv"
        csvStr = "DMX制御種別,系統番号,DMX回路番号,DMX回路名称,ON時BMP,OFF時BMP,エラー時BMP,途中再生指定,エリアD属性" + vbCrLf
        Dim targetArea As Integer

        'イベント設定の書き出し
        For e0 = 0 To EventControl.eventTimeLineList.Count - 1
            Dim myBmp As EventTimeLine = EventControl.eventTimeLineList(e0)
            targetArea = myBmp.targetArea
            ' Event timelines get DMX numbers 1, 2, 3 in list order under type 142; an area of 0
            ' is written as 1.
            csvStr += ("142,1," & e0 + 1 & ",""" & myBmp.myTitle & """,""" & onDeviceCode & """,""" & offDeviceCode & """,""" & errorDeviceCode & """,1," & If(targetArea = 0, 1, targetArea) & vbCrLf)

            myBmp = Nothing
        Next

        For e0 = 0 To SmpteEventControl.eventTimeLineList.Count - 1
            Dim myBmp As EventTimeLine = SmpteEventControl.eventTimeLineList(e0)
            targetArea = myBmp.targetArea
            ' SMPTE timelines share type 142 but are numbered from 101, so the first is 101.
            csvStr += ("142,1," & e0 + 101 & ",""" & myBmp.myTitle & """,""" & onDeviceCode & """,""" & offDeviceCode & """,""" & errorDeviceCode & """,1," & If(targetArea = 0, 1, targetArea) & vbCrLf)

            myBmp = Nothing
        Next

        'パターン設定の書き出し
        For e0 = 0 To programTimeLineListBase.Count - 1
            ' Patterns use type 143, numbered from 1 independently of the events, and their area
            ' is a bitmask built from the pattern's rows.
            targetArea = getPatternTargetArea(e0)
            csvStr += ("143,1," & e0 + 1 & ",""" & programTimeLineNameList(e0) & """,""" & onDeviceCode & """,""" & offDeviceCode & """,""" & errorDeviceCode & """,1," & If(targetArea = 0, 1, targetArea) & vbCrLf)
        Next

        If Not writeCsvFile(exportFilePath, csvStr) Then Exit Sub

        ' Reached only when both files were written.
        Common.showOkDialog("", "CSV出力が完了しました。")
    End Sub

    ''' <summary>
    ''' Writes str to path. A failure is reported here and gives False.
    ''' </summary>
    Private Function writeCsvFile(path As String, str As String) As Boolean
        ' A failed open or write shows the error message and returns False; the Finally closes
        ' whatever was opened.
        Dim sw As BinaryWriter = Nothing
        Dim stream As System.IO.Stream = Nothing
        Dim flag As Boolean = False

        Try
            If File.Exists(path) = False Then
                Using fs = File.Create(path)
                End Using
            End If

            ' FileMode.Create truncates an existing file, so each export replaces the previous
            ' content.
            stream = File.Open(path, FileMode.Create)
            sw = New BinaryWriter(stream)

            ' An empty string leaves an empty file.
            If str <> "" Then
                sw.Write(Encoding.GetEncoding("shift_jis").GetBytes(str))
            End If

        Catch ex As Exception
            Common.showOkDialog("", "CSV出力に失敗しました。" & vbCrLf & ex.Message)
            Return False
        Finally
            If Not stream Is Nothing Then stream.Close()
            If Not sw Is Nothing Then sw.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns a bitmask with bit n set for each area n that any row of pattern index sends to, or
    ''' 0 when none does.
    ''' </summary>
    Private Function getPatternTargetArea(index As Integer) As Integer
        '格納されている全てのタイムラインが、どの区画に対して送信を行っているかを調べる
        Dim area As Integer = 0


        ' Row j of the pattern is matched to groupList(j), so the pattern rows and the group list
        ' are walked by the same index.
        For j = 0 To programTimeLineListBase(index).Count - 1
            'カラーオブジェクトが設定されていない行を除く
            If programTimeLineListBase(index)(j).colorObjectList.Count() = 0 Then
                Continue For
            End If

            'カラーオブジェクトは存在するが、グループ化されていない場合
            If Me.groupList(j).items.Count <= 0 Then
                Continue For
            End If

            ' The group's first item decides the area; addrIndex is zero-based and the area lookup
            ' takes a 1-based DMX address.
            Dim DMXaddr As Integer = Me.groupList(j).items(0).addrIndex + 1
            Dim tmp As Integer = Me.SetupWindow.getAreaFromDmxAddr(DMXaddr)

            ' A negative result means the address belongs to no area and contributes no bit.
            If tmp < 0 Then
                Continue For
            End If

            ' Rows sending to areas 0 and 2 give 1 Or 4 = 5; repeats of the same area set no new
            ' bit.
            area = area Or (1 << tmp)
        Next


        Return area
    End Function

#End Region

#Region "PCソフトシーン連動設定読み込み"

    Private Sub ToolStripMenuItem_Function_CopyOtherProject_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Function_CopyOtherProject.Click
        ' The dialog gets this form as its main window before being shown, and Using disposes it
        ' when it closes.
        Using dialog As New CaptureOtherProjectWindow

            dialog.setMain(Me)
            dialog.ShowDialog()

        End Using

    End Sub

#End Region

#Region "グループ名の変更"
    Public Sub setGroupName(index As Integer, str As String)
        ' The stored name is then copied to the group's timeline, so the list and the timeline
        ' label stay the same.
        Me.groupList(index).name = str

        Me.groupProgramTimeLineList(index).setName(Me.groupList(index).name)

        Exit Sub

    End Sub
#End Region

#Region "RDM通信"

    '「入力T/U設定」ボタン押下(LEDiocのサブアドレス設定に相当)
    Private Sub TuSettingButton_Click(sender As Object, e As EventArgs) Handles TuSettingButton.Click
        ' Only InTuAddress values in memory change here; devices receive them only when
        ' RdmSaveButton runs.
        Dim dr As DialogResult = Common.showOkCancelDialog("", "入力T/Uの設定を[" & _
                                                        RdmSetTuComboBox.Items(RdmSetTuComboBox.SelectedIndex) & _
                                                        "]で設定します。" & vbCrLf & _
                                                        "よろしいですか？" & vbCrLf & _
                                                        "(「" & RdmSaveButton.Text & "」を実行するまでLEDiocへの保存はされません。)")
        If dr = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        ' Both flags collect problems across all devices, so each warning is shown at most once
        ' after the loops.
        Dim sensorNoExistence As Boolean = False
        Dim tuAddressOver As Boolean = False

        If RdmSetTuComboBox.SelectedIndex = 0 Then
            '全デバイスのTUアドレスにDMXスタートアドレスを設定する。
            Dim i As Integer

            For i = 0 To RdmDeviceList.Count - 1
                For Each dataElement As RdmDeviceObject In RdmDeviceList(i)

                    'センサ数0は弾く
                    If dataElement.SensorCount = 0 Then
                        sensorNoExistence = True
                        Continue For
                    End If

                    ' Mode 0 copies each device's DMX start address; an address above 1024 leaves
                    ' the device's current value unchanged.
                    If dataElement.DmxStartAddress() <= 1024 Then
                        dataElement.InTuAddress = dataElement.DmxStartAddress()
                    Else
                        tuAddressOver = True
                    End If

                Next

            Next

        ElseIf RdmSetTuComboBox.SelectedIndex = 1 Then
            'TOPの機器から順にTUアドレスを割り当てる
            Dim i As Integer
            Dim targetUid As String
            Dim TuAddressCnt As Integer
            TuAddressCnt = 0

            'System.0が対象
            For i = 0 To RdmControl.RdmUniv1DataGridView.Rows.Count - 1
                ' Column 1 holds the UID, and grid row order sets the numbering.
                targetUid = RdmControl.RdmUniv1DataGridView.Rows(i).Cells(1).Value

                For Each dataElement As RdmDeviceObject In RdmDeviceList(0)
                    If Not dataElement.equialUid(targetUid) Then
                        Continue For
                    End If

                    'センサ数0は弾く
                    If dataElement.SensorCount = 0 Then
                        sensorNoExistence = True
                        Continue For
                    End If

                    If TuAddressCnt + 1 <= 1024 Then
                        dataElement.InTuAddress = TuAddressCnt + 1
                    Else
                        tuAddressOver = True
                    End If

                Next
                ' The counter moves on for every grid row, even when no device matched or it
                ' lacked sensors, so such rows leave gaps: rows A, B (no sensor), C give A=1 and
                ' C=3.
                TuAddressCnt += 1

            Next

            'System.1が対象
            For i = 0 To RdmControl.RdmUniv2DataGridView.Rows.Count - 1
                targetUid = RdmControl.RdmUniv2DataGridView.Rows(i).Cells(1).Value

                For Each dataElement As RdmDeviceObject In RdmDeviceList(1)
                    If Not dataElement.equialUid(targetUid) Then
                        Continue For
                    End If

                    'センサ数0は弾く
                    If dataElement.SensorCount = 0 Then
                        sensorNoExistence = True
                        Continue For
                    End If

                    If TuAddressCnt + 1 <= 1024 Then
                        dataElement.InTuAddress = TuAddressCnt + 1
                    Else
                        tuAddressOver = True
                    End If

                Next
                TuAddressCnt += 1

            Next
        ElseIf RdmSetTuComboBox.SelectedIndex = 2 Then
            '全デバイスをTUアドレス未設定状態にする。

            Dim i As Integer

            For i = 0 To RdmDeviceList.Count - 1
                For Each dataElement As RdmDeviceObject In RdmDeviceList(i)
                    ' Zero marks a device as unset, and the save check skips zeros.
                    dataElement.InTuAddress = 0
                Next
            Next
        End If

        If sensorNoExistence Then
            Common.showOkDialog("", "TUアドレス一括設定にセンサ機能が無いデバイスが含まれています。" & vbCrLf & _
                                    "センサ機能が無いデバイスは一括設定の対象から外されます。")
        End If

        If tuAddressOver Then
            Common.showOkDialog("", "TUアドレス一括設定によりTUアドレス最大値である[" & 1024 & "]を" & vbCrLf & _
                                    "超える値がセットされるデバイスがあります。" & vbCrLf & _
                                    "対象のデバイスはTUアドレス一括設定が実行されません。")
        End If

        ' Refreshes the grids so the edited addresses show at once.
        Me.RdmControl.updateRdmDataGridView()

    End Sub

    'T/U監視
    Private Sub RdmTuCheckButton_Click(sender As Object, e As EventArgs) Handles RdmTuCheckButton.Click
        ' Monitoring needs devices from a previous search or get in at least one of the two lists.
        If RdmDeviceList(0).Count() = 0 And RdmDeviceList(1).Count() = 0 Then
            Common.showOkDialog("", "RDMデバイス情報が無いため入力T/U監視通信を行えません。" & vbCrLf & "先に「RDMデバイス検索」を行って下さい。")
            Exit Sub
        End If

        ' The communication window is opened before the worker starts, with the same argument 2
        ' that every RDM action here passes.
        openCommunicationWindow(2)
        RdmTuStatusBackgroundWorker.RunWorkerAsync()
    End Sub

    '接続監視
    Private Sub RdmConnectCheckButton_Click(sender As Object, e As EventArgs) Handles RdmConnectCheckButton.Click
        If RdmDeviceList(0).Count() = 0 And RdmDeviceList(1).Count() = 0 Then
            Common.showOkDialog("", "RDMデバイス情報が無いため接続監視通信を行えません。" & vbCrLf & "先に「RDMデバイス検索」を行って下さい。")
            Exit Sub
        End If

        openCommunicationWindow(2)
        RdmConnectStatusBackgroundWorker.RunWorkerAsync()
    End Sub

    '編集内容を保存
    Private Sub RdmSaveButton_Click(sender As Object, e As EventArgs) Handles RdmSaveButton.Click
        If RdmDeviceList(0).Count() = 0 And RdmDeviceList(1).Count() = 0 Then
            Common.showOkDialog("", "RDMデバイス情報が無いため保存通信を行えません。" & vbCrLf & "先に「RDMデバイス検索」を行って下さい。")
            Exit Sub
        End If

        Dim dr As DialogResult = Common.showOkCancelDialog("", "アプリケーションで編集されたRDMデバイス情報をLEDiocへ送信します。" & vbCrLf & _
                                                        "よろしいですか？")
        If dr = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Dim i As Integer
        Dim tuAddressList As New List(Of Short)
        Dim result As Integer

        'Conflict検査
        For i = 0 To RdmDeviceList.Count - 1
            For Each dataElement As RdmDeviceObject In RdmDeviceList(i)
                ' Only nonzero addresses take part, so any number of unset devices may share zero.
                If dataElement.InTuAddress() = 0 Then
                    Continue For
                End If

                ' A duplicate across either list aborts with its address named, before any
                ' communication starts; two devices both at 5 report [5].
                result = tuAddressList.IndexOf(dataElement.InTuAddress())
                If result = -1 Then
                    tuAddressList.Add(dataElement.InTuAddress())
                Else
                    Common.showOkDialog("", "入力T/Uアドレス [" & dataElement.InTuAddress() & "]が重複しています。" & vbCrLf & "確認の上、再実行して下さい。")
                    Exit Sub
                End If
            Next
        Next

        openCommunicationWindow(2)
        RdmSaveTuBackgroundWorker.RunWorkerAsync()
    End Sub

    '検索
    Private Sub RdmSearchButton_Click(sender As Object, e As EventArgs) Handles RdmSearchButton.Click
        ' Search needs no existing devices, since it fills the lists; the warning is needed
        ' because it replaces local edits.
        Dim dr As DialogResult = Common.showOkCancelDialog("", "編集された入力T/Uアドレス情報、RDMデバイス削除予約はクリアされます。" & vbCrLf & _
                                                            "保存する場合は検索を行う前に「編集内容を保存」ボタンを押して保存処理を行って下さい。")
        If dr = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        openCommunicationWindow(2)
        RdmSearchBackgroundWorker.RunWorkerAsync()
    End Sub

    '取得
    Private Sub RdmDeviceGetButton_Click(sender As Object, e As EventArgs) Handles RdmDeviceGetButton.Click
        ' Same precondition and warning as search, for the get operation.
        Dim dr As DialogResult = Common.showOkCancelDialog("", "編集された入力T/Uアドレス情報、RDMデバイス削除予約はクリアされます。" & vbCrLf & _
                                                            "保存する場合は取得を行う前に「編集内容を保存」ボタンを押して保存処理を行って下さい。")
        If dr = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        openCommunicationWindow(2)
        RdmDeviceGetBackgroundWorker.RunWorkerAsync()
    End Sub

    'デバイスラベル取得
    Private Sub RdmGetDeviceLabelButton_Click(sender As Object, e As EventArgs) Handles RdmGetDeviceLabelButton.Click
        ' Labels can be fetched only for devices already listed.
        If RdmDeviceList(0).Count() = 0 And RdmDeviceList(1).Count() = 0 Then
            Common.showOkDialog("", "RDMデバイス情報が無いためデバイスラベル取得通信を行えません。" & vbCrLf & "先に「デバイス検索」を行って下さい。")
            Exit Sub
        End If

        openCommunicationWindow(2)
        RdmGetDeviceLabelBackgroundWorker.RunWorkerAsync()
    End Sub

    'CSV出力
    Private Sub RdmSaveCsvButton_Click(sender As Object, e As EventArgs) Handles RdmSaveCsvButton.Click
        ' The button is shown only on the two universe tabs, so activeUnivList is 0 or 1 here.
        Dim dgv As DataGridView = If(RdmControl.activeUnivList = 0, RdmControl.RdmUniv1DataGridView, RdmControl.RdmUniv2DataGridView)

        ' Using disposes the dialog after the file is written.
        Using dialog As New SaveFileDialog()
            dialog.Filter = "CSVファイル|*.csv"
            If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            ' One header line from the grid's column titles, then one line per row as displayed, the
            ' device label in quotes as the other exports quote their names.
            Dim csvStr As String = String.Join(",", dgv.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText)) & vbCrLf
            For Each row As DataGridViewRow In dgv.Rows
                csvStr += String.Join(",", row.Cells.Cast(Of DataGridViewCell).Select(Function(c) If(c.ColumnIndex = RdmControl.CELLS.NAME, """" & c.Value & """", c.Value))) & vbCrLf
            Next
            ' The return value is ignored because writeCsvFile already shows its own failure
            ' message; the file is written in Shift_JIS like the other exports.
            writeCsvFile(dialog.FileName, csvStr)
        End Using
    End Sub

    '画面表示の変更
    Public Sub switchRdmControlPanelVisible(flag As Boolean)
        ' The two controls are always set to opposite states, so exactly one of them is visible.
        RdmUpperPanel.Visible = flag
        activeTimelineLabel.Visible = Not flag
    End Sub


#End Region
End Class
