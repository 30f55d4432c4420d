''' <summary>
''' RDM一覧 > UID変更。デバイスの UID (12桁の16進数、サブデバイス番号なし) を入力する。
''' </summary>
Public Class ChangeUidWindow

    Public Sub setUidText(ByVal uid As String)
        uidTextBox.Text = uid
    End Sub

    Public Function getUidText() As String
        Return uidTextBox.Text
    End Function

    ''' <summary>
    ''' 呼び出し側の RdmDeviceObject.setUidByString は 2 桁ずつ 6 バイトに変換するので、12 桁の
    ''' 16進数でなければ受け付けず、ダイアログを閉じない。
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' The length test comes first, so OrElse skips the digit scan on a wrong length.
        ' Uri.IsHexDigit accepts 0-9, a-f and A-F, so lowercase input passes as typed.
        If uidTextBox.Text.Length <> 12 OrElse Not uidTextBox.Text.All(Function(c) Uri.IsHexDigit(c)) Then
            Common.showOkDialog("", "UIDは16進数12桁で入力して下さい。")
            Exit Sub
        End If
        ' The caller's ShowDialog returns this value, so getUidText is only meaningful after OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
