<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupWindow
    Inherits System.Windows.Forms.UserControl

    'UserControls overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.setupTabControl = New System.Windows.Forms.TabControl()
        Me.setupTabInput = New System.Windows.Forms.TabPage()
        Me.setupTabOutput = New System.Windows.Forms.TabPage()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.setupTabSmpte = New System.Windows.Forms.TabPage()
        Me.SmpteFrameRateComboBox = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.SmpteFailSafeParamComboBox = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.SmpteFailSafeModeComboBox = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.setupTabController = New System.Windows.Forms.TabPage()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.ControllerTimeSyncMinComboBox = New System.Windows.Forms.ComboBox()
        Me.ControllerTimeSyncHourComboBox = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.setupTabArea = New System.Windows.Forms.TabPage()
        Me.UseAreaSettingCheckBox = New System.Windows.Forms.CheckBox()
        Me.SmpteAreaCheckBox_4 = New System.Windows.Forms.CheckBox()
        Me.SmpteAreaCheckBox_3 = New System.Windows.Forms.CheckBox()
        Me.SmpteAreaCheckBox_2 = New System.Windows.Forms.CheckBox()
        Me.SmpteAreaCheckBox_1 = New System.Windows.Forms.CheckBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.setupTabInputCanvas = New LedColorPlayer.customPanel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.AreaSettingControl_4 = New LedColorPlayer.AreaSettingControl()
        Me.AreaSettingControl_3 = New LedColorPlayer.AreaSettingControl()
        Me.AreaSettingControl_2 = New LedColorPlayer.AreaSettingControl()
        Me.AreaSettingControl_1 = New LedColorPlayer.AreaSettingControl()
        Me.setupTabControl.SuspendLayout()
        Me.setupTabInput.SuspendLayout()
        Me.setupTabOutput.SuspendLayout()
        Me.setupTabSmpte.SuspendLayout()
        Me.setupTabController.SuspendLayout()
        Me.setupTabArea.SuspendLayout()
        Me.setupTabInputCanvas.SuspendLayout()
        Me.SuspendLayout()
        '
        'setupTabControl
        '
        Me.setupTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setupTabControl.Controls.Add(Me.setupTabInput)
        Me.setupTabControl.Controls.Add(Me.setupTabOutput)
        Me.setupTabControl.Controls.Add(Me.setupTabSmpte)
        Me.setupTabControl.Controls.Add(Me.setupTabController)
        Me.setupTabControl.Controls.Add(Me.setupTabArea)
        Me.setupTabControl.Location = New System.Drawing.Point(3, 3)
        Me.setupTabControl.Name = "setupTabControl"
        Me.setupTabControl.SelectedIndex = 0
        Me.setupTabControl.Size = New System.Drawing.Size(1075, 353)
        Me.setupTabControl.TabIndex = 0
        '
        'setupTabInput
        '
        Me.setupTabInput.BackColor = System.Drawing.SystemColors.Control
        Me.setupTabInput.Controls.Add(Me.setupTabInputCanvas)
        Me.setupTabInput.Location = New System.Drawing.Point(4, 22)
        Me.setupTabInput.Name = "setupTabInput"
        Me.setupTabInput.Padding = New System.Windows.Forms.Padding(3)
        Me.setupTabInput.Size = New System.Drawing.Size(1067, 327)
        Me.setupTabInput.TabIndex = 0
        Me.setupTabInput.Text = "入力"
        '
        'setupTabOutput
        '
        Me.setupTabOutput.BackColor = System.Drawing.SystemColors.Control
        Me.setupTabOutput.Controls.Add(Me.Label15)
        Me.setupTabOutput.Controls.Add(Me.Label16)
        Me.setupTabOutput.Controls.Add(Me.Label18)
        Me.setupTabOutput.Controls.Add(Me.Label19)
        Me.setupTabOutput.Controls.Add(Me.Label20)
        Me.setupTabOutput.Controls.Add(Me.Label21)
        Me.setupTabOutput.Controls.Add(Me.Label22)
        Me.setupTabOutput.Controls.Add(Me.Label23)
        Me.setupTabOutput.Controls.Add(Me.Label24)
        Me.setupTabOutput.Controls.Add(Me.Label25)
        Me.setupTabOutput.Controls.Add(Me.Label26)
        Me.setupTabOutput.Location = New System.Drawing.Point(4, 22)
        Me.setupTabOutput.Name = "setupTabOutput"
        Me.setupTabOutput.Padding = New System.Windows.Forms.Padding(3)
        Me.setupTabOutput.Size = New System.Drawing.Size(1067, 327)
        Me.setupTabOutput.TabIndex = 1
        Me.setupTabOutput.Text = "出力"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(19, 237)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(69, 12)
        Me.Label15.TabIndex = 26
        Me.Label15.Text = "・DMXスイッチ"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(19, 157)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(58, 12)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "・サブモード"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(19, 84)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(63, 12)
        Me.Label18.TabIndex = 23
        Me.Label18.Text = "・出力モード"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(865, 52)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(60, 12)
        Me.Label19.TabIndex = 22
        Me.Label19.Text = "出力 8"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(760, 52)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(60, 12)
        Me.Label20.TabIndex = 21
        Me.Label20.Text = "出力 7"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(655, 52)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(60, 12)
        Me.Label21.TabIndex = 20
        Me.Label21.Text = "出力 6"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(550, 52)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(60, 12)
        Me.Label22.TabIndex = 19
        Me.Label22.Text = "出力 5"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(445, 52)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(60, 12)
        Me.Label23.TabIndex = 18
        Me.Label23.Text = "出力 4"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(340, 52)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(60, 12)
        Me.Label24.TabIndex = 17
        Me.Label24.Text = "出力 3"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(235, 52)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(60, 12)
        Me.Label25.TabIndex = 16
        Me.Label25.Text = "出力 2"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(130, 52)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(60, 12)
        Me.Label26.TabIndex = 15
        Me.Label26.Text = "出力 1"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'setupTabSmpte
        '
        Me.setupTabSmpte.BackColor = System.Drawing.SystemColors.Control
        Me.setupTabSmpte.Controls.Add(Me.SmpteFrameRateComboBox)
        Me.setupTabSmpte.Controls.Add(Me.Label14)
        Me.setupTabSmpte.Controls.Add(Me.Label13)
        Me.setupTabSmpte.Controls.Add(Me.SmpteFailSafeParamComboBox)
        Me.setupTabSmpte.Controls.Add(Me.Label12)
        Me.setupTabSmpte.Controls.Add(Me.SmpteFailSafeModeComboBox)
        Me.setupTabSmpte.Controls.Add(Me.Label10)
        Me.setupTabSmpte.Location = New System.Drawing.Point(4, 22)
        Me.setupTabSmpte.Name = "setupTabSmpte"
        Me.setupTabSmpte.Size = New System.Drawing.Size(1067, 327)
        Me.setupTabSmpte.TabIndex = 2
        Me.setupTabSmpte.Text = "SMPTE"
        '
        'SmpteFrameRateComboBox
        '
        Me.SmpteFrameRateComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SmpteFrameRateComboBox.FormattingEnabled = True
        Me.SmpteFrameRateComboBox.Items.AddRange(New Object() {"30フレーム", "29.97フレーム"})
        Me.SmpteFrameRateComboBox.Location = New System.Drawing.Point(89, 157)
        Me.SmpteFrameRateComboBox.Name = "SmpteFrameRateComboBox"
        Me.SmpteFrameRateComboBox.Size = New System.Drawing.Size(121, 20)
        Me.SmpteFrameRateComboBox.TabIndex = 6
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(33, 138)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(112, 12)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = "・SMPTEフレームレート"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(33, 85)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(49, 12)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "パラメータ"
        '
        'SmpteFailSafeParamComboBox
        '
        Me.SmpteFailSafeParamComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SmpteFailSafeParamComboBox.FormattingEnabled = True
        Me.SmpteFailSafeParamComboBox.Location = New System.Drawing.Point(89, 82)
        Me.SmpteFailSafeParamComboBox.Name = "SmpteFailSafeParamComboBox"
        Me.SmpteFailSafeParamComboBox.Size = New System.Drawing.Size(121, 20)
        Me.SmpteFailSafeParamComboBox.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(54, 53)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(29, 12)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "動作"
        '
        'SmpteFailSafeModeComboBox
        '
        Me.SmpteFailSafeModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SmpteFailSafeModeComboBox.FormattingEnabled = True
        Me.SmpteFailSafeModeComboBox.Items.AddRange(New Object() {"フレーム補正", "タイマーで消灯", "消灯"})
        Me.SmpteFailSafeModeComboBox.Location = New System.Drawing.Point(89, 50)
        Me.SmpteFailSafeModeComboBox.Name = "SmpteFailSafeModeComboBox"
        Me.SmpteFailSafeModeComboBox.Size = New System.Drawing.Size(121, 20)
        Me.SmpteFailSafeModeComboBox.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(30, 25)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(180, 12)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "・SMPTE停止時のフェイルセーフ設定"
        '
        'setupTabController
        '
        Me.setupTabController.BackColor = System.Drawing.SystemColors.Control
        Me.setupTabController.Controls.Add(Me.Label28)
        Me.setupTabController.Controls.Add(Me.Label27)
        Me.setupTabController.Controls.Add(Me.ControllerTimeSyncMinComboBox)
        Me.setupTabController.Controls.Add(Me.ControllerTimeSyncHourComboBox)
        Me.setupTabController.Controls.Add(Me.Label17)
        Me.setupTabController.Location = New System.Drawing.Point(4, 22)
        Me.setupTabController.Name = "setupTabController"
        Me.setupTabController.Size = New System.Drawing.Size(1067, 327)
        Me.setupTabController.TabIndex = 3
        Me.setupTabController.Text = "コントローラー"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(160, 53)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(17, 12)
        Me.Label28.TabIndex = 11
        Me.Label28.Text = "分"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(84, 53)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(17, 12)
        Me.Label27.TabIndex = 10
        Me.Label27.Text = "時"
        '
        'ControllerTimeSyncMinComboBox
        '
        Me.ControllerTimeSyncMinComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ControllerTimeSyncMinComboBox.FormattingEnabled = True
        Me.ControllerTimeSyncMinComboBox.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31", "32", "33", "34", "35", "36", "37", "38", "39", "40", "41", "42", "43", "44", "45", "46", "47", "48", "49", "50", "51", "52", "53", "54", "55", "56", "57", "58", "59"})
        Me.ControllerTimeSyncMinComboBox.Location = New System.Drawing.Point(108, 49)
        Me.ControllerTimeSyncMinComboBox.Name = "ControllerTimeSyncMinComboBox"
        Me.ControllerTimeSyncMinComboBox.Size = New System.Drawing.Size(47, 20)
        Me.ControllerTimeSyncMinComboBox.TabIndex = 9
        '
        'ControllerTimeSyncHourComboBox
        '
        Me.ControllerTimeSyncHourComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ControllerTimeSyncHourComboBox.FormattingEnabled = True
        Me.ControllerTimeSyncHourComboBox.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23"})
        Me.ControllerTimeSyncHourComboBox.Location = New System.Drawing.Point(32, 49)
        Me.ControllerTimeSyncHourComboBox.Name = "ControllerTimeSyncHourComboBox"
        Me.ControllerTimeSyncHourComboBox.Size = New System.Drawing.Size(47, 20)
        Me.ControllerTimeSyncHourComboBox.TabIndex = 8
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(30, 25)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(101, 12)
        Me.Label17.TabIndex = 7
        Me.Label17.Text = "・時刻同期タイミング"
        '
        'setupTabArea
        '
        Me.setupTabArea.BackColor = System.Drawing.SystemColors.Control
        Me.setupTabArea.Controls.Add(Me.AreaSettingControl_4)
        Me.setupTabArea.Controls.Add(Me.AreaSettingControl_3)
        Me.setupTabArea.Controls.Add(Me.AreaSettingControl_2)
        Me.setupTabArea.Controls.Add(Me.AreaSettingControl_1)
        Me.setupTabArea.Controls.Add(Me.UseAreaSettingCheckBox)
        Me.setupTabArea.Controls.Add(Me.SmpteAreaCheckBox_4)
        Me.setupTabArea.Controls.Add(Me.SmpteAreaCheckBox_3)
        Me.setupTabArea.Controls.Add(Me.SmpteAreaCheckBox_2)
        Me.setupTabArea.Controls.Add(Me.SmpteAreaCheckBox_1)
        Me.setupTabArea.Controls.Add(Me.Label39)
        Me.setupTabArea.Controls.Add(Me.Label37)
        Me.setupTabArea.Location = New System.Drawing.Point(4, 22)
        Me.setupTabArea.Name = "setupTabArea"
        Me.setupTabArea.Size = New System.Drawing.Size(1067, 327)
        Me.setupTabArea.TabIndex = 4
        Me.setupTabArea.Text = "エリア設定"
        '
        'UseAreaSettingCheckBox
        '
        Me.UseAreaSettingCheckBox.AutoSize = True
        Me.UseAreaSettingCheckBox.Location = New System.Drawing.Point(22, 23)
        Me.UseAreaSettingCheckBox.Name = "UseAreaSettingCheckBox"
        Me.UseAreaSettingCheckBox.Size = New System.Drawing.Size(149, 16)
        Me.UseAreaSettingCheckBox.TabIndex = 28
        Me.UseAreaSettingCheckBox.Text = "エリア分割機能を使用する"
        Me.UseAreaSettingCheckBox.UseVisualStyleBackColor = True
        '
        'SmpteAreaCheckBox_4
        '
        Me.SmpteAreaCheckBox_4.AutoSize = True
        Me.SmpteAreaCheckBox_4.Location = New System.Drawing.Point(498, 133)
        Me.SmpteAreaCheckBox_4.Name = "SmpteAreaCheckBox_4"
        Me.SmpteAreaCheckBox_4.Size = New System.Drawing.Size(55, 16)
        Me.SmpteAreaCheckBox_4.TabIndex = 27
        Me.SmpteAreaCheckBox_4.Text = "エリア4"
        Me.SmpteAreaCheckBox_4.UseVisualStyleBackColor = True
        '
        'SmpteAreaCheckBox_3
        '
        Me.SmpteAreaCheckBox_3.AutoSize = True
        Me.SmpteAreaCheckBox_3.Location = New System.Drawing.Point(498, 115)
        Me.SmpteAreaCheckBox_3.Name = "SmpteAreaCheckBox_3"
        Me.SmpteAreaCheckBox_3.Size = New System.Drawing.Size(55, 16)
        Me.SmpteAreaCheckBox_3.TabIndex = 26
        Me.SmpteAreaCheckBox_3.Text = "エリア3"
        Me.SmpteAreaCheckBox_3.UseVisualStyleBackColor = True
        '
        'SmpteAreaCheckBox_2
        '
        Me.SmpteAreaCheckBox_2.AutoSize = True
        Me.SmpteAreaCheckBox_2.Location = New System.Drawing.Point(498, 97)
        Me.SmpteAreaCheckBox_2.Name = "SmpteAreaCheckBox_2"
        Me.SmpteAreaCheckBox_2.Size = New System.Drawing.Size(55, 16)
        Me.SmpteAreaCheckBox_2.TabIndex = 25
        Me.SmpteAreaCheckBox_2.Text = "エリア2"
        Me.SmpteAreaCheckBox_2.UseVisualStyleBackColor = True
        '
        'SmpteAreaCheckBox_1
        '
        Me.SmpteAreaCheckBox_1.AutoSize = True
        Me.SmpteAreaCheckBox_1.Location = New System.Drawing.Point(498, 79)
        Me.SmpteAreaCheckBox_1.Name = "SmpteAreaCheckBox_1"
        Me.SmpteAreaCheckBox_1.Size = New System.Drawing.Size(55, 16)
        Me.SmpteAreaCheckBox_1.TabIndex = 24
        Me.SmpteAreaCheckBox_1.Text = "エリア1"
        Me.SmpteAreaCheckBox_1.UseVisualStyleBackColor = True
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(479, 60)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(97, 12)
        Me.Label39.TabIndex = 22
        Me.Label39.Text = "・SMPTE対応エリア"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(20, 60)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(84, 12)
        Me.Label37.TabIndex = 21
        Me.Label37.Text = "・エリア分割設定"
        '
        'setupTabInputCanvas
        '
        Me.setupTabInputCanvas.Controls.Add(Me.Label8)
        Me.setupTabInputCanvas.Controls.Add(Me.Label7)
        Me.setupTabInputCanvas.Controls.Add(Me.Label9)
        Me.setupTabInputCanvas.Controls.Add(Me.Label38)
        Me.setupTabInputCanvas.Controls.Add(Me.Label1)
        Me.setupTabInputCanvas.Controls.Add(Me.Label11)
        Me.setupTabInputCanvas.Controls.Add(Me.Label2)
        Me.setupTabInputCanvas.Controls.Add(Me.Label3)
        Me.setupTabInputCanvas.Controls.Add(Me.Label4)
        Me.setupTabInputCanvas.Controls.Add(Me.Label5)
        Me.setupTabInputCanvas.Controls.Add(Me.Label6)
        Me.setupTabInputCanvas.Location = New System.Drawing.Point(-6, 6)
        Me.setupTabInputCanvas.Name = "setupTabInputCanvas"
        Me.setupTabInputCanvas.Size = New System.Drawing.Size(1820, 298)
        Me.setupTabInputCanvas.TabIndex = 13
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(1580, 47)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(48, 12)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "入力 8"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(1380, 47)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 12)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "入力 7"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(25, 84)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(63, 12)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "・入力モード"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(25, 186)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(35, 12)
        Me.Label38.TabIndex = 12
        Me.Label38.Text = "・リスト"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(180, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "入力 1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(25, 158)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(58, 12)
        Me.Label11.TabIndex = 11
        Me.Label11.Text = "・サブモード"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(380, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "入力 2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(580, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 12)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "入力 3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(780, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 12)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "入力 4"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(980, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 12)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "入力 5"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(1180, 47)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 12)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "入力 6"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AreaSettingControl_4
        '
        Me.AreaSettingControl_4.AreaId = 4
        Me.AreaSettingControl_4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AreaSettingControl_4.Location = New System.Drawing.Point(22, 255)
        Me.AreaSettingControl_4.Name = "AreaSettingControl_4"
        Me.AreaSettingControl_4.Size = New System.Drawing.Size(420, 58)
        Me.AreaSettingControl_4.TabIndex = 32
        '
        'AreaSettingControl_3
        '
        Me.AreaSettingControl_3.AreaId = 3
        Me.AreaSettingControl_3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AreaSettingControl_3.Location = New System.Drawing.Point(22, 198)
        Me.AreaSettingControl_3.Name = "AreaSettingControl_3"
        Me.AreaSettingControl_3.Size = New System.Drawing.Size(420, 58)
        Me.AreaSettingControl_3.TabIndex = 31
        '
        'AreaSettingControl_2
        '
        Me.AreaSettingControl_2.AreaId = 2
        Me.AreaSettingControl_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AreaSettingControl_2.Location = New System.Drawing.Point(22, 141)
        Me.AreaSettingControl_2.Name = "AreaSettingControl_2"
        Me.AreaSettingControl_2.Size = New System.Drawing.Size(420, 58)
        Me.AreaSettingControl_2.TabIndex = 30
        '
        'AreaSettingControl_1
        '
        Me.AreaSettingControl_1.AreaId = 1
        Me.AreaSettingControl_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AreaSettingControl_1.Location = New System.Drawing.Point(22, 85)
        Me.AreaSettingControl_1.Name = "AreaSettingControl_1"
        Me.AreaSettingControl_1.Size = New System.Drawing.Size(420, 58)
        Me.AreaSettingControl_1.TabIndex = 29
        '
        'SetupWindow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.LightGray
        Me.Controls.Add(Me.setupTabControl)
        Me.Name = "SetupWindow"
        Me.Size = New System.Drawing.Size(1093, 359)
        Me.setupTabControl.ResumeLayout(False)
        Me.setupTabInput.ResumeLayout(False)
        Me.setupTabOutput.ResumeLayout(False)
        Me.setupTabOutput.PerformLayout()
        Me.setupTabSmpte.ResumeLayout(False)
        Me.setupTabSmpte.PerformLayout()
        Me.setupTabController.ResumeLayout(False)
        Me.setupTabController.PerformLayout()
        Me.setupTabArea.ResumeLayout(False)
        Me.setupTabArea.PerformLayout()
        Me.setupTabInputCanvas.ResumeLayout(False)
        Me.setupTabInputCanvas.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents setupTabControl As System.Windows.Forms.TabControl
    Friend WithEvents setupTabOutput As System.Windows.Forms.TabPage
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents setupTabInput As System.Windows.Forms.TabPage
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents setupTabInputCanvas As LedColorPlayer.customPanel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents setupTabSmpte As System.Windows.Forms.TabPage
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents SmpteFailSafeParamComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents SmpteFailSafeModeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents setupTabController As System.Windows.Forms.TabPage
    Friend WithEvents SmpteFrameRateComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents ControllerTimeSyncMinComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ControllerTimeSyncHourComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents setupTabArea As System.Windows.Forms.TabPage
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents SmpteAreaCheckBox_4 As System.Windows.Forms.CheckBox
    Friend WithEvents SmpteAreaCheckBox_3 As System.Windows.Forms.CheckBox
    Friend WithEvents SmpteAreaCheckBox_2 As System.Windows.Forms.CheckBox
    Friend WithEvents SmpteAreaCheckBox_1 As System.Windows.Forms.CheckBox
    Friend WithEvents UseAreaSettingCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AreaSettingControl_1 As LedColorPlayer.AreaSettingControl
    Friend WithEvents AreaSettingControl_2 As LedColorPlayer.AreaSettingControl
    Friend WithEvents AreaSettingControl_4 As LedColorPlayer.AreaSettingControl
    Friend WithEvents AreaSettingControl_3 As LedColorPlayer.AreaSettingControl

End Class
