<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RdmEventTimeLine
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
        Me.components = New System.ComponentModel.Container
        Me.WeekCheckBox_6 = New System.Windows.Forms.CheckBox
        Me.WeekCheckBox_0 = New System.Windows.Forms.CheckBox
        Me.WeekCheckBox_1 = New System.Windows.Forms.CheckBox
        Me.WeekCheckBox_2 = New System.Windows.Forms.CheckBox
        Me.WeekCheckBox_3 = New System.Windows.Forms.CheckBox
        Me.WeekCheckBox_4 = New System.Windows.Forms.CheckBox
        Me.WeekCheckBox_5 = New System.Windows.Forms.CheckBox
        Me.nameTextBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.selectCheckBox = New System.Windows.Forms.CheckBox
        Me.graphAreaPanelContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.graphAreaPanelContextMenuStrip_SelectCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.graphAreaPanelContextMenuStrip_RangeCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.graphAreaPanelContextMenuStrip_Paste = New System.Windows.Forms.ToolStripMenuItem
        Me.graphAreaPanelContextMenuStrip_Delete = New System.Windows.Forms.ToolStripMenuItem
        Me.useCalenderCheckBox = New System.Windows.Forms.CheckBox
        Me.startMonthComboBox = New System.Windows.Forms.ComboBox
        Me.startDayComboBox = New System.Windows.Forms.ComboBox
        Me.endMonthComboBox = New System.Windows.Forms.ComboBox
        Me.endDayComboBox = New System.Windows.Forms.ComboBox
        Me.upButton = New System.Windows.Forms.Button
        Me.downButton = New System.Windows.Forms.Button
        Me.EventNoLabel = New System.Windows.Forms.Label
        Me.eventTimeLineGraphObject = New LedColorPlayer.RdmEventTimeLineGraphObject
        Me.graphAreaPanelContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'WeekCheckBox_6
        '
        Me.WeekCheckBox_6.Appearance = System.Windows.Forms.Appearance.Button
        Me.WeekCheckBox_6.Location = New System.Drawing.Point(244, 77)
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
        Me.WeekCheckBox_0.Location = New System.Drawing.Point(34, 77)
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
        Me.WeekCheckBox_1.Location = New System.Drawing.Point(69, 77)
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
        Me.WeekCheckBox_2.Location = New System.Drawing.Point(104, 77)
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
        Me.WeekCheckBox_3.Location = New System.Drawing.Point(139, 77)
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
        Me.WeekCheckBox_4.Location = New System.Drawing.Point(174, 77)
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
        Me.WeekCheckBox_5.Location = New System.Drawing.Point(209, 77)
        Me.WeekCheckBox_5.Name = "WeekCheckBox_5"
        Me.WeekCheckBox_5.Size = New System.Drawing.Size(36, 24)
        Me.WeekCheckBox_5.TabIndex = 11
        Me.WeekCheckBox_5.Text = "土"
        Me.WeekCheckBox_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WeekCheckBox_5.UseVisualStyleBackColor = True
        '
        'nameTextBox
        '
        Me.nameTextBox.Location = New System.Drawing.Point(82, 29)
        Me.nameTextBox.MaxLength = 20
        Me.nameTextBox.Name = "nameTextBox"
        Me.nameTextBox.Size = New System.Drawing.Size(195, 19)
        Me.nameTextBox.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(162, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 12)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "～"
        '
        'selectCheckBox
        '
        Me.selectCheckBox.AutoSize = True
        Me.selectCheckBox.Location = New System.Drawing.Point(35, 31)
        Me.selectCheckBox.Name = "selectCheckBox"
        Me.selectCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.selectCheckBox.TabIndex = 17
        Me.selectCheckBox.UseVisualStyleBackColor = True
        '
        'graphAreaPanelContextMenuStrip
        '
        Me.graphAreaPanelContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.graphAreaPanelContextMenuStrip_SelectCopy, Me.graphAreaPanelContextMenuStrip_RangeCopy, Me.graphAreaPanelContextMenuStrip_Paste, Me.graphAreaPanelContextMenuStrip_Delete})
        Me.graphAreaPanelContextMenuStrip.Name = "graphAreaPanelContextMenuStrip"
        Me.graphAreaPanelContextMenuStrip.Size = New System.Drawing.Size(221, 114)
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
        'useCalenderCheckBox
        '
        Me.useCalenderCheckBox.AutoSize = True
        Me.useCalenderCheckBox.Location = New System.Drawing.Point(48, 57)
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
        Me.startMonthComboBox.Location = New System.Drawing.Point(64, 54)
        Me.startMonthComboBox.Name = "startMonthComboBox"
        Me.startMonthComboBox.Size = New System.Drawing.Size(48, 20)
        Me.startMonthComboBox.TabIndex = 21
        '
        'startDayComboBox
        '
        Me.startDayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.startDayComboBox.FormattingEnabled = True
        Me.startDayComboBox.Location = New System.Drawing.Point(112, 54)
        Me.startDayComboBox.Name = "startDayComboBox"
        Me.startDayComboBox.Size = New System.Drawing.Size(48, 20)
        Me.startDayComboBox.TabIndex = 22
        '
        'endMonthComboBox
        '
        Me.endMonthComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.endMonthComboBox.FormattingEnabled = True
        Me.endMonthComboBox.Items.AddRange(New Object() {"1月", "2月", "3月", "4月", "5月", "6月", "7月", "8月", "9月", "10月", "11月", "12月"})
        Me.endMonthComboBox.Location = New System.Drawing.Point(181, 54)
        Me.endMonthComboBox.Name = "endMonthComboBox"
        Me.endMonthComboBox.Size = New System.Drawing.Size(48, 20)
        Me.endMonthComboBox.TabIndex = 23
        '
        'endDayComboBox
        '
        Me.endDayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.endDayComboBox.FormattingEnabled = True
        Me.endDayComboBox.Location = New System.Drawing.Point(230, 54)
        Me.endDayComboBox.Name = "endDayComboBox"
        Me.endDayComboBox.Size = New System.Drawing.Size(48, 20)
        Me.endDayComboBox.TabIndex = 24
        '
        'upButton
        '
        Me.upButton.Location = New System.Drawing.Point(3, 31)
        Me.upButton.Name = "upButton"
        Me.upButton.Size = New System.Drawing.Size(24, 24)
        Me.upButton.TabIndex = 25
        Me.upButton.Text = "↑"
        Me.upButton.UseVisualStyleBackColor = True
        '
        'downButton
        '
        Me.downButton.Location = New System.Drawing.Point(3, 79)
        Me.downButton.Name = "downButton"
        Me.downButton.Size = New System.Drawing.Size(24, 24)
        Me.downButton.TabIndex = 26
        Me.downButton.Text = "↓"
        Me.downButton.UseVisualStyleBackColor = True
        '
        'EventNoLabel
        '
        Me.EventNoLabel.Location = New System.Drawing.Point(54, 33)
        Me.EventNoLabel.Name = "EventNoLabel"
        Me.EventNoLabel.Size = New System.Drawing.Size(23, 12)
        Me.EventNoLabel.TabIndex = 38
        Me.EventNoLabel.Text = "100"
        Me.EventNoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'eventTimeLineGraphObject
        '
        Me.eventTimeLineGraphObject.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.eventTimeLineGraphObject.Location = New System.Drawing.Point(306, 3)
        Me.eventTimeLineGraphObject.Name = "eventTimeLineGraphObject"
        Me.eventTimeLineGraphObject.Size = New System.Drawing.Size(211, 120)
        Me.eventTimeLineGraphObject.TabIndex = 28
        '
        'RdmEventTimeLine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.EventNoLabel)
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
        Me.Name = "RdmEventTimeLine"
        Me.Size = New System.Drawing.Size(537, 131)
        Me.graphAreaPanelContextMenuStrip.ResumeLayout(False)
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
    Friend WithEvents eventTimeLineGraphObject As LedColorPlayer.RdmEventTimeLineGraphObject
    Friend WithEvents EventNoLabel As System.Windows.Forms.Label

End Class
