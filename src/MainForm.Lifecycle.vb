Imports System.IO
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' フォームのメインロードメソッド
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>フォームロード</remarks>
    Private Sub MainForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        'アプリケーション例外スロー時のイベントハンドラを追加
        AddHandler Application.ThreadException, AddressOf Application_ThreadException
        ' Thread.GetDomain() returns the current AppDomain, so this handler catches exceptions on
        ' any thread, while ThreadException above only covers the Windows Forms UI thread; both
        ' paths end in ShowErrorMessage.
        AddHandler System.Threading.Thread.GetDomain().UnhandledException, AddressOf Application_UnhandledException

        '中央起動
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.CenterToScreen()

        '表示倍率取得
        windowWidthMag = Me.Size.Width / 960
        ' These are ratios of the loaded form size to 960 by 610; a form 1440 wide gives
        ' windowWidthMag 1.5, which later scales SplitContainer1.Panel1MinSize.
        windowHeightMag = Me.Size.Height / 610

        '初期設定
        setEditMode(Def.EDIT_MODE.REAL_TIME)
        ToolStripMenuItem_Setting_GraphShape_Ellipse.Checked = False
        ToolStripMenuItem_Setting_GraphShape_TrueCircle.Checked = True
        drawGraphShape = 0
        isFormClosing = False
        loadComp = False

        '本体メニューを一番最初に作る
        paletteWindow = New ColorPaletteWindow(Me)
        ' The palette window gets its own Image instance; palette_icon further down loads the same
        ' file again for the drag-preview panel.
        paletteWindow.setImage(Image.FromFile(Path.Combine(GetExePath(), "palette.png")))

        onePaletteWindow = New OneChannelColorPalette(Me)
        rgwPaletteWindow = New RgwColorPalette(Me)

        '[2019/10/03]
        'setupWindowの生成コードを移動した
        SetupWindow.setMain(Me)
        ' frmMy keeps a reference to this form for code that reads it from outside the instance.
        frmMy = Me

        '[2020/11/7]
        'テキスト描画用
        ft = New Font("MS UI Gothic", 8)
        '[2020/12/2]
        '内部変更に対応
        byteBuffer = New ByteBuffer(0)

        '調整用
        simulateMagnification = 1

        isGrabEffect = False
        fInputpropertyCtrl = False
        grabObjectId = -1

        '[2023/06/14]
        '画面定義をdesignerからコードに移動
        Me.SuspendLayout()

        'ドラッグ時表示用パネル
        grabColorPanel = New customPanel
        grabColorPanel.Size = New Size(20, 20)
        AddHandler grabColorPanel.Paint, AddressOf Me.grabColorPanel_paint
        grabColorPanel.Visible = False
        Me.Controls.Add(grabColorPanel)

        grabProgramPanel = New customPanel
        grabProgramPanel.Size = New Size(100, 20)
        AddHandler grabProgramPanel.Paint, AddressOf Me.grabProgramPanel_paint
        grabProgramPanel.Visible = False
        Me.Controls.Add(grabProgramPanel)

        grabItemPanel = New customPanel
        AddHandler grabItemPanel.Paint, AddressOf Me.grabItemPanel_paint
        grabItemPanel.Visible = False
        Me.Controls.Add(grabItemPanel)

        programPanelOutGrabObjectPanel = New customPanel
        AddHandler programPanelOutGrabObjectPanel.Paint, AddressOf Me.programPanelOutGrabObjectPanel_paint
        programPanelOutGrabObjectPanel.Visible = False
        Me.Controls.Add(programPanelOutGrabObjectPanel)

        Me.ResumeLayout()

        'イベントテスト
        Me.EventControl.setMain(Me)
        ' The event, RDM and SMPTE controls all need setMain before use; their setTimePunc values
        ' differ (10, 10 and 30), so timing in each control follows its own value.
        Me.EventControl.setTimePunc(10)

        Me.RdmControl.setMain(Me)
        Me.RdmControl.setTimePunc(10)

        SmpteEventControl.setMain(Me)
        SmpteEventControl.setTimePunc(30)

        Me.fTimerScrollRun = False
        ' scrollTimer runs from load onward at 300 ms; scrollTimerMode is set to -1 further down
        ' before any tab is initialised.
        scrollTimer.Interval = 300
        scrollTimer.Enabled = True
        palette_icon = Image.FromFile(Path.Combine(GetExePath(), "palette.png"))
        setupCanvas.ContextMenuStrip = setupCanvasContextMenuStrip
        patchCanvas_One.ContextMenuStrip = patchCanvasContextMenuStrip
        patchCanvas_Two.ContextMenuStrip = patchCanvasContextMenuStrip

        'パターン・イベント画面のプロパティ設定
        updateGraphHtrackBar()

        '接続確認用
        grabCheck = False
        ' The status label starts as not connected in red; PortCheckTimer, enabled just below, is
        ' what drives connection checks afterward.
        statusLabel = New ToolStripStatusLabel()
        statusLabel.Text = "未接続"
        statusLabel.ForeColor = Color.Red
        StatusStrip.Items.Add(statusLabel)

        PortCheckTimer.Enabled = True
        ' Enabled is set before Interval, so the timer is already running when its period becomes
        ' 5 ms.
        PortCheckTimer.Interval = 5

        'シミュレート
        alwaysSimulate = True

        'ファイル名
        filePath = "無題"
        updateFormTitle()

        ' mainMode must agree with the selected tab index, because KeyDown and FormClosing branch
        ' on mainMode; updateMainCtrlTabMode applies the pair.
        MainCtrlTab.SelectedIndex = 0 'setupViewに最初はしておく
        mainMode = 0
        updateMainCtrlTabMode()

        SimulationControlPanel.updateTimeCode(0, time_punc)
        isSimulate = False


        '//セットアップ画面の色盤を作る
        Dim setupColorBoxY As Double = -10

        setupLibraryItemCanvas.SuspendLayout()
        Dim itemCount As Integer = 0
        Dim lineCount As Integer = 0
        ' Every library entry gets an image, a control and mouse handlers, even when
        ' setupObjectViewFlag hides it; setupObjectImages keeps the same indices, which
        ' grabItemPanel_paint relies on.
        For objectIdx = 0 To setupObjectImageNameTables.Length - 1
            setupObjectImages.Add(Image.FromFile(Path.Combine(GetExePath(), setupObjectImageNameTables(objectIdx))))
            setupLibraryItems.Add(New SetupLibraryItem())
            setupLibraryItems(objectIdx).Name = "SetupLibraryItem_" + CStr(objectIdx + 1)
            ' itemCount is reset to 0 after each visible item, so x stays 25 and each visible item
            ' takes the next row; a hidden item takes the row the next visible item will use, e.g.
            ' visible, hidden, visible lands on rows 0, 1, 1.
            setupLibraryItems(objectIdx).Location = New Point(25 + (setupLibraryItems(objectIdx).Width * itemCount), 6 + (setupLibraryItems(objectIdx).Height * lineCount))
            setupLibraryItems(objectIdx).ItemIcon.BackgroundImage = setupObjectImages(objectIdx)
            setupLibraryItems(objectIdx).ItemIcon.Size = setupObjectImages(objectIdx).Size
            setupLibraryItems(objectIdx).nameLabel.Text = setupObjectNameTables(objectIdx)
            setupLibraryItems(objectIdx).channelLabel.Text = setupObjectChannelStrs(objectIdx)

            setupLibraryItems(objectIdx).Visible = setupObjectViewFlag(objectIdx)

            AddHandler setupLibraryItems(objectIdx).ctrlMouseDown, AddressOf SetupLibraryItems_MouseDown
            AddHandler setupLibraryItems(objectIdx).ctrlMouseDoubleClick, AddressOf SetupLibraryItems_MouseDoubleClick
            AddHandler setupLibraryItems(objectIdx).ctrlMouseMove, AddressOf SetupLibraryItems_MouseMove
            AddHandler setupLibraryItems(objectIdx).ctrlMouseUp, AddressOf SetupLibraryItems_MouseUp

            If setupObjectViewFlag(objectIdx) = True Then
                itemCount += 1

                If itemCount >= 1 Then
                    lineCount += 1
                    itemCount = 0
                End If
            End If
        Next
        ' The canvas height counts all items, hidden ones included, as item height times (count
        ' minus one) plus 10; index 0 must exist, so the name tables may not be empty.
        setupLibraryItemCanvas.Height = (setupLibraryItems(0).Height * (setupLibraryItems.Count - 1)) + 10
        setupLibraryItemCanvas.Controls.AddRange(setupLibraryItems.ToArray)
        setupLibraryItemCanvas.ResumeLayout()

        'ここパッチでのアイテム入れ替え処理として使える
        setupLibraryItemSelectIndex = -1
        setupLibraryItemGrabIndex = -1
        setupCanvasItemGrabIndex = -1
        setSetupBgImageAlpha(1)
        setSetupBgImageSize(1)
        setupBgImage = Nothing
        setupBgImagePoint = New Point(0, 0)

        Me.SetStyle(ControlStyles.ResizeRedraw, True)

        'グループのパッチアドレス初期化
        For patchIdx = 0 To patchAddrMapData.Length - 1
            ' -1 marks every patch address slot as unassigned before any group is created.
            patchAddrMapData(patchIdx) = -1
        Next

        canvasClickObjectArrayIndex = -1


        'シミュレート起動時の状態を記録するリストを初期化する
        For fmIdx = 0 To 5
            ' Six lists, one per index 0 to 5, mirroring the six palette history and user color
            ' lists created below.
            userEffectList.Add(New List(Of Object))
        Next

        'デフォルトグループ追加
        addNewGroupObject(1, Nothing, "NEW GROUP", True)

        'デフォルトプログラムリスト追加
        addNewProgramList(True)
        activeProgramIndex = 0
        ProgramListBox.SelectedIndex = activeProgramIndex
        changeActiveProgram(activeProgramIndex, activeProgramIndex)

        isGrabSetupObject = False

        fDrawRangeRect = False

        '履歴ファイル準備
        If Directory.Exists(GetAppPath()) = False Then
            ' GetAppPath() holds both the color history and the file history files, so it must
            ' exist before either is created or read.
            Directory.CreateDirectory(GetAppPath())
        End If

        '色履歴ファイル
        Dim byteIdx As Integer = 0
        '色履歴ファイルがない場合は作る
        If File.Exists(GetAppPath() & "\" & colorHistoryFile) = False Then
            Dim ppp As FileStream = Nothing
            Try
                Try
                    ' An empty history file is created when none exists; reading it gives zero
                    ' bytes, which fails the header length check, and the legacy branch then finds
                    ' nothing to read, so the palettes start empty.
                    ppp = File.Create(GetAppPath() & "\" & colorHistoryFile)
                Finally
                    If ppp IsNot Nothing Then
                        ppp.Close()
                    End If
                End Try
            Finally
                If ppp IsNot Nothing Then
                    DirectCast(ppp, IDisposable).Dispose()
                End If
            End Try
        End If

        For objectId = 0 To 5
            ' These lists must exist before parsing, since addPaletteHistoryColor and
            ' addPaletteUserColor receive object ids 0 to 5 from the file; FormClosing writes one
            ' block per list.
            paletteHistory.Add(New List(Of Integer()))
            paletteUserColor.Add(New List(Of Integer()))
        Next

        '色履歴読み込み
        readFile(GetAppPath() & "\" & colorHistoryFile)

        Dim fldIsError As Boolean = False
        Dim histArray As Byte() = byteBuffer.toArray

        ' Anything shorter than the 23-byte header text is treated as the legacy format.
        If histArray.Count < "COLORCONTROLLER_HISTORY".Count Then
            fldIsError = True 'パスだけ
        End If

        If fldIsError = False Then
            byteIdx = 0
            ' The current format begins with the 23-byte UTF-8 text written by FormClosing, then a
            ' two-character version; a mismatch also falls back to the legacy branch.
            Dim fcText As String = Encoding.UTF8.GetString(histArray, 0, "COLORCONTROLLER_HISTORY".Count)
            byteIdx += "COLORCONTROLLER_HISTORY".Count
            If fcText.Equals("COLORCONTROLLER_HISTORY") = False Then
                fldIsError = True 'パスだけ
            End If
        End If

        If fldIsError = False Then
            ' The two version characters are parsed as a decimal integer, so "04" gives 4;
            ' non-digit characters make Integer.Parse throw FormatException, which is not caught
            ' here.
            Dim fileVersion As Integer = Integer.Parse(Encoding.UTF8.GetString(histArray, byteIdx, "04".Count))
            byteIdx += "04".Count

            Dim objectCount As Integer = 0 'レガシーデータの可能性あり、この段階では生成済みのグループ数は不定数のため検証
            ' The version selects how many object blocks to read: a version inside
            ' FixtureAttrMaxTable reads FixtureAttrMaxTable(version) blocks (the loop is 0 To
            ' value minus one), and a larger version reads FixtureAttrMaxTable's last value plus
            ' one blocks.
            If fileVersion <= FixtureAttrMaxTable.Count - 1 Then
                objectCount = FixtureAttrMaxTable(fileVersion) - 1
            Else
                objectCount = FixtureAttrMaxTable(FixtureAttrMaxTable.Count - 1)
            End If

            Dim objectId As Integer = 0
            Dim colorCount As Integer = 0
            Dim colorIdx As Integer = 0
            Try
                If byteIdx < "COLORCONTROLLER_HISTORY".Count + "04".Count Then
                Else
                    ' Each block is a 4-byte count written by BitConverter, then count entries of
                    ' four bytes: red, green, blue, and a fourth byte passed to the add call; user
                    ' color blocks follow all history blocks in the same layout.
                    For objectId = 0 To objectCount
                        colorCount = BitConverter.ToInt32(histArray, byteIdx)
                        byteIdx += 4
                        For colorIdx = 0 To colorCount - 1
                            Dim c As Color = Color.FromArgb(histArray(byteIdx), histArray(byteIdx + 1), histArray(byteIdx + 2))
                            addPaletteHistoryColor(objectId, c, histArray(byteIdx + 3))
                            byteIdx += 4
                        Next
                    Next

                    'ユーザー色
                    For objectId = 0 To objectCount
                        colorCount = BitConverter.ToInt32(histArray, byteIdx)
                        byteIdx += 4
                        For colorIdx = 0 To colorCount - 1
                            Dim c As Color = Color.FromArgb(histArray(byteIdx), histArray(byteIdx + 1), histArray(byteIdx + 2))
                            addPaletteUserColor(objectId, c, histArray(byteIdx + 3))
                            byteIdx += 4
                        Next
                    Next
                End If
            Catch ex As ArgumentException
                'レガシー履歴データ
                Common.putLog("read history error")
            End Try

        Else 'レガシーファイルの場合はすべてのパレット履歴変数を使用デフォルト値で初期化
            ' The legacy layout only fills object 0: one count byte, then count RGB triples as
            ' opaque colors with 0 as the fourth value, first for history and then, if bytes
            ' remain, for user colors.
            byteIdx = 0
            If byteBuffer.Count > 0 Then
                'REDMONO履歴
                Dim colorCount As Integer
                Dim colorIdx As Integer
                colorCount = byteBuffer.getValue(byteIdx)
                byteIdx += 1
                For colorIdx = 0 To colorCount - 1
                    Dim c As Color = Color.FromArgb(255, byteBuffer.getValue(byteIdx + 0), byteBuffer.getValue(byteIdx + 1), byteBuffer.getValue(byteIdx + 2))
                    addPaletteHistoryColor(0, c, 0)
                    byteIdx += 3
                Next
            End If


            ' The user color section is optional; it is read only when the history section did not
            ' consume the whole buffer.
            If byteIdx < byteBuffer.Count Then
                'REDMONOユーザー
                Dim colorCount As Integer
                Dim colorIdx As Integer
                colorCount = byteBuffer.getValue(byteIdx)
                byteIdx += 1
                For colorIdx = 0 To colorCount - 1
                    Dim c As Color = Color.FromArgb(255, byteBuffer.getValue(byteIdx + 0), byteBuffer.getValue(byteIdx + 1), byteBuffer.getValue(byteIdx + 2))
                    addPaletteUserColor(0, c, 0)
                    byteIdx += 3
                Next
            End If
        End If

        'ファイル履歴ファイルを確認し、なければ作る
        If File.Exists(GetAppPath() & "\" & fileHistoryFile) = False Then
            Dim ppp As FileStream = Nothing
            Try
                ' As with the color history, a missing file history is created empty; readFile
                ' then yields zero bytes and no paths are added.
                ppp = File.Create(GetAppPath() & "\" & fileHistoryFile)
            Finally
                If ppp IsNot Nothing Then
                    DirectCast(ppp, IDisposable).Dispose()
                End If
            End Try
        End If
        readFile(GetAppPath() & "\" & fileHistoryFile)
        byteIdx = 0
        ' The layout is one count byte followed by that many strings; readString is given byteIdx
        ' and Buffer to take each path in turn.
        If byteBuffer.Count > 1 Then
            Dim fileCount As Integer = byteBuffer.getValue(byteIdx)
            byteIdx += 1
            For fileIdx = 0 To fileCount - 1
                'パス追加
                fileHistory.Add(CStr(readString(byteBuffer.Buffer, byteIdx)))
            Next

        End If

        '[2018/11/21]
        scrollTimerMode = -1

        ' Selecting each tab 0 to 7 once makes updateMainCtrlTabMode set up every tab's contents
        ' before the setup tab is selected again.
        For tabIdx = 0 To 7
            'タブ内容を初期化するために選択
            MainCtrlTab.SelectedIndex = tabIdx
            updateMainCtrlTabMode()
        Next

        '初期タブはセットアップに
        MainCtrlTab.SelectedIndex = 0
        updateMainCtrlTabMode()

        '右クリックメニュー用　パッチ内オブジェクト削除に使用
        '数値は本体オブジェクト
        programPanelOutGrabObjectListIndex = -1
        userEffectSelectIndex = -1

        ' The setup drawing scale comes from setupScaleTable at the trackbar's current position,
        ' so the trackbar range must stay within the table.
        setupDrawingScale = setupScaleTable(SetupScaleTrackBar.Value)

        'キャンバス描画準備
        loadComp = True

        If True Then

            viewMainProgramTimeLine.setMain(Me)

            viewMainProgramTimeLine.nameLabel.Visible = False
            ' The main program timeline hides its name label and renders contents; updatePanelSize
            ' is called again after the file history and template state are updated.
            viewMainProgramTimeLine.setCtrlMode(1)
            viewMainProgramTimeLine.fContentsRender = True
            viewMainProgramTimeLine.updatePanelSize()
            TimePatternButton_7.Checked = True

        End If

        updateFileHistoryDropDownList()
        switchTemplateControlState()

        viewMainProgramTimeLine.updatePanelSize()
        For groupIdx = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(groupIdx).updatePanelSize()
        Next

        fLoadingProject = False
        fTemplateView = True
        setupPatternViewGroupIndex = -1

        ' The active timeline label starts at time code 0 in H:m:s:f form using time_punc.
        activeTimelineLabel.Text = timeCodeIntegerToString(0, time_punc, "H:m:s:f", False)

        connectIP = "0.0.0.0"
        connectSettingIP = "0.0.0.0"
        connectSettingPort = 62024
        connectPort = 0
        connectType = 0
        fConnectEther = False
        ToolStripMenuItem_Communication_ConnectType_USB.Checked = True

        fControllStatus = False

        updateProgramTimeLineListSize()

        ' Both System.Timers.Timer objects are created with a 5000 ms interval and handlers but
        ' not started here; their Elapsed callbacks run on a thread-pool thread, not the UI
        ' thread.
        tcpTimeoutTimer = New System.Timers.Timer()
        tcpTimeoutTimer.Interval = 5000
        'timerイベントイベントハンドラ登録
        AddHandler tcpTimeoutTimer.Elapsed, AddressOf TimeoutCallback

        'LediocVer5.0.3ドットの内部処理にて送信した電文を
        '処理できるAndroid端末がとても遅いため、受信処理を遅らせる
        splitReceiveTimeoutTimer = New System.Timers.Timer()
        splitReceiveTimeoutTimer.Interval = 5000
        'timerイベントイベントハンドラ登録
        AddHandler splitReceiveTimeoutTimer.Elapsed, AddressOf splitReceiveTimeoutCallback


        receiveCount = 0

        fStepCommunicate = False

        ' Only the minimum size of Panel1 is scaled, by the width ratio from the start of load;
        ' with a ratio of 1.5 a minimum of 200 becomes 300.
        SplitContainer1.Panel1MinSize = CInt(SplitContainer1.Panel1MinSize * windowWidthMag)
        refreshView()
        Me.SimulationControlPanel.setLoopEnabled(True)

        '[2022/08/09]
        itemCanvasToolTip.InitialDelay = 0

        'RDM
        Me.RdmSetTuComboBox.SelectedIndex = 0

        ' Two device lists are added here, and code that indexes RdmDeviceList relies on both
        ' entries existing.
        RdmDeviceList.Add(New List(Of RdmDeviceObject))
        RdmDeviceList.Add(New List(Of RdmDeviceObject))

        '//RGW
        rg_bmp = New Bitmap(22, 162) '半転地+全色地+半転地
        ' rg_bmp is built from three bands: rows 0 to 80 fade red to yellow, row 81 is solid
        ' yellow, and rows 82 to 161 fade yellow to green, giving 81 + 1 + 80 = 162 rows.
        Dim rgt_bmp As New Bitmap(rg_bmp.Width, rg_bmp.Height \ 2) '半転地＋全色地（R以外最大輝度で飽和)
        Dim gw_bmp As New Bitmap(rgt_bmp.Width, rgt_bmp.Height - 1) '半転地（G以外最大輝度で飽和）
        Dim rg_g As Graphics = Graphics.FromImage(rgt_bmp)
        Dim rg_rect As RectangleF = New RectangleF(0, 0, rgt_bmp.Width, rgt_bmp.Height)
        Dim rg_lgb As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rg_rect, Color.FromArgb(255, 0, 0), Color.FromArgb(255, 255, 0), Drawing2D.LinearGradientMode.Vertical)
        rg_lgb.GammaCorrection = True
        rg_g.FillRectangle(rg_lgb, rg_rect)
        rg_lgb.Dispose()
        rg_g.Dispose()
        rg_g = Graphics.FromImage(gw_bmp)
        rg_rect = New RectangleF(0, 0, gw_bmp.Width, gw_bmp.Height)
        rg_lgb = New Drawing2D.LinearGradientBrush(rg_rect, Color.FromArgb(0, 255, 0), Color.FromArgb(255, 255, 0), Drawing2D.LinearGradientMode.Vertical)
        rg_lgb.GammaCorrection = True
        rg_g.FillRectangle(rg_lgb, rg_rect)
        rg_lgb.Dispose()
        rg_g.Dispose()
        ' The green-to-yellow fill is flipped vertically so yellow sits at its top and meets the
        ' yellow line at row 81.
        gw_bmp.RotateFlip(RotateFlipType.Rotate180FlipX)
        rg_g = Graphics.FromImage(rg_bmp)
        rg_g.DrawImage(rgt_bmp, 0, 0)
        Using yellowBrush As New SolidBrush(Color.FromArgb(255, 255, 0))
            rg_g.FillRectangle(yellowBrush, 0, rg_bmp.Height \ 2, rg_bmp.Width, 1)
        End Using
        rg_g.DrawImage(gw_bmp, 0, rg_bmp.Height \ 2 + 1)
        rg_g.Dispose()
        rgt_bmp.Dispose()
        gw_bmp.Dispose()

        'UWw
        uwPalette = New TwoChannelColorPalette(Me)
        ' uw_bmp is a 22 by 162 vertical gradient from the umber value used below to black; the UW
        ' palette window gets the same umber and white as its two channel colors.
        uw_bmp = New Bitmap(22, 162)
        rg_g = Graphics.FromImage(uw_bmp)
        rg_rect = New RectangleF(0, 0, uw_bmp.Width, uw_bmp.Height)
        rg_lgb = New Drawing2D.LinearGradientBrush(rg_rect, Color.FromArgb(194, 137, 75), Color.Black, Drawing2D.LinearGradientMode.Vertical)
        rg_lgb.GammaCorrection = True
        rg_g.FillRectangle(rg_lgb, rg_rect)
        rg_lgb.Dispose()
        rg_g.Dispose()
        uwPalette.setTitle("UWカラーパレット")
        uwPalette.setColorNames("Umber", "White")
        uwPalette.setColors(Color.FromArgb(194, 137, 75), Color.White)

    End Sub
    '**************************************************************************
    '機能:
    '引数: なし
    '戻値: なし
    '備考: グローバル例外をハンドリング
    '**************************************************************************
    Public Shared Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)

        ' Runs for exceptions on the UI message loop; the dialog decides whether the application
        ' exits.
        ShowErrorMessage(e.Exception, "Application.ThreadExceptionによる例外通知です。")
    End Sub

    '**************************************************************************
    '機能:
    '引数: なし
    '戻値: なし
    '備考: グローバル例外をハンドリング
    '**************************************************************************
    Public Shared Sub Application_UnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        '例外情報を取得する
        Dim ex As Exception = DirectCast(e.ExceptionObject, Exception)
        '例外が発生したか調べる
        If Not ex Is Nothing Then
            ' ExceptionObject is cast to Exception before display; the message is shown only for a
            ' non-Nothing value.
            ShowErrorMessage(ex, "Application.UnhandledExceptionによる例外通知です。")
        End If
    End Sub

    Public Shared Sub ShowErrorMessage(ByVal ex As Exception, ByVal extraMessage As String)
        'ダイアログを閉じた時に OK のときにアプリケーション終了する
        Dim w As ApplicationErrorWindow = New ApplicationErrorWindow()
        ' The dialog text is built with line feeds: the caller's source text, a rule, a fixed
        ' notice, then the exception message and stack trace.
        w.setText(extraMessage + ChrW(10) + "――――――――" + ChrW(10) + ChrW(10) + "アプリケーションを継続できないエラーが発生しました。" + ChrW(10) + ChrW(10) + "【エラー内容】" + ChrW(10) + ex.Message + ChrW(10) + ChrW(10) + "【スタックトレース】" + ChrW(10) + ex.StackTrace)
        ' Only OK calls Application.Exit; that exit reaches FormClosing with ApplicationExitCall,
        ' which skips the confirmation and the history save.
        If w.ShowDialog() = DialogResult.OK Then
            Application.Exit()
        End If
    End Sub

    'フォームのシェイプ終了時
    Private Sub MainForm_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' Shown fires after Load completes, so fLunch becomes True only once the whole load
        ' sequence above has run.
        fLunch = True
    End Sub

    '終了時確認メッセージ（デザインから追記ではイベントがつかなかったのでコードから追加）
    Private Sub MainForm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim fsim As Boolean
        fsim = isSimulate
        'シミュレートし続ける設定であればここでシミュレートを止める
        If e.CloseReason = CloseReason.ApplicationExitCall Then
            ' An ApplicationExitCall close, as from the error dialog, returns before simulation
            ' stop, confirmation, history save and disconnect.
            Return
        End If


        ' Mode 3 runs the form's own simulation and mode 4 the event control's; the running one is
        ' stopped and its play or fast-play button, if in state 1, is switched back with the other
        ' button enabled again.
        If mainMode = 3 Then
            If fsim Then
                stopSimulateTimer(False)
                If Me.SimulationControlPanel.getPlayButtonState = 1 Then
                    Me.SimulationControlPanel.changePlayButtonImage()
                    Me.SimulationControlPanel.changeFastPlayButtonEnabled(True)
                End If
                If Me.SimulationControlPanel.getFastPlayButtonState = 1 Then
                    Me.SimulationControlPanel.changeFastPlayButtonImage()
                    Me.SimulationControlPanel.changePlayButtonEnabled(True)
                End If
            End If
        ElseIf mainMode = 4 Then
            If Me.EventControl.isSimulate Then
                Me.EventControl.stopSimulateTimer(False)
                If Me.EventControl.SimulationControlPanel.getPlayButtonState = 1 Then
                    Me.EventControl.SimulationControlPanel.changePlayButtonImage()
                    Me.EventControl.SimulationControlPanel.changeFastPlayButtonEnabled(True)
                End If
                If Me.EventControl.SimulationControlPanel.getFastPlayButtonState = 1 Then
                    Me.EventControl.SimulationControlPanel.changeFastPlayButtonImage()
                    Me.EventControl.SimulationControlPanel.changePlayButtonEnabled(True)
                End If
            End If
        End If

        ' Cancel keeps the form open; the stop from the branch above has already been applied by
        ' then.
        If showOkCancelDialog("", "アプリケーションを終了します。" + ChrW(13) + ChrW(10) + "よろしいですか?") = DialogResult.Cancel Then
            e.Cancel = True
            Exit Sub
        End If

        '本処理
        isFormClosing = True

        ' FileMode.Create truncates the history file, so the full history is rewritten on every
        ' confirmed close.
        openBinaryFile(GetAppPath() + "\" + colorHistoryFile, FileMode.Create)
        '色履歴出力
        '出力データ
        'ヘッダ
        '各色履歴（複数）

        '色履歴ヘッダ
        binaryWriter.Write(Encoding.UTF8.GetBytes("COLORCONTROLLER_HISTORY".ToCharArray))
        ' The version written is always "04"; the load code parses it as 4 to choose the object
        ' block count.
        binaryWriter.Write(Encoding.UTF8.GetBytes("04".ToCharArray))

        Dim objectId As Integer = 0
        Dim colorId As Integer = 0

        '出力データ
        '色履歴件数
        '各履歴

        'parameter　履歴数　整数
        'color          32bit

        '最後にユーザー色追加後に　parameter　ユーザー数　整数　ユーザー色同上
        For objectId = 0 To paletteHistory.Count - 1
            ' The count uses BitConverter, so its byte order matches the ToInt32 read at load on
            ' the same machine.
            binaryWriter.Write(BitConverter.GetBytes((paletteHistory(objectId)).Count))
            For colorId = 0 To (paletteHistory(objectId)).Count - 1
                ' Each stored entry holds four integers written as single bytes; CByte throws
                ' OverflowException for any value outside 0 to 255.
                binaryWriter.Write(CByte(paletteHistory(objectId)(colorId)(0)))
                binaryWriter.Write(CByte(paletteHistory(objectId)(colorId)(1)))
                binaryWriter.Write(CByte(paletteHistory(objectId)(colorId)(2)))
                binaryWriter.Write(CByte(paletteHistory(objectId)(colorId)(3)))
            Next
        Next
        'ユーザー色
        For objectId = 0 To paletteUserColor.Count - 1
            binaryWriter.Write(BitConverter.GetBytes((paletteUserColor(objectId)).Count))
            For colorId = 0 To (paletteUserColor(objectId)).Count - 1
                binaryWriter.Write(CByte(paletteUserColor(objectId)(colorId)(0)))
                binaryWriter.Write(CByte(paletteUserColor(objectId)(colorId)(1)))
                binaryWriter.Write(CByte(paletteUserColor(objectId)(colorId)(2)))
                binaryWriter.Write(CByte(paletteUserColor(objectId)(colorId)(3)))
            Next
        Next

        ' closeBinaryFile releases the stream opened above through the shared fields; the history
        ' is complete before the end-simulate message and disconnect.
        closeBinaryFile()


        sendEndSimulate()

        'COMポート処理
        closeConnection(False)
    End Sub

    ''' <summary>
    ''' Writes the first size bytes of buffer to fileName, replacing any existing file; a Nothing
    ''' buffer still leaves an empty file.
    ''' </summary>
    Private Sub saveFile(ByVal buffer() As Byte, ByVal fileName As String, ByVal size As Integer)
        Dim writeStream As Stream = Nothing
        Dim binaryWriter As BinaryWriter = Nothing
        Try
            '' ファイルを開く
            writeStream = File.Open(fileName, FileMode.Create, FileAccess.Write)
            binaryWriter = New BinaryWriter(writeStream)
            If Not (buffer Is Nothing) Then
                '' 書き込み
                binaryWriter.Write(buffer, 0, size)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            '' ファイルを閉じる
            If Not (binaryWriter Is Nothing) Then
                binaryWriter.Close()
            End If
            If Not (writeStream Is Nothing) Then
                writeStream.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens filePath for writing and stores the stream and writer in shared fields; callers write
    ''' through binaryWriter and must call closeBinaryFile afterward.
    ''' </summary>
    Private Sub openBinaryFile(ByVal filePath As String, Optional ByVal fileMode As FileMode = FileMode.Create)
        stream = Nothing
        binaryWriter = Nothing
        Try
            openBinaryFilePath = filePath
            stream = File.Open(filePath, fileMode, FileAccess.Write)
            binaryWriter = New BinaryWriter(stream)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the file does not exist; files above Integer.MaxValue bytes make CInt throw
    ''' OverflowException.
    ''' </summary>
    Private Function getBinarySize(ByVal filePath As String) As Long
        Dim length As Integer = 0
        Dim f As FileInfo = New FileInfo(filePath)
        If f.Exists Then
            length = CInt(f.Length)
        End If
        Return length
    End Function

    Private Sub closeBinaryFile()
        If stream IsNot Nothing Then
            stream.Close()
        End If
        If binaryWriter IsNot Nothing Then
            binaryWriter.Close()
        End If
    End Sub

    ''' <summary>
    ''' Replaces byteBuffer with the file's bytes, the whole file when size is -1, and sets Count;
    ''' on failure it shows the exception text and rethrows, so True is the only value ever
    ''' returned.
    ''' </summary>
    Private Function readFile(ByVal path As String, Optional size As Integer = -1) As Boolean
        Dim fileStream As FileStream = Nothing
        Try
            fileStream = New FileStream(path, FileMode.Open, FileAccess.Read)
            Dim readSize As Integer
            If size = -1 Then
                readSize = CInt(fileStream.Length)
            Else
                readSize = size
            End If
            ' The buffer is cleared and sized for readSize before Read writes into
            ' byteBuffer.Buffer starting at index 0.
            Me.clearByteBuffer(readSize)
            fileStream.Read(byteBuffer.Buffer, 0, readSize)
            byteBuffer.Count = readSize
        Catch ex As Exception
            showOkDialog("", "error:" + ex.ToString())
            Throw ex
        Finally
            If fileStream IsNot Nothing Then
                fileStream.Close()
                fileStream.Dispose()
            End If
        End Try
        ' A full collection after each read runs before the method returns, so every readFile call
        ' pays this cost.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        Return True
    End Function

    Private Sub clearByteBuffer(Optional size As Integer = 100)
        ' The size given here is passed to ByteBuffer.clear reduced by one; readFile depends on
        ' the result to hold readSize bytes.
        byteBuffer.clear(size - 1)
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    '[2018/12/14]
    '特定キーが押された時の処理を記述
    Private Sub MainForm_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim commandAppended As Boolean = False

        ' With Ctrl held, no mode handler receives the key; otherwise Delete runs the setup or
        ' patch delete in modes 0 and 1, and modes 4 and 5 get the whole event.
        If e.Control Then
            If e.KeyCode = Keys.Z Then
            ElseIf e.KeyCode = Keys.Y Then 'やり直し
            End If
        Else
            'アプリケーション上でショートカットキー
            If mainMode = 0 Then 'セットアップメニュータブでの処理'
                If e.KeyCode = Keys.Delete Then '	element削除'
                    runSetupDeleteCommand()
                End If
            ElseIf mainMode = 1 Then 'パッチコントロールタブでの処理'
                If e.KeyCode = Keys.Delete Then 'アイテム削除'
                    runPatchDeleteCommand()
                End If
            ElseIf mainMode = 4 Then 'イベントコントロールタブでの処理'
                Me.EventControl.keyDownEvent(e)
            ElseIf mainMode = 5 Then 'イベントコントロールタブでの処理'
                SmpteEventControl.keyDownEvent(e)
            End If
        End If
    End Sub

    'グラブアイテムの描画
    Private Sub grabItemPanel_paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim graphic As System.Drawing.Graphics = e.Graphics
        ' Draws the grabbed library item's image scaled to the panel; setupLibraryItemGrabIndex
        ' must be a valid index whenever this panel paints, while it is -1 after load with the
        ' panel hidden.
        graphic.DrawImage(setupObjectImages(setupLibraryItemGrabIndex), 0, 0, grabItemPanel.Width, grabItemPanel.Height)
    End Sub

    Private Sub grabColorPanel_paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim graphic As System.Drawing.Graphics = e.Graphics
        ' Draws the palette icon scaled to the panel's 20 by 20 size.
        graphic.DrawImage(palette_icon, 0, 0, grabColorPanel.Width, grabColorPanel.Height)
    End Sub

    Private Sub ToolStripMenuItem_Help_Version_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Help_VersionInformation.Click
        Dim showVersion As String = connectLediocVersionStr_base

        ' Using disposes the version window after the modal dialog closes; it shows the fixed
        ' application version string next to connectLediocVersionStr_base.
        Using w As VersionWindow = New VersionWindow()
            w.StartPosition = FormStartPosition.CenterParent
            w.setVersionText("5.2.1", showVersion)
            w.ShowDialog()
        End Using
    End Sub

    Private Sub graphHScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles graphHScrollBar.Scroll
        '10ポイントきざみ
        If e.NewValue Mod num_punc > 0 Then
            e.NewValue -= e.NewValue Mod num_punc
        End If

        ' The main timeline and every group timeline receive the same value and maximum, keeping
        ' their horizontal positions aligned.
        viewMainProgramTimeLine.setGraphScrollBarValue(e.NewValue, graphHScrollBar.Maximum)
        For groupIdx = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(groupIdx).setGraphScrollBarValue(e.NewValue, graphHScrollBar.Maximum)
        Next

        refreshView()
    End Sub
    Private Sub updateGraphHtrackBar()
    End Sub

    'ビューの更新処理
    Public Sub refreshView()
        '[2020/11/17]ロード時は行わない
        If fLoadingProject = False Then
            'セットアップ
            refreshSetupView()

            ' While fLoadingProject is True none of the three refreshes run; each ends in
            ' Control.Refresh, which repaints at once.
            refreshProgramView()

            refreshCanvasView()
        End If
    End Sub

    Public Sub refreshSetupView()
        setupCanvas.Refresh()
    End Sub

    Public Sub refreshPatchView()
        patchCanvas_One.Refresh()
        patchCanvas_Two.Refresh()
        ' itemCanvas is repainted by both refreshPatchView and refreshGroupView.
        itemCanvas.Refresh()
    End Sub

    Public Sub refreshGroupView()
        itemCanvas.Refresh()
    End Sub

    Public Sub refreshProgramView()
        patternItemPanel.Refresh()
        eventItemPanel.Refresh()

        viewMainProgramTimeLine.refreshView()
        For groupIdx = 0 To groupProgramTimeLineList.Count - 1
            ' Each group timeline updates its contents draw flag before refreshing, so the repaint
            ' uses the current flag.
            groupProgramTimeLineList(groupIdx).updateContentsDrawFlag()
            groupProgramTimeLineList(groupIdx).refreshView()
        Next

    End Sub

End Class
