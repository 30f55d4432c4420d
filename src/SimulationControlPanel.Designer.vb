<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimulationControlPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SimulationControlPanel))
        Me.playButton = New System.Windows.Forms.Button()
        Me.timeCodeTextBox = New System.Windows.Forms.TextBox()
        Me.toStartButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.aButton = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.bButton = New System.Windows.Forms.CheckBox()
        Me.simulateMode_RadioButton0 = New System.Windows.Forms.CheckBox()
        Me.fastPlayButton = New System.Windows.Forms.Button()
        Me.LoopCheckBox = New System.Windows.Forms.CheckBox()
        Me.LoopLabel = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'playButton
        '
        Me.playButton.Image = CType(resources.GetObject("playButton.Image"), System.Drawing.Image)
        Me.playButton.Location = New System.Drawing.Point(41, 47)
        Me.playButton.Name = "playButton"
        Me.playButton.Size = New System.Drawing.Size(34, 30)
        Me.playButton.TabIndex = 0
        Me.playButton.UseVisualStyleBackColor = True
        '
        'timeCodeTextBox
        '
        Me.timeCodeTextBox.BackColor = System.Drawing.Color.Black
        Me.timeCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.timeCodeTextBox.Font = New System.Drawing.Font("HG丸ｺﾞｼｯｸM-PRO", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.timeCodeTextBox.ForeColor = System.Drawing.Color.Lime
        Me.timeCodeTextBox.Location = New System.Drawing.Point(33, 11)
        Me.timeCodeTextBox.Name = "timeCodeTextBox"
        Me.timeCodeTextBox.Size = New System.Drawing.Size(140, 23)
        Me.timeCodeTextBox.TabIndex = 3
        Me.timeCodeTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'toStartButton
        '
        Me.toStartButton.Image = CType(resources.GetObject("toStartButton.Image"), System.Drawing.Image)
        Me.toStartButton.Location = New System.Drawing.Point(6, 47)
        Me.toStartButton.Name = "toStartButton"
        Me.toStartButton.Size = New System.Drawing.Size(34, 30)
        Me.toStartButton.TabIndex = 4
        Me.toStartButton.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.aButton)
        Me.Panel1.Location = New System.Drawing.Point(112, 47)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(34, 30)
        Me.Panel1.TabIndex = 7
        '
        'aButton
        '
        Me.aButton.Appearance = System.Windows.Forms.Appearance.Button
        Me.aButton.ForeColor = System.Drawing.Color.Blue
        Me.aButton.Location = New System.Drawing.Point(0, 0)
        Me.aButton.Name = "aButton"
        Me.aButton.Size = New System.Drawing.Size(34, 30)
        Me.aButton.TabIndex = 6
        Me.aButton.Text = "A"
        Me.aButton.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.aButton.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.bButton)
        Me.Panel2.Location = New System.Drawing.Point(150, 47)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(34, 30)
        Me.Panel2.TabIndex = 8
        '
        'bButton
        '
        Me.bButton.Appearance = System.Windows.Forms.Appearance.Button
        Me.bButton.ForeColor = System.Drawing.Color.Lime
        Me.bButton.Location = New System.Drawing.Point(0, 0)
        Me.bButton.Name = "bButton"
        Me.bButton.Size = New System.Drawing.Size(34, 30)
        Me.bButton.TabIndex = 7
        Me.bButton.Text = "B"
        Me.bButton.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.bButton.UseVisualStyleBackColor = True
        '
        'simulateMode_RadioButton0
        '
        Me.simulateMode_RadioButton0.Appearance = System.Windows.Forms.Appearance.Button
        Me.simulateMode_RadioButton0.ForeColor = System.Drawing.Color.Blue
        Me.simulateMode_RadioButton0.Location = New System.Drawing.Point(4, 4)
        Me.simulateMode_RadioButton0.Name = "simulateMode_RadioButton0"
        Me.simulateMode_RadioButton0.Size = New System.Drawing.Size(30, 30)
        Me.simulateMode_RadioButton0.TabIndex = 6
        Me.simulateMode_RadioButton0.Text = "A"
        Me.simulateMode_RadioButton0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.simulateMode_RadioButton0.UseVisualStyleBackColor = True
        '
        'fastPlayButton
        '
        Me.fastPlayButton.Image = CType(resources.GetObject("fastPlayButton.Image"), System.Drawing.Image)
        Me.fastPlayButton.Location = New System.Drawing.Point(74, 47)
        Me.fastPlayButton.Name = "fastPlayButton"
        Me.fastPlayButton.Size = New System.Drawing.Size(34, 30)
        Me.fastPlayButton.TabIndex = 9
        Me.fastPlayButton.UseVisualStyleBackColor = True
        '
        'LoopCheckBox
        '
        Me.LoopCheckBox.AutoSize = True
        Me.LoopCheckBox.Location = New System.Drawing.Point(10, 24)
        Me.LoopCheckBox.Name = "LoopCheckBox"
        Me.LoopCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.LoopCheckBox.TabIndex = 10
        Me.LoopCheckBox.UseVisualStyleBackColor = True
        '
        'LoopLabel
        '
        Me.LoopLabel.AutoSize = True
        Me.LoopLabel.Location = New System.Drawing.Point(3, 12)
        Me.LoopLabel.Name = "LoopLabel"
        Me.LoopLabel.Size = New System.Drawing.Size(29, 12)
        Me.LoopLabel.TabIndex = 11
        Me.LoopLabel.Text = "Loop"
        '
        'SimulationControlPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Silver
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.LoopLabel)
        Me.Controls.Add(Me.LoopCheckBox)
        Me.Controls.Add(Me.fastPlayButton)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.toStartButton)
        Me.Controls.Add(Me.timeCodeTextBox)
        Me.Controls.Add(Me.playButton)
        Me.Name = "SimulationControlPanel"
        Me.Size = New System.Drawing.Size(193, 84)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents playButton As System.Windows.Forms.Button
    Friend WithEvents timeCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents toStartButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents aButton As System.Windows.Forms.CheckBox
    Friend WithEvents bButton As System.Windows.Forms.CheckBox
    Friend WithEvents simulateMode_RadioButton0 As System.Windows.Forms.CheckBox
    Friend WithEvents fastPlayButton As System.Windows.Forms.Button
    Friend WithEvents LoopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents LoopLabel As System.Windows.Forms.Label

End Class
