Partial Class MainForm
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.scrollTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripMenuItem_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Help_VersionInformation = New System.Windows.Forms.ToolStripMenuItem()
        Me.applicationMainMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_File_New = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_File_Load = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_File_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_File_NewSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_File_History = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_Convert = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_Undo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_Redo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_ReplaceUserEffect = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_StatusView = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_SendProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_ExportItacsCsv = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Function_CopyOtherProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Communication = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Communication_ConnectType = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Communication_ConnectType_USB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Communication_ConnectType_Lan = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Communication_LanSetting = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Setting = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Setting_AlwaysSimulate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Setting_GraphShape = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Setting_GraphShape_Ellipse = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Setting_GraphShape_TrueCircle = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.graphAreaPanelContextMenuStrip_SelectCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_RangeCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_ReversePaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.PortCheckTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.setupCanvasContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.setupCanvasContextMenuStrip_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.setupCanvasContextMenuStrip_SetSelectObjectColorOffset = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoScrollLeftTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScrollRightTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScrollUpTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScrollDownTimer = New System.Windows.Forms.Timer(Me.components)
        Me.patchCanvasContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.patchCanvasContextMenuStrip_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.itemCanvasContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.itemCanvasContextMenuStrip_RangeAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.itemCanvasContextMenuStrip_RangeDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.backgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SendProjectBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.activeTimelineLabel = New System.Windows.Forms.Label()
        Me.MainCtrlTab = New System.Windows.Forms.TabControl()
        Me.Setup = New System.Windows.Forms.TabPage()
        Me.setupCanvas = New LedColorPlayer.customPanel()
        Me.Patch = New System.Windows.Forms.TabPage()
        Me.patchUnivTabControl = New System.Windows.Forms.TabControl()
        Me.univ1 = New System.Windows.Forms.TabPage()
        Me.patchCanvas_One = New LedColorPlayer.customPanel()
        Me.univ2 = New System.Windows.Forms.TabPage()
        Me.patchCanvas_Two = New LedColorPlayer.customPanel()
        Me.Group = New System.Windows.Forms.TabPage()
        Me.CopyGroupButton = New System.Windows.Forms.Button()
        Me.downGroupButton = New System.Windows.Forms.Button()
        Me.upGroupButton = New System.Windows.Forms.Button()
        Me.RemoveGroupButton = New System.Windows.Forms.Button()
        Me.AddGroupButton = New System.Windows.Forms.Button()
        Me.GroupDataGridView = New System.Windows.Forms.DataGridView()
        Me.GroupNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupeType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ItemNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Program = New System.Windows.Forms.TabPage()
        Me.CustomPanel2 = New LedColorPlayer.customPanel()
        Me.leftTimeMoveButton = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TimePatternButton_3 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_11 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_8 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_2 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_7 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_0 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_4 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_6 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_5 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_10 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_9 = New System.Windows.Forms.RadioButton()
        Me.TimePatternButton_1 = New System.Windows.Forms.RadioButton()
        Me.rightTimeMoveButton = New System.Windows.Forms.Button()
        Me.viewMainProgramTimeLine = New LedColorPlayer.ProgramTimeLine()
        Me.graphHScrollBar = New System.Windows.Forms.HScrollBar()
        Me.timeLineBasePanel = New LedColorPlayer.customPanel()
        Me.programTimeLineCanvas = New LedColorPlayer.customPanel()
        Me.SimulationControlPanel = New LedColorPlayer.SimulationControlPanel()
        Me.TimeEvent = New System.Windows.Forms.TabPage()
        Me.EventControl = New LedColorPlayer.EventControl()
        Me.smpteTimeEvent = New System.Windows.Forms.TabPage()
        Me.SmpteEventControl = New LedColorPlayer.EventControl()
        Me.Rdm = New System.Windows.Forms.TabPage()
        Me.RdmControl = New LedColorPlayer.RdmControl()
        Me.config = New System.Windows.Forms.TabPage()
        Me.SetupWindow = New LedColorPlayer.SetupWindow()
        Me.RdmUpperPanel = New System.Windows.Forms.Panel()
        Me.RdmDeviceGetButton = New System.Windows.Forms.Button()
        Me.RdmGetDeviceLabelButton = New System.Windows.Forms.Button()
        Me.TuSettingButton = New System.Windows.Forms.Button()
        Me.RdmSetTuComboBox = New System.Windows.Forms.ComboBox()
        Me.RdmSaveCsvButton = New System.Windows.Forms.Button()
        Me.RdmSaveButton = New System.Windows.Forms.Button()
        Me.RdmTuCheckButton = New System.Windows.Forms.Button()
        Me.RdmConnectCheckButton = New System.Windows.Forms.Button()
        Me.RdmSearchButton = New System.Windows.Forms.Button()
        Me.ProgramUpperPanel = New System.Windows.Forms.Panel()
        Me.PatternViewGroupSettingButton = New System.Windows.Forms.Button()
        Me.PatternGroupLoopLabel = New System.Windows.Forms.Label()
        Me.ProjectEffectNumLabel = New System.Windows.Forms.Label()
        Me.ProgramNameTextBox = New System.Windows.Forms.TextBox()
        Me.SetupUpperPanel = New System.Windows.Forms.Panel()
        Me.templatePanel = New LedColorPlayer.customPanel()
        Me.TemplateViewButton = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TemplateParamLockCheckBox = New System.Windows.Forms.CheckBox()
        Me.TemplateSizeNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.TemplateAlphaNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.TemplateSizeLabel = New System.Windows.Forms.Label()
        Me.TemplateSizeTrackBar = New System.Windows.Forms.TrackBar()
        Me.TemplateMoveCheckBox = New System.Windows.Forms.CheckBox()
        Me.TemplateAlphaLabel = New System.Windows.Forms.Label()
        Me.TemplateDeleteButton = New System.Windows.Forms.Button()
        Me.TemplateLoadButton = New System.Windows.Forms.Button()
        Me.TemplateAlphaTrackBar = New System.Windows.Forms.TrackBar()
        Me.SetupScaleTrackBar = New System.Windows.Forms.TrackBar()
        Me.SetupFixtureInfoLabel = New System.Windows.Forms.Label()
        Me.SetupScaleLabel = New System.Windows.Forms.Label()
        Me.ViewGridCheckBox = New System.Windows.Forms.CheckBox()
        Me.CtrlSnapCheckBox = New System.Windows.Forms.CheckBox()
        Me.effectPanel = New LedColorPlayer.customPanel()
        Me.PatternSubTabCtrl = New System.Windows.Forms.TabControl()
        Me.PatternList = New System.Windows.Forms.TabPage()
        Me.downProgramButton = New System.Windows.Forms.Button()
        Me.upProgramButton = New System.Windows.Forms.Button()
        Me.copyProgramButton = New System.Windows.Forms.Button()
        Me.removeProgramButton = New System.Windows.Forms.Button()
        Me.addProgramButton = New System.Windows.Forms.Button()
        Me.ProgramListBox = New System.Windows.Forms.ListBox()
        Me.patternItemCanvasBase = New System.Windows.Forms.TabPage()
        Me.patternItemPanel = New LedColorPlayer.customPanel()
        Me.programListPanel = New LedColorPlayer.customPanel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.EventItemPanelBase = New System.Windows.Forms.TabPage()
        Me.eventItemPanel = New LedColorPlayer.customPanel()
        Me.libraryPanel = New LedColorPlayer.customPanel()
        Me.TabControl5 = New System.Windows.Forms.TabControl()
        Me.Library = New System.Windows.Forms.TabPage()
        Me.setupAutoMapButton = New System.Windows.Forms.CheckBox()
        Me.setupLibraryItemCanvasBasePanel = New System.Windows.Forms.Panel()
        Me.setupLibraryItemCanvas = New LedColorPlayer.customPanel()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.CustomPanel1 = New LedColorPlayer.customPanel()
        Me.colorOffsetWLabel = New System.Windows.Forms.Label()
        Me.ColorOffsetWhiteNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.ColorOffsetGreenNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.colorOffsetBLabel = New System.Windows.Forms.Label()
        Me.ColorOffsetRedNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.colorOffsetGLabel = New System.Windows.Forms.Label()
        Me.ColorOffsetBlueNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.colorOffsetRLabel = New System.Windows.Forms.Label()
        Me.colorOffsetPanel = New LedColorPlayer.customPanel()
        Me.itemPanel = New LedColorPlayer.customPanel()
        Me.TabControl4 = New System.Windows.Forms.TabControl()
        Me.Item = New System.Windows.Forms.TabPage()
        Me.itemCanvas = New LedColorPlayer.customPanel()
        Me.RdmSearchBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.RdmSaveTuBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.RdmTuStatusBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.RdmConnectStatusBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.RdmGetDeviceLabelBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.RdmDeviceGetBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.applicationMainMenuStrip.SuspendLayout()
        Me.graphAreaPanelContextMenuStrip.SuspendLayout()
        Me.setupCanvasContextMenuStrip.SuspendLayout()
        Me.patchCanvasContextMenuStrip.SuspendLayout()
        Me.itemCanvasContextMenuStrip.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.MainCtrlTab.SuspendLayout()
        Me.Setup.SuspendLayout()
        Me.Patch.SuspendLayout()
        Me.patchUnivTabControl.SuspendLayout()
        Me.univ1.SuspendLayout()
        Me.univ2.SuspendLayout()
        Me.Group.SuspendLayout()
        CType(Me.GroupDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Program.SuspendLayout()
        Me.CustomPanel2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.timeLineBasePanel.SuspendLayout()
        Me.TimeEvent.SuspendLayout()
        Me.smpteTimeEvent.SuspendLayout()
        Me.Rdm.SuspendLayout()
        Me.config.SuspendLayout()
        Me.RdmUpperPanel.SuspendLayout()
        Me.ProgramUpperPanel.SuspendLayout()
        Me.SetupUpperPanel.SuspendLayout()
        Me.templatePanel.SuspendLayout()
        CType(Me.TemplateSizeNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemplateAlphaNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemplateSizeTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemplateAlphaTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SetupScaleTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.effectPanel.SuspendLayout()
        Me.PatternSubTabCtrl.SuspendLayout()
        Me.PatternList.SuspendLayout()
        Me.patternItemCanvasBase.SuspendLayout()
        Me.programListPanel.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.EventItemPanelBase.SuspendLayout()
        Me.libraryPanel.SuspendLayout()
        Me.TabControl5.SuspendLayout()
        Me.Library.SuspendLayout()
        Me.setupLibraryItemCanvasBasePanel.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.CustomPanel1.SuspendLayout()
        CType(Me.ColorOffsetWhiteNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorOffsetGreenNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorOffsetRedNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorOffsetBlueNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.itemPanel.SuspendLayout()
        Me.TabControl4.SuspendLayout()
        Me.Item.SuspendLayout()
        Me.SuspendLayout()
        '
        'scrollTimer
        '
        Me.scrollTimer.Enabled = True
        Me.scrollTimer.Interval = 5
        '
        'ToolStripMenuItem_Help
        '
        Me.ToolStripMenuItem_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Help_VersionInformation})
        Me.ToolStripMenuItem_Help.Name = "ToolStripMenuItem_Help"
        Me.ToolStripMenuItem_Help.Size = New System.Drawing.Size(65, 20)
        Me.ToolStripMenuItem_Help.Text = "ヘルプ(&H)"
        '
        'ToolStripMenuItem_Help_VersionInformation
        '
        Me.ToolStripMenuItem_Help_VersionInformation.Name = "ToolStripMenuItem_Help_VersionInformation"
        Me.ToolStripMenuItem_Help_VersionInformation.Size = New System.Drawing.Size(142, 22)
        Me.ToolStripMenuItem_Help_VersionInformation.Text = "バージョン情報"
        '
        'applicationMainMenuStrip
        '
        Me.applicationMainMenuStrip.BackColor = System.Drawing.Color.Gainsboro
        Me.applicationMainMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_File, Me.ToolStripMenuItem_Function, Me.ToolStripMenuItem_Communication, Me.ToolStripMenuItem_Setting, Me.ToolStripMenuItem_Help})
        Me.applicationMainMenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.applicationMainMenuStrip.Name = "applicationMainMenuStrip"
        Me.applicationMainMenuStrip.Size = New System.Drawing.Size(944, 24)
        Me.applicationMainMenuStrip.TabIndex = 1
        Me.applicationMainMenuStrip.Text = "MainMenuStrip"
        '
        'ToolStripMenuItem_File
        '
        Me.ToolStripMenuItem_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_File_New, Me.ToolStripMenuItem_File_Load, Me.ToolStripMenuItem_File_Save, Me.ToolStripMenuItem_File_NewSave, Me.ToolStripMenuItem_File_History, Me.ToolStripMenuItem_File_Exit})
        Me.ToolStripMenuItem_File.Name = "ToolStripMenuItem_File"
        Me.ToolStripMenuItem_File.Size = New System.Drawing.Size(53, 20)
        Me.ToolStripMenuItem_File.Text = "ファイル"
        '
        'ToolStripMenuItem_File_New
        '
        Me.ToolStripMenuItem_File_New.Name = "ToolStripMenuItem_File_New"
        Me.ToolStripMenuItem_File_New.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem_File_New.Text = "新規作成"
        '
        'ToolStripMenuItem_File_Load
        '
        Me.ToolStripMenuItem_File_Load.Name = "ToolStripMenuItem_File_Load"
        Me.ToolStripMenuItem_File_Load.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem_File_Load.Text = "読み込み"
        '
        'ToolStripMenuItem_File_Save
        '
        Me.ToolStripMenuItem_File_Save.Name = "ToolStripMenuItem_File_Save"
        Me.ToolStripMenuItem_File_Save.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.ToolStripMenuItem_File_Save.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem_File_Save.Text = "上書き保存"
        '
        'ToolStripMenuItem_File_NewSave
        '
        Me.ToolStripMenuItem_File_NewSave.Name = "ToolStripMenuItem_File_NewSave"
        Me.ToolStripMenuItem_File_NewSave.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem_File_NewSave.Text = "名前を付けて保存"
        '
        'ToolStripMenuItem_File_History
        '
        Me.ToolStripMenuItem_File_History.Name = "ToolStripMenuItem_File_History"
        Me.ToolStripMenuItem_File_History.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem_File_History.Text = "最近使ったファイル"
        '
        'ToolStripMenuItem_File_Exit
        '
        Me.ToolStripMenuItem_File_Exit.Name = "ToolStripMenuItem_File_Exit"
        Me.ToolStripMenuItem_File_Exit.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem_File_Exit.Text = "終了"
        '
        'ToolStripMenuItem_Function
        '
        Me.ToolStripMenuItem_Function.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Function_Convert, Me.ToolStripMenuItem_Function_Undo, Me.ToolStripMenuItem_Function_Redo, Me.ToolStripMenuItem_Function_ReplaceUserEffect, Me.ToolStripMenuItem_Function_StatusView, Me.ToolStripMenuItem_Function_SendProject, Me.ToolStripMenuItem_Function_ExportItacsCsv, Me.ToolStripMenuItem_Function_CopyOtherProject})
        Me.ToolStripMenuItem_Function.Name = "ToolStripMenuItem_Function"
        Me.ToolStripMenuItem_Function.Size = New System.Drawing.Size(43, 20)
        Me.ToolStripMenuItem_Function.Text = "機能"
        '
        'ToolStripMenuItem_Function_Convert
        '
        Me.ToolStripMenuItem_Function_Convert.Name = "ToolStripMenuItem_Function_Convert"
        Me.ToolStripMenuItem_Function_Convert.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_Convert.Text = "コンバート"
        '
        'ToolStripMenuItem_Function_Undo
        '
        Me.ToolStripMenuItem_Function_Undo.Name = "ToolStripMenuItem_Function_Undo"
        Me.ToolStripMenuItem_Function_Undo.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_Undo.Text = "Undo"
        '
        'ToolStripMenuItem_Function_Redo
        '
        Me.ToolStripMenuItem_Function_Redo.Name = "ToolStripMenuItem_Function_Redo"
        Me.ToolStripMenuItem_Function_Redo.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_Redo.Text = "Redo"
        '
        'ToolStripMenuItem_Function_ReplaceUserEffect
        '
        Me.ToolStripMenuItem_Function_ReplaceUserEffect.Name = "ToolStripMenuItem_Function_ReplaceUserEffect"
        Me.ToolStripMenuItem_Function_ReplaceUserEffect.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_ReplaceUserEffect.Text = "UserEffectの置換"
        '
        'ToolStripMenuItem_Function_StatusView
        '
        Me.ToolStripMenuItem_Function_StatusView.Name = "ToolStripMenuItem_Function_StatusView"
        Me.ToolStripMenuItem_Function_StatusView.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_StatusView.Text = "コントローラビュー"
        '
        'ToolStripMenuItem_Function_SendProject
        '
        Me.ToolStripMenuItem_Function_SendProject.Name = "ToolStripMenuItem_Function_SendProject"
        Me.ToolStripMenuItem_Function_SendProject.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_SendProject.Text = "プロジェクトデータの送信"
        '
        'ToolStripMenuItem_Function_ExportItacsCsv
        '
        Me.ToolStripMenuItem_Function_ExportItacsCsv.Name = "ToolStripMenuItem_Function_ExportItacsCsv"
        Me.ToolStripMenuItem_Function_ExportItacsCsv.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_ExportItacsCsv.Text = "ITACS-CSV出力"
        '
        'ToolStripMenuItem_Function_CopyOtherProject
        '
        Me.ToolStripMenuItem_Function_CopyOtherProject.Name = "ToolStripMenuItem_Function_CopyOtherProject"
        Me.ToolStripMenuItem_Function_CopyOtherProject.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Function_CopyOtherProject.Text = "他プロジェクトから取り込み"
        '
        'ToolStripMenuItem_Communication
        '
        Me.ToolStripMenuItem_Communication.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Communication_ConnectType, Me.ToolStripMenuItem_Communication_LanSetting})
        Me.ToolStripMenuItem_Communication.Name = "ToolStripMenuItem_Communication"
        Me.ToolStripMenuItem_Communication.Size = New System.Drawing.Size(43, 20)
        Me.ToolStripMenuItem_Communication.Text = "通信"
        '
        'ToolStripMenuItem_Communication_ConnectType
        '
        Me.ToolStripMenuItem_Communication_ConnectType.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Communication_ConnectType_USB, Me.ToolStripMenuItem_Communication_ConnectType_Lan})
        Me.ToolStripMenuItem_Communication_ConnectType.Name = "ToolStripMenuItem_Communication_ConnectType"
        Me.ToolStripMenuItem_Communication_ConnectType.Size = New System.Drawing.Size(179, 22)
        Me.ToolStripMenuItem_Communication_ConnectType.Text = "接続方式"
        '
        'ToolStripMenuItem_Communication_ConnectType_USB
        '
        Me.ToolStripMenuItem_Communication_ConnectType_USB.Name = "ToolStripMenuItem_Communication_ConnectType_USB"
        Me.ToolStripMenuItem_Communication_ConnectType_USB.Size = New System.Drawing.Size(97, 22)
        Me.ToolStripMenuItem_Communication_ConnectType_USB.Text = "USB"
        '
        'ToolStripMenuItem_Communication_ConnectType_Lan
        '
        Me.ToolStripMenuItem_Communication_ConnectType_Lan.Name = "ToolStripMenuItem_Communication_ConnectType_Lan"
        Me.ToolStripMenuItem_Communication_ConnectType_Lan.Size = New System.Drawing.Size(97, 22)
        Me.ToolStripMenuItem_Communication_ConnectType_Lan.Text = "LAN"
        '
        'ToolStripMenuItem_Communication_LanSetting
        '
        Me.ToolStripMenuItem_Communication_LanSetting.Name = "ToolStripMenuItem_Communication_LanSetting"
        Me.ToolStripMenuItem_Communication_LanSetting.Size = New System.Drawing.Size(179, 22)
        Me.ToolStripMenuItem_Communication_LanSetting.Text = "LAN接続情報の設定"
        '
        'ToolStripMenuItem_Setting
        '
        Me.ToolStripMenuItem_Setting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Setting_AlwaysSimulate, Me.ToolStripMenuItem_Setting_GraphShape})
        Me.ToolStripMenuItem_Setting.Name = "ToolStripMenuItem_Setting"
        Me.ToolStripMenuItem_Setting.Size = New System.Drawing.Size(43, 20)
        Me.ToolStripMenuItem_Setting.Text = "設定"
        '
        'ToolStripMenuItem_Setting_AlwaysSimulate
        '
        Me.ToolStripMenuItem_Setting_AlwaysSimulate.Checked = True
        Me.ToolStripMenuItem_Setting_AlwaysSimulate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripMenuItem_Setting_AlwaysSimulate.Name = "ToolStripMenuItem_Setting_AlwaysSimulate"
        Me.ToolStripMenuItem_Setting_AlwaysSimulate.Size = New System.Drawing.Size(224, 22)
        Me.ToolStripMenuItem_Setting_AlwaysSimulate.Text = "機器と接続中は常にシミュレート"
        '
        'ToolStripMenuItem_Setting_GraphShape
        '
        Me.ToolStripMenuItem_Setting_GraphShape.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Setting_GraphShape_Ellipse, Me.ToolStripMenuItem_Setting_GraphShape_TrueCircle})
        Me.ToolStripMenuItem_Setting_GraphShape.Name = "ToolStripMenuItem_Setting_GraphShape"
        Me.ToolStripMenuItem_Setting_GraphShape.Size = New System.Drawing.Size(224, 22)
        Me.ToolStripMenuItem_Setting_GraphShape.Text = "グラフ形状"
        '
        'ToolStripMenuItem_Setting_GraphShape_Ellipse
        '
        Me.ToolStripMenuItem_Setting_GraphShape_Ellipse.Name = "ToolStripMenuItem_Setting_GraphShape_Ellipse"
        Me.ToolStripMenuItem_Setting_GraphShape_Ellipse.Size = New System.Drawing.Size(98, 22)
        Me.ToolStripMenuItem_Setting_GraphShape_Ellipse.Text = "楕円"
        '
        'ToolStripMenuItem_Setting_GraphShape_TrueCircle
        '
        Me.ToolStripMenuItem_Setting_GraphShape_TrueCircle.Name = "ToolStripMenuItem_Setting_GraphShape_TrueCircle"
        Me.ToolStripMenuItem_Setting_GraphShape_TrueCircle.Size = New System.Drawing.Size(98, 22)
        Me.ToolStripMenuItem_Setting_GraphShape_TrueCircle.Text = "真円"
        '
        'graphAreaPanelContextMenuStrip
        '
        Me.graphAreaPanelContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.graphAreaPanelContextMenuStrip_SelectCopy, Me.graphAreaPanelContextMenuStrip_RangeCopy, Me.graphAreaPanelContextMenuStrip_Paste, Me.graphAreaPanelContextMenuStrip_ReversePaste})
        Me.graphAreaPanelContextMenuStrip.Name = "graphAreaPanelContextMenuStrip"
        Me.graphAreaPanelContextMenuStrip.Size = New System.Drawing.Size(185, 92)
        '
        'graphAreaPanelContextMenuStrip_SelectCopy
        '
        Me.graphAreaPanelContextMenuStrip_SelectCopy.Name = "graphAreaPanelContextMenuStrip_SelectCopy"
        Me.graphAreaPanelContextMenuStrip_SelectCopy.Size = New System.Drawing.Size(184, 22)
        Me.graphAreaPanelContextMenuStrip_SelectCopy.Text = "選択オブジェクトをコピー"
        '
        'graphAreaPanelContextMenuStrip_RangeCopy
        '
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Name = "graphAreaPanelContextMenuStrip_RangeCopy"
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Size = New System.Drawing.Size(184, 22)
        Me.graphAreaPanelContextMenuStrip_RangeCopy.Text = "選択範囲をコピー"
        '
        'graphAreaPanelContextMenuStrip_Paste
        '
        Me.graphAreaPanelContextMenuStrip_Paste.Name = "graphAreaPanelContextMenuStrip_Paste"
        Me.graphAreaPanelContextMenuStrip_Paste.Size = New System.Drawing.Size(184, 22)
        Me.graphAreaPanelContextMenuStrip_Paste.Text = "貼り付け"
        '
        'graphAreaPanelContextMenuStrip_ReversePaste
        '
        Me.graphAreaPanelContextMenuStrip_ReversePaste.Name = "graphAreaPanelContextMenuStrip_ReversePaste"
        Me.graphAreaPanelContextMenuStrip_ReversePaste.Size = New System.Drawing.Size(184, 22)
        Me.graphAreaPanelContextMenuStrip_ReversePaste.Text = "反転して貼り付け"
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 550)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(944, 22)
        Me.StatusStrip.TabIndex = 0
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'setupCanvasContextMenuStrip
        '
        Me.setupCanvasContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.setupCanvasContextMenuStrip_Delete, Me.setupCanvasContextMenuStrip_SetSelectObjectColorOffset})
        Me.setupCanvasContextMenuStrip.Name = "setupCanvasContextMenuStrip"
        Me.setupCanvasContextMenuStrip.Size = New System.Drawing.Size(173, 48)
        '
        'setupCanvasContextMenuStrip_Delete
        '
        Me.setupCanvasContextMenuStrip_Delete.Name = "setupCanvasContextMenuStrip_Delete"
        Me.setupCanvasContextMenuStrip_Delete.Size = New System.Drawing.Size(172, 22)
        Me.setupCanvasContextMenuStrip_Delete.Text = "削除"
        '
        'setupCanvasContextMenuStrip_SetSelectObjectColorOffset
        '
        Me.setupCanvasContextMenuStrip_SetSelectObjectColorOffset.Name = "setupCanvasContextMenuStrip_SetSelectObjectColorOffset"
        Me.setupCanvasContextMenuStrip_SetSelectObjectColorOffset.Size = New System.Drawing.Size(172, 22)
        Me.setupCanvasContextMenuStrip_SetSelectObjectColorOffset.Text = "カラーオフセット設定"
        '
        'AutoScrollLeftTimer
        '
        Me.AutoScrollLeftTimer.Interval = 5
        '
        'AutoScrollRightTimer
        '
        Me.AutoScrollRightTimer.Interval = 5
        '
        'AutoScrollUpTimer
        '
        Me.AutoScrollUpTimer.Interval = 5
        '
        'AutoScrollDownTimer
        '
        Me.AutoScrollDownTimer.Interval = 5
        '
        'patchCanvasContextMenuStrip
        '
        Me.patchCanvasContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.patchCanvasContextMenuStrip_Delete})
        Me.patchCanvasContextMenuStrip.Name = "patchCanvasContextMenuStrip"
        Me.patchCanvasContextMenuStrip.Size = New System.Drawing.Size(99, 26)
        '
        'patchCanvasContextMenuStrip_Delete
        '
        Me.patchCanvasContextMenuStrip_Delete.Name = "patchCanvasContextMenuStrip_Delete"
        Me.patchCanvasContextMenuStrip_Delete.Size = New System.Drawing.Size(98, 22)
        Me.patchCanvasContextMenuStrip_Delete.Text = "削除"
        '
        'itemCanvasContextMenuStrip
        '
        Me.itemCanvasContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itemCanvasContextMenuStrip_RangeAdd, Me.itemCanvasContextMenuStrip_RangeDelete})
        Me.itemCanvasContextMenuStrip.Name = "itemCanvasContextMenuStrip"
        Me.itemCanvasContextMenuStrip.Size = New System.Drawing.Size(220, 48)
        '
        'itemCanvasContextMenuStrip_RangeAdd
        '
        Me.itemCanvasContextMenuStrip_RangeAdd.Name = "itemCanvasContextMenuStrip_RangeAdd"
        Me.itemCanvasContextMenuStrip_RangeAdd.Size = New System.Drawing.Size(219, 22)
        Me.itemCanvasContextMenuStrip_RangeAdd.Text = "選択しているオブジェクトを追加"
        '
        'itemCanvasContextMenuStrip_RangeDelete
        '
        Me.itemCanvasContextMenuStrip_RangeDelete.Name = "itemCanvasContextMenuStrip_RangeDelete"
        Me.itemCanvasContextMenuStrip_RangeDelete.Size = New System.Drawing.Size(219, 22)
        Me.itemCanvasContextMenuStrip_RangeDelete.Text = "選択しているオブジェクトを削除"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(0, 29)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(944, 3)
        Me.Panel1.TabIndex = 30
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.Color.LightGray
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 29)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.LightGray
        Me.SplitContainer1.Panel1.Controls.Add(Me.activeTimelineLabel)
        Me.SplitContainer1.Panel1.Controls.Add(Me.MainCtrlTab)
        Me.SplitContainer1.Panel1.Controls.Add(Me.RdmUpperPanel)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ProgramUpperPanel)
        Me.SplitContainer1.Panel1.Controls.Add(Me.SetupUpperPanel)
        Me.SplitContainer1.Panel1MinSize = 700
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.effectPanel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.programListPanel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.libraryPanel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.itemPanel)
        Me.SplitContainer1.Size = New System.Drawing.Size(944, 518)
        Me.SplitContainer1.SplitterDistance = 705
        Me.SplitContainer1.TabIndex = 28
        '
        'activeTimelineLabel
        '
        Me.activeTimelineLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.activeTimelineLabel.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.activeTimelineLabel.Location = New System.Drawing.Point(538, 90)
        Me.activeTimelineLabel.Name = "activeTimelineLabel"
        Me.activeTimelineLabel.Size = New System.Drawing.Size(150, 24)
        Me.activeTimelineLabel.TabIndex = 53
        Me.activeTimelineLabel.Text = "Label1"
        Me.activeTimelineLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MainCtrlTab
        '
        Me.MainCtrlTab.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainCtrlTab.Controls.Add(Me.Setup)
        Me.MainCtrlTab.Controls.Add(Me.Patch)
        Me.MainCtrlTab.Controls.Add(Me.Group)
        Me.MainCtrlTab.Controls.Add(Me.Program)
        Me.MainCtrlTab.Controls.Add(Me.TimeEvent)
        Me.MainCtrlTab.Controls.Add(Me.smpteTimeEvent)
        Me.MainCtrlTab.Controls.Add(Me.Rdm)
        Me.MainCtrlTab.Controls.Add(Me.config)
        Me.MainCtrlTab.Location = New System.Drawing.Point(0, 99)
        Me.MainCtrlTab.Name = "MainCtrlTab"
        Me.MainCtrlTab.SelectedIndex = 0
        Me.MainCtrlTab.Size = New System.Drawing.Size(698, 414)
        Me.MainCtrlTab.TabIndex = 0
        '
        'Setup
        '
        Me.Setup.AutoScroll = True
        Me.Setup.Controls.Add(Me.setupCanvas)
        Me.Setup.Location = New System.Drawing.Point(4, 22)
        Me.Setup.Name = "Setup"
        Me.Setup.Padding = New System.Windows.Forms.Padding(3)
        Me.Setup.Size = New System.Drawing.Size(690, 388)
        Me.Setup.TabIndex = 0
        Me.Setup.Text = "セットアップ"
        Me.Setup.UseVisualStyleBackColor = True
        '
        'setupCanvas
        '
        Me.setupCanvas.BackColor = System.Drawing.Color.Gainsboro
        Me.setupCanvas.Location = New System.Drawing.Point(0, 0)
        Me.setupCanvas.Name = "setupCanvas"
        Me.setupCanvas.Size = New System.Drawing.Size(3000, 2000)
        Me.setupCanvas.TabIndex = 0
        '
        'Patch
        '
        Me.Patch.BackColor = System.Drawing.Color.Gainsboro
        Me.Patch.Controls.Add(Me.patchUnivTabControl)
        Me.Patch.Location = New System.Drawing.Point(4, 22)
        Me.Patch.Name = "Patch"
        Me.Patch.Padding = New System.Windows.Forms.Padding(3)
        Me.Patch.Size = New System.Drawing.Size(690, 388)
        Me.Patch.TabIndex = 1
        Me.Patch.Text = "パッチ"
        '
        'patchUnivTabControl
        '
        Me.patchUnivTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.patchUnivTabControl.Controls.Add(Me.univ1)
        Me.patchUnivTabControl.Controls.Add(Me.univ2)
        Me.patchUnivTabControl.Location = New System.Drawing.Point(4, 7)
        Me.patchUnivTabControl.Name = "patchUnivTabControl"
        Me.patchUnivTabControl.SelectedIndex = 0
        Me.patchUnivTabControl.Size = New System.Drawing.Size(655, 375)
        Me.patchUnivTabControl.TabIndex = 0
        '
        'univ1
        '
        Me.univ1.AutoScroll = True
        Me.univ1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.univ1.Controls.Add(Me.patchCanvas_One)
        Me.univ1.Location = New System.Drawing.Point(4, 22)
        Me.univ1.Name = "univ1"
        Me.univ1.Padding = New System.Windows.Forms.Padding(3)
        Me.univ1.Size = New System.Drawing.Size(647, 349)
        Me.univ1.TabIndex = 0
        Me.univ1.Text = "ユニバース#1"
        '
        'patchCanvas_One
        '
        Me.patchCanvas_One.BackColor = System.Drawing.Color.WhiteSmoke
        Me.patchCanvas_One.Location = New System.Drawing.Point(0, 0)
        Me.patchCanvas_One.Name = "patchCanvas_One"
        Me.patchCanvas_One.Size = New System.Drawing.Size(641, 343)
        Me.patchCanvas_One.TabIndex = 0
        '
        'univ2
        '
        Me.univ2.AutoScroll = True
        Me.univ2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.univ2.Controls.Add(Me.patchCanvas_Two)
        Me.univ2.Location = New System.Drawing.Point(4, 22)
        Me.univ2.Name = "univ2"
        Me.univ2.Padding = New System.Windows.Forms.Padding(3)
        Me.univ2.Size = New System.Drawing.Size(647, 349)
        Me.univ2.TabIndex = 1
        Me.univ2.Text = "ユニバース#2"
        '
        'patchCanvas_Two
        '
        Me.patchCanvas_Two.BackColor = System.Drawing.Color.WhiteSmoke
        Me.patchCanvas_Two.Location = New System.Drawing.Point(0, 0)
        Me.patchCanvas_Two.Name = "patchCanvas_Two"
        Me.patchCanvas_Two.Size = New System.Drawing.Size(492, 336)
        Me.patchCanvas_Two.TabIndex = 1
        '
        'Group
        '
        Me.Group.BackColor = System.Drawing.Color.Gainsboro
        Me.Group.Controls.Add(Me.CopyGroupButton)
        Me.Group.Controls.Add(Me.downGroupButton)
        Me.Group.Controls.Add(Me.upGroupButton)
        Me.Group.Controls.Add(Me.RemoveGroupButton)
        Me.Group.Controls.Add(Me.AddGroupButton)
        Me.Group.Controls.Add(Me.GroupDataGridView)
        Me.Group.Location = New System.Drawing.Point(4, 22)
        Me.Group.Name = "Group"
        Me.Group.Size = New System.Drawing.Size(690, 388)
        Me.Group.TabIndex = 2
        Me.Group.Text = "グループ"
        '
        'CopyGroupButton
        '
        Me.CopyGroupButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CopyGroupButton.Location = New System.Drawing.Point(275, 358)
        Me.CopyGroupButton.Name = "CopyGroupButton"
        Me.CopyGroupButton.Size = New System.Drawing.Size(75, 23)
        Me.CopyGroupButton.TabIndex = 5
        Me.CopyGroupButton.Text = "コピー"
        Me.CopyGroupButton.UseVisualStyleBackColor = True
        '
        'downGroupButton
        '
        Me.downGroupButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.downGroupButton.Location = New System.Drawing.Point(437, 358)
        Me.downGroupButton.Name = "downGroupButton"
        Me.downGroupButton.Size = New System.Drawing.Size(75, 23)
        Me.downGroupButton.TabIndex = 4
        Me.downGroupButton.Text = "↓"
        Me.downGroupButton.UseVisualStyleBackColor = True
        '
        'upGroupButton
        '
        Me.upGroupButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.upGroupButton.Location = New System.Drawing.Point(356, 358)
        Me.upGroupButton.Name = "upGroupButton"
        Me.upGroupButton.Size = New System.Drawing.Size(75, 23)
        Me.upGroupButton.TabIndex = 3
        Me.upGroupButton.Text = "↑"
        Me.upGroupButton.UseVisualStyleBackColor = True
        '
        'RemoveGroupButton
        '
        Me.RemoveGroupButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveGroupButton.Location = New System.Drawing.Point(599, 358)
        Me.RemoveGroupButton.Name = "RemoveGroupButton"
        Me.RemoveGroupButton.Size = New System.Drawing.Size(88, 23)
        Me.RemoveGroupButton.TabIndex = 2
        Me.RemoveGroupButton.Text = "削除"
        Me.RemoveGroupButton.UseVisualStyleBackColor = True
        '
        'AddGroupButton
        '
        Me.AddGroupButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddGroupButton.Location = New System.Drawing.Point(518, 358)
        Me.AddGroupButton.Name = "AddGroupButton"
        Me.AddGroupButton.Size = New System.Drawing.Size(75, 23)
        Me.AddGroupButton.TabIndex = 1
        Me.AddGroupButton.Text = "新規"
        Me.AddGroupButton.UseVisualStyleBackColor = True
        '
        'GroupDataGridView
        '
        Me.GroupDataGridView.AllowUserToAddRows = False
        Me.GroupDataGridView.AllowUserToDeleteRows = False
        Me.GroupDataGridView.AllowUserToResizeColumns = False
        Me.GroupDataGridView.AllowUserToResizeRows = False
        Me.GroupDataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GroupDataGridView.BackgroundColor = System.Drawing.Color.Gainsboro
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GroupDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.GroupDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GroupDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GroupNo, Me.GroupName, Me.GroupeType, Me.ItemNum})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GroupDataGridView.DefaultCellStyle = DataGridViewCellStyle5
        Me.GroupDataGridView.Location = New System.Drawing.Point(0, 4)
        Me.GroupDataGridView.Name = "GroupDataGridView"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GroupDataGridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.GroupDataGridView.RowHeadersVisible = False
        Me.GroupDataGridView.RowTemplate.Height = 21
        Me.GroupDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.GroupDataGridView.Size = New System.Drawing.Size(687, 350)
        Me.GroupDataGridView.TabIndex = 0
        '
        'GroupNo
        '
        Me.GroupNo.HeaderText = "グループNo"
        Me.GroupNo.Name = "GroupNo"
        Me.GroupNo.ReadOnly = True
        Me.GroupNo.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupName
        '
        Me.GroupName.HeaderText = "グループ名"
        Me.GroupName.MaxInputLength = 20
        Me.GroupName.Name = "GroupName"
        Me.GroupName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupeType
        '
        Me.GroupeType.HeaderText = "タイプ"
        Me.GroupeType.Name = "GroupeType"
        Me.GroupeType.ReadOnly = True
        Me.GroupeType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ItemNum
        '
        Me.ItemNum.HeaderText = "アイテム数"
        Me.ItemNum.Name = "ItemNum"
        Me.ItemNum.ReadOnly = True
        Me.ItemNum.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Program
        '
        Me.Program.AutoScroll = True
        Me.Program.Controls.Add(Me.CustomPanel2)
        Me.Program.Location = New System.Drawing.Point(4, 22)
        Me.Program.Name = "Program"
        Me.Program.Size = New System.Drawing.Size(690, 388)
        Me.Program.TabIndex = 3
        Me.Program.Text = "パターン"
        Me.Program.UseVisualStyleBackColor = True
        '
        'CustomPanel2
        '
        Me.CustomPanel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomPanel2.BackColor = System.Drawing.Color.LightGray
        Me.CustomPanel2.Controls.Add(Me.leftTimeMoveButton)
        Me.CustomPanel2.Controls.Add(Me.Panel2)
        Me.CustomPanel2.Controls.Add(Me.rightTimeMoveButton)
        Me.CustomPanel2.Controls.Add(Me.viewMainProgramTimeLine)
        Me.CustomPanel2.Controls.Add(Me.graphHScrollBar)
        Me.CustomPanel2.Controls.Add(Me.timeLineBasePanel)
        Me.CustomPanel2.Controls.Add(Me.SimulationControlPanel)
        Me.CustomPanel2.Location = New System.Drawing.Point(1, 0)
        Me.CustomPanel2.Name = "CustomPanel2"
        Me.CustomPanel2.Size = New System.Drawing.Size(687, 385)
        Me.CustomPanel2.TabIndex = 0
        '
        'leftTimeMoveButton
        '
        Me.leftTimeMoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.leftTimeMoveButton.Image = CType(resources.GetObject("leftTimeMoveButton.Image"), System.Drawing.Image)
        Me.leftTimeMoveButton.Location = New System.Drawing.Point(571, 55)
        Me.leftTimeMoveButton.Name = "leftTimeMoveButton"
        Me.leftTimeMoveButton.Size = New System.Drawing.Size(27, 27)
        Me.leftTimeMoveButton.TabIndex = 51
        Me.leftTimeMoveButton.UseVisualStyleBackColor = True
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
        Me.Panel2.Location = New System.Drawing.Point(8, 28)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(302, 62)
        Me.Panel2.TabIndex = 35
        '
        'TimePatternButton_3
        '
        Me.TimePatternButton_3.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_3.Location = New System.Drawing.Point(100, 30)
        Me.TimePatternButton_3.Name = "TimePatternButton_3"
        Me.TimePatternButton_3.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_3.TabIndex = 11
        Me.TimePatternButton_3.TabStop = True
        Me.TimePatternButton_3.Text = "3時間"
        Me.TimePatternButton_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_3.UseVisualStyleBackColor = True
        '
        'TimePatternButton_11
        '
        Me.TimePatternButton_11.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_11.Location = New System.Drawing.Point(0, 3)
        Me.TimePatternButton_11.Name = "TimePatternButton_11"
        Me.TimePatternButton_11.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_11.TabIndex = 10
        Me.TimePatternButton_11.TabStop = True
        Me.TimePatternButton_11.Text = "3秒"
        Me.TimePatternButton_11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_11.UseVisualStyleBackColor = True
        '
        'TimePatternButton_8
        '
        Me.TimePatternButton_8.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_8.Location = New System.Drawing.Point(150, 3)
        Me.TimePatternButton_8.Name = "TimePatternButton_8"
        Me.TimePatternButton_8.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_8.TabIndex = 9
        Me.TimePatternButton_8.TabStop = True
        Me.TimePatternButton_8.Text = "3分"
        Me.TimePatternButton_8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_8.UseVisualStyleBackColor = True
        '
        'TimePatternButton_2
        '
        Me.TimePatternButton_2.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_2.Location = New System.Drawing.Point(150, 30)
        Me.TimePatternButton_2.Name = "TimePatternButton_2"
        Me.TimePatternButton_2.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_2.TabIndex = 2
        Me.TimePatternButton_2.TabStop = True
        Me.TimePatternButton_2.Text = "6時間"
        Me.TimePatternButton_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_2.UseVisualStyleBackColor = True
        '
        'TimePatternButton_7
        '
        Me.TimePatternButton_7.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_7.Location = New System.Drawing.Point(200, 3)
        Me.TimePatternButton_7.Name = "TimePatternButton_7"
        Me.TimePatternButton_7.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_7.TabIndex = 6
        Me.TimePatternButton_7.TabStop = True
        Me.TimePatternButton_7.Text = "6分"
        Me.TimePatternButton_7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_7.UseVisualStyleBackColor = True
        '
        'TimePatternButton_0
        '
        Me.TimePatternButton_0.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_0.Location = New System.Drawing.Point(250, 30)
        Me.TimePatternButton_0.Name = "TimePatternButton_0"
        Me.TimePatternButton_0.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_0.TabIndex = 0
        Me.TimePatternButton_0.TabStop = True
        Me.TimePatternButton_0.Text = "24時間"
        Me.TimePatternButton_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_0.UseVisualStyleBackColor = True
        '
        'TimePatternButton_4
        '
        Me.TimePatternButton_4.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_4.Location = New System.Drawing.Point(50, 30)
        Me.TimePatternButton_4.Name = "TimePatternButton_4"
        Me.TimePatternButton_4.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_4.TabIndex = 3
        Me.TimePatternButton_4.TabStop = True
        Me.TimePatternButton_4.Text = "1時間"
        Me.TimePatternButton_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_4.UseVisualStyleBackColor = True
        '
        'TimePatternButton_6
        '
        Me.TimePatternButton_6.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_6.Location = New System.Drawing.Point(250, 3)
        Me.TimePatternButton_6.Name = "TimePatternButton_6"
        Me.TimePatternButton_6.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_6.TabIndex = 5
        Me.TimePatternButton_6.TabStop = True
        Me.TimePatternButton_6.Text = "12分"
        Me.TimePatternButton_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_6.UseVisualStyleBackColor = True
        '
        'TimePatternButton_5
        '
        Me.TimePatternButton_5.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_5.Location = New System.Drawing.Point(0, 30)
        Me.TimePatternButton_5.Name = "TimePatternButton_5"
        Me.TimePatternButton_5.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_5.TabIndex = 4
        Me.TimePatternButton_5.TabStop = True
        Me.TimePatternButton_5.Text = "30分"
        Me.TimePatternButton_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_5.UseVisualStyleBackColor = True
        '
        'TimePatternButton_10
        '
        Me.TimePatternButton_10.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_10.Location = New System.Drawing.Point(50, 3)
        Me.TimePatternButton_10.Name = "TimePatternButton_10"
        Me.TimePatternButton_10.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_10.TabIndex = 8
        Me.TimePatternButton_10.TabStop = True
        Me.TimePatternButton_10.Text = "12秒"
        Me.TimePatternButton_10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_10.UseVisualStyleBackColor = True
        '
        'TimePatternButton_9
        '
        Me.TimePatternButton_9.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_9.Location = New System.Drawing.Point(100, 3)
        Me.TimePatternButton_9.Name = "TimePatternButton_9"
        Me.TimePatternButton_9.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_9.TabIndex = 7
        Me.TimePatternButton_9.TabStop = True
        Me.TimePatternButton_9.Text = "1分"
        Me.TimePatternButton_9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_9.UseVisualStyleBackColor = True
        '
        'TimePatternButton_1
        '
        Me.TimePatternButton_1.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_1.Location = New System.Drawing.Point(200, 30)
        Me.TimePatternButton_1.Name = "TimePatternButton_1"
        Me.TimePatternButton_1.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_1.TabIndex = 1
        Me.TimePatternButton_1.TabStop = True
        Me.TimePatternButton_1.Text = "12時間"
        Me.TimePatternButton_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_1.UseVisualStyleBackColor = True
        '
        'rightTimeMoveButton
        '
        Me.rightTimeMoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rightTimeMoveButton.Image = CType(resources.GetObject("rightTimeMoveButton.Image"), System.Drawing.Image)
        Me.rightTimeMoveButton.Location = New System.Drawing.Point(601, 55)
        Me.rightTimeMoveButton.Name = "rightTimeMoveButton"
        Me.rightTimeMoveButton.Size = New System.Drawing.Size(27, 27)
        Me.rightTimeMoveButton.TabIndex = 50
        Me.rightTimeMoveButton.UseVisualStyleBackColor = True
        '
        'viewMainProgramTimeLine
        '
        Me.viewMainProgramTimeLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.viewMainProgramTimeLine.Location = New System.Drawing.Point(516, 3)
        Me.viewMainProgramTimeLine.Margin = New System.Windows.Forms.Padding(4)
        Me.viewMainProgramTimeLine.Name = "viewMainProgramTimeLine"
        Me.viewMainProgramTimeLine.Size = New System.Drawing.Size(169, 133)
        Me.viewMainProgramTimeLine.TabIndex = 34
        '
        'graphHScrollBar
        '
        Me.graphHScrollBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphHScrollBar.Location = New System.Drawing.Point(6, 97)
        Me.graphHScrollBar.Name = "graphHScrollBar"
        Me.graphHScrollBar.Size = New System.Drawing.Size(307, 17)
        Me.graphHScrollBar.TabIndex = 31
        '
        'timeLineBasePanel
        '
        Me.timeLineBasePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.timeLineBasePanel.AutoScroll = True
        Me.timeLineBasePanel.Controls.Add(Me.programTimeLineCanvas)
        Me.timeLineBasePanel.Location = New System.Drawing.Point(3, 142)
        Me.timeLineBasePanel.Name = "timeLineBasePanel"
        Me.timeLineBasePanel.Size = New System.Drawing.Size(681, 241)
        Me.timeLineBasePanel.TabIndex = 33
        '
        'programTimeLineCanvas
        '
        Me.programTimeLineCanvas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.programTimeLineCanvas.Location = New System.Drawing.Point(3, 3)
        Me.programTimeLineCanvas.Name = "programTimeLineCanvas"
        Me.programTimeLineCanvas.Size = New System.Drawing.Size(647, 235)
        Me.programTimeLineCanvas.TabIndex = 30
        '
        'SimulationControlPanel
        '
        Me.SimulationControlPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimulationControlPanel.AutoSize = True
        Me.SimulationControlPanel.BackColor = System.Drawing.Color.Silver
        Me.SimulationControlPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SimulationControlPanel.Location = New System.Drawing.Point(319, 28)
        Me.SimulationControlPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.SimulationControlPanel.Name = "SimulationControlPanel"
        Me.SimulationControlPanel.Size = New System.Drawing.Size(189, 85)
        Me.SimulationControlPanel.TabIndex = 1
        '
        'TimeEvent
        '
        Me.TimeEvent.BackColor = System.Drawing.Color.Gainsboro
        Me.TimeEvent.Controls.Add(Me.EventControl)
        Me.TimeEvent.Location = New System.Drawing.Point(4, 22)
        Me.TimeEvent.Name = "TimeEvent"
        Me.TimeEvent.Size = New System.Drawing.Size(690, 388)
        Me.TimeEvent.TabIndex = 4
        Me.TimeEvent.Text = "シーン"
        '
        'EventControl
        '
        Me.EventControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EventControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.EventControl.Location = New System.Drawing.Point(1, 0)
        Me.EventControl.Margin = New System.Windows.Forms.Padding(4)
        Me.EventControl.Name = "EventControl"
        Me.EventControl.Size = New System.Drawing.Size(688, 383)
        Me.EventControl.TabIndex = 3
        '
        'smpteTimeEvent
        '
        Me.smpteTimeEvent.BackColor = System.Drawing.Color.LightGray
        Me.smpteTimeEvent.Controls.Add(Me.SmpteEventControl)
        Me.smpteTimeEvent.Location = New System.Drawing.Point(4, 22)
        Me.smpteTimeEvent.Name = "smpteTimeEvent"
        Me.smpteTimeEvent.Size = New System.Drawing.Size(690, 388)
        Me.smpteTimeEvent.TabIndex = 6
        Me.smpteTimeEvent.Text = "SMPTEシーン"
        '
        'SmpteEventControl
        '
        Me.SmpteEventControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SmpteEventControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SmpteEventControl.Location = New System.Drawing.Point(1, 0)
        Me.SmpteEventControl.Margin = New System.Windows.Forms.Padding(4)
        Me.SmpteEventControl.Name = "SmpteEventControl"
        Me.SmpteEventControl.Size = New System.Drawing.Size(688, 383)
        Me.SmpteEventControl.TabIndex = 4
        '
        'Rdm
        '
        Me.Rdm.BackColor = System.Drawing.Color.Gainsboro
        Me.Rdm.Controls.Add(Me.RdmControl)
        Me.Rdm.Location = New System.Drawing.Point(4, 22)
        Me.Rdm.Name = "Rdm"
        Me.Rdm.Size = New System.Drawing.Size(690, 388)
        Me.Rdm.TabIndex = 7
        Me.Rdm.Text = "RDM"
        '
        'RdmControl
        '
        Me.RdmControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RdmControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.RdmControl.Location = New System.Drawing.Point(1, 0)
        Me.RdmControl.Name = "RdmControl"
        Me.RdmControl.Size = New System.Drawing.Size(688, 383)
        Me.RdmControl.TabIndex = 0
        '
        'config
        '
        Me.config.AutoScroll = True
        Me.config.BackColor = System.Drawing.Color.LightGray
        Me.config.Controls.Add(Me.SetupWindow)
        Me.config.Location = New System.Drawing.Point(4, 22)
        Me.config.Name = "config"
        Me.config.Size = New System.Drawing.Size(690, 388)
        Me.config.TabIndex = 5
        Me.config.Text = "コンフィグ"
        '
        'SetupWindow
        '
        Me.SetupWindow.BackColor = System.Drawing.Color.LightGray
        Me.SetupWindow.Location = New System.Drawing.Point(0, 1)
        Me.SetupWindow.Margin = New System.Windows.Forms.Padding(4)
        Me.SetupWindow.Name = "SetupWindow"
        Me.SetupWindow.Size = New System.Drawing.Size(1787, 364)
        Me.SetupWindow.TabIndex = 0
        '
        'RdmUpperPanel
        '
        Me.RdmUpperPanel.Controls.Add(Me.RdmDeviceGetButton)
        Me.RdmUpperPanel.Controls.Add(Me.RdmGetDeviceLabelButton)
        Me.RdmUpperPanel.Controls.Add(Me.TuSettingButton)
        Me.RdmUpperPanel.Controls.Add(Me.RdmSetTuComboBox)
        Me.RdmUpperPanel.Controls.Add(Me.RdmSaveCsvButton)
        Me.RdmUpperPanel.Controls.Add(Me.RdmSaveButton)
        Me.RdmUpperPanel.Controls.Add(Me.RdmTuCheckButton)
        Me.RdmUpperPanel.Controls.Add(Me.RdmConnectCheckButton)
        Me.RdmUpperPanel.Controls.Add(Me.RdmSearchButton)
        Me.RdmUpperPanel.Location = New System.Drawing.Point(0, 0)
        Me.RdmUpperPanel.Name = "RdmUpperPanel"
        Me.RdmUpperPanel.Size = New System.Drawing.Size(686, 99)
        Me.RdmUpperPanel.TabIndex = 0
        '
        'RdmDeviceGetButton
        '
        Me.RdmDeviceGetButton.Location = New System.Drawing.Point(98, 14)
        Me.RdmDeviceGetButton.Name = "RdmDeviceGetButton"
        Me.RdmDeviceGetButton.Size = New System.Drawing.Size(102, 23)
        Me.RdmDeviceGetButton.TabIndex = 9
        Me.RdmDeviceGetButton.Text = "デバイス情報取得"
        Me.RdmDeviceGetButton.UseVisualStyleBackColor = True
        '
        'RdmGetDeviceLabelButton
        '
        Me.RdmGetDeviceLabelButton.Location = New System.Drawing.Point(279, 14)
        Me.RdmGetDeviceLabelButton.Name = "RdmGetDeviceLabelButton"
        Me.RdmGetDeviceLabelButton.Size = New System.Drawing.Size(105, 23)
        Me.RdmGetDeviceLabelButton.TabIndex = 8
        Me.RdmGetDeviceLabelButton.Text = "デバイスラベル取得"
        Me.RdmGetDeviceLabelButton.UseVisualStyleBackColor = True
        '
        'TuSettingButton
        '
        Me.TuSettingButton.Location = New System.Drawing.Point(406, 60)
        Me.TuSettingButton.Name = "TuSettingButton"
        Me.TuSettingButton.Size = New System.Drawing.Size(146, 23)
        Me.TuSettingButton.TabIndex = 7
        Me.TuSettingButton.Text = "入力T/U一括設定を実行"
        Me.TuSettingButton.UseVisualStyleBackColor = True
        '
        'RdmSetTuComboBox
        '
        Me.RdmSetTuComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RdmSetTuComboBox.FormattingEnabled = True
        Me.RdmSetTuComboBox.Items.AddRange(New Object() {"DMXアドレスと連動", "リストIDと連動", "全て0に設定"})
        Me.RdmSetTuComboBox.Location = New System.Drawing.Point(279, 61)
        Me.RdmSetTuComboBox.Name = "RdmSetTuComboBox"
        Me.RdmSetTuComboBox.Size = New System.Drawing.Size(121, 20)
        Me.RdmSetTuComboBox.TabIndex = 6
        '
        'RdmSaveCsvButton
        '
        Me.RdmSaveCsvButton.Location = New System.Drawing.Point(612, 14)
        Me.RdmSaveCsvButton.Name = "RdmSaveCsvButton"
        Me.RdmSaveCsvButton.Size = New System.Drawing.Size(62, 23)
        Me.RdmSaveCsvButton.TabIndex = 5
        Me.RdmSaveCsvButton.Text = "CSV出力"
        Me.RdmSaveCsvButton.UseVisualStyleBackColor = True
        '
        'RdmSaveButton
        '
        Me.RdmSaveButton.Location = New System.Drawing.Point(557, 60)
        Me.RdmSaveButton.Name = "RdmSaveButton"
        Me.RdmSaveButton.Size = New System.Drawing.Size(117, 23)
        Me.RdmSaveButton.TabIndex = 4
        Me.RdmSaveButton.Text = "編集内容を保存"
        Me.RdmSaveButton.UseVisualStyleBackColor = True
        '
        'RdmTuCheckButton
        '
        Me.RdmTuCheckButton.Location = New System.Drawing.Point(472, 14)
        Me.RdmTuCheckButton.Name = "RdmTuCheckButton"
        Me.RdmTuCheckButton.Size = New System.Drawing.Size(86, 23)
        Me.RdmTuCheckButton.TabIndex = 3
        Me.RdmTuCheckButton.Text = "入力T/U監視"
        Me.RdmTuCheckButton.UseVisualStyleBackColor = True
        '
        'RdmConnectCheckButton
        '
        Me.RdmConnectCheckButton.Location = New System.Drawing.Point(391, 14)
        Me.RdmConnectCheckButton.Name = "RdmConnectCheckButton"
        Me.RdmConnectCheckButton.Size = New System.Drawing.Size(75, 23)
        Me.RdmConnectCheckButton.TabIndex = 2
        Me.RdmConnectCheckButton.Text = "接続監視"
        Me.RdmConnectCheckButton.UseVisualStyleBackColor = True
        '
        'RdmSearchButton
        '
        Me.RdmSearchButton.Location = New System.Drawing.Point(10, 14)
        Me.RdmSearchButton.Name = "RdmSearchButton"
        Me.RdmSearchButton.Size = New System.Drawing.Size(75, 23)
        Me.RdmSearchButton.TabIndex = 0
        Me.RdmSearchButton.Text = "デバイス検索"
        Me.RdmSearchButton.UseVisualStyleBackColor = True
        '
        'ProgramUpperPanel
        '
        Me.ProgramUpperPanel.Controls.Add(Me.PatternViewGroupSettingButton)
        Me.ProgramUpperPanel.Controls.Add(Me.PatternGroupLoopLabel)
        Me.ProgramUpperPanel.Controls.Add(Me.ProjectEffectNumLabel)
        Me.ProgramUpperPanel.Controls.Add(Me.ProgramNameTextBox)
        Me.ProgramUpperPanel.Location = New System.Drawing.Point(0, 0)
        Me.ProgramUpperPanel.Name = "ProgramUpperPanel"
        Me.ProgramUpperPanel.Size = New System.Drawing.Size(422, 99)
        Me.ProgramUpperPanel.TabIndex = 55
        '
        'PatternViewGroupSettingButton
        '
        Me.PatternViewGroupSettingButton.Location = New System.Drawing.Point(308, 75)
        Me.PatternViewGroupSettingButton.Name = "PatternViewGroupSettingButton"
        Me.PatternViewGroupSettingButton.Size = New System.Drawing.Size(111, 23)
        Me.PatternViewGroupSettingButton.TabIndex = 56
        Me.PatternViewGroupSettingButton.Text = "表示グループの設定"
        Me.PatternViewGroupSettingButton.UseVisualStyleBackColor = True
        Me.PatternViewGroupSettingButton.Visible = False
        '
        'PatternGroupLoopLabel
        '
        Me.PatternGroupLoopLabel.AutoSize = True
        Me.PatternGroupLoopLabel.Location = New System.Drawing.Point(3, 62)
        Me.PatternGroupLoopLabel.Name = "PatternGroupLoopLabel"
        Me.PatternGroupLoopLabel.Size = New System.Drawing.Size(141, 12)
        Me.PatternGroupLoopLabel.TabIndex = 55
        Me.PatternGroupLoopLabel.Text = "パターン内ループグループ数:0"
        '
        'ProjectEffectNumLabel
        '
        Me.ProjectEffectNumLabel.AutoSize = True
        Me.ProjectEffectNumLabel.Location = New System.Drawing.Point(3, 45)
        Me.ProjectEffectNumLabel.Name = "ProjectEffectNumLabel"
        Me.ProjectEffectNumLabel.Size = New System.Drawing.Size(162, 12)
        Me.ProjectEffectNumLabel.TabIndex = 52
        Me.ProjectEffectNumLabel.Text = "プロジェクト内チェイスエフェクト数:0"
        '
        'ProgramNameTextBox
        '
        Me.ProgramNameTextBox.BackColor = System.Drawing.Color.Gainsboro
        Me.ProgramNameTextBox.Location = New System.Drawing.Point(2, 77)
        Me.ProgramNameTextBox.MaxLength = 20
        Me.ProgramNameTextBox.Name = "ProgramNameTextBox"
        Me.ProgramNameTextBox.Size = New System.Drawing.Size(243, 19)
        Me.ProgramNameTextBox.TabIndex = 3
        '
        'SetupUpperPanel
        '
        Me.SetupUpperPanel.Controls.Add(Me.templatePanel)
        Me.SetupUpperPanel.Controls.Add(Me.SetupScaleTrackBar)
        Me.SetupUpperPanel.Controls.Add(Me.SetupFixtureInfoLabel)
        Me.SetupUpperPanel.Controls.Add(Me.SetupScaleLabel)
        Me.SetupUpperPanel.Controls.Add(Me.ViewGridCheckBox)
        Me.SetupUpperPanel.Controls.Add(Me.CtrlSnapCheckBox)
        Me.SetupUpperPanel.Location = New System.Drawing.Point(2, 0)
        Me.SetupUpperPanel.Name = "SetupUpperPanel"
        Me.SetupUpperPanel.Size = New System.Drawing.Size(686, 99)
        Me.SetupUpperPanel.TabIndex = 0
        '
        'templatePanel
        '
        Me.templatePanel.Controls.Add(Me.TemplateViewButton)
        Me.templatePanel.Controls.Add(Me.Label4)
        Me.templatePanel.Controls.Add(Me.TemplateParamLockCheckBox)
        Me.templatePanel.Controls.Add(Me.TemplateSizeNumericUpDown)
        Me.templatePanel.Controls.Add(Me.TemplateAlphaNumericUpDown)
        Me.templatePanel.Controls.Add(Me.TemplateSizeLabel)
        Me.templatePanel.Controls.Add(Me.TemplateSizeTrackBar)
        Me.templatePanel.Controls.Add(Me.TemplateMoveCheckBox)
        Me.templatePanel.Controls.Add(Me.TemplateAlphaLabel)
        Me.templatePanel.Controls.Add(Me.TemplateDeleteButton)
        Me.templatePanel.Controls.Add(Me.TemplateLoadButton)
        Me.templatePanel.Controls.Add(Me.TemplateAlphaTrackBar)
        Me.templatePanel.Location = New System.Drawing.Point(306, 1)
        Me.templatePanel.Name = "templatePanel"
        Me.templatePanel.Size = New System.Drawing.Size(380, 91)
        Me.templatePanel.TabIndex = 20
        '
        'TemplateViewButton
        '
        Me.TemplateViewButton.Location = New System.Drawing.Point(13, 43)
        Me.TemplateViewButton.Name = "TemplateViewButton"
        Me.TemplateViewButton.Size = New System.Drawing.Size(71, 23)
        Me.TemplateViewButton.TabIndex = 54
        Me.TemplateViewButton.Text = "非表示"
        Me.TemplateViewButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 12)
        Me.Label4.TabIndex = 31
        Me.Label4.Text = "テンプレート"
        '
        'TemplateParamLockCheckBox
        '
        Me.TemplateParamLockCheckBox.AutoSize = True
        Me.TemplateParamLockCheckBox.Location = New System.Drawing.Point(264, 70)
        Me.TemplateParamLockCheckBox.Name = "TemplateParamLockCheckBox"
        Me.TemplateParamLockCheckBox.Size = New System.Drawing.Size(102, 16)
        Me.TemplateParamLockCheckBox.TabIndex = 30
        Me.TemplateParamLockCheckBox.Text = "パラメータのロック"
        Me.TemplateParamLockCheckBox.UseVisualStyleBackColor = True
        '
        'TemplateSizeNumericUpDown
        '
        Me.TemplateSizeNumericUpDown.DecimalPlaces = 1
        Me.TemplateSizeNumericUpDown.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.TemplateSizeNumericUpDown.Location = New System.Drawing.Point(212, 47)
        Me.TemplateSizeNumericUpDown.Maximum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.TemplateSizeNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.TemplateSizeNumericUpDown.Name = "TemplateSizeNumericUpDown"
        Me.TemplateSizeNumericUpDown.Size = New System.Drawing.Size(46, 19)
        Me.TemplateSizeNumericUpDown.TabIndex = 29
        Me.TemplateSizeNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'TemplateAlphaNumericUpDown
        '
        Me.TemplateAlphaNumericUpDown.DecimalPlaces = 1
        Me.TemplateAlphaNumericUpDown.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.TemplateAlphaNumericUpDown.Location = New System.Drawing.Point(212, 21)
        Me.TemplateAlphaNumericUpDown.Maximum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.TemplateAlphaNumericUpDown.Name = "TemplateAlphaNumericUpDown"
        Me.TemplateAlphaNumericUpDown.Size = New System.Drawing.Size(46, 19)
        Me.TemplateAlphaNumericUpDown.TabIndex = 28
        '
        'TemplateSizeLabel
        '
        Me.TemplateSizeLabel.AutoSize = True
        Me.TemplateSizeLabel.Location = New System.Drawing.Point(168, 50)
        Me.TemplateSizeLabel.Name = "TemplateSizeLabel"
        Me.TemplateSizeLabel.Size = New System.Drawing.Size(34, 12)
        Me.TemplateSizeLabel.TabIndex = 27
        Me.TemplateSizeLabel.Text = "サイズ"
        '
        'TemplateSizeTrackBar
        '
        Me.TemplateSizeTrackBar.AutoSize = False
        Me.TemplateSizeTrackBar.Location = New System.Drawing.Point(264, 41)
        Me.TemplateSizeTrackBar.Minimum = 1
        Me.TemplateSizeTrackBar.Name = "TemplateSizeTrackBar"
        Me.TemplateSizeTrackBar.Size = New System.Drawing.Size(102, 26)
        Me.TemplateSizeTrackBar.TabIndex = 26
        Me.TemplateSizeTrackBar.TickFrequency = 10
        Me.TemplateSizeTrackBar.Value = 10
        '
        'TemplateMoveCheckBox
        '
        Me.TemplateMoveCheckBox.Appearance = System.Windows.Forms.Appearance.Button
        Me.TemplateMoveCheckBox.Location = New System.Drawing.Point(90, 43)
        Me.TemplateMoveCheckBox.Name = "TemplateMoveCheckBox"
        Me.TemplateMoveCheckBox.Size = New System.Drawing.Size(71, 23)
        Me.TemplateMoveCheckBox.TabIndex = 25
        Me.TemplateMoveCheckBox.Text = "移動"
        Me.TemplateMoveCheckBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TemplateMoveCheckBox.UseVisualStyleBackColor = True
        '
        'TemplateAlphaLabel
        '
        Me.TemplateAlphaLabel.AutoSize = True
        Me.TemplateAlphaLabel.Location = New System.Drawing.Point(168, 24)
        Me.TemplateAlphaLabel.Name = "TemplateAlphaLabel"
        Me.TemplateAlphaLabel.Size = New System.Drawing.Size(41, 12)
        Me.TemplateAlphaLabel.TabIndex = 18
        Me.TemplateAlphaLabel.Text = "透過度"
        '
        'TemplateDeleteButton
        '
        Me.TemplateDeleteButton.Location = New System.Drawing.Point(90, 20)
        Me.TemplateDeleteButton.Name = "TemplateDeleteButton"
        Me.TemplateDeleteButton.Size = New System.Drawing.Size(71, 23)
        Me.TemplateDeleteButton.TabIndex = 23
        Me.TemplateDeleteButton.Text = "削除"
        Me.TemplateDeleteButton.UseVisualStyleBackColor = True
        '
        'TemplateLoadButton
        '
        Me.TemplateLoadButton.Location = New System.Drawing.Point(13, 20)
        Me.TemplateLoadButton.Name = "TemplateLoadButton"
        Me.TemplateLoadButton.Size = New System.Drawing.Size(71, 23)
        Me.TemplateLoadButton.TabIndex = 22
        Me.TemplateLoadButton.Text = "読込"
        Me.TemplateLoadButton.UseVisualStyleBackColor = True
        '
        'TemplateAlphaTrackBar
        '
        Me.TemplateAlphaTrackBar.AutoSize = False
        Me.TemplateAlphaTrackBar.Location = New System.Drawing.Point(264, 16)
        Me.TemplateAlphaTrackBar.Name = "TemplateAlphaTrackBar"
        Me.TemplateAlphaTrackBar.Size = New System.Drawing.Size(102, 26)
        Me.TemplateAlphaTrackBar.TabIndex = 13
        Me.TemplateAlphaTrackBar.TickFrequency = 10
        Me.TemplateAlphaTrackBar.Value = 10
        '
        'SetupScaleTrackBar
        '
        Me.SetupScaleTrackBar.AutoSize = False
        Me.SetupScaleTrackBar.Location = New System.Drawing.Point(96, 8)
        Me.SetupScaleTrackBar.Name = "SetupScaleTrackBar"
        Me.SetupScaleTrackBar.Size = New System.Drawing.Size(102, 24)
        Me.SetupScaleTrackBar.TabIndex = 16
        Me.SetupScaleTrackBar.TickFrequency = 10
        Me.SetupScaleTrackBar.Value = 5
        '
        'SetupFixtureInfoLabel
        '
        Me.SetupFixtureInfoLabel.AutoSize = True
        Me.SetupFixtureInfoLabel.Location = New System.Drawing.Point(3, 81)
        Me.SetupFixtureInfoLabel.Name = "SetupFixtureInfoLabel"
        Me.SetupFixtureInfoLabel.Size = New System.Drawing.Size(38, 12)
        Me.SetupFixtureInfoLabel.TabIndex = 54
        Me.SetupFixtureInfoLabel.Text = "Label5"
        '
        'SetupScaleLabel
        '
        Me.SetupScaleLabel.AutoSize = True
        Me.SetupScaleLabel.Location = New System.Drawing.Point(23, 12)
        Me.SetupScaleLabel.Name = "SetupScaleLabel"
        Me.SetupScaleLabel.Size = New System.Drawing.Size(67, 12)
        Me.SetupScaleLabel.TabIndex = 19
        Me.SetupScaleLabel.Text = "全体スケール"
        '
        'ViewGridCheckBox
        '
        Me.ViewGridCheckBox.AutoSize = True
        Me.ViewGridCheckBox.Location = New System.Drawing.Point(233, 9)
        Me.ViewGridCheckBox.Name = "ViewGridCheckBox"
        Me.ViewGridCheckBox.Size = New System.Drawing.Size(56, 16)
        Me.ViewGridCheckBox.TabIndex = 21
        Me.ViewGridCheckBox.Text = "グリッド"
        Me.ViewGridCheckBox.UseVisualStyleBackColor = True
        '
        'CtrlSnapCheckBox
        '
        Me.CtrlSnapCheckBox.AutoSize = True
        Me.CtrlSnapCheckBox.Location = New System.Drawing.Point(233, 28)
        Me.CtrlSnapCheckBox.Name = "CtrlSnapCheckBox"
        Me.CtrlSnapCheckBox.Size = New System.Drawing.Size(59, 16)
        Me.CtrlSnapCheckBox.TabIndex = 22
        Me.CtrlSnapCheckBox.Text = "スナップ"
        Me.CtrlSnapCheckBox.UseVisualStyleBackColor = True
        '
        'effectPanel
        '
        Me.effectPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.effectPanel.Controls.Add(Me.PatternSubTabCtrl)
        Me.effectPanel.Location = New System.Drawing.Point(0, 0)
        Me.effectPanel.Name = "effectPanel"
        Me.effectPanel.Size = New System.Drawing.Size(232, 518)
        Me.effectPanel.TabIndex = 0
        '
        'PatternSubTabCtrl
        '
        Me.PatternSubTabCtrl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PatternSubTabCtrl.Controls.Add(Me.PatternList)
        Me.PatternSubTabCtrl.Controls.Add(Me.patternItemCanvasBase)
        Me.PatternSubTabCtrl.Location = New System.Drawing.Point(4, 4)
        Me.PatternSubTabCtrl.Name = "PatternSubTabCtrl"
        Me.PatternSubTabCtrl.SelectedIndex = 0
        Me.PatternSubTabCtrl.Size = New System.Drawing.Size(225, 505)
        Me.PatternSubTabCtrl.TabIndex = 0
        '
        'PatternList
        '
        Me.PatternList.BackColor = System.Drawing.Color.LightGray
        Me.PatternList.Controls.Add(Me.downProgramButton)
        Me.PatternList.Controls.Add(Me.upProgramButton)
        Me.PatternList.Controls.Add(Me.copyProgramButton)
        Me.PatternList.Controls.Add(Me.removeProgramButton)
        Me.PatternList.Controls.Add(Me.addProgramButton)
        Me.PatternList.Controls.Add(Me.ProgramListBox)
        Me.PatternList.Location = New System.Drawing.Point(4, 22)
        Me.PatternList.Name = "PatternList"
        Me.PatternList.Size = New System.Drawing.Size(217, 479)
        Me.PatternList.TabIndex = 1
        Me.PatternList.Text = "パターンリスト"
        '
        'downProgramButton
        '
        Me.downProgramButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.downProgramButton.Location = New System.Drawing.Point(113, 424)
        Me.downProgramButton.Name = "downProgramButton"
        Me.downProgramButton.Size = New System.Drawing.Size(103, 23)
        Me.downProgramButton.TabIndex = 7
        Me.downProgramButton.Text = "↓"
        Me.downProgramButton.UseVisualStyleBackColor = True
        '
        'upProgramButton
        '
        Me.upProgramButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.upProgramButton.Location = New System.Drawing.Point(3, 424)
        Me.upProgramButton.Name = "upProgramButton"
        Me.upProgramButton.Size = New System.Drawing.Size(103, 23)
        Me.upProgramButton.TabIndex = 6
        Me.upProgramButton.Text = "↑"
        Me.upProgramButton.UseVisualStyleBackColor = True
        '
        'copyProgramButton
        '
        Me.copyProgramButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.copyProgramButton.Location = New System.Drawing.Point(75, 453)
        Me.copyProgramButton.Name = "copyProgramButton"
        Me.copyProgramButton.Size = New System.Drawing.Size(68, 23)
        Me.copyProgramButton.TabIndex = 5
        Me.copyProgramButton.Text = "コピー"
        Me.copyProgramButton.UseVisualStyleBackColor = True
        '
        'removeProgramButton
        '
        Me.removeProgramButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.removeProgramButton.Location = New System.Drawing.Point(147, 453)
        Me.removeProgramButton.Name = "removeProgramButton"
        Me.removeProgramButton.Size = New System.Drawing.Size(68, 23)
        Me.removeProgramButton.TabIndex = 4
        Me.removeProgramButton.Text = "削除"
        Me.removeProgramButton.UseVisualStyleBackColor = True
        '
        'addProgramButton
        '
        Me.addProgramButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.addProgramButton.Location = New System.Drawing.Point(3, 453)
        Me.addProgramButton.Name = "addProgramButton"
        Me.addProgramButton.Size = New System.Drawing.Size(68, 23)
        Me.addProgramButton.TabIndex = 3
        Me.addProgramButton.Text = "新規"
        Me.addProgramButton.UseVisualStyleBackColor = True
        '
        'ProgramListBox
        '
        Me.ProgramListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgramListBox.BackColor = System.Drawing.Color.Gainsboro
        Me.ProgramListBox.FormattingEnabled = True
        Me.ProgramListBox.ItemHeight = 12
        Me.ProgramListBox.Location = New System.Drawing.Point(6, 5)
        Me.ProgramListBox.Name = "ProgramListBox"
        Me.ProgramListBox.Size = New System.Drawing.Size(207, 376)
        Me.ProgramListBox.TabIndex = 0
        '
        'patternItemCanvasBase
        '
        Me.patternItemCanvasBase.AutoScroll = True
        Me.patternItemCanvasBase.Controls.Add(Me.patternItemPanel)
        Me.patternItemCanvasBase.Location = New System.Drawing.Point(4, 22)
        Me.patternItemCanvasBase.Name = "patternItemCanvasBase"
        Me.patternItemCanvasBase.Size = New System.Drawing.Size(217, 479)
        Me.patternItemCanvasBase.TabIndex = 2
        Me.patternItemCanvasBase.Text = "アイテム"
        Me.patternItemCanvasBase.UseVisualStyleBackColor = True
        '
        'patternItemPanel
        '
        Me.patternItemPanel.BackColor = System.Drawing.Color.LightGray
        Me.patternItemPanel.Location = New System.Drawing.Point(0, 0)
        Me.patternItemPanel.Name = "patternItemPanel"
        Me.patternItemPanel.Size = New System.Drawing.Size(3000, 2000)
        Me.patternItemPanel.TabIndex = 0
        '
        'programListPanel
        '
        Me.programListPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.programListPanel.BackColor = System.Drawing.Color.LightGray
        Me.programListPanel.Controls.Add(Me.TabControl1)
        Me.programListPanel.Location = New System.Drawing.Point(0, 0)
        Me.programListPanel.Name = "programListPanel"
        Me.programListPanel.Size = New System.Drawing.Size(232, 518)
        Me.programListPanel.TabIndex = 3
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.EventItemPanelBase)
        Me.TabControl1.Location = New System.Drawing.Point(4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(222, 509)
        Me.TabControl1.TabIndex = 1
        '
        'EventItemPanelBase
        '
        Me.EventItemPanelBase.AutoScroll = True
        Me.EventItemPanelBase.BackColor = System.Drawing.Color.LightGray
        Me.EventItemPanelBase.Controls.Add(Me.eventItemPanel)
        Me.EventItemPanelBase.Location = New System.Drawing.Point(4, 22)
        Me.EventItemPanelBase.Name = "EventItemPanelBase"
        Me.EventItemPanelBase.Size = New System.Drawing.Size(214, 483)
        Me.EventItemPanelBase.TabIndex = 1
        Me.EventItemPanelBase.Text = "アイテム"
        '
        'eventItemPanel
        '
        Me.eventItemPanel.Location = New System.Drawing.Point(0, 0)
        Me.eventItemPanel.Name = "eventItemPanel"
        Me.eventItemPanel.Size = New System.Drawing.Size(3000, 2000)
        Me.eventItemPanel.TabIndex = 0
        '
        'libraryPanel
        '
        Me.libraryPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.libraryPanel.BackColor = System.Drawing.Color.LightGray
        Me.libraryPanel.Controls.Add(Me.TabControl5)
        Me.libraryPanel.Location = New System.Drawing.Point(0, 0)
        Me.libraryPanel.Name = "libraryPanel"
        Me.libraryPanel.Size = New System.Drawing.Size(232, 518)
        Me.libraryPanel.TabIndex = 2
        '
        'TabControl5
        '
        Me.TabControl5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl5.Controls.Add(Me.Library)
        Me.TabControl5.Controls.Add(Me.TabPage2)
        Me.TabControl5.Location = New System.Drawing.Point(4, 4)
        Me.TabControl5.Name = "TabControl5"
        Me.TabControl5.SelectedIndex = 0
        Me.TabControl5.Size = New System.Drawing.Size(222, 511)
        Me.TabControl5.TabIndex = 0
        '
        'Library
        '
        Me.Library.BackColor = System.Drawing.Color.Gainsboro
        Me.Library.Controls.Add(Me.setupAutoMapButton)
        Me.Library.Controls.Add(Me.setupLibraryItemCanvasBasePanel)
        Me.Library.Location = New System.Drawing.Point(4, 22)
        Me.Library.Name = "Library"
        Me.Library.Padding = New System.Windows.Forms.Padding(3)
        Me.Library.Size = New System.Drawing.Size(214, 485)
        Me.Library.TabIndex = 0
        Me.Library.Text = "ライブラリ"
        '
        'setupAutoMapButton
        '
        Me.setupAutoMapButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.setupAutoMapButton.Appearance = System.Windows.Forms.Appearance.Button
        Me.setupAutoMapButton.AutoSize = True
        Me.setupAutoMapButton.Location = New System.Drawing.Point(6, 457)
        Me.setupAutoMapButton.Name = "setupAutoMapButton"
        Me.setupAutoMapButton.Size = New System.Drawing.Size(68, 22)
        Me.setupAutoMapButton.TabIndex = 0
        Me.setupAutoMapButton.Text = "オートパッチ"
        Me.setupAutoMapButton.UseVisualStyleBackColor = True
        '
        'setupLibraryItemCanvasBasePanel
        '
        Me.setupLibraryItemCanvasBasePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setupLibraryItemCanvasBasePanel.AutoScroll = True
        Me.setupLibraryItemCanvasBasePanel.Controls.Add(Me.setupLibraryItemCanvas)
        Me.setupLibraryItemCanvasBasePanel.Location = New System.Drawing.Point(0, 0)
        Me.setupLibraryItemCanvasBasePanel.Name = "setupLibraryItemCanvasBasePanel"
        Me.setupLibraryItemCanvasBasePanel.Size = New System.Drawing.Size(216, 449)
        Me.setupLibraryItemCanvasBasePanel.TabIndex = 0
        '
        'setupLibraryItemCanvas
        '
        Me.setupLibraryItemCanvas.BackColor = System.Drawing.Color.Gainsboro
        Me.setupLibraryItemCanvas.Location = New System.Drawing.Point(0, 0)
        Me.setupLibraryItemCanvas.Name = "setupLibraryItemCanvas"
        Me.setupLibraryItemCanvas.Size = New System.Drawing.Size(190, 444)
        Me.setupLibraryItemCanvas.TabIndex = 2
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CustomPanel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(214, 485)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "カラーオフセット"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CustomPanel1
        '
        Me.CustomPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomPanel1.BackColor = System.Drawing.Color.LightGray
        Me.CustomPanel1.Controls.Add(Me.colorOffsetWLabel)
        Me.CustomPanel1.Controls.Add(Me.ColorOffsetWhiteNumericUpDown)
        Me.CustomPanel1.Controls.Add(Me.ColorOffsetGreenNumericUpDown)
        Me.CustomPanel1.Controls.Add(Me.colorOffsetBLabel)
        Me.CustomPanel1.Controls.Add(Me.ColorOffsetRedNumericUpDown)
        Me.CustomPanel1.Controls.Add(Me.colorOffsetGLabel)
        Me.CustomPanel1.Controls.Add(Me.ColorOffsetBlueNumericUpDown)
        Me.CustomPanel1.Controls.Add(Me.colorOffsetRLabel)
        Me.CustomPanel1.Controls.Add(Me.colorOffsetPanel)
        Me.CustomPanel1.Location = New System.Drawing.Point(0, 0)
        Me.CustomPanel1.Name = "CustomPanel1"
        Me.CustomPanel1.Size = New System.Drawing.Size(214, 484)
        Me.CustomPanel1.TabIndex = 0
        '
        'colorOffsetWLabel
        '
        Me.colorOffsetWLabel.AutoSize = True
        Me.colorOffsetWLabel.Location = New System.Drawing.Point(21, 67)
        Me.colorOffsetWLabel.Name = "colorOffsetWLabel"
        Me.colorOffsetWLabel.Size = New System.Drawing.Size(14, 12)
        Me.colorOffsetWLabel.TabIndex = 22
        Me.colorOffsetWLabel.Text = "W"
        '
        'ColorOffsetWhiteNumericUpDown
        '
        Me.ColorOffsetWhiteNumericUpDown.Location = New System.Drawing.Point(35, 64)
        Me.ColorOffsetWhiteNumericUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ColorOffsetWhiteNumericUpDown.Name = "ColorOffsetWhiteNumericUpDown"
        Me.ColorOffsetWhiteNumericUpDown.Size = New System.Drawing.Size(73, 19)
        Me.ColorOffsetWhiteNumericUpDown.TabIndex = 21
        '
        'ColorOffsetGreenNumericUpDown
        '
        Me.ColorOffsetGreenNumericUpDown.Location = New System.Drawing.Point(35, 31)
        Me.ColorOffsetGreenNumericUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ColorOffsetGreenNumericUpDown.Name = "ColorOffsetGreenNumericUpDown"
        Me.ColorOffsetGreenNumericUpDown.Size = New System.Drawing.Size(73, 19)
        Me.ColorOffsetGreenNumericUpDown.TabIndex = 15
        '
        'colorOffsetBLabel
        '
        Me.colorOffsetBLabel.AutoSize = True
        Me.colorOffsetBLabel.Location = New System.Drawing.Point(21, 50)
        Me.colorOffsetBLabel.Name = "colorOffsetBLabel"
        Me.colorOffsetBLabel.Size = New System.Drawing.Size(13, 12)
        Me.colorOffsetBLabel.TabIndex = 19
        Me.colorOffsetBLabel.Text = "B"
        '
        'ColorOffsetRedNumericUpDown
        '
        Me.ColorOffsetRedNumericUpDown.Location = New System.Drawing.Point(35, 13)
        Me.ColorOffsetRedNumericUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ColorOffsetRedNumericUpDown.Name = "ColorOffsetRedNumericUpDown"
        Me.ColorOffsetRedNumericUpDown.Size = New System.Drawing.Size(73, 19)
        Me.ColorOffsetRedNumericUpDown.TabIndex = 14
        '
        'colorOffsetGLabel
        '
        Me.colorOffsetGLabel.AutoSize = True
        Me.colorOffsetGLabel.Location = New System.Drawing.Point(21, 33)
        Me.colorOffsetGLabel.Name = "colorOffsetGLabel"
        Me.colorOffsetGLabel.Size = New System.Drawing.Size(13, 12)
        Me.colorOffsetGLabel.TabIndex = 20
        Me.colorOffsetGLabel.Text = "G"
        '
        'ColorOffsetBlueNumericUpDown
        '
        Me.ColorOffsetBlueNumericUpDown.Location = New System.Drawing.Point(35, 47)
        Me.ColorOffsetBlueNumericUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ColorOffsetBlueNumericUpDown.Name = "ColorOffsetBlueNumericUpDown"
        Me.ColorOffsetBlueNumericUpDown.Size = New System.Drawing.Size(73, 19)
        Me.ColorOffsetBlueNumericUpDown.TabIndex = 16
        '
        'colorOffsetRLabel
        '
        Me.colorOffsetRLabel.AutoSize = True
        Me.colorOffsetRLabel.Location = New System.Drawing.Point(21, 17)
        Me.colorOffsetRLabel.Name = "colorOffsetRLabel"
        Me.colorOffsetRLabel.Size = New System.Drawing.Size(13, 12)
        Me.colorOffsetRLabel.TabIndex = 18
        Me.colorOffsetRLabel.Text = "R"
        '
        'colorOffsetPanel
        '
        Me.colorOffsetPanel.Location = New System.Drawing.Point(135, 31)
        Me.colorOffsetPanel.Name = "colorOffsetPanel"
        Me.colorOffsetPanel.Size = New System.Drawing.Size(35, 35)
        Me.colorOffsetPanel.TabIndex = 17
        '
        'itemPanel
        '
        Me.itemPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.itemPanel.BackColor = System.Drawing.Color.LightGray
        Me.itemPanel.Controls.Add(Me.TabControl4)
        Me.itemPanel.Location = New System.Drawing.Point(0, 0)
        Me.itemPanel.Name = "itemPanel"
        Me.itemPanel.Size = New System.Drawing.Size(232, 518)
        Me.itemPanel.TabIndex = 1
        '
        'TabControl4
        '
        Me.TabControl4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl4.Controls.Add(Me.Item)
        Me.TabControl4.Location = New System.Drawing.Point(4, 4)
        Me.TabControl4.Name = "TabControl4"
        Me.TabControl4.SelectedIndex = 0
        Me.TabControl4.Size = New System.Drawing.Size(222, 511)
        Me.TabControl4.TabIndex = 0
        '
        'Item
        '
        Me.Item.AutoScroll = True
        Me.Item.Controls.Add(Me.itemCanvas)
        Me.Item.Location = New System.Drawing.Point(4, 22)
        Me.Item.Name = "Item"
        Me.Item.Padding = New System.Windows.Forms.Padding(3)
        Me.Item.Size = New System.Drawing.Size(214, 485)
        Me.Item.TabIndex = 0
        Me.Item.Text = "アイテム"
        Me.Item.UseVisualStyleBackColor = True
        '
        'itemCanvas
        '
        Me.itemCanvas.BackColor = System.Drawing.Color.Gainsboro
        Me.itemCanvas.Location = New System.Drawing.Point(0, 0)
        Me.itemCanvas.Name = "itemCanvas"
        Me.itemCanvas.Size = New System.Drawing.Size(3000, 2000)
        Me.itemCanvas.TabIndex = 1
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(944, 572)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.applicationMainMenuStrip)
        Me.Controls.Add(Me.StatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.applicationMainMenuStrip
        Me.MinimumSize = New System.Drawing.Size(960, 610)
        Me.Name = "MainForm"
        Me.Text = "ColorController"
        Me.applicationMainMenuStrip.ResumeLayout(False)
        Me.applicationMainMenuStrip.PerformLayout()
        Me.graphAreaPanelContextMenuStrip.ResumeLayout(False)
        Me.setupCanvasContextMenuStrip.ResumeLayout(False)
        Me.patchCanvasContextMenuStrip.ResumeLayout(False)
        Me.itemCanvasContextMenuStrip.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.MainCtrlTab.ResumeLayout(False)
        Me.Setup.ResumeLayout(False)
        Me.Patch.ResumeLayout(False)
        Me.patchUnivTabControl.ResumeLayout(False)
        Me.univ1.ResumeLayout(False)
        Me.univ2.ResumeLayout(False)
        Me.Group.ResumeLayout(False)
        CType(Me.GroupDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Program.ResumeLayout(False)
        Me.CustomPanel2.ResumeLayout(False)
        Me.CustomPanel2.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.timeLineBasePanel.ResumeLayout(False)
        Me.TimeEvent.ResumeLayout(False)
        Me.smpteTimeEvent.ResumeLayout(False)
        Me.Rdm.ResumeLayout(False)
        Me.config.ResumeLayout(False)
        Me.RdmUpperPanel.ResumeLayout(False)
        Me.ProgramUpperPanel.ResumeLayout(False)
        Me.ProgramUpperPanel.PerformLayout()
        Me.SetupUpperPanel.ResumeLayout(False)
        Me.SetupUpperPanel.PerformLayout()
        Me.templatePanel.ResumeLayout(False)
        Me.templatePanel.PerformLayout()
        CType(Me.TemplateSizeNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemplateAlphaNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemplateSizeTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemplateAlphaTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SetupScaleTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.effectPanel.ResumeLayout(False)
        Me.PatternSubTabCtrl.ResumeLayout(False)
        Me.PatternList.ResumeLayout(False)
        Me.patternItemCanvasBase.ResumeLayout(False)
        Me.programListPanel.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.EventItemPanelBase.ResumeLayout(False)
        Me.libraryPanel.ResumeLayout(False)
        Me.TabControl5.ResumeLayout(False)
        Me.Library.ResumeLayout(False)
        Me.Library.PerformLayout()
        Me.setupLibraryItemCanvasBasePanel.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.CustomPanel1.ResumeLayout(False)
        Me.CustomPanel1.PerformLayout()
        CType(Me.ColorOffsetWhiteNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorOffsetGreenNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorOffsetRedNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorOffsetBlueNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.itemPanel.ResumeLayout(False)
        Me.TabControl4.ResumeLayout(False)
        Me.Item.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
