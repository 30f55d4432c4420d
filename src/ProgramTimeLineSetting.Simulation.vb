' Drives the timeline editor's zoom, scrolling, effect property panels and simulated playback. The
' scroll bar counts quarter-cycles of circleTime, so a value v shows times from v*circleTime/4
' across one cycle (four steps), and every view change pushes the scroll value, ms_width and
' circleTime into programTimeLine before refreshView redraws. Play and fast play reset the
' timeline's simulation state and start either backgroundWorker (when a device link is active) or
' setSimulateStartStatus, which runs an FdsTimer whose simulateTick advances simulateTotalCounter
' by simulateMagnification per tick. Each tick handles the A/B points, looping and stopping, and
' stopSimulateTimer tears all of this down again.
Imports System.Drawing
Imports System.ComponentModel

Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

#Region "TimePattern"

    ''' <summary>
    ''' All twelve pattern buttons share this handler, and CheckedChanged fires for the button being
    ''' unchecked as well as the one being checked; the guard on circleTime &lt;&gt; newCircleTime
    ''' makes the call for the previously active pattern change nothing.
    ''' </summary>
    Private Sub TimePatternButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimePatternButton_8.CheckedChanged, TimePatternButton_10.CheckedChanged, TimePatternButton_9.CheckedChanged, TimePatternButton_7.CheckedChanged, TimePatternButton_6.CheckedChanged, TimePatternButton_5.CheckedChanged, TimePatternButton_4.CheckedChanged, TimePatternButton_2.CheckedChanged, TimePatternButton_1.CheckedChanged, TimePatternButton_0.CheckedChanged, TimePatternButton_11.CheckedChanged, TimePatternButton_3.CheckedChanged
        Dim buttonName As String = DirectCast(sender, RadioButton).Name
        ' The pattern index is the numeric suffix of the control name, converted implicitly from
        ' the string, e.g. "TimePatternButton_7" gives 7; a name without such a suffix would
        ' throw.
        Dim i As Integer = buttonName.Split("_"c)(1)
        Dim before As Integer = -1
        ' Read before circleTime is replaced, because getCircleStartTime multiplies by the current
        ' circleTime; display mode 0 later uses it to keep roughly the same start time at the new
        ' scale.
        Dim startTime As Integer = getCircleStartTime()  '現状表示の開始時間
        Dim newCircleTime As Integer = GetCircleTime(i, main.time_punc)  '新しく選択しようとしているパターンの繰り返し長さ
        Dim displayMode As Integer = 0
        Dim unRedoObj As New UnRedoObject
        Dim startPosition As Integer = 0
        Dim endPosition As Integer = 0
        Dim befMs_width As Double = ms_width
        Dim befCircleTime As Integer = circleTime

        ' before stays -1 until some pattern has been made active, and that value suppresses the
        ' undo entry below.
        If activeTimePatternButtonName IsNot Nothing Then before = activeTimePatternButtonName.Split("_"c)(1)

        If circleTime <> newCircleTime Then
            ' The alignment dialog is only offered when there is a single selection or a range
            ' selection; otherwise displayMode stays 0.
            If programTimeLine.selectObjectId > -1 Or programTimeLine.rangeObjectList.Count > 0 Then
                Using optionWnd As New TimePatternOptionWindow
                    optionWnd.StartPosition = FormStartPosition.CenterParent
                    optionWnd.ShowDialog()
                    displayMode = optionWnd.getOptionMode
                    With programTimeLine
                        If .selectObjectId > -1 Then
                            startPosition = .colorObjectList(.selectObjectId).StartTime
                            endPosition = .colorObjectList(.selectObjectId).EndTime
                        Else
                            ' rangeObjectList holds indexes into colorObjectList; the start of its
                            ' first entry and the end of its last entry bound the selected span.
                            startPosition = .colorObjectList(.rangeObjectList(0)).StartTime
                            endPosition = .colorObjectList(.rangeObjectList(.rangeObjectList.Count - 1)).EndTime
                        End If
                    End With
                End Using
            End If
            activeTimePatternButtonName = DirectCast(sender, RadioButton).Name
            circleTime = GetCircleTime(i, main.time_punc)
            ' Example: circleTime 3600 gives a default new-object length of 150 and ms_width of
            ' 10.
            newObjectLength = circleTime / 24
            ms_width = circleTime / 360
            ' Maximum is chosen so that the last full cycle shown (four quarters) ends at
            ' timeline_end, e.g. timeline_end 36000 and circleTime 3600 give (36000 - 3600) / 900
            ' = 36.
            graphScrollBar.Maximum = (timeline_end - circleTime) / (circleTime / 4)

            Select Case displayMode
                Case 1        '始端から合わせる
                    ' Assigning the Double quotient to an Integer rounds to the nearest value, so
                    ' the next line steps back when it rounded up, giving a floor: startPosition
                    ' 1400 with quarter 900 gives 1.56 -> 2, 2*900 > 1400, so 1, and the view
                    ' starts at 900 containing the object start.
                    Dim val As Integer = startPosition / (circleTime / 4)
                    If val * (circleTime / 4) > startPosition Then val -= 1
                    If val < 0 Then val = 0
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, val)
                Case 2        '終端から合わせる
                    ' The same floor as mode 1, applied to the selection's end time so that the
                    ' end lies inside the first visible quarter.
                    Dim val As Integer = endPosition / (circleTime / 4)
                    If val * (circleTime / 4) > endPosition Then val -= 1
                    If val < 0 Then val = 0
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, val)
                Case 0
                    ' Mode 0 rounds to the nearest quarter without correction, e.g. an old start
                    ' of 1800 with a new quarter of 500 gives 3.6 -> 4, so the view starts at
                    ' 2000.
                    Dim val As Integer = startTime / (circleTime / 4)
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, val)
            End Select
            ' Arrow and track clicks each move one quarter-cycle; the move buttons below step four
            ' quarters (one cycle) at a time.
            graphScrollBar.SmallChange = 1
            graphScrollBar.LargeChange = 1
            graphScrollBar.Refresh()
            ' The timeline must receive the new scale and scroll position before refreshView, or
            ' it would draw with the old circleTime.
            programTimeLine.setMs_width(ms_width)
            programTimeLine.setCircleTime(circleTime)
            programTimeLine.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
            refreshView()

            '元に戻す・やり直し
            If Not before = -1 And Not fRunUnRedo Then
                unRedoObj.controlType = 0
                unRedoObj.parameterBuffer.Add(before)
                unRedoObj.parameterBuffer.Add(i)
                addUndoObject(unRedoObj)
            End If
        End If
    End Sub
#End Region


    Private Sub changeCircleTime(ByVal _id As Integer)

    End Sub

    Private Sub updateIndexOfTimeLine(ByVal pnt As Point)
        programTimeLine.updateIndexOfTimeLine(pnt)
    End Sub

    ''' <summary>
    ''' Converts the scroll position back to time, e.g. Value 5 with circleTime 3600 gives 5 * 900 =
    ''' 4500.
    ''' </summary>
    Private Function getCircleStartTime() As Integer
        Return graphScrollBar.Value * (circleTime / 4)
    End Function

    ''' <summary>
    ''' Called after each state change so that the timeline and the user effect panel are redrawn
    ''' together.
    ''' </summary>
    Public Sub refreshView()
        programTimeLine.refreshView()
        userEffectPanel.Refresh()
    End Sub

    ''' <summary>
    ''' e.NewValue is passed because during the Scroll event graphScrollBar.Value still holds the
    ''' previous position.
    ''' </summary>
    Private Sub graphScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles graphScrollBar.Scroll
        programTimeLine.setGraphScrollBarValue(e.NewValue, graphScrollBar.Maximum)
        refreshView()
    End Sub

    ''' <summary>
    ''' Steps one full cycle to the right, clamped to Maximum, e.g. Maximum 36 and Value 33 give 36
    ''' rather than 37.
    ''' </summary>
    Private Sub rightTimeMoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rightTimeMoveButton.Click
        If graphScrollBar.Value < graphScrollBar.Maximum - 4 Then
            graphScrollBar.Value += 4
        Else
            graphScrollBar.Value = graphScrollBar.Maximum
        End If
        programTimeLine.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
        refreshView()
    End Sub

    Private Sub leftTimeMoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles leftTimeMoveButton.Click
        ' Steps one cycle to the left and clamps at 0 instead of going negative.
        If graphScrollBar.Value > 4 Then
            graphScrollBar.Value -= 4
        Else
            graphScrollBar.Value = 0
        End If
        programTimeLine.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
        refreshView()
    End Sub

    ''' <summary>
    ''' Resets every effect panel, then shows only the one matching getEffectType(obj) and loads obj
    ''' into it; a type code outside 0 to 8 leaves all panels hidden.
    ''' </summary>
    Public Sub setObjectProperty(ByVal obj As Object, ByVal timeline As ProgramTimeLine, ByVal id As Integer)
        SimpleColorObjectPropertyControl.clearObjectProperty()
        RandomFlashEffectPropertyControl.clearObjectProperty()
        ColorFlashEffectPropertyControl.clearObjectProperty()
        UserSimpleColorEffectBasePropertyControl.clearObjectProperty()
        UserSimpleColorEffectPropertyControl.clearObjectProperty()
        RainbowEffectPropertyControl.clearObjectProperty()
        ChaseEffectPropertyControl.clearObjectProperty()
        SwitchEffectPropertyControl.clearObjectProperty()
        RandomFlashEffectPropertyControl.Visible = False
        SimpleColorObjectPropertyControl.Visible = False
        ColorFlashEffectPropertyControl.Visible = False
        UserSimpleColorEffectBasePropertyControl.Visible = False
        UserSimpleColorEffectPropertyControl.Visible = False
        RainbowEffectPropertyControl.Visible = False
        ChaseEffectPropertyControl.Visible = False
        SwitchEffectPropertyControl.Visible = False
        WaveEffectPropertyControl.Visible = False
        RandomEffectPropertyControl.Visible = False

        Select Case getEffectType(obj)
            ' Type 0 objects are SimpleColorEffect in both branches; palette type 3 shows them in
            ' the switch panel instead of the plain color panel.
            Case 0 : If getPaletteType(programTimeLine.groupType) = 3 Then
                    SwitchEffectPropertyControl.Visible = True
                    SwitchEffectPropertyControl.setObjectProperty(DirectCast(obj, SimpleColorEffect), timeline, id)
                Else
                    SimpleColorObjectPropertyControl.Visible = True
                    SimpleColorObjectPropertyControl.setObjectProperty(DirectCast(obj, SimpleColorEffect), timeline, id)
                End If
            Case 1 : RandomFlashEffectPropertyControl.Visible = True
                RandomFlashEffectPropertyControl.setObjectProperty(DirectCast(obj, RandomFlashEffect), timeline, id)
            Case 2 : ColorFlashEffectPropertyControl.Visible = True
                ColorFlashEffectPropertyControl.setObjectProperty(DirectCast(obj, ColorFlashEffect), timeline, id)
            Case 4 : UserSimpleColorEffectBasePropertyControl.Visible = True
                UserSimpleColorEffectBasePropertyControl.setObjectProperty(DirectCast(obj, UserSimpleColorEffectBase), timeline, id)
            Case 3 : UserSimpleColorEffectPropertyControl.Visible = True
                UserSimpleColorEffectPropertyControl.setObjectProperty(DirectCast(obj, UserSimpleColorEffect), timeline, id)
            Case 5 : RainbowEffectPropertyControl.Visible = True
                RainbowEffectPropertyControl.setObjectProperty(DirectCast(obj, RainbowEffect), timeline, id)
            Case 6 : ChaseEffectPropertyControl.Visible = True
                ChaseEffectPropertyControl.setObjectProperty(DirectCast(obj, ChaseEffect), timeline, id)
            Case 7 : WaveEffectPropertyControl.Visible = True
                WaveEffectPropertyControl.setObjectProperty(DirectCast(obj, WaveEffect), timeline, id)
            Case 8 : RandomEffectPropertyControl.Visible = True
                RandomEffectPropertyControl.setObjectProperty(DirectCast(obj, RandomEffect), timeline, id)
        End Select
    End Sub

    ''' <summary>
    ''' Clears all ten property panels without changing their visibility.
    ''' </summary>
    Public Sub clearObjectProperty()
        SimpleColorObjectPropertyControl.clearObjectProperty()
        RandomFlashEffectPropertyControl.clearObjectProperty()
        ColorFlashEffectPropertyControl.clearObjectProperty()
        UserSimpleColorEffectBasePropertyControl.clearObjectProperty()
        UserSimpleColorEffectPropertyControl.clearObjectProperty()
        RainbowEffectPropertyControl.clearObjectProperty()
        ChaseEffectPropertyControl.clearObjectProperty()
        SwitchEffectPropertyControl.clearObjectProperty()
        WaveEffectPropertyControl.clearObjectProperty()
        RandomEffectPropertyControl.clearObjectProperty()
    End Sub

    ''' <summary>
    ''' The result depends only on the first entry of colorObjectList: its BaseColor, the default
    ''' Color value when that BaseColor is Nothing, or Black when the list is empty.
    ''' </summary>
    Public Function getProgramTimelineFirstColor(ByVal index As Integer) As Color
        Dim nextIndex As Integer = timeline_len
        Dim ind As Integer = -1
        Dim nextColor As Color
        If programTimeLine.colorObjectList.Count > 0 Then
            Dim checkColor As Object = programTimeLine.colorObjectList(0).BaseColor
            If checkColor Is Nothing Then
                Return nextColor
            Else
                Return DirectCast(checkColor, Color)
            End If
        Else
            Return Color.Black
        End If

    End Function


    ''' <summary>
    ''' Returns the first object in list order whose span holds the index; a 1x1 rectangle inside a
    ''' 1-high one means StartTime &lt;= index &lt; StartTime + Duration, e.g. start 100 with
    ''' duration 50 matches 149 but not 150; Nothing if none matches.
    ''' </summary>
    Public Function indexAtColorObject(ByVal timelineIndex As Integer) As Object
        For i = 0 To programTimeLine.colorObjectList.Count - 1
            Dim checkRect As New Rectangle(CType(programTimeLine.colorObjectList(i).StartTime, Integer), 0, _
            CType(programTimeLine.colorObjectList(i).Duration, Integer), 1)
            Dim indexRect As New Rectangle(timelineIndex, 0, 1, 1)
            If checkRect.Contains(indexRect) Then
                Return programTimeLine.colorObjectList(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Turning A on moves the playhead to simulate_A_point and turning it off returns it to 0.
    ''' </summary>
    Private Sub SimulationControlPanel_aButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles simulationControlPanel.aButtonClick
        If simulationControlPanel.getAbuttonStatus() Then
            simulateTotalCounter = simulate_A_point
        Else
            simulateTotalCounter = 0
        End If
        refreshView()
    End Sub

    Private Sub SimulationControlPanel_bButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles simulationControlPanel.bButtonClick
        refreshView()
    End Sub

    Private Sub SimulationControlPanel_playButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles simulationControlPanel.playButtonClick
        ' Playback needs fixtures in the open group and at least one object; otherwise a message
        ' is shown and the play button image is changed before leaving.
        If main.groupList(programTimeLine.myId).items.Count = 0 Then
            Common.showOkDialog("", "開かれているグループにフィクスチャがセットされていません。")
            simulationControlPanel.changePlayButtonImage()
            Exit Sub

        ElseIf programTimeLine.colorObjectList.Count = 0 Then
            Common.showOkDialog("", "シミュレート再生するオブジェクトが存在しません。")
            simulationControlPanel.changePlayButtonImage()
            Exit Sub

        Else
            ' State 0 starts playback at normal speed; any other state stops it through
            ' stopSimulateTimer.
            If simulationControlPanel.playButtonState = 0 Then

                simulateMagnification = 1  '再生速度を通常にセット
                programTimeLine.setSimulateMagnification(1)
                programTimeLine.selectObjectId = -1
                programTimeLine.clearRangeSelectInfo()
                programTimeLine.createSimulateFixtures()
                ' When the playhead sits exactly at its start point (the A point when A is on,
                ' else 0) playback counts as a fresh start and the fixtures on the device are
                ' cleared first; from any other position it resumes without clearing.
                fSimulateRestart = True
                If simulationControlPanel.getAbuttonStatus Then
                    If simulateTotalCounter = simulate_A_point Then fSimulateRestart = False
                Else
                    If simulateTotalCounter = 0 Then fSimulateRestart = False
                End If
                If Not fSimulateRestart Then main.sendClearFixtureSimulate()

                ' The loop index, simulation parameters and the rainbow, chase, wave and random
                ' data are rebuilt for the current speed before the first tick reads them.
                programTimeLine.simulateLoopIndex = -1
                programTimeLine.clearSimulateParameter()
                programTimeLine.updateRainbowEffect(simulateMagnification)
                programTimeLine.updateSimulateLoopList(main.connectLediocVersion)
                chaseEffectNum = programTimeLine.createChaseEffectData(0, simulateMagnification)
                waveEffectNum = programTimeLine.createWaveEffectData(0, simulateMagnification)
                randomEffectNum = programTimeLine.createRandomEffectData(0, simulateMagnification)
                ' Device output is used only when a link is present (myDeviceDetected for
                ' connectType 0, fConnectEther otherwise) and alwaysSimulate is set.
                fSimulateCommunication = If(main.connectType = 0, main.myDeviceDetected, main.fConnectEther) And main.alwaysSimulate

                ' In this branch startup is left to backgroundWorker after the communication
                ' window opens; setSimulateStartStatus is not called here.
                If fSimulateCommunication Then
                    ConnectErrorMessage = ""
                    openCommunicationWindow()
                    backgroundWorker.RunWorkerAsync()
                Else
                    ' Without device output every group's items are sorted and the timer starts at
                    ' once.
                    For i = 0 To main.groupList.Count - 1
                        main.groupList(i).sortItems()
                    Next

                    setSimulateStartStatus()
                End If
            Else
                stopSimulateTimer()
            End If
        End If
        refreshView()

    End Sub

    ''' <summary>
    ''' Same sequence as normal play, but with magnification 2 so each tick advances the playhead by
    ''' two units, and with the fast-play button's state and image.
    ''' </summary>
    Private Sub SimulationControlPanel_fastPlayButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles simulationControlPanel.fastPlayButtonClick
        '再生速度2倍

        If main.groupList(programTimeLine.myId).items.Count = 0 Then
            Common.showOkDialog("", "開かれているグループにフィクスチャがセットされていません。")
            simulationControlPanel.changeFastPlayButtonImage()
            Exit Sub

        ElseIf programTimeLine.colorObjectList.Count = 0 Then
            Common.showOkDialog("", "シミュレート再生するオブジェクトが存在しません。")
            simulationControlPanel.changeFastPlayButtonImage()
            Exit Sub

        Else
            If simulationControlPanel.fastPlayButtonState = 0 Then
                'シミュレート停止状態から再生開始

                simulateMagnification = 2  '再生速度を変更
                programTimeLine.setSimulateMagnification(2)
                programTimeLine.selectObjectId = -1
                programTimeLine.clearRangeSelectInfo()
                programTimeLine.createSimulateFixtures()

                fSimulateRestart = True
                If simulationControlPanel.getAbuttonStatus Then
                    If simulateTotalCounter = simulate_A_point Then fSimulateRestart = False
                Else
                    If simulateTotalCounter = 0 Then fSimulateRestart = False
                End If
                If Not fSimulateRestart Then main.sendClearFixtureSimulate()

                programTimeLine.simulateLoopIndex = -1
                programTimeLine.clearSimulateParameter()
                programTimeLine.updateRainbowEffect(simulateMagnification)
                programTimeLine.updateSimulateLoopList(main.connectLediocVersion)
                chaseEffectNum = programTimeLine.createChaseEffectData(0, simulateMagnification)
                waveEffectNum = programTimeLine.createWaveEffectData(0, simulateMagnification)
                randomEffectNum = programTimeLine.createRandomEffectData(0, simulateMagnification)
                fSimulateCommunication = If(main.connectType = 0, main.myDeviceDetected, main.fConnectEther) And main.alwaysSimulate

                If fSimulateCommunication Then
                    ConnectErrorMessage = ""
                    openCommunicationWindow()
                    backgroundWorker.RunWorkerAsync()
                Else
                    For i = 0 To main.groupList.Count - 1
                        main.groupList(i).sortItems()
                    Next
                    setSimulateStartStatus()
                End If

            Else
                stopSimulateTimer()
            End If
        End If
        refreshView()

    End Sub

    ''' <summary>
    ''' With fStart True the view is positioned, initial colors and the end time are set up, and the
    ''' timer starts; with False the playhead is rewound to the A point or 0 and only the view and
    ''' fade state are updated.
    ''' </summary>
    Private Sub setSimulateStartStatus(Optional ByVal fStart As Boolean = True)

        If Not fStart Then
            If simulationControlPanel.getAbuttonStatus() Then
                simulateTotalCounter = simulate_A_point
            Else
                simulateTotalCounter = 0
            End If
        End If
        ' If the playhead lies outside the visible cycle, the view jumps to the quarter holding
        ' it, e.g. quarter 900 and counter 5000 give 5000 \ 900 = 5, so the view starts at 4500.
        If simulateTotalCounter < getCircleStartTime() Or simulateTotalCounter > (graphScrollBar.Value + 4) * (programTimeLine.getCircleTime / 4) Then
            graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, CInt(simulateTotalCounter \ (programTimeLine.getCircleTime / 4)))
        End If
        simulateDrawAdjust = 0
        programTimeLine.simulateCurrentColorIndex = -1
        programTimeLine.fSimulateCurrentObject = False
        programTimeLine.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)

        If fStart Then

            programTimeLine.resetFirstFadeColor()

            isSimulate = True
            switchSimulateControl(False)
            programTimeLine.simulateCurrentColor = Color.Black
            programTimeLine.simulateCurrentAnother = 0
            Dim firstColor As Color
            ' Walks the list backwards and takes the first object that ends before the playhead,
            ' so a resumed playback starts from the color of an earlier object; a Nothing
            ' BaseColor falls back to the default Color value.
            For i = programTimeLine.colorObjectList.Count - 1 To 0 Step -1
                Dim [cObj] = programTimeLine.colorObjectList(i)
                If [cObj].EndTime < simulateTotalCounter Then
                    programTimeLine.simulateCurrentColor = If([cObj].BaseColor Is Nothing, firstColor, DirectCast([cObj].BaseColor, Color))
                    programTimeLine.simulateCurrentAnother = [cObj].Another
                    Exit For
                End If
            Next
            main.initFixtureSimulateParam()

            Dim timeLineLastTime As Integer
            ' simulateEndTime becomes the larger of 0 and the timeline's last object time; ticks
            ' stop or loop once the playhead reaches it.
            simulateEndTime = 0
            timeLineLastTime = programTimeLine.getLastObjectTime
            If simulateEndTime < timeLineLastTime Then simulateEndTime = timeLineLastTime
        End If
        programTimeLine.updateColorObjectFadeParameter(Not fStart)
        If fStart Then
            ' The timer is created and its handler attached only when none exists, so restarting
            ' does not add a second handler; stopSimulateTimer sets it to Nothing, so the next
            ' start builds a new one.
            If testSimulationTimer Is Nothing Then
                testSimulationTimer = New FdsTimer(100, True)
                AddHandler testSimulationTimer.Elapsed, AddressOf simulateTick
            End If
            testSimulationTimer.Start()
        End If

        graphScrollBar.Update()

    End Sub

    ''' <summary>
    ''' Stops the timer and flips whichever play button is active back to its idle image,
    ''' re-enabling the other one.
    ''' </summary>
    Private Sub stopSimulate()
        stopSimulateTimer()

        If simulationControlPanel.playButtonState = 1 Then
            simulationControlPanel.changePlayButtonImage()
            simulationControlPanel.changeFastPlayButtonEnabled(True)
        End If
        If simulationControlPanel.fastPlayButtonState = 1 Then
            simulationControlPanel.changeFastPlayButtonImage()
            simulationControlPanel.changePlayButtonEnabled(True)
        End If

    End Sub

    Private Sub SimulationControlPanel_toStartButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles simulationControlPanel.toStartButtonClick
        ' A nonzero magnification means playback has been started at some point, so the rainbow,
        ' chase and loop data are rebuilt for that speed before rewinding.
        If Not simulateMagnification = 0 Then
            programTimeLine.updateRainbowEffect(simulateMagnification)
            chaseEffectNum = programTimeLine.createChaseEffectData(0, simulateMagnification)
            programTimeLine.updateSimulateLoopList(main.connectLediocVersion)
        End If
        simulateTotalCounter = If(simulationControlPanel.getAbuttonStatus, simulate_A_point, 0)
        ' Passing isSimulate restarts the timer from the start point while playing, and only moves
        ' the view when stopped.
        setSimulateStartStatus(isSimulate)
        simulationControlPanel.updateTimeCode(simulateTotalCounter, main.time_punc)
        refreshView()

    End Sub

    ''' <summary>
    ''' Disposes both timers and sets them to Nothing so that a later start recreates them; flag
    ''' also resets the play button image.
    ''' </summary>
    Private Sub stopSimulateTimer(Optional ByVal flag As Boolean = False)

        If Not simulationTimer Is Nothing Then
            simulationTimer.Dispose()
            simulationTimer = Nothing
        End If
        If Not testSimulationTimer Is Nothing Then
            testSimulationTimer._Stop()
            testSimulationTimer = Nothing
        End If

        switchSimulateControl(True)
        isSimulate = False
        programTimeLine.updateColorObjectFadeParameter(False)
        programTimeLine.resetFirstFadeColor()
        If flag Then simulationControlPanel.changePlayButtonImage(0)

        ' When device output was active, the device is sent a parameter built from the group count
        ' and 1.
        If fSimulateCommunication Then
            main.sendSimulateParameter((main.groupList).Count, 1)
        End If
        firstFadeColor = Color.Black
        refreshView()

    End Sub

    ''' <summary>
    ''' groupType 5 reads R and G as umber and white levels and hides the blue label; other types
    ''' show RGB plus Another, and the white label is visible only for groupType 1.
    ''' </summary>
    Private Sub setSimulateColor(ByVal col As Color, ByVal ant As Integer)

        simulateCurrentColor = col
        simulateCurrentAnother = ant
        If programTimeLine.groupType = 5 Then
            simulateRedLabel.Text = "Umber:" & col.R
            simulateGreenLabel.Text = "White:" & col.G
            simulateBlueLabel.Visible = False
        Else
            simulateRedLabel.Text = "Red:" & col.R
            simulateGreenLabel.Text = "Green:" & col.G
            simulateBlueLabel.Text = "Blue:" & col.B
            simulateWhiteLabel.Text = "White:" & simulateCurrentAnother
        End If
        simulateWhiteLabel.Visible = If(programTimeLine.groupType = 1, True, False)
        simulateColorBox.Refresh()

    End Sub

    ''' <summary>
    ''' Invoked from the timer, it re-enters itself on the UI thread through Invoke and does nothing
    ''' once the form is closing; the rest then runs on the UI thread.
    ''' </summary>
    Private Sub simulateTick()

        Try

            If Me.InvokeRequired = True Then
                If isFormClosing Then Exit Sub
                Me.Invoke(New simulateTickDelegate(AddressOf simulateTick))
                Exit Sub
            End If

            Dim sendFlag As Boolean = False
            Dim gUdpData As New List(Of Byte)
            ' When the playhead passes the visible cycle the view pages forward one cycle, but
            ' only while Value + 4 < Maximum, so near the end the view stops following.
            If (graphScrollBar.Value + 4) * (programTimeLine.getCircleTime / 4) < simulateTotalCounter Then
                If graphScrollBar.Value + 4 < graphScrollBar.Maximum Then
                    graphScrollBar.Value += 4
                    programTimeLine.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
                End If
            End If

            gUdpData.Add(51) ' シミュレート中の色更新
            With programTimeLine

                ' Evaluates colors at the current playhead; a packet is sent only when the
                ' timeline has data to send and device output is active, with simulateEndData
                ' appended after it.
                .updateSimulateColor(simulateTotalCounter, main.fSimulateCommunication, main.connectLediocVersion, 0)
                If fSimulateCommunication And .isSendSimulate Then
                    sendFlag = True
                    gUdpData.AddRange(.getSendSimulateData)
                End If

            End With
            gUdpData.AddRange(main.simulateEndData)
            If fSimulateCommunication And sendFlag Then
                main.sendSimulateData(gUdpData.ToArray)
            End If
            simulationControlPanel.updateTimeCode(simulateTotalCounter, main.time_punc)

            refreshView()

            ' With B on, simulate_B_point is the stopping point instead of simulateEndTime; in
            ' either case the loop box decides between rewinding to the A point or 0 and stopping.
            If simulationControlPanel.getBbuttonStatus Then
                If simulateTotalCounter >= simulate_B_point Then
                    If simulationControlPanel.LoopCheckBox.Checked Then
                        'ループで再生
                        simulateTotalCounter = If(simulationControlPanel.getAbuttonStatus, simulate_A_point, 0)
                        setSimulateStartStatus(isSimulate)
                        simulationControlPanel.updateTimeCode(simulateTotalCounter, main.time_punc)
                    Else
                        stopSimulate()
                    End If
                End If
            Else
                If simulateTotalCounter >= simulateEndTime Then
                    If simulationControlPanel.LoopCheckBox.Checked Then
                        'ループで再生
                        simulateTotalCounter = If(simulationControlPanel.getAbuttonStatus, simulate_A_point, 0)
                        setSimulateStartStatus(isSimulate)
                        simulationControlPanel.updateTimeCode(simulateTotalCounter, main.time_punc)
                    Else
                        stopSimulate()
                    End If
                End If
            End If
            ' The first simulated fixture's color drives the color box and is stored at the
            ' arrayIndex of the group's first item in main's fill lists.
            setSimulateColor(programTimeLine.simulateFixtureColors(0), programTimeLine.simulateFixtureAnothers(0))
            If main.groupList(programTimeLine.myId).items.Count > 0 Then
                main.fixtureSimulateFillColorList(main.groupList(programTimeLine.myId).items(0).arrayIndex) = programTimeLine.simulateFixtureColors(0)
                main.fixtureSimulateFillColorAnotherList(main.groupList(programTimeLine.myId).items(0).arrayIndex) = programTimeLine.simulateFixtureAnothers(0)
            End If

            simulationControlPanel.updateTimeCode(simulateTotalCounter, main.time_punc)
            ' The playhead is clamped to simulateEndTime, so the end test above fires on the next
            ' tick, e.g. magnification 2, counter 98 and end 99 give 100, which is clamped to 99.
            simulateTotalCounter += (1 * simulateMagnification)
            If simulateTotalCounter >= simulateEndTime Then
                simulateTotalCounter = simulateEndTime
            End If
            ' Lets pending UI messages run during a tick.
            Application.DoEvents()
        Catch ex As Exception
            ' After an error during playback, the timer stops, the button for the current speed is
            ' flipped back and the stack trace is logged; errors while not simulating are dropped.
            If isSimulate Then
                stopSimulateTimer()
                showOkDialog("エラー", "シミュレート動作でエラーが発生しました。")
                If simulateMagnification = 1 Then
                    simulationControlPanel.changePlayButtonImage()

                Else
                    simulationControlPanel.changeFastPlayButtonImage()
                End If
                main.writeDebugCode(ex.StackTrace)

            End If

        End Try


    End Sub

    ''' <summary>
    ''' groupType 5 fills the box with umber at level R and a centred 20x20 square with white at
    ''' level G; other types fill with the current color, and groupType 1 adds a centred gray square
    ''' at level Another.
    ''' </summary>
    Private Sub simulateColorBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles simulateColorBox.Paint
        Dim g As Graphics = e.Graphics
        Dim b As New SolidBrush(simulateCurrentColor)
        If programTimeLine.groupType = 5 Then
            ' The initial brush is disposed before being replaced; the final Dispose at the end
            ' releases whichever brush b holds last.
            b.Dispose()
            b = New SolidBrush(Common.getColorFromLavel(Common.getUmberColor, simulateCurrentColor.R))
            g.FillRectangle(b, 0, 0, simulateColorBox.Width, simulateColorBox.Height)
            b.Dispose()
            b = New SolidBrush(Common.getColorFromLavel(Color.White, simulateCurrentColor.G))
            g.FillRectangle(b, (simulateColorBox.Width >> 1) - 10, (simulateColorBox.Height >> 1) - 10, 20, 20)
            g.DrawRectangle(Pens.Black, (simulateColorBox.Width >> 1) - 10, (simulateColorBox.Height >> 1) - 10, 20, 20)
        Else
            g.FillRectangle(b, 0, 0, simulateColorBox.Width, simulateColorBox.Height)
            If programTimeLine.groupType = 1 Then
                Using gb As New SolidBrush(Color.FromArgb(simulateCurrentAnother, simulateCurrentAnother, simulateCurrentAnother))
                    g.FillRectangle(gb, _
                            (simulateColorBox.Width >> 1) - 10, (simulateColorBox.Height >> 1) - 10, 20, 20)
                End Using
                g.DrawRectangle(Pens.Black, (simulateColorBox.Width >> 1) - 10, (simulateColorBox.Height >> 1) - 10, 20, 20)
            End If
        End If
        b.Dispose()

    End Sub

