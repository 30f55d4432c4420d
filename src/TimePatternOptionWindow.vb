''' <summary>
''' Dialog that closes with an OK or Cancel result, then lets the caller read the selected radio
''' button as a numeric mode.
''' </summary>
Public Class TimePatternOptionWindow

    Private Sub okButton_Click(sender As System.Object, e As System.EventArgs) Handles okButton.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancelButton_Click(sender As System.Object, e As System.EventArgs)
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The first radio button takes precedence, giving 1; the second gives 2; and 0 means neither
    ''' is checked.
    ''' </summary>
    Public Function getOptionMode() As Integer
        If (optionRadioButton_0.Checked = True) Then
            Return 1
        ElseIf (optionRadioButton_1.Checked = True) Then
            Return 2
        End If
        Return 0
    End Function

End Class
