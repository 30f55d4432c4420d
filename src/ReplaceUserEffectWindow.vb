''' <summary>
''' Dialog for choosing a source and a target user effect from two combo boxes filled with the same
''' effect names. The caller fills the boxes with setComboBoxItems, shows the dialog, checks
''' DialogResult, and then reads the two chosen positions through getBaseIndex and getToIndex.
''' </summary>
Public Class ReplaceUserEffectWindow

    ''' <summary>
    ''' ユーザーの選択を受け入れます。
    ''' </summary>
    Private Sub okButton_Click(sender As System.Object, e As System.EventArgs) Handles okButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' ユーザーの選択をキャンセルします。
    ''' </summary>
    Private Sub cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' ComboBoxのアイテムの文字列を設定します。
    ''' </summary>
    ''' <param name="list">BindedEffectObjectクラスのインスタンスのリスト</param>
    Public Sub setComboBoxItems(ByVal list As List(Of Object))
        ' Clearing both boxes first lets a repeated call replace the names rather than append
        ' duplicates.
        Me.replaceBaseUserEffectComboBox.Items.Clear()
        Me.replaceToUserEffectComboBox.Items.Clear()
        For i As Integer = 0 To list.Count - 1
            ' Late-bound access: each list item needs an EffectName member, or this fails at run
            ' time.
            Me.replaceBaseUserEffectComboBox.Items.Add(list(i).EffectName)
            Me.replaceToUserEffectComboBox.Items.Add(list(i).EffectName)
        Next
        ' An empty list leaves both selections at -1, which the index getters then return.
        If list.Count > 0 Then
            Me.replaceBaseUserEffectComboBox.SelectedIndex = 0
            Me.replaceToUserEffectComboBox.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' 選択された置換元ユーザーエフェクトインデックスを返します。
    ''' </summary>
    Public Function getBaseIndex() As Integer
        ' Items were added in list order, so this index maps back to the same position in the list
        ' passed to setComboBoxItems.
        Return Me.replaceBaseUserEffectComboBox.SelectedIndex
    End Function

    ''' <summary>
    ''' 選択された置換先ユーザーエフェクトインデックスを返します。
    ''' </summary>
    Public Function getToIndex() As Integer
        Return Me.replaceToUserEffectComboBox.SelectedIndex
    End Function

End Class
