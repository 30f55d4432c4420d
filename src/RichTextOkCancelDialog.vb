''' <summary>
''' A read-only dialog centred on its parent that shows a caption and a message, which can be set
''' from any thread through setParameter; the OK button closes it with an OK result.
''' </summary>
Public Class RichTextOkCancelDialog

    Public Delegate Sub setParameterDelegate(ByVal title As String, ByVal message As String)

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.Text = ""
        StartPosition = FormStartPosition.CenterParent

        TextBox.ReadOnly = True

    End Sub

    Private Sub RichTextOkCancelDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub setParameter(ByVal title As String, ByVal message As String)

        ' Calls from a worker thread re-enter this method on the UI thread through BeginInvoke,
        ' which does not wait, so the text may not be shown yet when the caller continues.
        If InvokeRequired Then
            BeginInvoke(New setParameterDelegate(AddressOf Me.setParameter), title, message)

        Else
            ' A Nothing message leaves both the caption and the text unchanged, even when a title
            ' is given.
            If message Is Nothing Then
                Return
            End If
            Me.Text = title
            TextBox.Text = message
        End If

    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub



End Class
