<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TwoChannelColorPalette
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
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.SecondColorLabel = New System.Windows.Forms.Label()
        Me.FirstColorLabel = New System.Windows.Forms.Label()
        Me.SecondUpDown = New System.Windows.Forms.NumericUpDown()
        Me.FirstUpDown = New System.Windows.Forms.NumericUpDown()
        Me.colorBox = New LedColorPlayer.customPanel()
        Me.userColorPanel = New LedColorPlayer.customPanel()
        Me.historyPanel = New LedColorPlayer.customPanel()
        Me.SecondColorBar = New LedColorPlayer.customPanel()
        Me.FirstColorBar = New LedColorPlayer.customPanel()
        CType(Me.SecondUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FirstUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cancel_Button
        '
        Me.cancel_Button.Location = New System.Drawing.Point(192, 227)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.cancel_Button.TabIndex = 36
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(105, 227)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(80, 23)
        Me.okButton.TabIndex = 35
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'SecondColorLabel
        '
        Me.SecondColorLabel.Location = New System.Drawing.Point(14, 128)
        Me.SecondColorLabel.Name = "SecondColorLabel"
        Me.SecondColorLabel.Size = New System.Drawing.Size(57, 12)
        Me.SecondColorLabel.TabIndex = 41
        Me.SecondColorLabel.Text = "Green"
        Me.SecondColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FirstColorLabel
        '
        Me.FirstColorLabel.Location = New System.Drawing.Point(12, 103)
        Me.FirstColorLabel.Name = "FirstColorLabel"
        Me.FirstColorLabel.Size = New System.Drawing.Size(59, 12)
        Me.FirstColorLabel.TabIndex = 40
        Me.FirstColorLabel.Text = "Red"
        Me.FirstColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SecondUpDown
        '
        Me.SecondUpDown.Location = New System.Drawing.Point(80, 126)
        Me.SecondUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.SecondUpDown.Name = "SecondUpDown"
        Me.SecondUpDown.Size = New System.Drawing.Size(65, 19)
        Me.SecondUpDown.TabIndex = 38
        '
        'FirstUpDown
        '
        Me.FirstUpDown.Location = New System.Drawing.Point(80, 101)
        Me.FirstUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.FirstUpDown.Name = "FirstUpDown"
        Me.FirstUpDown.Size = New System.Drawing.Size(65, 19)
        Me.FirstUpDown.TabIndex = 37
        '
        'colorBox
        '
        Me.colorBox.Location = New System.Drawing.Point(63, 25)
        Me.colorBox.Name = "colorBox"
        Me.colorBox.Size = New System.Drawing.Size(64, 60)
        Me.colorBox.TabIndex = 45
        '
        'userColorPanel
        '
        Me.userColorPanel.Location = New System.Drawing.Point(12, 188)
        Me.userColorPanel.Name = "userColorPanel"
        Me.userColorPanel.Size = New System.Drawing.Size(159, 27)
        Me.userColorPanel.TabIndex = 44
        '
        'historyPanel
        '
        Me.historyPanel.Location = New System.Drawing.Point(12, 155)
        Me.historyPanel.Name = "historyPanel"
        Me.historyPanel.Size = New System.Drawing.Size(159, 27)
        Me.historyPanel.TabIndex = 43
        '
        'SecondColorBar
        '
        Me.SecondColorBar.AllowDrop = True
        Me.SecondColorBar.Location = New System.Drawing.Point(233, 45)
        Me.SecondColorBar.Name = "SecondColorBar"
        Me.SecondColorBar.Size = New System.Drawing.Size(22, 162)
        Me.SecondColorBar.TabIndex = 35
        '
        'FirstColorBar
        '
        Me.FirstColorBar.AllowDrop = True
        Me.FirstColorBar.Location = New System.Drawing.Point(196, 45)
        Me.FirstColorBar.Name = "FirstColorBar"
        Me.FirstColorBar.Size = New System.Drawing.Size(22, 162)
        Me.FirstColorBar.TabIndex = 34
        '
        'TwoChannelColorPalette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(283, 262)
        Me.ControlBox = False
        Me.Controls.Add(Me.colorBox)
        Me.Controls.Add(Me.userColorPanel)
        Me.Controls.Add(Me.historyPanel)
        Me.Controls.Add(Me.SecondColorLabel)
        Me.Controls.Add(Me.FirstColorLabel)
        Me.Controls.Add(Me.SecondUpDown)
        Me.Controls.Add(Me.FirstUpDown)
        Me.Controls.Add(Me.SecondColorBar)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.FirstColorBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TwoChannelColorPalette"
        Me.Text = "RGWカラーパレット"
        CType(Me.SecondUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FirstUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FirstColorBar As LedColorPlayer.customPanel
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents SecondColorBar As LedColorPlayer.customPanel
    Friend WithEvents SecondColorLabel As System.Windows.Forms.Label
    Friend WithEvents FirstColorLabel As System.Windows.Forms.Label
    Friend WithEvents SecondUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents FirstUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents userColorPanel As LedColorPlayer.customPanel
    Friend WithEvents historyPanel As LedColorPlayer.customPanel
    Friend WithEvents colorBox As LedColorPlayer.customPanel
End Class
