''' <summary>
''' 通信 > LAN設定。コントローラの IP アドレスを入力する。
''' </summary>
Public Class LanSettingWindow

    Public Sub setIpAddress(ByVal address As String)
        ipAddressTextBox.Text = address
    End Sub

    Public Function getIpAddress() As String
        Return ipAddressTextBox.Text
    End Function

    ''' <summary>
    ''' "0.0.0.0" 形式の 4 つの 0～255 でなければ受け付けず、ダイアログを閉じない。
    ''' 保存処理 (writeNetWorkSettingData) はこの形式を 4 バイトに変換する。
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Dim parts As String() = ipAddressTextBox.Text.Split("."c)
        ' Too few or too many dots fail here, and the loop still checks every part.
        Dim valid As Boolean = (parts.Length = 4)
        For Each part As String In parts
            If part.Length = 0 OrElse part.Length > 3 OrElse Not part.All(Function(c) c >= "0"c AndAlso c <= "9"c) OrElse CInt(part) > 255 Then
                valid = False
            End If
        Next
        If Not valid Then
            Common.showOkDialog("", "IPアドレスが不正です。")
            Exit Sub
        End If
        ' Only reached when all four parts pass, so after OK getIpAddress returns the checked
        ' text.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
