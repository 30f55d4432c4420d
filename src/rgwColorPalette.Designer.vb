<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RgwColorPalette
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.greenUpDown = New System.Windows.Forms.NumericUpDown()
        Me.WhiteUpDown = New System.Windows.Forms.NumericUpDown()
        Me.redUpDown = New System.Windows.Forms.NumericUpDown()
        Me.subUpDown = New System.Windows.Forms.NumericUpDown()
        Me.SubBar = New LedColorPlayer.customPanel()
        Me.colorBox = New LedColorPlayer.customPanel()
        Me.userColorPanel = New LedColorPlayer.customPanel()
        Me.historyPanel = New LedColorPlayer.customPanel()
        Me.WhiteBar = New LedColorPlayer.customPanel()
        Me.RedGreenBar = New LedColorPlayer.customPanel()
        CType(Me.greenUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WhiteUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.redUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.subUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cancel_Button
        '
        Me.cancel_Button.Location = New System.Drawing.Point(192, 227)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.cancel_Button.TabIndex = 36
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(105, 227)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(80, 23)
        Me.okButton.TabIndex = 35
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(35, 129)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(33, 12)
        Me.Label6.TabIndex = 42
        Me.Label6.Text = "White"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(33, 104)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 12)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "Green"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(43, 79)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(25, 12)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Red"
        '
        'greenUpDown
        '
        Me.greenUpDown.Location = New System.Drawing.Point(77, 102)
        Me.greenUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.greenUpDown.Name = "greenUpDown"
        Me.greenUpDown.Size = New System.Drawing.Size(65, 19)
        Me.greenUpDown.TabIndex = 38
        '
        'WhiteUpDown
        '
        Me.WhiteUpDown.Location = New System.Drawing.Point(77, 127)
        Me.WhiteUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.WhiteUpDown.Name = "WhiteUpDown"
        Me.WhiteUpDown.Size = New System.Drawing.Size(65, 19)
        Me.WhiteUpDown.TabIndex = 39
        '
        'redUpDown
        '
        Me.redUpDown.Location = New System.Drawing.Point(77, 77)
        Me.redUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.redUpDown.Name = "redUpDown"
        Me.redUpDown.Size = New System.Drawing.Size(65, 19)
        Me.redUpDown.TabIndex = 37
        '
        'subUpDown
        '
        Me.subUpDown.Location = New System.Drawing.Point(216, 8)
        Me.subUpDown.Name = "subUpDown"
        Me.subUpDown.Size = New System.Drawing.Size(65, 19)
        Me.subUpDown.TabIndex = 25
        '
        'SubBar
        '
        Me.SubBar.AllowDrop = True
        Me.SubBar.Location = New System.Drawing.Point(235, 35)
        Me.SubBar.Name = "SubBar"
        Me.SubBar.Size = New System.Drawing.Size(22, 162)
        Me.SubBar.TabIndex = 36
        '
        'colorBox
        '
        Me.colorBox.Location = New System.Drawing.Point(61, 8)
        Me.colorBox.Name = "colorBox"
        Me.colorBox.Size = New System.Drawing.Size(64, 60)
        Me.colorBox.TabIndex = 45
        '
        'userColorPanel
        '
        Me.userColorPanel.Location = New System.Drawing.Point(12, 188)
        Me.userColorPanel.Name = "userColorPanel"
        Me.userColorPanel.Size = New System.Drawing.Size(159, 27)
        Me.userColorPanel.TabIndex = 44
        '
        'historyPanel
        '
        Me.historyPanel.Location = New System.Drawing.Point(12, 155)
        Me.historyPanel.Name = "historyPanel"
        Me.historyPanel.Size = New System.Drawing.Size(159, 27)
        Me.historyPanel.TabIndex = 43
        '
        'WhiteBar
        '
        Me.WhiteBar.AllowDrop = True
        Me.WhiteBar.Location = New System.Drawing.Point(273, 35)
        Me.WhiteBar.Name = "WhiteBar"
        Me.WhiteBar.Size = New System.Drawing.Size(22, 162)
        Me.WhiteBar.TabIndex = 35
        '
        'RedGreenBar
        '
        Me.RedGreenBar.AllowDrop = True
        Me.RedGreenBar.Location = New System.Drawing.Point(196, 35)
        Me.RedGreenBar.Name = "RedGreenBar"
        Me.RedGreenBar.Size = New System.Drawing.Size(22, 162)
        Me.RedGreenBar.TabIndex = 34
        '
        'RgwColorPalette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(307, 262)
        Me.ControlBox = False
        Me.Controls.Add(Me.subUpDown)
        Me.Controls.Add(Me.SubBar)
        Me.Controls.Add(Me.colorBox)
        Me.Controls.Add(Me.userColorPanel)
        Me.Controls.Add(Me.historyPanel)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.greenUpDown)
        Me.Controls.Add(Me.WhiteUpDown)
        Me.Controls.Add(Me.redUpDown)
        Me.Controls.Add(Me.WhiteBar)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.RedGreenBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RgwColorPalette"
        Me.Text = "RGWカラーパレット"
        CType(Me.greenUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WhiteUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.redUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.subUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RedGreenBar As LedColorPlayer.customPanel
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents WhiteBar As LedColorPlayer.customPanel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents greenUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents WhiteUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents redUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents userColorPanel As LedColorPlayer.customPanel
    Friend WithEvents historyPanel As LedColorPlayer.customPanel
    Friend WithEvents colorBox As LedColorPlayer.customPanel
    Friend WithEvents SubBar As LedColorPlayer.customPanel
    Friend WithEvents subUpDown As System.Windows.Forms.NumericUpDown
End Class
