''' <summary>
''' Dialog holding default settings: a start index and five file names, four of them bitmaps and one
''' a CSV table. Load fills the defaults when the form is first shown, and OK closes it with
''' DialogResult.OK. The caller then reads the values through the getters, which return whatever the
''' controls hold at that moment.
''' </summary>
Public Class CsvDefaultSettingWindow

    '''=====================================================================================
    ''' <summary>
    ''' OKボタン押下イベント
    ''' </summary>
    ''' <remarks></remarks>
    '''=====================================================================================
    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' No field is checked here, so empty or edited boxes are passed on as they are, and a
        ' caller of ShowDialog receives OK.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    '''=====================================================================================
    ''' <summary>
    ''' ロードイベント
    ''' </summary>
    ''' <remarks></remarks>
    '''=====================================================================================
    Private Sub CsvDefaultSettingWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '初期値が必要な項目のみセット
        StartIndexNumericUpDown.Value = 5
        ' The defaults are bare file names without a folder, and nothing here checks that the
        ' files exist.
        OnBmpTextBox.Text = "HID-1.bmp"
        OffBmpTextBox.Text = "HID-0.bmp"
        ErrorBmpTextBox.Text = "HID-e.bmp"
        DmxBmpTextBox.Text = "HID-S.bmp"
        ' Load runs on the first show, so reading the getters before then returns the designer
        ' values instead of these defaults.
        TableTextBox.Text = "luxDUELL750_1.csv"
    End Sub

    '''=====================================================================================
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    '''=====================================================================================
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Set after InitializeComponent so it overrides any designer position; CenterParent
        ' centres the form on its owner when it is shown with ShowDialog.
        Me.StartPosition = FormStartPosition.CenterParent
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    '''=====================================================================================
    ''' <summary>
    ''' スタートインデックス番号を返却
    ''' </summary>
    ''' <returns>
    ''' スタートインデックス番号
    ''' </returns>
    ''' <remarks></remarks>
    '''=====================================================================================
    Public Function getStartIndexNum() As Integer
        ' NumericUpDown.Value is a Decimal, and Convert.ToInt32 rounds halves to even, so 2.5
        ' becomes 2 and 3.5 becomes 4, while the default 5 comes back as 5.
        Return Convert.ToInt32(StartIndexNumericUpDown.Value)
    End Function

    '''=====================================================================================
    ''' <summary>
    ''' ON時BMPを返却
    ''' </summary>
    ''' <returns>
    ''' ON時BMP
    ''' </returns>
    ''' <remarks></remarks>
    '''=====================================================================================
    Public Function getOnBmpText() As String
        ' The text is returned untrimmed, so surrounding spaces or an empty box reach the caller
        ' unchanged.
        Return OnBmpTextBox.Text
    End Function

    '''=====================================================================================
    ''' <summary>
    ''' OFF時BMPを返却
    ''' </summary>
    ''' <returns>
    ''' OFF時BMP
    ''' </returns>
    ''' <remarks></remarks>
    '''=====================================================================================
    Public Function getOffBmpText() As String
        Return OffBmpTextBox.Text
    End Function

    '''=====================================================================================
    ''' <summary>
    ''' エラー時BMPを返却
    ''' </summary>
    ''' <returns>
    ''' エラー時BMP
    ''' </returns>
    ''' <remarks></remarks>
    '''=====================================================================================
    Public Function getErrorBmpText() As String
        ' Like the other getters, this reads the live control, so the value reflects any edit made
        ' before OK.
        Return ErrorBmpTextBox.Text
    End Function

    '''=====================================================================================
    ''' <summary>
    ''' DMXシーン再生中BMPを返却
    ''' </summary>
    ''' <returns>
    ''' DMXシーン再生中BMP
    ''' </returns>
    ''' <remarks></remarks>
    '''=====================================================================================
    Public Function getDmxBmpText() As String
        Return DmxBmpTextBox.Text
    End Function

    '''=====================================================================================
    ''' <summary>
    ''' 特性テーブルCSVファイル名を返却
    ''' </summary>
    ''' <returns>
    ''' 特性テーブルCSVファイル名
    ''' </returns>
    ''' <remarks></remarks>
    '''=====================================================================================
    Public Function getTableText() As String
        ' The table name is returned as typed, with no check that it ends in .csv.
        Return TableTextBox.Text
    End Function

End Class
