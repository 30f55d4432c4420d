''' <summary>
''' The program's dialogs and small windows (OkDialog, OkCancelDialog, LanSettingWindow, ChangeUidWindow,
''' ObjectStartTimeSettingWindow, ChangeUserEffectWindow, VersionWindow, EventCalendarWindow,
''' ReplaceUserEffectWindow, PatternViewGroupSettingWindow) and SetupWindow's area settings.
''' Each window is driven through its own controls while it is shown modally.
''' </summary>
Public Class DialogWindowTests

    ''' <summary>
    ''' Runs open; the first modal T it shows is handed to driver (queued on the form's message loop,
    ''' so dialogs that driver opens are answered too). Every other modal dialog is answered OK and
    ''' its texts returned. A T left open after driver (or its failure, rethrown) is cancelled, so
    ''' nothing hangs.
    ''' </summary>
    Private Function Drive(Of T As Form)(open As Action, driver As Action(Of T)) As List(Of String)
        ' Texts of every modal dialog other than the driven T, in the order the timer answered
        ' them.
        Dim seen As New List(Of String)
        ' started marks that the driver has been queued, and finished that it has returned or
        ' thrown; each tick reads both.
        Dim started, finished As Boolean
        Dim failure As Exception = Nothing
        ' A Forms timer ticks on the UI thread and keeps ticking inside the nested message loop
        ' that ShowDialog runs, so it sees dialogs while open() is blocked.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' OpenForms is copied to a list first, because answering a
                                   ' dialog can close it and change the collection during the
                                   ' loop.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       ' Forms not shown modally, and modal forms that already
                                       ' have a result, are skipped, so no dialog is answered
                                       ' twice.
                                       If Not f.Modal OrElse f.DialogResult <> DialogResult.None Then Continue For
                                       If TypeOf f Is T Then
                                           If Not started Then
                                               started = True
                                               ' The driver is queued with BeginInvoke, so it runs
                                               ' from the dialog's message loop after the tick
                                               ' handler has returned, and later ticks answer any
                                               ' dialog the driver's clicks open.
                                               f.BeginInvoke(Sub()
                                                                 Try
                                                                     driver(CType(f, T))
                                                                 Catch ex As Exception
                                                                     ' A failure is kept and rethrown after open()
                                                                     ' returns, so the dialog still gets closed first.
                                                                     failure = ex
                                                                 End Try
                                                                 finished = True
                                                             End Sub)
                                           ElseIf finished Then
                                               ' A T the driver left open is cancelled on a later
                                               ' tick, so ShowDialog returns and the test does not
                                               ' hang.
                                               f.DialogResult = DialogResult.Cancel
                                           End If
                                       Else
                                           ' Each answered dialog is recorded as its caption
                                           ' followed by the texts of its top-level controls,
                                           ' separated by spaces.
                                           seen.Add(f.Text & " " & String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           f.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            open()
        Finally
            ' The timer stops even if open() throws, so no tick reaches the forms of a later test.
            timer.Stop()
            timer.Dispose()
        End Try
        If failure IsNot Nothing Then Throw failure
        ' Fails when no T appeared at all, for example when open() returned without showing it.
        Assert.True(started, GetType(T).Name & " was not shown")
        Return seen
    End Function

    Private Shared Function Find(Of C As Control)(parent As Control, name As String) As C
        ' Searches all descendants and takes the first match; a missing name throws on the empty
        ' result.
        Return CType(parent.Controls.Find(name, True)(0), C)
    End Function

    Private Shared Sub Click(parent As Control, name As String)
        ' PerformClick raises the button's Click and applies the button's DialogResult, as a
        ' user's click would.
        Find(Of Button)(parent, name).PerformClick()
    End Sub

    <Fact>
    Public Sub OkDialog_ShowsTheMessageOfShowOkDialog()
        Dim shown As String = Nothing
        Dim result As DialogResult
        ' The first argument of showOkDialog becomes the caption and the second the message label.
        Drive(Of OkDialog)(Sub() result = Common.showOkDialog("エラー", "入力されたデータが不正です。"),
                           Sub(d)
                               shown = d.Text & "|" & Find(Of Label)(d, "messageLabel").Text
                               Click(d, "okButton")
                           End Sub)
        Assert.Equal("エラー|入力されたデータが不正です。", shown)
        ' The OK button's answer is what showOkDialog returns.
        Assert.Equal(DialogResult.OK, result)
    End Sub

    <Fact>
    Public Sub OkCancelDialog_CancelButtonAnswersCancel()
        Dim shown As String = Nothing
        Dim result As DialogResult
        Drive(Of OkCancelDialog)(Sub() result = Common.showOkCancelDialog("確認", "削除します。"),
                                 Sub(d)
                                     shown = d.Text & "|" & Find(Of Label)(d, "messageLabel").Text
                                     ' The cancel button is named cancel_Button, with an
                                     ' underscore.
                                     Click(d, "cancel_Button")
                                 End Sub)
        Assert.Equal("確認|削除します。", shown)
        Assert.Equal(DialogResult.Cancel, result)
    End Sub

    <Fact>
    Public Sub LanSettingWindow_RefusesMalformedAddressAndHandsBackTheTypedOne()
        Using w As New LanSettingWindow
            ' The address set before the window is shown is what its text box shows.
            w.setIpAddress("192.168.0.10")
            Dim shownAddress As String = Nothing
            Dim stayedOpen As Boolean
            Dim result As DialogResult
            Dim seen = Drive(Of LanSettingWindow)(Sub() result = w.ShowDialog(),
                                                  Sub(d)
                                                      Dim box = Find(Of TextBox)(d, "ipAddressTextBox")
                                                      shownAddress = box.Text
                                                      ' 256 is outside 0 to 255 for an octet, so OK must
                                                      ' be refused with one message.
                                                      box.Text = "192.168.0.256"
                                                      Click(d, "okButton")
                                                      ' The refusal message was shown and answered within
                                                      ' the click; the window itself must still be open
                                                      ' with no result.
                                                      stayedOpen = d.Visible AndAlso d.DialogResult = DialogResult.None
                                                      box.Text = "10.0.0.5"
                                                      Click(d, "okButton")
                                                  End Sub)
            Assert.Equal("192.168.0.10", shownAddress)
            Assert.True(stayedOpen)
            ' Only the refusal was answered; the valid address closes the window without any
            ' dialog.
            Assert.Single(seen)
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal("10.0.0.5", w.getIpAddress())
        End Using
    End Sub

    <Fact>
    Public Sub ChangeUidWindow_RefusesAUidThatIsNotTwelveHexDigits()
        Using w As New ChangeUidWindow
            w.setUidText("0102030405AB")
            Dim result As DialogResult
            Dim seen = Drive(Of ChangeUidWindow)(Sub() result = w.ShowDialog(),
                                                 Sub(d)
                                                     Dim box = Find(Of TextBox)(d, "uidTextBox")
                                                     ' X, Y and Z are not hex digits, so this
                                                     ' twelve-character UID is refused with one message.
                                                     box.Text = "01020304XYZ0"
                                                     Click(d, "okButton")
                                                     box.Text = "A1B2C3D4E5F6"
                                                     Click(d, "okButton")
                                                 End Sub)
            Assert.Single(seen)
            Assert.Equal(DialogResult.OK, result)
            ' The accepted text is handed back as typed.
            Assert.Equal("A1B2C3D4E5F6", w.getUidText())
        End Using
    End Sub

    <Fact>
    Public Sub ObjectStartTimeSettingWindow_HandsBackTheTypedTimeInEightOClockMode()
        Using w As New ObjectStartTimeSettingWindow
            ' At 10 time units per second, with the eight o'clock base on, an object of 600 units
            ' lasts 60 seconds.
            w.setTimePunc(10)
            w.setDayAcrossEightMode(True)
            w.setTimeCode(0)
            w.setObjectLength(600)
            Dim shownHour As Decimal
            Drive(Of ObjectStartTimeSettingWindow)(Sub() w.ShowDialog(),
                                                   Sub(d)
                                                       shownHour = Find(Of NumericUpDown)(d, "hourNumericUpDown").Value
                                                       Find(Of NumericUpDown)(d, "hourNumericUpDown").Value = 9
                                                       Find(Of NumericUpDown)(d, "minuteNumericUpDown").Value = 30
                                                       Find(Of NumericUpDown)(d, "frameNumericUpDown").Value = 5
                                                       Click(d, "okButton")
                                                   End Sub)
            ' 内部時間 0 は 8:00 と表示され、入力 9:30:00.5 は内部時間 1:30:00.5。
            Assert.Equal(8D, shownHour)
            Assert.Equal(DialogResult.OK, w.DialogResult)
            ' 9:30:00 minus the 8:00 base is 90 × 60 = 5400 seconds; times 10 gives 54000, and
            ' frame 5 makes 54005.
            Assert.Equal((90 * 60) * 10 + 5, w.getTimeCode())
        End Using
    End Sub

    <Fact>
    Public Sub ObjectStartTimeSettingWindow_RefusesAStartThatRunsPastTheDay()
        Using w As New ObjectStartTimeSettingWindow
            ' Without the eight o'clock base the day runs from 0:00, so a 60-second object
            ' starting at 23:59 ends at 24:00, which the window refuses with one message.
            w.setTimePunc(10)
            w.setTimeCode(0)
            w.setObjectLength(600)
            Dim seen = Drive(Of ObjectStartTimeSettingWindow)(Sub() w.ShowDialog(),
                                                              Sub(d)
                                                                  Find(Of NumericUpDown)(d, "hourNumericUpDown").Value = 23
                                                                  Find(Of NumericUpDown)(d, "minuteNumericUpDown").Value = 59
                                                                  Click(d, "okButton")
                                                              End Sub)
            Assert.Single(seen)
            ' The refusal leaves the window open, and Drive then cancels it, so the result is not
            ' OK.
            Assert.NotEqual(DialogResult.OK, w.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeUserEffectWindow_HandsBackTheChosenUserColour()
        Dim list As New List(Of Object)
        ' The combo lists the two user colours by EffectName, so picking 青 means index 1.
        For Each name In {"赤", "青"}
            list.Add(New UserSimpleColorEffectBase With {.EffectName = name})
        Next
        Using w As New ChangeUserEffectWindow
            w.setComboBoxItems(list)
            Drive(Of ChangeUserEffectWindow)(Sub() w.ShowDialog(),
                                             Sub(d)
                                                 Find(Of ComboBox)(d, "changeToUserEffectComboBox").SelectedItem = "青"
                                                 Click(d, "okButton")
                                             End Sub)
            Assert.Equal(DialogResult.OK, w.DialogResult)
            Assert.Equal(1, w.getToIndex())
        End Using
    End Sub

    <Fact>
    Public Sub AreaUniverseSettingControl_AreaSplitSavedInTheProjectReadsBackTheSame()
        Using main = LoadedMain()
            Dim setup As SetupWindow = Member(main, "SetupWindow")
            ' Area settings take effect only with this box checked.
            Find(Of CheckBox)(setup, "UseAreaSettingCheckBox").Checked = True
            ' The second area's control UnivSettingCtrl_1 is read back below as area 1, universe
            ' 1.
            Dim univ2 = Find(Of AreaUniverseSettingControl)(Find(Of AreaSettingControl)(setup, "AreaSettingControl_2"), "UnivSettingCtrl_1")
            Find(Of CheckBox)(univ2, "UnivEnableCheckBox").Checked = True
            Find(Of NumericUpDown)(univ2, "StartAddressNumericUpDown").Value = 100
            Find(Of NumericUpDown)(univ2, "EndAddressNumericUpDown").Value = 200

            ' The setup is saved to bytes, the controls are reset to other values, and the bytes
            ' are read back, so the checks pass only if readByte restores the settings.
            Dim saved = setup.toByteProject()
            Find(Of CheckBox)(univ2, "UnivEnableCheckBox").Checked = False
            Find(Of NumericUpDown)(univ2, "StartAddressNumericUpDown").Value = 1
            Find(Of NumericUpDown)(univ2, "EndAddressNumericUpDown").Value = 512
            setup.readByte(saved, 0, 26)

            ' 画面の 100～200 は 0 始まりの 99～199。
            Assert.True(Find(Of CheckBox)(univ2, "UnivEnableCheckBox").Checked)
            Assert.Equal(100D, Find(Of NumericUpDown)(univ2, "StartAddressNumericUpDown").Value)
            Assert.Equal(200D, Find(Of NumericUpDown)(univ2, "EndAddressNumericUpDown").Value)
            Assert.Equal(99, setup.getAreaStartAddress(1, 1))
            Assert.Equal(199, setup.getAreaEndAddress(1, 1))
            ' Area 0 was never enabled for this universe, so its start reads -1.
            Assert.Equal(-1, setup.getAreaStartAddress(0, 1))
        End Using
    End Sub

    <Fact>
    Public Sub VersionWindow_ShowsTheApplicationAndTheConnectedControllerVersion()
        Using main = LoadedMain()
            ' The base version string is what the version window shows for the controller.
            main.connectLediocVersionStr_base = "2.05"
            Dim shown As String = Nothing
            Drive(Of VersionWindow)(Sub() DirectCast(Member(main, "ToolStripMenuItem_Help_VersionInformation"), ToolStripMenuItem).PerformClick(),
                                    Sub(d)
                                        shown = Find(Of Label)(d, "appVersionLabel").Text & "|" & Find(Of Label)(d, "lediocVersionLabel").Text
                                        Click(d, "okButton")
                                    End Sub)
            ' The application's version label reads 5.2.1.
            Assert.Contains("5.2.1|", shown)
            Assert.EndsWith("2.05", shown)
        End Using
    End Sub

    <Fact>
    Public Sub LanSettingWindow_KeepsTheAddressOnlyAfterOk()
        Using main = LoadedMain()
            Dim menu As ToolStripMenuItem = Member(main, "ToolStripMenuItem_Communication_LanSetting")
            Drive(Of LanSettingWindow)(Sub() menu.PerformClick(),
                                       Sub(d)
                                           Find(Of TextBox)(d, "ipAddressTextBox").Text = "10.0.0.5"
                                           Click(d, "okButton")
                                       End Sub)
            Dim shown As String = Nothing
            Drive(Of LanSettingWindow)(Sub() menu.PerformClick(),
                                       Sub(d)
                                           shown = Find(Of TextBox)(d, "ipAddressTextBox").Text
                                           Find(Of TextBox)(d, "ipAddressTextBox").Text = "10.0.0.6"
                                           Click(d, "cancel_Button")
                                       End Sub)
            Assert.Equal("10.0.0.5", shown)
            ' A third opening shows that the cancel left the kept address as it was.
            Drive(Of LanSettingWindow)(Sub() menu.PerformClick(),
                                       Sub(d)
                                           shown = Find(Of TextBox)(d, "ipAddressTextBox").Text
                                           Click(d, "cancel_Button")
                                       End Sub)
            Assert.Equal("10.0.0.5", shown)
        End Using
    End Sub

    <Fact>
    Public Sub EventCalendarWindow_ListsTheTimedSceneOnItsDayOnly()
        Using main = LoadedMain()
            ' Selecting the fifth tab and pumping messages brings up the scene tab before its
            ' EventControl is used.
            DirectCast(Member(main, "MainCtrlTab"), TabControl).SelectedIndex = 4
            Application.DoEvents()
            Dim ec As EventControl = Member(main, "EventControl")
            With ec.eventTimeLineList(0)
                .myTitle = "朝"
                ' The calendar and time control are switched on so that the scene is both dated
                ' and timed.
                .fUseCalender = True
                .fUseTimeControl = True
                ' With month and day fields of 4 the scene is listed on 5 May, so these fields
                ' count from 0.
                .startMonth = 4 : .endMonth = 4
                .startDay = 4 : .endDay = 4
                .startTimeHour = 7 : .startTimeMin = 30
                ' End fields of 1:00 show as 08:30, one hour after the 7:30 start.
                .endTimeHour = 1 : .endTimeMin = 0
            End With
            Dim onDay As String() = Nothing, otherDay As String() = Nothing
            Drive(Of EventCalendarWindow)(Sub() Find(Of Button)(ec, "CalendarButton").PerformClick(),
                                          Sub(d)
                                              Dim calendar = Find(Of MonthCalendar)(d, "sceneCalendar")
                                              Dim list = Find(Of ListBox)(d, "sceneListBox")
                                              ' Setting a date refreshes the list at once, so each
                                              ' read follows its own SetDate.
                                              calendar.SetDate(New Date(2024, 5, 5))
                                              onDay = list.Items.Cast(Of String).ToArray()
                                              calendar.SetDate(New Date(2024, 5, 6))
                                              otherDay = list.Items.Cast(Of String).ToArray()
                                              Click(d, "closeButton")
                                          End Sub)
            Assert.Equal({"07:30～08:30  朝"}, onDay)
            ' The next day has no entry, because the scene covers a single day.
            Assert.Empty(otherDay)
        End Using
    End Sub

    <Fact>
    Public Sub ReplaceUserEffect_MovesThePatternsFromTheChosenUserColourToTheOther()
        Using main = LoadedMain()
            ' 既定のグループに器具はないので、グループタイプ (RGB) をここで与える。
            Dim type As Integer = 0
            ' The group's type selects userEffectList(0), where both user colours are added.
            main.groupList(0).groupType = type
            ' Each user colour carries its colour and an Another value, and replacement must copy
            ' both.
            main.userEffectList(type).Add(New UserSimpleColorEffectBase With {.EffectName = "赤", .BaseColor = Color.FromArgb(255, 0, 0), .Another = 1})
            main.userEffectList(type).Add(New UserSimpleColorEffectBase With {.EffectName = "青", .BaseColor = Color.FromArgb(0, 0, 255), .Another = 2})
            Dim effect As New UserSimpleColorEffect(0, 100) With {.UserEffectIndex = 0, .BaseColor = Color.FromArgb(255, 0, 0), .Another = 1}
            Dim chase As New ChaseEffect(200, 300)
            ' Chase slot 0 is flagged with user colour 0 (赤), so replacement must reach chase
            ' colours as well.
            chase.UserColorFlags(0) = 0
            main.programTimeLineListBase(0)(0).colorObjectList.Add(effect)
            main.programTimeLineListBase(0)(0).colorObjectList.Add(chase)

            Drive(Of ReplaceUserEffectWindow)(Sub() DirectCast(Member(main, "ToolStripMenuItem_Function_ReplaceUserEffect"), ToolStripMenuItem).PerformClick(),
                                              Sub(d)
                                                  Find(Of ComboBox)(d, "replaceBaseUserEffectComboBox").SelectedItem = "赤"
                                                  Find(Of ComboBox)(d, "replaceToUserEffectComboBox").SelectedItem = "青"
                                                  Click(d, "okButton")
                                              End Sub)
            ' The plain effect now points at 青: its index, colour and Another all follow.
            Assert.Equal(1, effect.UserEffectIndex)
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), effect.BaseColor.ToArgb())
            Assert.Equal(2, effect.Another)
            ' The chase's slot flag and its colour table entry move to 青 together.
            Assert.Equal(1, chase.UserColorFlags(0))
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), chase.ColorTable(0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub PatternViewGroupSettingButton_KeepsChosenGroups()
        Using main = LoadedMain()
            Dim button As Control = Member(main, "PatternViewGroupSettingButton")

            AnswerWindows(Of PatternViewGroupSettingWindow)(
                Sub() Raise(button, "OnClick", EventArgs.Empty),
                Sub(w)
                    ' Checking group 0's box and pressing OK must leave group 0 alone in
                    ' groupViewList.
                    DirectCast(w.Controls.Find("chkBox_0", True)(0), CheckBox).Checked = True
                    DirectCast(Member(w, "okButton"), Button).PerformClick()
                End Sub)

            Assert.Equal({0}, main.groupViewList.ToArray())
        End Using
    End Sub

End Class
