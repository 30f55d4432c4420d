<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorPaletteWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ColorPaletteWindow))
        Me.redUpDown = New System.Windows.Forms.NumericUpDown()
        Me.blueUpDown = New System.Windows.Forms.NumericUpDown()
        Me.greenUpDown = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.subUpDown = New System.Windows.Forms.NumericUpDown()
        Me.AnotherUpDown = New System.Windows.Forms.NumericUpDown()
        Me.AnotherLabel = New System.Windows.Forms.Label()
        Me.AnotherPerNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.userColorPanel = New LedColorPlayer.customPanel()
        Me.AnotherBar = New LedColorPlayer.customPanel()
        Me.historyPanel = New LedColorPlayer.customPanel()
        Me.colorBox = New LedColorPlayer.customPanel()
        Me.pallette = New LedColorPlayer.customPanel()
        Me.subBar = New LedColorPlayer.customPanel()
        CType(Me.redUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.blueUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.greenUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.subUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AnotherUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AnotherPerNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'redUpDown
        '
        Me.redUpDown.Location = New System.Drawing.Point(73, 52)
        Me.redUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.redUpDown.Name = "redUpDown"
        Me.redUpDown.Size = New System.Drawing.Size(65, 19)
        Me.redUpDown.TabIndex = 0
        '
        'blueUpDown
        '
        Me.blueUpDown.Location = New System.Drawing.Point(73, 102)
        Me.blueUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.blueUpDown.Name = "blueUpDown"
        Me.blueUpDown.Size = New System.Drawing.Size(65, 19)
        Me.blueUpDown.TabIndex = 2
        '
        'greenUpDown
        '
        Me.greenUpDown.Location = New System.Drawing.Point(73, 77)
        Me.greenUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.greenUpDown.Name = "greenUpDown"
        Me.greenUpDown.Size = New System.Drawing.Size(65, 19)
        Me.greenUpDown.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(39, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(25, 12)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "Red"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(29, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 12)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Green"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(36, 104)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(28, 12)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Blue"
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(267, 301)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(80, 23)
        Me.okButton.TabIndex = 22
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Location = New System.Drawing.Point(354, 301)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.cancel_Button.TabIndex = 23
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'subUpDown
        '
        Me.subUpDown.Location = New System.Drawing.Point(338, 77)
        Me.subUpDown.Name = "subUpDown"
        Me.subUpDown.Size = New System.Drawing.Size(65, 19)
        Me.subUpDown.TabIndex = 24
        '
        'AnotherUpDown
        '
        Me.AnotherUpDown.Location = New System.Drawing.Point(73, 127)
        Me.AnotherUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.AnotherUpDown.Name = "AnotherUpDown"
        Me.AnotherUpDown.Size = New System.Drawing.Size(65, 19)
        Me.AnotherUpDown.TabIndex = 26
        '
        'AnotherLabel
        '
        Me.AnotherLabel.Location = New System.Drawing.Point(12, 129)
        Me.AnotherLabel.Name = "AnotherLabel"
        Me.AnotherLabel.Size = New System.Drawing.Size(55, 17)
        Me.AnotherLabel.TabIndex = 27
        Me.AnotherLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'AnotherPerNumericUpDown
        '
        Me.AnotherPerNumericUpDown.Location = New System.Drawing.Point(412, 77)
        Me.AnotherPerNumericUpDown.Name = "AnotherPerNumericUpDown"
        Me.AnotherPerNumericUpDown.Size = New System.Drawing.Size(65, 19)
        Me.AnotherPerNumericUpDown.TabIndex = 28
        '
        'userColorPanel
        '
        Me.userColorPanel.Location = New System.Drawing.Point(13, 283)
        Me.userColorPanel.Name = "userColorPanel"
        Me.userColorPanel.Size = New System.Drawing.Size(159, 27)
        Me.userColorPanel.TabIndex = 19
        '
        'AnotherBar
        '
        Me.AnotherBar.AllowDrop = True
        Me.AnotherBar.Location = New System.Drawing.Point(433, 102)
        Me.AnotherBar.Name = "AnotherBar"
        Me.AnotherBar.Size = New System.Drawing.Size(22, 162)
        Me.AnotherBar.TabIndex = 25
        '
        'historyPanel
        '
        Me.historyPanel.Location = New System.Drawing.Point(13, 250)
        Me.historyPanel.Name = "historyPanel"
        Me.historyPanel.Size = New System.Drawing.Size(159, 27)
        Me.historyPanel.TabIndex = 18
        '
        'colorBox
        '
        Me.colorBox.Location = New System.Drawing.Point(54, 159)
        Me.colorBox.Name = "colorBox"
        Me.colorBox.Size = New System.Drawing.Size(64, 60)
        Me.colorBox.TabIndex = 17
        '
        'pallette
        '
        Me.pallette.Location = New System.Drawing.Point(178, 102)
        Me.pallette.Name = "pallette"
        Me.pallette.Size = New System.Drawing.Size(162, 162)
        Me.pallette.TabIndex = 16
        '
        'subBar
        '
        Me.subBar.AllowDrop = True
        Me.subBar.Location = New System.Drawing.Point(358, 102)
        Me.subBar.Name = "subBar"
        Me.subBar.Size = New System.Drawing.Size(22, 162)
        Me.subBar.TabIndex = 15
        '
        'ColorPaletteWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(485, 372)
        Me.ControlBox = False
        Me.Controls.Add(Me.AnotherPerNumericUpDown)
        Me.Controls.Add(Me.AnotherLabel)
        Me.Controls.Add(Me.AnotherUpDown)
        Me.Controls.Add(Me.userColorPanel)
        Me.Controls.Add(Me.AnotherBar)
        Me.Controls.Add(Me.subUpDown)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.historyPanel)
        Me.Controls.Add(Me.colorBox)
        Me.Controls.Add(Me.pallette)
        Me.Controls.Add(Me.subBar)
        Me.Controls.Add(Me.greenUpDown)
        Me.Controls.Add(Me.blueUpDown)
        Me.Controls.Add(Me.redUpDown)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ColorPaletteWindow"
        Me.Text = "カラーパレット"
        CType(Me.redUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.blueUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.greenUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.subUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AnotherUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AnotherPerNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents redUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents blueUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents greenUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents subBar As LedColorPlayer.customPanel
    Friend WithEvents pallette As LedColorPlayer.customPanel
    Friend WithEvents colorBox As LedColorPlayer.customPanel
    Friend WithEvents historyPanel As LedColorPlayer.customPanel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents subUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents userColorPanel As LedColorPlayer.customPanel
    Friend WithEvents AnotherUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents AnotherBar As LedColorPlayer.customPanel
    Friend WithEvents AnotherLabel As System.Windows.Forms.Label
    Friend WithEvents AnotherPerNumericUpDown As System.Windows.Forms.NumericUpDown
End Class
