''' <summary>
''' Collects a project name and a parent folder, and shows the full project path as the folder held
''' in path, a backslash and the name. An init overload fills both before the form is shown, and the
''' name box and browse button rebuild the full path. OK closes with DialogResult.OK only for a
''' non-blank name, after confirming overwrite of an existing folder.
''' </summary>
Public Class CreateProjectWindow

    Dim path As String

    Private Sub CreateProjectWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    '引数ありのinit
    Public Sub init(setPath)
        ' setPath must contain a backslash. For C:\work\demo.prj, path becomes C:\work and the
        ' name becomes demo, and the name box's TextChanged then sets the full path to
        ' C:\work\demo, so path must be set first.
        path = setPath.substring(0, setPath.LastIndexOf("\"c))
        saveDirectoryPath.Text = path
        projectNameTextBox.Text = setPath.Substring(setPath.LastIndexOf("\"c) + 1).Split("."c)(0)
    End Sub

    '引数なしのinit
    Public Sub init()
        ' If the name box is already empty, no TextChanged fires and the path box keeps the bare
        ' desktop folder.
        path = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        saveDirectoryPath.Text = path
        'プロジェクト名には初期値を入れない
        projectNameTextBox.Text = ""
    End Sub

    Private Sub okButton_Click(sender As Object, e As EventArgs) Handles okButton.Click
        '実行ボタンが押下されたら、プロジェクト名と保存先を保持して本フォームを閉じる
        'プロジェクト名が blank だったらその旨を通知して処理を終了する。
        If (projectNameTextBox.Text.Trim().Length <= 0) Then
            Common.showOkDialog("注意", "プロジェクトネームが空欄です。")
            projectNameTextBox.Text = ""
            Exit Sub
        Else
            '同じ名前のフォルダが存在していた場合は上書きの最終確認
            If (IO.Directory.Exists(saveDirectoryPath.Text)) Then
                ' The check uses the full project path from the path box, so it asks only when a
                ' folder with the project's own name already exists.
                If (Common.showOkCancelDialog("注意", "指定フォルダに同じ名前のプロジェクトが存在します。" + vbNewLine + "上書きして宜しいですか？") = DialogResult.Cancel) Then
                    Exit Sub
                End If
            End If
        End If

        DialogResult = DialogResult.OK

        Me.Close()
    End Sub

    Private Sub cancel_button_Click(sender As Object, e As EventArgs) Handles cancel_button.Click
        '本フォームを閉じる
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub referenceButton_Click(sender As Object, e As EventArgs) Handles referenceButton.Click
        '参照ボタン押下時の動作（ディレクトリ選択ダイアログボックスを表示）
        Using ofd As New FolderBrowserDialog
            '説明文を指定
            ofd.Description = "保存先のディレクトリを選択してください"
            'デスクトップフォルダを選択可能とする
            ofd.RootFolder = Environment.SpecialFolder.Desktop

            If (ofd.ShowDialog() = DialogResult.OK) Then
                '選択されたらパス名を取得して保存先のテキストボックを変更
                path = ofd.SelectedPath
                saveDirectoryPath.Text = path + "\" + getProjectName()
            End If
        End Using
    End Sub

    Public Function getProjectPath() As String
        Return saveDirectoryPath.Text
    End Function

    Private Sub projectNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles projectNameTextBox.TextChanged
        saveDirectoryPath.Text = path + "\" + getProjectName()
    End Sub

    Private Sub saveDirectoryPath_KeyPress(sender As Object, e As KeyPressEventArgs) Handles saveDirectoryPath.KeyPress
        ' Typed characters are discarded, so the path changes only through the name box and the
        ' browse button.
        e.Handled = True
    End Sub

    Public Sub setProjectName(str As String)
        projectNameTextBox.Text = str
    End Sub

    Public Function getProjectName() As String
        Return projectNameTextBox.Text
    End Function

End Class
