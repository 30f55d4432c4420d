' The project file and the start: the start-up, the File menu (new, save, open, recent files, exit)
' and the history files kept across a restart, through MainForm as the program starts it (Show runs Load).
Public Class ProjectFileTests
    Implements IDisposable

    ' Under Mono the application data folder follows XDG_CONFIG_HOME, and the desktop, where the
    ' file dialog starts, XDG_DESKTOP_DIR: each test gets its own, and its projects a folder too.
    Private ReadOnly tempDir As String = Path.Combine(Path.GetTempPath(), "projectfile_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly savedConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    Private ReadOnly savedDesktop As String = Environment.GetEnvironmentVariable("XDG_DESKTOP_DIR")

    Public Sub New()
        Directory.CreateDirectory(tempDir)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(tempDir, "config"))
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", tempDir)
        ForgetFileDialogFolder()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", savedConfigHome)
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", savedDesktop)
        Directory.Delete(tempDir, True)
    End Sub

    ''' <summary>
    ''' Runs action and answers each modal dialog with result; the project dialog (CreateProjectWindow)
    ''' gets a folder in tempDir and the name projectName first, and Mono's file dialog (a form there)
    ''' opens openPath. Returns the texts of the dialogs.
    ''' </summary>
    Private Function Answer(action As Action, Optional projectName As String = "Show", Optional result As DialogResult = DialogResult.OK, Optional openPath As String = Nothing) As List(Of String)
        Return AnswerDialogs(action, result, Function(f)
                                                 If f.GetType().Name = "DialogForm" Then
                                                     ' Its buttons click only once it is shown.
                                                     If f.Visible Then
                                                         f.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "" OrElse c.Text = openPath).Text = openPath
                                                         f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                                     End If
                                                     Return False
                                                 End If
                                                 If TypeOf f Is CreateProjectWindow Then
                                                     f.GetType().GetField("path", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(f, Path.Combine(tempDir, "p"))
                                                     f.Controls.Find("projectNameTextBox", True)(0).Text = projectName
                                                 End If
                                                 Return True
                                             End Function)
    End Function

    Private Function Started() As MainForm
        Dim main As New MainForm
        Answer(Sub()
                   main.Show()
                   Application.DoEvents()
               End Sub)
        Return main
    End Function

    <Fact>
    Public Sub StartMakesTheHistoryFilesAndShowsEveryTab()
        Using main = Started()
            Assert.True(main.Visible)
            Assert.Equal(8, CType(Member(main, "MainCtrlTab"), TabControl).TabPages.Count)
            ' The history files (colours, recent projects) are made in the application data folder.
            Assert.Equal(2, Directory.GetFiles(Common.GetAppPath()).Length)
            ' Images: from the resources and from the files beside the exe, one per fixture type.
            Assert.NotNull(CType(Member(main, "leftTimeMoveButton"), Button).Image)
            Assert.Equal(8, main.setupObjectImages.Count)
        End Using
    End Sub

    <Fact>
    Public Sub NewMakesAnEmptyProjectInItsFolder()
        Using main = Started()
            main.setupCanvasObjects.Add(New setupObject With {.itemId = 0, .addrIndex = -1})
            Answer(Sub() Menu(main, "ToolStripMenuItem_File_New").PerformClick(), "Fresh")

            Assert.Empty(main.setupCanvasObjects)
            Assert.Equal(Path.Combine(tempDir, "p") & "\Fresh\Project\Fresh.prj", main.filePath)
            Assert.True(File.Exists(main.filePath))
            Assert.True(Directory.Exists(Path.Combine(tempDir, "p") & "\Fresh\Scene"))
            Assert.Equal(main.filePath, main.fileHistory(0))
        End Using
    End Sub

    <Fact>
    Public Sub ProjectSavedAndOpenedAgainHoldsItsSetupGroupsPatternsAndScenes()
        Dim saved As String
        Dim sceneCount As Integer
        Using main = Started()
            Dim fixture As New setupObject With {.itemId = 1, .arrayIndex = 0, .addrIndex = 8, .x = 30, .y = 60}
            main.setupCanvasObjects.Add(fixture)
            main.fixtureSimulateFillColorList.Add(Color.White)
            main.fixtureSimulateFillColorAnotherList.Add(0)
            Assert.True(main.addNewGroupObject(main.groupList.Count + 1, New List(Of setupObject) From {fixture}, "FRONT"))
            main.addProgramByNewGroup(main.groupList.Count - 1)
            Dim scenes = CType(Member(main, "EventControl"), EventControl)
            scenes.addNewEventTimeLine()
            sceneCount = scenes.eventTimeLineList.Count

            ' Save as, then a change kept by Save.
            Answer(Sub() Menu(main, "ToolStripMenuItem_File_NewSave").PerformClick())
            main.addNewProgramList(True)
            Answer(Sub() Menu(main, "ToolStripMenuItem_File_Save").PerformClick())
            saved = main.filePath
        End Using

        ' Opened with File > Open; the dialog gives the path with this system's separator.
        Dim opened = saved.Replace("\"c, Path.DirectorySeparatorChar)
        Assert.True(File.Exists(opened), "Under Mono the program's paths need MONO_IOMAP=all.")
        Using main = Started()
            Dim asked = Answer(Sub() Menu(main, "ToolStripMenuItem_File_Load").PerformClick(), openPath:=opened)

            Assert.Contains(asked, Function(t) t.Contains("ファイルの読み込みが完了しました"))
            Dim fixture = Assert.Single(main.setupCanvasObjects)
            Assert.Equal({1, 8, 30, 60}, {fixture.itemId, fixture.addrIndex, CInt(fixture.x), CInt(fixture.y)})
            Assert.Equal({"NEW GROUP", "FRONT"}, main.groupList.Select(Function(g) g.name.Trim()).ToArray())
            Assert.Same(fixture, Assert.Single(main.groupList(1).items))
            Assert.Equal(2, main.programTimeLineNameList.Count)
            Assert.Equal(sceneCount, CType(Member(main, "EventControl"), EventControl).eventTimeLineList.Count)
            ' Saved with one separator, opened with the other: the recent files hold it once.
            Assert.Single(main.fileHistory)
        End Using
    End Sub

    <Fact>
    Public Sub RecentFilesOpenTheProjectSavedLast()
        Dim saved As String
        Using main = Started()
            Answer(Sub() Menu(main, "ToolStripMenuItem_File_NewSave").PerformClick())
            saved = main.filePath
        End Using

        Using main = Started()
            Dim asked = Answer(Sub() Menu(main, "ToolStripMenuItem_File_History").DropDownItems(0).PerformClick())

            Assert.Contains(asked, Function(t) t.Contains("ファイルの読み込みが完了しました"))
            Assert.Equal(saved, main.filePath)
        End Using
    End Sub

    <Fact>
    Public Sub RecentFileThatIsGoneLeavesTheList()
        Using main = Started()
            main.fileHistory.Add(Path.Combine(tempDir, "gone.prj"))
            main.GetType().GetMethod("updateFileHistoryDropDownList", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(main, Nothing)

            Dim asked = Answer(Sub() Menu(main, "ToolStripMenuItem_File_History").DropDownItems(0).PerformClick())

            Assert.Contains(asked, Function(t) t.Contains("見つかりませんでした"))
            Assert.Empty(main.fileHistory)
        End Using
    End Sub

    <Fact>
    Public Sub ColourHistoryIsKeptAcrossARestart()
        Using main = Started()
            main.addPaletteHistoryColor(1, Color.FromArgb(10, 20, 30), 40)
            main.addPaletteUserColor(5, Color.FromArgb(200, 100, 0), 7)
            Dim asked = Answer(Sub() Menu(main, "ToolStripMenuItem_File_Exit").PerformClick())
            Assert.Contains(asked, Function(t) t.Contains("アプリケーションを終了します"))
            Assert.True(main.IsDisposed)
        End Using

        Using main = Started()
            Assert.Equal({10, 20, 30, 40}, Assert.Single(main.paletteHistory(1)))
            Assert.Equal({200, 100, 0, 7}, Assert.Single(main.paletteUserColor(5)))
        End Using
    End Sub

    <Fact>
    Public Sub ExitCancelledKeepsTheWindowOpen()
        Using main = Started()
            Answer(Sub() Menu(main, "ToolStripMenuItem_File_Exit").PerformClick(), result:=DialogResult.Cancel)
            Assert.False(main.IsDisposed)
            Assert.True(main.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub OldColourHistoryWithoutHeaderIsRead()
        ' The old layout: one count byte and three RGB bytes a colour, for the first attribute only.
        Directory.CreateDirectory(Common.GetAppPath())
        Using main As New MainForm
            File.WriteAllBytes(Path.Combine(Common.GetAppPath(), CStr(GetType(MainForm).GetField("colorHistoryFile", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(main))), {1, 10, 20, 30})
            Answer(Sub()
                       main.Show()
                       Application.DoEvents()
                   End Sub)
            Assert.Equal({10, 20, 30, 0}, Assert.Single(main.paletteHistory(0)))
        End Using
    End Sub

End Class
