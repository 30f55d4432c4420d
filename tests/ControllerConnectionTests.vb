' The connection to the controller over USB and LAN, through MainForm's own code and the stand-in
' controller (see ControllerTestBase): connecting, sending the project, playing the simulation and
' previewing on it; and the checks of a project or a simulation against the controller's version.
Public Class ControllerConnectionTests
    Inherits ControllerTestBase

    ''' <summary>
    ''' Runs once over USB (False) and once over LAN (True); connectType follows the same mapping, 0
    ''' for USB and 1 for LAN.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ConnectReadsTheControllersVersion(lan As Boolean)
        Using main = Connected(lan)
            Assert.Equal(If(lan, 1, 0), main.connectType)
            ' The controller's version string 5.3.0 is also kept as the number 530, its digits run
            ' together.
            Assert.Equal(530, main.connectLediocVersion)
            Assert.Equal("5.3.0", main.connectLediocVersionStr)
            Assert.Equal("接続中(" & If(lan, "LAN", "USB") & ")", main.statusLabel.Text)
            ' The RDM search button is reached by name and must be enabled once a connection is
            ' up.
            Assert.True(DirectCast(Member(main, "RdmSearchButton"), Button).Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SendProjectStoresTheConvertedFilesInTheController(lan As Boolean)
        Using main = Connected(lan)
            NewProject(main)
            AddGroupOfFixtures(main, 0, 3)
            ' Job runs the menu's Send Project on the named background worker and returns the
            ' dialog texts shown meanwhile; the last of them is the completion message.
            Dim seen = Job(main, "SendProjectBackgroundWorker", Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_SendProject"))

            Assert.Contains("送信処理が完了しました。", seen.Last())
            ' The project root is filePath cut just before \Project\; for example
            ' C:\x\show\Project\show.prj gives C:\x\show, under which Setup, Pattern and Scene
            ' sit.
            Dim root = main.filePath.Substring(0, main.filePath.LastIndexOf("\Project\"))
            ' CS.bin holds only the project file name, encoded as Shift_JIS, and no path.
            Assert.Equal(Text.Encoding.GetEncoding("shift_jis").GetBytes("show.prj"), Stored("project", "CS.bin"))
            ' Each remaining file must reach the controller byte for byte under its own short
            ' name: the project file as CDS, SETUP.DAT as CUS, GROUP.DAT as CGS and the pattern
            ' pack as CBS.
            Assert.Equal(File.ReadAllBytes(main.filePath), Stored("project", "CDS.bin"))
            Assert.Equal(File.ReadAllBytes(root & "\Setup\SETUP.DAT"), Stored("project", "CUS.bin"))
            Assert.Equal(File.ReadAllBytes(root & "\Setup\GROUP.DAT"), Stored("project", "CGS.bin"))
            Assert.Equal(File.ReadAllBytes(root & "\Pattern\PATTERN_PACK.PAT"), Stored("project", "CBS.bin"))
            ' The pattern and scene counts: PATTERN_MAX then SCENE_MAX.
            Assert.Equal(File.ReadAllBytes(root & "\Pattern\PATTERN_MAX").Concat(File.ReadAllBytes(root & "\Scene\SCENE_MAX")), Stored("project", "MS.bin"))
        End Using
    End Sub

    <Fact>
    Public Sub SendProjectStoresEachRdmScheduleUnderItsOwnNumber()
        Using main = Connected(False)
            NewProject(main)
            ' Four RDM schedules, told apart by their titles.
            Dim schedules As RdmControl = Member(main, "RdmControl")
            ' The new project already has schedule 0; three clicks of the add button give indices
            ' 0 to 3, and the titles S1 to S4 make any swapped files differ.
            For i = 1 To 3
                Raise(Member(schedules, "AddEventButton"), "OnClick", EventArgs.Empty)
            Next
            For i = 0 To 3
                schedules.eventTimeLineList(i).myTitle = "S" & (i + 1)
            Next

            Dim seen = Job(main, "SendProjectBackgroundWorker", Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_SendProject"))

            Assert.Contains("送信処理が完了しました。", seen.Last())
            ' Schedule i, counted from 1, is written as RDM_SCHEDULE00i.DAT and must arrive as
            ' CES_i.bin; this name pattern holds only for i below 10.
            For i = 1 To 4
                Assert.Equal(File.ReadAllBytes(Path.Combine(dir, "show", "RDM", "RDM_SCHEDULE00" & i & ".DAT")), Stored("project", "CES_" & i & ".bin"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SendProjectWithAChaseForAV500ControllerStoresOnlyTheNumberedPatternSceneAndChaseFiles()
        Using main = Connected(True)
            NewProject(main)
            ' A chase, the last object of its group's line.
            main.programTimeLineListBase(0)(AddGroupOfFixtures(main, 0, 3)).colorObjectList.Add(New ChaseEffect(0, 1000))
            ' v5.0.0 (DMX-R), the second entry of the target list.
            Dim seen = Job(main, "SendProjectBackgroundWorker", Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_SendProject"),
                           Function(f)
                               ' Only the version window gets a choice, the second target at index
                               ' 1; the function answers True for every dialog it is handed.
                               If TypeOf f Is SelectLediocVersionWindow Then CType(Member(f, "LediocVersionComboBox"), ComboBox).SelectedIndex = 1
                               Return True
                           End Function)

            Assert.Contains("送信処理が完了しました。", seen.Last())
            ' Each triple is the project subfolder, the file prefix and the controller prefix:
            ' PATTERN files go out as CPS, SCENE as CSS and CHASE as CCS.
            For Each kind In {({"Pattern", "PATTERN", "CPS"}), ({"Scene", "SCENE", "CSS"}), ({"Chase", "CHASE", "CCS"})}
                ' The convert writes the numbered files (PATTERN001, ...) beside the pack files.
                Dim numbered = Directory.GetFiles(Path.Combine(dir, "show", kind(0)), kind(1) & "*").Where(Function(f) Not Path.GetFileName(f).Contains("_")).OrderBy(Function(f) f, StringComparer.Ordinal).ToList()
                ' Numbered files map by position in ordinal order: the first becomes prefix_1.bin,
                ' the second prefix_2.bin, and so on.
                Dim expected = Enumerable.Range(1, numbered.Count).Select(Function(i) kind(2) & "_" & i & ".bin").ToList()
                ' The controller must hold exactly these names, so nothing beyond the numbered
                ' files is sent under that prefix.
                Assert.Equal(expected, Directory.GetFiles(Path.Combine(controllerDir, "project"), kind(2) & "_*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
                Assert.Equal(numbered.Select(Function(f) File.ReadAllBytes(f)), expected.Select(Function(f) Stored("project", f)))
            Next
            ' Without this check, an empty chase folder would pass the loop with zero files on
            ' both sides.
            Assert.True(File.Exists(Path.Combine(controllerDir, "project", "CCS_1.bin")))
        End Using
    End Sub

    <Fact>
    Public Sub ControllerNotReadyStopsTheSendBeforeAnyFile()
        Using main = Connected(True)
            NewProject(main)
            ' NotReady is shared on ControllerModel; set before the send, it makes the controller
            ' report not ready from the start.
            ControllerModel.NotReady = True
            Dim seen = Job(main, "SendProjectBackgroundWorker", Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_SendProject"))

            Assert.Contains("コントローラ、SDカードの確認を行って下さい。", seen.Last())
            ' Because the send stops before its first file, the controller never creates its
            ' project folder.
            Assert.False(Directory.Exists(Path.Combine(controllerDir, "project")))
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PlayWithAlwaysSimulateSendsTheSimulationToTheController(lan As Boolean)
        Using main = Connected(lan)
            Dim g = AddGroupOfFixtures(main, 0, 3)
            main.programTimeLineListBase(0)(g).colorObjectList.Add(New SimpleColorEffect(0, 500) With {.BaseColor = Color.FromArgb(1, 2, 3)})
            Dim play = DirectCast(Member(Member(main, "SimulationControlPanel"), "playButton"), Button)
            ' OnClick is protected on Control, so it is invoked through reflection with FLAGS.
            Dim raisePlay As Action = Sub() GetType(Control).GetMethod("OnClick", FLAGS).Invoke(play, {EventArgs.Empty})

            ' "Always simulate" is on from the start, so play first sends the setup to the controller.
            Job(main, "backgroundWorker", raisePlay)
            ' The first press sends the setup and then frames; the test waits, with a limit of 20,
            ' until the first frame file has arrived, then presses play again.
            Pump(Function() File.Exists(Path.Combine(controllerDir, "sim", "S.bin")), 20)
            raisePlay()

            ' The patch table arrives as AS.bin, and the group's table as GS_n.bin, where n is one
            ' more than the group index.
            Assert.Equal(main.createPatchBinary(), Stored("sim", "AS.bin"))
            Assert.Equal(main.createGroupBinary(g), Stored("sim", "GS_" & (g + 1) & ".bin"))
            ' A frame: "3", each group's record (group number first), the end mark.
            Dim frame = Stored("sim", "S.bin")
            ' &H33 is ASCII 3; three zero bytes follow, then the group number counted from 1, so
            ' index 0 gives 1.
            Assert.Equal(New Byte() {&H33, 0, 0, 0, CByte(g + 1)}, frame.Take(5).ToArray())
            ' The last four bytes of a frame equal simulateEndData.
            Assert.Equal(main.simulateEndData, frame.Skip(frame.Length - 4).ToArray())
        End Using
    End Sub

    ' Checks the scene's only row and plays it, as the scene tab's play button does; returns the dialogs.
    Private Shared Function PlayScene(main As MainForm) As List(Of String)
        Dim ec As EventControl = Member(main, "EventControl")
        ' Only checked rows are played, so the scene's first row is checked before play.
        DirectCast(Member(ec.eventTimeLineList(0), "selectCheckBox"), CheckBox).Checked = True
        Dim worker As ComponentModel.BackgroundWorker = Member(ec, "backgroundWorker")
        Return AnswerDialogs(Sub()
                                 Raise(Member(Member(ec, "SimulationControlPanel"), "playButton"), "OnClick", EventArgs.Empty)
                                 ' Play returns while the EventControl's worker is still running;
                                 ' dialogs are collected until the worker is no longer busy, with
                                 ' a limit of 120.
                                 Pump(Function() Not worker.IsBusy, 120)
                             End Sub)
    End Function

    <Fact>
    Public Sub SceneWithAPatternPlacedTwiceSendsTheWaveAndRandomOfEveryPattern()
        Using main = Connected(False)
            Dim g = AddGroupOfFixtures(main, 0, 3)
            ' A second program list adds pattern index 1 beside the default pattern 0; each
            ' pattern gets one wave and one random on the same group.
            main.addNewProgramList(True)
            Dim waves = {New WaveEffect(0, 500) With {.MoveColor = Color.Red}, New WaveEffect(0, 500) With {.MoveColor = Color.Blue}}
            Dim randoms = {New RandomEffect(600, 900) With {.BaseColor = Color.Red}, New RandomEffect(600, 900) With {.BaseColor = Color.Blue}}
            For p = 0 To 1
                main.programTimeLineListBase(p)(g).colorObjectList.AddRange({waves(p), randoms(p)})
            Next
            ' Pattern 1, pattern 1 again, then pattern 2.
            Dim scene = DirectCast(Member(main, "EventControl"), EventControl).eventTimeLineList(0)
            For Each placed In {({0, 0}), ({1000, 0}), ({2000, 1})}
                ' Each placement is 900 long and starts 1000 after the last, so none overlap, and
                ' addEventObject must answer 0 for each.
                Assert.Equal(0, scene.addEventObject(New EventObject(placed(0), placed(0) + 900, "P", placed(1)), False))
            Next

            PlayScene(main)

            ' Pattern 2 comes after the repeated pattern 1, so its wave (SW) and random (SM) files
            ' show that the repeat does not stop later patterns from being sent.
            Assert.Equal(waves(1).EffectData.ToArray(), Stored("sim", "SW_2.bin"))
            Assert.Equal(randoms(1).EffectData.ToArray(), Stored("sim", "SM_2.bin"))
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ControllerNotReadyForTheGroupsFailsTheSimulationStart(scene As Boolean)
        Using main = Connected(False)
            ' A hundred groups at addresses 0, 3, 6 and so on give the send enough steps for the
            ' flag to flip partway through.
            For k = 0 To 99
                AddGroupOfFixtures(main, 3 * k)
            Next
            main.programTimeLineListBase(0)(0).colorObjectList.Add(New SimpleColorEffect(0, 500))
            DirectCast(Member(main, "EventControl"), EventControl).eventTimeLineList(0).addEventObject(New EventObject(0, 500, "P", 0), False)
            ' The controller stops answering ready once the first group has reached it.
            Dim watcher As New Threading.Thread(Sub()
                                                    ' Polls every millisecond until group 1's file
                                                    ' exists, then makes the controller answer not ready
                                                    ' for the remaining groups.
                                                    While Not File.Exists(Path.Combine(controllerDir, "sim", "GS_1.bin"))
                                                        Threading.Thread.Sleep(1)
                                                    End While
                                                    ControllerModel.NotReady = True
                                                End Sub) With {.IsBackground = True}
            watcher.Start()

            ' True plays through the scene tab and False through the main play button; both must
            ' report the failed simulation start.
            Dim seen = If(scene, PlayScene(main), Job(main, "backgroundWorker", Sub() Raise(Member(Member(main, "SimulationControlPanel"), "playButton"), "OnClick", EventArgs.Empty)))

            ' Confirms the watcher really fired, so the failure came from the not-ready answer.
            Assert.True(ControllerModel.NotReady)
            Assert.Contains("シミュレート開始通信に失敗しました。", seen.Last())
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub LivePreviewColoursTheGroupsChannelsInTheControllerView(lan As Boolean)
        Using main = Connected(lan)
            Dim g = AddGroupOfFixtures(main, 0, 10)
            ' As a group chosen for preview and a colour picked in its palette do.
            main.startGroupSimulate()
            ' Sends colour 11, 22, 33 to group g at index 0, as a palette pick would.
            main.sendGroupSimulate(Color.FromArgb(11, 22, 33), 0, g)

            Dim levels As Byte() = Nothing
            Dim limit = DateTime.Now.AddSeconds(20)
            AnswerDialogs(Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_StatusView"),
                          answer:=Function(f)
                                      ' The status view's levels are read again on each call of
                                      ' the answer function, until level 10 is non-zero or 20
                                      ' seconds have passed.
                                      levels = DirectCast(Member(f, "channelLevels"), Byte())
                                      Return levels(10) <> 0 OrElse DateTime.Now > limit
                                  End Function)

            ' The first four channels and the four from index 10 both carry red, green and blue,
            ' followed by a zero level.
            Assert.Equal(New Byte() {11, 22, 33, 0}, levels.Take(4).ToArray())
            Assert.Equal(New Byte() {11, 22, 33, 0}, levels.Skip(10).Take(4).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ConvertForAnOlderControllerIsRefusedWithTheReason()
        Using main = LoadedMain()
            Dim ec As EventControl = Member(main, "EventControl")
            ' An eight o'clock day base is what the older target must refuse.
            ec.dayAcrossMode = Def.DayAcrossMode.EIGHT
            main.filePath = "C:\root\proj\a.prj"

            ' The function menu's Convert, with v2.2.4 (the list's last entry) picked.
            Dim seen = HandleDialogs(Sub() CallPrivate(main, "ToolStripMenuItem_Function_Convert_Click", Nothing, EventArgs.Empty),
                                     Function(f)
                                         If TypeOf f IsNot SelectLediocVersionWindow Then Return False
                                         CType(f.Controls.Find("LediocVersionComboBox", True)(0), ComboBox).SelectedIndex = 3
                                         f.DialogResult = DialogResult.OK
                                         Return True
                                     End Function)

            ' A refused convert leaves the target version at 0.
            Assert.Equal(0, main.convertTargetLediocVersion)
            ' The refusal dialog names the 08:00 base among its reasons, and the last dialog
            ' reports that the convert failed.
            Assert.Contains(seen, Function(s) s.Contains("続行不可") AndAlso s.Contains("08:00") AndAlso s.Contains("コンバート処理を続行出来ません"))
            Assert.Contains("コンバートに失敗しました", seen.Last())

            ' v5.3.0 takes the 08:00 base and everything else in this project.
            main.convertTargetLediocVersion = Def.LediocVersions.V_5_2_0
            ' An empty string from the check means nothing in the project blocks that target.
            Assert.Equal("", CallPrivate(main, "checkProjectForTargetLediocVersion"))
        End Using
    End Sub

    <Fact>
    Public Sub SimulationOnAControllerBelow430IsRefusedOver255Groups()
        Using main = LoadedMain()
            main.connectLediocVersionStr = "4.2.0"
            ' Groups are added until there are 256, one more than the 255 limit.
            While main.groupList.Count <= 255
                main.groupList.Add(New groupObject())
            End While

            Dim result As Boolean = True
            ' 420 matches the version string 4.2.0; the refusal dialog must quote both that string
            ' and 255.
            Dim seen = AnswerDialogs(Sub() result = main.checkPossibleRunSimulate(420))

            Assert.False(result)
            Assert.Contains(seen, Function(s) s.Contains("4.2.0") AndAlso s.Contains("255"))
            ' From 430 on, the same 256 groups are accepted.
            Assert.True(main.checkPossibleRunSimulate(430))
        End Using
    End Sub

End Class
