''' <summary>
''' A version picker: the combo box starts on its first entry, OK closes with an OK result, and
''' getSelectVersionIndex turns the chosen entry into a version index through a fixed table.
''' </summary>
Public Class SelectLediocVersionWindow

    ''' <summary>
    ''' Maps a combo position to a version index, for example entry 2 gives 1 and entry 0 gives 4.
    ''' </summary>
    Dim targetVersionIndexTables() As Integer = {4, 3, 1, 0}
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub SelectLediocVersionWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Preselecting entry 0 keeps SelectedIndex valid, so an untouched dialog yields 4.
        LediocVersionComboBox.SelectedIndex = 0
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Public Function getSelectVersionIndex() As Integer

        ' SelectedIndex must be 0 to 3, or the array access throws IndexOutOfRangeException.
        Return targetVersionIndexTables(LediocVersionComboBox.SelectedIndex)

    End Function

End Class
