' Reads another project's .prj file into private copies of its layout items, groups, patterns,
' scenes, SMPTE scenes and user colors, then lists the patterns and scenes so the user can check
' the ones to take over. OpenProjectButton_Click loads the whole file into byteBuffer, and
' analyzeProjectData walks it with a running byte index. Each analyze step returns the offset
' where the next one starts, so the steps must run in the file's order. ok_button_Click first runs
' the check functions, which gather warnings and blocking errors into one text and count the
' effects and user colors that would be added. Only after that do the exec procedures append to
' the lists of the MainForm passed to setMain. setMain must be called before a file is opened,
' because group parsing already reads main's type tables.
Imports System.IO

Public Class CaptureOtherProjectWindow
    ''' <summary>
    ''' The destination project. Group parsing reads its type tables, and the check and exec
    ''' procedures read and append to its lists. It stays Nothing until setMain is called.
    ''' </summary>
    Private main As MainForm
    ''' <summary>
    ''' Path of the chosen file with "\" as separator. analyzeProjectData and updateTitle both cut
    ''' it at the last "\".
    ''' </summary>
    Private filePath As String
    ''' <summary>
    ''' Holds the raw file bytes. readFile fills its Buffer array and sets Count by hand, and
    ''' analyzeProjectData parses toArray of it.
    ''' </summary>
    Private byteBuffer As New ByteBuffer(0)
    ''' 読み込んだプロジェクトファイルのバージョン(int16)
    Private projectVersion As Integer
    ''' フラグ：バージョン0.0.7のデータを開いたときのみture
    Private fCompletionAnalyzeProject As Boolean
    ''' グループデータリスト
    Private groupList As New List(Of groupObject)
    ''' タイムラインデータが使用しているグループの情報は内部に持っていない
    ''' あくまで取り込み元プロジェクトと取り込み先プロジェクト間で同名のグループの情報を照らし合わせるためだけの一時情報
    ''' このプロパティはタイムラインの名称を保持している
    Private programTimeLineNameList As New List(Of String)
    ''' プログラムタイムラインのリスト(終端基点の数だけ作る 1タイムラインにグループの数だけProgramObjectを持っているためList型を持つ)
    Private programTimeLineListBase As New List(Of List(Of ProgramObject))
    ''' シーンのリスト
    Private eventTimeLineList As New List(Of EventTimeLine)
    ''' SMPTEシーンのリスト
    Private smpteEventTimeLineList As New List(Of EventTimeLine)
    ''' 時分秒を表示する場合の項目生成数(コマ)
    Public time_punc As Integer = 10
    ''' SMPTEのフレームレート
    Public time_punc_smpte As Integer = 30
    ''' 部屋設定のリスト
    Public setupCanvasObjects As New List(Of setupObject)
    ''' パターンタイムラインのイベントメソッドのみを使うエフェクトタイムラインのダミーオブジェクト
    Private dummyEventCtrl As New EventControl
    ''' 通常のスケジュールのリスト
    Public userEffectList As New List(Of List(Of Object))
    ''' <summary>
    ''' Numbers of chase, wave and random effects in all checked patterns together.
    ''' checkCapturePattern adds to them and ok_button_Click resets them before each check run, then
    ''' passes them to main's isOver... tests.
    ''' </summary>
    Private addChaseNum, addWaveNum, addRandomNum As Integer
    ''' <summary>
    ''' User colors the checked patterns would bring in, one list per group type index (six lists,
    ''' built in ok_button_Click). Entries are kept unique by isEquals through
    ''' addUserColorListIndexOf.
    ''' </summary>
    Private addUserColorList As New List(Of List(Of UserSimpleColorEffectBase))
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    Private Sub CaptureOtherProjectWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' ShowDialog's result is not read; a cancelled dialog leaves FileName empty, and the handler
    ''' returns before parsing. analyzeProjectData returns False only from its header checks, before
    ''' any list is cleared, so a rejected file leaves the previously loaded data and list views
    ''' unchanged. An exception from readFile propagates out of this handler after readFile's own
    ''' error dialog.
    ''' </summary>
    Private Sub OpenProjectButton_Click(sender As System.Object, e As System.EventArgs) Handles OpenProjectButton.Click
        Using dialog As New OpenFileDialog()
            dialog.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
            With dialog
                .CheckFileExists = True
                .Filter = "プロジェクトファイル|*.prj"
                .Multiselect = False
                .ShowDialog()
                ' An empty FileName means no file was chosen.
                If .FileName = "" Then Return
                ' The project code splits paths at "\"; the dialog gives the system's separator.
                filePath = .FileName.Replace(IO.Path.DirectorySeparatorChar, "\"c)
                'ファイルを全てバッファに読み込む
                readFile(filePath)
                '全項目を参照してデータの適用化を図る
                If analyzeProjectData(byteBuffer.toArray) = False Then
                    Common.showOkDialog("エラー", "ファイルの読み込みに失敗しました。")
                    Return
                End If
            End With
            ' The list views are rebuilt only after a successful parse, with every row unchecked.
            updateListView()
            updateTitle()
            Common.showOkDialog("", "ファイルの読み込みが完了しました。")
        End Using
    End Sub

    ''' <summary>
    ''' Must run before a file is opened or OK is pressed, since both paths dereference main.
    ''' </summary>
    Public Sub setMain(ByVal _main As MainForm)
        main = _main
    End Sub

    ''' <summary>
    ''' With size left at -1 the whole file length is used. The length is converted to Integer, so a
    ''' file longer than Integer.MaxValue bytes raises an overflow there. The bytes go straight into
    ''' byteBuffer.Buffer from offset 0 in a single Read call. On any error the message is shown and
    ''' the exception rethrown, so when the function returns at all it returns True.
    ''' </summary>
    Private Function readFile(ByVal path As String, Optional ByVal size As Integer = -1) As Boolean
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(path, FileMode.Open, FileAccess.Read)
            Dim fileSize As Integer
            If size = -1 Then
                fileSize = CType(fs.Length, Integer)
            Else
                fileSize = size
            End If
            ' The buffer is reset for fileSize before Read writes into its Buffer array directly.
            ' Count is then set by hand because those bytes never pass through the ByteBuffer's
            ' own methods.
            clearByteBuffer(fileSize)
            fs.Read(byteBuffer.Buffer, 0, fileSize)
            byteBuffer.Count = fileSize
        Catch ex As Exception
            Common.showOkDialog("", "error:" & ex.ToString())
            Throw ex
        Finally
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        End Try
        ' Collect, then WaitForPendingFinalizers, then Collect again, so objects freed by
        ' finalizers after the stream closes are also reclaimed.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        Return True
    End Function
    ''' <summary>
    ''' Passes size - 1 to byteBuffer.clear, so the default of 100 hands it 99, and readFile's
    ''' fileSize of 500 hands it 499.
    ''' </summary>
    Private Sub clearByteBuffer(Optional ByVal size As Integer = 100)
        byteBuffer.clear(size - 1)
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Returns the span of a pattern in this file's data: from the earliest StartTime among every
    ''' group's first color object to the latest EndTime among every group's last color object. Each
    ''' group's list is therefore taken to be in time order. Example: group A runs 10–40 and group B
    ''' runs 25–70, giving 70 - 10 = 60. When no group has a color object, the result is -1.
    ''' </summary>
    Public Function getProgramTimeLineDuration(ByVal index As Integer) As Integer
        Dim tmp_value, factor As Integer
        ' The latest timecode of a day, 23:59:59 with frame time_punc - 1 (frame 9 at the default
        ' 10), serves as a start value any real StartTime will undercut.
        Dim returnDurationStartTime As Integer = Common.timeCodeStringToInteger("23:59:59:" & (time_punc - 1), time_punc)
        factor = 0
        For inner = 0 To programTimeLineListBase(index).Count - 1
            If programTimeLineListBase(index)(inner).colorObjectList.Count <> 0 Then
                tmp_value = programTimeLineListBase(index)(inner).colorObjectList(0).StartTime
                If tmp_value < returnDurationStartTime Then returnDurationStartTime = tmp_value
            End If
        Next
        For inner = 0 To programTimeLineListBase(index).Count - 1
            If programTimeLineListBase(index)(inner).colorObjectList.Count <> 0 Then
                tmp_value = programTimeLineListBase(index)(inner).colorObjectList(programTimeLineListBase(index)(inner).colorObjectList.Count - 1).EndTime
                If tmp_value > factor Then factor = tmp_value
            End If
        Next
        ' Both values still at their starting points means no group had a color object.
        If factor = 0 And returnDurationStartTime = Common.timeCodeStringToInteger("23:59:59:" & (time_punc - 1), time_punc) Then Return -1
        Return (factor - returnDurationStartTime)
    End Function
    ''' <summary>
    ''' The header is 4 UTF-8 bytes, "PRJ2" or "PRJ3", followed by a 5-character version "xx.yy".
    ''' The two parts of the version are joined into one integer, so "00.17" becomes "0017", which
    ''' is 17. Files newer than this reader's own 26 are rejected. After the header checks, each
    ''' section parser continues from the previous one's offset and the function returns True.
    ''' </summary>
    Private Function analyzeProjectData(ByVal buffer() As Byte) As Boolean
        Dim index As Integer = 0
        Dim tmp_projectName As String = System.Text.Encoding.UTF8.GetString(buffer, index, CType("PRJ2", String).Length)
        Dim counter As Integer
        Dim strList() As String
        Dim startup_flag As Boolean = False
        Dim savePath As String = filePath.Substring(0, filePath.LastIndexOf("\"c))
        Dim saveName As String = filePath.Substring(filePath.LastIndexOf("\"c) + 1, filePath.LastIndexOf("."c) - (filePath.LastIndexOf("\"c) + 1))
        Dim softwareVersion As String = "00.26"
        Dim strList2() As String
        Dim tmp_project_version As String
        Dim myLimitFileVersion As Integer
        Dim tmp_int_project_version As Integer

        strList = softwareVersion.Split("."c)
        ' "00.26" split at "." gives "26", so the reader accepts versions up to 26.
        myLimitFileVersion = CType(strList(1), Integer)

        If tmp_projectName <> "PRJ2" And tmp_projectName <> "PRJ3" Then
            Common.showOkDialog("エラー", "このデータはプロジェクトデータではありません。")
            Return False
        End If
        index += "PRJ2".Length
        tmp_project_version = System.Text.Encoding.UTF8.GetString(buffer, index, CType("00.26", String).Length)
        index += "00.26".Length
        strList2 = tmp_project_version.Split("."c)
        tmp_int_project_version = Integer.Parse(strList2(0) & strList2(1))
        projectVersion = tmp_int_project_version
        ' Example: a file stamped "00.27" gives 27 > 26 and is refused with a message.
        If tmp_int_project_version > myLimitFileVersion Then
            Common.showOkDialog("", "バージョンが新しいプロジェクトデータであるため開くことが出来ません。")
            Return False
        End If

        fCompletionAnalyzeProject = False
        ' "0.0.7" splits into three parts, and joining the first two ("0" and "0") makes
        ' projectVersion 0. So none of the projectVersion >= n branches apply, and this flag alone
        ' makes the setup coordinates read as Int32.
        If tmp_project_version <> "00.26" AndAlso tmp_project_version = "0.0.7" And myLimitFileVersion > 7 Then
            fCompletionAnalyzeProject = True
        End If

        'エフェクトの数だけ[0].Add()より下の行を繰り返す
        userEffectList.Clear()
        ' Creates six lists, indices 0 to 5, one per group type. analyzeUserEffectData fills up to
        ' all six, and the capture code indexes them by groupType.
        counter = 0
        While counter <= 5
            userEffectList.Add(New List(Of Object))
            counter += 1
        End While

        ' Order matters beyond byte layout. Groups look up setupCanvasObjects by item index,
        ' patterns create one ProgramObject per parsed group, and scenes take names and durations
        ' from the parsed patterns.
        index = analyzeSetupData(buffer, index)
        index = analyzeGroupData(buffer, index)
        index = analyzeProgramData(buffer, index)
        index = analyzeEventData(buffer, index)
        index = analyzeSmpteEventData(buffer, index)
        '続いてスケジュールタイムラインを復元する
        index = analyzeRdmScheduleData(buffer, index)
        '続いて共通設定を復元する 
        index = analyzeConfigData(buffer, index)
        'ユーザーエフェクトの復元
        index = analyzeUserEffectData(buffer, index)
        Return True
    End Function
    ''' <summary>
    ''' Skips a fixed 35-byte block of old header fields (8+8+8+4+4+1+1+1). It then reads the layout
    ''' items, each with itemId, arrayIndex and addrIndex as Int32. The x and y coordinates are
    ''' Int32 for "0.0.7" files and Double otherwise. An RGB offset follows from version 7, and one
    ''' more byte from version 17. Version 13 added a trailing block that is read only to skip it.
    ''' </summary>
    Private Function analyzeSetupData(ByVal buffer() As Byte, ByVal index As Integer) As Integer
        Dim outerCount, count, arrayIndex, subIndex, tmp_value As Integer
        Dim i As Integer = index

        '古いタイムコード項目を読み飛ばす
        'startTimeCode
        i += 8
        'stopTimeCode
        i += 8
        'arrayEnd
        i += 8
        'newArray
        i += 4
        'newApNo
        i += 4
        'rAP
        i += 1
        'bAP
        i += 1
        'LCK
        i += 1

        'レイアウトアイテムの個数を読み込む
        count = BitConverter.ToInt32(buffer.ToArray, i)
        ' Moves past the item count read just above; every BitConverter read is followed by an
        ' explicit advance of i.
        i += 4
        setupCanvasObjects.Clear()
        '読み込んだ個数分だけ繰り返し
        For outerCount = 0 To count - 1
            '部屋設定オブジェクトを新規作成して必要な情報をセットする
            setupCanvasObjects.Add(New setupObject())
            With setupCanvasObjects(outerCount)
                .itemId = BitConverter.ToInt32(buffer, i)
                i += 4
                arrayIndex = BitConverter.ToInt32(buffer, i)
                .arrayIndex = arrayIndex
                i += 4
                subIndex = BitConverter.ToInt32(buffer, i)
                .addrIndex = subIndex
                i += 4
                ' 4 bytes per coordinate for "0.0.7" files, 8 bytes (Double) for all later ones.
                If fCompletionAnalyzeProject = True Then
                    .x = BitConverter.ToInt32(buffer, i)
                    i += 4
                    .y = BitConverter.ToInt32(buffer, i)
                    i += 4
                Else
                    .x = BitConverter.ToDouble(buffer, i)
                    i += 8
                    .y = BitConverter.ToDouble(buffer, i)
                    i += 8
                End If
                ' Before version 7, colorOffset keeps whatever a new setupObject starts with.
                If projectVersion >= 7 Then
                    .colorOffset = Color.FromArgb(buffer(i), buffer(i + 1), buffer(i + 2))
                    i += 3
                    If projectVersion >= 17 Then
                        .colorOffsetAnother = buffer(i)
                        i += 1
                    Else
                        .colorOffsetAnother = 0
                    End If
                End If
            End With
        Next
        ' A counted set of lists, each an Int32 length followed by that many Int32 values. A list
        ' of 3 takes 4 + 12 = 16 bytes; nothing from it is kept.
        If projectVersion >= 13 Then
            count = BitConverter.ToInt32(buffer, i)
            i += 4
            For outerCount = 0 To count - 1
                tmp_value = BitConverter.ToInt32(buffer, i)
                i += 4
                For innerCount = 0 To tmp_value - 1
                    i += 4
                Next
            Next
        End If
        Return i
    End Function
    ''' <summary>
    ''' Each group record holds an id, a 20-byte name, an item count and that many item indices. The
    ''' name is UTF-8 up to version 17 and Shift_JIS after. Only the first item sets the group's
    ''' types: it indexes setupCanvasObjects, and that object's itemId is looked up in main's
    ''' setupObjectAttr and setupObjectAnotherType tables. A group with zero items keeps
    ''' groupObject's initial types.
    ''' </summary>
    Private Function analyzeGroupData(ByVal buffer() As Byte, ByVal index As Integer) As Integer
        Dim i As Integer = index
        ' i is not advanced after Common.byteToInt32, unlike after BitConverter reads. Every read
        ' here relies on that call moving i past the value it returns.
        Dim count As Integer = Common.byteToInt32(buffer, i, False)
        Dim outerCount, innerCount, size, itemId As Integer
        groupList.Clear()
        For outerCount = 0 To count - 1
            Dim go As New groupObject()
            go.id = Common.byteToInt32(buffer, i, False)
            If projectVersion <= 17 Then
                go.name = System.Text.Encoding.UTF8.GetString(buffer, i, 20).Trim()
            Else
                go.name = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, 20).Trim()
            End If
            ' The name field is always 20 bytes wide, and Trim drops surrounding spaces from the
            ' padding.
            i += 20
            size = Common.byteToInt32(buffer, i, False)
            For innerCount = 0 To size - 1
                ' The item list must not be empty for the type lookup to happen, and itemId must
                ' be a valid index into setupCanvasObjects.
                If innerCount = 0 Then
                    itemId = Common.byteToInt32(buffer, i, False)
                    'groupListにアイテムタイプを取得する
                    With setupCanvasObjects(itemId)
                        go.groupType = main.setupObjectAttr(.itemId)
                        go.anotherType = main.setupObjectAnotherType(.itemId)
                    End With
                Else
                    Common.byteToInt32(buffer, i, False)
                End If
            Next
            groupList.Add(go)
        Next
        Return i
    End Function
    ''' <summary>
    ''' Each pattern record is a 20-byte name (UTF-8 below version 5, Shift_JIS from 5), then, per
    ''' group in groupList order, a color object list and its loop lists. So
    ''' programTimeLineListBase(p)(g) always pairs with groupList(g). A color object is read as a
    ''' common base header first; its ObjectType then picks the subclass that reads the rest.
    ''' </summary>
    Private Function analyzeProgramData(ByVal buffer() As Byte, ByVal index As Integer) As Integer
        Dim groupCount As Integer = groupList.Count
        'groupCountで取得した回数の内groupCount分ただオブジェクトを読み込む
        Dim [cObj] As Object = Nothing
        Dim counter, programTimeLineIndex, colorSize, innerCounter, loopSize, innerLoopSize, value As Integer
        Dim counter2, counter3 As Integer
        Dim colorObject As ColorObjectBase
        Dim i As Integer = index
        Dim localdate As Long = 0
        Dim addColorLoopList As List(Of Integer)
        programTimeLineNameList.Clear()
        programTimeLineListBase.Clear()

        ' loopSize is reused below for each group's loop count. A VB For evaluates its limit once
        ' on entry, so the pattern loop keeps its original count.
        loopSize = Common.byteToInt32(buffer, i, False)
        For programTimeLineIndex = 0 To loopSize - 1
            programTimeLineListBase.Add(New List(Of ProgramObject))
            programTimeLineNameList.Add("NEW PATTERN")
            ' Every pattern gets one ProgramObject per group up front, even for groups with
            ' nothing stored.
            For counter3 = 0 To groupList.Count - 1
                programTimeLineListBase(programTimeLineIndex).Add(New ProgramObject())
            Next
            If projectVersion < 5 Then
                programTimeLineNameList(programTimeLineIndex) = System.Text.Encoding.UTF8.GetString(buffer, i, 20).Trim()
            Else
                programTimeLineNameList(programTimeLineIndex) = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, 20).Trim()
            End If
            i += 20
            For counter2 = 0 To groupCount - 1
                With programTimeLineListBase(programTimeLineIndex)(counter2)
                    colorSize = Common.byteToInt32(buffer, i, False)
                    .colorObjectList.Clear()
                    For counter = 0 To colorSize - 1
                        colorObject = New ColorObjectBase()
                        ' readByteBase returns the offset after the shared fields. The subclass's
                        ' readByte continues from there and returns the offset after its own
                        ' fields.
                        i = colorObject.readByteBase(buffer, i, projectVersion)
                        ' The subclass is built around the base object, and noCheckAddColorObject
                        ' appends it. A type not listed in this Select is not added to the list.
                        Select Case colorObject.ObjectType
                            Case EFFECT_TYPE.SIMPLE
                                Dim scObj As New SimpleColorEffect(colorObject)
                                i = scObj.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(scObj)
                            Case EFFECT_TYPE.RANDOM_FLASH
                                Dim rfObj As New RandomFlashEffect(colorObject)
                                i = rfObj.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(rfObj)
                            Case EFFECT_TYPE.COLOR_FLASH
                                Dim cfObj As New ColorFlashEffect(colorObject)
                                i = cfObj.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(cfObj)
                            Case EFFECT_TYPE.USER_SIMPLE
                                Dim sccObj As New UserSimpleColorEffect(colorObject)
                                i = sccObj.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(sccObj)
                            Case EFFECT_TYPE.RAINBOW
                                Dim newRainbowObject As New RainbowEffect(colorObject)
                                i = newRainbowObject.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(newRainbowObject)
                            Case EFFECT_TYPE.CHASE
                                Dim newChaseObject As New ChaseEffect(colorObject)
                                i = newChaseObject.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(newChaseObject)
                            Case EFFECT_TYPE.WAVE
                                Dim newWaveObject As New WaveEffect(colorObject)
                                i = newWaveObject.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(newWaveObject)
                            Case EFFECT_TYPE.RANDOM
                                Dim newRandomObject As New RandomEffect(colorObject)
                                i = newRandomObject.readByte(buffer, i, projectVersion)
                                .noCheckAddColorObject(newRandomObject)
                        End Select
                    Next
                    'loopSizeを獲得
                    loopSize = Common.byteToInt32(buffer, i, False)
                    .colorLoopList.Clear()
                    For innerCount = 0 To loopSize - 1
                        addColorLoopList = New List(Of Integer)
                        innerLoopSize = Common.byteToInt32(buffer, i, False)
                        For innerCounter = 0 To innerLoopSize - 1
                            value = Common.byteToInt32(buffer, i, False)
                            If value < .colorObjectList.Count Then
                                addColorLoopList.Add(value)
                            End If
                        Next
                        If addColorLoopList.Count > 0 Then
                            .colorLoopList.Add(addColorLoopList)
                        End If
                    Next
                End With
            Next
        Next
        Return i
    End Function
    ''' <summary>
    ''' Reads the scenes. From version 26 a day-crossing mode comes first; it is stored on
    ''' dummyEventCtrl and later compared with main's. Each event object's Index is a pattern index
    ''' into this file's patterns, and its name, duration and end time are taken from them.
    ''' programTimeLineNameList must therefore be filled, and Index must fall inside it.
    ''' </summary>
    Private Function analyzeEventData(ByVal buffer() As Byte, ByVal index As Integer) As Integer
        Dim localdate As Integer
        Dim innerCount, counter, count, value, eventObjCount As Integer
        Dim tmpEventLoopList As New List(Of Integer)
        Dim i As Integer = index
        eventTimeLineList.Clear()
        If projectVersion >= 26 Then
            ' Older files are treated as mode 0.
            dummyEventCtrl.dayAcrossMode = Common.byteToInt32(buffer, i, False)
        Else
            dummyEventCtrl.dayAcrossMode = 0
        End If
        Dim eventObj As EventObject
        'eventTimeLineListのサイズを獲得する
        count = Common.byteToInt32(buffer, i, False)
        For innerCount = 0 To count - 1
            ' Every scene is owned by the shared dummy control, which supplies only the
            ' EventTimeLine behaviour the parse needs.
            eventTimeLineList.Add(New EventTimeLine(dummyEventCtrl, "NO TITLE", eventTimeLineList.Count))
            With eventTimeLineList(innerCount)
                If projectVersion < 5 Then
                    .myTitle = System.Text.Encoding.UTF8.GetString(buffer, i, 20).Trim()
                Else
                    .myTitle = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, 20).Trim()
                End If
                i += 20
                .fUseCalender = BitConverter.ToBoolean(buffer, i)
                i += 1
                .startMonth = BitConverter.ToInt32(buffer, i)
                i += 4
                .startDay = BitConverter.ToInt32(buffer, i)
                i += 4
                .endMonth = BitConverter.ToInt32(buffer, i)
                i += 4
                .endDay = BitConverter.ToInt32(buffer, i)
                i += 4
                ' One byte per weekday, .week.Length of them; the checkbox copy below uses indices
                ' 0 to 6.
                For counter = 0 To .week.Length - 1
                    .week(counter) = BitConverter.ToBoolean(buffer, i)
                    i += 1
                Next
                ' From version 19, five single bytes follow. Four become combo box SelectedIndex
                ' values directly, and the last goes to setAreaSetting.
                If projectVersion >= 19 Then
                    .useTimeControlCheckBox.Checked = BitConverter.ToBoolean(buffer, i)
                    i += 1
                    .StartTimeHourComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .StartTimeMinComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .PlayTimeHourComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .PlayTimeMinComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .setAreaSetting(buffer(i))
                    i += 1
                End If
                'eventTimeLineList(count).eventListのサイズを獲得する
                eventObjCount = BitConverter.ToInt32(buffer, i)
                i += 4
                For counter = 0 To eventObjCount - 1
                    eventObj = New EventObject(0, 0, "", 0)
                    i = eventObj.readByte(buffer, i)
                    eventObj.Name = programTimeLineNameList(eventObj.Index)
                    ' Example: StartTime 100 and a pattern spanning 60 give EndTime 160. A pattern
                    ' with no color objects gives Duration -1.
                    eventObj.Duration = getProgramTimeLineDuration(eventObj.Index)
                    eventObj.EndTime = eventObj.StartTime + eventObj.Duration
                    .eventObjectList.Add(eventObj)
                Next
                If projectVersion >= 10 Then
                    ' count is reused for the loop lists; the scene loop's limit was fixed on
                    ' entry.
                    count = BitConverter.ToInt32(buffer, i)
                    i += 4
                    .eventLoopList.Clear()
                    For counter = 0 To count - 1
                        tmpEventLoopList = New List(Of Integer)
                        eventObjCount = BitConverter.ToInt32(buffer, i)
                        i += 4
                        For innerCounter = 0 To eventObjCount - 1
                            value = BitConverter.ToInt32(buffer, i)
                            i += 4
                            ' As with pattern loop lists, out-of-range event indices are dropped
                            ' and empty lists skipped.
                            If value < .eventObjectList.Count Then
                                tmpEventLoopList.Add(value)
                            End If
                        Next
                        If tmpEventLoopList.Count > 0 Then
                            .eventLoopList.Add(tmpEventLoopList)
                        End If
                    Next
                End If
                ' The parsed values are pushed into the timeline's own controls so its calendar
                ' state matches the stored data before updateCalender runs.
                .nameTextBox.Text = .myTitle
                .WeekCheckBox_0.Checked = .week(0)
                .WeekCheckBox_1.Checked = .week(1)
                .WeekCheckBox_2.Checked = .week(2)
                .WeekCheckBox_3.Checked = .week(3)
                .WeekCheckBox_4.Checked = .week(4)
                .WeekCheckBox_5.Checked = .week(5)
                .WeekCheckBox_6.Checked = .week(6)
                .useCalenderCheckBox.Checked = .fUseCalender
                .switchCalenderControlState()
                .updateCalender()
            End With
        Next

        ' Leaves at least one scene after the parse. A file without scenes shows a single "NO
        ' TITLE" row, and its timeline has Nothing as owner.
        If eventTimeLineList.Count = 0 Then eventTimeLineList.Add(New EventTimeLine(Nothing, "NO TITLE", eventTimeLineList.Count))
        Return i
    End Function
    ''' <summary>
    ''' Uses the same record layout as the scenes, but the section exists only from version 12, and
    ''' no placeholder is added when it is empty. Durations are scaled from the 10-step pattern
    ''' clock to time_punc_smpte frames.
    ''' </summary>
    Private Function analyzeSmpteEventData(ByVal buffer() As Byte, ByVal index As Integer) As Integer
        Dim localdate As Integer
        Dim innerCount, counter, count, value, eventObjCount As Integer
        Dim tmpEventLoopList As New List(Of Integer)
        Dim i As Integer = index
        smpteEventTimeLineList.Clear()
        If projectVersion < 12 Then Return i
        Dim eventObj As EventObject
        'eventTimeLineListのサイズを獲得する
        count = Common.byteToInt32(buffer, i, False)
        For innerCount = 0 To count - 1
            smpteEventTimeLineList.Add(New EventTimeLine(dummyEventCtrl, "NO TITLE", smpteEventTimeLineList.Count))
            With smpteEventTimeLineList(innerCount)
                If projectVersion < 5 Then
                    .myTitle = System.Text.Encoding.UTF8.GetString(buffer, i, 20).Trim()
                Else
                    .myTitle = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, 20).Trim()
                End If
                i += 20
                .fUseCalender = BitConverter.ToBoolean(buffer, i)
                i += 1
                .startMonth = BitConverter.ToInt32(buffer, i)
                i += 4
                .startDay = BitConverter.ToInt32(buffer, i)
                i += 4
                .endMonth = BitConverter.ToInt32(buffer, i)
                i += 4
                .endDay = BitConverter.ToInt32(buffer, i)
                i += 4
                For counter = 0 To .week.Length - 1
                    .week(counter) = BitConverter.ToBoolean(buffer, i)
                    i += 1
                Next
                If projectVersion >= 19 Then
                    .useTimeControlCheckBox.Checked = BitConverter.ToBoolean(buffer, i)
                    i += 1
                    .StartTimeHourComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .StartTimeMinComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .PlayTimeHourComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .PlayTimeMinComboBox.SelectedIndex = buffer(i)
                    i += 1
                    .setAreaSetting(buffer(i))
                    i += 1
                End If
                'eventTimeLineList(count).eventListのサイズを獲得する
                eventObjCount = BitConverter.ToInt32(buffer, i)
                i += 4
                For counter = 0 To eventObjCount - 1
                    eventObj = New EventObject(0, 0, "", 0)
                    i = eventObj.readByte(buffer, i)
                    eventObj.Name = programTimeLineNameList(eventObj.Index)
                    ' At the default 30 the factor is 30 / 10 = 3, so a pattern spanning 60
                    ' becomes 180, and the -1 for an empty pattern becomes -3.
                    eventObj.Duration = CInt(getProgramTimeLineDuration(eventObj.Index) * (time_punc_smpte / 10))
                    eventObj.EndTime = eventObj.StartTime + eventObj.Duration
                    .eventObjectList.Add(eventObj)
                Next
                If projectVersion >= 10 Then
                    count = BitConverter.ToInt32(buffer, i)
                    i += 4
                    .eventLoopList.Clear()
                    For counter = 0 To count - 1
                        tmpEventLoopList = New List(Of Integer)
                        eventObjCount = BitConverter.ToInt32(buffer, i)
                        i += 4
                        For innerCounter = 0 To eventObjCount - 1
                            value = BitConverter.ToInt32(buffer, i)
                            i += 4
                            If value < .eventObjectList.Count Then
                                tmpEventLoopList.Add(value)
                            End If
                        Next
                        If tmpEventLoopList.Count > 0 Then
                            .eventLoopList.Add(tmpEventLoopList)
                        End If
                    Next
                End If
                .nameTextBox.Text = .myTitle
                .WeekCheckBox_0.Checked = .week(0)
                .WeekCheckBox_1.Checked = .week(1)
                .WeekCheckBox_2.Checked = .week(2)
                .WeekCheckBox_3.Checked = .week(3)
                .WeekCheckBox_4.Checked = .week(4)
                .WeekCheckBox_5.Checked = .week(5)
                .WeekCheckBox_6.Checked = .week(6)
                .useCalenderCheckBox.Checked = .fUseCalender
                .switchCalenderControlState()
                .updateCalender()
            End With
        Next
        Return i
    End Function
    ''' <summary>
    ''' Schedules exist from version 22 and are only skipped. Each record has 44 fixed bytes (20 + 1
    ''' + 4×4 + 7 single bytes), then an Int32 count and that many RdmEventObject records. Those
    ''' records are read only to learn where they end.
    ''' </summary>
    Private Function analyzeRdmScheduleData(ByVal buffer() As Byte, ByVal index As Integer) As Integer
        Dim outerCount, count, counter, innerCounter, value As Integer
        Dim i As Integer = index
        If projectVersion < 22 Then Return i
        count = Common.byteToInt32(buffer, i, False)
        For outerCount = 0 To count - 1
            i += 20
            i += 1
            i += 4
            i += 4
            i += 4
            i += 4
            For counter = 0 To 6
                i += 1
            Next
            value = BitConverter.ToInt32(buffer, i)
            i += 4
            For innerCounter = 0 To value - 1
                Dim eventObs As New RdmEventObject(0, 0, "", 0)
                i = eventObs.readByte(buffer, i)
            Next
        Next
        Return i
    End Function
    ''' <summary>
    ''' A throwaway SetupWindow parses the common settings section. Only the offset it returns is
    ''' used.
    ''' </summary>
    Private Function analyzeConfigData(ByVal buffer() As Byte, ByVal index As Integer) As Integer
        Dim dummySetupWindow As New SetupWindow
        Return dummySetupWindow.readByteTrush(buffer, index, projectVersion)
    End Function
    ''' <summary>
    ''' Files before version 6 have no user colors. Versions 6 to 13 store a single list, read into
    ''' userEffectList(0) with Another set to 0. From version 14 there is one list per group type: 3
    ''' lists for versions 14–15, 4 for 16–22, 5 for 23 and 6 from 24. Each entry holds an Int32
    ''' byte length, a Shift_JIS name of that many bytes, 3 RGB bytes and, from version 14, one
    ''' Another byte.
    ''' </summary>
    Private Function analyzeUserEffectData(ByVal buffer() As Byte, ByVal Index As Integer) As Integer
        Dim i As Integer = Index
        If projectVersion < 6 Then Return Index
        ' The six lists themselves were created by analyzeProjectData; only their contents are
        ' cleared here.
        For counter = 0 To userEffectList.Count - 1
            userEffectList(counter).Clear()
        Next
        If projectVersion < 14 Then
            'エフェクトの数を獲得する
            Dim count As Integer = Common.byteToInt32(buffer, i, False)
            Dim size As Integer
            Dim newUserEffectObject
            For counter = 0 To count - 1
                newUserEffectObject = New UserSimpleColorEffectBase
                'エフェクト名のbyte数を獲得する
                size = Common.byteToInt32(buffer, i, False)
                'エフェクト名を獲得する
                newUserEffectObject.EffectName = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, size).Trim
                ' size counts bytes rather than characters, so the offset moves exactly past the
                ' encoded name.
                i += size
                newUserEffectObject.BaseColor = Color.FromArgb(buffer(i), buffer(i + 1), buffer(i + 2))
                i += 3
                newUserEffectObject.Another = 0
                userEffectList(0).Add(newUserEffectObject)
            Next
        Else
            Dim loopCount As Integer
            Dim groupCount As Integer
            Dim counter3 As Integer
            Dim count, size As Integer
            Dim newEffectObject As Object
            If projectVersion >= 16 Then
                If projectVersion >= 24 Then
                    loopCount = 5
                Else
                    If projectVersion >= 23 Then
                        loopCount = 4
                    Else
                        loopCount = 3
                    End If
                End If
            Else
                loopCount = 2
            End If
            ' The bound is inclusive, so loopCount 5 reads lists 0 to 5, all six.
            For counter = 0 To loopCount
                count = Common.byteToInt32(buffer, i, False)
                For counter2 = 0 To count - 1
                    newEffectObject = New UserSimpleColorEffectBase
                    size = Common.byteToInt32(buffer, i, False)
                    newEffectObject.EffectName = System.Text.Encoding.GetEncoding("shift_jis").GetString(buffer, i, size).Trim
                    i += size
                    newEffectObject.BaseColor = Color.FromArgb(buffer(i), buffer(i + 1), buffer(i + 2))
                    i += 3
                    newEffectObject.Another = buffer(i)
                    i += 1
                    userEffectList(counter).Add(newEffectObject)
                Next
            Next
        End If
        Return i
    End Function
    ''' <summary>
    ''' Rows are added in list order, so each ListViewItem.Index equals the index into the parsed
    ''' lists, which ok_button_Click depends on. The number column is one-based and zero-padded:
    ''' index 0 shows "001" and index 41 shows "042".
    ''' </summary>
    Private Sub updateListView()
        Dim counter As Integer
        Dim listViewItem As ListViewItem
        With PatternListView
            .Items.Clear()
            For counter = 0 To programTimeLineListBase.Count - 1
                listViewItem = New ListViewItem
                listViewItem.Checked = False
                listViewItem.Text = (counter + 1).ToString.PadLeft(3, "0"c)
                listViewItem.SubItems.Add(programTimeLineNameList(counter))
                .Items.Add(listViewItem)
            Next
        End With
        With SceneListView
            .Items.Clear()
            For counter = 0 To eventTimeLineList.Count - 1
                listViewItem = New ListViewItem
                listViewItem.Checked = False
                listViewItem.Text = (counter + 1).ToString.PadLeft(3, "0"c)
                listViewItem.SubItems.Add(eventTimeLineList(counter).myTitle)
                .Items.Add(listViewItem)
            Next
        End With
        With SmpteListView
            .Items.Clear()
            For counter = 0 To smpteEventTimeLineList.Count - 1
                listViewItem = New ListViewItem
                listViewItem.Checked = False
                listViewItem.Text = (counter + 1).ToString.PadLeft(3, "0"c)
                listViewItem.SubItems.Add(smpteEventTimeLineList(counter).myTitle)
                .Items.Add(listViewItem)
            Next
        End With
    End Sub
    Private Sub updateTitle()
        ' Shows only the part after the last "\": "C:\a\show.prj" gives "show.prj".
        Me.Text = "他プロジェクトから取り込み[" & filePath.Substring(filePath.LastIndexOf("\"c) + 1) & "]"
    End Sub

    ''' <summary>
    ''' Gathers every checked row from the three lists and runs its check. It then tests main's
    ''' capacity limits and the day-crossing mode. Messages marked not continuable set safe_flag to
    ''' False and stop the capture. If only warnings were collected, the user may still cancel.
    ''' Patterns are captured first, then scenes, then SMPTE scenes, and the window closes.
    ''' </summary>
    Private Sub ok_button_Click(sender As System.Object, e As System.EventArgs) Handles ok_button.Click
        Dim can_capture As Boolean = True

        Dim selected_pattern_list_token As New List(Of Integer)
        Dim selected_scene_list_token As New List(Of Integer)
        Dim selected_smpte_scene_list_token As New List(Of Integer)
        Dim error_text As String = ""
        Dim safe_flag As Boolean = True
        ' Reset on every press, because checkCapturePattern adds to these across all checked
        ' patterns; a second press would otherwise count everything twice.
        addUserColorList.Clear()
        For i = 0 To 5
            addUserColorList.Add(New List(Of UserSimpleColorEffectBase))
        Next
        addChaseNum = 0
        addWaveNum = 0
        addRandomNum = 0

        ' can_capture stays True only when no row in any of the three lists is checked.
        For Each parentList As ListViewItem In PatternListView.Items
            If parentList.Checked Then
                selected_pattern_list_token.Add(parentList.Index)
                If Not checkCapturePattern(parentList.Index, error_text) Then
                    safe_flag = False
                End If
                can_capture = False
            End If
        Next
        ' main decides whether each total is over its limit; the numbers in these messages are
        ' text only.
        If main.isOverChaseNum(addChaseNum) Then
            error_text &= "取り込み予定のパターンを取り込むと設定可能なチェイスエフェクトの最大数" & 100 & "を超えます(続行不可)" & vbCrLf
            safe_flag = False
        End If
        If main.isOverWaveNum(addWaveNum) Then
            error_text &= "取り込み予定のパターンを取り込むと設定可能なウェーブエフェクトの最大数" & 300 & "を超えます(続行不可)" & vbCrLf
            safe_flag = False
        End If
        If main.isOverRandomNum(addRandomNum) Then
            error_text &= "取り込み予定のパターンを取り込むと設定可能なランダムエフェクトの最大数" & 100 & "を超えます(続行不可)" & vbCrLf
            safe_flag = False
        End If
        ' Example: main holds 995 patterns and 5 are checked; 1000 > 999 blocks the capture.
        If (main.programTimeLineListBase.Count + selected_pattern_list_token.Count) > 999 Then
            error_text &= "取り込み予定のパターンを取り込むと設定可能なパターンの最大数" & 999 & "を超えます(続行不可)" & vbCrLf
            safe_flag = False
        End If
        For Each parentList As ListViewItem In SceneListView.Items
            If parentList.Checked Then
                selected_scene_list_token.Add(parentList.Index)
                If Not checkCaptureScene(parentList.Index, error_text) Then
                    safe_flag = False
                End If
                can_capture = False
            End If
        Next
        If main.EventControl.eventTimeLineList.Count + selected_scene_list_token.Count > 200 Then
            error_text &= "取り込み予定のシーンを取り込むと設定可能なシーンの最大数" & 200 & "を超えます(続行不可)" & vbCrLf
            safe_flag = False
        End If
        ' This comparison runs even when no scene is checked, so a mode mismatch blocks every
        ' capture from this file.
        If Not main.EventControl.dayAcrossMode = dummyEventCtrl.dayAcrossMode Then
            error_text &= "元プロジェクトと取り込みプロジェクトでシーンの基点時間設定が異なります。" & vbCrLf
            safe_flag = False
        End If
        For Each parentList As ListViewItem In SmpteListView.Items
            If parentList.Checked Then
                selected_smpte_scene_list_token.Add(parentList.Index)
                If Not checkCaptureSmpteScene(parentList.Index, error_text) Then
                    safe_flag = False
                End If
                can_capture = False
            End If
        Next
        If main.SmpteEventControl.eventTimeLineList.Count + selected_smpte_scene_list_token.Count > 100 Then
            error_text &= "取り込み予定のSMPTEシーンを取り込むと設定可能なSMPTEシーンの最大数" & 100 & "を超えます(続行不可)" & vbCrLf
            safe_flag = False
        End If
        ' With nothing checked, Cancel keeps the window open. OK continues with empty lists, so
        ' the exec procedures only refresh main's views before the window closes.
        If can_capture Then
            If Common.showOkCancelDialog("", "チェックされているアイテムがありません。" & vbCrLf _
                                    & "このウィンドウを閉じて宜しいですか？") = Windows.Forms.DialogResult.Cancel Then
                Return
            End If
        End If
        ' Warnings alone allow continuing after confirmation. Any blocking message shows the full
        ' text and returns once the dialog answers OK.
        If Not error_text.Equals("") Then
            If safe_flag Then
                error_text &= vbCrLf & "取り込み処理を続行しますか？"
                If Common.showRichTextOkCancelDialog("", error_text) = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If
            Else
                error_text &= vbCrLf & "取り込み処理を続行出来ません。"
                If Common.showRichTextOkDialog("", error_text) = Windows.Forms.DialogResult.OK Then
                    Return
                End If
            End If
        End If
        error_text = ""
        'capture実行
        execCapturePattern(selected_pattern_list_token)
        ' Scenes were checked against main's patterns as they stood before this capture. Captured
        ' patterns are appended at the end under a "_Cap" name, so they do not change the indices
        ' those checks relied on.
        execCaptureScene(selected_scene_list_token)
        execCaptureSmpteScene(selected_smpte_scene_list_token)

        '終了の記録
        Common.showOkDialog("", "取り込み処理が完了しました。")
        Close()
    End Sub

    ''' <summary>
    ''' For each group in the pattern that has color objects, looks in main for a group with the
    ''' same name, groupType and anotherType; a missing one only adds a warning that a group will be
    ''' created. It then gathers the user colors each effect refers to into addUserColorList, keyed
    ''' by group type, and counts chase, wave and random effects. It returns True in every path:
    ''' pattern problems are warnings only, and the blocking limits are tested by the caller.
    ''' </summary>
    Private Function checkCapturePattern(ByVal index As Object, ByRef errorText As Object) As Boolean
        Dim flag As Boolean = True
        Dim destFlag As Boolean
        Dim destGroup As groupObject
        Dim destuserColorObject As UserSimpleColorEffectBase
        Dim uObj As UserSimpleColorEffectBase
        Dim i, j As Integer
        ' Snapshot of each pending list's length, so the report at the end covers only colors
        ' first added by this pattern; colors already added by an earlier checked pattern were
        ' reported there.
        Dim firstNewColor(addUserColorList.Count - 1) As Integer
        For i = 0 To addUserColorList.Count - 1
            firstNewColor(i) = addUserColorList(i).Count
        Next
        For i = 0 To programTimeLineListBase(index).Count - 1
            With programTimeLineListBase(index)(i)
                If .colorObjectList.Count > 0 Then
                    ' groupList(i) pairs with this pattern's slot i because both were read from
                    ' the file in the same group order.
                    Dim currentGroupObject As groupObject = groupList(i)
                    destFlag = False
                    For j = 0 To main.groupList.Count - 1
                        destGroup = main.groupList(j)
                        If currentGroupObject.name.Equals(destGroup.name) And _
                        currentGroupObject.groupType = destGroup.groupType And _
                        currentGroupObject.anotherType = destGroup.anotherType Then
                            destFlag = True
                            Exit For
                        End If
                    Next
                    If destFlag = False Then
                        errorText &= "パターン[" & programTimeLineNameList(index) & "]で使用されているグループ[" & currentGroupObject.name & "]が取り込み先に無いため、同名のグループ(アイテム未選択)を作成します。(続行可)" & vbCrLf
                    End If
                    For j = 0 To .colorObjectList.Count - 1
                        Select Case Common.getEffectType(.colorObjectList(j))
                            Case EFFECT_TYPE.COLOR_FLASH, EFFECT_TYPE.RANDOM
                                ' A negative UserColorFlag means no user color. Otherwise it
                                ' indexes this file's user colors for the group's type.
                                If .colorObjectList(j).UserColorFlag >= 0 Then
                                    destuserColorObject = userEffectList(currentGroupObject.groupType)(.colorObjectList(j).UserColorFlag)
                                    If Me.addUserColorListIndexOf(currentGroupObject.groupType, destuserColorObject) = -1 Then
                                        uObj = New UserSimpleColorEffectBase(destuserColorObject)
                                        addUserColorList(currentGroupObject.groupType).Add(uObj)
                                    End If
                                End If
                                If Common.getEffectType(.colorObjectList(j)) = EFFECT_TYPE.RANDOM Then

                                    addRandomNum += 1
                                End If
                            Case EFFECT_TYPE.USER_SIMPLE
                                destuserColorObject = userEffectList(currentGroupObject.groupType)(.colorObjectList(j).UserEffectIndex)
                                If Me.addUserColorListIndexOf(currentGroupObject.groupType, destuserColorObject) = -1 Then
                                    uObj = New UserSimpleColorEffectBase(destuserColorObject)
                                    addUserColorList(currentGroupObject.groupType).Add(uObj)
                                End If
                            Case EFFECT_TYPE.RAINBOW, EFFECT_TYPE.CHASE
                                ' Rainbow and chase hold one user color slot per entry of
                                ' UserColorFlags, each skipped when negative.
                                For counter = 0 To .colorObjectList(j).UserColorFlags.Count - 1
                                    If .colorObjectList(j).UserColorFlags(counter) >= 0 Then
                                        destuserColorObject = userEffectList(currentGroupObject.groupType)(.colorObjectList(j).UserColorFlags(counter))
                                        If Me.addUserColorListIndexOf(currentGroupObject.groupType, destuserColorObject) = -1 Then
                                            uObj = New UserSimpleColorEffectBase(destuserColorObject)
                                            addUserColorList(currentGroupObject.groupType).Add(uObj)
                                        End If
                                    End If
                                Next
                                If Common.getEffectType(.colorObjectList(j)) = EFFECT_TYPE.CHASE Then
                                    addChaseNum += 1
                                End If
                            Case EFFECT_TYPE.WAVE
                                ' A wave has two independent user color slots, the moving color
                                ' and the after color.
                                If .colorObjectList(j).MoveColorUserColor >= 0 Then
                                    destuserColorObject = userEffectList(currentGroupObject.groupType)(.colorObjectList(j).MoveColorUserColor)
                                    If Me.addUserColorListIndexOf(currentGroupObject.groupType, destuserColorObject) = -1 Then
                                        uObj = New UserSimpleColorEffectBase(destuserColorObject)
                                        addUserColorList(currentGroupObject.groupType).Add(uObj)
                                    End If
                                End If
                                If .colorObjectList(j).AfterColorUserColor >= 0 Then
                                    destuserColorObject = userEffectList(currentGroupObject.groupType)(.colorObjectList(j).AfterColorUserColor)
                                    If Me.addUserColorListIndexOf(currentGroupObject.groupType, destuserColorObject) = -1 Then
                                        uObj = New UserSimpleColorEffectBase(destuserColorObject)
                                        addUserColorList(currentGroupObject.groupType).Add(uObj)
                                    End If
                                End If
                                addWaveNum += 1
                        End Select
                    Next
                End If
            End With
        Next
        For i = 0 To addUserColorList.Count - 1
            ' The type name table is read at i + 1 for group type i.
            For j = firstNewColor(i) To addUserColorList(i).Count - 1
                If searchDestUserColor(i, addUserColorList(i)(j)) = -1 Then
                    errorText += "取り込み予定のパターンで使用されているグループタイプ[" & main.GroupTypeNameTables(i + 1) & "]のユーザーカラー[" & addUserColorList(i)(j).EffectName & "]は取り込み先に存在しない為、取り込み処理時に追加されます。" & vbCrLf
                End If
            Next
        Next
        Return flag
    End Function

    ''' <summary>
    ''' For each selected pattern, appends a new pattern to main named after the source plus "_Cap".
    ''' Each used group is matched to main's groups, or a new one is created. The color objects and
    ''' loop lists are copied into main's ProgramObject for that group. User color indices are then
    ''' remapped from this file's list to main's: an equal entry is reused, otherwise a copy is
    ''' appended and its new last index used. Example: source index 2 with an equal color at main's
    ''' 5 becomes 5; with no match and 8 colors in main, it is appended and becomes 8.
    ''' </summary>
    Private Sub execCapturePattern(ByVal list As List(Of Integer))
        Dim addProgramIndex As Integer
        Dim addUserColor As UserSimpleColorEffectBase
        Dim destGroup As groupObject = Nothing
        For Each newIndex As Integer In list
            ' Read before addNewProgramList, so it is the position the new pattern takes.
            addProgramIndex = main.programTimeLineListBase.Count
            main.addNewProgramList(False)
            main.programTimeLineNameList(addProgramIndex) = programTimeLineNameList(newIndex) & "_Cap"
            For inner = 0 To programTimeLineListBase(newIndex).Count - 1
                If programTimeLineListBase(newIndex)(inner).colorObjectList.Count > 0 Then
                    Dim currentGroupObject As groupObject = groupList(inner)
                    ' destGroup is set back to Nothing at the end of each non-matching pass, so
                    ' after the loop it holds the match or Nothing.
                    For j As Integer = 0 To main.groupList.Count - 1
                        destGroup = main.groupList(j)
                        If currentGroupObject.name.Equals(destGroup.name) And currentGroupObject.groupType = destGroup.groupType And currentGroupObject.anotherType = destGroup.anotherType Then
                            Exit For
                        End If
                        destGroup = Nothing
                    Next
                    If destGroup Is Nothing Then
                        ' A new group needs a slot in every pattern and an entry in main's group
                        ' list. Its name and types are then copied from the source group so later
                        ' captures from this file match it.
                        main.addProgramByNewGroup(main.groupList.Count - 1)
                        main.addNewGroupObject(main.groupList.Count + 1, Nothing, "NEW GROUP", True)
                        destGroup = main.groupList(main.groupList.Count - 1)
                        main.setGroupName(destGroup.id - 1, currentGroupObject.name)
                        destGroup.groupType = currentGroupObject.groupType
                        destGroup.anotherType = currentGroupObject.anotherType
                    End If
                    ' The slot is picked by id - 1, so main's group ids are one-based positions in
                    ' each pattern's ProgramObject list.
                    Dim newProgramObject As ProgramObject = main.programTimeLineListBase(addProgramIndex)(destGroup.id - 1)
                    ' Loop lists are rebuilt element by element, so the new pattern does not share
                    ' list objects with this window's data.
                    newProgramObject.colorObjectList.AddRange(programTimeLineListBase(newIndex)(inner).copyColorObjectList)
                    For b As Integer = 0 To programTimeLineListBase(newIndex)(inner).colorLoopList.Count - 1
                        newProgramObject.colorLoopList.Add(New List(Of Integer))
                        For c As Integer = 0 To programTimeLineListBase(newIndex)(inner).colorLoopList(b).Count - 1
                            newProgramObject.colorLoopList(b).Add(programTimeLineListBase(newIndex)(inner).colorLoopList(b)(c))
                        Next
                    Next
                    ' destObject j pairs with captureObject j because the copies were appended in
                    ' source order to a pattern list that was empty before AddRange.
                    For j As Integer = 0 To programTimeLineListBase(newIndex)(currentGroupObject.id - 1).colorObjectList.Count - 1
                        Dim captureObject = programTimeLineListBase(newIndex)(currentGroupObject.id - 1).colorObjectList(j)
                        Dim destObject = newProgramObject.colorObjectList(j)
                        Select Case Common.getEffectType(captureObject)
                            Case EFFECT_TYPE.COLOR_FLASH, EFFECT_TYPE.RANDOM
                                If captureObject.UserColorFlag >= 0 Then
                                    addUserColor = userEffectList(currentGroupObject.groupType)(captureObject.UserColorFlag)
                                    Dim tmp As Integer = searchDestUserColor(currentGroupObject.groupType, addUserColor)
                                    If tmp >= 0 Then
                                        destObject.UserColorFlag = tmp
                                    Else
                                        main.userEffectList(currentGroupObject.groupType).Add(New UserSimpleColorEffectBase(addUserColor))
                                        destObject.UserColorFlag = main.userEffectList(currentGroupObject.groupType).Count - 1
                                    End If
                                End If
                            Case EFFECT_TYPE.USER_SIMPLE
                                addUserColor = userEffectList(currentGroupObject.groupType)(captureObject.UserEffectIndex)
                                Dim tmp As Integer = searchDestUserColor(currentGroupObject.groupType, addUserColor)
                                If tmp >= 0 Then
                                    destObject.userEffectIndex = tmp
                                Else
                                    main.userEffectList(currentGroupObject.groupType).Add(New UserSimpleColorEffectBase(addUserColor))
                                    destObject.userEffectIndex = main.userEffectList(currentGroupObject.groupType).Count - 1
                                End If
                            Case EFFECT_TYPE.CHASE, EFFECT_TYPE.RAINBOW
                                For counter As Integer = 0 To captureObject.UserColorFlags.Count - 1
                                    If captureObject.UserColorFlags(counter) >= 0 Then
                                        addUserColor = userEffectList(currentGroupObject.groupType)(captureObject.UserColorFlags(counter))
                                        Dim tmp As Integer = searchDestUserColor(currentGroupObject.groupType, addUserColor)
                                        If tmp >= 0 Then
                                            destObject.userColorFlags(counter) = tmp
                                        Else
                                            main.userEffectList(currentGroupObject.groupType).Add(New UserSimpleColorEffectBase(addUserColor))
                                            destObject.userColorFlags(counter) = main.userEffectList(currentGroupObject.groupType).Count - 1
                                        End If
                                    End If
                                Next
                            Case EFFECT_TYPE.WAVE
                                If captureObject.MoveColorUserColor >= 0 Then
                                    addUserColor = userEffectList(currentGroupObject.groupType)(captureObject.MoveColorUserColor)
                                    Dim tmp As Integer = searchDestUserColor(currentGroupObject.groupType, addUserColor)
                                    If tmp >= 0 Then
                                        destObject.moveColorUserColor = tmp
                                    Else
                                        main.userEffectList(currentGroupObject.groupType).Add(New UserSimpleColorEffectBase(addUserColor))
                                        destObject.moveColorUserColor = main.userEffectList(currentGroupObject.groupType).Count - 1
                                    End If
                                End If
                                If captureObject.AfterColorUserColor >= 0 Then
                                    addUserColor = userEffectList(currentGroupObject.groupType)(captureObject.AfterColorUserColor)
                                    Dim tmp As Integer = searchDestUserColor(currentGroupObject.groupType, addUserColor)
                                    If tmp >= 0 Then
                                        destObject.AfterColorUserColor = tmp
                                    Else
                                        main.userEffectList(currentGroupObject.groupType).Add(New UserSimpleColorEffectBase(addUserColor))
                                        destObject.AfterColorUserColor = main.userEffectList(currentGroupObject.groupType).Count - 1
                                    End If
                                End If
                        End Select
                    Next
                End If
            Next
        Next
        ' main's views are refreshed once, after all patterns are in.
        main.updateGroupDataGridView()
        main.updateProgramListBox()
    End Sub

    ''' <summary>
    ''' Scenes refer to patterns by index, so capture needs main to have a pattern at the same index
    ''' with exactly the same name; anything else blocks it. A matching pattern whose duration in
    ''' main is zero or less only warns. Example: a scene uses index 3 named "Intro". If main's
    ''' pattern 3 is "Intro" it passes; "Outro", or only 3 patterns in main, blocks. The message
    ''' shows the zero-based index padded as "003", while the pattern list numbers that row "004".
    ''' </summary>
    Private Function checkCaptureScene(ByVal index As Object, ByRef errorText As Object) As Boolean
        Dim flag As Boolean = True
        Dim title As String = eventTimeLineList(index).myTitle
        Dim j, pattern_index As Integer
        Dim pattern_name As String
        For j = 0 To eventTimeLineList(index).eventObjectList.Count - 1
            pattern_index = eventTimeLineList(index).eventObjectList(j).Index
            pattern_name = programTimeLineNameList(pattern_index)
            If main.programTimeLineListBase.Count > pattern_index Then
                If Not main.programTimeLineNameList(pattern_index).Equals(pattern_name) Then
                    errorText &= "シーン[" & title & "]で使用されているパターン " & pattern_index.ToString.PadLeft(3, "0"c) & "[" & pattern_name & "]と同ID、同名のパターンが無いため取り込みを行えません。(続行不可)" & vbCrLf
                    flag = False
                Else
                    If main.getProgramTimeLineDuration(pattern_index) <= 0 Then
                        errorText &= "シーン[" & title & "]で使用されているパターン " & pattern_index.ToString.PadLeft(3, "0"c) & "[" & pattern_name & "]は取り込み先でパターンデータが存在しません。続行をするとこのパターンはシーンから削除した状態で取り込みを実行します。(続行可)" & vbCrLf
                    End If
                End If
            Else
                errorText &= "シーン[" & title & "]で使用されているパターン " & pattern_index.ToString.PadLeft(3, "0"c) & "[" & pattern_name & "]と同ID、同名のパターンが無いため取り込みを行えません。(続行不可)" & vbCrLf
                flag = False
            End If
        Next
        Return flag
    End Function
    ''' <summary>
    ''' Each selected scene becomes a new timeline at the end of main's scene list, titled with
    ''' "_Cap" and filled by copy. Event objects whose pattern has duration -1 in main are then
    ''' removed, walking backwards so each removal leaves the indices still to visit unchanged.
    ''' </summary>
    Private Sub execCaptureScene(ByVal list As List(Of Integer))
        Dim j As Integer
        Dim newEvent, destEvent As EventTimeLine
        For Each i As Integer In list
            destEvent = eventTimeLineList(i)
            main.EventControl.addNewEventTimeLine()
            newEvent = main.EventControl.eventTimeLineList(main.EventControl.eventTimeLineList.Count - 1)
            newEvent.setTitle(destEvent.myTitle & "_Cap")
            newEvent.copy(destEvent)
            For j = newEvent.eventObjectList.Count - 1 To 0 Step -1
                If main.getProgramTimeLineDuration(newEvent.eventObjectList(j).Index) = -1 Then newEvent.removeEventObject(j, False, True)
            Next
        Next
        ' Colors and view are refreshed once after all scenes are added.
        main.EventControl.updateEventObjectColor()
        main.EventControl.refreshView(False)
    End Sub
    ''' <summary>
    ''' Applies the same same-index, same-name rule as checkCaptureScene, against main's ordinary
    ''' pattern list.
    ''' </summary>
    Private Function checkCaptureSmpteScene(ByVal index As Object, ByRef errorText As Object) As Boolean
        Dim flag As Boolean = True
        Dim title As String = smpteEventTimeLineList(index).myTitle
        Dim j, pattern_index As Integer
        Dim pattern_name As String
        For j = 0 To smpteEventTimeLineList(index).eventObjectList.Count - 1
            pattern_index = smpteEventTimeLineList(index).eventObjectList(j).Index
            pattern_name = programTimeLineNameList(pattern_index)
            If main.programTimeLineListBase.Count > pattern_index Then
                If Not main.programTimeLineNameList(pattern_index).Equals(pattern_name) Then
                    errorText &= "SMPTEシーン[" & title & "]で使用されているパターン " & pattern_index.ToString.PadLeft(3, "0"c) & "[" & pattern_name & "]と同ID、同名のパターンが無いため取り込みを行えません。(続行不可)" & vbCrLf
                    flag = False
                Else
                    If main.getProgramTimeLineDuration(pattern_index) <= 0 Then
                        errorText &= "SMPTEシーン[" & title & "]で使用されているパターン " & pattern_index.ToString.PadLeft(3, "0"c) & "[" & pattern_name & "]は取り込み先でパターンデータが存在しません。続行をするとこのパターンはシーンから削除した状態で取り込みを実行します。(続行可)" & vbCrLf
                    End If
                End If
            Else
                errorText &= "SMPTEシーン[" & title & "]で使用されているパターン " & pattern_index.ToString.PadLeft(3, "0"c) & "[" & pattern_name & "]と同ID、同名のパターンが無いため取り込みを行えません。(続行不可)" & vbCrLf
                flag = False
            End If
        Next
        Return flag
    End Function
    ''' <summary>
    ''' Mirrors execCaptureScene, but targets main.SmpteEventControl.
    ''' </summary>
    Private Sub execCaptureSmpteScene(ByVal list As List(Of Integer))
        Dim j As Integer
        Dim newEvent, destEvent As EventTimeLine
        For Each i As Integer In list
            destEvent = smpteEventTimeLineList(i)
            main.SmpteEventControl.addNewEventTimeLine()
            newEvent = main.SmpteEventControl.eventTimeLineList(main.SmpteEventControl.eventTimeLineList.Count - 1)
            newEvent.setTitle(destEvent.myTitle & "_Cap")
            newEvent.copy(destEvent)
            For j = newEvent.eventObjectList.Count - 1 To 0 Step -1
                If main.getProgramTimeLineDuration(newEvent.eventObjectList(j).Index) = -1 Then newEvent.removeEventObject(j, False, True)
            Next
        Next
        main.SmpteEventControl.updateEventObjectColor()
        main.SmpteEventControl.refreshView(False)
    End Sub
    ''' <summary>
    ''' Linear search of main's user colors for one group type index, returning the first position
    ''' where isEquals matches, or -1 when none does.
    ''' </summary>
    Public Function searchDestUserColor(ByVal type As Integer, ByVal obj As UserSimpleColorEffectBase) As Integer
        For counter = 0 To main.userEffectList(type).Count - 1
            If main.userEffectList(type)(counter).isEquals(obj) Then
                Return counter
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Runs the same search over the pending colors, so each distinct color is queued once per
    ''' group type no matter how many effects use it.
    ''' </summary>
    Public Function addUserColorListIndexOf(ByVal type As Integer, ByVal obj As UserSimpleColorEffectBase) As Integer
        For counter = 0 To addUserColorList(type).Count - 1
            If addUserColorList(type)(counter).isEquals(obj) Then
                Return counter
            End If
        Next
        Return -1
    End Function
End Class
