''' <summary>
''' Shows error text that callers pass to setText, then closes with an OK result when the exit
''' button is clicked.
''' </summary>
Public Class ApplicationErrorWindow


    Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Public Sub setText(ByVal str)
        TextBox.Text = str
    End Sub

End Class
