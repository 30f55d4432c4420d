' Drives tab switching on the main form and the playback simulation of the group color timelines,
' optionally streaming frames to a connected device. The play and fast-play handlers reset each
' group timeline's simulate state and effect data. They then either start the background worker
' when communication is on, or sort group items and call setSimulateStartStatus, which positions
' the view, seeds starting colors, finds the end time and starts the base timer. simulateTick
' renders the frame at the shared simulateTotalCounter, sends it, and then loops, stops or
' advances by simulateMagnification. stopSimulateTimer and stopSimulate undo the running state.
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Drawing.Text
Imports System.Net.Sockets
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets a common baseline before the Select: all four panels visible, auto-scroll timers off
    ''' and grab cleared. Cases 6 and 7 then hide panels from that baseline. Each case 0 to 7 sets
    ''' mainMode to the tab index. For any other index mainMode keeps its previous value, and the
    ''' visibility updates after the Select still use it.
    ''' </summary>
    Private Sub updateMainCtrlTabMode()
        Me.libraryPanel.Visible = True
        Me.itemPanel.Visible = True
        Me.effectPanel.Visible = True
        Me.programListPanel.Visible = True
        Me.AutoScrollDownTimer.Enabled = False
        Me.AutoScrollLeftTimer.Enabled = False
        Me.AutoScrollRightTimer.Enabled = False
        Me.AutoScrollUpTimer.Enabled = False
        Me.isGrabSetupObject = False

        Select Case Me.MainCtrlTab.SelectedIndex
            Case 0
                Me.libraryPanel.BringToFront()
                Me.SetupUpperPanel.BringToFront()
                Me.mainMode = 0
                ' Range selection and its saved coordinates are dropped before fixture simulation
                ' restarts, so no stale selection survives the mode change.
                Me.rangeSetupObjects.Clear()
                Me.rangeSetupObjectBeforeCoords.Clear()
                disableColorOffsetControl()
                startFixtureSimulate()
                updateSetupFixtureNumLabel()
            Case 1
                Me.itemPanel.BringToFront()
                ' Case 1 detaches the canvas context menu and clears the clicked-object index;
                ' case 2 attaches the menu instead.
                Me.itemCanvas.ContextMenuStrip = Nothing
                Me.canvasClickObjectArrayIndex = -1
                Me.mainMode = 1
            Case 2
                Me.itemPanel.BringToFront()
                Me.itemCanvas.ContextMenuStrip = Me.itemCanvasContextMenuStrip
                Me.mainMode = 2
            Case 3
                Me.effectPanel.BringToFront()
                Me.ProgramUpperPanel.BringToFront()
                Me.mainMode = 3

                ' The label restarts at zero. Case 5 passes True as the final argument, while
                ' cases 3 and 4 pass False; the format string is the same.
                Me.activeTimelineLabel.Text = Common.timeCodeIntegerToString(0, Me.time_punc, "H:m:s:f", False)

                resizeProgramView()
                ' The same index is passed as both old and new program, so the current program is
                ' reloaded into the freshly resized view before it is redrawn.
                changeActiveProgram(Me.activeProgramIndex, Me.activeProgramIndex)
                refreshProgramView()
            Case 4
                Me.programListPanel.BringToFront()
                updateEventProgramListBox()
                ' Duration events are checked first, then every timeline's selection is cleared so
                ' no selection carries over into this tab. Area select controls follow the
                ' SetupWindow area settings before colors are updated and the view redrawn.
                Me.EventControl.checkRemoveAndUpdateDurationEvent()
                For i As Integer = 0 To Me.EventControl.eventTimeLineList.Count - 1
                    Me.EventControl.eventTimeLineList(i).selectObjectId = -1
                Next
                Me.EventControl.updateEventTimeLineAreaSelectControlEnabled(Me.SetupWindow.getAreaSettingParameter)
                Me.EventControl.updateEventObjectColor()
                Me.EventControl.refreshView(False)
                Me.mainMode = 4

                Me.activeTimelineLabel.Text = Common.timeCodeIntegerToString(0, Me.time_punc, "H:m:s:f", False)
            Case 5
                Me.programListPanel.BringToFront()
                updateEventProgramListBox()
                ' Same sequence as case 4, applied to the SMPTE event control.
                Me.SmpteEventControl.checkRemoveAndUpdateDurationEvent()
                For i As Integer = 0 To Me.SmpteEventControl.eventTimeLineList.Count - 1
                    Me.SmpteEventControl.eventTimeLineList(i).selectObjectId = -1
                Next
                Me.SmpteEventControl.updateEventTimeLineAreaSelectControlEnabled(Me.SetupWindow.getAreaSettingParameter)
                Me.SmpteEventControl.updateEventObjectColor()
                Me.SmpteEventControl.refreshView(False)
                Me.mainMode = 5

                Me.activeTimelineLabel.Text = Common.timeCodeIntegerToString(0, Me.time_punc, "H:m:s:f", True)
            Case 6
                ' Only itemPanel stays visible, and the two RDM grids lose any selection.
                Me.canvasClickObjectArrayIndex = -1
                Me.libraryPanel.Visible = False
                Me.itemPanel.Visible = True
                Me.effectPanel.Visible = False
                Me.programListPanel.Visible = False

                Me.RdmControl.RdmUniv1DataGridView.ClearSelection()
                Me.RdmControl.RdmUniv2DataGridView.ClearSelection()
                Me.mainMode = 6
            Case 7
                Me.libraryPanel.Visible = False
                Me.itemPanel.Visible = False
                Me.effectPanel.Visible = False
                Me.programListPanel.Visible = False
                Me.mainMode = 7

                ' Both name lists are cleared before refilling, so repeated visits don't duplicate
                ' entries. Pattern names come from programTimeLineNameList and scene names from
                ' each event timeline's title; updateInputNameList runs after both are filled.
                Me.SetupWindow.patternNameList.Clear()
                For i As Integer = 0 To Me.programTimeLineNameList.Count - 1
                    Me.SetupWindow.patternNameList.Add(Me.programTimeLineNameList(i))
                Next
                Me.SetupWindow.sceneNameList.Clear()
                For i As Integer = 0 To Me.EventControl.eventTimeLineList.Count - 1
                    Me.SetupWindow.sceneNameList.Add(Me.EventControl.eventTimeLineList(i).myTitle)
                Next
                Me.SetupWindow.updateInputNameList()
        End Select

        ' Visibility is derived from mainMode after the Select, so an unhandled tab index leaves
        ' the panels matching the previous mode.
        Me.SetupUpperPanel.Visible = (Me.mainMode = 0)

        Me.ProgramUpperPanel.Visible = Me.mainMode = 3

        ' And/Or do not short-circuit, so RdmTabControl.SelectedIndex is read in every mode. The
        ' panel shows only in mode 6 with RDM tab 0 or 1.
        Me.RdmUpperPanel.Visible = Me.mainMode = 6 And (Me.RdmControl.RdmTabControl.SelectedIndex = 0 Or Me.RdmControl.RdmTabControl.SelectedIndex = 1)

        ' For example, mode 6 with RDM tab 2 shows the label, but mode 6 with tab 0 does not.
        Me.activeTimelineLabel.Visible = Me.mainMode = 3 Or Me.mainMode = 4 Or Me.mainMode = 5 Or (Me.mainMode = 6 And Me.RdmControl.RdmTabControl.SelectedIndex = 2)

        Me.updateProjectEffectNumLabel()

        Me.updatePatternGroupLoopLabel()

        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Turning A on moves the counter to simulate_A_point, and turning it off moves it to 0. This
    ''' is the same start position that toStartButtonClick and the tick loop use.
    ''' </summary>
    Private Sub SimulationControlPanel_aButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.aButtonClick
        If Me.SimulationControlPanel.getAbuttonStatus Then
            Me.simulateTotalCounter = Me.simulate_A_point
        Else
            Me.simulateTotalCounter = 0
        End If
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Only redraws; simulateTick reads the B state through getBbuttonStatus on every tick.
    ''' </summary>
    Private Sub SimulationControlPanel_bButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.bButtonClick
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' playButtonState 0 takes the start branch at magnification 1.0; any other state stops through
    ''' stopSimulateTimer.
    ''' </summary>
    Private Sub SimulationControlPanel_playButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.playButtonClick
        Dim i1 As Integer = 0
        Dim connectGroup As Integer

        If Me.SimulationControlPanel.playButtonState = 0 Then
            Me.simulateMagnification = 1.0

            ' Clears selection and range selection on every group timeline and builds its simulate
            ' fixtures before any effect data is created.
            For connectGroup = 0 To Me.groupProgramTimeLineList.Count - 1
                Me.groupProgramTimeLineList(connectGroup).selectObjectId = -1
                Me.groupProgramTimeLineList(connectGroup).clearRangeSelectInfo()
                Me.groupProgramTimeLineList(connectGroup).createSimulateFixtures()
            Next
            ' Stays True unless the counter sits exactly at the start position: A point when A is
            ' on, else 0. For example, with A on, A point 120 and counter 120 it becomes False;
            ' with counter 300 it stays True.
            Me.fSimulateRestart = True
            If Me.SimulationControlPanel.getAbuttonStatus Then
                If Me.simulateTotalCounter = Me.simulate_A_point Then
                    Me.fSimulateRestart = False
                End If
            Else
                If Me.simulateTotalCounter = 0.0 Then
                    Me.fSimulateRestart = False
                End If
            End If

            ' The three counters are threaded through the groups: each create call receives the
            ' running value and its result is passed to the next group. Numbering therefore
            ' continues across groups instead of restarting, so if group 0 returns 3, group 1
            ' starts from 3.
            Me.chaseEffectNum = 0
            Me.waveEffectNum = 0
            Me.randomEffectNum = 0
            For connectGroup = 0 To Me.groupProgramTimeLineList.Count - 1
                ' CInt turns the magnification into 1 here (2 for fast play); the rainbow and
                ' effect builders receive the Double value.
                Me.groupProgramTimeLineList(connectGroup).setSimulateMagnification(CInt(Me.simulateMagnification))
                Me.groupProgramTimeLineList(connectGroup).clearSimulateParameter()
                Me.groupProgramTimeLineList(connectGroup).updateRainbowEffect(Me.simulateMagnification)
                Me.groupProgramTimeLineList(connectGroup).updateSimulateLoopList(Me.connectLediocVersion)

                Me.chaseEffectNum = Me.groupProgramTimeLineList(connectGroup).createChaseEffectData(Me.chaseEffectNum, Me.simulateMagnification)

                Me.waveEffectNum = Me.groupProgramTimeLineList(connectGroup).createWaveEffectData(Me.waveEffectNum, Me.simulateMagnification)

                Me.randomEffectNum = Me.groupProgramTimeLineList(connectGroup).createRandomEffectData(Me.randomEffectNum, Me.simulateMagnification)

                ' No loop entry and no current object are marked before the first tick.
                Me.groupProgramTimeLineList(connectGroup).simulateLoopIndex = -1
                Me.groupProgramTimeLineList(connectGroup).fSimulateCurrentObject = False
            Next

            ' Fixture fills go back to black and the companion list to 0. Both lists are indexed
            ' with the same counter, so the second list must be at least as long as the first.
            For connectGroup = 0 To Me.fixtureSimulateFillColorList.Count - 1
                Me.fixtureSimulateFillColorList(connectGroup) = Color.Black
                Me.fixtureSimulateFillColorAnotherList(connectGroup) = 0
            Next

            ' Requires alwaysSimulate plus a live link: connectType 0 checks myDeviceDetected, any
            ' other type checks fConnectEther. For example, connectType 1 with fConnectEther True
            ' but alwaysSimulate False gives False, and playback stays local.
            Me.fSimulateCommunication = If(Me.connectType = 0, Me.myDeviceDetected, Me.fConnectEther) And Me.alwaysSimulate
            If Me.fSimulateCommunication Then
                ' The communication path opens the window and starts backgroundWorker; the local
                ' path sorts each group's items and starts playback directly.
                Me.openCommunicationWindow(False)
                Me.backgroundWorker.RunWorkerAsync()
            Else
                For connectGroup = 0 To Me.groupList.Count - 1
                    Me.groupList(connectGroup).sortItems()
                Next
                Me.setSimulateStartStatus()
            End If
        Else
            Me.stopSimulateTimer()
        End If

        ' Runs for both start and stop.
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' Mirrors the play handler at magnification 2.0. Its effect loop does not clear
    ''' fSimulateCurrentObject, and it does not reset the fixture fill lists.
    ''' </summary>
    Private Sub SimulationControlPanel_fastPlayButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.fastPlayButtonClick
        Dim i1 As Integer = 0
        Dim connectGroup As Integer

        If Me.SimulationControlPanel.fastPlayButtonState = 0 Then
            Me.simulateMagnification = 2.0

            For connectGroup = 0 To Me.groupProgramTimeLineList.Count - 1
                Me.groupProgramTimeLineList(connectGroup).selectObjectId = -1
                Me.groupProgramTimeLineList(connectGroup).clearRangeSelectInfo()
                Me.groupProgramTimeLineList(connectGroup).createSimulateFixtures()
            Next
            Me.fSimulateRestart = True
            If Me.SimulationControlPanel.getAbuttonStatus Then
                If Me.simulateTotalCounter = Me.simulate_A_point Then
                    Me.fSimulateRestart = False
                End If
            Else
                If Me.simulateTotalCounter = 0.0 Then
                    Me.fSimulateRestart = False
                End If
            End If
            Me.chaseEffectNum = 0
            Me.waveEffectNum = 0
            Me.randomEffectNum = 0
            For connectGroup = 0 To Me.groupProgramTimeLineList.Count - 1
                Me.groupProgramTimeLineList(connectGroup).setSimulateMagnification(CInt(Me.simulateMagnification))
                Me.groupProgramTimeLineList(connectGroup).clearSimulateParameter()
                Me.groupProgramTimeLineList(connectGroup).updateRainbowEffect(Me.simulateMagnification)
                Me.groupProgramTimeLineList(connectGroup).updateSimulateLoopList(Me.connectLediocVersion)

                Me.chaseEffectNum = Me.groupProgramTimeLineList(connectGroup).createChaseEffectData(Me.chaseEffectNum, Me.simulateMagnification)

                Me.waveEffectNum = Me.groupProgramTimeLineList(connectGroup).createWaveEffectData(Me.waveEffectNum, Me.simulateMagnification)

                Me.randomEffectNum = Me.groupProgramTimeLineList(connectGroup).createRandomEffectData(Me.randomEffectNum, Me.simulateMagnification)

                Me.groupProgramTimeLineList(connectGroup).simulateLoopIndex = -1
            Next

            Me.fSimulateCommunication = If(Me.connectType = 0, Me.myDeviceDetected, Me.fConnectEther) And Me.alwaysSimulate
            If Me.fSimulateCommunication Then
                Me.openCommunicationWindow(False)
                Me.backgroundWorker.RunWorkerAsync()
            Else
                For connectGroup = 0 To Me.groupList.Count - 1
                    Me.groupList(connectGroup).sortItems()
                Next
                Me.setSimulateStartStatus()
            End If
        Else
            Me.stopSimulateTimer()
        End If
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' One playback step. When called off the UI thread it re-invokes itself synchronously through
    ''' Invoke, unless the form is closing, so all the work below runs on the UI thread.
    ''' </summary>
    Private Sub simulateTick()
        Dim fSend As Boolean
        Dim sendSimulateList As List(Of Byte)
        Dim i1 As Integer
        Dim connectGroup As Integer

        Try
            If Me.InvokeRequired Then
                If Me.isFormClosing Then
                    Return
                End If
                Me.Invoke(New simulateTickDelegate(AddressOf Me.simulateTick))

            Else
                fSend = False
                sendSimulateList = New List(Of Byte)
                ' The view spans 4 scroll units of getCircleTime()/4 each. When the counter passes
                ' the right edge, the view jumps 4 units if that stays below Maximum. With circle
                ' time 400 and Value 10 the edge is 1400; counter 1401 moves Value to 14, edge
                ' 1800.
                If (Me.graphHScrollBar.Value + 4) * CDbl(Me.viewMainProgramTimeLine.getCircleTime() / 4.0) < CDbl(Me.simulateTotalCounter) AndAlso Me.graphHScrollBar.Value + 4 < Me.graphHScrollBar.Maximum Then
                    Me.graphHScrollBar.Value += 4
                    Me.viewMainProgramTimeLine.setGraphScrollBarValue(Me.graphHScrollBar.Value, Me.graphHScrollBar.Maximum)
                    For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
                        Me.groupProgramTimeLineList(i1).setGraphScrollBarValue(Me.graphHScrollBar.Value, Me.graphHScrollBar.Maximum)
                    Next

                End If
                ' The frame is the &H33 byte, then each sending group's data, then
                ' simulateEndData.
                sendSimulateList.Add(&H33)
                ' Groups are visited from last to first, so their data is appended in descending
                ' index order. A group whose groupList entry, looked up by myId, has no items is
                ' neither colored nor sent.
                For connectGroup = Me.groupProgramTimeLineList.Count - 1 To 0 Step -1
                    With Me.groupProgramTimeLineList(connectGroup)
                        If Me.groupList(.myId).items.Count <> 0 Then
                            .updateSimulateColor(Me.simulateTotalCounter, Me.fSimulateCommunication, connectLediocVersion, 0)

                            ' And does not short-circuit, so isSendSimulate is called even when
                            ' communication is off.
                            If Me.fSimulateCommunication And .isSendSimulate() Then
                                fSend = True
                                sendSimulateList.AddRange(.getSendSimulateData)
                            End If
                        End If
                    End With
                Next
                sendSimulateList.AddRange(Me.simulateEndData)
                ' Sent only when at least one group contributed, so a frame holding only the
                ' header and end bytes is never sent.
                If Me.fSimulateCommunication And fSend Then
                    Me.sendSimulateData(sendSimulateList.ToArray)
                End If
                ' The time code and view show the counter value just rendered, before the end
                ' checks and the advance.
                Me.SimulationControlPanel.updateTimeCode(Me.simulateTotalCounter, Me.time_punc)
                Me.refreshView()

                ' With B on, simulate_B_point is the end and simulateEndTime is not checked here;
                ' otherwise simulateEndTime is the end.
                If Me.SimulationControlPanel.getBbuttonStatus Then
                    If Me.simulateTotalCounter >= Me.simulate_B_point Then
                        If Me.SimulationControlPanel.LoopCheckBox.Checked Then
                            ' Looping rewinds to A or 0 and reruns the start setup with
                            ' isSimulate, which is True while playing, so colors are reseeded.
                            ' Return skips the advance, so the rewound position renders on the
                            ' next tick.
                            Me.simulateTotalCounter = If(Me.SimulationControlPanel.getAbuttonStatus, Me.simulate_A_point, 0)
                            Me.setSimulateStartStatus(Me.isSimulate)
                            Me.SimulationControlPanel.updateTimeCode(Me.simulateTotalCounter, Me.time_punc)

                        Else
                            Me.stopSimulate()
                        End If
                        Return
                    End If
                ElseIf Me.simulateTotalCounter >= Me.simulateEndTime Then
                    If Me.SimulationControlPanel.LoopCheckBox.Checked Then
                        Me.simulateTotalCounter = If(Me.SimulationControlPanel.getAbuttonStatus, Me.simulate_A_point, 0)
                        Me.setSimulateStartStatus(Me.isSimulate)
                        Me.SimulationControlPanel.updateTimeCode(Me.simulateTotalCounter, Me.time_punc)

                    Else
                        Me.stopSimulate()
                    End If
                    Return
                End If

                ' Adds the magnification, then CInt. For example, counter 100 at fast play becomes
                ' 102. Because steps can be 2, the counter may step past B (B 101: 100 to 102),
                ' which is why the checks use >=.
                Me.simulateTotalCounter = CInt(CDbl(Me.simulateTotalCounter) + 1.0 * Me.simulateMagnification)
                ' The clamp makes the last frame render exactly at simulateEndTime; the next tick
                ' then sees the end and loops or stops.
                If Me.simulateTotalCounter >= Me.simulateEndTime Then
                    Me.simulateTotalCounter = Me.simulateEndTime
                End If

                ' Pumps pending messages so the form stays responsive between ticks.
                System.Windows.Forms.Application.DoEvents()

            End If
        Catch ex As Exception
            ' Only a running simulation is stopped and reported. Both button images are reset and
            ' the exception text is logged; when isSimulate is already False the exception is
            ' swallowed.
            If Me.isSimulate Then
                Me.stopSimulateTimer()
                Common.showOkDialog("エラー", "シミュレート動作でエラーが発生しました。")

                Me.SimulationControlPanel.changePlayButtonImage(0)
                Me.SimulationControlPanel.changeFastPlayButtonImage(0)
                writeDebugCode(ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stops the base timer, re-enables the controls disabled at start and clears isSimulate. Group
    ''' fade parameters are recalculated with False and the first fade colors reset. flag also
    ''' resets the play button image. The stop position is kept in simulateStopTime, and the device
    ''' is notified only when communication was on.
    ''' </summary>
    Private Sub stopSimulateTimer(Optional ByVal flag As Boolean = False)
        Dim i1 As Integer

        stopSimulateBaseTimer()
        switchSimulateControl(True)
        Me.isSimulate = False
        For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
            Me.groupProgramTimeLineList(i1).updateColorObjectFadeParameter(False)
        Next
        If flag Then
            Me.SimulationControlPanel.changePlayButtonImage(0)
        End If
        For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
            Me.groupProgramTimeLineList(i1).resetFirstFadeColor()
        Next
        Me.simulateStopTime = Me.simulateTotalCounter
        If Me.fSimulateCommunication Then
            Me.sendSimulateParameter(Me.groupList.Count, 1)
        End If
        Me.refreshView()
    End Sub

    ''' <summary>
    ''' With fStart True (the default) playback begins from the current counter. With False the
    ''' counter rewinds to A or 0 and only the view and per-group state are reset: no seeding, no
    ''' packets, no timer.
    ''' </summary>
    Private Sub setSimulateStartStatus(Optional ByVal fStart As Boolean = True)
        Dim i1 As Integer
        Dim sendSimulateList As New List(Of Byte)
        Dim tmpEndTimeList As List(Of Integer)
        Dim colorId As Integer

        Dim sendData() As Byte

        Dim tmpObjectList As List(Of Integer)
        Dim maxEndTime As Integer

        Dim i2 As Integer
        Dim j1 As Integer

        tmpEndTimeList = New List(Of Integer)
        tmpObjectList = New List(Of Integer)

        If Not fStart Then
            If Me.SimulationControlPanel.getAbuttonStatus Then
                Me.simulateTotalCounter = Me.simulate_A_point
            Else
                Me.simulateTotalCounter = 0
            End If
        End If

        ' Scrolls only when the counter is before the circle start or beyond the right edge. Value
        ' becomes counter \ Round(circle/4): with circle 400, counter 1250 gives Value 12.
        If Me.simulateTotalCounter < Me.viewMainProgramTimeLine.getCircleStartTime Or CDbl(Me.simulateTotalCounter) > CDbl(Me.graphHScrollBar.Value + 4) * CDbl(Me.viewMainProgramTimeLine.getCircleTime() / 4.0) Then
            Me.graphHScrollBar.Value = CInt(Me.simulateTotalCounter \ Math.Round(Me.viewMainProgramTimeLine.getCircleTime() / 4.0))
        End If
        ' Clears the current color index on the main timeline and each group, syncs every group to
        ' the scroll position, and clears its simulate parameters.
        Me.viewMainProgramTimeLine.simulateCurrentColorIndex = -1
        Me.viewMainProgramTimeLine.setGraphScrollBarValue(Me.graphHScrollBar.Value, Me.graphHScrollBar.Maximum)
        For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
            Me.groupProgramTimeLineList(i1).simulateCurrentColorIndex = -1
            Me.groupProgramTimeLineList(i1).fSimulateCurrentObject = False
            Me.groupProgramTimeLineList(i1).setGraphScrollBarValue(Me.graphHScrollBar.Value, Me.graphHScrollBar.Maximum)
            Me.groupProgramTimeLineList(i1).clearSimulateParameter()
        Next
        If fStart Then
            Me.initFixtureSimulateParam()
            For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
                'データスタート
                Me.groupProgramTimeLineList(i1).resetFirstFadeColor()
            Next
            Me.isSimulate = True
            switchSimulateControl(False)
            ' Seeds each group from the highest-index color object whose EndTime is before the
            ' counter. Effect types 0 and 3 copy BaseColor; other types keep the zeroed New Color.
            ' tmpEndTimeList gets one entry per group, 0 when none is found, so index i1 lines up
            ' with groupProgramTimeLineList.
            For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
                tmpEndTimeList.Add(0)
                If Me.groupProgramTimeLineList(i1).colorObjectList.Count > 0 Then
                    Me.groupProgramTimeLineList(i1).simulateCurrentColor = New Color
                    For i2 = Me.groupProgramTimeLineList(i1).colorObjectList.Count - 1 To 0 Step -1
                        With Me.groupProgramTimeLineList(i1).colorObjectList(i2)
                            If .EndTime < Me.simulateTotalCounter Then
                                colorId = Common.getEffectType(Me.groupProgramTimeLineList(i1).colorObjectList(i2))
                                If colorId = 0 Or colorId = 3 Then
                                    Me.groupProgramTimeLineList(i1).simulateCurrentColor = .BaseColor
                                End If
                                tmpEndTimeList(i1) = .EndTime
                                Exit For
                            End If
                        End With
                    Next
                End If
            Next
            ' The end time is the largest getLastObjectTime over non-empty groups, or 0 if every
            ' group is empty.
            Me.simulateEndTime = 0
            For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
                If Me.groupProgramTimeLineList(i1).colorObjectList.Count <> 0 Then
                    i2 = Me.groupProgramTimeLineList(i1).getLastObjectTime()
                    If Me.simulateEndTime < i2 Then
                        Me.simulateEndTime = i2
                    End If

                End If
            Next
            ' For each canvas fixture, groups containing it are found by index i2, which must line
            ' up with groupProgramTimeLineList. Any object that started before the counter with a
            ' later EndTime than seen so far (starting at -1) resets the fixture to black and 0.
            For i1 = 0 To Me.setupCanvasObjects.Count - 1
                maxEndTime = -1
                For i2 = 0 To Me.groupList.Count - 1
                    If Me.groupList(i2).items.IndexOf(Me.setupCanvasObjects(i1)) <> -1 Then
                        For j1 = 0 To Me.groupProgramTimeLineList(i2).colorObjectList.Count - 1
                            If Me.groupProgramTimeLineList(i2).colorObjectList(j1).StartTime < Me.simulateTotalCounter AndAlso Me.groupProgramTimeLineList(i2).colorObjectList(j1).EndTime > maxEndTime Then
                                maxEndTime = Me.groupProgramTimeLineList(i2).colorObjectList(j1).EndTime
                                Me.fixtureSimulateFillColorList(i1) = Color.Black
                                Me.fixtureSimulateFillColorAnotherList(i1) = 0
                            End If
                        Next
                    End If
                Next
            Next

            ' Each group with a preceding object gets its own packet. After &H33 come myId+1,
            ' EndTime-1, EndTime and 0 as 4-byte integers with reversed byte order, then R, G, B,
            ' five zero bytes and simulateEndData. On a little-endian machine, myId 2 with EndTime
            ' 500 gives 00 00 00 03, 00 00 01 F3, 00 00 01 F4, 00 00 00 00.
            For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
                sendSimulateList.Clear()
                sendSimulateList.Add(&H33)
                If tmpEndTimeList(i1) > 0 Then
                    With Me.groupProgramTimeLineList(i1)
                        sendData = BitConverter.GetBytes(.myId + 1)
                        For i2 = sendData.Count - 1 To 0 Step -1
                            sendSimulateList.Add(sendData(i2))
                        Next
                        sendData = BitConverter.GetBytes(tmpEndTimeList(i1) - 1)
                        For i2 = sendData.Count - 1 To 0 Step -1
                            sendSimulateList.Add(sendData(i2))
                        Next
                        sendData = BitConverter.GetBytes(tmpEndTimeList(i1))
                        For i2 = sendData.Count - 1 To 0 Step -1
                            sendSimulateList.Add(sendData(i2))
                        Next
                        sendData = BitConverter.GetBytes(0)
                        For i2 = sendData.Count - 1 To 0 Step -1
                            sendSimulateList.Add(sendData(i2))
                        Next
                        sendSimulateList.Add(.simulateCurrentColor.R)
                        sendSimulateList.Add(.simulateCurrentColor.G)
                        sendSimulateList.Add(.simulateCurrentColor.B)

                        sendSimulateList.Add(CByte(0))
                        sendSimulateList.Add(CByte(0))
                        sendSimulateList.Add(CByte(0))
                        sendSimulateList.Add(CByte(0))
                        sendSimulateList.Add(CByte(0))
                        sendSimulateList.AddRange(Me.simulateEndData)
                        Me.sendSimulateData(sendSimulateList.ToArray)

                    End With
                End If
            Next

        End If
        ' Passes True when only rewinding and False when starting. The timer starts last, after
        ' all state is ready.
        For i1 = 0 To Me.groupProgramTimeLineList.Count - 1
            Me.groupProgramTimeLineList(i1).updateColorObjectFadeParameter(Not fStart)
        Next
        If fStart Then
            startSimulateBaseTimer()
        End If
        ' Forces the scroll bar to repaint at its new value.
        Me.graphHScrollBar.Update()
    End Sub

    ''' <summary>
    ''' Stops playback and flips whichever button is in state 1 back to its idle image, re-enabling
    ''' the other button.
    ''' </summary>
    Private Sub stopSimulate()
        Me.stopSimulateTimer()
        If Me.SimulationControlPanel.playButtonState = 1 Then
            Me.SimulationControlPanel.changePlayButtonImage()
            Me.SimulationControlPanel.changeFastPlayButtonEnabled(True)
        End If
        If Me.SimulationControlPanel.fastPlayButtonState = 1 Then
            Me.SimulationControlPanel.changeFastPlayButtonImage()
            Me.SimulationControlPanel.changePlayButtonEnabled(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds per-group simulate parameters, rainbow data, loop lists and chase effect numbering,
    ''' and resets loop index and fixture fills. Unlike play, it does not rebuild wave or random
    ''' effect data.
    ''' </summary>
    Private Sub SimulationControlPanel_toStartButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SimulationControlPanel.toStartButtonClick
        Dim connectGroup As Integer
        Me.chaseEffectNum = 0
        For connectGroup = 0 To Me.groupProgramTimeLineList.Count - 1
            Me.groupProgramTimeLineList(connectGroup).clearSimulateParameter()
            Me.groupProgramTimeLineList(connectGroup).updateRainbowEffect(Me.simulateMagnification)
            Me.groupProgramTimeLineList(connectGroup).updateSimulateLoopList(Me.connectLediocVersion)

            Me.chaseEffectNum = Me.groupProgramTimeLineList(connectGroup).createChaseEffectData(Me.chaseEffectNum, Me.simulateMagnification)

            Me.groupProgramTimeLineList(connectGroup).simulateLoopIndex = -1
        Next
        For connectGroup = 0 To Me.fixtureSimulateFillColorList.Count - 1
            Me.fixtureSimulateFillColorList(connectGroup) = Color.Black
            Me.fixtureSimulateFillColorAnotherList(connectGroup) = 0
        Next
        ' Playback restarts from simulate_A_point when the A button is on, otherwise from 0.
        Me.simulateTotalCounter = If(Me.SimulationControlPanel.getAbuttonStatus, Me.simulate_A_point, 0)
        ' While playing, this reseeds colors and keeps the timer running; when stopped, the False
        ' path sets the counter to the same start position and only resets state.
        Me.setSimulateStartStatus(Me.isSimulate)

        Me.SimulationControlPanel.updateTimeCode(Me.simulateTotalCounter, Me.time_punc)

        Me.refreshView()
    End Sub


End Class
