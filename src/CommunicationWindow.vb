''' <summary>
''' Window class whose FormClosing handler is attached but has an empty body.
''' </summary>
Public Class CommunicationWindow

    Private Sub CommunicationWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '@ÏX
    End Sub
End Class