#Region "UserEffect"

    ''' <summary>
    ''' The new base effect is appended at index Count and named after it; its default color depends
    ''' on the palette type (1: white, 2: black with Another 255, 4: red, otherwise derived from
    ''' anotherType with Another 0).
    ''' </summary>
    Private Sub addUserEffectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addUserEffectButton.Click
        Dim unRedoObj As New UnRedoObject
        Dim addIndex As Integer = userEffectList.Count
        Dim newEffect As New UserSimpleColorEffectBase
        Dim pType As Integer = getPaletteType(programTimeLine.groupType)
        newEffect.EffectName = "NEW COLOR " & addIndex
        If pType = 1 Then
            newEffect.BaseColor = Color.White
            newEffect.Another = 0
        ElseIf pType = 2 Then
            newEffect.BaseColor = Color.Black
            newEffect.Another = 255
        ElseIf pType = 4 Then
            newEffect.BaseColor = Color.FromArgb(255, 0, 0)
            newEffect.Another = 0
        Else
            newEffect.Another = 0
            newEffect.BaseColor = getAnotherColor(programTimeLine.anotherType, newEffect.Another)
        End If
        addUserEffectBase(newEffect, addIndex)
    End Sub

    ''' <summary>
    ''' index must equal the position obj takes after Add, because the entry built for
    ''' userEffectAddObjectList is made from userEffectList(index); a command 2 pointing at that
    ''' entry is queued.
    ''' </summary>
    Public Sub addUserEffectBase(ByVal obj As UserSimpleColorEffectBase, ByVal index As Integer, Optional ByVal fNewUndo As Boolean = True)
        Dim unRedoObj As New UnRedoObject
        userEffectList.Add(obj)
        userEffectAddObjectList.Add(New UserSimpleColorEffectBase(DirectCast(userEffectList(index), UserSimpleColorEffectBase)))
        userEffectCommands.Add(2)
        userEffectParameters.Add(userEffectAddObjectList.Count - 1)

        ' Undo type 8 stores the object, its list index and the positions of its add-list entry
        ' and command; with fNewUndo False the entry goes straight into undoList instead of
        ' through addUndoObject.
        unRedoObj.controlType = 8
        unRedoObj.objectBuffer.Add(obj)
        unRedoObj.parameterBuffer.Add(index)
        unRedoObj.parameterBuffer.Add(userEffectAddObjectList.Count - 1)
        unRedoObj.parameterBuffer.Add(userEffectCommands.Count - 1)
        If fNewUndo Then
            addUndoObject(unRedoObj)
        Else
            undoList.Add(unRedoObj)
        End If
        updateUserEffectPanelSize()
    End Sub

    Private Sub removeUserEffectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeUserEffectButton.Click
        Dim unRedoObj As New UnRedoObject
        ' Nothing happens without a selected user effect; after the dialog is confirmed the range
        ' selection is cleared and the effect is removed in the chosen delete mode.
        If userEffectSelectIndex = -1 Then Exit Sub
        Using removeWnd As New UserEffectBaseRemoveWindow
            If removeWnd.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim removeMode As Integer = removeWnd.getDeleteMode()

                programTimeLine.rangeObjectList.Clear()
                removeUserEffectBase(userEffectSelectIndex, removeMode, True)
            End If
        End Using

    End Sub
#End Region


End Class
