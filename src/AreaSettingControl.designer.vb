<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AreaSettingControl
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
        Me.UnivSettingCtrl_1 = New LedColorPlayer.AreaUniverseSettingControl()
        Me.UnivSettingCtrl_0 = New LedColorPlayer.AreaUniverseSettingControl()
        Me.AreaLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'UnivSettingCtrl_1
        '
        Me.UnivSettingCtrl_1.fEnabled = False
        Me.UnivSettingCtrl_1.Location = New System.Drawing.Point(60, 26)
        Me.UnivSettingCtrl_1.Name = "UnivSettingCtrl_1"
        Me.UnivSettingCtrl_1.Size = New System.Drawing.Size(354, 25)
        Me.UnivSettingCtrl_1.TabIndex = 1
        Me.UnivSettingCtrl_1.UnivId = 2
        '
        'UnivSettingCtrl_0
        '
        Me.UnivSettingCtrl_0.fEnabled = False
        Me.UnivSettingCtrl_0.Location = New System.Drawing.Point(60, 3)
        Me.UnivSettingCtrl_0.Name = "UnivSettingCtrl_0"
        Me.UnivSettingCtrl_0.Size = New System.Drawing.Size(354, 25)
        Me.UnivSettingCtrl_0.TabIndex = 0
        Me.UnivSettingCtrl_0.UnivId = 1
        '
        'AreaLabel
        '
        Me.AreaLabel.AutoSize = True
        Me.AreaLabel.Location = New System.Drawing.Point(11, 21)
        Me.AreaLabel.Name = "AreaLabel"
        Me.AreaLabel.Size = New System.Drawing.Size(36, 12)
        Me.AreaLabel.TabIndex = 2
        Me.AreaLabel.Text = "エリア1"
        '
        'AreaSettingControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.AreaLabel)
        Me.Controls.Add(Me.UnivSettingCtrl_1)
        Me.Controls.Add(Me.UnivSettingCtrl_0)
        Me.Name = "AreaSettingControl"
        Me.Size = New System.Drawing.Size(416, 54)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UnivSettingCtrl_0 As LedColorPlayer.AreaUniverseSettingControl
    Friend WithEvents UnivSettingCtrl_1 As LedColorPlayer.AreaUniverseSettingControl
    Friend WithEvents AreaLabel As System.Windows.Forms.Label

End Class
