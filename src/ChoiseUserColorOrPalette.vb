''' <summary>
''' Dialog that asks whether to use the color palette or a user color. The palette option starts
''' checked on load, and callers can disable the user-color option. After OK, isUseColorPalette
''' reports whether the palette button is checked.
''' </summary>
Public Class ChoiseUserColorOrPalette

    Private Sub ChoiseUserColorOrPalette_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ChoiseRadioButton_1.Checked = True
        Me.ChoiseRadioButton_2.Checked = False
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Public Sub setEnabledChoiseUser(ByVal flag As Boolean)
        Me.ChoiseRadioButton_2.Enabled = flag
    End Sub

    Public Function isUseColorPalette() As Boolean
        Return Me.ChoiseRadioButton_1.Checked
    End Function
End Class
