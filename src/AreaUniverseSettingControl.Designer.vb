<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AreaUniverseSettingControl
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UnivEnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.StartAddressNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.RangeLabel = New System.Windows.Forms.Label()
        Me.EndAddressNumericUpDown = New System.Windows.Forms.NumericUpDown()
        CType(Me.StartAddressNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EndAddressNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UnivEnableCheckBox
        '
        Me.UnivEnableCheckBox.AutoSize = True
        Me.UnivEnableCheckBox.Location = New System.Drawing.Point(3, 4)
        Me.UnivEnableCheckBox.Name = "UnivEnableCheckBox"
        Me.UnivEnableCheckBox.Size = New System.Drawing.Size(58, 16)
        Me.UnivEnableCheckBox.TabIndex = 0
        Me.UnivEnableCheckBox.Text = "Univ#1"
        Me.UnivEnableCheckBox.UseVisualStyleBackColor = True
        '
        'StartAddressNumericUpDown
        '
        Me.StartAddressNumericUpDown.Enabled = False
        Me.StartAddressNumericUpDown.Location = New System.Drawing.Point(80, 3)
        Me.StartAddressNumericUpDown.Maximum = New Decimal(New Integer() {512, 0, 0, 0})
        Me.StartAddressNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.StartAddressNumericUpDown.Name = "StartAddressNumericUpDown"
        Me.StartAddressNumericUpDown.Size = New System.Drawing.Size(60, 19)
        Me.StartAddressNumericUpDown.TabIndex = 1
        Me.StartAddressNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'RangeLabel
        '
        Me.RangeLabel.AutoSize = True
        Me.RangeLabel.Location = New System.Drawing.Point(148, 6)
        Me.RangeLabel.Name = "RangeLabel"
        Me.RangeLabel.Size = New System.Drawing.Size(17, 12)
        Me.RangeLabel.TabIndex = 3
        Me.RangeLabel.Text = "～"
        '
        'EndAddressNumericUpDown
        '
        Me.EndAddressNumericUpDown.Enabled = False
        Me.EndAddressNumericUpDown.Location = New System.Drawing.Point(172, 3)
        Me.EndAddressNumericUpDown.Maximum = New Decimal(New Integer() {512, 0, 0, 0})
        Me.EndAddressNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.EndAddressNumericUpDown.Name = "EndAddressNumericUpDown"
        Me.EndAddressNumericUpDown.Size = New System.Drawing.Size(60, 19)
        Me.EndAddressNumericUpDown.TabIndex = 2
        Me.EndAddressNumericUpDown.Value = New Decimal(New Integer() {512, 0, 0, 0})
        '
        'AreaUniverseSettingControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.EndAddressNumericUpDown)
        Me.Controls.Add(Me.RangeLabel)
        Me.Controls.Add(Me.StartAddressNumericUpDown)
        Me.Controls.Add(Me.UnivEnableCheckBox)
        Me.Name = "AreaUniverseSettingControl"
        Me.Size = New System.Drawing.Size(354, 25)
        CType(Me.StartAddressNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EndAddressNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UnivEnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents StartAddressNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents RangeLabel As System.Windows.Forms.Label
    Friend WithEvents EndAddressNumericUpDown As System.Windows.Forms.NumericUpDown
End Class
