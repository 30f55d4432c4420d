''' <summary>
''' 選択オブジェクトの開始時間設定 (パターン、シーン、RDMスケジュール)。
''' 時、分、秒、フレームで開始時間を入力する。時間の単位は setTimePunc で渡す 1 秒あたりの刻み数。
''' 呼び出し順は setTimePunc、(setDayAcrossEightMode)、setTimeCode、setObjectLength。
''' </summary>
Public Class ObjectStartTimeSettingWindow

    ''' <summary>
    ''' Tick count per second, left at 10 until setTimePunc replaces it; every conversion below
    ''' divides by it, so it must be set before setTimeCode.
    ''' </summary>
    Private timePunc As Integer = 10
    Private objectLength As Integer
    Private fDayAcrossEight As Boolean

    Public Sub setTimePunc(ByVal punc As Integer)
        timePunc = punc
        ' With 30 ticks per second, frames run 0 to 29, because a full count of ticks carries over
        ' into the seconds field.
        frameNumericUpDown.Maximum = punc - 1
    End Sub

    ''' <summary>
    ''' 基点時間 8:00 モードでは、表示は内部時間 + 8 時間 (24 時間で折り返す)。
    ''' </summary>
    Public Sub setDayAcrossEightMode(ByVal flag As Boolean)
        fDayAcrossEight = flag
    End Sub

    Public Sub setTimeCode(ByVal timeCode As Integer)
        If fDayAcrossEight Then
            ' Adding 8 hours and wrapping at 24 hours turns internal 17:00 into a displayed 01:00.
            timeCode = (timeCode + 8 * 3600 * timePunc) Mod (24 * 3600 * timePunc)
        End If
        ' With timePunc 10, timeCode 37235 splits into 1 hour, 2 minutes, 3 seconds and frame 5.
        hourNumericUpDown.Value = timeCode \ (3600 * timePunc)
        minuteNumericUpDown.Value = (timeCode \ (60 * timePunc)) Mod 60
        secondNumericUpDown.Value = (timeCode \ timePunc) Mod 60
        frameNumericUpDown.Value = timeCode Mod timePunc
    End Sub

    ''' <summary>
    ''' 移動するオブジェクト (範囲選択なら全体) の長さ。開始時間 + 長さがタイムラインの終わり
    ''' (23:59:59 の最後の刻み) を超える入力は受け付けない。
    ''' </summary>
    Public Sub setObjectLength(ByVal length As Integer)
        objectLength = length
        lengthValueLabel.Text = Common.timeCodeIntegerToString(length, timePunc, "H:m:s:f", False)
    End Sub

    ''' <summary>
    ''' 入力された開始時間 (内部時間)。
    ''' </summary>
    Public Function getTimeCode() As Integer
        Dim timeCode As Integer = ((CInt(hourNumericUpDown.Value) * 60 + CInt(minuteNumericUpDown.Value)) * 60 + CInt(secondNumericUpDown.Value)) * timePunc + CInt(frameNumericUpDown.Value)
        If fDayAcrossEight Then
            ' Adding 16 hours undoes the display shift of 8 hours modulo 24 hours, so a displayed
            ' 01:00 goes back to internal 17:00.
            timeCode = (timeCode + 16 * 3600 * timePunc) Mod (24 * 3600 * timePunc)
        End If
        Return timeCode
    End Function

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        If getTimeCode() + objectLength > 24 * 3600 * timePunc - 1 Then
            ' The dialog stays open so the time can be corrected.
            Common.showOkDialog("", "指定された時間は配置可能な時間ではありません。")
            Exit Sub
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
