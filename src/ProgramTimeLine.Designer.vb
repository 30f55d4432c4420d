<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgramTimeLine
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
        Me.components = New System.ComponentModel.Container()
        Me.graphAreaPanelContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.graphAreaPanelContextMenuStrip_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_ReversePaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_ObjectLoop = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_LoopRelease = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_ConvertToUserEffect = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.graphAreaBasePanel = New LedColorPlayer.customPanel()
        Me.graphAreaPanel = New LedColorPlayer.customPanel()
        Me.nameLabel = New System.Windows.Forms.Label()
        Me.graphAreaPanelContextMenuStrip.SuspendLayout()
        Me.graphAreaBasePanel.SuspendLayout()
        Me.graphAreaPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'graphAreaPanelContextMenuStrip
        '
        Me.graphAreaPanelContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.graphAreaPanelContextMenuStrip_Copy, Me.graphAreaPanelContextMenuStrip_Paste, Me.graphAreaPanelContextMenuStrip_ReversePaste, Me.graphAreaPanelContextMenuStrip_ObjectLoop, Me.graphAreaPanelContextMenuStrip_LoopRelease, Me.graphAreaPanelContextMenuStrip_Delete, Me.graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect, Me.graphAreaPanelContextMenuStrip_ConvertToUserEffect, Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime})
        Me.graphAreaPanelContextMenuStrip.Name = "graphAreaPanelContextMenuStrip"
        Me.graphAreaPanelContextMenuStrip.Size = New System.Drawing.Size(382, 202)
        '
        'graphAreaPanelContextMenuStrip_Copy
        '
        Me.graphAreaPanelContextMenuStrip_Copy.Name = "graphAreaPanelContextMenuStrip_Copy"
        Me.graphAreaPanelContextMenuStrip_Copy.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_Copy.Text = "コピー"
        '
        'graphAreaPanelContextMenuStrip_Paste
        '
        Me.graphAreaPanelContextMenuStrip_Paste.Name = "graphAreaPanelContextMenuStrip_Paste"
        Me.graphAreaPanelContextMenuStrip_Paste.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_Paste.Text = "貼り付け"
        '
        'graphAreaPanelContextMenuStrip_ReversePaste
        '
        Me.graphAreaPanelContextMenuStrip_ReversePaste.Name = "graphAreaPanelContextMenuStrip_ReversePaste"
        Me.graphAreaPanelContextMenuStrip_ReversePaste.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_ReversePaste.Text = "反転して貼り付け"
        '
        'graphAreaPanelContextMenuStrip_ObjectLoop
        '
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Name = "graphAreaPanelContextMenuStrip_ObjectLoop"
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Text = "ループ設定"
        '
        'graphAreaPanelContextMenuStrip_LoopRelease
        '
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Name = "graphAreaPanelContextMenuStrip_LoopRelease"
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Text = "ループ設定を解除"
        '
        'graphAreaPanelContextMenuStrip_Delete
        '
        Me.graphAreaPanelContextMenuStrip_Delete.Name = "graphAreaPanelContextMenuStrip_Delete"
        Me.graphAreaPanelContextMenuStrip_Delete.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_Delete.Text = "削除"
        '
        'graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect
        '
        Me.graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect.Name = "graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect"
        Me.graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect.Text = "ユーザーカラーをシンプルカラーに変換"
        '
        'graphAreaPanelContextMenuStrip_ConvertToUserEffect
        '
        Me.graphAreaPanelContextMenuStrip_ConvertToUserEffect.Name = "graphAreaPanelContextMenuStrip_ConvertToUserEffect"
        Me.graphAreaPanelContextMenuStrip_ConvertToUserEffect.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_ConvertToUserEffect.Text = "ユーザーカラー/シンプルカラーをユーザーカラーに変換"
        '
        'graphAreaPanelContextMenuStrip_SetSelectObjectStartTime
        '
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Name = "graphAreaPanelContextMenuStrip_SetSelectObjectStartTime"
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Size = New System.Drawing.Size(381, 22)
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Text = "選択オブジェクトのスタート時間設定"
        '
        'graphAreaToolTip
        '
        Me.graphAreaToolTip.AutomaticDelay = 1
        Me.graphAreaToolTip.AutoPopDelay = 5000
        Me.graphAreaToolTip.InitialDelay = 1
        Me.graphAreaToolTip.ReshowDelay = 0
        Me.graphAreaToolTip.UseAnimation = False
        Me.graphAreaToolTip.UseFading = False
        '
        'graphAreaBasePanel
        '
        Me.graphAreaBasePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphAreaBasePanel.AutoSize = True
        Me.graphAreaBasePanel.Controls.Add(Me.graphAreaPanel)
        Me.graphAreaBasePanel.Location = New System.Drawing.Point(-2, -2)
        Me.graphAreaBasePanel.Name = "graphAreaBasePanel"
        Me.graphAreaBasePanel.Size = New System.Drawing.Size(372, 188)
        Me.graphAreaBasePanel.TabIndex = 1
        '
        'graphAreaPanel
        '
        Me.graphAreaPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphAreaPanel.AutoSize = True
        Me.graphAreaPanel.Controls.Add(Me.nameLabel)
        Me.graphAreaPanel.Location = New System.Drawing.Point(0, 0)
        Me.graphAreaPanel.Name = "graphAreaPanel"
        Me.graphAreaPanel.Size = New System.Drawing.Size(370, 188)
        Me.graphAreaPanel.TabIndex = 0
        '
        'nameLabel
        '
        Me.nameLabel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.nameLabel.AutoSize = True
        Me.nameLabel.BackColor = System.Drawing.Color.Gainsboro
        Me.nameLabel.Location = New System.Drawing.Point(98, 91)
        Me.nameLabel.Name = "nameLabel"
        Me.nameLabel.Size = New System.Drawing.Size(53, 12)
        Me.nameLabel.TabIndex = 17
        Me.nameLabel.Text = "hogehoge"
        Me.nameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgramTimeLine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.graphAreaBasePanel)
        Me.Name = "ProgramTimeLine"
        Me.Size = New System.Drawing.Size(368, 184)
        Me.graphAreaPanelContextMenuStrip.ResumeLayout(False)
        Me.graphAreaBasePanel.ResumeLayout(False)
        Me.graphAreaBasePanel.PerformLayout()
        Me.graphAreaPanel.ResumeLayout(False)
        Me.graphAreaPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents graphAreaPanel As LedColorPlayer.customPanel
    Friend WithEvents graphAreaPanelContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents graphAreaPanelContextMenuStrip_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_ReversePaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_ObjectLoop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_LoopRelease As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_ConvertToSimpleColorEffect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_ConvertToUserEffect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaBasePanel As LedColorPlayer.customPanel
    Friend WithEvents graphAreaToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents graphAreaPanelContextMenuStrip_SetSelectObjectStartTime As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nameLabel As System.Windows.Forms.Label
End Class
