<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupObjectOffsetWindow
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
        Me.colorOffsetGLabel = New System.Windows.Forms.Label()
        Me.colorOffsetBLabel = New System.Windows.Forms.Label()
        Me.colorOffsetRLabel = New System.Windows.Forms.Label()
        Me.colorOffsetPanel = New LedColorPlayer.customPanel()
        Me.colorOffsetNameLabel = New System.Windows.Forms.Label()
        Me.ColorOffsetBlueNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.ColorOffsetGreenNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.ColorOffsetRedNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_button = New System.Windows.Forms.Button()
        CType(Me.ColorOffsetBlueNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorOffsetGreenNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorOffsetRedNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'colorOffsetGLabel
        '
        Me.colorOffsetGLabel.AutoSize = True
        Me.colorOffsetGLabel.Location = New System.Drawing.Point(21, 46)
        Me.colorOffsetGLabel.Name = "colorOffsetGLabel"
        Me.colorOffsetGLabel.Size = New System.Drawing.Size(13, 12)
        Me.colorOffsetGLabel.TabIndex = 20
        Me.colorOffsetGLabel.Text = "G"
        '
        'colorOffsetBLabel
        '
        Me.colorOffsetBLabel.AutoSize = True
        Me.colorOffsetBLabel.Location = New System.Drawing.Point(21, 63)
        Me.colorOffsetBLabel.Name = "colorOffsetBLabel"
        Me.colorOffsetBLabel.Size = New System.Drawing.Size(13, 12)
        Me.colorOffsetBLabel.TabIndex = 19
        Me.colorOffsetBLabel.Text = "B"
        '
        'colorOffsetRLabel
        '
        Me.colorOffsetRLabel.AutoSize = True
        Me.colorOffsetRLabel.Location = New System.Drawing.Point(21, 30)
        Me.colorOffsetRLabel.Name = "colorOffsetRLabel"
        Me.colorOffsetRLabel.Size = New System.Drawing.Size(13, 12)
        Me.colorOffsetRLabel.TabIndex = 18
        Me.colorOffsetRLabel.Text = "R"
        '
        'colorOffsetPanel
        '
        Me.colorOffsetPanel.Location = New System.Drawing.Point(114, 35)
        Me.colorOffsetPanel.Name = "colorOffsetPanel"
        Me.colorOffsetPanel.Size = New System.Drawing.Size(35, 35)
        Me.colorOffsetPanel.TabIndex = 17
        '
        'colorOffsetNameLabel
        '
        Me.colorOffsetNameLabel.AutoSize = True
        Me.colorOffsetNameLabel.Location = New System.Drawing.Point(33, 9)
        Me.colorOffsetNameLabel.Name = "colorOffsetNameLabel"
        Me.colorOffsetNameLabel.Size = New System.Drawing.Size(74, 12)
        Me.colorOffsetNameLabel.TabIndex = 16
        Me.colorOffsetNameLabel.Text = "カラーオフセット"
        '
        'ColorOffsetBlueNumericUpDown
        '
        Me.ColorOffsetBlueNumericUpDown.Location = New System.Drawing.Point(35, 60)
        Me.ColorOffsetBlueNumericUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ColorOffsetBlueNumericUpDown.Name = "ColorOffsetBlueNumericUpDown"
        Me.ColorOffsetBlueNumericUpDown.Size = New System.Drawing.Size(73, 19)
        Me.ColorOffsetBlueNumericUpDown.TabIndex = 15
        '
        'ColorOffsetGreenNumericUpDown
        '
        Me.ColorOffsetGreenNumericUpDown.Location = New System.Drawing.Point(35, 44)
        Me.ColorOffsetGreenNumericUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ColorOffsetGreenNumericUpDown.Name = "ColorOffsetGreenNumericUpDown"
        Me.ColorOffsetGreenNumericUpDown.Size = New System.Drawing.Size(73, 19)
        Me.ColorOffsetGreenNumericUpDown.TabIndex = 14
        '
        'ColorOffsetRedNumericUpDown
        '
        Me.ColorOffsetRedNumericUpDown.Location = New System.Drawing.Point(35, 26)
        Me.ColorOffsetRedNumericUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ColorOffsetRedNumericUpDown.Name = "ColorOffsetRedNumericUpDown"
        Me.ColorOffsetRedNumericUpDown.Size = New System.Drawing.Size(73, 19)
        Me.ColorOffsetRedNumericUpDown.TabIndex = 13
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(12, 90)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 21
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_button
        '
        Me.cancel_button.Location = New System.Drawing.Point(92, 90)
        Me.cancel_button.Name = "cancel_button"
        Me.cancel_button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_button.TabIndex = 22
        Me.cancel_button.Text = "キャンセル"
        Me.cancel_button.UseVisualStyleBackColor = True
        '
        'SetupObjectOffsetWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(179, 123)
        Me.Controls.Add(Me.cancel_button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.colorOffsetGLabel)
        Me.Controls.Add(Me.colorOffsetBLabel)
        Me.Controls.Add(Me.colorOffsetRLabel)
        Me.Controls.Add(Me.colorOffsetPanel)
        Me.Controls.Add(Me.colorOffsetNameLabel)
        Me.Controls.Add(Me.ColorOffsetBlueNumericUpDown)
        Me.Controls.Add(Me.ColorOffsetGreenNumericUpDown)
        Me.Controls.Add(Me.ColorOffsetRedNumericUpDown)
        Me.Name = "SetupObjectOffsetWindow"
        CType(Me.ColorOffsetBlueNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorOffsetGreenNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorOffsetRedNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents colorOffsetGLabel As System.Windows.Forms.Label
    Friend WithEvents colorOffsetBLabel As System.Windows.Forms.Label
    Friend WithEvents colorOffsetRLabel As System.Windows.Forms.Label
    Friend WithEvents colorOffsetPanel As LedColorPlayer.customPanel
    Friend WithEvents colorOffsetNameLabel As System.Windows.Forms.Label
    Friend WithEvents ColorOffsetBlueNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents ColorOffsetGreenNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents ColorOffsetRedNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_button As System.Windows.Forms.Button
End Class
