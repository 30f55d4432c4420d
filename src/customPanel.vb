''' <summary>
''' Panel that paints itself with double buffering, does all painting in WM_PAINT to reduce flicker,
''' and uses standard double-click handling.
''' </summary>
Public Class customPanel
    Inherits Panel

    Public Sub New()
        '描画が走るたびに発生
        Me.SetStyle(ControlStyles.UserPaint, True)
        '再描画が発生するたびにチラつきを抑える
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        'ダブルバッファを明示的にオンにする
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.StandardDoubleClick, True)
    End Sub
End Class
