<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventTimeLineGraphObject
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
        Me.graphAreaPanelContextMenuStrip_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_ObjectLoop = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_LoopRelease = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphAreaBasePanel = New LedColorPlayer.customPanel()
        Me.graphAreaPanel = New LedColorPlayer.customPanel()
        Me.graphAreaToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.graphAreaPanelContextMenuStrip.SuspendLayout()
        Me.graphAreaBasePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'graphAreaPanelContextMenuStrip
        '
        Me.graphAreaPanelContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.graphAreaPanelContextMenuStrip_Copy, Me.graphAreaPanelContextMenuStrip_Paste, Me.graphAreaPanelContextMenuStrip_Delete, Me.graphAreaPanelContextMenuStrip_ObjectLoop, Me.graphAreaPanelContextMenuStrip_LoopRelease, Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime})
        Me.graphAreaPanelContextMenuStrip.Name = "graphAreaPanelContextMenuStrip"
        Me.graphAreaPanelContextMenuStrip.Size = New System.Drawing.Size(281, 158)
        '
        'graphAreaPanelContextMenuStrip_Copy
        '
        Me.graphAreaPanelContextMenuStrip_Copy.Name = "graphAreaPanelContextMenuStrip_Copy"
        Me.graphAreaPanelContextMenuStrip_Copy.Size = New System.Drawing.Size(280, 22)
        Me.graphAreaPanelContextMenuStrip_Copy.Text = "コピー"
        '
        'graphAreaPanelContextMenuStrip_Paste
        '
        Me.graphAreaPanelContextMenuStrip_Paste.Name = "graphAreaPanelContextMenuStrip_Paste"
        Me.graphAreaPanelContextMenuStrip_Paste.Size = New System.Drawing.Size(280, 22)
        Me.graphAreaPanelContextMenuStrip_Paste.Text = "貼り付け"
        '
        'graphAreaPanelContextMenuStrip_Delete
        '
        Me.graphAreaPanelContextMenuStrip_Delete.Name = "graphAreaPanelContextMenuStrip_Delete"
        Me.graphAreaPanelContextMenuStrip_Delete.Size = New System.Drawing.Size(280, 22)
        Me.graphAreaPanelContextMenuStrip_Delete.Text = "削除"
        '
        'graphAreaPanelContextMenuStrip_ObjectLoop
        '
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Name = "graphAreaPanelContextMenuStrip_ObjectLoop"
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Size = New System.Drawing.Size(280, 22)
        Me.graphAreaPanelContextMenuStrip_ObjectLoop.Text = "ループ設定"
        '
        'graphAreaPanelContextMenuStrip_LoopRelease
        '
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Name = "graphAreaPanelContextMenuStrip_LoopRelease"
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Size = New System.Drawing.Size(280, 22)
        Me.graphAreaPanelContextMenuStrip_LoopRelease.Text = "ループ解除"
        '
        'graphAreaPanelContextMenuStrip_SetSelectObjectStartTime
        '
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Name = "graphAreaPanelContextMenuStrip_SetSelectObjectStartTime"
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Size = New System.Drawing.Size(280, 22)
        Me.graphAreaPanelContextMenuStrip_SetSelectObjectStartTime.Text = "選択オブジェクトのスタート時間設定"
        '
        'graphAreaBasePanel
        '
        Me.graphAreaBasePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphAreaBasePanel.Controls.Add(Me.graphAreaPanel)
        Me.graphAreaBasePanel.Location = New System.Drawing.Point(0, 0)
        Me.graphAreaBasePanel.Name = "graphAreaBasePanel"
        Me.graphAreaBasePanel.Size = New System.Drawing.Size(369, 194)
        Me.graphAreaBasePanel.TabIndex = 0
        '
        'graphAreaPanel
        '
        Me.graphAreaPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphAreaPanel.Location = New System.Drawing.Point(0, 0)
        Me.graphAreaPanel.Name = "graphAreaPanel"
        Me.graphAreaPanel.Size = New System.Drawing.Size(369, 194)
        Me.graphAreaPanel.TabIndex = 0
        '
        'EventTimeLineGraphObject
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.graphAreaBasePanel)
        Me.Name = "EventTimeLineGraphObject"
        Me.Size = New System.Drawing.Size(369, 194)
        Me.graphAreaPanelContextMenuStrip.ResumeLayout(False)
        Me.graphAreaBasePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents graphAreaBasePanel As LedColorPlayer.customPanel
    Friend WithEvents graphAreaPanel As LedColorPlayer.customPanel
    Friend WithEvents graphAreaPanelContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents graphAreaPanelContextMenuStrip_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_ObjectLoop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaPanelContextMenuStrip_LoopRelease As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents graphAreaToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents graphAreaPanelContextMenuStrip_SetSelectObjectStartTime As System.Windows.Forms.ToolStripMenuItem

End Class
