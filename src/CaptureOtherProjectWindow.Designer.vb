<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CaptureOtherProjectWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CaptureOtherProjectWindow))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.PatternPage = New System.Windows.Forms.TabPage()
        Me.PatternListView = New System.Windows.Forms.ListView()
        Me.IdColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.NameColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ScenePage = New System.Windows.Forms.TabPage()
        Me.SceneListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SmptePage = New System.Windows.Forms.TabPage()
        Me.SmpteListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.OpenProjectButton = New System.Windows.Forms.Button()
        Me.ok_button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.PatternPage.SuspendLayout()
        Me.ScenePage.SuspendLayout()
        Me.SmptePage.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.PatternPage)
        Me.TabControl1.Controls.Add(Me.ScenePage)
        Me.TabControl1.Controls.Add(Me.SmptePage)
        Me.TabControl1.Location = New System.Drawing.Point(12, 13)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(647, 339)
        Me.TabControl1.TabIndex = 0
        '
        'PatternPage
        '
        Me.PatternPage.Controls.Add(Me.PatternListView)
        Me.PatternPage.Location = New System.Drawing.Point(4, 22)
        Me.PatternPage.Name = "PatternPage"
        Me.PatternPage.Padding = New System.Windows.Forms.Padding(3)
        Me.PatternPage.Size = New System.Drawing.Size(639, 313)
        Me.PatternPage.TabIndex = 0
        Me.PatternPage.Text = "パターン"
        Me.PatternPage.UseVisualStyleBackColor = True
        '
        'PatternListView
        '
        Me.PatternListView.CheckBoxes = True
        Me.PatternListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.IdColumn, Me.NameColumn})
        Me.PatternListView.Location = New System.Drawing.Point(0, 0)
        Me.PatternListView.MultiSelect = False
        Me.PatternListView.Name = "PatternListView"
        Me.PatternListView.Size = New System.Drawing.Size(636, 313)
        Me.PatternListView.TabIndex = 0
        Me.PatternListView.UseCompatibleStateImageBehavior = False
        Me.PatternListView.View = System.Windows.Forms.View.Details
        '
        'IdColumn
        '
        Me.IdColumn.Text = "ID"
        '
        'NameColumn
        '
        Me.NameColumn.Text = "名前"
        Me.NameColumn.Width = 565
        '
        'ScenePage
        '
        Me.ScenePage.Controls.Add(Me.SceneListView)
        Me.ScenePage.Location = New System.Drawing.Point(4, 22)
        Me.ScenePage.Name = "ScenePage"
        Me.ScenePage.Padding = New System.Windows.Forms.Padding(3)
        Me.ScenePage.Size = New System.Drawing.Size(639, 313)
        Me.ScenePage.TabIndex = 1
        Me.ScenePage.Text = "シーン"
        Me.ScenePage.UseVisualStyleBackColor = True
        '
        'SceneListView
        '
        Me.SceneListView.CheckBoxes = True
        Me.SceneListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.SceneListView.Location = New System.Drawing.Point(0, 0)
        Me.SceneListView.MultiSelect = False
        Me.SceneListView.Name = "SceneListView"
        Me.SceneListView.Size = New System.Drawing.Size(636, 313)
        Me.SceneListView.TabIndex = 1
        Me.SceneListView.UseCompatibleStateImageBehavior = False
        Me.SceneListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "ID"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "名前"
        Me.ColumnHeader2.Width = 565
        '
        'SmptePage
        '
        Me.SmptePage.Controls.Add(Me.SmpteListView)
        Me.SmptePage.Location = New System.Drawing.Point(4, 22)
        Me.SmptePage.Name = "SmptePage"
        Me.SmptePage.Size = New System.Drawing.Size(639, 313)
        Me.SmptePage.TabIndex = 2
        Me.SmptePage.Text = "SMPTE"
        Me.SmptePage.UseVisualStyleBackColor = True
        '
        'SmpteListView
        '
        Me.SmpteListView.CheckBoxes = True
        Me.SmpteListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4})
        Me.SmpteListView.Location = New System.Drawing.Point(0, 0)
        Me.SmpteListView.MultiSelect = False
        Me.SmpteListView.Name = "SmpteListView"
        Me.SmpteListView.Size = New System.Drawing.Size(636, 313)
        Me.SmpteListView.TabIndex = 2
        Me.SmpteListView.UseCompatibleStateImageBehavior = False
        Me.SmpteListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "ID"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "名前"
        Me.ColumnHeader4.Width = 565
        '
        'OpenProjectButton
        '
        Me.OpenProjectButton.Location = New System.Drawing.Point(356, 367)
        Me.OpenProjectButton.Name = "OpenProjectButton"
        Me.OpenProjectButton.Size = New System.Drawing.Size(96, 23)
        Me.OpenProjectButton.TabIndex = 1
        Me.OpenProjectButton.Text = "プロジェクト選択"
        Me.OpenProjectButton.UseVisualStyleBackColor = True
        '
        'ok_button
        '
        Me.ok_button.Location = New System.Drawing.Point(458, 367)
        Me.ok_button.Name = "ok_button"
        Me.ok_button.Size = New System.Drawing.Size(96, 23)
        Me.ok_button.TabIndex = 2
        Me.ok_button.Text = "実行"
        Me.ok_button.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(560, 367)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(96, 23)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "キャンセル"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'CaptureOtherProjectWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(671, 405)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.ok_button)
        Me.Controls.Add(Me.OpenProjectButton)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CaptureOtherProjectWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "他プロジェクトから取り込み"
        Me.TabControl1.ResumeLayout(False)
        Me.PatternPage.ResumeLayout(False)
        Me.ScenePage.ResumeLayout(False)
        Me.SmptePage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents PatternPage As System.Windows.Forms.TabPage
    Friend WithEvents PatternListView As System.Windows.Forms.ListView
    Friend WithEvents ScenePage As System.Windows.Forms.TabPage
    Friend WithEvents IdColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents NameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents SceneListView As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents OpenProjectButton As System.Windows.Forms.Button
    Friend WithEvents SmptePage As System.Windows.Forms.TabPage
    Friend WithEvents SmpteListView As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ok_button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
