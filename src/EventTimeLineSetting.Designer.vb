<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventTimeLineSetting
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TimePatternButton_11 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_3 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_8 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_10 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_9 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_7 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_6 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_5 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_4 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_2 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_1 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_0 = New System.Windows.Forms.RadioButton()
        Me.graphScrollBar = New System.Windows.Forms.VScrollBar()
        Me.activeTimelineLabel = New System.Windows.Forms.Label()
        Me.groupNameLabel = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.EventProgramListPanel = New System.Windows.Forms.Panel()
        Me.leftTimeMoveButton = New System.Windows.Forms.Button()
        Me.rightTimeMoveButton = New System.Windows.Forms.Button()
        Me.editEndButton = New System.Windows.Forms.Button()
        Me.PatternPropertyTab = New System.Windows.Forms.TabControl()
        Me.objectProperty = New System.Windows.Forms.TabPage()
        Me.EventObjectPropertyControl = New LedColorPlayer.eventObjectPropertyControl()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.backgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.editCancelButton = New System.Windows.Forms.Button()
        Me.EventTimeLineGraphObject = New LedColorPlayer.EventTimeLineGraphObject()
        Me.PatternObjectNumLabel = New System.Windows.Forms.Label()
        Me.Panel6.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.PatternPropertyTab.SuspendLayout()
        Me.objectProperty.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel6
        '
        Me.Panel6.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Controls.Add(Me.Panel2)
        Me.Panel6.Controls.Add(Me.graphScrollBar)
        Me.Panel6.Location = New System.Drawing.Point(992, 151)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(157, 392)
        Me.Panel6.TabIndex = 47
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel2.Controls.Add(Me.TimePatternButton_11)
        Me.Panel2.Controls.Add(Me.TimePatternButton_3)
        Me.Panel2.Controls.Add(Me.TimePatternButton_8)
        Me.Panel2.Controls.Add(Me.TimePatternButton_10)
        Me.Panel2.Controls.Add(Me.TimePatternButton_9)
        Me.Panel2.Controls.Add(Me.TimePatternButton_7)
        Me.Panel2.Controls.Add(Me.TimePatternButton_6)
        Me.Panel2.Controls.Add(Me.TimePatternButton_5)
        Me.Panel2.Controls.Add(Me.TimePatternButton_4)
        Me.Panel2.Controls.Add(Me.TimePatternButton_2)
        Me.Panel2.Controls.Add(Me.TimePatternButton_1)
        Me.Panel2.Controls.Add(Me.TimePatternButton_0)
        Me.Panel2.Location = New System.Drawing.Point(67, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(68, 372)
        Me.Panel2.TabIndex = 31
        '
        'TimePatternButton_11
        '
        Me.TimePatternButton_11.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_11.Location = New System.Drawing.Point(4, 18)
        Me.TimePatternButton_11.Name = "TimePatternButton_11"
        Me.TimePatternButton_11.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_11.TabIndex = 23
        Me.TimePatternButton_11.TabStop = True
        Me.TimePatternButton_11.Text = "3秒"
        Me.TimePatternButton_11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_11.UseVisualStyleBackColor = True
        '
        'TimePatternButton_3
        '
        Me.TimePatternButton_3.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_3.Location = New System.Drawing.Point(4, 243)
        Me.TimePatternButton_3.Name = "TimePatternButton_3"
        Me.TimePatternButton_3.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_3.TabIndex = 22
        Me.TimePatternButton_3.TabStop = True
        Me.TimePatternButton_3.Text = "3時間"
        Me.TimePatternButton_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_3.UseVisualStyleBackColor = True
        '
        'TimePatternButton_8
        '
        Me.TimePatternButton_8.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_8.Location = New System.Drawing.Point(4, 102)
        Me.TimePatternButton_8.Name = "TimePatternButton_8"
        Me.TimePatternButton_8.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_8.TabIndex = 21
        Me.TimePatternButton_8.TabStop = True
        Me.TimePatternButton_8.Text = "3分"
        Me.TimePatternButton_8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_8.UseVisualStyleBackColor = True
        '
        'TimePatternButton_10
        '
        Me.TimePatternButton_10.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_10.Location = New System.Drawing.Point(4, 46)
        Me.TimePatternButton_10.Name = "TimePatternButton_10"
        Me.TimePatternButton_10.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_10.TabIndex = 20
        Me.TimePatternButton_10.TabStop = True
        Me.TimePatternButton_10.Text = "12秒"
        Me.TimePatternButton_10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_10.UseVisualStyleBackColor = True
        '
        'TimePatternButton_9
        '
        Me.TimePatternButton_9.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_9.Location = New System.Drawing.Point(4, 74)
        Me.TimePatternButton_9.Name = "TimePatternButton_9"
        Me.TimePatternButton_9.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_9.TabIndex = 19
        Me.TimePatternButton_9.TabStop = True
        Me.TimePatternButton_9.Text = "1分"
        Me.TimePatternButton_9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_9.UseVisualStyleBackColor = True
        '
        'TimePatternButton_7
        '
        Me.TimePatternButton_7.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_7.Location = New System.Drawing.Point(4, 130)
        Me.TimePatternButton_7.Name = "TimePatternButton_7"
        Me.TimePatternButton_7.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_7.TabIndex = 18
        Me.TimePatternButton_7.TabStop = True
        Me.TimePatternButton_7.Text = "6分"
        Me.TimePatternButton_7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_7.UseVisualStyleBackColor = True
        '
        'TimePatternButton_6
        '
        Me.TimePatternButton_6.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_6.Location = New System.Drawing.Point(4, 159)
        Me.TimePatternButton_6.Name = "TimePatternButton_6"
        Me.TimePatternButton_6.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_6.TabIndex = 17
        Me.TimePatternButton_6.TabStop = True
        Me.TimePatternButton_6.Text = "12分"
        Me.TimePatternButton_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_6.UseVisualStyleBackColor = True
        '
        'TimePatternButton_5
        '
        Me.TimePatternButton_5.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_5.Location = New System.Drawing.Point(4, 187)
        Me.TimePatternButton_5.Name = "TimePatternButton_5"
        Me.TimePatternButton_5.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_5.TabIndex = 16
        Me.TimePatternButton_5.TabStop = True
        Me.TimePatternButton_5.Text = "30分"
        Me.TimePatternButton_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_5.UseVisualStyleBackColor = True
        '
        'TimePatternButton_4
        '
        Me.TimePatternButton_4.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_4.Location = New System.Drawing.Point(4, 215)
        Me.TimePatternButton_4.Name = "TimePatternButton_4"
        Me.TimePatternButton_4.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_4.TabIndex = 15
        Me.TimePatternButton_4.TabStop = True
        Me.TimePatternButton_4.Text = "1時間"
        Me.TimePatternButton_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_4.UseVisualStyleBackColor = True
        '
        'TimePatternButton_2
        '
        Me.TimePatternButton_2.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_2.Location = New System.Drawing.Point(4, 271)
        Me.TimePatternButton_2.Name = "TimePatternButton_2"
        Me.TimePatternButton_2.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_2.TabIndex = 14
        Me.TimePatternButton_2.TabStop = True
        Me.TimePatternButton_2.Text = "6時間"
        Me.TimePatternButton_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_2.UseVisualStyleBackColor = True
        '
        'TimePatternButton_1
        '
        Me.TimePatternButton_1.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_1.Location = New System.Drawing.Point(4, 299)
        Me.TimePatternButton_1.Name = "TimePatternButton_1"
        Me.TimePatternButton_1.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_1.TabIndex = 13
        Me.TimePatternButton_1.TabStop = True
        Me.TimePatternButton_1.Text = "12時間"
        Me.TimePatternButton_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_1.UseVisualStyleBackColor = True
        '
        'TimePatternButton_0
        '
        Me.TimePatternButton_0.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_0.Location = New System.Drawing.Point(4, 327)
        Me.TimePatternButton_0.Name = "TimePatternButton_0"
        Me.TimePatternButton_0.Size = New System.Drawing.Size(61, 28)
        Me.TimePatternButton_0.TabIndex = 12
        Me.TimePatternButton_0.TabStop = True
        Me.TimePatternButton_0.Text = "24時間"
        Me.TimePatternButton_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_0.UseVisualStyleBackColor = True
        '
        'graphScrollBar
        '
        Me.graphScrollBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphScrollBar.Location = New System.Drawing.Point(28, 10)
        Me.graphScrollBar.Name = "graphScrollBar"
        Me.graphScrollBar.Size = New System.Drawing.Size(27, 365)
        Me.graphScrollBar.TabIndex = 42
        '
        'activeTimelineLabel
        '
        Me.activeTimelineLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.activeTimelineLabel.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.activeTimelineLabel.Location = New System.Drawing.Point(750, 50)
        Me.activeTimelineLabel.Name = "activeTimelineLabel"
        Me.activeTimelineLabel.Size = New System.Drawing.Size(185, 24)
        Me.activeTimelineLabel.TabIndex = 53
        Me.activeTimelineLabel.Text = "Label1"
        Me.activeTimelineLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'groupNameLabel
        '
        Me.groupNameLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.groupNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.groupNameLabel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!)
        Me.groupNameLabel.Location = New System.Drawing.Point(279, 54)
        Me.groupNameLabel.Name = "groupNameLabel"
        Me.groupNameLabel.Size = New System.Drawing.Size(203, 23)
        Me.groupNameLabel.TabIndex = 56
        Me.groupNameLabel.Text = "Label1"
        Me.groupNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 275)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.AutoScroll = True
        Me.TabPage1.BackColor = System.Drawing.Color.LightGray
        Me.TabPage1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage1.Controls.Add(Me.EventProgramListPanel)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(232, 249)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "パターンリスト"
        '
        'EventProgramListPanel
        '
        Me.EventProgramListPanel.Location = New System.Drawing.Point(2, 3)
        Me.EventProgramListPanel.Name = "EventProgramListPanel"
        Me.EventProgramListPanel.Size = New System.Drawing.Size(210, 238)
        Me.EventProgramListPanel.TabIndex = 3
        '
        'leftTimeMoveButton
        '
        Me.leftTimeMoveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.leftTimeMoveButton.Image = My.Resources.Resources.ArrowLeft
        Me.leftTimeMoveButton.Location = New System.Drawing.Point(312, 168)
        Me.leftTimeMoveButton.Name = "leftTimeMoveButton"
        Me.leftTimeMoveButton.Size = New System.Drawing.Size(27, 28)
        Me.leftTimeMoveButton.TabIndex = 61
        Me.leftTimeMoveButton.UseVisualStyleBackColor = True
        '
        'rightTimeMoveButton
        '
        Me.rightTimeMoveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.rightTimeMoveButton.Image = My.Resources.Resources.ArrowRight
        Me.rightTimeMoveButton.Location = New System.Drawing.Point(354, 168)
        Me.rightTimeMoveButton.Name = "rightTimeMoveButton"
        Me.rightTimeMoveButton.Size = New System.Drawing.Size(27, 28)
        Me.rightTimeMoveButton.TabIndex = 60
        Me.rightTimeMoveButton.UseVisualStyleBackColor = True
        '
        'editEndButton
        '
        Me.editEndButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.editEndButton.Location = New System.Drawing.Point(547, 622)
        Me.editEndButton.Name = "editEndButton"
        Me.editEndButton.Size = New System.Drawing.Size(75, 23)
        Me.editEndButton.TabIndex = 62
        Me.editEndButton.Text = "実行"
        Me.editEndButton.UseVisualStyleBackColor = True
        '
        'PatternPropertyTab
        '
        Me.PatternPropertyTab.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PatternPropertyTab.Controls.Add(Me.objectProperty)
        Me.PatternPropertyTab.Location = New System.Drawing.Point(2, 3)
        Me.PatternPropertyTab.Name = "PatternPropertyTab"
        Me.PatternPropertyTab.SelectedIndex = 0
        Me.PatternPropertyTab.Size = New System.Drawing.Size(238, 272)
        Me.PatternPropertyTab.TabIndex = 0
        '
        'objectProperty
        '
        Me.objectProperty.BackColor = System.Drawing.Color.Gainsboro
        Me.objectProperty.Controls.Add(Me.EventObjectPropertyControl)
        Me.objectProperty.Location = New System.Drawing.Point(4, 22)
        Me.objectProperty.Name = "objectProperty"
        Me.objectProperty.Padding = New System.Windows.Forms.Padding(3)
        Me.objectProperty.Size = New System.Drawing.Size(230, 246)
        Me.objectProperty.TabIndex = 0
        Me.objectProperty.Text = "プロパティ"
        '
        'EventObjectPropertyControl
        '
        Me.EventObjectPropertyControl.Location = New System.Drawing.Point(3, 3)
        Me.EventObjectPropertyControl.Name = "EventObjectPropertyControl"
        Me.EventObjectPropertyControl.Size = New System.Drawing.Size(224, 240)
        Me.EventObjectPropertyControl.TabIndex = 1
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer2.Location = New System.Drawing.Point(12, 54)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.BackColor = System.Drawing.Color.LightGray
        Me.SplitContainer2.Panel1.Controls.Add(Me.TabControl1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.BackColor = System.Drawing.Color.Gainsboro
        Me.SplitContainer2.Panel2.Controls.Add(Me.PatternPropertyTab)
        Me.SplitContainer2.Size = New System.Drawing.Size(247, 571)
        Me.SplitContainer2.SplitterDistance = 282
        Me.SplitContainer2.TabIndex = 63
        '
        'editCancelButton
        '
        Me.editCancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.editCancelButton.Location = New System.Drawing.Point(628, 622)
        Me.editCancelButton.Name = "editCancelButton"
        Me.editCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.editCancelButton.TabIndex = 64
        Me.editCancelButton.Text = "キャンセル"
        Me.editCancelButton.UseVisualStyleBackColor = True
        '
        'EventTimeLineGraphObject
        '
        Me.EventTimeLineGraphObject.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EventTimeLineGraphObject.Location = New System.Drawing.Point(437, 124)
        Me.EventTimeLineGraphObject.Name = "EventTimeLineGraphObject"
        Me.EventTimeLineGraphObject.Size = New System.Drawing.Size(368, 184)
        Me.EventTimeLineGraphObject.TabIndex = 66
        '
        'PatternObjectNumLabel
        '
        Me.PatternObjectNumLabel.AutoSize = True
        Me.PatternObjectNumLabel.Location = New System.Drawing.Point(278, 93)
        Me.PatternObjectNumLabel.Name = "PatternObjectNumLabel"
        Me.PatternObjectNumLabel.Size = New System.Drawing.Size(38, 12)
        Me.PatternObjectNumLabel.TabIndex = 67
        Me.PatternObjectNumLabel.Text = "Label1"
        '
        'EventTimeLineSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1161, 706)
        Me.Controls.Add(Me.PatternObjectNumLabel)
        Me.Controls.Add(Me.EventTimeLineGraphObject)
        Me.Controls.Add(Me.editCancelButton)
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me.editEndButton)
        Me.Controls.Add(Me.leftTimeMoveButton)
        Me.Controls.Add(Me.rightTimeMoveButton)
        Me.Controls.Add(Me.groupNameLabel)
        Me.Controls.Add(Me.activeTimelineLabel)
        Me.Controls.Add(Me.Panel6)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1177, 722)
        Me.Name = "EventTimeLineSetting"
        Me.Text = "シーンセッティング"
        Me.Panel6.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.PatternPropertyTab.ResumeLayout(False)
        Me.objectProperty.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents graphScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents activeTimelineLabel As System.Windows.Forms.Label
    Friend WithEvents groupNameLabel As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents leftTimeMoveButton As System.Windows.Forms.Button
    Friend WithEvents rightTimeMoveButton As System.Windows.Forms.Button
    Friend WithEvents editEndButton As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PatternPropertyTab As System.Windows.Forms.TabControl
    Friend WithEvents objectProperty As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents backgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents editCancelButton As System.Windows.Forms.Button
    Friend WithEvents TimePatternButton_11 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_3 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_8 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_10 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_9 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_7 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_6 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_5 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_4 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_2 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_1 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_0 As System.Windows.Forms.RadioButton
    Friend WithEvents EventProgramListPanel As System.Windows.Forms.Panel
    Friend WithEvents EventObjectPropertyControl As LedColorPlayer.eventObjectPropertyControl
    Friend WithEvents EventTimeLineGraphObject As LedColorPlayer.EventTimeLineGraphObject
    Friend WithEvents PatternObjectNumLabel As System.Windows.Forms.Label

End Class
