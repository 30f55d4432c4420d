<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PatternViewGroupSettingWindow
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
        Me.BasePanel = New System.Windows.Forms.Panel()
        Me.GroupSelectPanel = New System.Windows.Forms.Panel()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_button = New System.Windows.Forms.Button()
        Me.BasePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BasePanel
        '
        Me.BasePanel.AutoScroll = True
        Me.BasePanel.Controls.Add(Me.GroupSelectPanel)
        Me.BasePanel.Location = New System.Drawing.Point(13, 13)
        Me.BasePanel.Name = "BasePanel"
        Me.BasePanel.Size = New System.Drawing.Size(287, 264)
        Me.BasePanel.TabIndex = 0
        '
        'GroupSelectPanel
        '
        Me.GroupSelectPanel.Location = New System.Drawing.Point(7, 5)
        Me.GroupSelectPanel.Name = "GroupSelectPanel"
        Me.GroupSelectPanel.Size = New System.Drawing.Size(249, 253)
        Me.GroupSelectPanel.TabIndex = 1
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(225, 288)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 1
        Me.okButton.Text = "完了"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_button
        '
        Me.cancel_button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_button.Location = New System.Drawing.Point(144, 288)
        Me.cancel_button.Name = "cancel_button"
        Me.cancel_button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_button.TabIndex = 2
        Me.cancel_button.Text = "キャンセル"
        Me.cancel_button.UseVisualStyleBackColor = True
        '
        'PatternViewGroupSettingWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_button
        Me.ClientSize = New System.Drawing.Size(312, 323)
        Me.ControlBox = False
        Me.Controls.Add(Me.cancel_button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.BasePanel)
        Me.MaximumSize = New System.Drawing.Size(328, 361)
        Me.MinimumSize = New System.Drawing.Size(328, 361)
        Me.Name = "PatternViewGroupSettingWindow"
        Me.Text = "表示グループ設定"
        Me.BasePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BasePanel As System.Windows.Forms.Panel
    Friend WithEvents GroupSelectPanel As System.Windows.Forms.Panel
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_button As System.Windows.Forms.Button
End Class
