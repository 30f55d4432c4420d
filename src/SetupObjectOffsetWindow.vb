''' <summary>
''' Edits an RGB colour offset in a dialog. The caller seeds the three numeric boxes with
''' setColorOffset, shows the dialog, and reads the edited colour back through getColor after OK.
''' Every box change repaints the preview panel, which rebuilds its colour from the current box
''' values.
''' </summary>
Public Class SetupObjectOffsetWindow
    Private main As MainForm

    Private Sub SetupObjectOffsetWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Sub setMainForm(ByVal _main As MainForm)
        Me.main = _main
    End Sub
    Sub setColorOffset(ByVal col As Color)
        ' Any alpha in col is dropped, since only R, G and B are copied into the boxes.
        ColorOffsetRedNumericUpDown.Value = col.R
        ColorOffsetGreenNumericUpDown.Value = col.G
        ColorOffsetBlueNumericUpDown.Value = col.B
        colorOffsetPanel.Refresh()
    End Sub

    Function getColor() As Color
        ' With three arguments, FromArgb yields an opaque colour. For example, boxes 10, 20, 30
        ' give ARGB (255, 10, 20, 30); a component outside 0–255 makes FromArgb throw.
        Return Color.FromArgb(Convert.ToInt32(ColorOffsetRedNumericUpDown.Value), Convert.ToInt32(ColorOffsetGreenNumericUpDown.Value), Convert.ToInt32(ColorOffsetBlueNumericUpDown.Value))
    End Function

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' Setting DialogResult before Close makes ShowDialog return OK to the caller.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SetupObjectOffsetWindow_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

    End Sub
    Private Sub colorOffsetPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles colorOffsetPanel.Paint
        Dim g As Graphics = e.Graphics

        Dim col As Color = getColor()
        Using brush As New SolidBrush(col)
            g.FillRectangle(brush, g.VisibleClipBounds)
        End Using

        ' Width - 1 keeps the one-pixel border inside the panel. On a 100-wide panel it spans
        ' pixels 0 to 99.
        g.DrawRectangle(Pens.Black, 0, 0, colorOffsetPanel.Width - 1, colorOffsetPanel.Height - 1)
    End Sub

    Private Sub ColorOffsetRedNumericUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColorOffsetRedNumericUpDown.ValueChanged
        colorOffsetPanel.Refresh()
    End Sub

    Private Sub ColorOffsetGreenNumericUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColorOffsetGreenNumericUpDown.ValueChanged
        colorOffsetPanel.Refresh()
    End Sub

    Private Sub ColorOffsetBlueNumericUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColorOffsetBlueNumericUpDown.ValueChanged
        ' Refresh repaints the preview at once, rather than waiting for the next idle paint.
        colorOffsetPanel.Refresh()
    End Sub
End Class
