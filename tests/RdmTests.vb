Imports System.Text

' RDM, the RDM tab (RdmControl): the devices searched over the controller and their T/U addresses
' saved, the RDM schedule checked against the scenes playing on its days, a schedule command's start
' typed in its window (RdmEventTimeLineSetting), the device list as CSV.
Public Class RdmTests
    Inherits ControllerTestBase

    ' Raises a control's Click the way Windows Forms does (the RDM panel need not be on screen).
    Private Shared Sub Press(main As MainForm, button As String)
        ' Raise calls the protected OnClick through reflection, so the button's Click handlers run
        ' as for a user's click without the button being on screen. An exception thrown by a
        ' handler comes out as itself, because Raise unwraps the TargetInvocationException.
        Raise(Member(main, button), "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Flattens a control tree depth first, each control followed by its own children, so a search
    ''' such as the CSV test's finds a control nested at any depth inside a dialog's panels.
    ''' </summary>
    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub RdmSearchFindsTheDevicesAndSavedTuAddressIsReadBack(lan As Boolean)
        Using main = Connected(lan)
            Dim seen = Job(main, "RdmSearchBackgroundWorker", Sub() Press(main, "RdmSearchButton"))
            Assert.Contains("RDM検索通信が完了しました。", seen.Last())
            ' The labels are compared with their trailing spaces, padded to ten characters as the
            ' list holds them. The first list gets both devices and the second none.
            Assert.Equal({"LED 1     ", "LED 2     "}, main.RdmDeviceList(0).Select(Function(d) d.DeviceLabel).ToArray())
            Assert.Empty(main.RdmDeviceList(1))

            ' The device object is kept so that the later NotSame shows the entry was replaced by
            ' what the controller sent back, not just left as the object edited here.
            Dim before = main.RdmDeviceList(0)(1)
            before.InTuAddress = 7
            seen = Job(main, "RdmSaveTuBackgroundWorker", Sub() Press(main, "RdmSaveButton"))

            Assert.Contains("RDMデバイス情報送信が完了しました。", seen.Last())
            ' The record the controller keeps (T/U address at bytes 36-37) is what the save read back.
            Assert.Equal(New Byte() {0, 7}, Stored("RDM_0.bin").Skip(42 + 36).Take(2).ToArray())
            Assert.NotSame(before, main.RdmDeviceList(0)(1))
            Assert.Equal(7, CInt(main.RdmDeviceList(0)(1).InTuAddress))
        End Using
    End Sub

    <Fact>
    Public Sub RdmScheduleIsCheckedAgainstTheScenesPlayingOnItsDays()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            Dim rdm As RdmControl = Member(main, "RdmControl")
            ec.addNewEventTimeLine()
            ec.addNewEventTimeLine()
            ' Schedule: Mondays. Scene 0: Mondays; scene 1: Tuesdays; scene 2: 20 Dec to 10 Jan, any day.
            rdm.eventTimeLineList(0).week(0) = True
            ' Index 0 of week is the schedule's Monday and index 1 is scene 1's Tuesday.
            ec.eventTimeLineList(0).week(0) = True
            ec.eventTimeLineList(1).week(1) = True
            With ec.eventTimeLineList(2)
                ' Month and day are zero-based, so 11/19 is 20 December and 0/9 is 10 January. The
                ' range wraps the year end. It spans 22 days, so it holds a Monday in any year.
                .fUseCalender = True
                .startMonth = 11 : .startDay = 19 : .endMonth = 0 : .endDay = 9
            End With

            ' The expected {0, 2} holds scene 0 through its weekday and scene 2 through its date
            ' range, and leaves out scene 1, which plays only on Tuesdays.
            Assert.Equal({0, 2}, CType(CallPrivate(main, "getPlaySceneList", rdm.eventTimeLineList(0)), List(Of Integer)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub RdmScheduleStartTimeTypedMovesTheCommandAndAnEmptiedStartIsRefused()
        Using main = LoadedMain()
            Dim schedules As RdmControl = Member(main, "RdmControl")
            Dim schedule = schedules.eventTimeLineList(0)
            Dim command As New RdmEventObject(0, 100, "", 0)
            schedule.eventObjectList.Add(command)
            Using window As New RdmEventTimeLineSetting(main, schedules, schedule)
                window.Show()
                ' As a click on the command in the window's timeline does.
                window.setObjectProperty(command, 0)
                Dim grid As DataGridView = Member(Member(window, "EventObjectPropertyControl"), "DataGridView")
                ' Type edits column 1 of the START_TIME row and commits it with Enter through
                ' ProcessDialogKey, so the grid's own commit path runs.
                Type(grid, RdmEventObjectPropertyControl.CELLS.START_TIME, "5")
                ' The typed value counts in steps of time_punc: with a time_punc of 100, "5" would
                ' give a StartTime of 500.
                Assert.Equal(5 * window.time_punc, command.StartTime)
                Dim shown = grid(1, RdmEventObjectPropertyControl.CELLS.START_TIME).Value
                ' An emptied start opens no dialog (the list of answered dialogs is empty). The
                ' assertion below then checks that the command and the cell both keep what "5"
                ' gave them.
                Assert.Empty(AnswerDialogs(Sub() Type(grid, RdmEventObjectPropertyControl.CELLS.START_TIME, "")))
                Assert.Equal({CStr(5 * window.time_punc), shown}, {CStr(command.StartTime), grid(1, RdmEventObjectPropertyControl.CELLS.START_TIME).Value})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RdmSaveCsvButton_WritesGridColumnsAndRows()
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        Using main = LoadedMain()
            ' The comma in this label checks quoting: the expected row has it as "Wash,W 2".
            main.RdmDeviceList(0).Add(New RdmDeviceObject With {.UID = {0, 1, 2, 3, 4, 5}, .DeviceLabel = "Wash,W 2", .DmxStartAddress = 1, .DmxFootprint = 3})
            main.RdmDeviceList(0).Add(New RdmDeviceObject With {.UID = {0, 1, 2, 3, 4, 6}, .DeviceLabel = "Lamp B", .DmxStartAddress = 4, .DmxFootprint = 3})
            DirectCast(Member(main, "RdmControl"), RdmControl).createRdmDataGridView()
            Dim button As Control = Member(main, "RdmSaveCsvButton")
            ' Mono's file dialog would otherwise reopen a folder from an earlier test, which may
            ' be deleted, and hang.
            ForgetFileDialogFolder()

            AnswerWindows(Of Form)(
                Sub() Raise(button, "OnClick", EventArgs.Empty),
                Sub(f)
                    ' In Mono's file dialog the only editable (DropDown) combo box takes the file
                    ' name. Pressing the AcceptButton saves to that path.
                    AllControls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                    DirectCast(f.AcceptButton, Button).PerformClick()
                End Sub)
        End Using

        ' The file is read as Shift JIS, the encoding of the expected header's Japanese and
        ' half-width katakana titles.
        Dim lines = File.ReadAllLines(path, Encoding.GetEncoding("shift_jis"))
        File.Delete(path)
        ' Rows are numbered from 1. The six UID bytes appear as twelve hex digits, and the T/U
        ' address and the two monitor columns show as 0, 接続 and OFF.
        Assert.Equal({"No.,UID,器具名称,DMXｽﾀｰﾄｱﾄﾞﾚｽ,使用ch数,入力T/Uｱﾄﾞﾚｽ,接続監視,入力T/U監視",
                      "1,000102030405,""Wash,W 2"",1,3,0,接続,OFF",
                      "2,000102030406,""Lamp B"",4,3,0,接続,OFF"}, lines)
    End Sub

End Class
