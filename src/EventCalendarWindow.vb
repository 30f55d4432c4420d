''' <summary>
''' シーン > カレンダー。選んだ日にどのシーンが再生されるかを表示する。
''' 時間指定のないカレンダーシーン (EventControl.findNormalEventId) と、時間指定シーン
''' (EventControl.findTimeEventList、開始時刻順) を並べる。
''' </summary>
Public Class EventCalendarWindow

    ''' <summary>
    ''' 呼び出し側は EventControl.time_punc が 30 なら g_1sec、それ以外は o_100msec を渡す。
    ''' </summary>
    Public Enum TIMESCENE_TYPE
        g_1sec = 0
        o_100msec
    End Enum

    ''' <summary>
    ''' In the code shown, this is only read in setMain, to check SetupWindow.isUseAreaSetting.
    ''' </summary>
    Private main As MainForm
    Private base As EventControl

    ''' <summary>
    ''' エリア分割が無効なら全シーンが全エリアに該当するので、エリアの選択はできない。
    ''' timeSceneType と dayAcrossMode は表示に影響しない。
    ''' </summary>
    Public Sub setMain(ByVal _main As MainForm, ByVal timeSceneType As TIMESCENE_TYPE, ByVal dayAcrossMode As Integer)
        main = _main
        ' Changing the index raises SelectedIndexChanged, but updateSceneList returns at once
        ' while base is still Nothing. If setBase ran first, this change rebuilds the list again.
        areaComboBox.SelectedIndex = 0
        areaComboBox.Enabled = main.SetupWindow.isUseAreaSetting
    End Sub

    Public Sub setBase(ByVal _base As EventControl)
        base = _base
        updateSceneList()
    End Sub

    Private Sub updateSceneList()
        If base Is Nothing Then Return
        ' The combo index is passed to EventControl as the area number, so the first entry is area
        ' 0.
        Dim area As Integer = areaComboBox.SelectedIndex
        ' .Date drops the time of day, so only the calendar day is looked up. When a range is
        ' selected, only its first day is shown.
        Dim day As Date = sceneCalendar.SelectionStart.Date
        sceneListBox.Items.Clear()

        Dim normalIndex As Integer = base.findNormalEventId(area, day)
        ' A negative index means no untimed scene applies, and then no row is added.
        If normalIndex >= 0 Then
            sceneListBox.Items.Add("時間指定なし  " & base.eventTimeLineList(normalIndex).myTitle)
        End If
        ' 終了は開始 + 長さ。24 時を超える場合はそのまま 24 以上の時で表示する。
        For Each index As Integer In base.findTimeEventList(area, day)
            With base.eventTimeLineList(index)
                Dim startMin As Integer = .startTimeHour * 60 + .startTimeMin
                ' The end fields hold a duration added to the start. A start of 22:30 plus 3:00
                ' gives 1530 minutes, shown as 25:30.
                Dim endMin As Integer = startMin + .endTimeHour * 60 + .endTimeMin
                sceneListBox.Items.Add(String.Format("{0:00}:{1:00}～{2:00}:{3:00}  {4}", startMin \ 60, startMin Mod 60, endMin \ 60, endMin Mod 60, .myTitle))
            End With
        Next
    End Sub

    Private Sub sceneCalendar_DateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles sceneCalendar.DateChanged
        updateSceneList()
    End Sub

    Private Sub areaComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles areaComboBox.SelectedIndexChanged
        updateSceneList()
    End Sub

End Class
