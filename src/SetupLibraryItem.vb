''' <summary>
''' An item control that re-raises mouse down, double click, move and up as its own events, whether
''' they hit the item itself, its icon or either label. This lets a container attach one handler per
''' event instead of wiring every child control. The sender passed on is the control that was
''' actually hit, not necessarily this item.
''' </summary>
Public Class SetupLibraryItem

#Region "Declare"

    ''' <summary>
    ''' These events declare e as EventArgs, so handlers must cast it to MouseEventArgs to read the
    ''' button or location.
    ''' </summary>
    Public Event ctrlMouseDown(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ctrlMouseDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ctrlMouseMove(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ctrlMouseUp(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Main"

#Region "Initialize"

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

#End Region

#Region "Event"

    ''' <summary>
    ''' The location in e is relative to the sender, which may be a child control, so listeners must
    ''' convert it to get item or container coordinates.
    ''' </summary>
    Private Sub Ctrl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown, ItemIcon.MouseDown, nameLabel.MouseDown, channelLabel.MouseDown

        RaiseEvent ctrlMouseDown(sender, e)

    End Sub

    Private Sub Ctrl_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDoubleClick, ItemIcon.MouseDoubleClick, nameLabel.DoubleClick, channelLabel.DoubleClick

        RaiseEvent ctrlMouseDoubleClick(sender, e)

    End Sub

    Private Sub Ctrl_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove, ItemIcon.MouseMove, nameLabel.MouseMove, channelLabel.MouseMove

        RaiseEvent ctrlMouseMove(sender, e)

    End Sub

    Private Sub Ctrl_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp, ItemIcon.MouseUp, nameLabel.MouseUp, channelLabel.MouseUp

        RaiseEvent ctrlMouseUp(sender, e)

    End Sub

#End Region

#End Region

End Class
