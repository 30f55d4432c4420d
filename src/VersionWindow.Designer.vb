<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VersionWindow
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
        Me.appVersionLabel = New System.Windows.Forms.Label()
        Me.lediocVersionLabel = New System.Windows.Forms.Label()
        Me.okButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'appVersionLabel
        '
        Me.appVersionLabel.AutoSize = True
        Me.appVersionLabel.Location = New System.Drawing.Point(20, 20)
        Me.appVersionLabel.Name = "appVersionLabel"
        Me.appVersionLabel.Size = New System.Drawing.Size(0, 12)
        Me.appVersionLabel.TabIndex = 1
        '
        'lediocVersionLabel
        '
        Me.lediocVersionLabel.AutoSize = True
        Me.lediocVersionLabel.Location = New System.Drawing.Point(20, 44)
        Me.lediocVersionLabel.Name = "lediocVersionLabel"
        Me.lediocVersionLabel.Size = New System.Drawing.Size(0, 12)
        Me.lediocVersionLabel.TabIndex = 2
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(198, 76)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 0
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'VersionWindow
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.okButton
        Me.ClientSize = New System.Drawing.Size(285, 111)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.lediocVersionLabel)
        Me.Controls.Add(Me.appVersionLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VersionWindow"
        Me.ShowInTaskbar = False
        Me.Text = "バージョン情報"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents appVersionLabel As System.Windows.Forms.Label
    Friend WithEvents lediocVersionLabel As System.Windows.Forms.Label
    Friend WithEvents okButton As System.Windows.Forms.Button
End Class
