<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReplaceUserEffectWindow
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
        Me.replaceBaseUserEffectComboBox = New System.Windows.Forms.ComboBox()
        Me.replaceToUserEffectComboBox = New System.Windows.Forms.ComboBox()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'replaceBaseUserEffectComboBox
        '
        Me.replaceBaseUserEffectComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.replaceBaseUserEffectComboBox.FormattingEnabled = True
        Me.replaceBaseUserEffectComboBox.Location = New System.Drawing.Point(14, 41)
        Me.replaceBaseUserEffectComboBox.Name = "replaceBaseUserEffectComboBox"
        Me.replaceBaseUserEffectComboBox.Size = New System.Drawing.Size(204, 20)
        Me.replaceBaseUserEffectComboBox.TabIndex = 0
        '
        'replaceToUserEffectComboBox
        '
        Me.replaceToUserEffectComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.replaceToUserEffectComboBox.FormattingEnabled = True
        Me.replaceToUserEffectComboBox.Location = New System.Drawing.Point(14, 91)
        Me.replaceToUserEffectComboBox.Name = "replaceToUserEffectComboBox"
        Me.replaceToUserEffectComboBox.Size = New System.Drawing.Size(204, 20)
        Me.replaceToUserEffectComboBox.TabIndex = 1
        '
        'cancel_Button
        '
        Me.cancel_Button.Location = New System.Drawing.Point(273, 128)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 7
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(190, 128)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 6
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(338, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "指定されたユーザーエフェクトを指定したユーザーエフェクトで置換します。"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(108, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "↓"
        '
        'ReplaceUserEffectWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(360, 158)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.replaceToUserEffectComboBox)
        Me.Controls.Add(Me.replaceBaseUserEffectComboBox)
        Me.Name = "ReplaceUserEffectWindow"
        Me.Text = "ユーザーエフェクトの置換"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents replaceBaseUserEffectComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents replaceToUserEffectComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
