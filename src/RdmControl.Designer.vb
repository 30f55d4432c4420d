<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RdmControl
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
        Me.components = New System.ComponentModel.Container
        Me.RdmUniv1DataGridView = New System.Windows.Forms.DataGridView
        Me.RDM_COLUMN_NO = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmColumnUid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmColumnFixtureName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmColumnDmxAddr = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmColumnCh = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmColumnInputTuAddr = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmColumnConnectStatus = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmColumnInputTuStatus = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmDataGridViewContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RdmDataGridViewContextMenuStrip_DeviceDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.RdmDataGridViewContextMenuStrip_DeviceDeleteCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.RdmDataGridViewContextMenuStrip_ChangeUID = New System.Windows.Forms.ToolStripMenuItem
        Me.RdmDataGridViewContextMenuStrip_ChangeUIDCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.RdmTabControl = New System.Windows.Forms.TabControl
        Me.RdmUniv1 = New System.Windows.Forms.TabPage
        Me.RdmUniv2 = New System.Windows.Forms.TabPage
        Me.RdmUniv2DataGridView = New System.Windows.Forms.DataGridView
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RdmEvent = New System.Windows.Forms.TabPage
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TimePatternButton_3 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_11 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_8 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_2 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_7 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_0 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_4 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_6 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_5 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_10 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_9 = New System.Windows.Forms.RadioButton
        Me.TimePatternButton_1 = New System.Windows.Forms.RadioButton
        Me.AddEventButton = New System.Windows.Forms.Button
        Me.graphScrollBar = New System.Windows.Forms.HScrollBar
        Me.CopyEventButton = New System.Windows.Forms.Button
        Me.clearSelectButton = New System.Windows.Forms.Button
        Me.RemoveEventButton = New System.Windows.Forms.Button
        Me.rdmEventTimeLineCanvasBase = New LedColorPlayer.customPanel
        Me.rdmEventTimeLineCanvas = New LedColorPlayer.customPanel
        CType(Me.RdmUniv1DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RdmDataGridViewContextMenuStrip.SuspendLayout()
        Me.RdmTabControl.SuspendLayout()
        Me.RdmUniv1.SuspendLayout()
        Me.RdmUniv2.SuspendLayout()
        CType(Me.RdmUniv2DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RdmEvent.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.rdmEventTimeLineCanvasBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'RdmUniv1DataGridView
        '
        Me.RdmUniv1DataGridView.AllowUserToAddRows = False
        Me.RdmUniv1DataGridView.AllowUserToDeleteRows = False
        Me.RdmUniv1DataGridView.AllowUserToResizeColumns = False
        Me.RdmUniv1DataGridView.AllowUserToResizeRows = False
        Me.RdmUniv1DataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RdmUniv1DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.RdmUniv1DataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RDM_COLUMN_NO, Me.RdmColumnUid, Me.RdmColumnFixtureName, Me.RdmColumnDmxAddr, Me.RdmColumnCh, Me.RdmColumnInputTuAddr, Me.RdmColumnConnectStatus, Me.RdmColumnInputTuStatus})
        Me.RdmUniv1DataGridView.ContextMenuStrip = Me.RdmDataGridViewContextMenuStrip
        Me.RdmUniv1DataGridView.Location = New System.Drawing.Point(0, 0)
        Me.RdmUniv1DataGridView.MultiSelect = False
        Me.RdmUniv1DataGridView.Name = "RdmUniv1DataGridView"
        Me.RdmUniv1DataGridView.RowHeadersVisible = False
        Me.RdmUniv1DataGridView.RowTemplate.Height = 21
        Me.RdmUniv1DataGridView.Size = New System.Drawing.Size(716, 330)
        Me.RdmUniv1DataGridView.TabIndex = 0
        '
        'RDM_COLUMN_NO
        '
        Me.RDM_COLUMN_NO.HeaderText = "No."
        Me.RDM_COLUMN_NO.Name = "RDM_COLUMN_NO"
        Me.RDM_COLUMN_NO.ReadOnly = True
        Me.RDM_COLUMN_NO.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RDM_COLUMN_NO.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.RDM_COLUMN_NO.Width = 40
        '
        'RdmColumnUid
        '
        Me.RdmColumnUid.HeaderText = "UID"
        Me.RdmColumnUid.Name = "RdmColumnUid"
        Me.RdmColumnUid.ReadOnly = True
        Me.RdmColumnUid.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RdmColumnUid.Width = 200
        '
        'RdmColumnFixtureName
        '
        Me.RdmColumnFixtureName.HeaderText = "器具名称"
        Me.RdmColumnFixtureName.Name = "RdmColumnFixtureName"
        Me.RdmColumnFixtureName.ReadOnly = True
        Me.RdmColumnFixtureName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RdmColumnDmxAddr
        '
        Me.RdmColumnDmxAddr.HeaderText = "DMXｽﾀｰﾄｱﾄﾞﾚｽ"
        Me.RdmColumnDmxAddr.Name = "RdmColumnDmxAddr"
        Me.RdmColumnDmxAddr.ReadOnly = True
        Me.RdmColumnDmxAddr.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RdmColumnCh
        '
        Me.RdmColumnCh.HeaderText = "使用ch数"
        Me.RdmColumnCh.Name = "RdmColumnCh"
        Me.RdmColumnCh.ReadOnly = True
        Me.RdmColumnCh.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RdmColumnInputTuAddr
        '
        Me.RdmColumnInputTuAddr.HeaderText = "入力T/Uｱﾄﾞﾚｽ"
        Me.RdmColumnInputTuAddr.Name = "RdmColumnInputTuAddr"
        Me.RdmColumnInputTuAddr.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RdmColumnInputTuAddr.Width = 120
        '
        'RdmColumnConnectStatus
        '
        Me.RdmColumnConnectStatus.HeaderText = "接続監視"
        Me.RdmColumnConnectStatus.Name = "RdmColumnConnectStatus"
        Me.RdmColumnConnectStatus.ReadOnly = True
        Me.RdmColumnConnectStatus.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RdmColumnInputTuStatus
        '
        Me.RdmColumnInputTuStatus.HeaderText = "入力T/U監視"
        Me.RdmColumnInputTuStatus.Name = "RdmColumnInputTuStatus"
        Me.RdmColumnInputTuStatus.ReadOnly = True
        Me.RdmColumnInputTuStatus.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RdmDataGridViewContextMenuStrip
        '
        Me.RdmDataGridViewContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RdmDataGridViewContextMenuStrip_DeviceDelete, Me.RdmDataGridViewContextMenuStrip_DeviceDeleteCancel, Me.RdmDataGridViewContextMenuStrip_ChangeUID, Me.RdmDataGridViewContextMenuStrip_ChangeUIDCancel})
        Me.RdmDataGridViewContextMenuStrip.Name = "RdmDataGridViewContextMenuStrip"
        Me.RdmDataGridViewContextMenuStrip.Size = New System.Drawing.Size(219, 114)
        '
        'RdmDataGridViewContextMenuStrip_DeviceDelete
        '
        Me.RdmDataGridViewContextMenuStrip_DeviceDelete.Name = "RdmDataGridViewContextMenuStrip_DeviceDelete"
        Me.RdmDataGridViewContextMenuStrip_DeviceDelete.Size = New System.Drawing.Size(218, 22)
        Me.RdmDataGridViewContextMenuStrip_DeviceDelete.Text = "デバイスの削除予約"
        '
        'RdmDataGridViewContextMenuStrip_DeviceDeleteCancel
        '
        Me.RdmDataGridViewContextMenuStrip_DeviceDeleteCancel.Name = "RdmDataGridViewContextMenuStrip_DeviceDeleteCancel"
        Me.RdmDataGridViewContextMenuStrip_DeviceDeleteCancel.Size = New System.Drawing.Size(218, 22)
        Me.RdmDataGridViewContextMenuStrip_DeviceDeleteCancel.Text = "デバイスの削除予約を取り消し"
        '
        'RdmDataGridViewContextMenuStrip_ChangeUID
        '
        Me.RdmDataGridViewContextMenuStrip_ChangeUID.Name = "RdmDataGridViewContextMenuStrip_ChangeUID"
        Me.RdmDataGridViewContextMenuStrip_ChangeUID.Size = New System.Drawing.Size(218, 22)
        Me.RdmDataGridViewContextMenuStrip_ChangeUID.Text = "UIDの変更"
        '
        'RdmDataGridViewContextMenuStrip_ChangeUIDCancel
        '
        Me.RdmDataGridViewContextMenuStrip_ChangeUIDCancel.Name = "RdmDataGridViewContextMenuStrip_ChangeUIDCancel"
        Me.RdmDataGridViewContextMenuStrip_ChangeUIDCancel.Size = New System.Drawing.Size(218, 22)
        Me.RdmDataGridViewContextMenuStrip_ChangeUIDCancel.Text = "UIDの変更を取り消し"
        '
        'RdmTabControl
        '
        Me.RdmTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RdmTabControl.Controls.Add(Me.RdmUniv1)
        Me.RdmTabControl.Controls.Add(Me.RdmUniv2)
        Me.RdmTabControl.Controls.Add(Me.RdmEvent)
        Me.RdmTabControl.Location = New System.Drawing.Point(4, 4)
        Me.RdmTabControl.Name = "RdmTabControl"
        Me.RdmTabControl.SelectedIndex = 0
        Me.RdmTabControl.Size = New System.Drawing.Size(727, 356)
        Me.RdmTabControl.TabIndex = 1
        '
        'RdmUniv1
        '
        Me.RdmUniv1.AutoScroll = True
        Me.RdmUniv1.Controls.Add(Me.RdmUniv1DataGridView)
        Me.RdmUniv1.Location = New System.Drawing.Point(4, 22)
        Me.RdmUniv1.Name = "RdmUniv1"
        Me.RdmUniv1.Padding = New System.Windows.Forms.Padding(3)
        Me.RdmUniv1.Size = New System.Drawing.Size(719, 330)
        Me.RdmUniv1.TabIndex = 0
        Me.RdmUniv1.Text = "ユニバース#1"
        Me.RdmUniv1.UseVisualStyleBackColor = True
        '
        'RdmUniv2
        '
        Me.RdmUniv2.Controls.Add(Me.RdmUniv2DataGridView)
        Me.RdmUniv2.Location = New System.Drawing.Point(4, 22)
        Me.RdmUniv2.Name = "RdmUniv2"
        Me.RdmUniv2.Size = New System.Drawing.Size(719, 330)
        Me.RdmUniv2.TabIndex = 2
        Me.RdmUniv2.Text = "ユニバース#2"
        Me.RdmUniv2.UseVisualStyleBackColor = True
        '
        'RdmUniv2DataGridView
        '
        Me.RdmUniv2DataGridView.AllowUserToAddRows = False
        Me.RdmUniv2DataGridView.AllowUserToDeleteRows = False
        Me.RdmUniv2DataGridView.AllowUserToResizeColumns = False
        Me.RdmUniv2DataGridView.AllowUserToResizeRows = False
        Me.RdmUniv2DataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RdmUniv2DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.RdmUniv2DataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8})
        Me.RdmUniv2DataGridView.ContextMenuStrip = Me.RdmDataGridViewContextMenuStrip
        Me.RdmUniv2DataGridView.Location = New System.Drawing.Point(0, 0)
        Me.RdmUniv2DataGridView.MultiSelect = False
        Me.RdmUniv2DataGridView.Name = "RdmUniv2DataGridView"
        Me.RdmUniv2DataGridView.RowHeadersVisible = False
        Me.RdmUniv2DataGridView.RowTemplate.Height = 21
        Me.RdmUniv2DataGridView.Size = New System.Drawing.Size(716, 330)
        Me.RdmUniv2DataGridView.TabIndex = 1
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "No."
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 40
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "UID"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn2.Width = 200
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "器具名称"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "DMXｽﾀｰﾄｱﾄﾞﾚｽ"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "使用ch数"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "入力T/Uｱﾄﾞﾚｽ"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn6.Width = 120
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "接続監視"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = "入力T/U監視"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RdmEvent
        '
        Me.RdmEvent.BackColor = System.Drawing.Color.LightGray
        Me.RdmEvent.Controls.Add(Me.Panel2)
        Me.RdmEvent.Controls.Add(Me.AddEventButton)
        Me.RdmEvent.Controls.Add(Me.graphScrollBar)
        Me.RdmEvent.Controls.Add(Me.CopyEventButton)
        Me.RdmEvent.Controls.Add(Me.clearSelectButton)
        Me.RdmEvent.Controls.Add(Me.RemoveEventButton)
        Me.RdmEvent.Controls.Add(Me.rdmEventTimeLineCanvasBase)
        Me.RdmEvent.Location = New System.Drawing.Point(4, 22)
        Me.RdmEvent.Name = "RdmEvent"
        Me.RdmEvent.Padding = New System.Windows.Forms.Padding(3)
        Me.RdmEvent.Size = New System.Drawing.Size(719, 330)
        Me.RdmEvent.TabIndex = 1
        Me.RdmEvent.Text = "スケジュール"
        '
        'Panel2
        '
        Me.Panel2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Panel2.Controls.Add(Me.TimePatternButton_3)
        Me.Panel2.Controls.Add(Me.TimePatternButton_11)
        Me.Panel2.Controls.Add(Me.TimePatternButton_8)
        Me.Panel2.Controls.Add(Me.TimePatternButton_2)
        Me.Panel2.Controls.Add(Me.TimePatternButton_7)
        Me.Panel2.Controls.Add(Me.TimePatternButton_0)
        Me.Panel2.Controls.Add(Me.TimePatternButton_4)
        Me.Panel2.Controls.Add(Me.TimePatternButton_6)
        Me.Panel2.Controls.Add(Me.TimePatternButton_5)
        Me.Panel2.Controls.Add(Me.TimePatternButton_10)
        Me.Panel2.Controls.Add(Me.TimePatternButton_9)
        Me.Panel2.Controls.Add(Me.TimePatternButton_1)
        Me.Panel2.Location = New System.Drawing.Point(23, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(303, 62)
        Me.Panel2.TabIndex = 39
        '
        'TimePatternButton_3
        '
        Me.TimePatternButton_3.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_3.Location = New System.Drawing.Point(101, 31)
        Me.TimePatternButton_3.Name = "TimePatternButton_3"
        Me.TimePatternButton_3.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_3.TabIndex = 23
        Me.TimePatternButton_3.TabStop = True
        Me.TimePatternButton_3.Text = "3時間"
        Me.TimePatternButton_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_3.UseVisualStyleBackColor = True
        '
        'TimePatternButton_11
        '
        Me.TimePatternButton_11.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_11.Location = New System.Drawing.Point(1, 4)
        Me.TimePatternButton_11.Name = "TimePatternButton_11"
        Me.TimePatternButton_11.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_11.TabIndex = 22
        Me.TimePatternButton_11.TabStop = True
        Me.TimePatternButton_11.Text = "3秒"
        Me.TimePatternButton_11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_11.UseVisualStyleBackColor = True
        '
        'TimePatternButton_8
        '
        Me.TimePatternButton_8.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_8.Location = New System.Drawing.Point(151, 4)
        Me.TimePatternButton_8.Name = "TimePatternButton_8"
        Me.TimePatternButton_8.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_8.TabIndex = 21
        Me.TimePatternButton_8.TabStop = True
        Me.TimePatternButton_8.Text = "3分"
        Me.TimePatternButton_8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_8.UseVisualStyleBackColor = True
        '
        'TimePatternButton_2
        '
        Me.TimePatternButton_2.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_2.Location = New System.Drawing.Point(151, 31)
        Me.TimePatternButton_2.Name = "TimePatternButton_2"
        Me.TimePatternButton_2.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_2.TabIndex = 14
        Me.TimePatternButton_2.TabStop = True
        Me.TimePatternButton_2.Text = "6時間"
        Me.TimePatternButton_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_2.UseVisualStyleBackColor = True
        '
        'TimePatternButton_7
        '
        Me.TimePatternButton_7.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_7.Location = New System.Drawing.Point(201, 4)
        Me.TimePatternButton_7.Name = "TimePatternButton_7"
        Me.TimePatternButton_7.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_7.TabIndex = 18
        Me.TimePatternButton_7.TabStop = True
        Me.TimePatternButton_7.Text = "6分"
        Me.TimePatternButton_7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_7.UseVisualStyleBackColor = True
        '
        'TimePatternButton_0
        '
        Me.TimePatternButton_0.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_0.Location = New System.Drawing.Point(251, 31)
        Me.TimePatternButton_0.Name = "TimePatternButton_0"
        Me.TimePatternButton_0.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_0.TabIndex = 12
        Me.TimePatternButton_0.TabStop = True
        Me.TimePatternButton_0.Text = "24時間"
        Me.TimePatternButton_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_0.UseVisualStyleBackColor = True
        '
        'TimePatternButton_4
        '
        Me.TimePatternButton_4.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_4.Location = New System.Drawing.Point(51, 31)
        Me.TimePatternButton_4.Name = "TimePatternButton_4"
        Me.TimePatternButton_4.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_4.TabIndex = 15
        Me.TimePatternButton_4.TabStop = True
        Me.TimePatternButton_4.Text = "1時間"
        Me.TimePatternButton_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_4.UseVisualStyleBackColor = True
        '
        'TimePatternButton_6
        '
        Me.TimePatternButton_6.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_6.Location = New System.Drawing.Point(251, 4)
        Me.TimePatternButton_6.Name = "TimePatternButton_6"
        Me.TimePatternButton_6.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_6.TabIndex = 17
        Me.TimePatternButton_6.TabStop = True
        Me.TimePatternButton_6.Text = "12分"
        Me.TimePatternButton_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_6.UseVisualStyleBackColor = True
        '
        'TimePatternButton_5
        '
        Me.TimePatternButton_5.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_5.Location = New System.Drawing.Point(1, 31)
        Me.TimePatternButton_5.Name = "TimePatternButton_5"
        Me.TimePatternButton_5.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_5.TabIndex = 16
        Me.TimePatternButton_5.TabStop = True
        Me.TimePatternButton_5.Text = "30分"
        Me.TimePatternButton_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_5.UseVisualStyleBackColor = True
        '
        'TimePatternButton_10
        '
        Me.TimePatternButton_10.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_10.Location = New System.Drawing.Point(51, 4)
        Me.TimePatternButton_10.Name = "TimePatternButton_10"
        Me.TimePatternButton_10.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_10.TabIndex = 20
        Me.TimePatternButton_10.TabStop = True
        Me.TimePatternButton_10.Text = "12秒"
        Me.TimePatternButton_10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_10.UseVisualStyleBackColor = True
        '
        'TimePatternButton_9
        '
        Me.TimePatternButton_9.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_9.Location = New System.Drawing.Point(101, 4)
        Me.TimePatternButton_9.Name = "TimePatternButton_9"
        Me.TimePatternButton_9.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_9.TabIndex = 19
        Me.TimePatternButton_9.TabStop = True
        Me.TimePatternButton_9.Text = "1分"
        Me.TimePatternButton_9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_9.UseVisualStyleBackColor = True
        '
        'TimePatternButton_1
        '
        Me.TimePatternButton_1.Appearance = System.Windows.Forms.Appearance.Button
        Me.TimePatternButton_1.Location = New System.Drawing.Point(201, 31)
        Me.TimePatternButton_1.Name = "TimePatternButton_1"
        Me.TimePatternButton_1.Size = New System.Drawing.Size(50, 28)
        Me.TimePatternButton_1.TabIndex = 13
        Me.TimePatternButton_1.TabStop = True
        Me.TimePatternButton_1.Text = "12時間"
        Me.TimePatternButton_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimePatternButton_1.UseVisualStyleBackColor = True
        '
        'AddEventButton
        '
        Me.AddEventButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddEventButton.Location = New System.Drawing.Point(431, 301)
        Me.AddEventButton.Name = "AddEventButton"
        Me.AddEventButton.Size = New System.Drawing.Size(80, 23)
        Me.AddEventButton.TabIndex = 36
        Me.AddEventButton.Text = "新規"
        Me.AddEventButton.UseVisualStyleBackColor = True
        '
        'graphScrollBar
        '
        Me.graphScrollBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphScrollBar.Location = New System.Drawing.Point(3, 73)
        Me.graphScrollBar.Name = "graphScrollBar"
        Me.graphScrollBar.Size = New System.Drawing.Size(343, 17)
        Me.graphScrollBar.TabIndex = 38
        '
        'CopyEventButton
        '
        Me.CopyEventButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CopyEventButton.Location = New System.Drawing.Point(518, 301)
        Me.CopyEventButton.Name = "CopyEventButton"
        Me.CopyEventButton.Size = New System.Drawing.Size(86, 23)
        Me.CopyEventButton.TabIndex = 39
        Me.CopyEventButton.Text = "コピー"
        Me.CopyEventButton.UseVisualStyleBackColor = True
        '
        'clearSelectButton
        '
        Me.clearSelectButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clearSelectButton.Location = New System.Drawing.Point(339, 301)
        Me.clearSelectButton.Name = "clearSelectButton"
        Me.clearSelectButton.Size = New System.Drawing.Size(86, 23)
        Me.clearSelectButton.TabIndex = 38
        Me.clearSelectButton.Text = "選択クリア"
        Me.clearSelectButton.UseVisualStyleBackColor = True
        '
        'RemoveEventButton
        '
        Me.RemoveEventButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveEventButton.Location = New System.Drawing.Point(611, 301)
        Me.RemoveEventButton.Name = "RemoveEventButton"
        Me.RemoveEventButton.Size = New System.Drawing.Size(102, 23)
        Me.RemoveEventButton.TabIndex = 37
        Me.RemoveEventButton.Text = "削除"
        Me.RemoveEventButton.UseVisualStyleBackColor = True
        '
        'rdmEventTimeLineCanvasBase
        '
        Me.rdmEventTimeLineCanvasBase.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdmEventTimeLineCanvasBase.AutoScroll = True
        Me.rdmEventTimeLineCanvasBase.Controls.Add(Me.rdmEventTimeLineCanvas)
        Me.rdmEventTimeLineCanvasBase.Location = New System.Drawing.Point(3, 94)
        Me.rdmEventTimeLineCanvasBase.Name = "rdmEventTimeLineCanvasBase"
        Me.rdmEventTimeLineCanvasBase.Size = New System.Drawing.Size(710, 199)
        Me.rdmEventTimeLineCanvasBase.TabIndex = 31
        '
        'rdmEventTimeLineCanvas
        '
        Me.rdmEventTimeLineCanvas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdmEventTimeLineCanvas.Location = New System.Drawing.Point(0, 0)
        Me.rdmEventTimeLineCanvas.Name = "rdmEventTimeLineCanvas"
        Me.rdmEventTimeLineCanvas.Size = New System.Drawing.Size(707, 199)
        Me.rdmEventTimeLineCanvas.TabIndex = 0
        '
        'RdmControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.RdmTabControl)
        Me.Name = "RdmControl"
        Me.Size = New System.Drawing.Size(734, 363)
        CType(Me.RdmUniv1DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RdmDataGridViewContextMenuStrip.ResumeLayout(False)
        Me.RdmTabControl.ResumeLayout(False)
        Me.RdmUniv1.ResumeLayout(False)
        Me.RdmUniv2.ResumeLayout(False)
        CType(Me.RdmUniv2DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RdmEvent.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.rdmEventTimeLineCanvasBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RdmUniv1DataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents RDM_COLUMN_NO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmColumnUid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmColumnFixtureName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmColumnDmxAddr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmColumnCh As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmColumnInputTuAddr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmColumnConnectStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmColumnInputTuStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmTabControl As System.Windows.Forms.TabControl
    Friend WithEvents RdmUniv1 As System.Windows.Forms.TabPage
    Friend WithEvents RdmEvent As System.Windows.Forms.TabPage
    Friend WithEvents rdmEventTimeLineCanvasBase As LedColorPlayer.customPanel
    Friend WithEvents rdmEventTimeLineCanvas As LedColorPlayer.customPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TimePatternButton_3 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_11 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_8 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_2 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_7 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_0 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_4 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_6 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_5 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_10 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_9 As System.Windows.Forms.RadioButton
    Friend WithEvents TimePatternButton_1 As System.Windows.Forms.RadioButton
    Friend WithEvents graphScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents AddEventButton As System.Windows.Forms.Button
    Friend WithEvents CopyEventButton As System.Windows.Forms.Button
    Friend WithEvents clearSelectButton As System.Windows.Forms.Button
    Friend WithEvents RemoveEventButton As System.Windows.Forms.Button
    Friend WithEvents RdmUniv2 As System.Windows.Forms.TabPage
    Friend WithEvents RdmUniv2DataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RdmDataGridViewContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RdmDataGridViewContextMenuStrip_DeviceDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RdmDataGridViewContextMenuStrip_DeviceDeleteCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RdmDataGridViewContextMenuStrip_ChangeUID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RdmDataGridViewContextMenuStrip_ChangeUIDCancel As System.Windows.Forms.ToolStripMenuItem
End Class
