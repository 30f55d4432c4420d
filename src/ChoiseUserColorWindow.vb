' Dialog for picking one user color from a list and previewing it. setUserColorInfo must run
' before the dialog is shown. It fills the combo box with effect names and builds parallel color
' and "another" tables, so a combo index also indexes both tables. Each selection change repaints
' the preview panel, and after OK the caller reads the chosen index with getChoiseIndex.
Imports System.Collections.Generic
Imports System.Drawing

Public Class ChoiseUserColorWindow

    ''' <summary>
    ''' Parallel to the combo box items: entry i belongs to combo item i.
    ''' </summary>
    Private colorTable As New Generic.List(Of Color)
    Private anotherTable As New Generic.List(Of Integer)
    Private anotherType As Integer
    Private fUseAnother As Boolean
    Private paletteType As Integer

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Items in colorList are late-bound and read only through EffectName, BaseColor and Another.
    ''' Clearing first makes a repeat call replace the entries rather than append to them.
    ''' </summary>
    Public Sub setUserColorInfo(ByVal colorList As List(Of Object), ByVal type As Integer, ByVal flag As Boolean, ByVal palette As Integer)
        Dim i As Integer

        Me.colorTable.Clear()
        Me.anotherTable.Clear()
        Me.ChoiseUserColorComboBox.Items.Clear()

        For i = 0 To colorList.Count - 1
            Me.ChoiseUserColorComboBox.Items.Add(colorList.Item(i).EffectName)
            Me.colorTable.Add(colorList.Item(i).BaseColor)
            Me.anotherTable.Add(CInt(colorList.Item(i).Another))
        Next


        anotherType = type
        fUseAnother = flag
        paletteType = palette
        ' Setting index 0 raises SelectedIndexChanged, which refreshes the preview, so colorList
        ' must hold at least one item.
        Me.ChoiseUserColorComboBox.SelectedIndex = 0
    End Sub

    Private Sub UserEffectColorView_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles UserEffectColorView.Paint
        Dim gr As Graphics = e.Graphics
        Dim index As Integer = Me.ChoiseUserColorComboBox.SelectedIndex
        Dim brushColor As Color

        ' With palette type 4, the stored color's R and G bytes are used as levels. R shades the
        ' umber background and G shades the white center square, instead of the color being
        ' painted directly.
        If paletteType = 4 Then
            brushColor = Common.getColorFromLavel(Common.getUmberColor(), Me.colorTable.Item(index).R)
            Using br As New SolidBrush(brushColor)
                gr.FillRectangle(br, 0, 0, Me.UserEffectColorView.Width, Me.UserEffectColorView.Height)
            End Using

            Dim rect As New Rectangle((Me.UserEffectColorView.Width \ 2) - 5, (Me.UserEffectColorView.Height \ 2) - 5, 10, 10)
            Using br As New SolidBrush(Common.getColorFromLavel(Color.White, Me.colorTable.Item(index).G))
                gr.FillRectangle(br, rect)
            End Using
        Else
            Using br As New SolidBrush(Me.colorTable.Item(index))
                gr.FillRectangle(br, 0, 0, Me.UserEffectColorView.Width, Me.UserEffectColorView.Height)
            End Using

            If Me.fUseAnother = True Then
                ' A centered 10x10 square: on a 100x60 panel it spans x 45-54 and y 25-34.
                Dim rect As New Rectangle((Me.UserEffectColorView.Width \ 2) - 5, (Me.UserEffectColorView.Height \ 2) - 5, 10, 10)
                Using br As New SolidBrush(Common.getAnotherColor(Me.anotherType, Me.anotherTable.Item(index)))
                    gr.FillRectangle(br, rect)
                End Using
            End If
        End If
    End Sub

    Private Sub ChoiseUserColorComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChoiseUserColorComboBox.SelectedIndexChanged
        Me.UserEffectColorView.Refresh()
    End Sub

    Public Function getChoiseIndex() As Integer
        Return Me.ChoiseUserColorComboBox.SelectedIndex
    End Function
End Class
