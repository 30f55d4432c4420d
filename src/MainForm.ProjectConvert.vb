' Converts the open project into the folder layout of a chosen target version and hosts several
' other MainForm helpers. projectConvert asks for the target, runs
' checkProjectForTargetLediocVersion, empties the output folders with clearConvertDirectory, then
' runs the per-section converters in a fixed order. Any failing converter makes it wipe the
' folders again. The remaining members share form state: scroll handlers keep per-canvas scroll
' points in step with their panels, effect counters feed the limit checks and labels, palette
' lists keep bounded colour histories, and a queue of received network data is guarded by syncObj.
Imports LedColorPlayer.ProjectFileBuffer
Imports LedColorPlayer.SetupFileBuffer
Imports System.Net.Sockets
Imports LedColorPlayer.Common
Imports System.IO.Path


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' BackgroundWorker raises this event whether the work finished, was cancelled or threw, so the
    ''' communication window is closed in every case.
    ''' </summary>
    Private Sub SendProjectBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles SendProjectBackgroundWorker.RunWorkerCompleted

        closeCommunicationWindow()
    End Sub

    ''' <summary>
    ''' Returns True only when every converter step ran. A False return comes from a cancelled
    ''' dialog, a blocking check message, or a failed converter; after a converter failure the
    ''' output folders have been emptied again.
    ''' </summary>
    Private Function projectConvert() As Boolean

        Dim projectPath As String
        ' Drops the file name, then the next line drops one more folder. For example, filePath
        ' "D\P\S\f" becomes "D\P\S" and then "D\P", the folder whose subfolders receive the
        ' output.
        projectPath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        Dim returnFlag As Boolean = False
        projectPath = projectPath.Substring(0, projectPath.LastIndexOf("\"c))


        Using selectLediocVersionWindow As New SelectLediocVersionWindow()
            If selectLediocVersionWindow.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Return False
            Else
                ' The value is an index into LediocVersions. The later tests against 1 and 2 and
                ' the table lookups in the check all depend on this index.
                convertTargetLediocVersion = selectLediocVersionWindow.getSelectVersionIndex()
            End If
        End Using
        Dim convertCheckMessage As String = checkProjectForTargetLediocVersion()
        ' The conversion may continue only when no line of the check message carries the 続行不可
        ' marker.
        Dim convertCheck As Boolean = convertCheckMessage.IndexOf("続行不可") = -1
        ' An empty message means the target can take everything, so no dialog is shown.
        If Not convertCheckMessage.Equals("") Then

            If convertCheck Then
                convertCheckMessage = convertCheckMessage & vbCrLf & "コンバート処理を続行しますか？"

                If showRichTextOkCancelDialog("", convertCheckMessage) = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            Else
                convertCheckMessage = convertCheckMessage & vbCrLf & "コンバート処理を続行出来ません。"

                If showRichTextOkDialog("", convertCheckMessage) = Windows.Forms.DialogResult.OK Then
                    Return False
                End If
            End If


        End If

        ' Starts from empty output folders so that files from an earlier conversion cannot mix
        ' with this one.
        clearConvertDirectory(projectPath)

        ' These three steps return nothing, so they are not checked. Only the steps from
        ' convertChase on can stop the conversion.
        convertDmxPatch(projectPath)
        convertColorOffset(projectPath)
        convertGroup(projectPath)

        ' Each checked step that fails clears the output folders before returning. No
        ' half-converted project is left on disk.
        If Not convertChase(projectPath) Then
            clearConvertDirectory(projectPath)
            Return False
        End If
        ' Wave and random effects are written only for target index 1 and above. This matches
        ' clearConvertDirectory, which removes the Effect folder below index 1.
        If convertTargetLediocVersion >= 1 Then
            If Not convertWave(projectPath) Then
                clearConvertDirectory(projectPath)
                Return False
            End If

            If Not convertRandom(projectPath) Then
                clearConvertDirectory(projectPath)
                Return False
            End If
        End If
        If Not convertPattern(projectPath) Then
            clearConvertDirectory(projectPath)
            Return False
        End If
        If Not convertScene(projectPath) Then
            clearConvertDirectory(projectPath)
            Return False
        End If
        If Not convertSmpteScene(projectPath) Then
            clearConvertDirectory(projectPath)
            Return False
        End If
        ' The RDM schedule is written only for index 2 and above, the same threshold at which
        ' clearConvertDirectory keeps the RDM and Version folders.
        If convertTargetLediocVersion >= 2 Then
            If Not convertRdmSchedule(projectPath) Then
                clearConvertDirectory(projectPath)
                Return False
            End If
        End If
        ' The play setup is written last and is not checked for failure.
        convertPlaySetup(projectPath)

        Return True


    End Function

    ''' <summary>
    ''' What in the project the chosen target (convertTargetLediocVersion) can't take, one line
    ''' each, "" when nothing. Lines with 続行不可 stop the conversion: counts over the target's
    ''' tables (the convert pads to them and does not cut), and the 08:00 base below
    ''' FARM_VER_DAYACROSS (convertScene corrects the time only from V_5_2_0). The other lines name
    ''' what the conversion leaves out. The target's version number comes from its LediocVersions
    ''' name: V_3_2_0 gives 320.
    ''' </summary>
    Private Function checkProjectForTargetLediocVersion() As String
        Dim msg As New List(Of String)
        ' targetVer turns the enum name into a number so it can be compared with the FARM_VER_*
        ' thresholds. The RDM test further down compares enum members directly instead.
        Dim targetVer As Integer = Integer.Parse([Enum].GetName(GetType(LediocVersions), convertTargetLediocVersion).Replace("V_", "").Replace("_", ""))

        ' Each limit is looked up in a table indexed by the same target index.
        If setupCanvasObjects.Count > FixtureMaxTables(convertTargetLediocVersion) Then
            msg.Add("[続行不可] フィクスチャ数(" & setupCanvasObjects.Count & ")がターゲットバージョンでの設定可能最大数(" & FixtureMaxTables(convertTargetLediocVersion) & ")を超えています。")
        End If
        If groupList.Count > GroupMaxTables(convertTargetLediocVersion) Then
            msg.Add("[続行不可] グループ数(" & groupList.Count & ")がターゲットバージョンでの設定可能最大数(" & GroupMaxTables(convertTargetLediocVersion) & ")を超えています。")
        End If
        ' Every group is checked separately, so one line is added for each oversized group.
        For Each grp As groupObject In groupList
            If grp.items.Count > GroupInFixtureMaxTables(convertTargetLediocVersion) Then
                msg.Add("[続行不可] グループ[" & grp.name & "]のフィクスチャ数(" & grp.items.Count & ")がターゲットバージョンでの設定可能最大数(" & GroupInFixtureMaxTables(convertTargetLediocVersion) & ")を超えています。")
            End If
        Next
        If targetVer < FARM_VER_DAYACROSS AndAlso EventControl.dayAcrossMode = DayAcrossMode.EIGHT Then
            msg.Add("[続行不可] ターゲットバージョンは基点時間08:00に対応していません。基点時間を00:00に変更してください。")
        End If
        If targetVer < FARM_VER_NEWEFF AndAlso getAllWaveEffectNum() + getAllRandomEffectNum() > 0 Then
            msg.Add("ウェーブエフェクト・ランダムエフェクトはターゲットバージョンに対応していない為コンバートされません。")
        End If
        If targetVer < FARM_VER_AREA AndAlso SetupWindow.isUseAreaSetting Then
            msg.Add("エリア設定はターゲットバージョンに対応していない為コンバートされません。")
        End If
        If convertTargetLediocVersion < LediocVersions.V_4_0_0 AndAlso RdmControl.eventTimeLineList.Exists(Function(rdm) rdm.eventObjectList.Count > 0) Then
            msg.Add("RDMスケジュールはターゲットバージョンに対応していない為コンバートされません。")
        End If

        ' Joining an empty list gives "", which projectConvert treats as nothing to report.
        Return String.Join(vbCrLf, msg)
    End Function

    Public Function getLanPacketSize() As Integer
        ' Fixed at 10240.
        Return 1024 * 10
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        SyncLock syncObj
            closeConnection(False)
        End SyncLock


    End Sub

    Private Sub EventControl_Load_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Ensures that all eight output subfolders exist, then deletes the files in each of them
    ''' except Project. Folders that the target does not use are removed afterwards. It runs before
    ''' converting and again after a failed step.
    ''' </summary>
    Private Sub clearConvertDirectory(ByVal projectPath As String)


        ' The folders are created first so that the GetFiles calls below never hit a missing
        ' directory.
        If Not (IO.Directory.Exists(projectPath + "\Setup")) Then
            IO.Directory.CreateDirectory(projectPath + "\Setup")
        End If
        If Not (IO.Directory.Exists(projectPath + "\Pattern")) Then
            IO.Directory.CreateDirectory(projectPath + "\Pattern")
        End If
        If Not (IO.Directory.Exists(projectPath + "\Project")) Then
            IO.Directory.CreateDirectory(projectPath + "\Project")
        End If
        If Not (IO.Directory.Exists(projectPath + "\Scene")) Then
            IO.Directory.CreateDirectory(projectPath + "\Scene")
        End If
        If Not (IO.Directory.Exists(projectPath + "\Chase")) Then
            IO.Directory.CreateDirectory(projectPath + "\Chase")
        End If
        If Not (IO.Directory.Exists(projectPath + "\Effect")) Then
            IO.Directory.CreateDirectory(projectPath + "\Effect")
        End If
        If Not (IO.Directory.Exists(projectPath + "\RDM")) Then
            IO.Directory.CreateDirectory(projectPath + "\RDM")
        End If
        If Not (IO.Directory.Exists(projectPath + "\Version")) Then
            IO.Directory.CreateDirectory(projectPath + "\Version")
        End If

        Dim files As String()
        files = IO.Directory.GetFiles(projectPath + "\Setup")
        For i = 0 To files.Length - 1
            IO.File.Delete(files(i))
        Next
        files = IO.Directory.GetFiles(projectPath + "\Pattern")
        For i = 0 To files.Length - 1
            IO.File.Delete(files(i))
        Next
        files = IO.Directory.GetFiles(projectPath + "\Scene")
        For i = 0 To files.Length - 1
            IO.File.Delete(files(i))
        Next
        files = IO.Directory.GetFiles(projectPath + "\Chase")
        For i = 0 To files.Length - 1
            IO.File.Delete(files(i))
        Next
        files = IO.Directory.GetFiles(projectPath + "\Effect")
        For i = 0 To files.Length - 1
            IO.File.Delete(files(i))
        Next
        ' Index 0 has no Effect folder. The folder is emptied before it is removed because
        ' Directory.Delete without the recursive flag needs an empty folder.
        If convertTargetLediocVersion < 1 Then
            IO.Directory.Delete(projectPath + "\Effect")
        End If
        files = IO.Directory.GetFiles(projectPath + "\RDM")
        For i = 0 To files.Length - 1
            IO.File.Delete(files(i))
        Next
        ' RDM and Version are kept only from index 2, matching the convertRdmSchedule gate in
        ' projectConvert.
        If convertTargetLediocVersion < 2 Then
            IO.Directory.Delete(projectPath + "\RDM")
        End If
        files = IO.Directory.GetFiles(projectPath + "\Version")
        For i = 0 To files.Length - 1
            IO.File.Delete(files(i))
        Next
        If convertTargetLediocVersion < 2 Then
            IO.Directory.Delete(projectPath + "\Version")
        End If
    End Sub

    ''' <summary>
    ''' Each scroll handler applies the new position on the scrolled axis and keeps the other axis
    ''' from the stored point. It then saves the new value so later scrolls and redraws use the
    ''' current offset.
    ''' </summary>
    Private Sub Setup_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Setup.Scroll

        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

            Setup.AutoScrollPosition = New Point(e.NewValue, setupCanvasScrollPoint.Y)
            setupCanvasScrollPoint.X = e.NewValue
        ElseIf e.ScrollOrientation = ScrollOrientation.VerticalScroll Then

            Setup.AutoScrollPosition = New Point(setupCanvasScrollPoint.X, e.NewValue)
            setupCanvasScrollPoint.Y = e.NewValue
        End If
        refreshSetupView()

    End Sub

    Private Sub PatchUniv_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles univ1.Scroll, univ2.Scroll


        ' The TabPage name picks the universe. Any sender not named "univ1" is treated as univ2.
        If (CType(sender, TabPage).Name.Equals("univ1")) Then
            If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

                univ1.AutoScrollPosition = New Point(e.NewValue, patchCanvasUniv1ScrollPoint.Y)
                patchCanvasUniv1ScrollPoint.X = e.NewValue
            ElseIf e.ScrollOrientation = ScrollOrientation.VerticalScroll Then

                univ1.AutoScrollPosition = New Point(patchCanvasUniv1ScrollPoint.X, e.NewValue)
                patchCanvasUniv1ScrollPoint.Y = e.NewValue
            End If
        Else
            If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

                univ2.AutoScrollPosition = New Point(e.NewValue, patchCanvasUniv2ScrollPoint.Y)
                patchCanvasUniv2ScrollPoint.X = e.NewValue
            ElseIf e.ScrollOrientation = ScrollOrientation.VerticalScroll Then

                univ2.AutoScrollPosition = New Point(patchCanvasUniv2ScrollPoint.X, e.NewValue)
                patchCanvasUniv2ScrollPoint.Y = e.NewValue
            End If
        End If
        ' Both universes share one redraw, so the patch view is repainted after either one
        ' scrolls.
        refreshPatchView()
    End Sub
    Private Sub Items_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles patternItemCanvasBase.Scroll

        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

            patternItemCanvasBase.AutoScrollPosition = New Point(e.NewValue, patternItemsCanvasScrollPoint.Y)
            patternItemsCanvasScrollPoint.X = e.NewValue
        ElseIf e.ScrollOrientation = ScrollOrientation.VerticalScroll Then

            patternItemCanvasBase.AutoScrollPosition = New Point(patternItemsCanvasScrollPoint.X, e.NewValue)
            patternItemsCanvasScrollPoint.Y = e.NewValue
        End If
        refreshCanvasView()
    End Sub

    Private Sub EventItemPanelBase_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles EventItemPanelBase.Scroll

        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

            EventItemPanelBase.AutoScrollPosition = New Point(e.NewValue, eventItemsCanvasScrollPoint.Y)
            eventItemsCanvasScrollPoint.X = e.NewValue
        ElseIf e.ScrollOrientation = ScrollOrientation.VerticalScroll Then

            EventItemPanelBase.AutoScrollPosition = New Point(eventItemsCanvasScrollPoint.X, e.NewValue)
            eventItemsCanvasScrollPoint.Y = e.NewValue
        End If
        refreshCanvasView()
    End Sub

    Private Sub Item_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Item.Scroll

        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

            Item.AutoScrollPosition = New Point(e.NewValue, itemCanvasScrollPoint.Y)
            itemCanvasScrollPoint.X = e.NewValue
        ElseIf e.ScrollOrientation = ScrollOrientation.VerticalScroll Then

            Item.AutoScrollPosition = New Point(itemCanvasScrollPoint.X, e.NewValue)
            itemCanvasScrollPoint.Y = e.NewValue
        End If
        refreshCanvasView()
    End Sub

    Private Sub config_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles config.Scroll

        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

            config.AutoScrollPosition = New Point(e.NewValue, configCanvasScrollPoint.Y)
            configCanvasScrollPoint.X = e.NewValue
        ElseIf e.ScrollOrientation = ScrollOrientation.VerticalScroll Then

            config.AutoScrollPosition = New Point(configCanvasScrollPoint.X, e.NewValue)
            configCanvasScrollPoint.Y = e.NewValue
        End If
        refreshView()
    End Sub

    ''' <summary>
    ''' Walks every pattern timeline, every program object in it, and every colour object in that.
    ''' It counts the objects whose getEffectType is 6; the wave and random counters below work the
    ''' same way with 7 and 8.
    ''' </summary>
    Public Function getAllChaseEffectNum() As Integer

        Dim chaseNum As Integer = 0
        For i = 0 To programTimeLineListBase.Count - 1
            For j = 0 To programTimeLineListBase(i).Count - 1
                Dim item As ProgramObject = programTimeLineListBase(i)(j)
                For k = 0 To item.colorObjectList.Count - 1
                    If (getEffectType(item.colorObjectList(k)) = 6) Then
                        chaseNum = chaseNum + 1
                    End If
                Next
            Next
        Next

        Return chaseNum

    End Function

    Public Function getAllWaveEffectNum() As Integer

        Dim waveNum As Integer = 0
        For i = 0 To programTimeLineListBase.Count - 1
            For j = 0 To programTimeLineListBase(i).Count - 1
                Dim item As ProgramObject = programTimeLineListBase(i)(j)
                For k = 0 To item.colorObjectList.Count - 1
                    If (getEffectType(item.colorObjectList(k)) = 7) Then
                        waveNum = waveNum + 1
                    End If
                Next
            Next
        Next
        Return waveNum

    End Function
    Public Function getAllRandomEffectNum() As Integer

        Dim randomNum As Integer = 0
        For i = 0 To programTimeLineListBase.Count - 1
            For j = 0 To programTimeLineListBase(i).Count - 1
                Dim item As ProgramObject = programTimeLineListBase(i)(j)
                For k = 0 To item.colorObjectList.Count - 1
                    If (getEffectType(item.colorObjectList(k)) = 8) Then
                        randomNum = randomNum + 1
                    End If
                Next
            Next
        Next
        Return randomNum

    End Function

    ''' <summary>
    ''' True when adding addNum would go past 100. For example, 98 existing plus 3 gives 101, so
    ''' True; 97 plus 3 gives exactly 100, so False. The wave check uses 300 and the random check
    ''' 100, the same limits updateProjectEffectNumLabel shows.
    ''' </summary>
    Public Function isOverChaseNum(ByVal addNum As Integer) As Boolean
        Dim chaseNum As Integer = getAllChaseEffectNum()

        Return (chaseNum + addNum) > 100
    End Function
    Public Function isOverWaveNum(ByVal addNum As Integer) As Boolean
        Dim waveNum As Integer = getAllWaveEffectNum()

        Return (waveNum + addNum) > 300
    End Function
    Public Function isOverRandomNum(ByVal addNum As Integer) As Boolean
        Dim randomNum As Integer = getAllRandomEffectNum()

        Return (randomNum + addNum) > 100
    End Function

    ''' <summary>
    ''' Resets the timeline to one day at the given subdivision, sets the scroll range, and moves
    ''' the view back to the start.
    ''' </summary>
    Public Sub setTimePunc(ByVal punc As Integer)

        time_punc = punc
        num_punc = 1
        timeline_start = 0
        ' The end is the last subdivision of 23:59:59. With punc 10 the string is "23:59:59:9",
        ' and with 30 it is "23:59:59:29".
        timeline_end = timeCodeStringToInteger("23:59:59" + ":" + (time_punc - 1).ToString, time_punc)
        timeline_len = timeline_end - timeline_start

        graphHScrollBar.Maximum = timeline_len / time_punc
        graphHScrollBar.Value = 0

        updateGraphHtrackBar()

    End Sub

    ''' <summary>
    ''' Mode 0 uses 10 subdivisions and mode 1 uses 30. Any other mode changes editMode but leaves
    ''' the timeline as it was.
    ''' </summary>
    Public Sub setEditMode(ByVal mode As Integer)

        editMode = mode
        If (editMode = 0) Then
            setTimePunc(10)
        ElseIf (editMode = 1) Then
            setTimePunc(30)
        End If


    End Sub

    ''' <summary>
    ''' Each entry is an integer array of R, G, B and a fourth value. The colour is built from the
    ''' first three with full alpha.
    ''' </summary>
    Private Function getPaletteHistoryColor(ByVal type As Integer, ByVal index As Integer) As Object
        Return Color.FromArgb(paletteHistory(type)(index)(0), paletteHistory(type)(index)(1), paletteHistory(type)(index)(2))
    End Function

    Private Function getPaletteUserColor(ByVal type As Integer, ByVal index As Integer) As Object
        Return Color.FromArgb(paletteUserColor(type)(index)(0), paletteUserColor(type)(index)(1), paletteUserColor(type)(index)(2))
    End Function


    ''' <summary>
    ''' Keeps at most 10 entries per type. A type index past the end of paletteHistory is ignored.
    ''' </summary>
    Public Sub addPaletteHistoryColor(ByVal type As Integer, ByVal col As Color, ByVal another As Integer)

        If (type <= paletteHistory.Count - 1) Then
            Dim i As Integer
            For i = 0 To paletteHistory(type).Count - 1
                ' An entry counts as a duplicate only when both the colour and the fourth value
                ' match. A duplicate is ignored and keeps its current position.
                If (col = getPaletteHistoryColor(type, i) And another = paletteHistory(type)(i)(3)) Then
                    Return
                End If
            Next
            If (paletteHistory(type).Count < 10) Then
                paletteHistory(type).Add(New Integer() {col.R, col.G, col.B, another})
            Else
                paletteHistory(type).RemoveAt(0)
                paletteHistory(type).Add(New Integer() {col.R, col.G, col.B, another})
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like addPaletteHistoryColor, with the same 10-entry limit and duplicate rule, but on
    ''' paletteUserColor.
    ''' </summary>
    Public Sub addPaletteUserColor(ByVal type As Integer, ByVal col As Color, ByVal another As Integer)

        If (type <= paletteUserColor.Count - 1) Then
            Dim i As Integer
            For i = 0 To paletteUserColor(type).Count - 1
                If (col = getPaletteUserColor(type, i) And another = paletteUserColor(type)(i)(3)) Then
                    Return
                End If
            Next
            If (paletteUserColor(type).Count < 10) Then
                paletteUserColor(type).Add(New Integer() {col.R, col.G, col.B, another})
            Else
                paletteUserColor(type).RemoveAt(0)
                paletteUserColor(type).Add(New Integer() {col.R, col.G, col.B, another})
            End If
        End If
    End Sub

    Private Sub ToolStripMenuItem_File_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_File.Click
        GroupDataGridView.EndEdit()
    End Sub

    Public Sub updateSetupFixtureNumLabel()

        ' The count is shown against a fixed 1024.
        SetupFixtureInfoLabel.Text = "配置フィクスチャ情報 " & setupCanvasObjects.Count.ToString() & "/" & 1024.ToString()
    End Sub

    Public Sub clearEtherReceiveCue()
        ' Uses the same lock as updateEtherReceiveData, so clearing cannot interleave with taking
        ' an entry.
        SyncLock syncObj
            etherReceiveCueList.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes the oldest queued packet, if any, into tcpReceiveData and removes it from the queue,
    ''' so packets are handled first in, first out. When the queue is empty, fEtherReceived is False
    ''' and tcpReceiveData is Nothing. Readers should call this before checking either field.
    ''' </summary>
    Public Sub updateEtherReceiveData()
        SyncLock syncObj
            fEtherReceived = False
            tcpReceiveData = Nothing
            If (etherReceiveCueList.Count > 0) Then
                fEtherReceived = True
                ' Sizes the buffer to exactly the packet length before copying, so packets of
                ' different sizes never leave stale bytes.
                ReDim tcpReceiveData(etherReceiveCueList(0).Count() - 1)
                Array.Copy(etherReceiveCueList(0).ToArray(), tcpReceiveData, etherReceiveCueList(0).Count())
                etherReceiveCueList.RemoveAt(0)

            End If

        End SyncLock

    End Sub


    ''' <summary>
    ''' Returns True straight away when area settings are off. Otherwise it checks that no patched
    ''' fixture partly overlaps an enabled area, and that each group's fixtures lie in one area.
    ''' Every problem found shows its own dialog and makes the result False; checking then
    ''' continues.
    ''' </summary>
    Private Function checkAreaSetting() As Boolean


        Dim retFlag As Boolean = True


        Dim areaSettingParam As Integer
        areaSettingParam = SetupWindow.getAreaSettingParameter()
        Dim univStartAddress(1)() As Integer
        Dim univEndAddress(1)() As Integer
        If (Not SetupWindow.isUseAreaSetting()) Then
            Return True
        End If
        For univIndex As Integer = 0 To 1
            ReDim univStartAddress(univIndex)(3)
            ReDim univEndAddress(univIndex)(3)
        Next
        For univIndex As Integer = 0 To 1
            For areaIndex = 0 To 3
                univStartAddress(univIndex)(areaIndex) = SetupWindow.getAreaStartAddress(univIndex, areaIndex)
                univEndAddress(univIndex)(areaIndex) = SetupWindow.getAreaEndAddress(univIndex, areaIndex)
                ' -1 marks an unset bound and is kept as is. Set bounds of the second universe are
                ' shifted by 512, so both universes share one address line from 0 to 1023.
                If (univStartAddress(univIndex)(areaIndex) <> -1) Then
                    univStartAddress(univIndex)(areaIndex) = univStartAddress(univIndex)(areaIndex) + univIndex * 512
                End If
                If (univEndAddress(univIndex)(areaIndex) <> -1) Then
                    univEndAddress(univIndex)(areaIndex) = univEndAddress(univIndex)(areaIndex) + univIndex * 512
                End If
            Next
        Next


        For objectIndex As Integer = 0 To setupCanvasObjects.Count - 1
            Dim item As setupObject = setupCanvasObjects(objectIndex)

            ' Fixtures with addrIndex -1 have no patch address and are skipped in both checks.
            If (item.addrIndex <> -1) Then
                Dim st, ed As Integer
                st = item.addrIndex
                ed = item.addrIndex + (setupObjectChannelNums(item.itemId) - 1)

                ' The rectangles serve as address ranges. Only X and width matter, and Y and
                ' height are the same for both, so Contains and IntersectsWith act as range tests.
                Dim rct0 As New Rectangle(st, 0, setupObjectChannelNums(item.itemId), 5)
                For univIndex = 0 To 1
                    For areaIndex = 0 To 3
                        Dim rct1 As New Rectangle(univStartAddress(univIndex)(areaIndex), 0, univEndAddress(univIndex)(areaIndex) - univStartAddress(univIndex)(areaIndex) + 1, 5)

                        Dim bt As Integer = 1 << areaIndex
                        ' Bit areaIndex of the parameter enables an area for this check. For
                        ' example, a value of 5 checks areas 0 and 2.
                        If ((areaSettingParam And bt) <> 0) Then
                            ' A fixture fully inside an area, or fully outside it, is accepted.
                            ' Only a partial overlap is an error: an area covering 1 to 10 and a
                            ' fixture at 8 with 4 channels (8 to 11) intersect without
                            ' containment.
                            If (rct1.Contains(rct0)) Then
                                Continue For
                            End If
                            If (rct1.IntersectsWith(rct0) = False) Then
                                Continue For
                            End If
                            Dim errorMsg As String = ""
                            errorMsg = "DMXアドレスの[Univ#" & (univIndex + 1) & " " & (st - (univIndex * 512) + 1) & "～" & (ed - (univIndex * 512) + 1) & "]にマッピングされているフィクスチャはエリアを跨いでいます。"
                            Common.showOkDialog("", errorMsg)
                            retFlag = False
                            ' This leaves only the area loop. The next universe is still checked
                            ' for the same fixture.
                            Exit For

                        End If
                    Next
                Next
            End If
        Next
        ' Groups with no fixtures are skipped.
        For groupIndex = 0 To groupList.Count - 1
            Dim areaNo As Integer = -1
            Dim item As groupObject = groupList(groupIndex)
            If (item.items.Count = 0) Then
                Continue For
            End If
            For setupIndex = 0 To item.items.Count - 1
                Dim currentAreaNo As Integer = -1
                If (item.items(setupIndex).addrIndex <> -1) Then
                    Dim rct0 As New Rectangle(item.items(setupIndex).addrIndex, 0, setupObjectChannelNums(item.items(setupIndex).itemId), 5)

                    ' Finds the first area, in any universe and whether enabled or not, that fully
                    ' contains the fixture. Only the area index is kept, so area 0 of either
                    ' universe counts as the same area. A fixture inside no area gets -1.
                    For univIndex = 0 To 1
                        For areaIndex = 0 To 3

                            Dim rct1 As New Rectangle(univStartAddress(univIndex)(areaIndex), 0, univEndAddress(univIndex)(areaIndex) - univStartAddress(univIndex)(areaIndex) + 1, 5)

                            If (rct1.Contains(rct0)) Then
                                currentAreaNo = areaIndex
                                Exit For
                            End If


                        Next
                        If (currentAreaNo <> -1) Then
                            Exit For
                        End If
                    Next

                    ' The first fixture with a known area sets the group's area. A fixture with -1
                    ' that comes after it counts as a mismatch.
                    If (areaNo = -1) Then
                        areaNo = currentAreaNo
                    End If
                    If (areaNo <> currentAreaNo) Then
                        Common.showOkDialog("", "グループ[" + groupList(groupIndex).name + "]に複数のエリアのフィクスチャが設定されています。")
                        retFlag = False
                        ' One dialog per group is enough, so the rest of that group's fixtures are
                        ' not checked.
                        Exit For
                    End If
                End If

            Next

        Next

        Return retFlag

    End Function
    Public Sub updateProjectEffectNumLabel()

        ' The 100, 300 and 100 shown here are the same limits that isOverChaseNum, isOverWaveNum
        ' and isOverRandomNum enforce.
        ProjectEffectNumLabel.Text = "チェイス(" + getAllChaseEffectNum().ToString() + "/" + 100.ToString() + ")" & " " & "ウェーブ(" + getAllWaveEffectNum().ToString() + "/" + 300.ToString() + ")" & " " & "ランダム(" + getAllRandomEffectNum().ToString() + "/" + 100.ToString() + ")"
    End Sub
    Public Sub updatePatternGroupLoopLabel()
        ' With no active pattern the label keeps its previous text.
        If activeProgramIndex <= -1 Then
            Return
        End If
        PatternGroupLoopLabel.Text = "パターン内ループグループ情報 " + getPatternLoopGroupNum(activeProgramIndex).ToString() & "/" + 50.ToString()
    End Sub
    ''' <summary>
    ''' Counts the program objects in the pattern that have at least one colour loop, shown against
    ''' 50 in the label. An index past the end of the timeline list gives 0.
    ''' </summary>
    Public Function getPatternLoopGroupNum(ByVal patternIndex As Integer) As Integer
        Dim totalLoopGroupNum = 0
        If programTimeLineListBase.Count <= patternIndex Then
            Return totalLoopGroupNum
        End If

        For j = 0 To programTimeLineListBase(patternIndex).Count - 1
            If programTimeLineListBase(patternIndex)(j).colorLoopList.Count > 0 Then
                totalLoopGroupNum += 1
            End If
        Next

        Return totalLoopGroupNum
    End Function

End Class
