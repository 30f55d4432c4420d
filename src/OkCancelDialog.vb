''' <summary>
''' メッセージと実行/キャンセルボタンのダイアログ。Common.showOkCancelDialog で使う。
''' 実行ボタンは OK を、キャンセルボタン、Esc と閉じるボックスは Cancel を返す。
''' </summary>
Public Class OkCancelDialog

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        StartPosition = FormStartPosition.CenterParent

    End Sub

    Public Sub setParameter(ByVal title As String, ByVal message As String)
        Me.Text = title
        messageLabel.Text = message
    End Sub

End Class
