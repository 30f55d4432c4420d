' Writes the random-effect data to Effect\RANDOM_EFFECT.DAT, then checks the effect count against
' the target version's table limit.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ランダム設定のコンソール形式バイナリを生成し保存する
    ''' </summary>
    ''' <param name="projectPath">プロジェクトパス</param>
    ''' <returns>成功した場合True</returns>
    Private Function convertRandom(ByVal projectPath As String) As Boolean

        Dim rf As New List(Of Byte)
        rf.AddRange(createRandomData)

        '初期位置に出力
        openBinaryFile(projectPath & "\Effect\RANDOM_EFFECT.DAT", System.IO.FileMode.Create)

        ' FileMode.Create replaces any existing file, so each run rewrites it whole.
        binaryWriter.Write(rf.ToArray)
        closeBinaryFile()

        ' The file is written before this check, so a False result still leaves it on disk.
        If randomEffectNum > RandomMaxTables(convertTargetLediocVersion) Then
            Common.showOkDialog("", "プロジェクト全体に設定されたウェーブエフェクトが" & ControlChars.CrLf & _
                                "ターゲットバージョンでの設定可能最大数(" & RandomMaxTables(convertTargetLediocVersion) & ")を超えています。")
            Return False
        End If

        Return True
    End Function

End Class
