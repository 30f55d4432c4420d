<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserEffectBaseRemoveWindow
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.deleteModeRadioButton_0 = New System.Windows.Forms.RadioButton()
        Me.deleteModeRadioButton_1 = New System.Windows.Forms.RadioButton()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(212, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "選択されているユーザーカラーを削除します。"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(436, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "タイムラインに配置されているユーザーシンプルカラーエフェクトに対する操作を選択して下さい。"
        '
        'deleteModeRadioButton_0
        '
        Me.deleteModeRadioButton_0.AutoSize = True
        Me.deleteModeRadioButton_0.Checked = True
        Me.deleteModeRadioButton_0.Location = New System.Drawing.Point(3, 6)
        Me.deleteModeRadioButton_0.Name = "deleteModeRadioButton_0"
        Me.deleteModeRadioButton_0.Size = New System.Drawing.Size(107, 16)
        Me.deleteModeRadioButton_0.TabIndex = 2
        Me.deleteModeRadioButton_0.TabStop = True
        Me.deleteModeRadioButton_0.Text = "オブジェクトを削除"
        Me.deleteModeRadioButton_0.UseVisualStyleBackColor = True
        '
        'deleteModeRadioButton_1
        '
        Me.deleteModeRadioButton_1.AutoSize = True
        Me.deleteModeRadioButton_1.Location = New System.Drawing.Point(3, 28)
        Me.deleteModeRadioButton_1.Name = "deleteModeRadioButton_1"
        Me.deleteModeRadioButton_1.Size = New System.Drawing.Size(172, 16)
        Me.deleteModeRadioButton_1.TabIndex = 3
        Me.deleteModeRadioButton_1.TabStop = True
        Me.deleteModeRadioButton_1.Text = "シンプルカラーオブジェクトに変換"
        Me.deleteModeRadioButton_1.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(251, 127)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 4
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Location = New System.Drawing.Point(332, 127)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 5
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.deleteModeRadioButton_0)
        Me.Panel1.Controls.Add(Me.deleteModeRadioButton_1)
        Me.Panel1.Location = New System.Drawing.Point(14, 101)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(179, 49)
        Me.Panel1.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(303, 12)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "この操作は全てのパターン、グループのタイムラインに影響します。"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 65)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(439, 12)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "固定フラッシュ、レインボー、チェイスエフェクトに選択されたユーザーカラーを使用している場合は"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(221, 12)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "どちらを選んでも通常のカラーに置換されます。"
        '
        'UserEffectBaseRemoveWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(456, 170)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "UserEffectBaseRemoveWindow"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents deleteModeRadioButton_0 As System.Windows.Forms.RadioButton
    Friend WithEvents deleteModeRadioButton_1 As System.Windows.Forms.RadioButton
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
