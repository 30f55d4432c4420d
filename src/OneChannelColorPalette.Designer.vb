<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OneChannelColorPalette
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
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AnotherLabel = New System.Windows.Forms.Label()
        Me.AnotherUpDown = New System.Windows.Forms.NumericUpDown()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.userColorPanel = New LedColorPlayer.customPanel()
        Me.AnotherBar = New LedColorPlayer.customPanel()
        Me.historyPanel = New LedColorPlayer.customPanel()
        Me.colorBox = New LedColorPlayer.customPanel()
        CType(Me.AnotherUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AnotherLabel
        '
        Me.AnotherLabel.Location = New System.Drawing.Point(29, 99)
        Me.AnotherLabel.Name = "AnotherLabel"
        Me.AnotherLabel.Size = New System.Drawing.Size(55, 17)
        Me.AnotherLabel.TabIndex = 35
        Me.AnotherLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'AnotherUpDown
        '
        Me.AnotherUpDown.Location = New System.Drawing.Point(90, 99)
        Me.AnotherUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.AnotherUpDown.Name = "AnotherUpDown"
        Me.AnotherUpDown.Size = New System.Drawing.Size(65, 19)
        Me.AnotherUpDown.TabIndex = 34
        '
        'cancel_Button
        '
        Me.cancel_Button.Location = New System.Drawing.Point(187, 218)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.cancel_Button.TabIndex = 32
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(100, 218)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(80, 23)
        Me.okButton.TabIndex = 31
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'userColorPanel
        '
        Me.userColorPanel.Location = New System.Drawing.Point(41, 173)
        Me.userColorPanel.Name = "userColorPanel"
        Me.userColorPanel.Size = New System.Drawing.Size(159, 27)
        Me.userColorPanel.TabIndex = 30
        '
        'AnotherBar
        '
        Me.AnotherBar.AllowDrop = True
        Me.AnotherBar.Location = New System.Drawing.Point(233, 38)
        Me.AnotherBar.Name = "AnotherBar"
        Me.AnotherBar.Size = New System.Drawing.Size(22, 162)
        Me.AnotherBar.TabIndex = 33
        '
        'historyPanel
        '
        Me.historyPanel.Location = New System.Drawing.Point(41, 140)
        Me.historyPanel.Name = "historyPanel"
        Me.historyPanel.Size = New System.Drawing.Size(159, 27)
        Me.historyPanel.TabIndex = 29
        '
        'colorBox
        '
        Me.colorBox.Location = New System.Drawing.Point(90, 33)
        Me.colorBox.Name = "colorBox"
        Me.colorBox.Size = New System.Drawing.Size(64, 60)
        Me.colorBox.TabIndex = 28
        '
        'OneChannelColorPalette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(284, 283)
        Me.ControlBox = False
        Me.Controls.Add(Me.AnotherLabel)
        Me.Controls.Add(Me.AnotherUpDown)
        Me.Controls.Add(Me.userColorPanel)
        Me.Controls.Add(Me.AnotherBar)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.historyPanel)
        Me.Controls.Add(Me.colorBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OneChannelColorPalette"
        Me.Text = "1Chカラーパレット"
        CType(Me.AnotherUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AnotherLabel As System.Windows.Forms.Label
    Friend WithEvents AnotherUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents userColorPanel As LedColorPlayer.customPanel
    Friend WithEvents AnotherBar As LedColorPlayer.customPanel
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents historyPanel As LedColorPlayer.customPanel
    Friend WithEvents colorBox As LedColorPlayer.customPanel
End Class
