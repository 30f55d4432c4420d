' Issue 5: the members of MainForm, the timelines and the colour palette that the code called and no
' file held, through the program's own windows.
Public Class Issue5Tests

    ''' <summary>
    ''' Like AnswerDialogs, but each modal dialog is first handed to handle; when it returns False
    ''' the dialog is answered with OK and its texts are kept. handle is not re-entered while it runs.
    ''' </summary>
    Private Shared Function Dialogs(action As Action, handle As Func(Of Form, Boolean)) As List(Of String)
        Dim seen As New List(Of String)
        Dim busy As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.DialogResult = DialogResult.None AndAlso Not busy.Contains(f) Then
                                           busy.Add(f)
                                           If Not handle(f) Then
                                               seen.Add(f.Text & " " & String.Join(" ", Texts(f)))
                                               f.DialogResult = DialogResult.OK
                                           End If
                                           busy.Remove(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return seen
    End Function

    Private Shared Function Time(s As String) As Integer
        Return Common.timeCodeStringToInteger(s, 10)
    End Function

    <Fact>
    Public Sub ConvertForAnOlderControllerIsRefusedWithTheReason()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            ec.dayAcrossMode = Def.DayAcrossMode.EIGHT
            main.filePath = "C:\root\proj\a.prj"

            ' The function menu's Convert, with v2.2.4 (the list's last entry) picked.
            Dim seen = Dialogs(Sub() CallPrivate(main, "ToolStripMenuItem_Function_Convert_Click", Nothing, EventArgs.Empty),
                               Function(f)
                                   If TypeOf f IsNot SelectLediocVersionWindow Then Return False
                                   CType(f.Controls.Find("LediocVersionComboBox", True)(0), ComboBox).SelectedIndex = 3
                                   f.DialogResult = DialogResult.OK
                                   Return True
                               End Function)

            Assert.Equal(0, main.convertTargetLediocVersion)
            Assert.Contains(seen, Function(s) s.Contains("続行不可") AndAlso s.Contains("08:00") AndAlso s.Contains("コンバート処理を続行出来ません"))
            Assert.Contains("コンバートに失敗しました", seen.Last())

            ' v5.3.0 takes the 08:00 base and everything else in this project.
            main.convertTargetLediocVersion = Def.LediocVersions.V_5_2_0
            Assert.Equal("", CallPrivate(main, "checkProjectForTargetLediocVersion"))
        End Using
    End Sub

    Private Shared Function ChangeBaseTo0000(ec As EventControl) As List(Of String)
        Dim clicked = False
        Return Dialogs(Sub() CallPrivate(ec, "DayAcrossSettingButton_Click", Nothing, EventArgs.Empty),
                       Function(f)
                           If TypeOf f IsNot DayAcrossSettingWindow Then Return False
                           If clicked Then
                               f.DialogResult = DialogResult.Cancel
                           Else
                               clicked = True
                               CType(f.Controls.Find("DayAcrossSettingRadioButton_0", True)(0), RadioButton).Checked = True
                               ' Posted, so the refusal dialog that OK opens is answered by later ticks.
                               f.BeginInvoke(New Action(AddressOf CType(f.Controls.Find("okButton", True)(0), Button).PerformClick))
                           End If
                           Return True
                       End Function)
    End Function

    <Fact>
    Public Sub SceneAcrossTheNewDayEndStopsTheBaseTimeChange()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            ec.dayAcrossMode = Def.DayAcrossMode.EIGHT
            Dim scene = ec.eventTimeLineList(0)
            ' Shown 23:00 to 01:00; with the 00:00 base it would run past 24:00.
            Assert.Equal(0, scene.addEventObject(New EventObject(Time("15:00:00.0"), Time("17:00:00.0"), "NEW PATTERN", 0), False))

            Dim seen = ChangeBaseTo0000(ec)

            Assert.Contains(seen, Function(s) s.Contains("シーン[" & scene.myTitle & "]") AndAlso s.Contains("23:59:59.9～00:00:00.0") AndAlso s.Contains("上記原因により"))
            Assert.Equal(Def.DayAcrossMode.EIGHT, CType(ec.dayAcrossMode, Def.DayAcrossMode))
            Assert.Equal(Time("15:00:00.0"), scene.eventObjectList(0).StartTime)
        End Using
    End Sub

    <Fact>
    Public Sub SceneEndingAtTheNewDayEndLetsTheBaseTimeChange()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            ec.dayAcrossMode = Def.DayAcrossMode.EIGHT
            Dim scene = ec.eventTimeLineList(0)
            Assert.Equal(0, scene.addEventObject(New EventObject(Time("13:00:00.0"), Time("16:00:00.0"), "NEW PATTERN", 0), False))

            Dim seen = ChangeBaseTo0000(ec)

            Assert.DoesNotContain(seen, Function(s) s.Contains("上記原因により"))
            Assert.Equal(Def.DayAcrossMode.ZERO, CType(ec.dayAcrossMode, Def.DayAcrossMode))
            Assert.Equal(Time("21:00:00.0"), scene.eventObjectList(0).StartTime)
        End Using
    End Sub

    <Fact>
    Public Sub TypedColourPutsThePaletteCursorOnThatColour()
        Using main = LoadedMain()
            Dim pw = main.paletteWindow
            Dim center As New Point(pw.PALETTE_HALF_WIDTH, pw.PALETTE_HALF_HEIGHT)
            Assert.Equal(center, pw.cursorPoint)

            ' White to blue by the numbers: red 0, then green 0.
            CType(pw.Controls.Find("redUpDown", True)(0), NumericUpDown).Value = 0
            CType(pw.Controls.Find("greenUpDown", True)(0), NumericUpDown).Value = 0

            Dim panel = pw.Controls.Find("pallette", True)(0)
            Using bmp As New Bitmap(pw.paletteImage, panel.Width, panel.Height)
                Dim px = bmp.GetPixel(pw.cursorPoint.X, pw.cursorPoint.Y)
                Assert.True(px.B > 230 AndAlso px.R < 25 AndAlso px.G < 25, px.ToString())
            End Using
            Assert.True(pw.cursorPoint.X < center.X)
        End Using
    End Sub

    <Fact>
    Public Sub SimulationOnAControllerBelow430IsRefusedOver255Groups()
        Using main = LoadedMain()
            main.connectLediocVersionStr = "4.2.0"
            While main.groupList.Count <= 255
                main.groupList.Add(New groupObject())
            End While

            Dim result As Boolean = True
            Dim seen = AnswerDialogs(Sub() result = main.checkPossibleRunSimulate(420))

            Assert.False(result)
            Assert.Contains(seen, Function(s) s.Contains("4.2.0") AndAlso s.Contains("255"))
            Assert.True(main.checkPossibleRunSimulate(430))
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
            ec.eventTimeLineList(0).week(0) = True
            ec.eventTimeLineList(1).week(1) = True
            With ec.eventTimeLineList(2)
                .fUseCalender = True
                .startMonth = 11 : .startDay = 19 : .endMonth = 0 : .endDay = 9
            End With

            Assert.Equal({0, 2}, CType(CallPrivate(main, "getPlaySceneList", rdm.eventTimeLineList(0)), List(Of Integer)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SceneRowsLaidOutToTheCanvasPaintTheirGraph()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            ec.addNewEventTimeLine()
            ec.eventTimeLineList(1).addEventObject(New EventObject(0, Time("00:01:00.0"), "NEW PATTERN", 0), False)

            ec.refreshView(True)

            Dim canvas As Control = Member(ec, "eventTimeLineCanvas")
            For Each row In ec.eventTimeLineList
                Assert.Equal(canvas.Width, row.Width)
                Dim graph As Control = Member(row, "eventTimeLineGraphObject")
                Assert.True(row.ClientRectangle.IntersectsWith(graph.Bounds), graph.Bounds.ToString())
                Using bmp As New Bitmap(row.Width, row.Height)
                    row.DrawToBitmap(bmp, row.ClientRectangle)
                End Using
            Next
        End Using
    End Sub

End Class
