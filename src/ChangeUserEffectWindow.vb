''' <summary>
''' パターン編集 > ユーザーエフェクトへの変換。変換先のユーザーカラーを 1 つ選ぶ。
''' </summary>
Public Class ChangeUserEffectWindow

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' list の各要素の EffectName を順に並べる (遅延バインディング)。先頭を選択状態にする。
    ''' </summary>
    Public Sub setComboBoxItems(ByVal list As List(Of Object))
        Me.changeToUserEffectComboBox.Items.Clear()
        For i As Integer = 0 To list.Count - 1
            ' EffectName is resolved at run time, so an element without it throws
            ' MissingMemberException. Items are added in list order, so each combo index equals
            ' its list index, which getToIndex relies on.
            Me.changeToUserEffectComboBox.Items.Add(list(i).EffectName)
        Next
        If list.Count > 0 Then
            ' With an empty list nothing is selected and getToIndex returns -1, so callers must
            ' check before indexing.
            Me.changeToUserEffectComboBox.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' 選ばれたユーザーカラーの list 内の位置。何もなければ -1。
    ''' </summary>
    Public Function getToIndex() As Integer
        Return Me.changeToUserEffectComboBox.SelectedIndex
    End Function

End Class
