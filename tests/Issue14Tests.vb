Imports System.Text

' Issue 14: the RDM CSV and the recent files, from the program's start.
Public Class Issue14Tests
    Implements IDisposable

    ' Under Mono the application data folder follows XDG_CONFIG_HOME and the desktop XDG_DESKTOP_DIR.
    Private ReadOnly tempDir As String = Path.Combine(Path.GetTempPath(), "issue14_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly saved As String() = {Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), Environment.GetEnvironmentVariable("XDG_DESKTOP_DIR")}

    Public Sub New()
        Directory.CreateDirectory(tempDir)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(tempDir, "config"))
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", tempDir)
        ForgetFileDialogFolder()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", saved(0))
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", saved(1))
        Directory.Delete(tempDir, True)
    End Sub

    ' Runs action; Mono's file dialog gets fileName, the project dialog the name "proj1", the rest OK.
    Private Shared Sub Answer(action As Action, Optional fileName As String = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Modal OrElse f.DialogResult <> DialogResult.None Then Continue For
                                       If f.GetType().Name = "DialogForm" Then
                                           If f.Visible Then
                                               f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                               DirectCast(f.AcceptButton, Button).PerformClick()
                                           End If
                                           Continue For
                                       End If
                                       If TypeOf f Is CreateProjectWindow Then f.Controls.Find("projectNameTextBox", True)(0).Text = "proj1"
                                       f.DialogResult = DialogResult.OK
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RdmCsvQuotesTheDeviceLabel()
        Dim csv As String = Path.Combine(tempDir, "rdm.csv")
        Using main = LoadedMain()
            main.RdmDeviceList(0).Add(New RdmDeviceObject With {.UID = {0, 1, 2, 3, 4, 5}, .DeviceLabel = "Wash,W 2", .DmxStartAddress = 1, .DmxFootprint = 3})
            DirectCast(Member(main, "RdmControl"), RdmControl).createRdmDataGridView()
            ' The button shows on the RDM tab only: its Click is raised as Windows Forms raises it.
            Answer(Sub() CallPrivate(Member(main, "RdmSaveCsvButton"), "OnClick", EventArgs.Empty), csv)
        End Using

        Assert.Equal("1,000102030405,""Wash,W 2"",1,3,0,接続,OFF", File.ReadAllLines(csv, Encoding.GetEncoding("shift_jis"))(1))
    End Sub

    <Fact>
    Public Sub RecentFilesHoldAProjectOnceWhenMadeThenOpened()
        Using main = LoadedMain()
            Answer(Sub() DirectCast(Member(main, "ToolStripMenuItem_File_New"), ToolStripMenuItem).PerformClick())
            Answer(Sub() DirectCast(Member(main, "ToolStripMenuItem_File_Load"), ToolStripMenuItem).PerformClick(),
                   main.filePath.Replace("\"c, Path.DirectorySeparatorChar))

            Assert.Equal(1, DirectCast(Member(main, "ToolStripMenuItem_File_History"), ToolStripMenuItem).DropDownItems.Count)
        End Using
    End Sub

End Class
