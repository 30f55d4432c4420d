<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CsvDefaultSettingWindow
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.OnBmpTextBox = New System.Windows.Forms.TextBox()
        Me.OffBmpTextBox = New System.Windows.Forms.TextBox()
        Me.ErrorBmpTextBox = New System.Windows.Forms.TextBox()
        Me.DmxBmpTextBox = New System.Windows.Forms.TextBox()
        Me.TableTextBox = New System.Windows.Forms.TextBox()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.StartIndexNumericUpDown = New System.Windows.Forms.NumericUpDown()
        CType(Me.StartIndexNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(118, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 12)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "ON時BMP"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(112, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 12)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "OFF時BMP"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(107, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 12)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "エラー時BMP"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 110)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(161, 12)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "DMXシーン・パターン再生中BMP"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(38, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(137, 12)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "器具特性テーブルファイル名"
        '
        'OnBmpTextBox
        '
        Me.OnBmpTextBox.Location = New System.Drawing.Point(191, 33)
        Me.OnBmpTextBox.Name = "OnBmpTextBox"
        Me.OnBmpTextBox.Size = New System.Drawing.Size(178, 19)
        Me.OnBmpTextBox.TabIndex = 1
        '
        'OffBmpTextBox
        '
        Me.OffBmpTextBox.Location = New System.Drawing.Point(191, 58)
        Me.OffBmpTextBox.Name = "OffBmpTextBox"
        Me.OffBmpTextBox.Size = New System.Drawing.Size(178, 19)
        Me.OffBmpTextBox.TabIndex = 2
        '
        'ErrorBmpTextBox
        '
        Me.ErrorBmpTextBox.Location = New System.Drawing.Point(191, 84)
        Me.ErrorBmpTextBox.Name = "ErrorBmpTextBox"
        Me.ErrorBmpTextBox.Size = New System.Drawing.Size(178, 19)
        Me.ErrorBmpTextBox.TabIndex = 3
        '
        'DmxBmpTextBox
        '
        Me.DmxBmpTextBox.Location = New System.Drawing.Point(191, 107)
        Me.DmxBmpTextBox.Name = "DmxBmpTextBox"
        Me.DmxBmpTextBox.Size = New System.Drawing.Size(178, 19)
        Me.DmxBmpTextBox.TabIndex = 4
        '
        'TableTextBox
        '
        Me.TableTextBox.Location = New System.Drawing.Point(191, 131)
        Me.TableTextBox.Name = "TableTextBox"
        Me.TableTextBox.Size = New System.Drawing.Size(178, 19)
        Me.TableTextBox.TabIndex = 5
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(304, 160)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 7
        Me.Cancel_Button.Text = "キャンセル"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(223, 160)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 6
        Me.OkButton.Text = "実行"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(62, 11)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 12)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "個別回路番号開始値"
        '
        'StartIndexNumericUpDown
        '
        Me.StartIndexNumericUpDown.Location = New System.Drawing.Point(191, 9)
        Me.StartIndexNumericUpDown.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.StartIndexNumericUpDown.Name = "StartIndexNumericUpDown"
        Me.StartIndexNumericUpDown.Size = New System.Drawing.Size(178, 19)
        Me.StartIndexNumericUpDown.TabIndex = 0
        '
        'CsvDefaultSettingWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(405, 192)
        Me.ControlBox = False
        Me.Controls.Add(Me.StartIndexNumericUpDown)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.TableTextBox)
        Me.Controls.Add(Me.DmxBmpTextBox)
        Me.Controls.Add(Me.ErrorBmpTextBox)
        Me.Controls.Add(Me.OffBmpTextBox)
        Me.Controls.Add(Me.OnBmpTextBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CsvDefaultSettingWindow"
        Me.Text = "デフォルト設定"
        CType(Me.StartIndexNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents OnBmpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OffBmpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ErrorBmpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DmxBmpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TableTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents StartIndexNumericUpDown As System.Windows.Forms.NumericUpDown
End Class
