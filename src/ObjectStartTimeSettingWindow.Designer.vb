<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ObjectStartTimeSettingWindow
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
        Me.startTimeLabel = New System.Windows.Forms.Label()
        Me.hourNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.minuteNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.secondNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.frameNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.lengthLabel = New System.Windows.Forms.Label()
        Me.lengthValueLabel = New System.Windows.Forms.Label()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_Button = New System.Windows.Forms.Button()
        CType(Me.hourNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.minuteNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.secondNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.frameNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'startTimeLabel
        '
        Me.startTimeLabel.AutoSize = True
        Me.startTimeLabel.Location = New System.Drawing.Point(12, 16)
        Me.startTimeLabel.Name = "startTimeLabel"
        Me.startTimeLabel.Size = New System.Drawing.Size(53, 12)
        Me.startTimeLabel.TabIndex = 6
        Me.startTimeLabel.Text = "開始時間"
        '
        'hourNumericUpDown
        '
        Me.hourNumericUpDown.Location = New System.Drawing.Point(80, 12)
        Me.hourNumericUpDown.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.hourNumericUpDown.Name = "hourNumericUpDown"
        Me.hourNumericUpDown.Size = New System.Drawing.Size(40, 19)
        Me.hourNumericUpDown.TabIndex = 0
        '
        'minuteNumericUpDown
        '
        Me.minuteNumericUpDown.Location = New System.Drawing.Point(126, 12)
        Me.minuteNumericUpDown.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.minuteNumericUpDown.Name = "minuteNumericUpDown"
        Me.minuteNumericUpDown.Size = New System.Drawing.Size(40, 19)
        Me.minuteNumericUpDown.TabIndex = 1
        '
        'secondNumericUpDown
        '
        Me.secondNumericUpDown.Location = New System.Drawing.Point(172, 12)
        Me.secondNumericUpDown.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.secondNumericUpDown.Name = "secondNumericUpDown"
        Me.secondNumericUpDown.Size = New System.Drawing.Size(40, 19)
        Me.secondNumericUpDown.TabIndex = 2
        '
        'frameNumericUpDown
        '
        Me.frameNumericUpDown.Location = New System.Drawing.Point(218, 12)
        Me.frameNumericUpDown.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.frameNumericUpDown.Name = "frameNumericUpDown"
        Me.frameNumericUpDown.Size = New System.Drawing.Size(40, 19)
        Me.frameNumericUpDown.TabIndex = 3
        '
        'lengthLabel
        '
        Me.lengthLabel.AutoSize = True
        Me.lengthLabel.Location = New System.Drawing.Point(12, 42)
        Me.lengthLabel.Name = "lengthLabel"
        Me.lengthLabel.Size = New System.Drawing.Size(65, 12)
        Me.lengthLabel.TabIndex = 7
        Me.lengthLabel.Text = "オブジェクト長"
        '
        'lengthValueLabel
        '
        Me.lengthValueLabel.AutoSize = True
        Me.lengthValueLabel.Location = New System.Drawing.Point(80, 42)
        Me.lengthValueLabel.Name = "lengthValueLabel"
        Me.lengthValueLabel.Size = New System.Drawing.Size(0, 12)
        Me.lengthValueLabel.TabIndex = 8
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(102, 68)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 4
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Location = New System.Drawing.Point(183, 68)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 5
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'ObjectStartTimeSettingWindow
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(272, 103)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.lengthValueLabel)
        Me.Controls.Add(Me.lengthLabel)
        Me.Controls.Add(Me.frameNumericUpDown)
        Me.Controls.Add(Me.secondNumericUpDown)
        Me.Controls.Add(Me.minuteNumericUpDown)
        Me.Controls.Add(Me.hourNumericUpDown)
        Me.Controls.Add(Me.startTimeLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ObjectStartTimeSettingWindow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "開始時間設定"
        CType(Me.hourNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.minuteNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.secondNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.frameNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents startTimeLabel As System.Windows.Forms.Label
    Friend WithEvents hourNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents minuteNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents secondNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents frameNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents lengthLabel As System.Windows.Forms.Label
    Friend WithEvents lengthValueLabel As System.Windows.Forms.Label
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
End Class
