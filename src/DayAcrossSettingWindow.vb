''' <summary>
''' Modal dialog that lets the user switch the day-boundary base between mode 0 and mode 1, and
''' refuses the switch when the main form reports scenes that would conflict with it. The caller
''' passes in the main form with setMain and the current mode with setMode before showing the
''' dialog. The radio-button handlers keep select_mode current. okButton_Click compares select_mode
''' with init_mode and asks main.checkSceneAcrossDay to validate any change, and getNewDayAcrossMode
''' returns the chosen mode. init_mode is only written by setMode, so it is the reference for
''' whether anything changed.
''' </summary>
Public Class DayAcrossSettingWindow
    Private main As MainForm
    Private init_mode, select_mode As Integer
    Private ok_cancel As Boolean

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Private Sub DayAcrossSettingWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' While the flag is set, one close attempt is swallowed and the flag is cleared, so the
        ' next close goes through.
        If ok_cancel Then
            '/// OK,キャンセル押下時に閉じる際にフォームの動作を保留にするための処理
            ok_cancel = False
            e.Cancel = True
        End If
    End Sub

    '/// 親フォーム(Main)を設定します.
    Public Sub setMain(ByVal _main As MainForm)
        main = _main
    End Sub

    '/// 表示する基点設定表示を指定します.
    Public Sub setMode(ByVal _mode As Integer)
        ' Both fields start equal, so pressing OK without touching the radio buttons counts as no
        ' change and returns Cancel.
        init_mode = _mode
        select_mode = _mode

        ' A mode other than 0 or 1 leaves both buttons unchecked.
        DayAcrossSettingRadioButton_0.Checked = (select_mode = 0)
        DayAcrossSettingRadioButton_1.Checked = (select_mode = 1)
    End Sub

    '/// OKボタン押下時のイベントを定義します.
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' Cleared first so that the close caused by setting DialogResult below is not cancelled by
        ' FormClosing.
        ok_cancel = False
        If init_mode = select_mode Then
            ' No change of mode: the dialog closes with Cancel and main.checkSceneAcrossDay is
            ' never called.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            Dim checktime As Integer
            Dim currentdaystr As String
            '/// 新旧モードに応じた日またぎチェックを実施
            If select_mode = 0 Then
                checktime = Common.timeCodeStringToInteger("15:59:59.9", 10)
                currentdaystr = "23:59:59.9～00:00:00.0" '/// 23:59:59.9～00:00:00.0
            Else
                checktime = Common.timeCodeStringToInteger("07:59:59.9", 10)
                currentdaystr = "07:59:59.9～08:00:00.0"
            End If

            ' An empty string means no scene conflicts with the new base; any other text is the
            ' reason, shown to the user below.
            Dim result_message As String = main.checkSceneAcrossDay(checktime, currentdaystr)
            If result_message.Equals("") Then
                '/// 問題が無ければOKで戻ります
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                '/// 基点変更によって問題が発生している場合はOKボタンを押せません.
                result_message = result_message + vbCrLf + "上記原因により基点時間変更処理が実行できませんでした。"
                Using okDialog As RichTextOkDialog = New RichTextOkDialog
                    okDialog.setParameter("注意", result_message)
                    okDialog.ShowDialog()
                End Using
                ' None keeps this dialog open, so the user can pick the other mode or cancel.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            End If
        End If

    End Sub

    '/// ラジオボタン(00:00 (00:00～23:59))クリックアクションを定義します.
    Private Sub DayAcrossSettingRadioButton_0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DayAcrossSettingRadioButton_0.CheckedChanged
        ' Value 0 matches Def.DayAcrossMode.ZERO.
        select_mode = 0
    End Sub

    '/// ラジオボタン(08:00 (08:00～07:59))クリックアクションを定義します.
    Private Sub DayAcrossSettingRadioButton_1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DayAcrossSettingRadioButton_1.CheckedChanged
        ' Value 1 matches Def.DayAcrossMode.EIGHT.
        select_mode = 1
    End Sub

    '/// OKダイアログのOK押下時に利用する選択された新基点設定を返します.
    Public Function getNewDayAcrossMode() As Integer
        ' After an OK result this always differs from the mode given to setMode, since OK is only
        ' set when the two differ.
        Return select_mode
    End Function
End Class
