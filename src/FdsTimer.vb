''' <summary>
''' Playback timer. Elapsed is raised on a thread-pool thread, so a handler that touches controls
''' has to Invoke back to the UI thread.
''' </summary>
Public Class FdsTimer
    Public Event Elapsed()
    Private WithEvents timer As System.Timers.Timer

    ''' <summary>
    ''' autoReset True raises Elapsed every intervalMs until _Stop; False raises it once per Start.
    ''' </summary>
    Public Sub New(ByVal intervalMs As Double, ByVal autoReset As Boolean)
        timer = New System.Timers.Timer(intervalMs)
        timer.AutoReset = autoReset
    End Sub

    Public Sub Start()
        timer.Start()
    End Sub

    Public Sub _Stop()
        timer.Stop()
    End Sub

    Private Sub timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timer.Elapsed
        RaiseEvent Elapsed()
    End Sub
End Class
