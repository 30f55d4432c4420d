<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChoiseUserColorOrPalette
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
        Me.ChoiseRadioButton_1 = New System.Windows.Forms.RadioButton
        Me.ChoiseRadioButton_2 = New System.Windows.Forms.RadioButton
        Me.cancel_button = New System.Windows.Forms.Button
        Me.okButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ChoiseRadioButton_1
        '
        Me.ChoiseRadioButton_1.AutoSize = True
        Me.ChoiseRadioButton_1.Location = New System.Drawing.Point(64, 23)
        Me.ChoiseRadioButton_1.Name = "ChoiseRadioButton_1"
        Me.ChoiseRadioButton_1.Size = New System.Drawing.Size(160, 16)
        Me.ChoiseRadioButton_1.TabIndex = 0
        Me.ChoiseRadioButton_1.TabStop = True
        Me.ChoiseRadioButton_1.Text = "カラーパレットからカラーを選ぶ"
        Me.ChoiseRadioButton_1.UseVisualStyleBackColor = True
        '
        'ChoiseRadioButton_2
        '
        Me.ChoiseRadioButton_2.AutoSize = True
        Me.ChoiseRadioButton_2.Location = New System.Drawing.Point(64, 45)
        Me.ChoiseRadioButton_2.Name = "ChoiseRadioButton_2"
        Me.ChoiseRadioButton_2.Size = New System.Drawing.Size(142, 16)
        Me.ChoiseRadioButton_2.TabIndex = 1
        Me.ChoiseRadioButton_2.TabStop = True
        Me.ChoiseRadioButton_2.Text = "ユーザーカラーを選択する"
        Me.ChoiseRadioButton_2.UseVisualStyleBackColor = True
        '
        'cancel_button
        '
        Me.cancel_button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_button.Location = New System.Drawing.Point(196, 74)
        Me.cancel_button.Name = "cancel_button"
        Me.cancel_button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_button.TabIndex = 2
        Me.cancel_button.Text = "キャンセル"
        Me.cancel_button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(115, 74)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 3
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'ChoiseUserColorOrPalette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cancel_button
        Me.ClientSize = New System.Drawing.Size(295, 109)
        Me.ControlBox = False
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancel_button)
        Me.Controls.Add(Me.ChoiseRadioButton_2)
        Me.Controls.Add(Me.ChoiseRadioButton_1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "ChoiseUserColorOrPalette"
        Me.Text = "　"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChoiseRadioButton_1 As System.Windows.Forms.RadioButton
    Friend WithEvents ChoiseRadioButton_2 As System.Windows.Forms.RadioButton
    Friend WithEvents cancel_button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
End Class
