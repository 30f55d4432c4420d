' Holds the state of the main window's partial form class. It declares designer controls and
' background workers bound with WithEvents, lookup tables indexed by fixture type or by supported
' version, TCP receive buffers and timers, and the flags, indices and lists for the timeline,
' setup, patch and program views, copy and paste, undo/redo and simulation. Apart from the
' constants, the two delegate types and the Declare, every member is an instance field, so each
' MainForm has its own copy. Any BackgroundWorker or System.Timers.Timer callback that reads these
' fields shares them with the UI thread. Several array groups are parallel, so one index must mean
' the same fixture type or the same version in every table of a group.
Imports System
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls' events with Handles clauses, and the
    ''' handlers follow the field if a different control is assigned to it.
    ''' </summary>
    Friend WithEvents RdmSaveCsvButton As System.Windows.Forms.Button
    Friend WithEvents RdmSaveButton As System.Windows.Forms.Button
    Friend WithEvents RdmTuCheckButton As System.Windows.Forms.Button
    Friend WithEvents RdmConnectCheckButton As System.Windows.Forms.Button
    Friend WithEvents RdmSearchButton As System.Windows.Forms.Button
    ''' <summary>
    ''' The field has the same name as its type, so inside this class the bare name refers to the
    ''' field.
    ''' </summary>
    Friend WithEvents RdmControl As RdmControl
    Friend WithEvents ToolStripMenuItem_Function_CopyOtherProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TuSettingButton As System.Windows.Forms.Button
    Friend WithEvents RdmSetTuComboBox As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' A BackgroundWorker runs DoWork on a thread-pool thread. When RunWorkerAsync is called from
    ''' the UI thread, it raises ProgressChanged and RunWorkerCompleted back on that thread, so
    ''' control updates belong in those handlers and not in DoWork.
    ''' </summary>
    Friend WithEvents RdmSearchBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents RdmSaveTuBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents RdmTuStatusBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents RdmConnectStatusBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents RdmGetDeviceLabelButton As System.Windows.Forms.Button
    Friend WithEvents RdmGetDeviceLabelBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents PatternViewGroupSettingButton As System.Windows.Forms.Button
    Friend WithEvents RdmDeviceGetButton As System.Windows.Forms.Button
    Friend WithEvents RdmDeviceGetBackgroundWorker As System.ComponentModel.BackgroundWorker

#Region "変数定義"

    ''' <summary>
    ''' These are display strings for the connection state and a failed version query, kept as
    ''' fields so each form instance holds them.
    ''' </summary>
    Dim SYSTEM_CONNECTION As String = "接続中"
    Dim SYSTEM_NOT_CONNECTION As String = "未接続"
    Dim SYSTEM_VERSION_GET_FAILD As String = "バージョン取得失敗"
    ''' <summary>
    ''' These are bare file names with no directory, so any file API that receives them resolves
    ''' them against the process's current directory.
    ''' </summary>
    Dim colorHistoryFile As String = "ColorHistory.dat"
    Dim fileHistoryFile As String = "FileHistory.dat"
    Dim debugFile As String = "debug.log"

    ''' <summary>
    ''' Posted by GetReceivedBulkData to run updateDelegateWork on the UI thread.
    ''' </summary>
    Public deg_updateDelegate As updateDelegate = AddressOf updateDelegateWork

    ''' <summary>
    ''' Callers get results only through the ByRef parameters: the buffer, the count of bytes read
    ''' and a success flag. The Sub returns nothing itself.
    ''' </summary>
    Public Delegate Sub ReadFromDeviceDelegate(ByRef buffer As Byte(), ByRef bytesRead As UInteger, ByRef success As Boolean)
    Public Delegate Sub simulateTickDelegate()

    ''' <summary>
    ''' This field is declared without a size, so it is Nothing until an array is assigned.
    ''' </summary>
    Public gbytRead_Buff() As Byte  'I/O  Buffer

    ''' <summary>
    ''' SW_SHOWNORMAL is the standard Win32 show command. The SE_ERR_ and ERROR_BAD_FORMAT values
    ''' match the Win32 codes that ShellExecute returns, and a return of 32 or less means failure.
    ''' </summary>
    Public Const SW_SHOWNORMAL As Integer = 1
    Public Const SE_ERR_FNF As Long = 2
    Public Const SE_ERR_PNF As Long = 3
    Public Const SE_ERR_ACCESSDENIED As Long = 5
    Public Const SE_ERR_OOM As Long = 8
    Public Const SE_ERR_DLLNOTFOUND As Long = 32
    Public Const SE_ERR_SHARE As Long = 26
    Public Const SE_ERR_ASSOCINCOMPLETE As Long = 27
    Public Const SE_ERR_DDETIMEOUT As Long = 28
    Public Const SE_ERR_DDEFAIL As Long = 29
    Public Const SE_ERR_DDEBUSY As Long = 30
    Public Const SE_ERR_NOASSOC As Long = 31
    Public Const ERROR_BAD_FORMAT As Long = 11

    Dim deviceNotificationHandle As IntPtr
    Public myDeviceDetected As Boolean
    Dim myDeviceManagement As New DeviceManagement
    Dim myDevicePathName As String
    Dim myWinUsbDevice As New WinUsbDevice


    '*********　パッチ設定関連 ********
    Dim patchAddrMapData(Def.UNIV_MAX * Def.PATCH_ADDRESS_MAX - 1) As Integer

    '*********　アイテム設定関連　********
    Dim preItemCanvasToolTipStr As String
    Dim itemCanvasToolTipStr As String
    Dim itemCanvasToolTip As New System.Windows.Forms.ToolTip

    '*********　セットアップビュー関連 ********
    '器具種別(itemId)ごとの表。4(FIXTURE_1CH_WHITE)は5(FIXTURE_4CH_WHITE)の配置で4灯まとめて置かれる
    Dim setupObjectNameTables() As String = {"RGB", "RGBW", "W", "SW", "1CH WHITE", "4CH WHITE", "RGW", "UW"}
    ''' <summary>
    ''' The setup tables below are parallel and hold eight entries each. Index 5, for example, gives
    ''' "4CH WHITE", fixture_4ch_white.png, 4 channels, "4ch", attribute 2 and another-type 0. A new
    ''' fixture type needs an entry at the same position in every one of them.
    ''' </summary>
    Dim setupObjectImageNameTables() As String = {"fixture_rgb.png", "fixture_rgbw.png", "fixture_w.png", "fixture_sw.png", "fixture_1ch_white.png", "fixture_4ch_white.png", "fixture_rgw.png", "fixture_uw.png"}
    ''' <summary>
    ''' The channel text in setupObjectChannelStrs must stay in step with these counts, for example
    ''' 2 and "2ch" at index 7.
    ''' </summary>
    Public setupObjectChannelNums() As Integer = {3, 4, 1, 1, 1, 4, 3, 2}
    Dim setupObjectChannelStrs() As String = {"3ch", "4ch", "1ch", "1ch", "1ch", "4ch", "3ch", "2ch"}
    ''' <summary>
    ''' Every entry is currently 0. setupObjectAttr uses the values 0 to 5, which is six attributes
    ''' and matches the 6 in each FixtureAttrMaxTable entry.
    ''' </summary>
    Dim setupObjectSinCurveParams() As Integer = {0, 0, 0, 0, 0, 0, 0, 0}
    ''' <summary>
    ''' Only index 4 is False, so that type alone is left out of whatever this flag filters.
    ''' </summary>
    Dim setupObjectViewFlag() As Boolean = {True, True, True, True, False, True, True, True}
    'Def.FIXTURE_ATTRIBUTE
    Public setupObjectAttr() As Integer = {0, 1, 2, 3, 2, 2, 4, 5}
    ''' <summary>
    ''' This array is declared without a size and is Nothing until assigned.
    ''' </summary>
    Public AnotherTexts() As String
    'Def.ANOTHER_TYPE
    Public setupObjectAnotherType() As Integer = {-1, 0, 0, 0, 0, 0, 0, -1}
    'シミュレートデータの終端(グループ番号0、グループは1から)
    Public simulateEndData() As Byte = {0, 0, 0, 0}
    'SetupScaleTrackBarの位置(0～10、既定5 = 1.0)ごとの倍率
    Dim setupScaleTable() As Double = {0.5, 0.6, 0.7, 0.8, 0.9, 1.0, 1.2, 1.4, 1.6, 1.8, 2.0}

    '*********　グループ設定関連　********
    'インデックスとグループタイプとの対応
    Public GroupTypeNameTables() As String = {"未設定", "RGB", "RGBW", "W", "SW", "RGW", "UW"}
    '以下はDef.LediocVersionsごと
    Dim GroupMaxTables() As Integer = {Def.GROUP_MAX, Def.GROUP_MAX, Def.GROUP_MAX, Def.GROUP_MAX, Def.GROUP_MAX}
    ''' <summary>
    ''' The version tables are parallel to LediocVersionTables and have five entries each, so index
    ''' 0 means "2.2.4" and index 4 means "5.2.0". Each table repeats one Def limit for every
    ''' version, so these limits do not vary with the version yet.
    ''' </summary>
    Dim FixtureMaxTables() As Integer = {Def.SETUP_FIXTURE_MAX, Def.SETUP_FIXTURE_MAX, Def.SETUP_FIXTURE_MAX, Def.SETUP_FIXTURE_MAX, Def.SETUP_FIXTURE_MAX}
    Dim GroupInFixtureMaxTables() As Integer = {Def.GROUP_ITEM_MAX, Def.GROUP_ITEM_MAX, Def.GROUP_ITEM_MAX, Def.GROUP_ITEM_MAX, Def.GROUP_ITEM_MAX}
    ''' <summary>
    ''' Unlike its neighbours, this table has no initializer and is Nothing until assigned.
    ''' </summary>
    Dim SceneMaxTables() As Integer
    Dim ChaseMaxTables() As Integer = {Def.PRJ_CHASE_MAX, Def.PRJ_CHASE_MAX, Def.PRJ_CHASE_MAX, Def.PRJ_CHASE_MAX, Def.PRJ_CHASE_MAX}
    Dim WaveMaxTables() As Integer = {Def.PRJ_WAVE_MAX, Def.PRJ_WAVE_MAX, Def.PRJ_WAVE_MAX, Def.PRJ_WAVE_MAX, Def.PRJ_WAVE_MAX}
    Dim RandomMaxTables() As Integer = {Def.PRJ_RANDOM_MAX, Def.PRJ_RANDOM_MAX, Def.PRJ_RANDOM_MAX, Def.PRJ_RANDOM_MAX, Def.PRJ_RANDOM_MAX}
    ''' <summary>
    ''' A position in this array is the version index used by every table in this group. Adding a
    ''' version means appending here and to each of those tables.
    ''' </summary>
    Dim LediocVersionTables() As String = {"2.2.4", "3.2.0", "4.0.0", "5.0.0", "5.2.0"}
    '色履歴ファイルのバージョン(Def.HISTORY_DAT_VERSION)ごとの器具属性数(Def.FIXTURE_ATTRIBUTE.MAX)
    Dim FixtureAttrMaxTable() As Integer = {6, 6, 6, 6, 6}

    '*********  全体共通設定関連  ********
    Friend frmMy As MainForm
    ''' <summary>
    ''' These are plain Boolean fields with no synchronization of their own.
    ''' </summary>
    Public isFormClosing As Boolean
    Public loadComp As Boolean
    ''' <summary>
    ''' This is a dedicated object that SyncLock blocks can lock on. It is never exposed as data, so
    ''' only code that deliberately uses it contends for it.
    ''' </summary>
    Public syncObj As New Object

    '*********  TCP通信設定関連  ********
    Dim tcpClient As Net.Sockets.TcpClient
    Dim sock As Net.Sockets.Socket
    '1回の受信の上限(これを超えるフレームは分割受信でつなげる)
    Dim etherReceiveBuffer(1024 * 10 - 1) As Byte
    ''' <summary>
    ''' The fixed receive buffer holds 10240 bytes (indices 0 to 10239). This List(Of Byte) can grow
    ''' past that, which lets data from several receives be appended into one sequence.
    ''' </summary>
    Dim etherReceiveCueBuffer As New Generic.List(Of Byte)
    Dim etherReceiveCueBufferWriteSize As Integer
    Dim etherReceiveCueReservWriteSize As Integer
    ''' <summary>
    ''' Each entry holds a whole byte array rather than single bytes.
    ''' </summary>
    Dim etherReceiveCueList As New Generic.List(Of Byte())
    Dim receiveCount As Integer
    Public tcpReceiveData() As Byte
    Public fTcpTimeout As Boolean
    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread unless SynchronizingObject is
    ''' set. A handler that touches controls must marshal to the UI thread, for example with Invoke.
    ''' </summary>
    Public tcpTimeoutTimer As System.Timers.Timer

    ''' <summary>
    ''' The setting values and the connection values are kept in separate fields, so one pair can
    ''' change without overwriting the other.
    ''' </summary>
    Dim connectSettingIP As String
    Dim connectIP As String
    Dim connectSettingPort As Integer
    Dim connectPort As Integer
    Public connectType As Integer
    Public fConnectEther As Boolean
    Dim fWaitingVersion As Boolean
    Public fEtherReceived As Boolean
    Public ConnectErrorMessage As String

    '*********  カラーパレット関連  ********
    Dim firstStep As Integer
    Dim fLunch As Boolean
    Public fLoadingProject As Boolean
    Public statusLabel As ToolStripStatusLabel
    Public statusTimelineLabel As ToolStripStatusLabel

    ''' <summary>
    ''' These palette windows start as Nothing until they are created.
    ''' </summary>
    Public paletteWindow As ColorPaletteWindow
    Public onePaletteWindow As OneChannelColorPalette
    Public rgwPaletteWindow As RgwColorPalette
    ''' <summary>
    ''' Both palette lists nest three levels: an outer list of lists, each holding Integer arrays.
    ''' </summary>
    Public paletteHistory As New Generic.List(Of Generic.List(Of Integer()))
    Public paletteUserColor As New Generic.List(Of Generic.List(Of Integer()))
    Public projectVersion As String

    Dim stream As IO.Stream
    Dim openBinaryFilePath As String
    Dim binaryWriter As IO.BinaryWriter
    Public fCommunicateRecived As Boolean
    Dim byteBuffer As ByteBuffer

    '*********  タイムラインビュー関連  ********
    Public filePath As String
    ''' <summary>
    ''' The font is Nothing until assigned, and drawing with it before then fails.
    ''' </summary>
    Public ft As System.Drawing.Font
    Dim palette_icon As Image
    Dim mainMode As Integer

    '時間軸関連変数
    Public timeline_start As Integer        ' 可視範囲の時間（開始）
    Public timeline_end As Integer          ' 可視範囲の時間（終了）
    Public timeline_len As Integer          ' 可視範囲の長さ（時間）
    Public indexOfTimeLineList As Integer
    Public indexOfTimeLine As Integer

    'オブジェクトの掴み処理用
    Dim grabColor As Color
    Dim isGrabEffect As Boolean
    Dim grabColorPanel As customPanel
    Dim grabObjectId As Integer
    Dim grabTime As Integer
    Dim grabCheck As Boolean
    Dim grabBackUp_StartTime As Integer
    Dim grabBackup_Duration As Integer
    Dim grabBackup_EndTime As Integer
    Dim grabObjectDir As Integer
    Dim grabEndTime As Boolean
    Dim grabEndDir As Integer

    'スクロール操作
    Dim mouseDownPoint As PointF
    Dim mouseMovePoint As PointF
    Public fTimerScrollRun As Boolean
    Public timerScrollDir As Integer

    'コピペ関連
    Dim closeContextMenu As Boolean         ' コンテキストメニューを閉じたときにイベントが飛んでくるためイベント処理をやりすごす
    ''' <summary>
    ''' The copy lists are public and reused, so each new copy has to clear or replace them.
    ''' </summary>
    Public copyColorObjectGroupType As Integer
    Public copyColorObjectList As New Generic.List(Of Object)
    Public copyColorObjectLoopList As New Generic.List(Of Generic.List(Of Integer))
    Public fDragging As Boolean
    Dim rangeRectPt_one As PointF
    Dim rangeRectPt_two As PointF
    Public copyDuration As Integer

    '効果時進捗管理用変数
    Public alwaysSimulate As Boolean
    Public isSimulate As Boolean
    Public readData() As Byte
    Public simulateTotalCounter As Integer
    Public fSimulateRestart As Boolean
    Public fSimulateCommunication As Boolean
    Public simulateEndTime As Integer
    Public simulateStopTime As Integer

    Public mainCanvasViewMode As Integer
    Public ms_width As Double
    Public time_punc As Integer
    Public num_punc As Integer
    Public simulate_A_point As Integer
    Public simulate_B_point As Integer

    '*********  セットアップビュー関連  ********

    '表示オブジェクトイメージ、座標、属性関連変数
    Dim setupLibraryItems As New Generic.List(Of SetupLibraryItem)
    Public setupObjectImages As New Generic.List(Of Image)
    ''' <summary>
    ''' Declared without New, so this is Nothing until a list is assigned.
    ''' </summary>
    Dim setupObjectImageCoords As Generic.List(Of Integer)
    Public setupCanvasObjects As New Generic.List(Of setupObject)
    ''' <summary>
    ''' Each inner list holds Integer values, giving one list of integers per outer entry.
    ''' </summary>
    Public setupCanvasGroupingObjects As New Generic.List(Of Generic.List(Of Integer))
    Dim setupLibraryItemSelectIndex As Integer
    Dim setupLibraryItemGrabIndex As Integer
    Dim setupCanvasItemGrabIndex As Integer

    'スケール
    Dim setupScale As Integer
    Dim setupBgImage As Image
    Dim setupBgImageAlpha As Double
    Dim setupBgImageSize As Double
    Dim setupBgImagePoint As PointF
    Dim setupBgImageGrabMode As Integer
    Dim setupDrawingScale As Double

    'パッチビュー用変数
    Dim patchXdrawNum As Integer
    Dim patchYdrawNum As Integer
    Dim patchRestNum As Integer
    Dim patchGrabObject As setupObject
    Dim grabGroupingFixtureIndex As Integer
    Dim patchGrabIndex As Integer
    Dim patchGrabObjectBufferIndex As Integer
    Dim patchGrabMoveError As Boolean

    '選択中グループに含まれるフィクスチャの配列内インデックス
    Dim canvasClickObjectArrayIndex As Integer
    Public rdmCanvasClickObjectArrayIndex As Integer
    ''' <summary>
    ''' groupList is created empty and shared publicly with any code that holds the form.
    ''' </summary>
    Public groupList As New Generic.List(Of groupObject)

    Public activeGroup As Integer

    'セットアップビューにおける範囲選択用リスト
    Dim rangeSetupObjects As New Generic.List(Of setupObject)
    ''' <summary>
    ''' Point values are structures, so this list stores copies of the coordinates, not references
    ''' to them.
    ''' </summary>
    Dim rangeSetupObjectBeforeCoords As New Generic.List(Of Point)

    'グラフィック操作用変数
    Dim clickPoint As PointF
    Dim clickObjectPoint As Point
    Dim isGrabSetupObject As Boolean
    Dim fDrawRangeRect As Boolean

    'プロパティ操作コントロールの制御操作中かどうかのフラグ
    Public fInputpropertyCtrl As Boolean

    '*********　プログラムビュー関連　********
    Public activeProgramIndex As Integer
    Public groupProgramTimeLineList As New Generic.List(Of ProgramTimeLine)
    Public groupViewList As New Generic.List(Of Integer)
    Public programTimeLineListBase As New Generic.List(Of Generic.List(Of ProgramObject))
    Public smpteProgramTimelineListBase As New Generic.List(Of Generic.List(Of ProgramObject))
    ''' <summary>
    ''' Like setupObjectImageCoords, this field, smpteProgramTimeLineNameList and
    ''' programTimeLineList are declared without New, so they are Nothing until assigned.
    ''' </summary>
    Public smpteViewListBase As Generic.List(Of Generic.List(Of Integer))
    Public programTimeLineNameList As New Generic.List(Of String)
    Public smpteProgramTimeLineNameList As Generic.List(Of String)
    Public programTimeLineList As Generic.List(Of ProgramObject)
    Public activeTimeline As Integer

    'スクロール制御用 
    Public scrollTimerMode As Integer

    'アイテムパネル制御用
    Dim grabItemPanel As customPanel

    'プログラムへ挿入する時のグラフィック制御用
    Public programPanelOutGrabObjectList As New Generic.List(Of Integer)
    Public programPanelOutGrabObjectListIndex As Integer
    Public programPanelOutGrabObjectPanel As customPanel

    'プログラムに挿入するテスト用
    Dim simulateTimer As FdsTimer
    Dim isGrabProgram As Boolean
    Dim grabProgramId As Integer

    ' プログラムループ操作用インデックス
    Dim indexOfEventTimeLineList As Integer

    'グラフィック操作用変数
    Dim grabProgramPanel As Panel

    '*********　アンドゥ・リドゥ制御用変数　********
    Public fRunUnRedo As Boolean
    ''' <summary>
    ''' Undo and redo are kept in two separate lists of UnRedoObject, both created empty.
    ''' </summary>
    Public undoList As New Generic.List(Of UnRedoObject)
    Public redoList As New Generic.List(Of UnRedoObject)

    '*********　シミュレート関連変数　********
    Dim fSimulateStartNoError As Boolean
    ''' <summary>
    ''' Each entry is itself a list of Object, so its elements need a cast before typed use.
    ''' </summary>
    Public userEffectList As New Generic.List(Of Generic.List(Of Object))
    Dim userEffectSelectIndex As Integer

    'プロジェクト解析終了チェック用
    Dim fCompletionAnalyzeProject As Boolean

    Public activeTimePatternButtonName As String
    Public setupPatternViewGroupIndex As Integer

    '*********　その他設定　********
    Public simulateMagnification As Double
    ''' <summary>
    ''' The entries are held in memory only; nothing in this class ties them to fileHistoryFile.
    ''' </summary>
    Public fileHistory As New Generic.List(Of String)
    Public drawGraphShape As Integer
    Public editMode As Integer
    Public fTemplateView As Boolean

    'グループ単位でeditモードでのシミュレート中リスト
    Dim fixtureNowSimulateGroupList As New Generic.List(Of Integer)

    '*********　通信設定　********
    Dim cmnWindow As CommunicationWindow
    Dim cmnMode As Integer

    'デバッグ情報ウィンドウ
    Dim statusViewWindow As StateViewWindow

    Dim fControllStatus As Boolean

    'UsbMonitorチェック用データ
    Public usbMonitorDat() As Byte

    '本数設定
    Dim chaseEffectNum As Integer
    Dim waveEffectNum As Integer
    Dim randomEffectNum As Integer

    'ステップ通信チェック
    Public fStepCommunicate As Boolean

    '高解像度モニター検知チェック用倍数
    Public windowWidthMag As Double
    ''' <summary>
    ''' Width and height have separate scale factors, so the two can differ.
    ''' </summary>
    Public windowHeightMag As Double

    'スクロール位置保持用変数
    Dim setupCanvasScrollPoint As Point
    Dim patchCanvasUniv1ScrollPoint As Point
    Dim patchCanvasUniv2ScrollPoint As Point
    Dim itemCanvasScrollPoint As Point
    Dim patternItemsCanvasScrollPoint As Point
    Dim eventItemsCanvasScrollPoint As Point
    Dim configCanvasScrollPoint As Point

    '選択中グループのフィクスチャーの色設定
    Public fixtureSimulateFillColorList As New Generic.List(Of Color)
    ''' <summary>
    ''' The fill colors and these Integer values are kept in two separate lists.
    ''' </summary>
    Public fixtureSimulateFillColorAnotherList As New Generic.List(Of Integer)

    'ファームウェアバージョン
    Public farmVersion As String

    '分割コマンド受信用タイマー
    Public splitReceiveTimeoutTimer As System.Timers.Timer

    '*********　RDM機能関連　********
    Public RdmDeviceList As New Generic.List(Of Generic.List(Of RdmDeviceObject))
    ''' <summary>
    ''' Each outer entry is a list of RdmDeviceObject, so devices are grouped one list per entry.
    ''' </summary>
    Public convertTargetLediocVersion As Integer
    Public connectLediocVersionStr_base As String
    Public connectLediocVersionStr As String
    ''' <summary>
    ''' The connected version is stored as a base string, a display string and an Integer, and all
    ''' three must be updated together.
    ''' </summary>
    Public connectLediocVersion As Integer
    Public fGetVersion As Boolean

    Public rg_bmp As Bitmap
    Public uw_bmp As Bitmap
    Public uwPalette As TwoChannelColorPalette

    Dim patternItemCanvasClickCnt As Integer
    Dim patternItemCanvasClickObjectId As Integer

    ''' <summary>
    ''' This list is created empty and holds Integer durations.
    ''' </summary>
    Dim projectAnalyzePatternDurationList As New Generic.List(Of Integer)
#End Region

    ''' <summary>
    ''' Declare binds to the user32 export GetDesktopWindow, which returns the handle of the desktop
    ''' window and takes no arguments.
    ''' </summary>
    Public Declare Function GetDesktopWindow Lib "USER32" () As Integer

End Class
