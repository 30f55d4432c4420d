' EventControl, the scene tab: the day's base time (DayAcrossSettingWindow) changes only when every
' scene still fits the day, a scene loop takes in the objects put between its members after the
' sort, a timed scene inside another is left out, play from the day's last circle shows it, and the
' scene rows are laid out to the canvas and painted.
Public Class EventControlTests

    ''' <summary>
    ''' Converts a time code such as "15:00:00.0" into the integer that scene objects store, so the
    ''' tests can write times as the scene tab shows them.
    ''' </summary>
    Private Shared Function Time(s As String) As Integer
        Return Common.timeCodeStringToInteger(s, 10)
    End Function

    ''' <summary>
    ''' Clicks the day-across setting button, picks the first radio button in the setting window and
    ''' posts OK. It returns the strings HandleDialogs gathers, which the tests search for the
    ''' refusal text.
    ''' </summary>
    Private Shared Function ChangeBaseTo0000(ec As EventControl) As List(Of String)
        Dim clicked = False
        Return HandleDialogs(Sub() CallPrivate(ec, "DayAcrossSettingButton_Click", Nothing, EventArgs.Empty),
                             Function(f)
                                 ' Returning False leaves any other form, such as the refusal
                                 ' message, to HandleDialogs.
                                 If TypeOf f IsNot DayAcrossSettingWindow Then Return False
                                 ' If the setting window comes back after a refusal, it is
                                 ' cancelled so that the click can return.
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

            ' The refusal must name the scene by its title and carry the range and the closing
            ' wording that the program writes.
            Assert.Contains(seen, Function(s) s.Contains("シーン[" & scene.myTitle & "]") AndAlso s.Contains("23:59:59.9～00:00:00.0") AndAlso s.Contains("上記原因により"))
            ' After the refusal, both the mode and the stored start time are left as they were.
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
            ' Stored as 13:00 to 16:00, the object is shown as 21:00 to 24:00 under EIGHT. It ends
            ' exactly at the new day end, so the change goes through.
            Assert.Equal(0, scene.addEventObject(New EventObject(Time("13:00:00.0"), Time("16:00:00.0"), "NEW PATTERN", 0), False))

            Dim seen = ChangeBaseTo0000(ec)

            Assert.DoesNotContain(seen, Function(s) s.Contains("上記原因により"))
            Assert.Equal(Def.DayAcrossMode.ZERO, CType(ec.dayAcrossMode, Def.DayAcrossMode))
            ' Under ZERO, stored times equal shown times, so the start moves from 13:00 to 13:00 +
            ' 8 h = 21:00.
            Assert.Equal(Time("21:00:00.0"), scene.eventObjectList(0).StartTime)
        End Using
    End Sub

    <Fact>
    Public Sub SceneLoopTakesInEveryObjectPutBetweenItsMembers()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            Dim scene = ec.eventTimeLineList(0)
            ' These three become indices 0, 1 and 2 and are the loop's members.
            For Each start In {0, 300, 600}
                Assert.Equal(0, scene.addEventObject(New EventObject(start, start + 100, "NEW PATTERN", 0), False))
            Next
            scene.eventLoopList.Add(New List(Of Integer) From {0, 1, 2})
            ' Two objects in each gap, as a paste of several objects puts them.
            For Each start In {120, 200, 420, 500}
                ' These are appended straight to the list, unsorted, as indices 3 to 6. Their
                ' starts fall between the loop members' starts.
                scene.eventObjectList.Add(New EventObject(start, start + 50, "NEW PATTERN", 0))
            Next
            scene.fSort = True
            scene.sortEventObjectList()

            ' Sorted by start, the order is 0, 120, 200, 300, 420, 500, 600. A loop running from
            ' the first member to the last therefore covers all seven indices.
            Assert.Equal({0, 1, 2, 3, 4, 5, 6}, scene.eventLoopList.Single())
        End Using
    End Sub

    <Fact>
    Public Sub TimedSceneInsideAnEarlierOneOnTheSameDayIsLeftOut()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            ec.addNewEventTimeLine()
            ' On 5 May: 01:00 for two hours, and 02:00 for half an hour, inside the first.
            For Each s In {({0, 1, 2, 0}), ({1, 2, 0, 30})}
                With ec.eventTimeLineList(s(0))
                    .fUseCalender = True
                    .fUseTimeControl = True
                    ' Month 4 and day 4 are zero-based, matching the Date of 5 May checked below.
                    .startMonth = 4 : .endMonth = 4
                    .startDay = 4 : .endDay = 4
                    .startTimeHour = s(1) : .startTimeMin = 0
                    .endTimeHour = s(2) : .endTimeMin = s(3)
                End With
            Next

            ' Only scene 0 is returned, because scene 1 lies wholly inside it.
            Assert.Equal({0}, ec.findTimeEventList(0, New Date(2024, 5, 5)))
        End Using
    End Sub

    <Fact>
    Public Sub PlayFromTheLastCircleOfTheDayShowsThatCircle()
        Using main = LoadedMain()
            main.alwaysSimulate = False
            Dim ec As EventControl = Member(main, "EventControl")
            Dim scene = ec.eventTimeLineList(0)
            Assert.Equal(0, scene.addEventObject(New EventObject(0, 100, "NEW PATTERN", 0), False))
            DirectCast(Member(scene, "selectCheckBox"), CheckBox).Checked = True
            ' The counter is placed 10 before timeline_end, so play starts in the day's last
            ' circle.
            ec.simulateTotalCounter = CInt(Member(ec, "timeline_end")) - 10

            Raise(Member(Member(ec, "SimulationControlPanel"), "playButton"), "OnClick", EventArgs.Empty)

            Dim bar As ScrollBar = Member(ec, "graphScrollBar")
            ' The scroll bar at its maximum means the view moved to that last circle.
            Assert.Equal(bar.Maximum, bar.Value)
        End Using
    End Sub

    <Fact>
    Public Sub SceneRowsLaidOutToTheCanvasPaintTheirGraph()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            ec.addNewEventTimeLine()
            ' Scene 1 gets a one-minute object, so its graph has something to draw.
            ec.eventTimeLineList(1).addEventObject(New EventObject(0, Time("00:01:00.0"), "NEW PATTERN", 0), False)

            ec.refreshView(True)

            Dim canvas As Control = Member(ec, "eventTimeLineCanvas")
            For Each row In ec.eventTimeLineList
                ' Each row must be stretched to the canvas width, and its graph must lie at least
                ' partly inside the row.
                Assert.Equal(canvas.Width, row.Width)
                Dim graph As Control = Member(row, "eventTimeLineGraphObject")
                Assert.True(row.ClientRectangle.IntersectsWith(graph.Bounds), graph.Bounds.ToString())
                Using bmp As New Bitmap(row.Width, row.Height)
                    ' Painting into a bitmap runs the row's paint code. An exception there fails
                    ' the test.
                    row.DrawToBitmap(bmp, row.ClientRectangle)
                End Using
            Next
        End Using
    End Sub

End Class
