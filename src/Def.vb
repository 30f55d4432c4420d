''' <summary>
''' Holds the application's shared constants and enumerations: format version strings and
''' thresholds, ports and timeouts, size and count limits for timelines, fixtures, groups and
''' effects, and enums that index property grids, undo parameter arrays and modes. Everything here
''' is a compile-time constant except the shared RdmCommandName array. Several enums end with a MAX
''' member equal to the count of members before it, and a few add aliases for the same number. Some
''' values are built from others, so changing a base constant also moves what is derived from it.
''' </summary>
Public Class Def
    '/***********************************************************/
    '/**************** リビジョン システム定数定義 ****************/
    '/***********************************************************/
    '/// *** ｽﾃｰｼｮﾅﾘ共通処理 start 2014.10.28 ***
    '/// アプリケーション バージョン
    Public Const APP_VERSION As String = "5.2.1"

    '/// バイナリデータのヘッダー( Project Version 00.21以降 )
    Public Const PRJ_DATA_HEADER As String = "PRJ2"
    '/// 追加イベントのヘッダー
    Public Const PRJ_DATA_HEADER_SECOND As String = "PRJ3"
    '/// バイナリデータのヘッダー( at_Randum_SeiIkiWav_cs_wai_20150107_ni 追加 )
    Public Const HISTORY_DAT_HEADER As String = "COLORCONTROLLER_HISTORY"
    '/// バイナリデータのバージョン情報
    Public Const HISTORY_DAT_VERSION As String = "04" '/// at_Randum_SeiIkiWav_cs_wai_20150318_ni 修正
    '/// プロジェクトバージョン
    Public Const PROJECT_VERSION As String = "00.26"
    '/// プロジェクトバージョンによる特殊条件分岐用定数
    Public Const PROJECT_VER_GROUP_UTF = 17     '/// ユーザー定義グループ機能、台セットバージョン
    Public Const PROJECT_VER_RDM = 22           '/// RDM追加処理分岐バージョン
    Public Const PROJECT_VER_RGW = 23           '/// ＲＧＢＷ発光追加となったバージョン
    Public Const PROJECT_VER_UW = 24           '/// ＵＷ追加
    ''' <summary>
    ''' 26 matches the minor part of PROJECT_VERSION "00.26".
    ''' </summary>
    Public Const PROJECT_VER_DAYACROSS = 26     '/// 基点変更バージョン

    '/// DMXファーム
    '/// ファームウェア バージョン
    Public Const FARM_VER_SMPTE As Integer = 206 '/// 7桁
    ''' <summary>
    ''' Firmware thresholds are plain integers and not listed in numeric order: FARM_VER_WAVE_200 at
    ''' 261 sits between FARM_VER_NEWEFF at 260 and FARM_VER_300.
    ''' </summary>
    Public Const FARM_VER_AREA As Integer = 230
    Public Const FARM_VER_NEWEFF As Integer = 260
    Public Const FARM_VER_300 As Integer = 300
    Public Const FARM_VER_WAVE_200 As Integer = 261

    Public Const FARM_VER_RDM As Integer = 310
    ''' <summary>
    ''' FARM_VER_DAYACROSS and FARM_VER_FAST_SEND_PROJECT share the value 520 but are separate
    ''' names, so either can be moved on its own.
    ''' </summary>
    Public Const FARM_VER_DAYACROSS As Integer = 520
    Public Const FARM_VER_UPPER_LIMIT = 430 '/// Limit=430.(430から始まるものは新方式)
    Public Const FARM_VER_FAST_SEND_PROJECT = 520
    ''' <summary>
    ''' Members are positions 0 to 4 in this list, not version numbers, so comparing two members
    ''' compares their order here.
    ''' </summary>
    Public Enum LediocVersions
        V_2_2_4 = 0
        V_3_2_0 = 1
        V_4_0_0 = 2
        V_5_0_0 = 3
        V_5_2_0 = 4
    End Enum
    Public Const SERVER_PORT As Integer = 62024
    Public Const CLIENT_PORT As Integer = 49500
    '/// *** ｽﾃｰｼｮﾅﾘ共通処理 end 2014.10.28 ***
    '/// *** ＵＳＢ機能実装 start 2010.10.28 ***
    '///接続ポート
    Public Enum CONNECT_TYPE As Integer
        ''' <summary>
        ''' NONE is -1 like Def.NONE, leaving 0 and 1 for the two real connection kinds.
        ''' </summary>
        NONE = -1
        USB = 0
        LAN = 1
    End Enum
    '/// *** ＵＳＢ機能実装 end 2010.10.28 ***

    '/***********************************************************/
    '/********************* ポインタ定数定義 ********************/
    '/***********************************************************/
    '/// ポインタ用　クリア( NULL, nullptr )　値
    Public Const NONE As Integer = -1
    '/// VBでの配列添字を合わせる為定数値を０スタートにしない
    '/// →Cに移行しているのでしない

    '/***********************************************************/
    '/************** タイムライン 周り 定数定義 *****************/
    '/***********************************************************/
    '///////////////////////////////////////////////////////////////////////
    '/// 日付関連
    Public Const DEFAULT_TIMEFORMAT As String = "H:m:s:f" '/// at_timecode_kiritume_cs_wai_20150317_ni HH:MM:SS:FF⇒H:m:s:f へ変更 From Dlgでの処理用(仮)
    Public Const MS_ZERO_NOVISIBLE As String = "H:m:s:x" '/// at_timecode_kiritume_cs_wai_20150317_ni HH:MM:SS:FF⇒H:m:s:f へ変更 From Dlgでの処理用(仮)
    Public Const DEFAULT_EVENT_TIMEFORMAT As String = "H:m:s"  '/// at_timecode_kiritume_cs_wai_20150317_ni HH:MM:SS⇒H:m:s へ変更 イベントダイアログ用

    '/// *** ｽﾃｰｼｮﾅﾘ共通部分 start 2014.10.20 ***
    '/// セットアップ画面背景ファイル名
    Public Const SETUP_IMAGEFILE_NAME As String = "setupBG"
    '/// タイムライン表示数
    Public Const SHOW_TIMELINE_MAX As Integer = 30
    '/// 一コマ表示数
    Public Const FRAME_MAX As Integer = 10
    Public Const SMPTE_FRAME_MAX As Integer = 30
    '/// パッチアドレス最大
    Public Const PATCH_ADDRESS_MAX As Integer = 512
    '/// ユーザーデータの一度の書き込みの限界数
    Public Const VIEW_ONETIME_INTERVAL_MAX As Integer = 100
    '/// *** ｽﾃｰｼｮﾅﾘ共通部分 end 2014.10.20 ***

    '/***********************************************************/
    '/************** 変更不可 定数定義 **************************/
    '/***********************************************************/
    '/// タイムラインつかみ範囲大きさ
    Public Const TIMELINE_GRAB_SIZE As Integer = 15
    '/// セットアップ画面一コマの大きさ
    Public Const DEFAULT_SETUP_ONESIZE As Integer = 30
    '/// パッチ一コマの大きさ
    Public Const PATCH_ONE_SIZE As Integer = 40
    '/// パッチ書き込み調整
    Public Const PATCH_DRAW_ADJUST As Integer = 15
    '/// パッチ一段の高さ
    Public Const PATCH_DRAW_HEIGHT As Integer = 25
    '/// 自動スクロール中のツマミ―の最小大きさ
    Public Const AUTOSCROLL_MIN_SIZE As Integer = 16
    '/// プログラムグラフ Hトラックバーデフォルト値
    Public Const GRAPH_HTRACKBAR_DEFAULT As Integer = 13
    '/// ByteBufferのデフォルト値
    Public Const BYTEBUFFER_DEFAULT As Integer = 100
    '/// グループ名の入力制限数
    Public Const GROUP_NAME_LEN As Integer = 20
    ''' <summary>
    ''' 4095 is 0xFFF, the largest value that fits in 12 bits.
    ''' </summary>
    Public Const LOOP_NONE As Integer = 4095
    '/***********************************************************/
    '/************** ユーザーデータ  定数定義 *******************/
    '/***********************************************************/
    Public Const PROJECT_DIR_NAME As String = "Project"
    ''' <summary>
    ''' Stored without a leading dot.
    ''' </summary>
    Public Const PROJECT_EXT As String = "prj"
    '/// イベント 一日の週数
    Public Const EVENT_WEEK_MAX As Integer = 6
    '/// 一つの設定を示すデータのサイズ( byte / 64byte )
    Public Const SETUP_DAT_SIZE As Integer = 64
    '///////////////////////////////////////////////////////////////////////
    '/// 定数
    '/// シーン時間閲覧用
    '///   1フレーム = n ms
    '///   1秒 = p ms
    '///   1分 = 60秒
    '///   *1分 = ( p * 60 )( 3000  ms )
    '///   *1秒 = 50( p / n )( 5 frame)
    '///   *1分 = 3000( p / n * 60 )(300 frame)
    Public Const SCENE_TIME_MAGNIFICATION As Integer = 60 '/// (SCENE_TIME_MAGNIFICATION_X * FRAME_TIME_MAGNIFICATION_Y) = 分(一分)
    ''' <summary>
    ''' 864000 is 24 times ONE_HOUR (36000), a full day in the same units; 36000 for one hour works
    ''' out to 3600 seconds times 10.
    ''' </summary>
    Public Const RATE_MAX As Integer = 864000
    Public Const UNDO_MAX As Integer = 30
    Public Enum EFFECT_TYPE
        ''' <summary>
        ''' SIMPLE is 0 and the rest count up, so RANDOM is 8; values are positional, so inserting a
        ''' member shifts every later one.
        ''' </summary>
        SIMPLE = 0
        RANDOM_FLASH
        COLOR_FLASH
        USER_SIMPLE
        USER_SIMPLE_BASE
        RAINBOW
        CHASE
        WAVE
        RANDOM
    End Enum
    '/// 移動限界・リサイズ限界
    Public Const SETUP_BG_GRAB_NORMAL As Integer = 2
    ''' <summary>
    ''' Edge values are single bits (4, 8, 16, 32), so they can be combined with Or and tested with
    ''' And; SETUP_BG_GRAB_NORMAL uses bit value 2, outside the edge bits.
    ''' </summary>
    Public Const SETUP_BG_GRAB_T As Integer = 4
    Public Const SETUP_BG_GRAB_B As Integer = 8
    Public Const SETUP_BG_GRAB_R As Integer = 16
    Public Const SETUP_BG_GRAB_L As Integer = 32
    ''' <summary>
    ''' Corners are unions of two edges: TR = 4 Or 16 = 20, TL = 36, BR = 24, BL = 40, so (value And
    ''' SETUP_BG_GRAB_T) &lt;&gt; 0 holds for both TR and TL.
    ''' </summary>
    Public Const SETUP_BG_GRAB_TR As Integer = ((SETUP_BG_GRAB_T) Or (SETUP_BG_GRAB_R))
    Public Const SETUP_BG_GRAB_TL As Integer = ((SETUP_BG_GRAB_T) Or (SETUP_BG_GRAB_L))
    Public Const SETUP_BG_GRAB_BR As Integer = ((SETUP_BG_GRAB_B) Or (SETUP_BG_GRAB_R))
    Public Const SETUP_BG_GRAB_BL As Integer = ((SETUP_BG_GRAB_B) Or (SETUP_BG_GRAB_L))
    '/// 角度
    Public Const CONV_ANGLE As Integer = 270
    '/// 一時間(hour)
    Public Const ONE_HOUR As Integer = 36000
    '/// イベント シーン数等最大
    Public Const PATTERN_MAX As Integer = 999
    Public Const SCENE_MAX As Integer = 200
    Public Const SMPTE_SCENE_MAX As Integer = 100
    Public Const RDM_SCHEDULE_MAX As Integer = 50
    ''' <summary>
    ''' 5000 ms is five seconds.
    ''' </summary>
    Public Const TCP_TIMEOUT_MS As Integer = 5000
    Public Const TCP_SENDPRJ_RETRYMAX As Integer = 1
    Public Const SEND_PRJ_HEADER_SIZE As Integer = 8
    Public Const BULKOUT_DATA_HEADERSIZE As Integer = 6
    Public Const SEND_PRJ_USB_WAIT As Integer = 200
    Public Const USB_SENDPRJ_TIMEOUT As Integer = 200
    Public Const RDM_STATUS_TIMEOUT As Integer = 700
    ''' <summary>
    ''' Equals UNIV_MAX (2) times PATCH_ADDRESS_MAX (512), but is written as a literal, so changing
    ''' either of those leaves it at 1024.
    ''' </summary>
    Public Const SETUP_FIXTURE_MAX As Integer = 1024
    Public Const GROUP_MAX As Integer = 350
    Public Const PATTERN_DUPRUN_CHASE_FIXTURE_MAX As Integer = 800
    ''' <summary>
    ''' Follows SETUP_FIXTURE_MAX, so a group can hold as many items as the setup holds fixtures.
    ''' </summary>
    Public Const GROUP_ITEM_MAX = SETUP_FIXTURE_MAX
    Public Const PRJ_CHASE_MAX As Integer = 100
    Public Const PRJ_WAVE_MAX As Integer = 300
    Public Const PRJ_RANDOM_MAX As Integer = 100
    Public Const RANDOM_EFFECT_FIX_MAX As Integer = 300
    Public Const WAVE_EFFECT_FIX_MAX As Integer = 300
    Public Const CHASE_SAMEPLAY_FIXTURE_MAX As Integer = 200
    Public Const CHASE_STEP_MAX As Integer = 20
    Public Const CHASE_FIX_WIDTH_MAX As Integer = 50
    Public Const EVENT_OBJECT_MAX As Integer = 512
    Public Const LOOP_IN_OBJECT_MAX As Integer = 100
    '/// OKダイアログサイズ
    Public Const OK_DIALOG_SIZE_S As Integer = 0
    Public Const OK_DIALOG_SIZE_M As Integer = 1
    '/// 器具種別
    Public Const FIXTURE_1CH_WHITE As Integer = 4
    Public Const FIXTURE_4CH_WHITE As Integer = 5
    '/// デフォルト キャンバスサイズ指定
    Public Const SETUP_CANVAS_DEF_W As Integer = 3000
    Public Const SETUP_CANVAS_DEF_H As Integer = 2000
    Public Const PATTERN_LOOP_MAX As Integer = 50
    '/// パレット種別
    Public Enum PALETTE_TYPE
        ''' <summary>
        ''' ONE is 0, FULL 1, RGW 2, SW 3 and UW 4.
        ''' </summary>
        ONE = 0
        FULL
        RGW '/// RGW追加 21/10/2018
        SW '/// SW追加 21/10/2018
        UW '/// UW追加 21/10/2018
    End Enum
    '/// カラーパレット
    Public Enum FULL_COL_PALETTE_TYPE
        RGB = 0
        RGBX = 1
        ''' <summary>
        ''' MAX is 2, the number of palette kinds before it.
        ''' </summary>
        MAX
    End Enum
    '/// デフォルト値
    Public Const AREA_MAX As Integer = 4
    '/// RDM関連定数
    Public Const TCP_BUFFER_SIZE As Integer = 1500
    Public Const RDM_COMMAND_LEN As Integer = 10
    Public Const RDM_DEVICE_INFO_SIZE As Integer = 42
    ''' <summary>
    ''' Matches SETUP_FIXTURE_MAX at 1024 as a separate literal.
    ''' </summary>
    Public Const RDM_IN_TU_MAX As Integer = 1024
    '/// *** セットアップ新機能実装 2011.1.15 start ***
    Public Const UNIV_MAX As Integer = 2
    ''' <summary>
    ''' R, G and B components of one fixed color, each within 0 to 255.
    ''' </summary>
    Public Const UMBER_R As Integer = 170
    Public Const UMBER_G As Integer = 122
    Public Const UMBER_B As Integer = 64
    '/// *** セットアップ新機能実装 2011.1.15 end ***

    '/// 日またぎ設定値
    Public Enum DayAcrossMode
        ''' <summary>
        ''' ZERO and EIGHT are the same 0 and 1 that DayAcrossSettingWindow keeps in select_mode and
        ''' returns from getNewDayAcrossMode.
        ''' </summary>
        ZERO = 0
        EIGHT = 1

    End Enum

    '/// 編集モード
    Public Enum EDIT_MODE
        REAL_TIME = 0
        SMPTE
    End Enum

    Public Enum MAIN_MODE
        SETUP = 0
        PATCH
        GROUP
        PROGRAM
        ''' <summary>
        ''' The leading underscore is needed because Event is a Visual Basic keyword; this member is
        ''' 4, RDM is 6 and MAX is 8.
        ''' </summary>
        _EVENT '/// EVENT
        SMPTE_EVENT
        RDM '/// **** RDM追加 2012.7.26
        CONFIG
        MAX
    End Enum
    '/// Configモードコントロール(Delete:全データ消去, ReplaceDelete:一括入れ替え用ファイル削除, Add:追加)
    Public Enum USEREFFECT_CTRL
        DELETE = 0
        REPLACE_DELETE
        ADD
    End Enum
    Public Enum USEREFFECT_DELETE_MODE
        ALL_DELETE = 0
        REPLACE
    End Enum
    Public Enum TIMELINE_MODE
        VIEW = 0
        VIEW_MAIN
        SETUP
    End Enum
    '/// 再生ボタン状態
    '/// PLAY:再生中
    '/// STOP:再生停止中
    Public Enum PLAYBUTTON_STATE
        PLAY
        ''' <summary>
        ''' STOP_ carries an underscore because Stop is a keyword; PLAY is 0 and STOP_ is 1 by
        ''' default numbering.
        ''' </summary>
        STOP_
    End Enum
    '/// シミュレート開始・停止パラメータ
    Public Enum SimulateStatus
        START = 0
        ''' <summary>
        ''' Brackets let the keyword Stop serve as a member name; after the dot it is written
        ''' SimulateStatus.STOP.
        ''' </summary>
        [STOP] = 1
        RESTART = 2
    End Enum
    Public Enum VIEW_OBJECT_TYPE
        BASE = 0
        DUMMY
    End Enum
    Public Enum HISTORY_IDX
        ''' <summary>
        ''' R, G, B and X are 0 to 3, so they fit as positions in a four-entry array.
        ''' </summary>
        R = 0
        G
        B
        X
    End Enum
    Public Enum CHANGE_TIME_PATTERN_OPTION
        NOW_TIME = 0
        OBJ_START
        OBJ_END
    End Enum
    Public Enum SET_OFFSET_FIXTURE_UNREDO_PARAM
        OBJECT_ID = 0
        BEFORE_COLOR
        AFTER_COLOR
        MAX
    End Enum
    'パッチモード
    Public Enum MOVE_FIXTURE_UNREDO_PARAM
        ''' <summary>
        ''' Before and after values alternate per axis: BEFORE_X 1, AFTER_X 2, BEFORE_Y 3, AFTER_Y
        ''' 4, MAX 5.
        ''' </summary>
        OBJECT_ID = 0
        BEFORE_X
        AFTER_X
        BEFORE_Y
        AFTER_Y
        MAX
    End Enum
    'パッチモード
    Public Enum SET_ADDR_FIXUTRE_UNREDO_PARAM
        ''' <summary>
        ''' MAX is 3, one past AFTER_ADDR.
        ''' </summary>
        OBJECT_ID = 0
        BEFORE_ADDR
        AFTER_ADDR
        MAX
    End Enum
    '/// 各モードイベントアンドゥコントロールタイプ(特殊関数等を使用するものは無し)
    Public Enum EVENT_UNREDO_CTRL_TYPE
        CHANGE_CIRCLE_TIME = 0
        SET_OBJECT
        REMOVE_OBJECT
        CHANGE_PROPERTY
        ''' <summary>
        ''' MOUSE_CTRL is 4 here but 5 in PROGRAM_UNREDO_CTRL_TYPE, which inserts
        ''' CHANGE_PROPERTY_USERCOLOR before it, so values of the two enums do not line up from this
        ''' member on.
        ''' </summary>
        MOUSE_CTRL
        ADD_LOOP
        REMOVE_LOOP
    End Enum
    Public Enum LOOP_UNREDO_PARAM
        LOOP_INDEX = 0
        LOOP_OBJ_NUM
        MAX
    End Enum

    ''' <summary>
    ''' MESSAGE, VALUE and BOTH (0 to 2) line up with the three entries of RdmCommandName, so
    ''' RdmCommandName(RdmEvent.BOTH) is "Both"; MAX is 3, the array length.
    ''' </summary>
    Public Enum RdmEvent
        MESSAGE = 0
        VALUE = 1
        BOTH = 2 '//教授用追加
        MAX
    End Enum

    '/***********************************************************/
    '/************** モード設定 Enum定数定義 ********************/
    '/***********************************************************/

    '/// モニターから読み込んだデータに設定がない器具属性
    Public Enum FIXTURE_ATTRIBUTE
        ''' <summary>
        ''' NONE is -1; RGB through UW run 0 to 5 and MAX is 6.
        ''' </summary>
        NONE = -1
        RGB = 0
        RGBW
        W
        SW
        RGW '/// RGW追加 21/10/2018
        UW  '/// UW追加 12/11/2019
        MAX
    End Enum

    '/***********************************************************/
    '/****************プログラムからのEnum定数定義 ****************/
    '/***********************************************************/
    Public Enum PROPERTY_INPUT_MODE
        TIME_CODE = 0
        INT_NUM
        STRING_DAT
        COMBO_BOX
        FLOAT_NUM '/// 取込シーン データインデックスタイプ
    End Enum
    Public Enum CHASE_STATE
        NO_ACT = 0
        RUN_FIRST
        NORMAL
    End Enum
    Public Enum DIR
        RIGHT = 0
        LEFT
    End Enum
    Public Enum EFFECT_DIR
        ''' <summary>
        ''' _AS needs the underscore because As is a keyword; DES is 1.
        ''' </summary>
        _AS = 0
        DES
    End Enum
    Public Enum ANOTHER_TYPE
        NONE = Def.NONE '/// -1
        WHITE = 0
        CYAN
        MAGENTA
        YELLOW
    End Enum

    ''' <summary>
    ''' Each property-cell enum starts OBJECT_TYPE, START_TIME, DURATION, END_TIME at 0 to 3, except
    ''' USER_SIMPLE_PROPERTY_CELLS, which puts NAME at 1, and USER_SIMPLEBASE_PROPERTY_CELLS, which
    ''' has no time cells; here MAX is 9.
    ''' </summary>
    Public Enum CHASE_EFFECT_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        FADE_TIME
        DIR
        COLOR_COMP
        FIXTURE_WIDTH
        COLOR_NUM
        MAX
    End Enum

    Public Enum COLORFLASH_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        TIME_RATE
        BASE_COLOR
        BASE_COLOR_R
        BASE_COLOR_G
        BASE_COLOR_B
        BASE_COLOR_ANOTHER
        MAX
    End Enum

    Public Enum COMMUNICATION_WINDOW_MODE
        SIMULATE = 0
        SEND_PRJ
        RDM
    End Enum

    Public Enum CONTROLLER_LEDS
        POWER = 0
        PLAY
        RECORD
        SMPTE
        DMX
        ENABLE
        ''' <summary>
        ''' The underscore avoids the Error keyword; LNKAC is 7 and MAX 8.
        ''' </summary>
        _ERROR
        LNKAC
        MAX
    End Enum

    Public Enum DRAW_GRAPH_SHAPE
        TRUE_CIRCLE = 0
        ELLIPSE
    End Enum

    Public Enum PROGRAM_UNREDO_CTRL_TYPE
        CHANGE_CIRCLE_TIME = 0
        SET_OBJECT
        REMOVE_OBJECT
        CHANGE_PROPERTY
        CHANGE_PROPERTY_USERCOLOR
        MOUSE_CTRL
        ADD_LOOP
        REMOVE_LOOP
        ADD_USERCOLOR_BASE
        UNADD_USERCOLOR_BASE
        REMOVE_USERCOLOR_BASE
        UNREMOVE_USERCOLOR_BASE
        CHANGE_USERCOLOR_BASE
        CHANGE_ALL_PARAM
        CHANGE_PROPERTY_USERCOLOR_BASE
    End Enum

    Public Enum CHANGE_PROPERTY_UNREDO_PARAM
        OBJECT_INDEX = 0
        PARAM_INDEX
        BEFORE_PARAM_1
        BEFORE_PARAM_2
        AFTER_PARAM_1
        AFTER_PARAM_2
        ''' <summary>
        ''' PARAMETER_MAX is 6 and LOOP_MAX is an alias for the same 6; LOOP_ITEM_MAX is 7 and MAX
        ''' is 8, two past the object parameters.
        ''' </summary>
        PARAMETER_MAX
        LOOP_MAX = PARAMETER_MAX
        LOOP_ITEM_MAX = (LOOP_MAX + 1)
        MAX = (LOOP_ITEM_MAX + 1)
    End Enum

    Public Enum CHANGE_USERBASE_COLOR_UNREDO_PARAM
        OBJECT_INDEX = 0
        BEFORE_COLOR
        BEFORE_ANOTHER
        AFTER_COLOR
        AFTER_ANOTHER
        MAX
    End Enum

    Public Enum CHANGE_PROPERTY_USERCOLOR_UNREDO_PARAM
        OBJECT_INDEX = 0
        PARAM_INDEX
        BEFORE_USERID
        BEFORE_COLOR
        BEFORE_ANOTHER
        AFTER_USERID
        AFTER_COLOR
        AFTER_ANOTHER
        MAX
    End Enum
    Public Enum CHANGE_PROPRETY_USERCOLOR_BASE_UNREDO_PARAM
        OBJECT_INDEX = 0
        BEFORE_R
        AFTER_R
        BEFORE_G
        AFTER_G
        BEFORE_B
        AFTER_B
        BEFORE_ANOTHER
        ''' <summary>
        ''' Before and after values alternate per channel, ending with AFTER_ANOTHER at 8.
        ''' </summary>
        AFTER_ANOTHER
    End Enum
    '/// mouseCtrlアンドゥ用パラメータ(オブジェクトコマンドパラメータはそれぞれのアンドゥパラメータ。ループコマンドは新しい番号に対応したループコマンドの開始・終了時間カウントインデックス対応)
    Public Enum MOUSECTRL_UNREDO_PARAM
        OBJECT_INDEX = 0
        START_BEFORE
        START_AFTER
        END_BEFORE
        END_AFTER
        FADE_BEFORE '/// *** pgm フェードタイム変更追加 2011.11.15 ***
        FADE_AFTER
        ''' <summary>
        ''' OBJECT_PARAMETER_MAX is 7 and LOOP_MAX repeats 7; LOOP_ITEM_MAX is 8 and MAX is 9, one
        ''' more than in CHANGE_PROPERTY_UNREDO_PARAM.
        ''' </summary>
        OBJECT_PARAMETER_MAX
        LOOP_MAX = OBJECT_PARAMETER_MAX
        LOOP_ITEM_MAX = (LOOP_MAX + 1)
        MAX = (LOOP_ITEM_MAX + 1)
    End Enum
    Public Enum OBJECT_END_DIR
        START = 0
        ''' <summary>
        ''' END_ uses an underscore because End is a keyword.
        ''' </summary>
        END_
    End Enum

    Public Enum RANDOM_EFFECT_MODE
        COLOR = 0
        RANDOM
    End Enum

    Public Enum RANDOM_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        MODE
        FIX_NUM
        MOVE_SPEED
        FADE_IN
        FADE_OUT
        COLOR
        COLOR_R
        COLOR_G
        COLOR_B
        ''' <summary>
        ''' Indices run 0 to 13; COLOR_R, COLOR_G and COLOR_B follow COLOR at 10 to 12.
        ''' </summary>
        COLOR_ANOTHER
    End Enum

    Public Enum RAINBOW_EFFECT_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        COLOR_NUM
        MAX
    End Enum

    Public Enum RANDOMFLASH_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        TIME_RATE
        MAX
    End Enum

    Public Enum REMOVE_USERCOLOR_BASE_UNREDO_PARAM
        USER_BASE_INDEX = 0
        REMOVE_MODE
        USER_CMD_INDEX
        LOOP_DAT_INDEX
        MAX
    End Enum

    Public Enum ADD_USERCOLOR_BASE_UNREDO_PARAM
        USER_BASE_INDEX = 0
        ADD_LIST_INDEX
        USER_CMD_INDEX
        MAX
    End Enum

    Public Enum SIMPLE_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        FADE_IN_TIME
        ''' <summary>
        ''' BASE_COLOR at 5 is followed by its R, G, B and ANOTHER parts at 6 to 9, the same layout
        ''' COLORFLASH_PROPERTY_CELLS uses, and both have MAX 10.
        ''' </summary>
        BASE_COLOR
        BASE_COLOR_R
        BASE_COLOR_G
        BASE_COLOR_B
        BASE_COLOR_ANOTHER
        MAX
    End Enum

    Public Enum SWITCH_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        STATUS
        MAX
    End Enum

    Public Enum USER_SIMPLE_PROPERTY_CELLS
        OBJECT_TYPE = 0
        NAME
        START_TIME
        DURATION
        END_TIME
        FADE_IN_TIME
        BASE_COLOR
        MAX
    End Enum

    Public Enum USER_SIMPLEBASE_PROPERTY_CELLS
        OBJECT_TYPE = 0
        NAME
        BASE_COLOR
        BASE_COLOR_R
        BASE_COLOR_G
        BASE_COLOR_B
        BASE_COLOR_ANOTHER
        MAX
    End Enum

    Public Enum WAVE_PROPERTY_CELLS
        OBJECT_TYPE = 0
        START_TIME
        DURATION
        END_TIME
        WIDTH
        DIR
        MOVE_SPEED
        FADE_IN
        FADE_OUT
        MOVE_COLOR
        MOVE_COLOR_R
        MOVE_COLOR_G
        MOVE_COLOR_B
        MOVE_COLOR_ANOTHER
        AFTER_COLOR
        AFTER_COLOR_R
        AFTER_COLOR_G
        AFTER_COLOR_B
        AFTER_COLOR_ANOTHER
        ''' <summary>
        ''' MOVE_COLOR (9) and AFTER_COLOR (14) each keep their R, G, B and ANOTHER parts in the
        ''' next four cells, so MAX is 19.
        ''' </summary>
        MAX
    End Enum

    '/// 各モードアンドゥコントロールタイプ(特殊関数等を使用するものも含む、パラメータは同じに)
    Public Enum MAIN_UNREDO_CTRL_TYPE
        FIXTURE_SET = 0
        FIXTURE_REMOVE
        FIXTURE_MOVE
        FIXTURE_COLOR_OFFSET
        FIXTURE_DMX_ADDR
    End Enum

    '/// GROUP編集モード側カテゴリタイプ
    Public Enum GROUP_CELLS
        NO = 0
        NAME
        TYPE
        ITEM_COUNT
        MAX
    End Enum

    Public Enum ADD_TIMELINE_OBJ_RESULT
        ''' <summary>
        ''' NO_ERROR alone is 0; the other six results run 1 to 6.
        ''' </summary>
        NO_ERROR = 0
        INTERSECT
        OVER_MAX '/// over All Max
        OVER_CHASE_MAX '/// over chase max
        OVER_WAVE_MAX '/// 8 飛びすべて Max
        OVER_RANDOM_MAX
        OVER_TIME
    End Enum

    Public Enum SETUP_CTRL_MODE
        OBJECTS = 0
        BG
    End Enum

    Public Enum SCROLL_TIMER_MODE
        ''' <summary>
        ''' NONE takes -1 from Def.NONE, keeping 0 free for SIMULATE_POINT_A.
        ''' </summary>
        NONE = Def.NONE
        SIMULATE_POINT_A = 0
        SIMULATE_POINT_B
        VIEW
    End Enum

    'RdmCommandName
    Public Shared RdmCommandName() As String = New String() {"StatusMessage", "SensorValue", "Both"}

End Class
