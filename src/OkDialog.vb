''' <summary>
''' メッセージと閉じるボタンだけのダイアログ。Common.showOkDialog と既定インスタンス My.Forms.OkDialog で使う。
''' OK ボタンは OK を、閉じるボックスと Esc は Cancel を返す。
''' </summary>
Public Class OkDialog

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        StartPosition = FormStartPosition.CenterParent

    End Sub

    ''' <summary>
    ''' size は Def.OK_DIALOG_SIZE_S (0) か Def.OK_DIALOG_SIZE_M (1)。ほかの値は S と同じ。
    ''' </summary>
    Public Sub setParameter(ByVal title As String, ByVal message As String, ByVal size As Integer)
        Me.Text = title
        messageLabel.Text = message
        If size = Def.OK_DIALOG_SIZE_M Then
            Me.ClientSize = New System.Drawing.Size(460, 220)
        Else
            Me.ClientSize = New System.Drawing.Size(340, 130)
        End If
    End Sub

End Class
