' Polls a connected controller for monitor state once a second and shows it as eight LED panels
' and a numbered grid of 1024 channel levels. It also sends play and stop requests for up to four
' areas. switchViewMode starts or stops the timer. Each tick sends a monitor request under
' main.syncObj and waits 100 ms. If the link is USB without Ethernet and the reply starts with the
' expected marker, the tick passes main.usbMonitorDat to analyzeByteBuffer, which decodes it into
' the fields. UI updates from that thread-pool tick are posted to the UI thread with BeginInvoke.
' The area setting from main.SetupWindow decides which of the four type, name and play-state rows
' are enabled and included in requests.
Imports System.Text

Public Class StateViewWindow
    ''' <summary>
    ''' Colour used for an LED while it is on, indexed by LED number, which is also the numeric
    ''' suffix of each LedCanvas_ control.
    ''' </summary>
    Private LedColorTable() As System.Drawing.Color = {Drawing.Color.Blue, Drawing.Color.Green, Drawing.Color.Yellow, Drawing.Color.Green, Drawing.Color.Green, Drawing.Color.Green, Drawing.Color.Red, Drawing.Color.Blue}
    Private main As MainForm
    ''' <summary>
    ''' Bit i of the status byte in each reply sets element i; LedCanvas_Paint reads it.
    ''' </summary>
    Private ledFlags(7) As Boolean
    ''' <summary>
    ''' Channel levels copied from each reply; grid cell n shows element n - 1.
    ''' </summary>
    Private channelLevels(1023) As Byte

    Public patternNameList As New List(Of String)
    Public sceneNameList As New List(Of String)
    ''' <summary>
    ''' Current and previous counts from the controller. updateNameComboBox rebuilds a name list
    ''' only when the two differ.
    ''' </summary>
    Private controllerPatternMax As Integer

    Private beforPatternMax As Integer
    Private controllerSceneMax As Integer
    Private beforSceneMax As Integer
    ''' <summary>
    ''' True only when the reply's flag byte is exactly 1; it selects the PlayButton label.
    ''' </summary>
    Private controllerInterruptFlag As Boolean
    Private sendTimer As System.Timers.Timer

    ''' <summary>
    ''' While False, timer ticks return at once without sending, but the timer itself keeps running.
    ''' </summary>
    Private fSendFlag As Boolean

    Public Sub New(ByVal m As MainForm)
        Me.InitializeComponent()
        Me.main = m

        For i = 0 To Me.ledFlags.Length - 1
            Me.ledFlags(i) = False
        Next

        ' Previous values of -1 differ from the current 0, so the first updateNameComboBox call
        ' rebuilds the lists.
        Me.beforPatternMax = -1
        Me.controllerPatternMax = 0
        Me.beforSceneMax = -1
        Me.controllerSceneMax = 0
        Me.controllerInterruptFlag = False

        ' Both calls read main.SetupWindow, so main must already be assigned above.
        Me.resetComboBoxState()
        Me.updatePlayControlState()
        Me.setSendFlag(True)
        ' The timer is created disabled; polling only begins when switchViewMode(True) calls
        ' Start. Elapsed fires on a thread-pool thread, not the UI thread.
        Me.sendTimer = New System.Timers.Timer
        Me.sendTimer.Enabled = False
        Me.sendTimer.Interval = 1000
        AddHandler sendTimer.Elapsed, AddressOf Me.sendTimer_Tick

        ' Setting SelectedIndex raises TypeComboBox_SelectedIndexChanged, which returns at once
        ' unless main.loadComp is set.
        Me.TypeComboBox_0.SelectedIndex = 0
        Me.TypeComboBox_1.SelectedIndex = 0
        Me.TypeComboBox_2.SelectedIndex = 0
        Me.TypeComboBox_3.SelectedIndex = 0

        Me.PlayStateComboBox_0.SelectedIndex = 0
        Me.PlayStateComboBox_1.SelectedIndex = 0
        Me.PlayStateComboBox_2.SelectedIndex = 0
        Me.PlayStateComboBox_3.SelectedIndex = 0
    End Sub

    Private Sub StateViewWindow_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    ''' <summary>
    ''' True starts polling; False stops it and the controller's monitoring. Either way the area
    ''' controls and grid height are refreshed afterwards.
    ''' </summary>
    Public Sub switchViewMode(ByVal flag As Boolean)
        If flag Then
            Me.sendTimer.Start()
        Else
            ' Polling stops first. The controller is then told to stop monitoring under the same
            ' lock, so a tick already in progress finishes first and a later one sends nothing.
            Me.sendTimer.Stop()
            SyncLock main.syncObj
                main.SendMonitorState(False)
            End SyncLock
            ' Until a new buffer arrives, these make the next updateNameComboBox call rebuild the
            ' lists from the last known counts. analyzeByteBuffer overwrites them.
            Me.beforSceneMax = -1
            Me.beforPatternMax = -1
        End If
        Me.resetComboBoxState()
        Me.updatePlayControlState()
        Me.updateDmxViewCanvasSize()
    End Sub

    Private Sub LedCanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LedCanvas_0.Paint, LedCanvas_1.Paint, LedCanvas_2.Paint, LedCanvas_3.Paint, LedCanvas_4.Paint, LedCanvas_5.Paint, LedCanvas_6.Paint, LedCanvas_7.Paint
        Dim g As System.Drawing.Graphics = e.Graphics
        Dim canvas As customPanel = DirectCast(sender, customPanel)
        ' The LED index is the text after "_" in the control name: LedCanvas_3 gives 3. The text
        ' is converted implicitly to Integer.
        Dim idx As Integer = canvas.Name.Split("_")(1)
        Dim brush As System.Drawing.SolidBrush

        If Me.ledFlags(idx) Then
            brush = New System.Drawing.SolidBrush(Me.LedColorTable(idx))
        Else
            brush = New System.Drawing.SolidBrush(Drawing.Color.Gray)
        End If

        '色の描画
        g.FillRectangle(brush, 0, 0, canvas.Width, canvas.Height)
        brush.Dispose()
        '枠の描画
        g.DrawRectangle(Pens.Black, 0, 0, canvas.Width - 1, canvas.Height - 1)
    End Sub

    Private Sub DmxViewCanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DmxViewCanvas.Paint
        Dim g As System.Drawing.Graphics = e.Graphics
        ' Each cell is a 40-pixel square, and the grid sits inside a 4-pixel margin on every side,
        ' hence the 8 subtracted below.
        Dim widthMargin As Integer = 40
        Dim font As New Drawing.Font("MS UI Gothic", 8)
        ' Whole columns that fit the width: a width of 300 gives (300 - 8) \ 40 = 7. Zero is
        ' raised to 1 so the division below never divides by zero.
        Dim columnMaz As Integer = (Me.DmxViewCanvas.Width - 8) \ widthMargin
        If columnMaz = 0 Then
            columnMaz = 1
        End If
        ' Integer division plus one for a partial row. With 7 columns, 146 + 1 gives 147
        ' rows (1029 cells).
        Dim lineMax As Integer = CInt(1024 \ columnMaz + If(1024 Mod columnMaz = 0, 0, 1))
        ' The grid covers whole rows, so the last row can hold blank cells (with 7 columns, 1029 -
        ' 1024 = 5 of them).
        Dim itemSize As New Drawing.Rectangle(4, 4, widthMargin * columnMaz, widthMargin * lineMax)
        Dim startX As Integer = itemSize.X
        Dim startY As Integer = itemSize.Y
        Dim i, j As Integer
        Dim flag As Boolean = False
        Dim value As Integer

        '枠の描画
        g.DrawRectangle(Pens.Black, itemSize)

        '縦線の描画
        For i = 0 To columnMaz
            g.DrawLine(Pens.Black, startX + i * widthMargin, 4, startX + i * widthMargin, 4 + itemSize.Height)
        Next
        '横線の描画
        For i = 0 To lineMax
            g.DrawLine(Pens.Black, 4, startY + i * widthMargin, 4 + itemSize.Width, startY + i * widthMargin)
        Next

        ' value is the 1-based channel number. Each cell shows it at the bottom and its level near
        ' the middle, centred on x = cell left + 20.
        value = 1
        For i = 0 To lineMax - 1
            For j = 0 To columnMaz - 1
                '枠の番号を描画
                Common.drawStringTopCenter(g, font, Drawing.Brushes.Black, "(" & value & ")", startX + j * widthMargin + widthMargin / 2, startY + i * widthMargin + widthMargin - font.Height)
                '値の描画
                Common.drawStringTopCenter(g, font, Drawing.Brushes.Black, Me.channelLevels(value - 1), startX + j * widthMargin + widthMargin / 2, startY + i * widthMargin + widthMargin / 2 - font.Height)

                value += 1
                ' Drawing stops after channel 1024, so the blank cells of a partial last row stay
                ' empty and channelLevels is read only within 0..1023. flag then breaks the outer
                ' loop too.
                If value > 1024 Then
                    flag = True
                    Exit For
                End If
            Next
            If flag Then
                Exit For
            End If
        Next

        font.Dispose()
    End Sub
    Private Sub DmxViewCanvas_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles DmxViewCanvas.Resize
        Me.updateDmxViewCanvasSize()
    End Sub

    ''' <summary>
    ''' Keeps the width and sets the height to rows × 40 + 8 so that every row fits. The Resize
    ''' event this raises calls back here, and that call works out the same height from the
    ''' unchanged width.
    ''' </summary>
    Private Sub updateDmxViewCanvasSize()
        Dim widthMargin As Integer = 40
        Dim columnMaz As Integer = (Me.DmxViewCanvas.Width - 8) \ widthMargin
        If columnMaz = 0 Then
            columnMaz = 1
        End If
        Dim lineMax As Integer = CInt(1024 \ columnMaz + If(1024 Mod columnMaz = 0, 0, 1))
        Me.DmxViewCanvas.Size = New System.Drawing.Size(Me.DmxViewCanvas.Width, widthMargin * lineMax + 8)
        Me.DmxViewCanvas.Refresh()
    End Sub

    ''' <summary>
    ''' Buffer layout: bytes 0–2 are the marker checked by sendTimer_Tick, byte 3 holds the LED
    ''' bits, bytes 4–1027 hold the channel levels, and byte 1028 is the scene count. Bytes
    ''' 1029–1030 are the pattern count as Int16 in machine byte order, and byte 1031 is the
    ''' interrupt flag. At least 1032 bytes are needed. Example: an LED byte of 5 (binary 101)
    ''' lights LEDs 0 and 2.
    ''' </summary>
    Public Sub analyzeByteBuffer(ByVal dat() As Byte)
        Dim analyzePointer As Integer = 0
        Dim i As Integer

        ' sendTimer_Tick already holds this lock when it calls here; SyncLock can be re-entered on
        ' the same thread, so this does not block.
        SyncLock main.syncObj
            '先頭部分まで飛ばし
            analyzePointer += 3
            For i = 0 To 7
                '各LEDの状態を解析
                Me.ledFlags(i) = (dat(analyzePointer) And (1 << i)) <> 0
            Next
            analyzePointer += 1
            'チャンネル状態を解析
            System.Array.Copy(dat, analyzePointer, Me.channelLevels, 0, Me.channelLevels.Length)
            analyzePointer += Me.channelLevels.Length
            ' The old counts are kept before being overwritten so that updateNameComboBox can tell
            ' whether a count changed.
            Me.beforSceneMax = controllerSceneMax
            Me.controllerSceneMax = dat(analyzePointer)
            analyzePointer += 1
            Me.beforPatternMax = Me.controllerPatternMax
            Me.controllerPatternMax = BitConverter.ToInt16(dat, analyzePointer)
            analyzePointer += 2
            Me.controllerInterruptFlag = If(dat(analyzePointer) = 1, True, False)
            analyzePointer += 1

            ' Off the UI thread, these calls only post work with BeginInvoke. That work runs after
            ' the lock is released and reads whatever the fields hold at that time.
            Me.updateNameComboBox()

            Me.refreshAll()
        End SyncLock
    End Sub

    Private Sub refreshAll()
        ' Called from the timer thread, this re-posts itself to the UI thread and returns. On the
        ' UI thread, Refresh repaints each control immediately.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New refreshAllDelegate(AddressOf refreshAll))
            Return
        End If

        Me.LedCanvas_0.Refresh()
        Me.LedCanvas_1.Refresh()
        Me.LedCanvas_2.Refresh()
        Me.LedCanvas_3.Refresh()
        Me.LedCanvas_4.Refresh()
        Me.LedCanvas_5.Refresh()
        Me.LedCanvas_6.Refresh()
        Me.LedCanvas_7.Refresh()
        Me.updateNameComboBox()
        Me.DmxViewCanvas.Refresh()
    End Sub

    ''' <summary>
    ''' Each name list is rebuilt from the type chosen in its own area's TypeComboBox. Entries are
    ''' the numbers 1..count.
    ''' </summary>
    Public Sub updateNameComboBox()
        If Me.InvokeRequired Then
            Me.BeginInvoke(New updateNameComboBoxDelegate(AddressOf updateNameComboBox))
            Return
        End If
        Dim i As Integer
        Dim idx As Integer
        Dim count As Integer
        Dim p() As Control
        Dim typeCb As ComboBox, nameCb As ComboBox

        ' Controls are found by name across all child controls, and p(0) requires each named
        ' control to exist.
        For idx = 0 To 3
            p = Me.Controls.Find("TypeComboBox_" & idx, True)
            typeCb = DirectCast(p(0), ComboBox)
            p = Me.Controls.Find("NameComboBox_" & idx, True)
            nameCb = DirectCast(p(0), ComboBox)

            ' Type 0 lists patterns and type 1 lists scenes; any other type leaves its list alone.
            ' Skipping an unchanged count keeps the user's current selection.
            Select Case typeCb.SelectedIndex
                Case 0
                    '前回と同一値ならスキップ
                    If Me.beforPatternMax = Me.controllerPatternMax Then Continue For '最新の状態を反映
                    count = Me.controllerPatternMax
                Case 1
                    '前回の最大値と同一値なら無視
                    If Me.beforSceneMax = Me.controllerSceneMax Then Continue For '最新の状態を反映
                    count = Me.controllerSceneMax
                Case Else
                    Continue For
            End Select

            ' Rebuilding resets the selection to the first entry; a count of zero or less leaves
            ' the list empty and unselected.
            nameCb.Items.Clear()
            For i = 0 To count - 1
                nameCb.Items.Add(i + 1)
            Next
            If nameCb.Items.Count > 0 Then
                nameCb.SelectedIndex = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the stop label while the interrupt flag is set and the play label otherwise, posting
    ''' to the UI thread when needed.
    ''' </summary>
    Public Sub updateButtonString()
        If Me.InvokeRequired Then
            Me.BeginInvoke(New updateButtonStringDelegate(AddressOf updateButtonString))
            Return
        End If

        Me.PlayButton.Text = If(Me.controllerInterruptFlag, "停止", "再生")
    End Sub

    ''' <summary>
    ''' Bits 0–3 of the area setting enable area checkboxes 0–3. For example, 5 (binary 0101)
    ''' enables areas 0 and 2. A value of zero or less leaves all four disabled.
    ''' </summary>
    Public Sub resetComboBoxState()
        Dim areaSettingFlag As Integer = main.SetupWindow.getAreaSettingParameter()

        Me.AreaCheckBox_0.Enabled = False
        Me.AreaCheckBox_1.Enabled = False
        Me.AreaCheckBox_2.Enabled = False
        Me.AreaCheckBox_3.Enabled = False

        If areaSettingFlag <= 0 Then
            '１分割なら全無効
            Return
        End If

        '自動的な設定解除は無し
        Me.AreaCheckBox_0.Enabled = If((areaSettingFlag And 1) = 0, False, True)
        Me.AreaCheckBox_1.Enabled = If((areaSettingFlag And 2) = 0, False, True)
        Me.AreaCheckBox_2.Enabled = If((areaSettingFlag And 4) = 0, False, True)
        Me.AreaCheckBox_3.Enabled = If((areaSettingFlag And 8) = 0, False, True)
    End Sub


    Private Sub TypeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TypeComboBox_0.SelectedIndexChanged, TypeComboBox_1.SelectedIndexChanged, TypeComboBox_2.SelectedIndexChanged, TypeComboBox_3.SelectedIndexChanged
        If Not main.loadComp Then Return

        Dim idx As Integer
        Dim cb As ComboBox = DirectCast(sender, ComboBox)
        Dim p() As Control
        Dim nameComboBox As ComboBox, stateComboBox As ComboBox

        ' The area number comes from the name suffix, so TypeComboBox_2 edits row 2.
        idx = Integer.Parse(cb.Name.Split("_")(1))

        ' This may rebuild every list from its own area's type. This area's list is then rebuilt
        ' from its own type.
        Me.updateNameComboBox()

        p = Me.Controls.Find("NameComboBox_" & idx, True)
        nameComboBox = DirectCast(p(0), ComboBox)
        p = Me.Controls.Find("PlayStateComboBox_" & idx, True)
        stateComboBox = DirectCast(p(0), ComboBox)

        ' Type 0 fills the list with pattern numbers and turns off the play-state box. Type 1
        ' fills it with scene numbers and turns that box on.
        Select Case cb.SelectedIndex
            Case 0
                nameComboBox.Items.Clear()
                For i = 0 To Me.controllerPatternMax - 1
                    nameComboBox.Items.Add(i + 1)
                Next
                stateComboBox.Enabled = False

            Case 1
                nameComboBox.Items.Clear()
                For i = 0 To Me.controllerSceneMax - 1
                    nameComboBox.Items.Add(i + 1)
                Next
                stateComboBox.Enabled = True

            Case Else
                '無視
        End Select

        If nameComboBox.Items.Count > 0 Then
            nameComboBox.SelectedIndex = 0
        Else
            ' With an empty list, -1 leaves nothing selected.
            nameComboBox.SelectedIndex = -1
        End If
    End Sub

    Private Sub PlayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayButton.Click
        Dim areaSettingFlag As Integer = main.SetupWindow.getAreaSettingParameter()
        Dim idx As Integer
        Dim cbType As Integer
        Dim viewCount As Integer
        Dim p() As Control
        Dim playPatternIndex(3), playSceneIndex(3), playStateIndex(3) As Integer

        If areaSettingFlag = 0 Then
            viewCount = 1
        Else
            viewCount = 4
        End If

        ' With area setting 0 only area 0 is considered, and it is included even when its checkbox
        ' is clear. Otherwise each checked area of the four is included. Areas left out send
        ' zeros.
        For idx = 0 To viewCount - 1
            p = Me.Controls.Find("AreaCheckBox_" & idx, True)
            If DirectCast(p(0), CheckBox).Checked Or (areaSettingFlag = 0 And idx = 0) Then
                ' These lower-case names still match because Controls.Find compares names without
                ' regard to case.
                p = Me.Controls.Find("typeComboBox_" & idx, True)
                cbType = DirectCast(p(0), ComboBox).SelectedIndex
                p = Me.Controls.Find("nameComboBox_" & idx, True)
                If cbType = 0 Then
                    ' Name indexes are sent 1-based, so 0 means none; an empty selection
                    ' (SelectedIndex -1) also sends 0. Play state is sent 0-based.
                    playPatternIndex(idx) = DirectCast(p(0), ComboBox).SelectedIndex + 1
                    playSceneIndex(idx) = 0
                    playStateIndex(idx) = 0
                Else
                    playPatternIndex(idx) = 0
                    playSceneIndex(idx) = DirectCast(p(0), ComboBox).SelectedIndex + 1
                    p = Me.Controls.Find("PlayStateComboBox_" & idx, True)
                    playStateIndex(idx) = DirectCast(p(0), ComboBox).SelectedIndex
                End If
            End If
        Next

        ' The first argument selects play (True) or stop (False); a False result shows the error
        ' dialog.
        If Not main.sendExternalPlay(True, playStateIndex, playSceneIndex, playPatternIndex) Then
            Common.showOkDialog("エラー", "再生に失敗しました。コントローラ、SDカードの状態を確認して下さい。")
        End If
    End Sub

    Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
        Dim areaSettingFlag As Integer = main.SetupWindow.getAreaSettingParameter()
        Dim idx As Integer
        Dim cbType As Integer
        Dim viewCount As Integer
        Dim p() As Control
        Dim playPatternIndex(3), playSceneIndex(3), playStateIndex(3) As Integer

        If areaSettingFlag = 0 Then
            viewCount = 1
        Else
            viewCount = 4
        End If

        ' Areas are chosen and values built exactly as in PlayButton_Click; only the False passed
        ' below differs.
        For idx = 0 To viewCount - 1
            p = Me.Controls.Find("AreaCheckBox_" & idx, True)
            If DirectCast(p(0), CheckBox).Checked Or (areaSettingFlag = 0 And idx = 0) Then
                p = Me.Controls.Find("typeComboBox_" & idx, True)
                cbType = DirectCast(p(0), ComboBox).SelectedIndex
                p = Me.Controls.Find("nameComboBox_" & idx, True)
                If cbType = 0 Then
                    playPatternIndex(idx) = DirectCast(p(0), ComboBox).SelectedIndex + 1
                    playSceneIndex(idx) = 0
                    playStateIndex(idx) = 0
                Else
                    playPatternIndex(idx) = 0
                    playSceneIndex(idx) = DirectCast(p(0), ComboBox).SelectedIndex + 1
                    p = Me.Controls.Find("PlayStateComboBox_" & idx, True)
                    playStateIndex(idx) = DirectCast(p(0), ComboBox).SelectedIndex
                End If
            End If
        Next

        If Not main.sendExternalPlay(False, playStateIndex, playSceneIndex, playPatternIndex) Then
            Common.showOkDialog("エラー", "再生に失敗しました。コントローラ、SDカードの状態を確認して下さい。")
        End If
    End Sub

    Private Sub sendTimer_Tick()
        Dim checkStr As String
        If Not Me.fSendFlag Then Return
        ' Without a USB device or an Ethernet connection, the tick does nothing and does not take
        ' the lock.
        If Not (main.myDeviceDetected Or main.fConnectEther) Then Return

        SyncLock main.syncObj
            ' A tick raised just as polling stopped sends nothing.
            If Not Me.sendTimer.Enabled Then Return
            '送信
            main.SendMonitorState(True)

            ' Gives the reply time to arrive in main.usbMonitorDat before it is read. The lock is
            ' held throughout, so other code that locks syncObj waits for up to this long.
            System.Threading.Thread.Sleep(100)


            ' Only replies received over USB without Ethernet are decoded here.
            If main.myDeviceDetected And Not main.fConnectEther Then
                ' The first three bytes, read as UTF-8, must equal the marker before the buffer is
                ' decoded.
                checkStr = System.Text.Encoding.UTF8.GetString(main.usbMonitorDat, 0, 3)
                If checkStr.Equals("*Lw") Then
                    Me.analyzeByteBuffer(main.usbMonitorDat)
                End If
            End If
        End SyncLock
    End Sub

    Public Sub setSendFlag(ByVal flag As Boolean)
        Me.fSendFlag = flag
    End Sub

    Private Sub TopMostCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopMostCheckBox.CheckedChanged
        Me.TopMost = Me.TopMostCheckBox.Checked
    End Sub

    ''' <summary>
    ''' Each area's type and name boxes are enabled only while its checkbox is checked, and the
    ''' play-state box also needs type 1 (scene).
    ''' </summary>
    Private Sub updatePlayControlState()
        Dim areaSettingFlag As Integer = main.SetupWindow.getAreaSettingParameter()
        Dim idx As Integer
        Dim areaCheckBox As CheckBox
        Dim nameComboBox As ComboBox, stateComboBox As ComboBox, typeComboBox As ComboBox
        Dim p() As Control

        For idx = 0 To 3
            p = Me.Controls.Find("AreaCheckBox_" & idx, True)
            areaCheckBox = DirectCast(p(0), CheckBox)
            p = Me.Controls.Find("typeComboBox_" & idx, True)
            typeComboBox = DirectCast(p(0), ComboBox)
            p = Me.Controls.Find("nameComboBox_" & idx, True)
            nameComboBox = DirectCast(p(0), ComboBox)
            p = Me.Controls.Find("PlayStateComboBox_" & idx, True)
            stateComboBox = DirectCast(p(0), ComboBox)

            typeComboBox.Enabled = areaCheckBox.Checked
            nameComboBox.Enabled = areaCheckBox.Checked
            stateComboBox.Enabled = areaCheckBox.Checked And typeComboBox.SelectedIndex = 1
        Next

        ' With area setting 0, area 0 is enabled whatever its checkbox says. This matches how Play
        ' and Stop always include it.
        If areaSettingFlag = 0 Then
            p = Me.Controls.Find("typeComboBox_0", True)
            typeComboBox = DirectCast(p(0), ComboBox)
            p = Me.Controls.Find("nameComboBox_0", True)
            nameComboBox = DirectCast(p(0), ComboBox)
            p = Me.Controls.Find("PlayStateComboBox_0", True)
            stateComboBox = DirectCast(p(0), ComboBox)

            typeComboBox.Enabled = True
            nameComboBox.Enabled = True
            stateComboBox.Enabled = typeComboBox.SelectedIndex = 1
        End If
    End Sub

    Private Sub AreaCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AreaCheckBox_0.CheckedChanged, AreaCheckBox_1.CheckedChanged, AreaCheckBox_2.CheckedChanged, AreaCheckBox_3.CheckedChanged
        Me.updatePlayControlState()
    End Sub

#Region "デリゲート宣言"

    ''' <summary>
    ''' Parameterless delegates used with BeginInvoke to run the matching methods on the UI thread.
    ''' </summary>
    Public Delegate Sub updateNameComboBoxDelegate()
    Public Delegate Sub updateButtonStringDelegate()
    Public Delegate Sub refreshAllDelegate()

#End Region


End Class
