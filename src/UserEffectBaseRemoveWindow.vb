''' <summary>
''' Modal dialog, centred on its parent, that asks for a delete mode; OK or Cancel sets DialogResult
''' and closes it, and getDeleteMode reports the radio choice afterwards.
''' </summary>
Public Class UserEffectBaseRemoveWindow

    Public Sub New()
        InitializeComponent()
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    '実行ボタンを押したときに呼ばれるサブルーチン
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    'キャンセルボタンを押したときに呼ばれるサブルーチン
    Private Sub cancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns 0 only when the first radio button is checked, so any other selection, or none,
    ''' reads as mode 1.
    ''' </summary>
    Public Function getDeleteMode() As Integer
        If Me.deleteModeRadioButton_0.Checked Then
            Return 0
        End If
        Return 1
    End Function

End Class
