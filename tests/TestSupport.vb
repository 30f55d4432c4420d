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
    ''' Mono's file dialog reopens the folder chosen last and hangs when that folder is gone: a test
    ''' that opens a file dialog after a chosen folder may have been deleted forgets that folder here.
    ''' </summary>
    Public Sub ForgetFileDialogFolder()
        Dim config As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")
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

    Private Const MEMBER_FLAGS As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    Public Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, MEMBER_FLAGS).Invoke(target, args)
    End Function

    ''' <summary>A member of a form: Friend WithEvents controls are properties, plain Dim members fields.</summary>
    Public Function Member(o As Object, name As String) As Object
        Dim p As Reflection.PropertyInfo = o.GetType().GetProperty(name, MEMBER_FLAGS)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType().GetField(name, MEMBER_FLAGS).GetValue(o)
    End Function

    ''' <summary>The texts of a control's controls, all levels down.</summary>
    Public Function Texts(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x.Text}.Concat(Texts(x)))
    End Function

End Module
