' Shared by the tests: the runs are sequential, as the program's windows live on one UI thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestSupport

    ''' <summary>
    ''' Runs action; every modal dialog it opens (the program's dialogs and message boxes) is answered
    ''' with result, once answer (if given) returns True for it. Returns the title and texts of each
    ''' dialog answered, in order.
    ''' </summary>
    Public Function AnswerDialogs(action As Action, Optional result As DialogResult = DialogResult.OK, Optional answer As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.DialogResult = DialogResult.None AndAlso (answer Is Nothing OrElse answer(f)) Then
                                           seen.Add(f.Text & " " & String.Join(" ", Texts(f)))
                                           f.DialogResult = result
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

    ''' <summary>
    ''' Like AnswerDialogs, but each modal dialog is first handed to handle; when it returns False
    ''' the dialog is answered with OK and its texts are kept. handle is not re-entered while it runs.
    ''' </summary>
    Public Function HandleDialogs(action As Action, handle As Func(Of Form, Boolean)) As List(Of String)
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

    ''' <summary>Runs action; each modal window of type T it opens is handed to answer (every 50 ms while open).</summary>
    Public Sub AnswerWindows(Of T As Form)(action As Action, answer As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso TypeOf f Is T Then answer(DirectCast(f, T))
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Mono's file dialog reopens the folder chosen last and hangs when that folder is gone: a test
    ''' that opens a file dialog after a chosen folder may have been deleted forgets that folder here.
    ''' </summary>
    Public Sub ForgetFileDialogFolder()
        Dim config = GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")
        If config IsNot Nothing Then config.GetMethod("RemoveClassValue").Invoke(Nothing, {"FileDialog", "LastFolder"})
    End Sub

    ''' <summary>The main window as the program starts it: shown, so that Load runs.</summary>
    Public Function LoadedMain() As MainForm
        Dim main As New MainForm
        AnswerDialogs(Sub()
                          main.Show()
                          Application.DoEvents()
                      End Sub)
        Return main
    End Function

    Public Const FLAGS As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    Public Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, FLAGS).Invoke(target, args)
    End Function

    ''' <summary>A member of a form: Friend WithEvents controls are properties, plain Dim members fields.</summary>
    Public Function Member(o As Object, name As String) As Object
        Dim p As Reflection.PropertyInfo = o.GetType().GetProperty(name, FLAGS)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType().GetField(name, FLAGS).GetValue(o)
    End Function

    ''' <summary>The texts of a control's controls, all levels down.</summary>
    Public Function Texts(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x.Text}.Concat(Texts(x)))
    End Function

    ''' <summary>Raises a control's event the way Windows Forms does, through its protected On... method.</summary>
    Public Sub Raise(c As Control, onName As String, e As EventArgs)
        Try
            c.GetType().GetMethod(onName, FLAGS).Invoke(c, {e})
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    Public Sub Mouse(c As Control, onName As String, x As Integer, y As Integer, Optional clicks As Integer = 1)
        Raise(c, onName, New MouseEventArgs(MouseButtons.Left, clicks, x, y, 0))
    End Sub

    Public Function Menu(main As MainForm, name As String) As ToolStripMenuItem
        Return DirectCast(Member(main, name), ToolStripMenuItem)
    End Function

    ' Clicks a cell, types text into it and presses Enter, through the grid's own key handling.
    Public Sub Type(grid As DataGridView, row As Integer, text As String)
        grid.CurrentCell = grid(1, row)
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        CallPrivate(grid, "ProcessDialogKey", Keys.Enter)
    End Sub

    ''' <summary>Runs the message loop until done, for at most seconds; then asserts done.</summary>
    Public Sub Pump(done As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not done() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(done())
    End Sub

    ''' <summary>
    ''' Runs a job that main's BackgroundWorker worker carries out, its dialogs answered as AnswerDialogs
    ''' does; returns the dialogs, the last one the result.
    ''' </summary>
    Public Function Job(main As MainForm, worker As String, start As Action, Optional answer As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Return AnswerDialogs(Sub()
                                 start()
                                 Pump(Function() Not DirectCast(Member(main, worker), ComponentModel.BackgroundWorker).IsBusy, 120)
                             End Sub, answer:=answer)
    End Function

    ''' <summary>
    ''' Puts fixtures with these DMX addresses (-1: none) on the canvas and adds a group of them as
    ''' the group tab's Add does. Returns the group's index.
    ''' </summary>
    Public Function AddGroupOfFixtures(main As MainForm, ParamArray addrs() As Integer) As Integer
        Dim items As New List(Of setupObject)
        For Each a In addrs
            items.Add(AddFixture(main, 0, 0, a))
        Next
        Assert.True(main.addNewGroupObject(main.groupList.Count + 1, items, "G"))
        main.addProgramByNewGroup(main.groupList.Count - 1)
        CallPrivate(main, "changeActiveProgram", main.activeProgramIndex, main.activeProgramIndex)
        Return main.groupList.Count - 1
    End Function

    ' Places a fixture of type 0 (3 channels) at (x, y) in model units, on DMX address index addr.
    Public Function AddFixture(main As MainForm, x As Double, y As Double, Optional addr As Integer = -1) As setupObject
        Dim obj As New setupObject With {.itemId = 0, .arrayIndex = main.setupCanvasObjects.Count, .x = x, .y = y, .addrIndex = addr}
        main.setupCanvasObjects.Add(obj)
        main.fixtureSimulateFillColorList.Add(Color.White)
        main.fixtureSimulateFillColorAnotherList.Add(0)
        Return obj
    End Function

End Module

''' <summary>
''' Base of the test classes that talk to the controller: the stand-in (stubs/) keeps what it is sent
''' in controllerDir, in-process for USB (WinUsbDevice) and, for LAN, served on
''' 127.0.0.1:Def.SERVER_PORT by a listener that Connected(True) starts and Dispose stops.
''' </summary>
Public MustInherit Class ControllerTestBase
    Implements IDisposable

    Protected ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "controller_" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly controllerDir As String = Path.Combine(dir, "controller")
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

    ' Clicks a menu item as the user does, its menu opened first (that sets what is enabled).
    Protected Shared Sub Click(main As MainForm, menu As String, item As String)
        GetType(ToolStripDropDownItem).GetMethod("OnDropDownOpened", FLAGS).Invoke(Member(main, menu), {EventArgs.Empty})
        DirectCast(Member(main, item), ToolStripMenuItem).PerformClick()
    End Sub

    ' File > New: the project "show" in dir, made by CreateProjectWindow.
    Protected Sub NewProject(main As MainForm)
        AnswerDialogs(Sub() Click(main, "ToolStripMenuItem_File", "ToolStripMenuItem_File_New"),
                      answer:=Function(f)
                                  If TypeOf f Is CreateProjectWindow Then
                                      DirectCast(f, CreateProjectWindow).setProjectName("show")
                                      DirectCast(Member(f, "saveDirectoryPath"), TextBox).Text = Path.Combine(dir, "show")
                                  End If
                                  Return True
                              End Function)
        Assert.EndsWith("show.prj", main.filePath)
    End Sub

    ' MainForm loaded as the program does; PortCheckTimer finds the stand-in USB controller. For
    ' LAN the server is started, the address set in LanSettingWindow and LAN chosen in the menu.
    Protected Function Connected(lan As Boolean) As MainForm
        Dim main As New MainForm
        Assert.Empty(AnswerDialogs(Sub() main.Show()))
        Pump(Function() main.myDeviceDetected)
        If lan Then
            listener = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, Def.SERVER_PORT)
            listener.Start()
            Dim model As New ControllerModel
            Dim server As New Threading.Thread(Sub() model.Serve(listener)) With {.IsBackground = True}
            server.Start()
            AnswerDialogs(Sub() Click(main, "ToolStripMenuItem_Communication", "ToolStripMenuItem_Communication_LanSetting"),
                          answer:=Function(f)
                                      DirectCast(f, LanSettingWindow).setIpAddress("127.0.0.1")
                                      Return True
                                  End Function)
            Dim seen = AnswerDialogs(Sub() Click(main, "ToolStripMenuItem_Communication", "ToolStripMenuItem_Communication_ConnectType_Lan"))
            Assert.Contains(seen, Function(s) s.Contains("LAN接続を行いました"))
        End If
        Return main
    End Function

    ''' <summary>A file the controller keeps, by its path in controllerDir.</summary>
    Protected Function Stored(ParamArray names() As String) As Byte()
        Return File.ReadAllBytes(Path.Combine(controllerDir, Path.Combine(names)))
    End Function

End Class
