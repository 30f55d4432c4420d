Partial Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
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
    Friend WithEvents graphScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents simulateResetButton As System.Windows.Forms.Button
    Friend WithEvents simulateRedLabel As System.Windows.Forms.Label
    Friend WithEvents simulateGreenLabel As System.Windows.Forms.Label
    Friend WithEvents simulateBlueLabel As System.Windows.Forms.Label
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents PatternPropertyTab As System.Windows.Forms.TabControl
    Friend WithEvents objectProperty As System.Windows.Forms.TabPage
    Friend WithEvents UserSimpleColorEffectPropertyControl As LedColorPlayer.UserSimpleColorEffectPropertyControl
    Friend WithEvents UserSimpleColorEffectBasePropertyControl As LedColorPlayer.UserSimpleColorEffectBasePropertyControl
    Friend WithEvents ColorFlashEffectPropertyControl As LedColorPlayer.ColorFlashEffectPropertyControl
    Friend WithEvents RandomFlashEffectPropertyControl As LedColorPlayer.RandomFlashEffectPropertyControl
    Friend WithEvents SimpleColorObjectPropertyControl As LedColorPlayer.SimpleColorEffectPropertyControl
    Friend WithEvents leftTimeMoveButton As System.Windows.Forms.Button
    Friend WithEvents rightTimeMoveButton As System.Windows.Forms.Button
    Friend WithEvents PatternSubTabCtrl As System.Windows.Forms.TabControl
    Friend WithEvents PatternList As System.Windows.Forms.TabPage
    Friend WithEvents simpleColorEffectSelectPanel As LedColorPlayer.customPanel
    Friend WithEvents Effect As System.Windows.Forms.TabPage
    Friend WithEvents ColorFlashSelectPanel As LedColorPlayer.customPanel
    Friend WithEvents RandomFlashSelectPanel As LedColorPlayer.customPanel
    Friend WithEvents userEffect As System.Windows.Forms.TabPage
    Friend WithEvents removeUserEffectButton As System.Windows.Forms.Button
    Friend WithEvents addUserEffectButton As System.Windows.Forms.Button
    Friend WithEvents userEffectPanelBase As LedColorPlayer.customPanel
    Friend WithEvents activeTimelineLabel As System.Windows.Forms.Label
    Friend WithEvents simulateColorBox As LedColorPlayer.customPanel
    Friend WithEvents userEffectPanel As LedColorPlayer.customPanel
    Friend WithEvents backgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents programTimeLine As LedColorPlayer.ProgramTimeLine
    Friend WithEvents simulationControlPanel As LedColorPlayer.SimulationControlPanel
    Friend WithEvents groupNameLabel As System.Windows.Forms.Label
    Friend WithEvents editEndButton As System.Windows.Forms.Button
    Friend WithEvents editCancelButton As System.Windows.Forms.Button
    Friend WithEvents RainbowSelectPanel As LedColorPlayer.customPanel
    Friend WithEvents RainbowEffectPropertyControl As LedColorPlayer.RainbowEffectPropertyControl
    Friend WithEvents TimePatternButton_11 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_3 As System.Windows.Forms.RadioButton
    Friend WithEvents ChaseEffectPropertyControl As LedColorPlayer.ChaseEffectPropertyControl

End Class
