<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventCalendarWindow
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
        Me.sceneCalendar = New System.Windows.Forms.MonthCalendar()
        Me.areaLabel = New System.Windows.Forms.Label()
        Me.areaComboBox = New System.Windows.Forms.ComboBox()
        Me.sceneListBox = New System.Windows.Forms.ListBox()
        Me.closeButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'sceneCalendar
        '
        Me.sceneCalendar.Location = New System.Drawing.Point(12, 12)
        Me.sceneCalendar.MaxSelectionCount = 1
        Me.sceneCalendar.Name = "sceneCalendar"
        Me.sceneCalendar.TabIndex = 0
        '
        'areaLabel
        '
        Me.areaLabel.AutoSize = True
        Me.areaLabel.Location = New System.Drawing.Point(250, 16)
        Me.areaLabel.Name = "areaLabel"
        Me.areaLabel.Size = New System.Drawing.Size(29, 12)
        Me.areaLabel.TabIndex = 4
        Me.areaLabel.Text = "エリア"
        '
        'areaComboBox
        '
        Me.areaComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.areaComboBox.FormattingEnabled = True
        Me.areaComboBox.Items.AddRange(New Object() {"エリア1", "エリア2", "エリア3", "エリア4"})
        Me.areaComboBox.Location = New System.Drawing.Point(290, 12)
        Me.areaComboBox.Name = "areaComboBox"
        Me.areaComboBox.Size = New System.Drawing.Size(100, 20)
        Me.areaComboBox.TabIndex = 1
        '
        'sceneListBox
        '
        Me.sceneListBox.FormattingEnabled = True
        Me.sceneListBox.ItemHeight = 12
        Me.sceneListBox.Location = New System.Drawing.Point(250, 42)
        Me.sceneListBox.Name = "sceneListBox"
        Me.sceneListBox.Size = New System.Drawing.Size(260, 136)
        Me.sceneListBox.TabIndex = 2
        '
        'closeButton
        '
        Me.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.closeButton.Location = New System.Drawing.Point(435, 190)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(75, 23)
        Me.closeButton.TabIndex = 3
        Me.closeButton.Text = "閉じる"
        Me.closeButton.UseVisualStyleBackColor = True
        '
        'EventCalendarWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.closeButton
        Me.ClientSize = New System.Drawing.Size(522, 225)
        Me.Controls.Add(Me.closeButton)
        Me.Controls.Add(Me.sceneListBox)
        Me.Controls.Add(Me.areaComboBox)
        Me.Controls.Add(Me.areaLabel)
        Me.Controls.Add(Me.sceneCalendar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EventCalendarWindow"
        Me.ShowInTaskbar = False
        Me.Text = "カレンダー"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sceneCalendar As System.Windows.Forms.MonthCalendar
    Friend WithEvents areaLabel As System.Windows.Forms.Label
    Friend WithEvents areaComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents sceneListBox As System.Windows.Forms.ListBox
    Friend WithEvents closeButton As System.Windows.Forms.Button
End Class
