<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StateViewWindow
    Inherits System.Windows.Forms.Form

    'Form はコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.TypeComboBox_0 = New System.Windows.Forms.ComboBox()
        Me.NameComboBox_0 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PlayButton = New System.Windows.Forms.Button()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.PlayStateComboBox_0 = New System.Windows.Forms.ComboBox()
        Me.TopMostCheckBox = New System.Windows.Forms.CheckBox()
        Me.AreaCheckBox_0 = New System.Windows.Forms.CheckBox()
        Me.AreaCheckBox_1 = New System.Windows.Forms.CheckBox()
        Me.PlayStateComboBox_1 = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NameComboBox_1 = New System.Windows.Forms.ComboBox()
        Me.TypeComboBox_1 = New System.Windows.Forms.ComboBox()
        Me.AreaCheckBox_2 = New System.Windows.Forms.CheckBox()
        Me.PlayStateComboBox_2 = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NameComboBox_2 = New System.Windows.Forms.ComboBox()
        Me.TypeComboBox_2 = New System.Windows.Forms.ComboBox()
        Me.AreaCheckBox_3 = New System.Windows.Forms.CheckBox()
        Me.PlayStateComboBox_3 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NameComboBox_3 = New System.Windows.Forms.ComboBox()
        Me.TypeComboBox_3 = New System.Windows.Forms.ComboBox()
        Me.DmxViewBaseCanvas = New LedColorPlayer.customPanel()
        Me.DmxViewCanvas = New LedColorPlayer.customPanel()
        Me.StatusCanvas = New LedColorPlayer.customPanel()
        Me.LedCanvas_7 = New LedColorPlayer.customPanel()
        Me.LedCanvas_3 = New LedColorPlayer.customPanel()
        Me.LedCanvas_6 = New LedColorPlayer.customPanel()
        Me.LedCanvas_2 = New LedColorPlayer.customPanel()
        Me.LedCanvas_5 = New LedColorPlayer.customPanel()
        Me.LedCanvas_4 = New LedColorPlayer.customPanel()
        Me.LedCanvas_1 = New LedColorPlayer.customPanel()
        Me.LedCanvas_0 = New LedColorPlayer.customPanel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.DmxViewBaseCanvas.SuspendLayout()
        Me.StatusCanvas.SuspendLayout()
        Me.SuspendLayout()
        '
        'TypeComboBox_0
        '
        Me.TypeComboBox_0.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TypeComboBox_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox_0.FormattingEnabled = True
        Me.TypeComboBox_0.Items.AddRange(New Object() {"パターン", "シーン"})
        Me.TypeComboBox_0.Location = New System.Drawing.Point(146, 215)
        Me.TypeComboBox_0.Name = "TypeComboBox_0"
        Me.TypeComboBox_0.Size = New System.Drawing.Size(82, 20)
        Me.TypeComboBox_0.TabIndex = 2
        '
        'NameComboBox_0
        '
        Me.NameComboBox_0.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.NameComboBox_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NameComboBox_0.FormattingEnabled = True
        Me.NameComboBox_0.Location = New System.Drawing.Point(255, 203)
        Me.NameComboBox_0.Name = "NameComboBox_0"
        Me.NameComboBox_0.Size = New System.Drawing.Size(157, 20)
        Me.NameComboBox_0.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(234, 218)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "の"
        '
        'PlayButton
        '
        Me.PlayButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PlayButton.Location = New System.Drawing.Point(126, 424)
        Me.PlayButton.Name = "PlayButton"
        Me.PlayButton.Size = New System.Drawing.Size(75, 23)
        Me.PlayButton.TabIndex = 6
        Me.PlayButton.Text = "再生"
        Me.PlayButton.UseVisualStyleBackColor = True
        '
        'StopButton
        '
        Me.StopButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.StopButton.Location = New System.Drawing.Point(267, 424)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(75, 23)
        Me.StopButton.TabIndex = 7
        Me.StopButton.Text = "停止"
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'PlayStateComboBox_0
        '
        Me.PlayStateComboBox_0.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PlayStateComboBox_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlayStateComboBox_0.FormattingEnabled = True
        Me.PlayStateComboBox_0.Items.AddRange(New Object() {"現在時間で", "初めから"})
        Me.PlayStateComboBox_0.Location = New System.Drawing.Point(255, 226)
        Me.PlayStateComboBox_0.Name = "PlayStateComboBox_0"
        Me.PlayStateComboBox_0.Size = New System.Drawing.Size(157, 20)
        Me.PlayStateComboBox_0.TabIndex = 9
        '
        'TopMostCheckBox
        '
        Me.TopMostCheckBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TopMostCheckBox.AutoSize = True
        Me.TopMostCheckBox.Location = New System.Drawing.Point(290, 453)
        Me.TopMostCheckBox.Name = "TopMostCheckBox"
        Me.TopMostCheckBox.Size = New System.Drawing.Size(166, 16)
        Me.TopMostCheckBox.TabIndex = 10
        Me.TopMostCheckBox.Text = "ウィンドウを常に最前面に表示"
        Me.TopMostCheckBox.UseVisualStyleBackColor = True
        Me.TopMostCheckBox.Visible = False
        '
        'AreaCheckBox_0
        '
        Me.AreaCheckBox_0.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.AreaCheckBox_0.AutoSize = True
        Me.AreaCheckBox_0.Location = New System.Drawing.Point(69, 219)
        Me.AreaCheckBox_0.Name = "AreaCheckBox_0"
        Me.AreaCheckBox_0.Size = New System.Drawing.Size(55, 16)
        Me.AreaCheckBox_0.TabIndex = 11
        Me.AreaCheckBox_0.Text = "エリア1"
        Me.AreaCheckBox_0.UseVisualStyleBackColor = True
        '
        'AreaCheckBox_1
        '
        Me.AreaCheckBox_1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.AreaCheckBox_1.AutoSize = True
        Me.AreaCheckBox_1.Location = New System.Drawing.Point(69, 275)
        Me.AreaCheckBox_1.Name = "AreaCheckBox_1"
        Me.AreaCheckBox_1.Size = New System.Drawing.Size(55, 16)
        Me.AreaCheckBox_1.TabIndex = 16
        Me.AreaCheckBox_1.Text = "エリア2"
        Me.AreaCheckBox_1.UseVisualStyleBackColor = True
        '
        'PlayStateComboBox_1
        '
        Me.PlayStateComboBox_1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PlayStateComboBox_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlayStateComboBox_1.FormattingEnabled = True
        Me.PlayStateComboBox_1.Items.AddRange(New Object() {"現在時間で", "初めから"})
        Me.PlayStateComboBox_1.Location = New System.Drawing.Point(255, 282)
        Me.PlayStateComboBox_1.Name = "PlayStateComboBox_1"
        Me.PlayStateComboBox_1.Size = New System.Drawing.Size(157, 20)
        Me.PlayStateComboBox_1.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(234, 274)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 12)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "の"
        '
        'NameComboBox_1
        '
        Me.NameComboBox_1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.NameComboBox_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NameComboBox_1.FormattingEnabled = True
        Me.NameComboBox_1.Location = New System.Drawing.Point(255, 259)
        Me.NameComboBox_1.Name = "NameComboBox_1"
        Me.NameComboBox_1.Size = New System.Drawing.Size(157, 20)
        Me.NameComboBox_1.TabIndex = 13
        '
        'TypeComboBox_1
        '
        Me.TypeComboBox_1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TypeComboBox_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox_1.FormattingEnabled = True
        Me.TypeComboBox_1.Items.AddRange(New Object() {"パターン", "シーン"})
        Me.TypeComboBox_1.Location = New System.Drawing.Point(146, 271)
        Me.TypeComboBox_1.Name = "TypeComboBox_1"
        Me.TypeComboBox_1.Size = New System.Drawing.Size(82, 20)
        Me.TypeComboBox_1.TabIndex = 12
        '
        'AreaCheckBox_2
        '
        Me.AreaCheckBox_2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.AreaCheckBox_2.AutoSize = True
        Me.AreaCheckBox_2.Location = New System.Drawing.Point(69, 332)
        Me.AreaCheckBox_2.Name = "AreaCheckBox_2"
        Me.AreaCheckBox_2.Size = New System.Drawing.Size(55, 16)
        Me.AreaCheckBox_2.TabIndex = 21
        Me.AreaCheckBox_2.Text = "エリア3"
        Me.AreaCheckBox_2.UseVisualStyleBackColor = True
        '
        'PlayStateComboBox_2
        '
        Me.PlayStateComboBox_2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PlayStateComboBox_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlayStateComboBox_2.FormattingEnabled = True
        Me.PlayStateComboBox_2.Items.AddRange(New Object() {"現在時間で", "初めから"})
        Me.PlayStateComboBox_2.Location = New System.Drawing.Point(255, 339)
        Me.PlayStateComboBox_2.Name = "PlayStateComboBox_2"
        Me.PlayStateComboBox_2.Size = New System.Drawing.Size(157, 20)
        Me.PlayStateComboBox_2.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(234, 331)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 12)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "の"
        '
        'NameComboBox_2
        '
        Me.NameComboBox_2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.NameComboBox_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NameComboBox_2.FormattingEnabled = True
        Me.NameComboBox_2.Location = New System.Drawing.Point(255, 316)
        Me.NameComboBox_2.Name = "NameComboBox_2"
        Me.NameComboBox_2.Size = New System.Drawing.Size(157, 20)
        Me.NameComboBox_2.TabIndex = 18
        '
        'TypeComboBox_2
        '
        Me.TypeComboBox_2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TypeComboBox_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox_2.FormattingEnabled = True
        Me.TypeComboBox_2.Items.AddRange(New Object() {"パターン", "シーン"})
        Me.TypeComboBox_2.Location = New System.Drawing.Point(146, 328)
        Me.TypeComboBox_2.Name = "TypeComboBox_2"
        Me.TypeComboBox_2.Size = New System.Drawing.Size(82, 20)
        Me.TypeComboBox_2.TabIndex = 17
        '
        'AreaCheckBox_3
        '
        Me.AreaCheckBox_3.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.AreaCheckBox_3.AutoSize = True
        Me.AreaCheckBox_3.Location = New System.Drawing.Point(69, 385)
        Me.AreaCheckBox_3.Name = "AreaCheckBox_3"
        Me.AreaCheckBox_3.Size = New System.Drawing.Size(55, 16)
        Me.AreaCheckBox_3.TabIndex = 26
        Me.AreaCheckBox_3.Text = "エリア4"
        Me.AreaCheckBox_3.UseVisualStyleBackColor = True
        '
        'PlayStateComboBox_3
        '
        Me.PlayStateComboBox_3.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PlayStateComboBox_3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlayStateComboBox_3.FormattingEnabled = True
        Me.PlayStateComboBox_3.Items.AddRange(New Object() {"現在時間で", "初めから"})
        Me.PlayStateComboBox_3.Location = New System.Drawing.Point(255, 392)
        Me.PlayStateComboBox_3.Name = "PlayStateComboBox_3"
        Me.PlayStateComboBox_3.Size = New System.Drawing.Size(157, 20)
        Me.PlayStateComboBox_3.TabIndex = 25
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(234, 384)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 12)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "の"
        '
        'NameComboBox_3
        '
        Me.NameComboBox_3.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.NameComboBox_3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NameComboBox_3.FormattingEnabled = True
        Me.NameComboBox_3.Location = New System.Drawing.Point(255, 369)
        Me.NameComboBox_3.Name = "NameComboBox_3"
        Me.NameComboBox_3.Size = New System.Drawing.Size(157, 20)
        Me.NameComboBox_3.TabIndex = 23
        '
        'TypeComboBox_3
        '
        Me.TypeComboBox_3.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TypeComboBox_3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox_3.FormattingEnabled = True
        Me.TypeComboBox_3.Items.AddRange(New Object() {"パターン", "シーン"})
        Me.TypeComboBox_3.Location = New System.Drawing.Point(146, 381)
        Me.TypeComboBox_3.Name = "TypeComboBox_3"
        Me.TypeComboBox_3.Size = New System.Drawing.Size(82, 20)
        Me.TypeComboBox_3.TabIndex = 22
        '
        'DmxViewBaseCanvas
        '
        Me.DmxViewBaseCanvas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DmxViewBaseCanvas.AutoScroll = True
        Me.DmxViewBaseCanvas.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DmxViewBaseCanvas.Controls.Add(Me.DmxViewCanvas)
        Me.DmxViewBaseCanvas.Location = New System.Drawing.Point(96, 12)
        Me.DmxViewBaseCanvas.Name = "DmxViewBaseCanvas"
        Me.DmxViewBaseCanvas.Size = New System.Drawing.Size(365, 185)
        Me.DmxViewBaseCanvas.TabIndex = 1
        '
        'DmxViewCanvas
        '
        Me.DmxViewCanvas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DmxViewCanvas.AutoScroll = True
        Me.DmxViewCanvas.Location = New System.Drawing.Point(3, 2)
        Me.DmxViewCanvas.Name = "DmxViewCanvas"
        Me.DmxViewCanvas.Size = New System.Drawing.Size(355, 171)
        Me.DmxViewCanvas.TabIndex = 0
        '
        'StatusCanvas
        '
        Me.StatusCanvas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusCanvas.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_7)
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_3)
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_6)
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_2)
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_5)
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_4)
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_1)
        Me.StatusCanvas.Controls.Add(Me.LedCanvas_0)
        Me.StatusCanvas.Controls.Add(Me.Label12)
        Me.StatusCanvas.Controls.Add(Me.Label13)
        Me.StatusCanvas.Controls.Add(Me.Label14)
        Me.StatusCanvas.Controls.Add(Me.Label15)
        Me.StatusCanvas.Controls.Add(Me.Label11)
        Me.StatusCanvas.Controls.Add(Me.Label10)
        Me.StatusCanvas.Controls.Add(Me.Label9)
        Me.StatusCanvas.Controls.Add(Me.Label8)
        Me.StatusCanvas.Location = New System.Drawing.Point(9, 12)
        Me.StatusCanvas.MinimumSize = New System.Drawing.Size(79, 139)
        Me.StatusCanvas.Name = "StatusCanvas"
        Me.StatusCanvas.Size = New System.Drawing.Size(79, 185)
        Me.StatusCanvas.TabIndex = 0
        '
        'LedCanvas_7
        '
        Me.LedCanvas_7.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_7.Location = New System.Drawing.Point(5, 139)
        Me.LedCanvas_7.Name = "LedCanvas_7"
        Me.LedCanvas_7.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_7.TabIndex = 38
        '
        'LedCanvas_3
        '
        Me.LedCanvas_3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_3.Location = New System.Drawing.Point(5, 78)
        Me.LedCanvas_3.Name = "LedCanvas_3"
        Me.LedCanvas_3.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_3.TabIndex = 34
        '
        'LedCanvas_6
        '
        Me.LedCanvas_6.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_6.Location = New System.Drawing.Point(5, 124)
        Me.LedCanvas_6.Name = "LedCanvas_6"
        Me.LedCanvas_6.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_6.TabIndex = 37
        '
        'LedCanvas_2
        '
        Me.LedCanvas_2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_2.Location = New System.Drawing.Point(5, 63)
        Me.LedCanvas_2.Name = "LedCanvas_2"
        Me.LedCanvas_2.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_2.TabIndex = 33
        '
        'LedCanvas_5
        '
        Me.LedCanvas_5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_5.Location = New System.Drawing.Point(5, 109)
        Me.LedCanvas_5.Name = "LedCanvas_5"
        Me.LedCanvas_5.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_5.TabIndex = 36
        '
        'LedCanvas_4
        '
        Me.LedCanvas_4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_4.Location = New System.Drawing.Point(5, 94)
        Me.LedCanvas_4.Name = "LedCanvas_4"
        Me.LedCanvas_4.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_4.TabIndex = 35
        '
        'LedCanvas_1
        '
        Me.LedCanvas_1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_1.Location = New System.Drawing.Point(5, 48)
        Me.LedCanvas_1.Name = "LedCanvas_1"
        Me.LedCanvas_1.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_1.TabIndex = 32
        '
        'LedCanvas_0
        '
        Me.LedCanvas_0.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LedCanvas_0.Location = New System.Drawing.Point(5, 33)
        Me.LedCanvas_0.Name = "LedCanvas_0"
        Me.LedCanvas_0.Size = New System.Drawing.Size(10, 10)
        Me.LedCanvas_0.TabIndex = 31
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(17, 138)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(56, 12)
        Me.Label12.TabIndex = 30
        Me.Label12.Text = "LNK / AC"
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(17, 123)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(44, 12)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "ERROR"
        '
        'Label14
        '
        Me.Label14.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(17, 108)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(49, 12)
        Me.Label14.TabIndex = 28
        Me.Label14.Text = "ENABLE"
        '
        'Label15
        '
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(17, 93)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(29, 12)
        Me.Label15.TabIndex = 27
        Me.Label15.Text = "DMX"
        '
        'Label11
        '
        Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(17, 78)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(42, 12)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "SMPTE"
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(17, 63)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 12)
        Me.Label10.TabIndex = 25
        Me.Label10.Text = "RECORD"
        '
        'Label9
        '
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(17, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(33, 12)
        Me.Label9.TabIndex = 24
        Me.Label9.Text = "PLAY"
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(17, 33)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(44, 12)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "POWER"
        '
        'StateViewWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(473, 473)
        Me.Controls.Add(Me.AreaCheckBox_3)
        Me.Controls.Add(Me.PlayStateComboBox_3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.NameComboBox_3)
        Me.Controls.Add(Me.TypeComboBox_3)
        Me.Controls.Add(Me.AreaCheckBox_2)
        Me.Controls.Add(Me.PlayStateComboBox_2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.NameComboBox_2)
        Me.Controls.Add(Me.TypeComboBox_2)
        Me.Controls.Add(Me.AreaCheckBox_1)
        Me.Controls.Add(Me.PlayStateComboBox_1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NameComboBox_1)
        Me.Controls.Add(Me.TypeComboBox_1)
        Me.Controls.Add(Me.AreaCheckBox_0)
        Me.Controls.Add(Me.TopMostCheckBox)
        Me.Controls.Add(Me.PlayStateComboBox_0)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.PlayButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NameComboBox_0)
        Me.Controls.Add(Me.TypeComboBox_0)
        Me.Controls.Add(Me.DmxViewBaseCanvas)
        Me.Controls.Add(Me.StatusCanvas)
        Me.MinimumSize = New System.Drawing.Size(416, 240)
        Me.Name = "StateViewWindow"
        Me.Text = "コントローラステータス"
        Me.DmxViewBaseCanvas.ResumeLayout(False)
        Me.StatusCanvas.ResumeLayout(False)
        Me.StatusCanvas.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents LedCanvas_0 As LedColorPlayer.customPanel
    Friend WithEvents LedCanvas_1 As LedColorPlayer.customPanel
    Friend WithEvents LedCanvas_2 As LedColorPlayer.customPanel
    Friend WithEvents LedCanvas_3 As LedColorPlayer.customPanel
    Friend WithEvents StatusCanvas As LedColorPlayer.customPanel
    Friend WithEvents LedCanvas_7 As LedColorPlayer.customPanel
    Friend WithEvents LedCanvas_6 As LedColorPlayer.customPanel
    Friend WithEvents LedCanvas_5 As LedColorPlayer.customPanel
    Friend WithEvents LedCanvas_4 As LedColorPlayer.customPanel
    Friend WithEvents DmxViewBaseCanvas As LedColorPlayer.customPanel
    Friend WithEvents DmxViewCanvas As LedColorPlayer.customPanel
    Friend WithEvents TypeComboBox_0 As System.Windows.Forms.ComboBox
    Friend WithEvents NameComboBox_0 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PlayButton As System.Windows.Forms.Button
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents PlayStateComboBox_0 As System.Windows.Forms.ComboBox
    Friend WithEvents TopMostCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AreaCheckBox_0 As System.Windows.Forms.CheckBox
    Friend WithEvents AreaCheckBox_1 As System.Windows.Forms.CheckBox
    Friend WithEvents PlayStateComboBox_1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NameComboBox_1 As System.Windows.Forms.ComboBox
    Friend WithEvents TypeComboBox_1 As System.Windows.Forms.ComboBox
    Friend WithEvents AreaCheckBox_2 As System.Windows.Forms.CheckBox
    Friend WithEvents PlayStateComboBox_2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NameComboBox_2 As System.Windows.Forms.ComboBox
    Friend WithEvents TypeComboBox_2 As System.Windows.Forms.ComboBox
    Friend WithEvents AreaCheckBox_3 As System.Windows.Forms.CheckBox
    Friend WithEvents PlayStateComboBox_3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NameComboBox_3 As System.Windows.Forms.ComboBox
    Friend WithEvents TypeComboBox_3 As System.Windows.Forms.ComboBox
End Class
