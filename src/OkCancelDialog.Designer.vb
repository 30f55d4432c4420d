<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OkCancelDialog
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
        Me.messageLabel = New System.Windows.Forms.Label()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'messageLabel
        '
        Me.messageLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.messageLabel.Location = New System.Drawing.Point(12, 12)
        Me.messageLabel.Name = "messageLabel"
        Me.messageLabel.Size = New System.Drawing.Size(336, 71)
        Me.messageLabel.TabIndex = 2
        Me.messageLabel.Text = ""
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(162, 92)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(90, 29)
        Me.okButton.TabIndex = 0
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(258, 92)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(90, 29)
        Me.cancel_Button.TabIndex = 1
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'OkCancelDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(360, 130)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.messageLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OkCancelDialog"
        Me.ShowInTaskbar = False
        Me.Text = "OkCancelDialog"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents messageLabel As System.Windows.Forms.Label
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
End Class
