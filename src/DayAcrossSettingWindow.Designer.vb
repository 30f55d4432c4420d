<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DayAcrossSettingWindow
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.DayAcrossSettingRadioButton_1 = New System.Windows.Forms.RadioButton
        Me.DayAcrossSettingRadioButton_0 = New System.Windows.Forms.RadioButton
        Me.okButton = New System.Windows.Forms.Button
        Me.cancel_button = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(288, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "シーン再生における基点時間の設定を選択してください。"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DayAcrossSettingRadioButton_1)
        Me.Panel1.Controls.Add(Me.DayAcrossSettingRadioButton_0)
        Me.Panel1.Location = New System.Drawing.Point(28, 55)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(280, 73)
        Me.Panel1.TabIndex = 1
        '
        'DayAcrossSettingRadioButton_1
        '
        Me.DayAcrossSettingRadioButton_1.AutoSize = True
        Me.DayAcrossSettingRadioButton_1.Location = New System.Drawing.Point(4, 43)
        Me.DayAcrossSettingRadioButton_1.Name = "DayAcrossSettingRadioButton_1"
        Me.DayAcrossSettingRadioButton_1.Size = New System.Drawing.Size(125, 16)
        Me.DayAcrossSettingRadioButton_1.TabIndex = 1
        Me.DayAcrossSettingRadioButton_1.TabStop = True
        Me.DayAcrossSettingRadioButton_1.Text = "08:00 (08:00～07:59)"
        Me.DayAcrossSettingRadioButton_1.UseVisualStyleBackColor = True
        '
        'DayAcrossSettingRadioButton_0
        '
        Me.DayAcrossSettingRadioButton_0.AutoSize = True
        Me.DayAcrossSettingRadioButton_0.Location = New System.Drawing.Point(4, 15)
        Me.DayAcrossSettingRadioButton_0.Name = "DayAcrossSettingRadioButton_0"
        Me.DayAcrossSettingRadioButton_0.Size = New System.Drawing.Size(125, 16)
        Me.DayAcrossSettingRadioButton_0.TabIndex = 0
        Me.DayAcrossSettingRadioButton_0.TabStop = True
        Me.DayAcrossSettingRadioButton_0.Text = "00:00 (00:00～23:59)"
        Me.DayAcrossSettingRadioButton_0.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(214, 140)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 5
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_button
        '
        Me.cancel_button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_button.Location = New System.Drawing.Point(295, 140)
        Me.cancel_button.Name = "cancel_button"
        Me.cancel_button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_button.TabIndex = 4
        Me.cancel_button.Text = "キャンセル"
        Me.cancel_button.UseVisualStyleBackColor = True
        '
        'DayAcrossSettingWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_button
        Me.ClientSize = New System.Drawing.Size(402, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancel_button)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "DayAcrossSettingWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "基点時間設定"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DayAcrossSettingRadioButton_1 As System.Windows.Forms.RadioButton
    Friend WithEvents DayAcrossSettingRadioButton_0 As System.Windows.Forms.RadioButton
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_button As System.Windows.Forms.Button
End Class
