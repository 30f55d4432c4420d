Partial Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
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
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.simulateWhiteLabel = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.simulateResetButton = New System.Windows.Forms.Button()
        Me.simulateRedLabel = New System.Windows.Forms.Label()
        Me.simulateGreenLabel = New System.Windows.Forms.Label()
        Me.simulateBlueLabel = New System.Windows.Forms.Label()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.PatternSubTabCtrl = New System.Windows.Forms.TabControl()
        Me.PatternList = New System.Windows.Forms.TabPage()
        Me.userEffect = New System.Windows.Forms.TabPage()
        Me.removeUserEffectButton = New System.Windows.Forms.Button()
        Me.addUserEffectButton = New System.Windows.Forms.Button()
        Me.Effect = New System.Windows.Forms.TabPage()
        Me.PatternPropertyTab = New System.Windows.Forms.TabControl()
        Me.objectProperty = New System.Windows.Forms.TabPage()
        Me.activeTimelineLabel = New System.Windows.Forms.Label()
        Me.backgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.groupNameLabel = New System.Windows.Forms.Label()
        Me.editEndButton = New System.Windows.Forms.Button()
        Me.editCancelButton = New System.Windows.Forms.Button()
        Me.leftTimeMoveButton = New System.Windows.Forms.Button()
        Me.rightTimeMoveButton = New System.Windows.Forms.Button()
        Me.ProjectChaseNumLabel = New System.Windows.Forms.Label()
        Me.LoopSettingLabel = New System.Windows.Forms.Label()
        Me.ProjectWaveNumLabel = New System.Windows.Forms.Label()
        Me.ProjectRandomNumLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.simulationControlPanel = New LedColorPlayer.SimulationControlPanel()
        Me.simpleColorEffectSelectPanel = New LedColorPlayer.customPanel()
        Me.userEffectPanelBase = New LedColorPlayer.customPanel()
        Me.userEffectPanel = New LedColorPlayer.customPanel()
        Me.WaveSelectPanel = New LedColorPlayer.customPanel()
        Me.RandomSelectPanel = New LedColorPlayer.customPanel()
        Me.ChaseSelectPanel = New LedColorPlayer.customPanel()
        Me.RainbowSelectPanel = New LedColorPlayer.customPanel()
        Me.ColorFlashSelectPanel = New LedColorPlayer.customPanel()
        Me.RandomFlashSelectPanel = New LedColorPlayer.customPanel()
        Me.RandomEffectPropertyControl = New LedColorPlayer.RandomEffectPropertyControl()
        Me.WaveEffectPropertyControl = New LedColorPlayer.WaveEffectPropertyControl()
        Me.ChaseEffectPropertyControl = New LedColorPlayer.ChaseEffectPropertyControl()
        Me.UserSimpleColorEffectBasePropertyControl = New LedColorPlayer.UserSimpleColorEffectBasePropertyControl()
        Me.SimpleColorObjectPropertyControl = New LedColorPlayer.SimpleColorEffectPropertyControl()
        Me.RandomFlashEffectPropertyControl = New LedColorPlayer.RandomFlashEffectPropertyControl()
        Me.ColorFlashEffectPropertyControl = New LedColorPlayer.ColorFlashEffectPropertyControl()
        Me.RainbowEffectPropertyControl = New LedColorPlayer.RainbowEffectPropertyControl()
        Me.UserSimpleColorEffectPropertyControl = New LedColorPlayer.UserSimpleColorEffectPropertyControl()
        Me.SwitchEffectPropertyControl = New LedColorPlayer.SwitchEffectPropertyControl()
        Me.simulateColorBox = New LedColorPlayer.customPanel()
        Me.programTimeLine = New LedColorPlayer.ProgramTimeLine()
        Me.Panel6.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.PatternSubTabCtrl.SuspendLayout()
        Me.PatternList.SuspendLayout()
        Me.userEffect.SuspendLayout()
        Me.Effect.SuspendLayout()
        Me.PatternPropertyTab.SuspendLayout()
        Me.objectProperty.SuspendLayout()
        Me.userEffectPanelBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel6
        '
        Me.Panel6.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Controls.Add(Me.Panel2)
        Me.Panel6.Controls.Add(Me.graphScrollBar)
        Me.Panel6.Location = New System.Drawing.Point(1058, 244)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(167, 392)
        Me.Panel6.TabIndex = 45
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.Panel2.Location = New System.Drawing.Point(71, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(73, 372)
        Me.Panel2.TabIndex = 31
        '
        'TimePatternButton_11
        '
        Me.TimePatternButton_11.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_11.Location = New System.Drawing.Point(4, 17)
        Me.TimePatternButton_11.Name = "TimePatternButton_11"
        Me.TimePatternButton_11.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_11.TabIndex = 11
        Me.TimePatternButton_11.TabStop = True
        Me.TimePatternButton_11.Text = "3秒"
        Me.TimePatternButton_11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_11.UseVisualStyleBackColor = True
        '
        'TimePatternButton_3
        '
        Me.TimePatternButton_3.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_3.Location = New System.Drawing.Point(4, 242)
        Me.TimePatternButton_3.Name = "TimePatternButton_3"
        Me.TimePatternButton_3.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_3.TabIndex = 10
        Me.TimePatternButton_3.TabStop = True
        Me.TimePatternButton_3.Text = "3時間"
        Me.TimePatternButton_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_3.UseVisualStyleBackColor = True
        '
        'TimePatternButton_8
        '
        Me.TimePatternButton_8.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_8.Location = New System.Drawing.Point(4, 101)
        Me.TimePatternButton_8.Name = "TimePatternButton_8"
        Me.TimePatternButton_8.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_8.TabIndex = 9
        Me.TimePatternButton_8.TabStop = True
        Me.TimePatternButton_8.Text = "3分"
        Me.TimePatternButton_8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_8.UseVisualStyleBackColor = True
        '
        'TimePatternButton_10
        '
        Me.TimePatternButton_10.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_10.Location = New System.Drawing.Point(4, 45)
        Me.TimePatternButton_10.Name = "TimePatternButton_10"
        Me.TimePatternButton_10.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_10.TabIndex = 8
        Me.TimePatternButton_10.TabStop = True
        Me.TimePatternButton_10.Text = "12秒"
        Me.TimePatternButton_10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_10.UseVisualStyleBackColor = True
        '
        'TimePatternButton_9
        '
        Me.TimePatternButton_9.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_9.Location = New System.Drawing.Point(4, 73)
        Me.TimePatternButton_9.Name = "TimePatternButton_9"
        Me.TimePatternButton_9.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_9.TabIndex = 7
        Me.TimePatternButton_9.TabStop = True
        Me.TimePatternButton_9.Text = "1分"
        Me.TimePatternButton_9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_9.UseVisualStyleBackColor = True
        '
        'TimePatternButton_7
        '
        Me.TimePatternButton_7.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_7.Location = New System.Drawing.Point(4, 129)
        Me.TimePatternButton_7.Name = "TimePatternButton_7"
        Me.TimePatternButton_7.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_7.TabIndex = 6
        Me.TimePatternButton_7.TabStop = True
        Me.TimePatternButton_7.Text = "6分"
        Me.TimePatternButton_7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_7.UseVisualStyleBackColor = True
        '
        'TimePatternButton_6
        '
        Me.TimePatternButton_6.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_6.Location = New System.Drawing.Point(4, 158)
        Me.TimePatternButton_6.Name = "TimePatternButton_6"
        Me.TimePatternButton_6.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_6.TabIndex = 5
        Me.TimePatternButton_6.TabStop = True
        Me.TimePatternButton_6.Text = "12分"
        Me.TimePatternButton_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_6.UseVisualStyleBackColor = True
        '
        'TimePatternButton_5
        '
        Me.TimePatternButton_5.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_5.Location = New System.Drawing.Point(4, 186)
        Me.TimePatternButton_5.Name = "TimePatternButton_5"
        Me.TimePatternButton_5.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_5.TabIndex = 4
        Me.TimePatternButton_5.TabStop = True
        Me.TimePatternButton_5.Text = "30分"
        Me.TimePatternButton_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_5.UseVisualStyleBackColor = True
        '
        'TimePatternButton_4
        '
        Me.TimePatternButton_4.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_4.Location = New System.Drawing.Point(4, 214)
        Me.TimePatternButton_4.Name = "TimePatternButton_4"
        Me.TimePatternButton_4.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_4.TabIndex = 3
        Me.TimePatternButton_4.TabStop = True
        Me.TimePatternButton_4.Text = "1時間"
        Me.TimePatternButton_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_4.UseVisualStyleBackColor = True
        '
        'TimePatternButton_2
        '
        Me.TimePatternButton_2.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_2.Location = New System.Drawing.Point(4, 270)
        Me.TimePatternButton_2.Name = "TimePatternButton_2"
        Me.TimePatternButton_2.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_2.TabIndex = 2
        Me.TimePatternButton_2.TabStop = True
        Me.TimePatternButton_2.Text = "6時間"
        Me.TimePatternButton_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_2.UseVisualStyleBackColor = True
        '
        'TimePatternButton_1
        '
        Me.TimePatternButton_1.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_1.Location = New System.Drawing.Point(4, 298)
        Me.TimePatternButton_1.Name = "TimePatternButton_1"
        Me.TimePatternButton_1.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_1.TabIndex = 1
        Me.TimePatternButton_1.TabStop = True
        Me.TimePatternButton_1.Text = "12時間"
        Me.TimePatternButton_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_1.UseVisualStyleBackColor = True
        '
        'TimePatternButton_0
        '
        Me.TimePatternButton_0.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_0.Location = New System.Drawing.Point(4, 326)
        Me.TimePatternButton_0.Name = "TimePatternButton_0"
        Me.TimePatternButton_0.Size = New System.Drawing.Size(65, 28)
        Me.TimePatternButton_0.TabIndex = 0
        Me.TimePatternButton_0.TabStop = True
        Me.TimePatternButton_0.Text = "24時間"
        Me.TimePatternButton_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_0.UseVisualStyleBackColor = True
        '
        'graphScrollBar
        '
        Me.graphScrollBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphScrollBar.Location = New System.Drawing.Point(30, 10)
        Me.graphScrollBar.Name = "graphScrollBar"
        Me.graphScrollBar.Size = New System.Drawing.Size(27, 365)
        Me.graphScrollBar.TabIndex = 42
        '
        'Panel5
        '
        Me.Panel5.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.simulateWhiteLabel)
        Me.Panel5.Controls.Add(Me.simulateColorBox)
        Me.Panel5.Controls.Add(Me.Label6)
        Me.Panel5.Controls.Add(Me.simulateResetButton)
        Me.Panel5.Controls.Add(Me.simulateRedLabel)
        Me.Panel5.Controls.Add(Me.simulateGreenLabel)
        Me.Panel5.Controls.Add(Me.simulateBlueLabel)
        Me.Panel5.Location = New System.Drawing.Point(1058, 28)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(167, 210)
        Me.Panel5.TabIndex = 44
        '
        'simulateWhiteLabel
        '
        Me.simulateWhiteLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.simulateWhiteLabel.Location = New System.Drawing.Point(26, 164)
        Me.simulateWhiteLabel.Name = "simulateWhiteLabel"
        Me.simulateWhiteLabel.Size = New System.Drawing.Size(81, 12)
        Me.simulateWhiteLabel.TabIndex = 25
        Me.simulateWhiteLabel.Text = "White"
        Me.simulateWhiteLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(10, 5)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(134, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "シミュレートディスプレイ"
        '
        'simulateResetButton
        '
        Me.simulateResetButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.simulateResetButton.Location = New System.Drawing.Point(32, 178)
        Me.simulateResetButton.Name = "simulateResetButton"
        Me.simulateResetButton.Size = New System.Drawing.Size(98, 23)
        Me.simulateResetButton.TabIndex = 20
        Me.simulateResetButton.Text = "リセット"
        Me.simulateResetButton.UseVisualStyleBackColor = True
        '
        'simulateRedLabel
        '
        Me.simulateRedLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.simulateRedLabel.Location = New System.Drawing.Point(34, 114)
        Me.simulateRedLabel.Name = "simulateRedLabel"
        Me.simulateRedLabel.Size = New System.Drawing.Size(73, 12)
        Me.simulateRedLabel.TabIndex = 21
        Me.simulateRedLabel.Text = "Red"
        Me.simulateRedLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'simulateGreenLabel
        '
        Me.simulateGreenLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.simulateGreenLabel.Location = New System.Drawing.Point(24, 131)
        Me.simulateGreenLabel.Name = "simulateGreenLabel"
        Me.simulateGreenLabel.Size = New System.Drawing.Size(83, 12)
        Me.simulateGreenLabel.TabIndex = 23
        Me.simulateGreenLabel.Text = "Green"
        Me.simulateGreenLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'simulateBlueLabel
        '
        Me.simulateBlueLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.simulateBlueLabel.Location = New System.Drawing.Point(26, 148)
        Me.simulateBlueLabel.Name = "simulateBlueLabel"
        Me.simulateBlueLabel.Size = New System.Drawing.Size(81, 12)
        Me.simulateBlueLabel.TabIndex = 22
        Me.simulateBlueLabel.Text = "Blue"
        Me.simulateBlueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer2.Location = New System.Drawing.Point(13, 50)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.BackColor = System.Drawing.Color.LightGray
        Me.SplitContainer2.Panel1.Controls.Add(Me.PatternSubTabCtrl)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.BackColor = System.Drawing.Color.Gainsboro
        Me.SplitContainer2.Panel2.Controls.Add(Me.PatternPropertyTab)
        Me.SplitContainer2.Size = New System.Drawing.Size(263, 571)
        Me.SplitContainer2.SplitterDistance = 281
        Me.SplitContainer2.TabIndex = 46
        '
        'PatternSubTabCtrl
        '
        Me.PatternSubTabCtrl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PatternSubTabCtrl.Controls.Add(Me.PatternList)
        Me.PatternSubTabCtrl.Controls.Add(Me.userEffect)
        Me.PatternSubTabCtrl.Controls.Add(Me.Effect)
        Me.PatternSubTabCtrl.Location = New System.Drawing.Point(2, 2)
        Me.PatternSubTabCtrl.Name = "PatternSubTabCtrl"
        Me.PatternSubTabCtrl.SelectedIndex = 0
        Me.PatternSubTabCtrl.Size = New System.Drawing.Size(253, 268)
        Me.PatternSubTabCtrl.TabIndex = 0
        '
        'PatternList
        '
        Me.PatternList.BackColor = System.Drawing.Color.LightGray
        Me.PatternList.Controls.Add(Me.simpleColorEffectSelectPanel)
        Me.PatternList.Location = New System.Drawing.Point(4, 22)
        Me.PatternList.Name = "PatternList"
        Me.PatternList.Size = New System.Drawing.Size(245, 242)
        Me.PatternList.TabIndex = 1
        Me.PatternList.Text = "シンプルカラー"
        '
        'userEffect
        '
        Me.userEffect.BackColor = System.Drawing.Color.Gainsboro
        Me.userEffect.Controls.Add(Me.removeUserEffectButton)
        Me.userEffect.Controls.Add(Me.addUserEffectButton)
        Me.userEffect.Controls.Add(Me.userEffectPanelBase)
        Me.userEffect.Location = New System.Drawing.Point(4, 22)
        Me.userEffect.Name = "userEffect"
        Me.userEffect.Size = New System.Drawing.Size(245, 242)
        Me.userEffect.TabIndex = 2
        Me.userEffect.Text = "ユーザーカラー"
        '
        'removeUserEffectButton
        '
        Me.removeUserEffectButton.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.removeUserEffectButton.Location = New System.Drawing.Point(89, 216)
        Me.removeUserEffectButton.Name = "removeUserEffectButton"
        Me.removeUserEffectButton.Size = New System.Drawing.Size(73, 23)
        Me.removeUserEffectButton.TabIndex = 7
        Me.removeUserEffectButton.Text = "削除"
        Me.removeUserEffectButton.UseVisualStyleBackColor = True
        '
        'addUserEffectButton
        '
        Me.addUserEffectButton.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.addUserEffectButton.Location = New System.Drawing.Point(10, 216)
        Me.addUserEffectButton.Name = "addUserEffectButton"
        Me.addUserEffectButton.Size = New System.Drawing.Size(73, 23)
        Me.addUserEffectButton.TabIndex = 6
        Me.addUserEffectButton.Text = "新規"
        Me.addUserEffectButton.UseVisualStyleBackColor = True
        '
        'Effect
        '
        Me.Effect.BackColor = System.Drawing.Color.Gainsboro
        Me.Effect.Controls.Add(Me.WaveSelectPanel)
        Me.Effect.Controls.Add(Me.RandomSelectPanel)
        Me.Effect.Controls.Add(Me.ChaseSelectPanel)
        Me.Effect.Controls.Add(Me.RainbowSelectPanel)
        Me.Effect.Controls.Add(Me.ColorFlashSelectPanel)
        Me.Effect.Controls.Add(Me.RandomFlashSelectPanel)
        Me.Effect.Location = New System.Drawing.Point(4, 22)
        Me.Effect.Name = "Effect"
        Me.Effect.Padding = New System.Windows.Forms.Padding(3)
        Me.Effect.Size = New System.Drawing.Size(245, 242)
        Me.Effect.TabIndex = 0
        Me.Effect.Text = "エフェクト"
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
        Me.PatternPropertyTab.Size = New System.Drawing.Size(253, 270)
        Me.PatternPropertyTab.TabIndex = 0
        '
        'objectProperty
        '
        Me.objectProperty.BackColor = System.Drawing.Color.Gainsboro
        Me.objectProperty.Controls.Add(Me.RandomEffectPropertyControl)
        Me.objectProperty.Controls.Add(Me.WaveEffectPropertyControl)
        Me.objectProperty.Controls.Add(Me.ChaseEffectPropertyControl)
        Me.objectProperty.Controls.Add(Me.UserSimpleColorEffectBasePropertyControl)
        Me.objectProperty.Controls.Add(Me.SimpleColorObjectPropertyControl)
        Me.objectProperty.Controls.Add(Me.RandomFlashEffectPropertyControl)
        Me.objectProperty.Controls.Add(Me.ColorFlashEffectPropertyControl)
        Me.objectProperty.Controls.Add(Me.RainbowEffectPropertyControl)
        Me.objectProperty.Controls.Add(Me.UserSimpleColorEffectPropertyControl)
        Me.objectProperty.Controls.Add(Me.SwitchEffectPropertyControl)
        Me.objectProperty.Location = New System.Drawing.Point(4, 22)
        Me.objectProperty.Name = "objectProperty"
        Me.objectProperty.Padding = New System.Windows.Forms.Padding(3)
        Me.objectProperty.Size = New System.Drawing.Size(245, 244)
        Me.objectProperty.TabIndex = 0
        Me.objectProperty.Text = "プロパティ"
        '
        'activeTimelineLabel
        '
        Me.activeTimelineLabel.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.activeTimelineLabel.Location = New System.Drawing.Point(800, 50)
        Me.activeTimelineLabel.Name = "activeTimelineLabel"
        Me.activeTimelineLabel.Size = New System.Drawing.Size(198, 24)
        Me.activeTimelineLabel.TabIndex = 52
        Me.activeTimelineLabel.Text = "Label1"
        Me.activeTimelineLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'backgroundWorker
        '
        '
        'groupNameLabel
        '
        Me.groupNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.groupNameLabel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!)
        Me.groupNameLabel.Location = New System.Drawing.Point(298, 54)
        Me.groupNameLabel.Name = "groupNameLabel"
        Me.groupNameLabel.Size = New System.Drawing.Size(217, 23)
        Me.groupNameLabel.TabIndex = 55
        Me.groupNameLabel.Text = "Label1"
        Me.groupNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'editEndButton
        '
        Me.editEndButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.editEndButton.Location = New System.Drawing.Point(582, 613)
        Me.editEndButton.Name = "editEndButton"
        Me.editEndButton.Size = New System.Drawing.Size(80, 23)
        Me.editEndButton.TabIndex = 56
        Me.editEndButton.Text = "実行"
        Me.editEndButton.UseVisualStyleBackColor = True
        '
        'editCancelButton
        '
        Me.editCancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.editCancelButton.Location = New System.Drawing.Point(669, 613)
        Me.editCancelButton.Name = "editCancelButton"
        Me.editCancelButton.Size = New System.Drawing.Size(80, 23)
        Me.editCancelButton.TabIndex = 57
        Me.editCancelButton.Text = "キャンセル"
        Me.editCancelButton.UseVisualStyleBackColor = True
        '
        'leftTimeMoveButton
        '
        Me.leftTimeMoveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.leftTimeMoveButton.Image = My.Resources.Resources.ArrowLeft
        Me.leftTimeMoveButton.Location = New System.Drawing.Point(333, 159)
        Me.leftTimeMoveButton.Name = "leftTimeMoveButton"
        Me.leftTimeMoveButton.Size = New System.Drawing.Size(27, 28)
        Me.leftTimeMoveButton.TabIndex = 49
        Me.leftTimeMoveButton.UseVisualStyleBackColor = True
        '
        'rightTimeMoveButton
        '
        Me.rightTimeMoveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.rightTimeMoveButton.Image = My.Resources.Resources.ArrowRight
        Me.rightTimeMoveButton.Location = New System.Drawing.Point(375, 159)
        Me.rightTimeMoveButton.Name = "rightTimeMoveButton"
        Me.rightTimeMoveButton.Size = New System.Drawing.Size(27, 28)
        Me.rightTimeMoveButton.TabIndex = 48
        Me.rightTimeMoveButton.UseVisualStyleBackColor = True
        '
        'ProjectChaseNumLabel
        '
        Me.ProjectChaseNumLabel.AutoSize = True
        Me.ProjectChaseNumLabel.Location = New System.Drawing.Point(298, 100)
        Me.ProjectChaseNumLabel.Name = "ProjectChaseNumLabel"
        Me.ProjectChaseNumLabel.Size = New System.Drawing.Size(176, 12)
        Me.ProjectChaseNumLabel.TabIndex = 58
        Me.ProjectChaseNumLabel.Text = "プロジェクト内チェイスエフェクト情報 0"
        '
        'LoopSettingLabel
        '
        Me.LoopSettingLabel.AutoSize = True
        Me.LoopSettingLabel.Location = New System.Drawing.Point(298, 153)
        Me.LoopSettingLabel.Name = "LoopSettingLabel"
        Me.LoopSettingLabel.Size = New System.Drawing.Size(72, 12)
        Me.LoopSettingLabel.TabIndex = 59
        Me.LoopSettingLabel.Text = "ループ設定:無"
        '
        'ProjectWaveNumLabel
        '
        Me.ProjectWaveNumLabel.AutoSize = True
        Me.ProjectWaveNumLabel.Location = New System.Drawing.Point(298, 113)
        Me.ProjectWaveNumLabel.Name = "ProjectWaveNumLabel"
        Me.ProjectWaveNumLabel.Size = New System.Drawing.Size(176, 12)
        Me.ProjectWaveNumLabel.TabIndex = 60
        Me.ProjectWaveNumLabel.Text = "プロジェクト内チェイスエフェクト情報 0"
        '
        'ProjectRandomNumLabel
        '
        Me.ProjectRandomNumLabel.AutoSize = True
        Me.ProjectRandomNumLabel.Location = New System.Drawing.Point(298, 126)
        Me.ProjectRandomNumLabel.Name = "ProjectRandomNumLabel"
        Me.ProjectRandomNumLabel.Size = New System.Drawing.Size(176, 12)
        Me.ProjectRandomNumLabel.TabIndex = 61
        Me.ProjectRandomNumLabel.Text = "プロジェクト内チェイスエフェクト情報 0"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(327, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(156, 12)
        Me.Label3.TabIndex = 62
        Me.Label3.Text = "～プロジェクト内エフェクト情報～"
        '
        'simulationControlPanel
        '
        Me.simulationControlPanel.AutoSize = True
        Me.simulationControlPanel.BackColor = System.Drawing.Color.Silver
        Me.simulationControlPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.simulationControlPanel.Location = New System.Drawing.Point(532, 176)
        Me.simulationControlPanel.Name = "simulationControlPanel"
        Me.simulationControlPanel.Size = New System.Drawing.Size(189, 84)
        Me.simulationControlPanel.TabIndex = 54
        '
        'simpleColorEffectSelectPanel
        '
        Me.simpleColorEffectSelectPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.simpleColorEffectSelectPanel.Location = New System.Drawing.Point(3, 3)
        Me.simpleColorEffectSelectPanel.Name = "simpleColorEffectSelectPanel"
        Me.simpleColorEffectSelectPanel.Size = New System.Drawing.Size(240, 230)
        Me.simpleColorEffectSelectPanel.TabIndex = 1
        '
        'userEffectPanelBase
        '
        Me.userEffectPanelBase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.userEffectPanelBase.AutoScroll = True
        Me.userEffectPanelBase.BackColor = System.Drawing.Color.WhiteSmoke
        Me.userEffectPanelBase.Controls.Add(Me.userEffectPanel)
        Me.userEffectPanelBase.Location = New System.Drawing.Point(6, 3)
        Me.userEffectPanelBase.Name = "userEffectPanelBase"
        Me.userEffectPanelBase.Size = New System.Drawing.Size(236, 207)
        Me.userEffectPanelBase.TabIndex = 0
        '
        'userEffectPanel
        '
        Me.userEffectPanel.Location = New System.Drawing.Point(6, 4)
        Me.userEffectPanel.Name = "userEffectPanel"
        Me.userEffectPanel.Size = New System.Drawing.Size(206, 200)
        Me.userEffectPanel.TabIndex = 1
        '
        'WaveSelectPanel
        '
        Me.WaveSelectPanel.Location = New System.Drawing.Point(87, 83)
        Me.WaveSelectPanel.Name = "WaveSelectPanel"
        Me.WaveSelectPanel.Size = New System.Drawing.Size(64, 60)
        Me.WaveSelectPanel.TabIndex = 34
        '
        'RandomSelectPanel
        '
        Me.RandomSelectPanel.Location = New System.Drawing.Point(166, 83)
        Me.RandomSelectPanel.Name = "RandomSelectPanel"
        Me.RandomSelectPanel.Size = New System.Drawing.Size(64, 60)
        Me.RandomSelectPanel.TabIndex = 34
        '
        'ChaseSelectPanel
        '
        Me.ChaseSelectPanel.Location = New System.Drawing.Point(10, 83)
        Me.ChaseSelectPanel.Name = "ChaseSelectPanel"
        Me.ChaseSelectPanel.Size = New System.Drawing.Size(64, 60)
        Me.ChaseSelectPanel.TabIndex = 33
        '
        'RainbowSelectPanel
        '
        Me.RainbowSelectPanel.Location = New System.Drawing.Point(166, 7)
        Me.RainbowSelectPanel.Name = "RainbowSelectPanel"
        Me.RainbowSelectPanel.Size = New System.Drawing.Size(64, 60)
        Me.RainbowSelectPanel.TabIndex = 32
        '
        'ColorFlashSelectPanel
        '
        Me.ColorFlashSelectPanel.Location = New System.Drawing.Point(87, 7)
        Me.ColorFlashSelectPanel.Name = "ColorFlashSelectPanel"
        Me.ColorFlashSelectPanel.Size = New System.Drawing.Size(64, 60)
        Me.ColorFlashSelectPanel.TabIndex = 31
        '
        'RandomFlashSelectPanel
        '
        Me.RandomFlashSelectPanel.Location = New System.Drawing.Point(10, 7)
        Me.RandomFlashSelectPanel.Name = "RandomFlashSelectPanel"
        Me.RandomFlashSelectPanel.Size = New System.Drawing.Size(64, 60)
        Me.RandomFlashSelectPanel.TabIndex = 1
        '
        'RandomEffectPropertyControl
        '
        Me.RandomEffectPropertyControl.BackColor = System.Drawing.SystemColors.Control
        Me.RandomEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.RandomEffectPropertyControl.Name = "RandomEffectPropertyControl"
        Me.RandomEffectPropertyControl.Size = New System.Drawing.Size(234, 240)
        Me.RandomEffectPropertyControl.TabIndex = 61
        Me.RandomEffectPropertyControl.Visible = False
        '
        'WaveEffectPropertyControl
        '
        Me.WaveEffectPropertyControl.BackColor = System.Drawing.SystemColors.Control
        Me.WaveEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.WaveEffectPropertyControl.Name = "WaveEffectPropertyControl"
        Me.WaveEffectPropertyControl.Size = New System.Drawing.Size(234, 240)
        Me.WaveEffectPropertyControl.TabIndex = 60
        Me.WaveEffectPropertyControl.Visible = False
        '
        'ChaseEffectPropertyControl
        '
        Me.ChaseEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.ChaseEffectPropertyControl.Margin = New System.Windows.Forms.Padding(4)
        Me.ChaseEffectPropertyControl.Name = "ChaseEffectPropertyControl"
        Me.ChaseEffectPropertyControl.Size = New System.Drawing.Size(234, 240)
        Me.ChaseEffectPropertyControl.TabIndex = 58
        Me.ChaseEffectPropertyControl.Visible = False
        '
        'UserSimpleColorEffectBasePropertyControl
        '
        Me.UserSimpleColorEffectBasePropertyControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UserSimpleColorEffectBasePropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.UserSimpleColorEffectBasePropertyControl.Margin = New System.Windows.Forms.Padding(4)
        Me.UserSimpleColorEffectBasePropertyControl.Name = "UserSimpleColorEffectBasePropertyControl"
        Me.UserSimpleColorEffectBasePropertyControl.Size = New System.Drawing.Size(234, 242)
        Me.UserSimpleColorEffectBasePropertyControl.TabIndex = 0
        Me.UserSimpleColorEffectBasePropertyControl.Visible = False
        '
        'SimpleColorObjectPropertyControl
        '
        Me.SimpleColorObjectPropertyControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleColorObjectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.SimpleColorObjectPropertyControl.Margin = New System.Windows.Forms.Padding(4)
        Me.SimpleColorObjectPropertyControl.Name = "SimpleColorObjectPropertyControl"
        Me.SimpleColorObjectPropertyControl.Size = New System.Drawing.Size(234, 242)
        Me.SimpleColorObjectPropertyControl.TabIndex = 0
        Me.SimpleColorObjectPropertyControl.Visible = False
        '
        'RandomFlashEffectPropertyControl
        '
        Me.RandomFlashEffectPropertyControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RandomFlashEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.RandomFlashEffectPropertyControl.Margin = New System.Windows.Forms.Padding(4)
        Me.RandomFlashEffectPropertyControl.Name = "RandomFlashEffectPropertyControl"
        Me.RandomFlashEffectPropertyControl.Size = New System.Drawing.Size(234, 242)
        Me.RandomFlashEffectPropertyControl.TabIndex = 0
        Me.RandomFlashEffectPropertyControl.Visible = False
        '
        'ColorFlashEffectPropertyControl
        '
        Me.ColorFlashEffectPropertyControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColorFlashEffectPropertyControl.BackColor = System.Drawing.SystemColors.Control
        Me.ColorFlashEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.ColorFlashEffectPropertyControl.Margin = New System.Windows.Forms.Padding(4)
        Me.ColorFlashEffectPropertyControl.Name = "ColorFlashEffectPropertyControl"
        Me.ColorFlashEffectPropertyControl.Size = New System.Drawing.Size(234, 242)
        Me.ColorFlashEffectPropertyControl.TabIndex = 0
        Me.ColorFlashEffectPropertyControl.Visible = False
        '
        'RainbowEffectPropertyControl
        '
        Me.RainbowEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.RainbowEffectPropertyControl.Margin = New System.Windows.Forms.Padding(4)
        Me.RainbowEffectPropertyControl.Name = "RainbowEffectPropertyControl"
        Me.RainbowEffectPropertyControl.Size = New System.Drawing.Size(234, 240)
        Me.RainbowEffectPropertyControl.TabIndex = 58
        Me.RainbowEffectPropertyControl.Visible = False
        '
        'UserSimpleColorEffectPropertyControl
        '
        Me.UserSimpleColorEffectPropertyControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UserSimpleColorEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.UserSimpleColorEffectPropertyControl.Margin = New System.Windows.Forms.Padding(4)
        Me.UserSimpleColorEffectPropertyControl.Name = "UserSimpleColorEffectPropertyControl"
        Me.UserSimpleColorEffectPropertyControl.Size = New System.Drawing.Size(234, 242)
        Me.UserSimpleColorEffectPropertyControl.TabIndex = 0
        Me.UserSimpleColorEffectPropertyControl.Visible = False
        '
        'SwitchEffectPropertyControl
        '
        Me.SwitchEffectPropertyControl.Location = New System.Drawing.Point(6, 3)
        Me.SwitchEffectPropertyControl.Name = "SwitchEffectPropertyControl"
        Me.SwitchEffectPropertyControl.Size = New System.Drawing.Size(234, 240)
        Me.SwitchEffectPropertyControl.TabIndex = 58
        Me.SwitchEffectPropertyControl.Visible = False
        '
        'simulateColorBox
        '
        Me.simulateColorBox.Location = New System.Drawing.Point(41, 24)
        Me.simulateColorBox.Name = "simulateColorBox"
        Me.simulateColorBox.Size = New System.Drawing.Size(80, 80)
        Me.simulateColorBox.TabIndex = 24
        '
        'programTimeLine
        '
        Me.programTimeLine.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.programTimeLine.Location = New System.Drawing.Point(437, 124)
        Me.programTimeLine.Name = "programTimeLine"
        Me.programTimeLine.Size = New System.Drawing.Size(368, 184)
        Me.programTimeLine.TabIndex = 53
        '
        'ProgramTimeLineSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1238, 698)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ProjectRandomNumLabel)
        Me.Controls.Add(Me.ProjectWaveNumLabel)
        Me.Controls.Add(Me.LoopSettingLabel)
        Me.Controls.Add(Me.ProjectChaseNumLabel)
        Me.Controls.Add(Me.leftTimeMoveButton)
        Me.Controls.Add(Me.rightTimeMoveButton)
        Me.Controls.Add(Me.editCancelButton)
        Me.Controls.Add(Me.simulationControlPanel)
        Me.Controls.Add(Me.editEndButton)
        Me.Controls.Add(Me.groupNameLabel)
        Me.Controls.Add(Me.activeTimelineLabel)
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.programTimeLine)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1254, 720)
        Me.Name = "ProgramTimeLineSetting"
        Me.Text = "パターンセッティング"
        Me.Panel6.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.PatternSubTabCtrl.ResumeLayout(False)
        Me.PatternList.ResumeLayout(False)
        Me.userEffect.ResumeLayout(False)
        Me.Effect.ResumeLayout(False)
        Me.PatternPropertyTab.ResumeLayout(False)
        Me.objectProperty.ResumeLayout(False)
        Me.userEffectPanelBase.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
