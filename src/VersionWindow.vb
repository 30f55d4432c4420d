''' <summary>
''' ヘルプ > バージョン情報。アプリケーションと接続中コントローラのバージョンを表示する。
''' </summary>
Public Class VersionWindow

    ''' <summary>
    ''' lediocVersion は接続中コントローラのバージョン文字列。未接続なら空のまま表示される。
    ''' </summary>
    Public Sub setVersionText(ByVal appVersion As String, ByVal lediocVersion As String)
        appVersionLabel.Text = "アプリケーション Ver." & appVersion
        lediocVersionLabel.Text = "コントローラ Ver." & lediocVersion
    End Sub

End Class
