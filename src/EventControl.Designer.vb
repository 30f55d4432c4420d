<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventControl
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
        Me.scrollTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScrollUpTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScrollRightTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScrollLeftTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScrollDownTimer = New System.Windows.Forms.Timer(Me.components)
        Me.backgroundWorker = New System.ComponentModel.BackgroundWorker
        Me.CustomPanel2 = New LedColorPlayer.customPanel
        Me.leftTimeMoveButton = New System.Windows.Forms.Button
        Me.rightTimeMoveButton = New System.Windows.Forms.Button
        Me.viewMainProgramTimeLine = New LedColorPlayer.EventTimeLineGraphObject
        Me.SimulationControlPanel = New LedColorPlayer.SimulationControlPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TimePatternButton_3 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_11 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_8 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_2 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_7 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_0 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_4 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_6 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_5 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_10 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_9 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_1 = New System.Windows.Forms.RadioButton
        Me.graphScrollBar = New System.Windows.Forms.HScrollBar
        Me.timeLineBasePanel = New LedColorPlayer.customPanel
        Me.DayAcrossSettingButton = New System.Windows.Forms.Button
        Me.CalendarButton = New System.Windows.Forms.Button
        Me.AddEventButton = New System.Windows.Forms.Button
        Me.CopyEventButton = New System.Windows.Forms.Button
        Me.clearSelectButton = New System.Windows.Forms.Button
        Me.RemoveEventButton = New System.Windows.Forms.Button
        Me.eventTimeLineCanvasBase = New LedColorPlayer.customPanel
        Me.eventTimeLineCanvas = New LedColorPlayer.customPanel
        Me.CustomPanel2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.timeLineBasePanel.SuspendLayout()
        Me.eventTimeLineCanvasBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'AutoScrollUpTimer
        '
        Me.AutoScrollUpTimer.Interval = 5
        '
        'AutoScrollRightTimer
        '
        Me.AutoScrollRightTimer.Interval = 5
        '
        'AutoScrollLeftTimer
        '
        Me.AutoScrollLeftTimer.Interval = 5
        '
        'AutoScrollDownTimer
        '
        Me.AutoScrollDownTimer.Interval = 5
        '
        'CustomPanel2
        '
        Me.CustomPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.CustomPanel2.BackColor = System.Drawing.Color.LightGray
        Me.CustomPanel2.Controls.Add(Me.leftTimeMoveButton)
        Me.CustomPanel2.Controls.Add(Me.rightTimeMoveButton)
        Me.CustomPanel2.Controls.Add(Me.viewMainProgramTimeLine)
        Me.CustomPanel2.Controls.Add(Me.SimulationControlPanel)
        Me.CustomPanel2.Controls.Add(Me.Panel2)
        Me.CustomPanel2.Controls.Add(Me.graphScrollBar)
        Me.CustomPanel2.Controls.Add(Me.timeLineBasePanel)
        Me.CustomPanel2.Location = New System.Drawing.Point(0, 0)
        Me.CustomPanel2.Name = "CustomPanel2"
        Me.CustomPanel2.Size = New System.Drawing.Size(683, 381)
        Me.CustomPanel2.TabIndex = 1
        '
        'leftTimeMoveButton
        '
        Me.leftTimeMoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.leftTimeMoveButton.Image = My.Resources.Resources.ArrowLeft
        Me.leftTimeMoveButton.Location = New System.Drawing.Point(566, 55)
        Me.leftTimeMoveButton.Name = "leftTimeMoveButton"
        Me.leftTimeMoveButton.Size = New System.Drawing.Size(27, 27)
        Me.leftTimeMoveButton.TabIndex = 53
        Me.leftTimeMoveButton.UseVisualStyleBackColor = True
        '
        'rightTimeMoveButton
        '
        Me.rightTimeMoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rightTimeMoveButton.Image = My.Resources.Resources.ArrowRight
        Me.rightTimeMoveButton.Location = New System.Drawing.Point(596, 55)
        Me.rightTimeMoveButton.Name = "rightTimeMoveButton"
        Me.rightTimeMoveButton.Size = New System.Drawing.Size(27, 27)
        Me.rightTimeMoveButton.TabIndex = 52
        Me.rightTimeMoveButton.UseVisualStyleBackColor = True
        '
        'viewMainProgramTimeLine
        '
        Me.viewMainProgramTimeLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.viewMainProgramTimeLine.Location = New System.Drawing.Point(507, 3)
        Me.viewMainProgramTimeLine.Margin = New System.Windows.Forms.Padding(4)
        Me.viewMainProgramTimeLine.Name = "viewMainProgramTimeLine"
        Me.viewMainProgramTimeLine.Size = New System.Drawing.Size(177, 133)
        Me.viewMainProgramTimeLine.TabIndex = 40
        '
        'SimulationControlPanel
        '
        Me.SimulationControlPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimulationControlPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SimulationControlPanel.BackColor = System.Drawing.Color.Silver
        Me.SimulationControlPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SimulationControlPanel.Location = New System.Drawing.Point(314, 28)
        Me.SimulationControlPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.SimulationControlPanel.Name = "SimulationControlPanel"
        Me.SimulationControlPanel.Size = New System.Drawing.Size(189, 85)
        Me.SimulationControlPanel.TabIndex = 38
        '
        'Panel2
        '
        Me.Panel2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Panel2.Controls.Add(Me.TimePatternButton_3)
        Me.Panel2.Controls.Add(Me.TimePatternButton_11)
        Me.Panel2.Controls.Add(Me.TimePatternButton_8)
        Me.Panel2.Controls.Add(Me.TimePatternButton_2)
        Me.Panel2.Controls.Add(Me.TimePatternButton_7)
        Me.Panel2.Controls.Add(Me.TimePatternButton_0)
        Me.Panel2.Controls.Add(Me.TimePatternButton_4)
        Me.Panel2.Controls.Add(Me.TimePatternButton_6)
        Me.Panel2.Controls.Add(Me.TimePatternButton_5)
        Me.Panel2.Controls.Add(Me.TimePatternButton_10)
        Me.Panel2.Controls.Add(Me.TimePatternButton_9)
        Me.Panel2.Controls.Add(Me.TimePatternButton_1)
        Me.Panel2.Location = New System.Drawing.Point(4, 27)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(303, 62)
        Me.Panel2.TabIndex = 37
        '
        'TimePatternButton_3
        '
        Me.TimePatternButton_3.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_3.Location = New System.Drawing.Point(101, 31)
        Me.TimePatternButton_3.Name = "TimePatternButton_3"
        Me.TimePatternButton_3.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_3.TabIndex = 23
        Me.TimePatternButton_3.TabStop = True
        Me.TimePatternButton_3.Text = "3時間"
        Me.TimePatternButton_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_3.UseVisualStyleBackColor = True
        '
        'TimePatternButton_11
        '
        Me.TimePatternButton_11.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_11.Location = New System.Drawing.Point(1, 4)
        Me.TimePatternButton_11.Name = "TimePatternButton_11"
        Me.TimePatternButton_11.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_11.TabIndex = 22
        Me.TimePatternButton_11.TabStop = True
        Me.TimePatternButton_11.Text = "3秒"
        Me.TimePatternButton_11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_11.UseVisualStyleBackColor = True
        '
        'TimePatternButton_8
        '
        Me.TimePatternButton_8.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_8.Location = New System.Drawing.Point(151, 4)
        Me.TimePatternButton_8.Name = "TimePatternButton_8"
        Me.TimePatternButton_8.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_8.TabIndex = 21
        Me.TimePatternButton_8.TabStop = True
        Me.TimePatternButton_8.Text = "3分"
        Me.TimePatternButton_8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_8.UseVisualStyleBackColor = True
        '
        'TimePatternButton_2
        '
        Me.TimePatternButton_2.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_2.Location = New System.Drawing.Point(151, 31)
        Me.TimePatternButton_2.Name = "TimePatternButton_2"
        Me.TimePatternButton_2.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_2.TabIndex = 14
        Me.TimePatternButton_2.TabStop = True
        Me.TimePatternButton_2.Text = "6時間"
        Me.TimePatternButton_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_2.UseVisualStyleBackColor = True
        '
        'TimePatternButton_7
        '
        Me.TimePatternButton_7.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_7.Location = New System.Drawing.Point(201, 4)
        Me.TimePatternButton_7.Name = "TimePatternButton_7"
        Me.TimePatternButton_7.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_7.TabIndex = 18
        Me.TimePatternButton_7.TabStop = True
        Me.TimePatternButton_7.Text = "6分"
        Me.TimePatternButton_7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_7.UseVisualStyleBackColor = True
        '
        'TimePatternButton_0
        '
        Me.TimePatternButton_0.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_0.Location = New System.Drawing.Point(251, 31)
        Me.TimePatternButton_0.Name = "TimePatternButton_0"
        Me.TimePatternButton_0.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_0.TabIndex = 12
        Me.TimePatternButton_0.TabStop = True
        Me.TimePatternButton_0.Text = "24時間"
        Me.TimePatternButton_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_0.UseVisualStyleBackColor = True
        '
        'TimePatternButton_4
        '
        Me.TimePatternButton_4.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_4.Location = New System.Drawing.Point(51, 31)
        Me.TimePatternButton_4.Name = "TimePatternButton_4"
        Me.TimePatternButton_4.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_4.TabIndex = 15
        Me.TimePatternButton_4.TabStop = True
        Me.TimePatternButton_4.Text = "1時間"
        Me.TimePatternButton_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_4.UseVisualStyleBackColor = True
        '
        'TimePatternButton_6
        '
        Me.TimePatternButton_6.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_6.Location = New System.Drawing.Point(251, 4)
        Me.TimePatternButton_6.Name = "TimePatternButton_6"
        Me.TimePatternButton_6.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_6.TabIndex = 17
        Me.TimePatternButton_6.TabStop = True
        Me.TimePatternButton_6.Text = "12分"
        Me.TimePatternButton_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_6.UseVisualStyleBackColor = True
        '
        'TimePatternButton_5
        '
        Me.TimePatternButton_5.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_5.Location = New System.Drawing.Point(1, 31)
        Me.TimePatternButton_5.Name = "TimePatternButton_5"
        Me.TimePatternButton_5.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_5.TabIndex = 16
        Me.TimePatternButton_5.TabStop = True
        Me.TimePatternButton_5.Text = "30分"
        Me.TimePatternButton_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_5.UseVisualStyleBackColor = True
        '
        'TimePatternButton_10
        '
        Me.TimePatternButton_10.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_10.Location = New System.Drawing.Point(51, 4)
        Me.TimePatternButton_10.Name = "TimePatternButton_10"
        Me.TimePatternButton_10.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_10.TabIndex = 20
        Me.TimePatternButton_10.TabStop = True
        Me.TimePatternButton_10.Text = "12秒"
        Me.TimePatternButton_10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_10.UseVisualStyleBackColor = True
        '
        'TimePatternButton_9
        '
        Me.TimePatternButton_9.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_9.Location = New System.Drawing.Point(101, 4)
        Me.TimePatternButton_9.Name = "TimePatternButton_9"
        Me.TimePatternButton_9.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_9.TabIndex = 19
        Me.TimePatternButton_9.TabStop = True
        Me.TimePatternButton_9.Text = "1分"
        Me.TimePatternButton_9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_9.UseVisualStyleBackColor = True
        '
        'TimePatternButton_1
        '
        Me.TimePatternButton_1.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_1.Location = New System.Drawing.Point(201, 31)
        Me.TimePatternButton_1.Name = "TimePatternButton_1"
        Me.TimePatternButton_1.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_1.TabIndex = 13
        Me.TimePatternButton_1.TabStop = True
        Me.TimePatternButton_1.Text = "12時間"
        Me.TimePatternButton_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_1.UseVisualStyleBackColor = True
        '
        'graphScrollBar
        '
        Me.graphScrollBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphScrollBar.Location = New System.Drawing.Point(6, 97)
        Me.graphScrollBar.Name = "graphScrollBar"
        Me.graphScrollBar.Size = New System.Drawing.Size(302, 17)
        Me.graphScrollBar.TabIndex = 36
        '
        'timeLineBasePanel
        '
        Me.timeLineBasePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.timeLineBasePanel.AutoScroll = True
        Me.timeLineBasePanel.Controls.Add(Me.DayAcrossSettingButton)
        Me.timeLineBasePanel.Controls.Add(Me.CalendarButton)
        Me.timeLineBasePanel.Controls.Add(Me.AddEventButton)
        Me.timeLineBasePanel.Controls.Add(Me.CopyEventButton)
        Me.timeLineBasePanel.Controls.Add(Me.clearSelectButton)
        Me.timeLineBasePanel.Controls.Add(Me.RemoveEventButton)
        Me.timeLineBasePanel.Controls.Add(Me.eventTimeLineCanvasBase)
        Me.timeLineBasePanel.Location = New System.Drawing.Point(0, 138)
        Me.timeLineBasePanel.Name = "timeLineBasePanel"
        Me.timeLineBasePanel.Size = New System.Drawing.Size(683, 243)
        Me.timeLineBasePanel.TabIndex = 33
        '
        'DayAcrossSettingButton
        '
        Me.DayAcrossSettingButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DayAcrossSettingButton.Location = New System.Drawing.Point(90, 211)
        Me.DayAcrossSettingButton.Name = "DayAcrossSettingButton"
        Me.DayAcrossSettingButton.Size = New System.Drawing.Size(100, 23)
        Me.DayAcrossSettingButton.TabIndex = 36
        Me.DayAcrossSettingButton.Text = "基点時間設定"
        Me.DayAcrossSettingButton.UseVisualStyleBackColor = True
        '
        'CalendarButton
        '
        Me.CalendarButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalendarButton.Location = New System.Drawing.Point(196, 211)
        Me.CalendarButton.Name = "CalendarButton"
        Me.CalendarButton.Size = New System.Drawing.Size(75, 23)
        Me.CalendarButton.TabIndex = 35
        Me.CalendarButton.Text = "カレンダー"
        Me.CalendarButton.UseVisualStyleBackColor = True
        '
        'AddEventButton
        '
        Me.AddEventButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddEventButton.Location = New System.Drawing.Point(369, 211)
        Me.AddEventButton.Name = "AddEventButton"
        Me.AddEventButton.Size = New System.Drawing.Size(80, 23)
        Me.AddEventButton.TabIndex = 31
        Me.AddEventButton.Text = "新規"
        Me.AddEventButton.UseVisualStyleBackColor = True
        '
        'CopyEventButton
        '
        Me.CopyEventButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CopyEventButton.Location = New System.Drawing.Point(456, 211)
        Me.CopyEventButton.Name = "CopyEventButton"
        Me.CopyEventButton.Size = New System.Drawing.Size(86, 23)
        Me.CopyEventButton.TabIndex = 34
        Me.CopyEventButton.Text = "コピー"
        Me.CopyEventButton.UseVisualStyleBackColor = True
        '
        'clearSelectButton
        '
        Me.clearSelectButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clearSelectButton.Location = New System.Drawing.Point(277, 211)
        Me.clearSelectButton.Name = "clearSelectButton"
        Me.clearSelectButton.Size = New System.Drawing.Size(86, 23)
        Me.clearSelectButton.TabIndex = 33
        Me.clearSelectButton.Text = "選択クリア"
        Me.clearSelectButton.UseVisualStyleBackColor = True
        '
        'RemoveEventButton
        '
        Me.RemoveEventButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveEventButton.Location = New System.Drawing.Point(549, 211)
        Me.RemoveEventButton.Name = "RemoveEventButton"
        Me.RemoveEventButton.Size = New System.Drawing.Size(102, 23)
        Me.RemoveEventButton.TabIndex = 32
        Me.RemoveEventButton.Text = "削除"
        Me.RemoveEventButton.UseVisualStyleBackColor = True
        '
        'eventTimeLineCanvasBase
        '
        Me.eventTimeLineCanvasBase.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.eventTimeLineCanvasBase.AutoScroll = True
        Me.eventTimeLineCanvasBase.Controls.Add(Me.eventTimeLineCanvas)
        Me.eventTimeLineCanvasBase.Location = New System.Drawing.Point(3, 3)
        Me.eventTimeLineCanvasBase.Name = "eventTimeLineCanvasBase"
        Me.eventTimeLineCanvasBase.Size = New System.Drawing.Size(677, 201)
        Me.eventTimeLineCanvasBase.TabIndex = 30
        '
        'eventTimeLineCanvas
        '
        Me.eventTimeLineCanvas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.eventTimeLineCanvas.Location = New System.Drawing.Point(0, 0)
        Me.eventTimeLineCanvas.Name = "eventTimeLineCanvas"
        Me.eventTimeLineCanvas.Size = New System.Drawing.Size(623, 297)
        Me.eventTimeLineCanvas.TabIndex = 0
        '
        'EventControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.CustomPanel2)
        Me.Name = "EventControl"
        Me.Size = New System.Drawing.Size(683, 381)
        Me.CustomPanel2.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.timeLineBasePanel.ResumeLayout(False)
        Me.eventTimeLineCanvasBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CustomPanel2 As LedColorPlayer.customPanel
    Friend WithEvents timeLineBasePanel As LedColorPlayer.customPanel
    Friend WithEvents eventTimeLineCanvasBase As LedColorPlayer.customPanel
    Friend WithEvents scrollTimer As System.Windows.Forms.Timer
    Friend WithEvents RemoveEventButton As System.Windows.Forms.Button
    Friend WithEvents AddEventButton As System.Windows.Forms.Button
    Friend WithEvents AutoScrollUpTimer As System.Windows.Forms.Timer
    Friend WithEvents AutoScrollRightTimer As System.Windows.Forms.Timer
    Friend WithEvents AutoScrollLeftTimer As System.Windows.Forms.Timer
    Friend WithEvents AutoScrollDownTimer As System.Windows.Forms.Timer
    Friend WithEvents eventTimeLineCanvas As LedColorPlayer.customPanel
    Friend WithEvents CopyEventButton As System.Windows.Forms.Button
    Friend WithEvents clearSelectButton As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents graphScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents SimulationControlPanel As LedColorPlayer.SimulationControlPanel
    Friend WithEvents viewMainProgramTimeLine As LedColorPlayer.EventTimeLineGraphObject
    Friend WithEvents backgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents leftTimeMoveButton As System.Windows.Forms.Button
    Friend WithEvents rightTimeMoveButton As System.Windows.Forms.Button
    Friend WithEvents TimePatternButton_3 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_11 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_8 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_2 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_7 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_0 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_4 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_6 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_5 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_10 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_9 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_1 As System.Windows.Forms.RadioButton
    Friend WithEvents CalendarButton As System.Windows.Forms.Button
    Friend WithEvents DayAcrossSettingButton As System.Windows.Forms.Button

End Class
