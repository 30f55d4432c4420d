''' <summary>
''' Provides the playback control strip for a simulation, with play, fast-play, return-to-start, A
''' and B toggle buttons, a time code box and loop controls. Each button action is re-raised as a
''' public event so the hosting code does the actual playback, while the panel swaps button images
''' between play/fast-play and stop and tracks a 0/1 state per button. Play and fast-play lock each
''' other out: starting one disables the other until it returns to state 0. The A and B buttons are
''' drawn by hand in their Paint handlers. The time code text is set through updateTimeCode, either
''' directly or through the updateTimeCodeDeg delegate.
''' </summary>
Public Class SimulationControlPanel

    ''' <summary>
    ''' 0 means the play image is showing (idle) and 1 means the stop image is showing; both
    ''' fast-play methods keep fastPlayButtonState to the same 0/1 rule.
    ''' </summary>
    Public playButtonState As Integer
    Public fastPlayButtonState As Integer

    Public Delegate Sub updateTimeCodeDelegate(time As Integer, punc As Integer)

    ''' <summary>
    ''' Wraps updateTimeCode for callers that need a delegate instance rather than a direct method
    ''' call.
    ''' </summary>
    Public updateTimeCodeDeg = New updateTimeCodeDelegate(AddressOf Me.updateTimeCode)

    Private playMagnification As Double

    ''' <summary>
    ''' Font for the letters drawn on the custom-painted A and B buttons, created once in the
    ''' constructor.
    ''' </summary>
    Private ft As Font

    Public Sub New()

        ' この呼び出しはデザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        playButtonState = 0
        playMagnification = 1

        ft = New Font("MS UI Gothic", 9)

    End Sub

    Public Event playButtonClick(sender As Object, e As EventArgs)
    Public Event fastPlayButtonClick(sender As Object, e As EventArgs)
    Public Event aButtonClick(sender As Object, e As EventArgs)
    Public Event bButtonClick(sender As Object, e As EventArgs)
    Public Event toStartButtonClick(sender As Object, e As EventArgs)

    Private Sub playButton_Click(sender As Object, e As EventArgs) Handles playButton.Click

        ' The event is raised before the image toggles, so a handler that calls getPlayButtonState
        ' still sees the state from before the click.
        RaiseEvent playButtonClick(sender, e)

        ' playButtonの画像を変更する
        changePlayButtonImage()

        ' After the toggle, fast-play is enabled only when play is back at 0; for example,
        ' starting play sets the state to 1, which disables fast-play until play is stopped.
        changeFastPlayButtonEnabled(playButtonState = 0)

    End Sub

    Private Sub fastPlayButton_Click(sender As Object, e As EventArgs) Handles fastPlayButton.Click

        RaiseEvent fastPlayButtonClick(sender, e)

        ' fastPlayButtonの画像を変更する
        changeFastPlayButtonImage()

        ' Same lockout in reverse: while fast-play is at state 1, the play button stays disabled.
        changePlayButtonEnabled(fastPlayButtonState = 0)

    End Sub

    ' PlayButtonのEnableを変更する
    Public Sub changePlayButtonEnabled(flag As Boolean)

        playButton.Enabled = flag

    End Sub

    ' ファストPlayButtonのEnableを変更する
    Public Sub changeFastPlayButtonEnabled(flag As Boolean)

        fastPlayButton.Enabled = flag

    End Sub

    Public Sub changePlayButtonImage()

        ' Flips between the two images on each call; Image.FromFile throws if the image file is
        ' missing from the executable's folder.
        If playButtonState = 0 Then

            playButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "stop.jpg"))
            playButtonState = 1

        Else

            playButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "play.jpg"))
            playButtonState = 0

        End If


    End Sub

    ''' <summary>
    ''' Sets the state explicitly, so host code can sync the button with playback that stopped or
    ''' started elsewhere; any nonzero state counts as 1.
    ''' </summary>
    Public Sub changePlayButtonImage(state As Integer)

        If state = 0 Then
            playButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "play.jpg"))
            playButtonState = 0
        Else
            playButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "stop.jpg"))
            playButtonState = 1
        End If


    End Sub

    Public Sub changeFastPlayButtonImage()

        If fastPlayButtonState = 0 Then

            fastPlayButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "stop.jpg"))
            fastPlayButtonState = 1

        Else

            fastPlayButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "fastplay.jpg"))
            fastPlayButtonState = 0

        End If

    End Sub

    ''' <summary>
    ''' Explicit-state form of the fast-play toggle; any nonzero value selects the stop image and
    ''' state 1.
    ''' </summary>
    Public Sub changeFastPlayButtonImage(state As Integer)

        If state = 0 Then
            fastPlayButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "fastplay.jpg"))
            fastPlayButtonState = 0
        Else
            fastPlayButton.Image = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "stop.jpg"))
            fastPlayButtonState = 1
        End If


    End Sub

    Public Sub updateTimeCode(time As Integer, punc As Integer)

        ' Formats time with punc using the "H:m:s:f" pattern, and passes a flag that is True only
        ' when punc equals 30.
        timeCodeTextBox.Text = Common.timeCodeIntegerToString(time, punc, "H:m:s:f", punc = 30)

    End Sub

    Public Function getPlayButtonState() As Integer
        Return playButtonState
    End Function

    Public Function getFastPlayButtonState() As Integer
        Return fastPlayButtonState
    End Function

    Public Function getAbuttonStatus() As Boolean

        Return aButton.Checked

    End Function

    Public Function getBbuttonStatus() As Boolean

        Return bButton.Checked

    End Function

    ''' <summary>
    ''' Fires on every Checked change, including changes made in code, not only on user clicks.
    ''' </summary>
    Private Sub aButton_CheckedChanged(sender As Object, e As EventArgs) Handles aButton.CheckedChanged

        RaiseEvent aButtonClick(sender, e)

    End Sub

    Private Sub bButton_CheckedChanged(sender As Object, e As EventArgs) Handles bButton.CheckedChanged
        RaiseEvent bButtonClick(sender, e)
    End Sub

    Private Sub toStartButton_Click(sender As Object, e As EventArgs) Handles toStartButton.Click
        RaiseEvent toStartButtonClick(sender, e)
    End Sub

    ''' <summary>
    ''' Owner-draws the A button so checked and unchecked states look like pressed and raised keys.
    ''' </summary>
    Private Sub aButton_Paint(sender As Object, e As PaintEventArgs) Handles aButton.Paint

        Dim g As Graphics = e.Graphics

        Dim sb As SolidBrush
        ' The checked state is read at paint time, so a repaint after CheckedChanged is what
        ' updates the look.
        If getAbuttonStatus() Then
            'チェックボックスがオンの時

            'チェックボタンの背景（灰色）
            g.FillRectangle(New SolidBrush(Color.FromArgb(&HE6, &HE6, &HE6)), g.VisibleClipBounds)

            'チェックボタンの枠
            Dim lgb As New System.Drawing.Drawing2D.LinearGradientBrush( _
               New Rectangle(0, 0, aButton.Width, 15), _
               Color.FromArgb(&HB4, &HB4, &HB4), _
               Color.FromArgb(&HE6, &HE6, &HE6), _
               System.Drawing.Drawing2D.LinearGradientMode.Vertical)  'グラデーション方向はy軸方向
            ' Only the top 15 pixels get the vertical gradient from darker to lighter gray, giving
            ' a pressed-in shadow at the upper edge.
            g.FillRectangle(lgb, New Rectangle(0, 0, aButton.Width, 15))
            ' The border uses Width-1 and Height-1 because DrawRectangle extends one pixel past
            ' the given size, and the full size would be clipped on the right and bottom.
            g.DrawRectangle(Pens.Black, 0, 0, aButton.Width - 1, aButton.Height - 1)

            ' When checked, the letter sits one pixel lower and further right than when unchecked
            ' (offset 6 instead of 7); for a 30x20 button that puts it at (9,4) instead of (8,3).
            g.DrawString("A", ft, Brushes.Black, (aButton.Width >> 1) - 6, (aButton.Height >> 1) - 6)
        Else
            'チェックボックスがオフの時
            'チェックボタンを白くして離す
            sb = New SolidBrush(Color.FromArgb(255, 255, 255))
            g.FillRectangle(sb, 0, 0, aButton.Width, aButton.Height)

            'チェックボタンの枠
            g.DrawRectangle(Pens.Black, 0, 0, aButton.Width - 1, aButton.Height - 1)

            ' The unchecked offset of 7 pairs with the checked offset of 6, so the letter moves by
            ' one pixel when the button is pressed.
            g.DrawString("A", ft, Brushes.Black, (aButton.Width >> 1) - 7, (aButton.Height >> 1) - 7)
        End If


        Return

    End Sub

    Private Sub bButton_Paint(sender As Object, e As PaintEventArgs) Handles bButton.Paint

        Dim g As Graphics = e.Graphics

        Dim sb As SolidBrush
        ' Mirrors aButton_Paint for the B button, with the same gradient, border and one-pixel
        ' letter shift.
        If getBbuttonStatus() Then
            'チェックボックスがオンの時

            'チェックボタンの背景（灰色）
            g.FillRectangle(New SolidBrush(Color.FromArgb(&HE6, &HE6, &HE6)), g.VisibleClipBounds)

            'チェックボタンの枠
            Dim lgb As New System.Drawing.Drawing2D.LinearGradientBrush( _
               New Rectangle(0, 0, aButton.Width, 15), _
               Color.FromArgb(&HB4, &HB4, &HB4), _
               Color.FromArgb(&HE6, &HE6, &HE6), _
               System.Drawing.Drawing2D.LinearGradientMode.Vertical)  'グラデーション方向はy軸方向
            g.FillRectangle(lgb, New Rectangle(0, 0, aButton.Width, 15))
            g.DrawRectangle(Pens.Black, 0, 0, bButton.Width - 1, bButton.Height - 1)
            g.DrawString("B", ft, Brushes.Black, (bButton.Width >> 1) - 6, (bButton.Height >> 1) - 6)
        Else
            'チェックボックスがオフの時
            'チェックボタンを白くして離す
            sb = New SolidBrush(Color.FromArgb(255, 255, 255))
            g.FillRectangle(sb, 0, 0, bButton.Width, bButton.Height)

            'チェックボタンの枠
            g.DrawRectangle(Pens.Black, 0, 0, bButton.Width - 1, bButton.Height - 1)

            g.DrawString("B", ft, Brushes.Black, (bButton.Width >> 1) - 7, (bButton.Height >> 1) - 7)
        End If


        Return

    End Sub

    ''' <summary>
    ''' Shows or hides the loop check box and its label together, so neither can appear without the
    ''' other.
    ''' </summary>
    Public Sub setLoopEnabled(flag)

        LoopCheckBox.Visible = flag
        LoopLabel.Visible = flag

    End Sub


End Class
