<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TimePatternOptionWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.optionRadioButton_0 = New System.Windows.Forms.RadioButton()
        Me.optionRadioButton_1 = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optionRadioButton_2 = New System.Windows.Forms.RadioButton()
        Me.okButton = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(253, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "表示倍率切り替え後の表示基準を選択して下さい。"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(155, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "オブジェクトが選択されています。"
        '
        'optionRadioButton_0
        '
        Me.optionRadioButton_0.AutoSize = True
        Me.optionRadioButton_0.Checked = True
        Me.optionRadioButton_0.Location = New System.Drawing.Point(3, 6)
        Me.optionRadioButton_0.Name = "optionRadioButton_0"
        Me.optionRadioButton_0.Size = New System.Drawing.Size(167, 16)
        Me.optionRadioButton_0.TabIndex = 2
        Me.optionRadioButton_0.TabStop = True
        Me.optionRadioButton_0.Text = "選択オブジェクトのスタート時間"
        Me.optionRadioButton_0.UseVisualStyleBackColor = True
        '
        'optionRadioButton_1
        '
        Me.optionRadioButton_1.AutoSize = True
        Me.optionRadioButton_1.Location = New System.Drawing.Point(3, 28)
        Me.optionRadioButton_1.Name = "optionRadioButton_1"
        Me.optionRadioButton_1.Size = New System.Drawing.Size(159, 16)
        Me.optionRadioButton_1.TabIndex = 3
        Me.optionRadioButton_1.TabStop = True
        Me.optionRadioButton_1.Text = "選択オブジェクトのエンド時間"
        Me.optionRadioButton_1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optionRadioButton_2)
        Me.Panel1.Controls.Add(Me.optionRadioButton_0)
        Me.Panel1.Controls.Add(Me.optionRadioButton_1)
        Me.Panel1.Location = New System.Drawing.Point(14, 56)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(231, 76)
        Me.Panel1.TabIndex = 12
        '
        'optionRadioButton_2
        '
        Me.optionRadioButton_2.AutoSize = True
        Me.optionRadioButton_2.Location = New System.Drawing.Point(3, 50)
        Me.optionRadioButton_2.Name = "optionRadioButton_2"
        Me.optionRadioButton_2.Size = New System.Drawing.Size(117, 16)
        Me.optionRadioButton_2.TabIndex = 4
        Me.optionRadioButton_2.TabStop = True
        Me.optionRadioButton_2.Text = "今の表示基準時間"
        Me.optionRadioButton_2.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(332, 109)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 10
        Me.okButton.Text = "実行"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'TimePatternOptionWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(419, 141)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.okButton)
        Me.MaximumSize = New System.Drawing.Size(435, 157)
        Me.MinimumSize = New System.Drawing.Size(435, 157)
        Me.Name = "TimePatternOptionWindow"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optionRadioButton_0 As System.Windows.Forms.RadioButton
    Friend WithEvents optionRadioButton_1 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optionRadioButton_2 As System.Windows.Forms.RadioButton
    Friend WithEvents okButton As System.Windows.Forms.Button
End Class
