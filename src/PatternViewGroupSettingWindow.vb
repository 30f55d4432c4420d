''' <summary>
''' Builds one check box per group inside GroupSelectPanel and later reads back which ones are
''' ticked as a list of group indices. setGroupList must run first, because it sets groupNum and
''' names each box "chkBox_" plus its index. getViewList then finds those boxes by name, searching
''' child controls too. For example, with three groups and a viewList of {0, 2}, boxes 0 and 2 start
''' ticked, and if left unchanged getViewList returns {0, 2} in ascending order.
''' </summary>
Public Class PatternViewGroupSettingWindow

    Private groupNum As Integer

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        Me.InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

    Private Sub PatternViewGroupSettingWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub setGroupList(ByVal groupList As List(Of groupObject), ByVal viewList As List(Of Integer))

        Dim cb As CheckBox
        Dim i As Integer
        Dim sumHeight As Integer = 0
        groupNum = groupList.Count
        GroupSelectPanel.SuspendLayout()
        For i = 0 To groupList.Count - 1
            cb = New CheckBox
            cb.Name = "chkBox_" & i
            cb.Text = groupList(i).name
            ' Boxes stack top to bottom at multiples of one box height, and the panel is later
            ' resized to the summed height so it fits them all.
            cb.Location = New System.Drawing.Point(0, cb.Height * i)
            sumHeight += cb.Height
            ' Ticks a box only when its index appears in viewList; values in viewList with no
            ' matching group are ignored.
            If viewList.IndexOf(i) >= 0 Then
                cb.Checked = True
            End If
            GroupSelectPanel.Controls.Add(cb)
        Next
        GroupSelectPanel.Height = sumHeight
        GroupSelectPanel.ResumeLayout()
    End Sub

    Public Function getViewList() As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim cbArray() As Control
        Dim i As Integer
        Dim cb As CheckBox
        For i = 0 To groupNum - 1
            cbArray = Me.Controls.Find("chkBox_" & i, True)
            ' Skips an index whose box is not found, so that index is never reported as visible.
            If cbArray.Length > 0 Then
                cb = cbArray(0)
                If cb.Checked Then
                    result.Add(i)
                End If
            End If
        Next
        Return result
    End Function

End Class
