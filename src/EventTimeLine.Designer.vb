<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventTimeLine
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.WeekCheckBox_6 = New System.Windows.Forms.CheckBox()
        Me.WeekCheckBox_0 = New System.Windows.Forms.CheckBox()
        Me.WeekCheckBox_1 = New System.Windows.Forms.CheckBox()
        Me.WeekCheckBox_2 = New System.Windows.Forms.CheckBox()
        Me.WeekCheckBox_3 = New System.Windows.Forms.CheckBox()
        Me.WeekCheckBox_4 = New System.Windows.Forms.CheckBox()
        Me.WeekCheckBox_5 = New System.Windows.Forms.CheckBox()
        Me.nameTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.selectCheckBox = New System.Windows.Forms.CheckBox()
        Me.graphAreaPanelContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.graphAreaPanelContextMenuStrip_SelectCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_RangeCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_ObjectLoop = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_LoopRelease = New System.Windows.Forms.ToolStripMenuItem()
        Me.useCalenderCheckBox = New System.Windows.Forms.CheckBox()
        Me.startMonthComboBox = New System.Windows.Forms.ComboBox()
        Me.startDayComboBox = New System.Windows.Forms.ComboBox()
        Me.endMonthComboBox = New System.Windows.Forms.ComboBox()
        Me.endDayComboBox = New System.Windows.Forms.ComboBox()
        Me.upButton = New System.Windows.Forms.Button()
        Me.downButton = New System.Windows.Forms.Button()
        Me.EventNoLabel = New System.Windows.Forms.Label()
        Me.eventTimeLineGraphObject = New LedColorPlayer.EventTimeLineGraphObject()
        Me.StartTimeLabel = New System.Windows.Forms.Label()
        Me.EndTimeLabel = New System.Windows.Forms.Label()
        Me.StartTimeHourComboBox = New System.Windows.Forms.ComboBox()
        Me.StartTimeMinComboBox = New System.Windows.Forms.ComboBox()
        Me.PlayTimeHourComboBox = New System.Windows.Forms.ComboBox()
        Me.PlayTimeMinComboBox = New System.Windows.Forms.ComboBox()
        Me.useTimeControlCheckBox = New System.Windows.Forms.CheckBox()
        Me.AreaSelectCheckBox_1 = New System.Windows.Forms.CheckBox()
        Me.AreaSelectCheckBox_2 = New System.Windows.Forms.CheckBox()
        Me.AreaSelectCheckBox_3 = New System.Windows.Forms.CheckBox()
        Me.AreaSelectCheckBox_4 = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.graphAreaPanelContextMenuStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WeekCheckBox_6
        '
        Me.WeekCheckBox_6.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_6.Location = New System.Drawing.Point(244, 62)
        Me.WeekCheckBox_6.Name = "WeekCheckBox_6"
        Me.WeekCheckBox_6.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_6.TabIndex = 5
        Me.WeekCheckBox_6.Text = "日"
        Me.WeekCheckBox_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_6.UseVisualStyleBackColor = True
        '
        'WeekCheckBox_0
        '
        Me.WeekCheckBox_0.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_0.Location = New System.Drawing.Point(34, 62)
        Me.WeekCheckBox_0.Name = "WeekCheckBox_0"
        Me.WeekCheckBox_0.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_0.TabIndex = 6
        Me.WeekCheckBox_0.Text = "月"
        Me.WeekCheckBox_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_0.UseVisualStyleBackColor = True
        '
        'WeekCheckBox_1
        '
        Me.WeekCheckBox_1.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_1.Location = New System.Drawing.Point(69, 62)
        Me.WeekCheckBox_1.Name = "WeekCheckBox_1"
        Me.WeekCheckBox_1.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_1.TabIndex = 7
        Me.WeekCheckBox_1.Text = "火"
        Me.WeekCheckBox_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_1.UseVisualStyleBackColor = True
        '
        'WeekCheckBox_2
        '
        Me.WeekCheckBox_2.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_2.Location = New System.Drawing.Point(104, 62)
        Me.WeekCheckBox_2.Name = "WeekCheckBox_2"
        Me.WeekCheckBox_2.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_2.TabIndex = 8
        Me.WeekCheckBox_2.Text = "水"
        Me.WeekCheckBox_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_2.UseVisualStyleBackColor = True
        '
        'WeekCheckBox_3
        '
        Me.WeekCheckBox_3.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_3.Location = New System.Drawing.Point(139, 62)
        Me.WeekCheckBox_3.Name = "WeekCheckBox_3"
        Me.WeekCheckBox_3.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_3.TabIndex = 9
        Me.WeekCheckBox_3.Text = "木"
        Me.WeekCheckBox_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_3.UseVisualStyleBackColor = True
        '
        'WeekCheckBox_4
        '
        Me.WeekCheckBox_4.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_4.Location = New System.Drawing.Point(174, 62)
        Me.WeekCheckBox_4.Name = "WeekCheckBox_4"
        Me.WeekCheckBox_4.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_4.TabIndex = 10
        Me.WeekCheckBox_4.Text = "金"
        Me.WeekCheckBox_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_4.UseVisualStyleBackColor = True
        '
        'WeekCheckBox_5
        '
        Me.WeekCheckBox_5.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_5.Location = New System.Drawing.Point(209, 62)
        Me.WeekCheckBox_5.Name = "WeekCheckBox_5"
        Me.WeekCheckBox_5.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_5.TabIndex = 11
        Me.WeekCheckBox_5.Text = "土"
        Me.WeekCheckBox_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_5.UseVisualStyleBackColor = True
        '
        'nameTextBox
        '
        Me.nameTextBox.Location = New System.Drawing.Point(82, 14)
        Me.nameTextBox.MaxLength = 20
        Me.nameTextBox.Name = "nameTextBox"
        Me.nameTextBox.Size = New System.Drawing.Size(195, 19)
        Me.nameTextBox.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(162, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 12)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "～"
        '
        'selectCheckBox
        '
        Me.selectCheckBox.AutoSize = True
        Me.selectCheckBox.Location = New System.Drawing.Point(35, 16)
        Me.selectCheckBox.Name = "selectCheckBox"
        Me.selectCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.selectCheckBox.TabIndex = 17
        Me.selectCheckBox.UseVisualStyleBackColor = True
        '
        'graphAreaPanelContextMenuStrip
        '
        Me.graphAreaPanelContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.graphAreaPanelContextMenuStrip_SelectCopy, Me.graphAreaPanelContextMenuStrip_RangeCopy, Me.graphAreaPanelContextMenuStrip_Paste, Me.graphAreaPanelContextMenuStrip_Delete, Me.graphAreaPanelContextMenuStrip_ObjectLoop, Me.graphAreaPanelContextMenuStrip_LoopRelease})
        Me.graphAreaPanelContextMenuStrip.Name = "graphAreaPanelContextMenuStrip"
        Me.graphAreaPanelContextMenuStrip.Size = New System.Drawing.Size(221, 136)
        '
        'graphAreaPanelContextMenuStrip_SelectCopy
        '
        Me.graphAreaPanelContextMenuStrip_SelectCopy.Name = "graphAreaPanelContextMenuStrip_SelectCopy"
        Me.graphAreaPanelContextMenuStrip_SelectCopy.Size = New System.Drawing.Size(220, 22)
        Me.graphAreaPanelContextMenuStrip_SelectCopy.Text = "選択オブジェクトをコピー"
        '
        'graphAreaPanelContextMenuStrip_RangeCopy
        '
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Name = "graphAreaPanelContextMenuStrip_RangeCopy"
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Size = New System.Drawing.Size(220, 22)
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Text = "選択範囲をコピー"
        '
        'graphAreaPanelContextMenuStrip_Paste
        '
        Me.graphAreaPanelContextMenuStrip_Paste.Name = "graphAreaPanelContextMenuStrip_Paste"
        Me.graphAreaPanelContextMenuStrip_Paste.Size = New System.Drawing.Size(220, 22)
        Me.graphAreaPanelContextMenuStrip_Paste.Text = "貼り付け"
        '
        'graphAreaPanelContextMenuStrip_Delete
        '
        Me.graphAreaPanelContextMenuStrip_Delete.Name = "graphAreaPanelContextMenuStrip_Delete"
        Me.graphAreaPanelContextMenuStrip_Delete.Size = New System.Drawing.Size(220, 22)
        Me.graphAreaPanelContextMenuStrip_Delete.Text = "削除"
        '
        'graphAreaPanelContextMenuStrip_ObjectLoop
        '
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Name = "graphAreaPanelContextMenuStrip_ObjectLoop"
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Size = New System.Drawing.Size(220, 22)
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Text = "ループ設定"
        '
        'graphAreaPanelContextMenuStrip_LoopRelease
        '
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Name = "graphAreaPanelContextMenuStrip_LoopRelease"
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Size = New System.Drawing.Size(220, 22)
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Text = "ループ解除"
        '
        'useCalenderCheckBox
        '
        Me.useCalenderCheckBox.AutoSize = True
        Me.useCalenderCheckBox.Location = New System.Drawing.Point(48, 42)
        Me.useCalenderCheckBox.Name = "useCalenderCheckBox"
        Me.useCalenderCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.useCalenderCheckBox.TabIndex = 20
        Me.useCalenderCheckBox.UseVisualStyleBackColor = True
        '
        'startMonthComboBox
        '
        Me.startMonthComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.startMonthComboBox.FormattingEnabled = True
        Me.startMonthComboBox.Items.AddRange(New Object() {"1月", "2月", "3月", "4月", "5月", "6月", "7月", "8月", "9月", "10月", "11月", "12月"})
        Me.startMonthComboBox.Location = New System.Drawing.Point(64, 39)
        Me.startMonthComboBox.Name = "startMonthComboBox"
        Me.startMonthComboBox.Size = New System.Drawing.Size(48, 20)
        Me.startMonthComboBox.TabIndex = 21
        '
        'startDayComboBox
        '
        Me.startDayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.startDayComboBox.FormattingEnabled = True
        Me.startDayComboBox.Location = New System.Drawing.Point(112, 39)
        Me.startDayComboBox.Name = "startDayComboBox"
        Me.startDayComboBox.Size = New System.Drawing.Size(48, 20)
        Me.startDayComboBox.TabIndex = 22
        '
        'endMonthComboBox
        '
        Me.endMonthComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.endMonthComboBox.FormattingEnabled = True
        Me.endMonthComboBox.Items.AddRange(New Object() {"1月", "2月", "3月", "4月", "5月", "6月", "7月", "8月", "9月", "10月", "11月", "12月"})
        Me.endMonthComboBox.Location = New System.Drawing.Point(181, 39)
        Me.endMonthComboBox.Name = "endMonthComboBox"
        Me.endMonthComboBox.Size = New System.Drawing.Size(48, 20)
        Me.endMonthComboBox.TabIndex = 23
        '
        'endDayComboBox
        '
        Me.endDayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.endDayComboBox.FormattingEnabled = True
        Me.endDayComboBox.Location = New System.Drawing.Point(230, 39)
        Me.endDayComboBox.Name = "endDayComboBox"
        Me.endDayComboBox.Size = New System.Drawing.Size(48, 20)
        Me.endDayComboBox.TabIndex = 24
        '
        'upButton
        '
        Me.upButton.Location = New System.Drawing.Point(3, 16)
        Me.upButton.Name = "upButton"
        Me.upButton.Size = New System.Drawing.Size(24, 24)
        Me.upButton.TabIndex = 25
        Me.upButton.Text = "↑"
        Me.upButton.UseVisualStyleBackColor = True
        '
        'downButton
        '
        Me.downButton.Location = New System.Drawing.Point(3, 64)
        Me.downButton.Name = "downButton"
        Me.downButton.Size = New System.Drawing.Size(24, 24)
        Me.downButton.TabIndex = 26
        Me.downButton.Text = "↓"
        Me.downButton.UseVisualStyleBackColor = True
        '
        'EventNoLabel
        '
        Me.EventNoLabel.Location = New System.Drawing.Point(54, 18)
        Me.EventNoLabel.Name = "EventNoLabel"
        Me.EventNoLabel.Size = New System.Drawing.Size(23, 12)
        Me.EventNoLabel.TabIndex = 38
        Me.EventNoLabel.Text = "100"
        Me.EventNoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'eventTimeLineGraphObject
        '
        Me.eventTimeLineGraphObject.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.eventTimeLineGraphObject.Location = New System.Drawing.Point(509, 3)
        Me.eventTimeLineGraphObject.Name = "eventTimeLineGraphObject"
        Me.eventTimeLineGraphObject.Size = New System.Drawing.Size(211, 120)
        Me.eventTimeLineGraphObject.TabIndex = 28
        '
        'StartTimeLabel
        '
        Me.StartTimeLabel.AutoSize = True
        Me.StartTimeLabel.Location = New System.Drawing.Point(316, 45)
        Me.StartTimeLabel.Name = "StartTimeLabel"
        Me.StartTimeLabel.Size = New System.Drawing.Size(53, 12)
        Me.StartTimeLabel.TabIndex = 29
        Me.StartTimeLabel.Text = "開始時刻"
        '
        'EndTimeLabel
        '
        Me.EndTimeLabel.AutoSize = True
        Me.EndTimeLabel.Location = New System.Drawing.Point(316, 68)
        Me.EndTimeLabel.Name = "EndTimeLabel"
        Me.EndTimeLabel.Size = New System.Drawing.Size(53, 12)
        Me.EndTimeLabel.TabIndex = 30
        Me.EndTimeLabel.Text = "再生時間"
        '
        'StartTimeHourComboBox
        '
        Me.StartTimeHourComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartTimeHourComboBox.FormattingEnabled = True
        Me.StartTimeHourComboBox.Items.AddRange(New Object() {"0時", "1時", "2時", "3時", "4時", "5時", "6時", "7時", "8時", "9時", "10時", "11時", "12時", "13時", "14時", "15時", "16時", "17時", "18時", "19時", "20時", "21時", "22時", "23時"})
        Me.StartTimeHourComboBox.Location = New System.Drawing.Point(375, 42)
        Me.StartTimeHourComboBox.Name = "StartTimeHourComboBox"
        Me.StartTimeHourComboBox.Size = New System.Drawing.Size(58, 20)
        Me.StartTimeHourComboBox.TabIndex = 31
        '
        'StartTimeMinComboBox
        '
        Me.StartTimeMinComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartTimeMinComboBox.FormattingEnabled = True
        Me.StartTimeMinComboBox.Items.AddRange(New Object() {"0分", "1分", "2分", "3分", "4分", "5分", "6分", "7分", "8分", "9分", "10分", "11分", "12分", "13分", "14分", "15分", "16分", "17分", "18分", "19分", "20分", "21分", "22分", "23分", "24分", "25分", "26分", "27分", "28分", "29分", "30分", "31分", "32分", "33分", "34分", "35分", "36分", "37分", "38分", "39分", "40分", "41分", "42分", "43分", "44分", "45分", "46分", "47分", "48分", "49分", "50分", "51分", "52分", "53分", "54分", "55分", "56分", "57分", "58分", "59分"})
        Me.StartTimeMinComboBox.Location = New System.Drawing.Point(439, 42)
        Me.StartTimeMinComboBox.Name = "StartTimeMinComboBox"
        Me.StartTimeMinComboBox.Size = New System.Drawing.Size(48, 20)
        Me.StartTimeMinComboBox.TabIndex = 32
        '
        'PlayTimeHourComboBox
        '
        Me.PlayTimeHourComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlayTimeHourComboBox.FormattingEnabled = True
        Me.PlayTimeHourComboBox.Items.AddRange(New Object() {"0時間", "1時間", "2時間", "3時間", "4時間", "5時間", "6時間", "7時間", "8時間", "9時間", "10時間", "11時間", "12時間", "13時間", "14時間", "15時間", "16時間", "17時間", "18時間", "19時間", "20時間", "21時間", "22時間", "23時間"})
        Me.PlayTimeHourComboBox.Location = New System.Drawing.Point(375, 65)
        Me.PlayTimeHourComboBox.Name = "PlayTimeHourComboBox"
        Me.PlayTimeHourComboBox.Size = New System.Drawing.Size(58, 20)
        Me.PlayTimeHourComboBox.TabIndex = 33
        '
        'PlayTimeMinComboBox
        '
        Me.PlayTimeMinComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlayTimeMinComboBox.FormattingEnabled = True
        Me.PlayTimeMinComboBox.Items.AddRange(New Object() {"0分", "1分", "2分", "3分", "4分", "5分", "6分", "7分", "8分", "9分", "10分", "11分", "12分", "13分", "14分", "15分", "16分", "17分", "18分", "19分", "20分", "21分", "22分", "23分", "24分", "25分", "26分", "27分", "28分", "29分", "30分", "31分", "32分", "33分", "34分", "35分", "36分", "37分", "38分", "39分", "40分", "41分", "42分", "43分", "44分", "45分", "46分", "47分", "48分", "49分", "50分", "51分", "52分", "53分", "54分", "55分", "56分", "57分", "58分", "59分"})
        Me.PlayTimeMinComboBox.Location = New System.Drawing.Point(439, 65)
        Me.PlayTimeMinComboBox.Name = "PlayTimeMinComboBox"
        Me.PlayTimeMinComboBox.Size = New System.Drawing.Size(48, 20)
        Me.PlayTimeMinComboBox.TabIndex = 34
        '
        'useTimeControlCheckBox
        '
        Me.useTimeControlCheckBox.AutoSize = True
        Me.useTimeControlCheckBox.Location = New System.Drawing.Point(294, 55)
        Me.useTimeControlCheckBox.Name = "useTimeControlCheckBox"
        Me.useTimeControlCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.useTimeControlCheckBox.TabIndex = 35
        Me.useTimeControlCheckBox.UseVisualStyleBackColor = True
        '
        'AreaSelectCheckBox_1
        '
        Me.AreaSelectCheckBox_1.AutoSize = True
        Me.AreaSelectCheckBox_1.Location = New System.Drawing.Point(6, 5)
        Me.AreaSelectCheckBox_1.Name = "AreaSelectCheckBox_1"
        Me.AreaSelectCheckBox_1.Size = New System.Drawing.Size(55, 16)
        Me.AreaSelectCheckBox_1.TabIndex = 0
        Me.AreaSelectCheckBox_1.Text = "エリア1"
        Me.AreaSelectCheckBox_1.UseVisualStyleBackColor = True
        '
        'AreaSelectCheckBox_2
        '
        Me.AreaSelectCheckBox_2.AutoSize = True
        Me.AreaSelectCheckBox_2.Location = New System.Drawing.Point(62, 5)
        Me.AreaSelectCheckBox_2.Name = "AreaSelectCheckBox_2"
        Me.AreaSelectCheckBox_2.Size = New System.Drawing.Size(55, 16)
        Me.AreaSelectCheckBox_2.TabIndex = 1
        Me.AreaSelectCheckBox_2.Text = "エリア2"
        Me.AreaSelectCheckBox_2.UseVisualStyleBackColor = True
        '
        'AreaSelectCheckBox_3
        '
        Me.AreaSelectCheckBox_3.AutoSize = True
        Me.AreaSelectCheckBox_3.Location = New System.Drawing.Point(124, 5)
        Me.AreaSelectCheckBox_3.Name = "AreaSelectCheckBox_3"
        Me.AreaSelectCheckBox_3.Size = New System.Drawing.Size(55, 16)
        Me.AreaSelectCheckBox_3.TabIndex = 2
        Me.AreaSelectCheckBox_3.Text = "エリア3"
        Me.AreaSelectCheckBox_3.UseVisualStyleBackColor = True
        '
        'AreaSelectCheckBox_4
        '
        Me.AreaSelectCheckBox_4.AutoSize = True
        Me.AreaSelectCheckBox_4.Location = New System.Drawing.Point(180, 5)
        Me.AreaSelectCheckBox_4.Name = "AreaSelectCheckBox_4"
        Me.AreaSelectCheckBox_4.Size = New System.Drawing.Size(55, 16)
        Me.AreaSelectCheckBox_4.TabIndex = 3
        Me.AreaSelectCheckBox_4.Text = "エリア4"
        Me.AreaSelectCheckBox_4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.AreaSelectCheckBox_4)
        Me.Panel1.Controls.Add(Me.AreaSelectCheckBox_3)
        Me.Panel1.Controls.Add(Me.AreaSelectCheckBox_2)
        Me.Panel1.Controls.Add(Me.AreaSelectCheckBox_1)
        Me.Panel1.Location = New System.Drawing.Point(40, 95)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(237, 25)
        Me.Panel1.TabIndex = 38
        '
        'EventTimeLine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.EventNoLabel)
        Me.Controls.Add(Me.useTimeControlCheckBox)
        Me.Controls.Add(Me.PlayTimeMinComboBox)
        Me.Controls.Add(Me.PlayTimeHourComboBox)
        Me.Controls.Add(Me.StartTimeMinComboBox)
        Me.Controls.Add(Me.StartTimeHourComboBox)
        Me.Controls.Add(Me.EndTimeLabel)
        Me.Controls.Add(Me.StartTimeLabel)
        Me.Controls.Add(Me.eventTimeLineGraphObject)
        Me.Controls.Add(Me.downButton)
        Me.Controls.Add(Me.upButton)
        Me.Controls.Add(Me.endDayComboBox)
        Me.Controls.Add(Me.endMonthComboBox)
        Me.Controls.Add(Me.startDayComboBox)
        Me.Controls.Add(Me.startMonthComboBox)
        Me.Controls.Add(Me.useCalenderCheckBox)
        Me.Controls.Add(Me.selectCheckBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nameTextBox)
        Me.Controls.Add(Me.WeekCheckBox_5)
        Me.Controls.Add(Me.WeekCheckBox_4)
        Me.Controls.Add(Me.WeekCheckBox_3)
        Me.Controls.Add(Me.WeekCheckBox_2)
        Me.Controls.Add(Me.WeekCheckBox_1)
        Me.Controls.Add(Me.WeekCheckBox_0)
        Me.Controls.Add(Me.WeekCheckBox_6)
        Me.Name = "EventTimeLine"
        Me.Size = New System.Drawing.Size(753, 129)
        Me.graphAreaPanelContextMenuStrip.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WeekCheckBox_6 As System.Windows.Forms.CheckBox
    Friend WithEvents WeekCheckBox_0 As System.Windows.Forms.CheckBox
    Friend WithEvents WeekCheckBox_1 As System.Windows.Forms.CheckBox
    Friend WithEvents WeekCheckBox_2 As System.Windows.Forms.CheckBox
    Friend WithEvents WeekCheckBox_3 As System.Windows.Forms.CheckBox
    Friend WithEvents WeekCheckBox_4 As System.Windows.Forms.CheckBox
    Friend WithEvents WeekCheckBox_5 As System.Windows.Forms.CheckBox
    Friend WithEvents nameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents selectCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents graphAreaPanelContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents graphAreaPanelContextMenuStrip_SelectCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_RangeCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents useCalenderCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents startMonthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents startDayComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents endMonthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents endDayComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents graphAreaPanelContextMenuStrip_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents upButton As System.Windows.Forms.Button
    Friend WithEvents downButton As System.Windows.Forms.Button
    Friend WithEvents eventTimeLineGraphObject As EventTimeLineGraphObject
    Friend WithEvents graphAreaPanelContextMenuStrip_ObjectLoop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_LoopRelease As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EventNoLabel As System.Windows.Forms.Label
    Friend WithEvents StartTimeLabel As System.Windows.Forms.Label
    Friend WithEvents EndTimeLabel As System.Windows.Forms.Label
    Friend WithEvents StartTimeHourComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents StartTimeMinComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PlayTimeHourComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PlayTimeMinComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents useTimeControlCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AreaSelectCheckBox_1 As System.Windows.Forms.CheckBox
    Friend WithEvents AreaSelectCheckBox_2 As System.Windows.Forms.CheckBox
    Friend WithEvents AreaSelectCheckBox_3 As System.Windows.Forms.CheckBox
    Friend WithEvents AreaSelectCheckBox_4 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
