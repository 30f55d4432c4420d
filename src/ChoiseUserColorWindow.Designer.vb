<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChoiseUserColorWindow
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
        Me.ChoiseUserColorComboBox = New System.Windows.Forms.ComboBox
        Me.okButton = New System.Windows.Forms.Button
        Me.cancel_button = New System.Windows.Forms.Button
        Me.UserEffectColorView = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'ChoiseUserColorComboBox
        '
        Me.ChoiseUserColorComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChoiseUserColorComboBox.FormattingEnabled = True
        Me.ChoiseUserColorComboBox.Location = New System.Drawing.Point(80, 108)
        Me.ChoiseUserColorComboBox.Name = "ChoiseUserColorComboBox"
        Me.ChoiseUserColorComboBox.Size = New System.Drawing.Size(121, 20)
        Me.ChoiseUserColorComboBox.TabIndex = 0
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.okButton.Location = New System.Drawing.Point(64, 146)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 5
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_button
        '
        Me.cancel_button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_button.Location = New System.Drawing.Point(145, 146)
        Me.cancel_button.Name = "cancel_button"
        Me.cancel_button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_button.TabIndex = 4
        Me.cancel_button.Text = "キャンセル"
        Me.cancel_button.UseVisualStyleBackColor = True
        '
        'UserEffectColorView
        '
        Me.UserEffectColorView.Location = New System.Drawing.Point(110, 27)
        Me.UserEffectColorView.Name = "UserEffectColorView"
        Me.UserEffectColorView.Size = New System.Drawing.Size(60, 60)
        Me.UserEffectColorView.TabIndex = 6
        '
        'ChoiseUserColorWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cancel_button
        Me.ClientSize = New System.Drawing.Size(284, 194)
        Me.ControlBox = False
        Me.Controls.Add(Me.UserEffectColorView)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancel_button)
        Me.Controls.Add(Me.ChoiseUserColorComboBox)
        Me.Name = "ChoiseUserColorWindow"
        Me.Text = "ユーザーカラー選択"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ChoiseUserColorComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_button As System.Windows.Forms.Button
    Friend WithEvents UserEffectColorView As System.Windows.Forms.Panel
End Class
