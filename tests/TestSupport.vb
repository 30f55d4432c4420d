' Shared by the tests: the runs are sequential, as the program's windows live on one UI thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestSupport

    ''' <summary>
    ''' Runs action; every modal dialog it opens (the program's dialogs and message boxes) is answered
    ''' with result. Returns the title and texts of each dialog answered, in order.
    ''' </summary>
    Public Function AnswerDialogs(action As Action, Optional result As DialogResult = DialogResult.OK) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.DialogResult = DialogResult.None Then
                                           seen.Add(f.Text & " " & String.Join(" ", AllTexts(f)))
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
    ''' Mono's file dialog reopens the folder chosen last and hangs when that folder is gone: a test
    ''' that opens a file dialog after a chosen folder may have been deleted forgets that folder here.
    ''' </summary>
    Public Sub ForgetFileDialogFolder()
        Dim config As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")
        If config IsNot Nothing Then config.GetMethod("RemoveClassValue").Invoke(Nothing, {"FileDialog", "LastFolder"})
    End Sub

    Private Function AllTexts(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x.Text}.Concat(AllTexts(x)))
    End Function

End Module
