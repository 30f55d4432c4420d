<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupLibraryItem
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
        Me.nameLabel = New System.Windows.Forms.Label()
        Me.channelLabel = New System.Windows.Forms.Label()
        Me.ItemIcon = New LedColorPlayer.customPanel()
        Me.SuspendLayout()
        '
        'nameLabel
        '
        Me.nameLabel.Location = New System.Drawing.Point(3, 36)
        Me.nameLabel.Name = "nameLabel"
        Me.nameLabel.Size = New System.Drawing.Size(130, 12)
        Me.nameLabel.TabIndex = 1
        Me.nameLabel.Text = "Label1"
        Me.nameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'channelLabel
        '
        Me.channelLabel.Location = New System.Drawing.Point(5, 53)
        Me.channelLabel.Name = "channelLabel"
        Me.channelLabel.Size = New System.Drawing.Size(128, 12)
        Me.channelLabel.TabIndex = 2
        Me.channelLabel.Text = "Label2"
        Me.channelLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ItemIcon
        '
        Me.ItemIcon.Location = New System.Drawing.Point(52, 3)
        Me.ItemIcon.Name = "ItemIcon"
        Me.ItemIcon.Size = New System.Drawing.Size(30, 30)
        Me.ItemIcon.TabIndex = 0
        '
        'SetupLibraryItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.channelLabel)
        Me.Controls.Add(Me.nameLabel)
        Me.Controls.Add(Me.ItemIcon)
        Me.Name = "SetupLibraryItem"
        Me.Size = New System.Drawing.Size(133, 70)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ItemIcon As LedColorPlayer.customPanel
    Friend WithEvents nameLabel As System.Windows.Forms.Label
    Friend WithEvents channelLabel As System.Windows.Forms.Label

End Class
