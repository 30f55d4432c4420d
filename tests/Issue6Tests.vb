' Issue 6: the controller connection over USB and LAN, through MainForm's own code and the
' stand-ins: WinUsbDevice (the stand-in controller in-process) and, for LAN, the same controller
' model served on 127.0.0.1:Def.SERVER_PORT by a listener the test starts and stops.
Public Class Issue6Tests
    Implements IDisposable

    Private Const FLAGS As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "issue6_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly controllerDir As String = Path.Combine(dir, "controller")
    Private listener As Net.Sockets.TcpListener

    Public Sub New()
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("LEDCONTROLLER_STUB_DIR", controllerDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If listener IsNot Nothing Then listener.Stop()
        ControllerModel.NotReady = False
        Environment.SetEnvironmentVariable("LEDCONTROLLER_STUB_DIR", Nothing)
        Directory.Delete(dir, True)
    End Sub

    Private Shared Sub Pump(done As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not done() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(done())
    End Sub

    ' Runs action; each modal window it opens is closed with OK once answer (if given) returns
    ' True for it. Returns the texts of the windows closed, in order.
    Private Shared Function Dialogs(action As Action, Optional answer As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.DialogResult = DialogResult.None AndAlso (answer Is Nothing OrElse answer(f)) Then
                                           seen.Add(f.Text & " " & String.Join(" ", Texts(f)))
                                           f.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    ' Clicks a menu item as the user does, its menu opened first (that sets what is enabled).
    Private Shared Sub Click(main As MainForm, menu As String, item As String)
        GetType(ToolStripDropDownItem).GetMethod("OnDropDownOpened", FLAGS).Invoke(Member(main, menu), {EventArgs.Empty})
        DirectCast(Member(main, item), ToolStripMenuItem).PerformClick()
    End Sub

    ' MainForm loaded as the program does; PortCheckTimer finds the stand-in USB controller. For
    ' LAN the server is started, the address set in LanSettingWindow and LAN chosen in the menu.
    Private Function Connected(lan As Boolean) As MainForm
        Dim main As New MainForm
        Assert.Empty(Dialogs(Sub() main.Show()))
        Pump(Function() main.myDeviceDetected)
        If lan Then
            listener = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, Def.SERVER_PORT)
            listener.Start()
            Dim model As New ControllerModel
            Dim server As New Threading.Thread(Sub() model.Serve(listener)) With {.IsBackground = True}
            server.Start()
            Dialogs(Sub() Click(main, "ToolStripMenuItem_Communication", "ToolStripMenuItem_Communication_LanSetting"),
                    Function(f)
                        DirectCast(f, LanSettingWindow).setIpAddress("127.0.0.1")
                        Return True
                    End Function)
            Dim seen = Dialogs(Sub() Click(main, "ToolStripMenuItem_Communication", "ToolStripMenuItem_Communication_ConnectType_Lan"))
            Assert.Contains(seen, Function(s) s.Contains("LAN接続を行いました"))
        End If
        Return main
    End Function

    Private Function Stored(ParamArray names() As String) As Byte()
        Return File.ReadAllBytes(Path.Combine(controllerDir, Path.Combine(names)))
    End Function

    ' Raises a control's Click the way Windows Forms does (the RDM panel need not be on screen).
    Private Shared Sub Press(main As MainForm, button As String)
        GetType(Control).GetMethod("OnClick", FLAGS).Invoke(Member(main, button), {EventArgs.Empty})
    End Sub

    ' Runs a job that a BackgroundWorker carries out; returns the dialogs, the last one the result.
    Private Shared Function Job(main As MainForm, worker As String, start As Action) As List(Of String)
        Return Dialogs(Sub()
                           start()
                           Pump(Function() Not DirectCast(Member(main, worker), ComponentModel.BackgroundWorker).IsBusy, 120)
                       End Sub)
    End Function

    ' File > New: the project "show" in dir, made by CreateProjectWindow.
    Private Sub NewProject(main As MainForm)
        Dialogs(Sub() Click(main, "ToolStripMenuItem_File", "ToolStripMenuItem_File_New"),
                Function(f)
                    If TypeOf f Is CreateProjectWindow Then
                        DirectCast(f, CreateProjectWindow).setProjectName("show")
                        DirectCast(Member(f, "saveDirectoryPath"), TextBox).Text = Path.Combine(dir, "show")
                    End If
                    Return True
                End Function)
        Assert.EndsWith("show.prj", main.filePath)
    End Sub

    ' Fixtures (3 channels each) at these DMX addresses (0-based), grouped as the group tab does.
    Private Shared Function AddGroup(main As MainForm, ParamArray addrs() As Integer) As Integer
        Dim items As New List(Of setupObject)
        For Each a In addrs
            Dim o As New setupObject With {.itemId = 0, .arrayIndex = main.setupCanvasObjects.Count, .addrIndex = a}
            main.setupCanvasObjects.Add(o)
            main.fixtureSimulateFillColorList.Add(Color.White)
            main.fixtureSimulateFillColorAnotherList.Add(0)
            items.Add(o)
        Next
        Assert.True(main.addNewGroupObject(main.groupList.Count + 1, items, "G"))
        main.addProgramByNewGroup(main.groupList.Count - 1)
        main.GetType().GetMethod("changeActiveProgram", FLAGS).Invoke(main, {main.activeProgramIndex, main.activeProgramIndex})
        Return main.groupList.Count - 1
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ConnectReadsTheControllersVersion(lan As Boolean)
        Using main = Connected(lan)
            Assert.Equal(If(lan, 1, 0), main.connectType)
            Assert.Equal(530, main.connectLediocVersion)
            Assert.Equal("5.3.0", main.connectLediocVersionStr)
            Assert.Equal("接続中(" & If(lan, "LAN", "USB") & ")", main.statusLabel.Text)
            Assert.True(DirectCast(Member(main, "RdmSearchButton"), Button).Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SendProjectStoresTheConvertedFilesInTheController(lan As Boolean)
        Using main = Connected(lan)
            NewProject(main)
            AddGroup(main, 0, 3)
            Dim seen = Job(main, "SendProjectBackgroundWorker", Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_SendProject"))

            Assert.Contains("送信処理が完了しました。", seen.Last())
            Dim root = main.filePath.Substring(0, main.filePath.LastIndexOf("\Project\"))
            Assert.Equal(Text.Encoding.GetEncoding("shift_jis").GetBytes("show.prj"), Stored("project", "CS.bin"))
            Assert.Equal(File.ReadAllBytes(main.filePath), Stored("project", "CDS.bin"))
            Assert.Equal(File.ReadAllBytes(root & "\Setup\SETUP.DAT"), Stored("project", "CUS.bin"))
            Assert.Equal(File.ReadAllBytes(root & "\Setup\GROUP.DAT"), Stored("project", "CGS.bin"))
            Assert.Equal(File.ReadAllBytes(root & "\Pattern\PATTERN_PACK.PAT"), Stored("project", "CBS.bin"))
            ' The pattern and scene counts: PATTERN_MAX then SCENE_MAX.
            Assert.Equal(File.ReadAllBytes(root & "\Pattern\PATTERN_MAX").Concat(File.ReadAllBytes(root & "\Scene\SCENE_MAX")), Stored("project", "MS.bin"))
        End Using
    End Sub

    <Fact>
    Public Sub ControllerNotReadyStopsTheSendBeforeAnyFile()
        Using main = Connected(True)
            NewProject(main)
            ControllerModel.NotReady = True
            Dim seen = Job(main, "SendProjectBackgroundWorker", Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_SendProject"))

            Assert.Contains("コントローラ、SDカードの確認を行って下さい。", seen.Last())
            Assert.False(Directory.Exists(Path.Combine(controllerDir, "project")))
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub RdmSearchFindsTheDevicesAndSavedTuAddressIsReadBack(lan As Boolean)
        Using main = Connected(lan)
            Dim seen = Job(main, "RdmSearchBackgroundWorker", Sub() Press(main, "RdmSearchButton"))
            Assert.Contains("RDM検索通信が完了しました。", seen.Last())
            Assert.Equal({"LED 1     ", "LED 2     "}, main.RdmDeviceList(0).Select(Function(d) d.DeviceLabel).ToArray())
            Assert.Empty(main.RdmDeviceList(1))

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

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PlayWithAlwaysSimulateSendsTheSimulationToTheController(lan As Boolean)
        Using main = Connected(lan)
            Dim g = AddGroup(main, 0, 3)
            main.programTimeLineListBase(0)(g).colorObjectList.Add(New SimpleColorEffect(0, 500) With {.BaseColor = Color.FromArgb(1, 2, 3)})
            Dim play = DirectCast(Member(Member(main, "SimulationControlPanel"), "playButton"), Button)
            Dim raisePlay As Action = Sub() GetType(Control).GetMethod("OnClick", FLAGS).Invoke(play, {EventArgs.Empty})

            ' "Always simulate" is on from the start, so play first sends the setup to the controller.
            Job(main, "backgroundWorker", raisePlay)
            Pump(Function() File.Exists(Path.Combine(controllerDir, "sim", "S.bin")), 20)
            raisePlay()

            Assert.Equal(main.createPatchBinary(), Stored("sim", "AS.bin"))
            Assert.Equal(main.createGroupBinary(g), Stored("sim", "GS_" & (g + 1) & ".bin"))
            ' A frame: "3", each group's record (group number first), the end mark.
            Dim frame = Stored("sim", "S.bin")
            Assert.Equal(New Byte() {&H33, 0, 0, 0, CByte(g + 1)}, frame.Take(5).ToArray())
            Assert.Equal(main.simulateEndData, frame.Skip(frame.Length - 4).ToArray())
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub LivePreviewColoursTheGroupsChannelsInTheControllerView(lan As Boolean)
        Using main = Connected(lan)
            Dim g = AddGroup(main, 0, 10)
            ' As a group chosen for preview and a colour picked in its palette do.
            main.startGroupSimulate()
            main.sendGroupSimulate(Color.FromArgb(11, 22, 33), 0, g)

            Dim levels As Byte() = Nothing
            Dim limit = DateTime.Now.AddSeconds(20)
            Dialogs(Sub() Click(main, "ToolStripMenuItem_Function", "ToolStripMenuItem_Function_StatusView"),
                    Function(f)
                        levels = DirectCast(Member(f, "channelLevels"), Byte())
                        Return levels(10) <> 0 OrElse DateTime.Now > limit
                    End Function)

            Assert.Equal(New Byte() {11, 22, 33, 0}, levels.Take(4).ToArray())
            Assert.Equal(New Byte() {11, 22, 33, 0}, levels.Skip(10).Take(4).ToArray())
        End Using
    End Sub

End Class
