' Drives the device-side simulation and keeps the form's list of programs in order. A simulation
' starts by sending patch data, then each group's data, then colour offsets, then a start command.
' Over USB a status read comes between stages; over Ethernet a step loop waits for a tagged
' acknowledgement after each send. Colours are then pushed one group at a time, and a stop command
' ends the run. Each program is a list with one ProgramObject per group, with its name kept in
' programTimeLineNameList and in SetupWindow. Every insert, delete or swap also renumbers the
' Index of events in EventControl and SmpteEventControl, so those events keep pointing at the same
' program.
Imports System.Threading

Partial Public Class MainForm
    Inherits Form

#Region "グルーピング"


#End Region


#Region "フェーダー＆シミュレート"
    '--------------------------------------------------
    'グループバイナリー送信（シミュレート動作）
    '--------------------------------------------------
    Public Sub startGroupSimulate()
        Dim fDeviceOK As Boolean
        Dim fUsbConnect As Boolean
        Dim maxLoop As Integer
        Dim groupLoop As Integer
        ' The link to check follows connectType: 0 means the USB device and 1 means Ethernet. For
        ' any other value fDeviceOK stays False, so the guard below returns without sending
        ' anything.
        If Me.connectType = 0 Then
            fDeviceOK = Me.myDeviceDetected
        ElseIf Me.connectType = 1 Then
            fDeviceOK = Me.fConnectEther
        End If

        If Me.alwaysSimulate = False Or fDeviceOK = False Then Return

        If Me.connectType = 0 Then
            '通信状態チェック
            Me.readData = New Byte(5) {}
            ' Reads a six-byte status block, and byte 1 equal to zero counts as no error. Each
            ' later stage runs only if the check before it passed, so a failing status ends the
            ' sequence silently and the start command is never sent.
            Me.myWinUsbDevice.Do_Control_Read_Transfer(Me.readData, 1, 0, 0, readData.Length)

            If Me.readData(1) = 0 Then 'エラーなし
                'パッチデータ送信
                Me.myWinUsbDevice.Do_Control_VendorRequest(&H41, Me.setupCanvasObjects.Count, 0, 0)
                Dim patchData As Byte() = Me.createPatchBinary()
                Thread.Sleep(10)
                myWinUsbDevice.SendViaBulkTransfer(patchData, patchData.Count)

                '通信状態チェック
                Me.readData = New Byte(5) {}
                Me.myWinUsbDevice.Do_Control_Read_Transfer(Me.readData, 1, 0, 0, Me.readData.Length)

                If Me.readData(1) = 0 Then 'エラーなし
                    'グループ数分送信
                    For groupCount = 0 To Me.groupList.Count - 1
                        Dim groupData As Byte() = Me.createGroupBinary(groupCount)
                        ' Group numbers on the wire are one-based: index 0 is sent as group 1. A
                        ' 10 ms pause separates consecutive groups.
                        Me.sendGroupData(groupCount + 1, Me.groupList.Item(groupCount).enableFixtureNum, groupData)
                        Thread.Sleep(10)
                    Next

                    '通信状態チェック
                    Me.readData = New Byte(5) {}
                    Me.myWinUsbDevice.Do_Control_Read_Transfer(Me.readData, 1, 0, 0, Me.readData.Length)
                    If Me.readData(1) = 0 Then 'エラーなし
                        Dim colorOffsetData As Byte() = Me.createColorOffsetBinary()
                        ' Calibration offsets go out for every setup canvas object, then there is
                        ' a 100 ms wait before the start request.
                        Me.sendColorOffsetData(Me.setupCanvasObjects.Count, colorOffsetData) '校正値
                        Thread.Sleep(100)
                        '開始コマンド
                        Me.myWinUsbDevice.Do_Control_VendorRequest(&H31, 0, 0, 0)
                    End If
                End If
            End If
        ElseIf Me.connectType = 1 Then
            Dim sendList As New List(Of Byte)
            Dim countFirst As Integer = 0
            Dim count As Integer = 0
            If Me.alwaysSimulate = False Or Me.fConnectEther = False Then Return
            ' fStepCommunicate stays True while the step loop below runs and is cleared once the
            ' loop is left by any of its exits.
            fStepCommunicate = True

            clearEtherReceiveCue()

            ' countFirst is the step number. Steps 0, 2, 3, 5 and 7 send or prepare data and move
            ' on at once. Steps 1, 4, 6 and 8 poll for a reply and stay put until it arrives. The
            ' loop has no delay, so it spins until a matching OK, a lost connection or fTcpTimeout
            ' ends it. With two groups the steps run 0,1,2,3,4,3,4,5,6,7,8.
            While True
                Select Case countFirst
                    Case 0
                        'パッチデータ送信
                        Dim patchData As Byte() = Me.createPatchBinary()
                        If Me.connectType = 1 Then
                            fEtherReceived = False
                        End If
                        Me.sendAddressPatchData(Me.setupCanvasObjects.Count, patchData)
                        startTimeoutTimer()
                        countFirst += 1
                    Case 1
                        updateEtherReceiveData()
                        If fEtherReceived = True Then
                            Dim fTimeCheck As Boolean = True
                            ' A reply is matched by its first four ASCII bytes. If it carries the
                            ' expected tag, the timeout is not restarted, even when byte 4 is not
                            ' 1; that case leaves the step unchanged, so only the timeout can then
                            ' end the wait. Any other reply restarts the timeout and the loop
                            ' keeps waiting.
                            If tcpReceiveData.Length >= 4 Then
                                Dim commandStr As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                If commandStr.Equals("*Las") Then
                                    fTimeCheck = False
                                    If tcpReceiveData(4) = 1 Then 'OK
                                        countFirst += 1
                                        fUsbConnect = False
                                    End If
                                End If
                            End If
                            If fTimeCheck = True Then
                                startTimeoutTimer()
                            End If
                            fEtherReceived = False
                        ElseIf Me.fConnectEther = False Then
                            'ether connect error
                            fUsbConnect = True
                        End If
                        ' Waiting steps leave the loop only through this check or an OK reply.
                        ' fTcpTimeout is never set in this method, so it depends on the timer
                        ' started by startTimeoutTimer.
                        If fUsbConnect Or Me.fTcpTimeout Then
                            Exit While
                        End If
                    Case 2
                        'グループ数
                        maxLoop = groupList.Count - 1
                        groupLoop = 0
                        countFirst += 1

                    Case 3
                        Dim groupData As Byte() = Me.createGroupBinary(groupLoop)
                        fEtherReceived = False
                        Me.sendGroupData(groupLoop + 1, Me.groupList(groupLoop).enableFixtureNum, groupData)
                        ' groupLoop is advanced before the acknowledgement arrives, so at step 4
                        ' it already equals the number of groups sent. The comparison below is
                        ' therefore against the last index, not the count.
                        groupLoop += 1
                        startTimeoutTimer()
                        countFirst += 1
                    Case 4
                        updateEtherReceiveData()
                        If fEtherReceived = True Then
                            Dim fTimeCheck As Boolean = True
                            If tcpReceiveData.Length >= 4 Then
                                Dim commandStr As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                If commandStr.Equals("*Lgs") Then
                                    fTimeCheck = False
                                    If tcpReceiveData(4) = 1 Then 'OK
                                        ' Example with three groups: maxLoop is 2. After the third
                                        ' send groupLoop is 3, which is greater than 2, so the
                                        ' colour offset step follows. Earlier OKs step back to
                                        ' send the next group.
                                        If groupLoop > maxLoop Then
                                            countFirst += 1
                                        Else
                                            countFirst -= 1
                                        End If

                                    End If
                                End If
                            End If
                            If fTimeCheck = True Then
                                startTimeoutTimer()
                            End If
                            fEtherReceived = False
                        ElseIf Me.fConnectEther = False Then
                            'ether connect error
                            fUsbConnect = True
                        End If
                        If fUsbConnect Or Me.fTcpTimeout Then
                            Exit While
                        End If

                    Case 5
                        Dim colorOffsetData As Byte() = Me.createColorOffsetBinary()
                        If Me.connectType = 1 Then
                            fEtherReceived = False
                        End If
                        Me.sendColorOffsetData(Me.setupCanvasObjects.Count, colorOffsetData) '校正値
                        startTimeoutTimer()
                        countFirst += 1
                    Case 6
                        updateEtherReceiveData()
                        If fEtherReceived = True Then
                            Dim fTimeCheck As Boolean = True
                            If tcpReceiveData.Length >= 4 Then
                                Dim commandStr As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                If commandStr.Equals("*Los") Then
                                    fTimeCheck = False
                                    If tcpReceiveData(4) = 1 Then 'OK
                                        countFirst += 1
                                        fUsbConnect = False
                                    End If
                                End If
                            End If
                            If fTimeCheck = True Then
                                startTimeoutTimer()
                            End If
                            fEtherReceived = False
                        ElseIf Me.fConnectEther = False Then
                            'ether connect error
                            fUsbConnect = True
                        End If
                        If fUsbConnect Or Me.fTcpTimeout Then
                            Exit While
                        End If
                    Case 7
                        ' The nine-byte frame is "*PSA", one command byte, three zero bytes and a
                        ' closing &HD. The stop command in endGroupSimulate differs only in the
                        ' command byte.
                        sendList.Add(&H2A)  '"*"
                        sendList.Add(&H50) 'P
                        sendList.Add(&H53) 'S
                        sendList.Add(&H41) 'A
                        sendList.Add(&H31) 'Start DMX
                        sendList.Add(&H0)
                        sendList.Add(&H0)
                        sendList.Add(&H0)
                        sendList.Add(&HD)
                        fEtherReceived = False
                        ' The reply flag is cleared before sending so that only a reply received
                        ' after this start command can satisfy step 8.
                        Me.sendEther(sendList.ToArray, False)
                        countFirst += 1
                    Case 8
                        '開始コマンド
                        updateEtherReceiveData()
                        If fEtherReceived = True Then
                            Dim fTimeCheck As Boolean = True
                            If tcpReceiveData.Length >= 4 Then
                                Dim commandStr As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                ' An OK here is the only successful way out of the loop. Every
                                ' other exit is a lost connection or a timeout, and the caller is
                                ' not told which one happened.
                                If commandStr.Equals("*Lsa") Then
                                    fTimeCheck = False
                                    If tcpReceiveData(4) = 1 Then 'OK
                                        Exit While
                                    End If
                                End If
                            End If
                            If fTimeCheck = True Then
                                startTimeoutTimer()
                            End If
                            fEtherReceived = False
                        ElseIf Me.fConnectEther = False Then
                            'ether connect error
                            fUsbConnect = True
                        End If
                        If fUsbConnect Or Me.fTcpTimeout Then
                            Exit While
                        End If

                End Select
            End While
            ' Reached after every Exit While, whether the exchange succeeded or not.
            fStepCommunicate = False
        End If
    End Sub

    '--------------------------------------------------
    'グループバイナリー送信時終了（シミュレート動作）
    '--------------------------------------------------
    Public Sub endGroupSimulate()
        ' Sends the stop command over the active link without waiting for or checking a reply. It
        ' uses the same simulation and connection guards as the start.
        If Me.connectType = 0 Then
            If Me.alwaysSimulate = False Or Me.myDeviceDetected = False Then Return
            '終了コマンド
            Me.myWinUsbDevice.Do_Control_VendorRequest(&H45, 0, 0, 0)
        ElseIf Me.connectType = 1 Then
            If Me.alwaysSimulate = False Or Me.fConnectEther = False Then Return
            '終了コマンド
            Dim sendList As New List(Of Byte)
            sendList.Add(&H2A)  '"*"
            sendList.Add(&H50) 'P
            sendList.Add(&H53) 'S
            sendList.Add(&H41) 'A
            sendList.Add(&H45) 'Stop DMX
            sendList.Add(&H0)
            sendList.Add(&H0)
            sendList.Add(&H0)
            sendList.Add(&HD)
            Me.sendEther(sendList.ToArray, False)
        End If

    End Sub


    '--------------------------------------------------
    'カラーコマンド送信（シミュレート動作）
    '--------------------------------------------------
    Public Sub sendGroupSimulate(ByVal color As Color, ByVal another_num As Integer, ByVal groupId As Integer)
        ' The packet is eleven bytes: "1", &H1, a two-byte group number, R, G, B, another_num and
        ' two zero bytes. Nothing is sent when simulation is off or the active link is down.
        Dim fDeviceOK As Boolean
        Dim i As Integer
        Dim sendList As New List(Of Byte)
        If Me.connectType = 0 Then
            fDeviceOK = Me.myDeviceDetected
        ElseIf Me.connectType = 1 Then
            fDeviceOK = Me.fConnectEther
        End If

        If Me.alwaysSimulate = False Or fDeviceOK = False Then Return


        sendList.Add(&H31)  '"1"
        sendList.Add(&H1)
        ' The group number is one-based and goes out high byte first. For groupId 4 the value 5
        ' gives {&H05, &H00} from BitConverter on a little-endian machine, and the reversed loop
        ' adds &H00 then &H05. Values outside the UInt16 range throw an OverflowException in the
        ' conversion.
        Dim ggByte As Byte() = BitConverter.GetBytes(CType(groupId + 1, UInt16))

        For i = ggByte.Count - 1 To 0 Step -1
            sendList.Add(ggByte(i))
        Next

        sendList.Add(color.R)
        sendList.Add(color.G)
        sendList.Add(color.B)
        ' another_num must lie in 0 to 255, because CType to Byte throws an OverflowException for
        ' any other value.
        sendList.Add(CType(another_num, Byte))
        sendList.Add(&H0)
        sendList.Add(&H0)
        Me.sendSimulateData(sendList.ToArray)
    End Sub

#End Region

#Region "プロジェクトデータ・プログラムリスト"
    '--------------------------------------------------
    'プロジェクトクリア
    '--------------------------------------------------
    Private Sub clearProjectData()

        '変更してはいけない変数のクリア
        filePath = "無題"
        ' Groups are cleared and one new group is added before the program lists are rebuilt.
        ' addNewProgramList creates one ProgramObject per entry in groupList, so the fresh program
        ' starts with exactly one entry for the single group.
        setupCanvasObjects.Clear() 'セットアップテンプレート情報
        setupCanvasGroupingObjects.Clear()
        clearGroupList() 'グルーピング


        ' Resets all 1024 entries of the patch address map to -1.
        For i = 0 To 1023
            patchAddrMapData(i) = -1
        Next

        SetupWindow.initSetupParameter()

        '一つだけ追加する
        addNewGroupObject(1, Nothing, "NEW GROUP", True)


        TimePatternButton_7.Checked = True 'チェックデフォルト設定
        'timeline program のクリア
        programTimeLineNameList.Clear()
        programTimeLineListBase.Clear()
        Me.addNewProgramList()
        ' Setting SelectedIndex may raise SelectedIndexChanged. The explicit changeActiveProgram
        ' call further down loads program 0 into the group timelines even when the index did not
        ' change and no event fires.
        activeProgramIndex = 0
        ProgramListBox.SelectedIndex = activeProgramIndex

        canvasClickObjectArrayIndex = -1


        'エフェクトその他の初期化
        EventControl.initEventCtrl()
        SmpteEventControl.initEventCtrl()
        RdmControl.initRdmCtrl()

        '*ユーザーエフェクトのクリア
        For i = 0 To userEffectList.Count - 1
            ' Each user effect list is emptied in place and the outer list keeps its slots.
            userEffectList(i).Clear()
        Next

        setSetupScale(1.0)
        setSetupBgImageAlpha(1.0)
        setSetupBgImageSize(1.0)

        ViewGridCheckBox.Checked = False
        CtrlSnapCheckBox.Checked = False
        TemplateParamLockCheckBox.Checked = False

        '選択解除
        fTemplateView = True
        TemplateViewButton.Text = "非表示"
        ' The image is disposed before the reference is dropped so its GDI resources are released
        ' now rather than at collection.
        If setupBgImage IsNot Nothing Then setupBgImage.Dispose()
        setupBgImage = Nothing

        'プログラムの再設定
        changeActiveProgram(0, activeProgramIndex)

        updateFormTitle()
        refreshView()

    End Sub

    '--------------------------------------------------
    'グラフのスクロールバー更新
    '--------------------------------------------------
    Private Sub updateGraphHscrollBar()
        ' Forces an immediate repaint of any invalidated area of the scroll bar.
        graphHScrollBar.Update()
    End Sub


#End Region

#Region "タイマー関連"
    '--------------------------------------------------
    'ベースのタイマ開始
    '--------------------------------------------------
    Private Sub startSimulateBaseTimer()
        '再生動作用のタイマー
        If simulateTimer Is Nothing Then
            ' The timer and its Elapsed handler are created only when none exists, so repeated
            ' starts reuse one timer and attach simulateTick once.
            simulateTimer = New FdsTimer(100.0, True) 'デフォルト１０FS
            AddHandler simulateTimer.Elapsed, AddressOf simulateTick
        End If
        simulateTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops the timer and drops it, so the next start builds a new one.
    ''' </summary>
    Private Sub stopSimulateBaseTimer()
        If simulateTimer IsNot Nothing Then
            simulateTimer._Stop()
        End If
        simulateTimer = Nothing
    End Sub

    '--------------------------------------------------
    'タイマー経過
    '--------------------------------------------------
    Private Sub tickSimulateBaseTimer()

    End Sub

#End Region


#Region "プログラム切り替え"
    '--------------------------------------------------
    'プログラム変更
    '--------------------------------------------------
    Private Sub changeActiveProgram(ByVal beforIndex As Integer, ByVal afterIndex As Integer)
        ' An afterIndex of -1 loads nothing here, and changeProgramCanvasControl also skips it.
        ' Deletion uses this while the lists are being changed.
        If afterIndex > -1 Then
            ProgramNameTextBox.Text = programTimeLineNameList.Item(afterIndex)
            ' programTimeLineList refers to the stored list itself, not a copy, so edits made
            ' through it change the selected program.
            programTimeLineList = programTimeLineListBase(afterIndex)
        End If

        'グループタブのグラフを更新
        changeProgramCanvasControl(beforIndex, afterIndex)
    End Sub

    'テキスト入力Event
    Private Sub ProgramNameTextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ProgramNameTextBox.KeyUp
        ' Rebuilding the list box resets its scroll position, so the first visible row is saved
        ' here and restored afterwards.
        Dim topIndex As Integer = ProgramListBox.TopIndex
        programTimeLineNameList(activeProgramIndex) = ProgramNameTextBox.Text
        updateProgramListBox()
        ProgramListBox.TopIndex = topIndex
    End Sub

    '--------------------------------------------------
    'Program テキストボックス変更
    '--------------------------------------------------
    Private Sub ProgramNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgramNameTextBox.TextChanged
        ' Setting Text further down clears Modified, so the TextChanged raised by that assignment
        ' returns at the Modified check instead of filtering again.
        Dim fileStringJis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim str As String = String.Empty
        Dim tmpStr As String
        Dim strMenu As String = Me.ProgramNameTextBox.Text
        Dim posi As Integer = Me.ProgramNameTextBox.SelectionStart
        Dim count As Integer = 0
        Dim i As Integer

        If Me.ProgramNameTextBox.Modified = False Then Return

        ' Each character is narrowed to half-width and kept only if it is one byte in Shift_JIS.
        ' Dropped characters before the caret pull it back: "AあB" with the caret at 3 becomes
        ' "AB" with the caret at 2.
        For i = 1 To strMenu.Length
            tmpStr = Mid(strMenu, i, 1)
            ' 半角に統一
            tmpStr = StrConv(tmpStr, VbStrConv.Narrow)

            If fileStringJis.GetByteCount(tmpStr) = 1 Then
                str = str & tmpStr
            ElseIf i <= posi Then
                count += 1
            End If
        Next
        Me.ProgramNameTextBox.Text = str
        Me.ProgramNameTextBox.SelectionStart = posi - count
    End Sub

    '--------------------------------------------------
    'プログラムの削除・追加・コピー
    '--------------------------------------------------
    'プログラム追加
    Private Sub addProgramButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addProgramButton.Click
        '新しいプログラムリストを追加する場合
        If Not addNewProgramList() Then
            ' addNewProgramList refuses to add once 999 programs exist, and this shows that limit.
            Common.showOkDialog("", "設定可能な最大数[" & 999 & "]を超えています。")
            Return
        End If
        '追加したモノを選択
        ProgramListBox.SelectedIndex = programTimeLineListBase.Count - 1
    End Sub

    'プログラムコピー
    Private Sub copyProgramButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles copyProgramButton.Click
        Dim selectIndex As Integer = ProgramListBox.SelectedIndex
        Dim topIndex As Integer = ProgramListBox.TopIndex

        If selectIndex > -1 Then
            Dim overChaseNum As Integer = 0 'チェイスオーバー数
            Dim overWaveNum As Integer = 0
            Dim overRandomNum As Integer = 0
            ' Walks every group timeline of the source program and tallies effect types 6, 7 and 8
            ' into chase, wave and random counts. The copy is refused before anything is inserted
            ' if any of these counts would exceed its project limit.
            For tl = 0 To programTimeLineListBase.Item(selectIndex).Count - 1
                With programTimeLineListBase.Item(selectIndex).Item(tl)

                    Dim effType As Integer
                    For tco = 0 To .colorObjectList.Count - 1
                        effType = Common.getEffectType(.colorObjectList.Item(tco))
                        If effType = 6 Then
                            overChaseNum += 1
                        ElseIf effType = 7 Then
                            overWaveNum += 1
                        ElseIf effType = 8 Then
                            overRandomNum += 1
                        End If

                    Next
                End With
            Next
            'ウェーブ・チェイス・ランダム数のチェック
            If overChaseNum > 0 Then
                If Me.isOverChaseNum(overChaseNum) Then
                    Dim msg As String = "チェイスエフェクトが設定可能な最大数[" & 100 & "]を超えています。"
                    Common.showOkDialog("", msg)
                    Return
                End If
            End If

            If overWaveNum > 0 Then
                If Me.isOverWaveNum(overWaveNum) Then
                    Dim msg As String = "ウェーブエフェクトが設定可能な最大数[" & 300 & "]を超えています。"
                    Common.showOkDialog("", msg)
                    Return
                End If
            End If

            If overRandomNum > 0 Then
                If Me.isOverRandomNum(overRandomNum) Then
                    Dim msg As String = "ランダムエフェクトが設定可能な最大数[" & 100 & "]を超えています。"
                    Common.showOkDialog("", msg)
                    Return
                End If
            End If

            '一つしか選択されていないはず
            If Not insertNewProgramList(selectIndex + 1) Then
                Common.showOkDialog("", "設定可能な最大数[" & 999 & "]を超えています。")
                Return
            End If

            Dim addNum As Integer = selectIndex + 1

            'プログラムコピー
            For tl = 0 To programTimeLineListBase(selectIndex).Count - 1
                ' Colour objects come from copyColorObjectList and are then sorted with fSort set.
                ' Loop lists are rebuilt as new lists holding the same integers, so the copy
                ' shares no loop list with its source.
                programTimeLineListBase(addNum)(tl).colorObjectList.AddRange(programTimeLineListBase(selectIndex)(tl).copyColorObjectList)
                programTimeLineListBase(addNum)(tl).fSort = True
                programTimeLineListBase(addNum)(tl).sortColorObjectList()

                For lo = 0 To programTimeLineListBase(selectIndex).Item(tl).colorLoopList.Count - 1
                    programTimeLineListBase(addNum).Item(tl).colorLoopList.Add(New List(Of Integer))
                    For co = 0 To programTimeLineListBase(selectIndex).Item(tl).colorLoopList.Item(lo).Count - 1
                        programTimeLineListBase(addNum).Item(tl).colorLoopList(lo).Add(programTimeLineListBase(selectIndex).Item(tl).colorLoopList(lo)(co))
                    Next

                Next
            Next


            programTimeLineNameList(addNum) = programTimeLineNameList(selectIndex) & "-copy"

            'エフェクト数の表示がおかしくなるのを防ぐため更新
            updateProjectEffectNumLabel()
            updateProgramListBox()
            ProgramListBox.TopIndex = topIndex
        End If
    End Sub

    'プログラム削除
    Private Sub removeProgramButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeProgramButton.Click
        Dim selectIndex As Integer = ProgramListBox.SelectedIndex
        Dim i, j As Integer
        Dim clearPortNum As Integer = 0 'ポートが削除されたプログラムを使用していた場合ポートをクリア
        Dim clearPortMsg As String = ""
        Dim topIndex = ProgramListBox.TopIndex

        '１以下は削除不可
        If programTimeLineListBase.Count > 1 Then

            ' Passing -1 leaves the current program loaded while it is removed from the lists
            ' below.
            changeActiveProgram(activeProgramIndex, -1)

            'プログラム削除
            programTimeLineListBase.RemoveAt(selectIndex)
            programTimeLineNameList.RemoveAt(selectIndex)

            ProgramListBox.Items.RemoveAt(selectIndex)

            ' The selection stays at the same position, or moves back one when the last program
            ' was removed. Example: with three programs, deleting index 2 leaves two, and index 2
            ' becomes 1.
            activeProgramIndex = selectIndex

            If activeProgramIndex > ProgramListBox.Items.Count - 1 Then
                activeProgramIndex = activeProgramIndex - 1
            End If

            'パターンポートリストの更新
            clearPortNum = SetupWindow.resetInputInfo(1, selectIndex)
            SetupWindow.removePatternName(selectIndex)
            changeActiveProgram(activeProgramIndex, activeProgramIndex)
            ProgramListBox.SelectedIndex = activeProgramIndex

            'エベントタイムラインを再設定
            For tlCount = 0 To EventControl.eventTimeLineList.Count - 1
                ' Events are walked backwards so that removing one does not skip the event that
                ' slides into its place. Events on the deleted program are removed, and those on
                ' later programs move down one index so they still point at the same program.
                For evCount = EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Count - 1 To 0 Step -1
                    With EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount)
                        If .Index = selectIndex Then
                            '削除
                            EventControl.eventTimeLineList.Item(tlCount).removeEventObject(evCount, False, True)
                        ElseIf .Index > selectIndex Then
                            'インデックスを１前に繰り上げ
                            .Index -= 1
                        End If
                    End With
                Next
            Next

            'smpte
            For tlCount = 0 To SmpteEventControl.eventTimeLineList.Count - 1
                ' The SMPTE event timelines get the same removal and renumbering as the event
                ' timelines above.
                For evCount = SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Count - 1 To 0 Step -1
                    With SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount)
                        If .Index = selectIndex Then
                            '削除
                            SmpteEventControl.eventTimeLineList.Item(tlCount).removeEventObject(evCount, False, True)
                        ElseIf .Index > selectIndex Then
                            'インデックスを１前に繰り上げ
                            .Index -= 1
                        End If
                    End With
                Next
            Next

            If clearPortNum > 0 Then
                ' Bits 0 to 8 map to ports 1 to 9. Example: a mask of 5 has bits 0 and 2 set and
                ' gives "1,3" once the trailing comma is cut.
                For j = 0 To 8
                    If (clearPortNum And (1 << j)) Then
                        clearPortMsg &= (j + 1) & ","
                    End If
                Next
                clearPortMsg = clearPortMsg.Substring(0, clearPortMsg.Length - 1)

                Common.showOkDialog("", clearPortMsg & "番目のポートに削除されたパターンが使用されている為ポート情報をクリアします。")
            End If
        End If

        ' Views and labels are refreshed even when no program was removed.
        EventControl.refreshView(False)
        SmpteEventControl.refreshView(False)

        updateProgramListBox()
        updateProjectEffectNumLabel()

        ProgramListBox.TopIndex = topIndex
    End Sub

    '--------------------------------------------------
    'プログラム追加
    '--------------------------------------------------
    Private Function insertNewProgramList(ByVal insertIndex As Integer, Optional ByVal fUpdate As Boolean = True) As Boolean

        Dim i, j As Integer
        Dim before As Integer = 0
        Dim after As Integer = 0

        Dim programList As List(Of List(Of ProgramObject))

        ' editMode picks which program list receives the new program. The name is always inserted
        ' into programTimeLineNameList and SetupWindow.
        If editMode = 0 Then
            programList = programTimeLineListBase
        Else
            programList = smpteProgramTimelineListBase
        End If

        ' At 999 programs nothing is changed and False tells the caller to report the limit.
        If programList.Count >= 999 Then
            Return False
        End If
        programList.Insert(insertIndex, New List(Of ProgramObject))

        ' The new program gets one empty ProgramObject per current group, which keeps its entries
        ' aligned with groupList.
        For j = 0 To groupList.Count - 1
            Dim progObj As ProgramObject = New ProgramObject
            programList.Item(insertIndex).Add(progObj)
        Next

        'プログラム名追加
        programTimeLineNameList.Insert(insertIndex, "NEW PATTERN")
        SetupWindow.insertPatternName(insertIndex, "NEW PATTERN")

        ' Callers can pass False to skip the list box rebuild. The event views below are refreshed
        ' either way.
        If fUpdate = True Then
            updateProgramListBox()
        End If


        For tlCount = 0 To EventControl.eventTimeLineList.Count - 1
            For evCount = EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Count - 1 To 0 Step -1
                With EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount)
                    ' Every event pointing at the insert position or later moves up one. Example:
                    ' inserting at 2 turns an event on program 2 into one on program 3, so it
                    ' still plays the same program.
                    If .Index >= insertIndex Then
                        .Index += 1
                    End If
                End With
            Next
        Next

        'smpte
        For tlCount = 0 To SmpteEventControl.eventTimeLineList.Count - 1
            For evCount = SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Count - 1 To 0 Step -1
                With SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount)
                    If .Index >= insertIndex Then
                        .Index += 1
                    End If
                End With
            Next
        Next

        EventControl.refreshView(False)
        SmpteEventControl.refreshView(False)

        Return True
    End Function

    '--------------------------------------------------
    'プログラム追加
    '--------------------------------------------------
    Public Function addNewProgramList(Optional ByVal fUpdate As Boolean = True) As Boolean

        Dim i, j As Integer
        Dim before As Integer = 0
        Dim after As Integer = 0

        Dim programList As List(Of List(Of ProgramObject))
        If editMode = 0 Then
            programList = programTimeLineListBase
        Else
            programList = smpteProgramTimelineListBase
        End If

        ' Same 999 limit as insertNewProgramList. No event renumbering is needed here because an
        ' appended program moves no existing index.
        If programList.Count >= 999 Then

            Return False
        End If
        programList.Add(New List(Of ProgramObject))

        '追加位置
        i = programList.Count - 1

        'タイムライングループ分回す
        For j = 0 To groupList.Count - 1
            Dim progObj As ProgramObject = New ProgramObject
            programList.Item(i).Add(progObj)
        Next

        'プログラム名追加
        programTimeLineNameList.Add("NEW PATTERN")
        ' The name is also given to SetupWindow so its pattern name list stays the same length and
        ' order as programTimeLineNameList.
        SetupWindow.addPatternName(programTimeLineNameList(programTimeLineNameList.Count - 1))

        If fUpdate = True Then

            updateProgramListBox()

        End If
        Return True
    End Function

    Public Sub addProgramByNewGroup(ByVal addIndex As Integer)
        Dim i As Integer
        Dim before As Integer = 0
        Dim after As Integer = 0

        ' Appends one empty ProgramObject to the end of every program. This keeps the rule of one
        ' entry per group after a group has been added.
        For i = 0 To programTimeLineListBase.Count - 1
            Dim progObj As ProgramObject = New ProgramObject
            programTimeLineListBase.Item(i).Add(progObj)
        Next
    End Sub

    '--------------------------------------------------
    'プログラムリストボックス更新
    '--------------------------------------------------
    Public Sub updateProgramListBox()
        Dim i As Integer
        Dim fExist As Boolean
        ProgramListBox.Items.Clear()
        For i = 0 To programTimeLineListBase.Count - 1
            ' Rows read as a three-digit one-based number and the name, for example "001 NEW
            ' PATTERN" for index 0.
            ProgramListBox.Items.Add((i + 1).ToString.PadLeft(3, "0"c) & " " & programTimeLineNameList.Item(i))
        Next
        ' An out-of-range active index falls back to the first program before it is selected.
        If activeProgramIndex > ProgramListBox.Items.Count - 1 Then
            activeProgramIndex = 0
        End If
        ProgramListBox.SelectedIndex = activeProgramIndex
        ' Removal is allowed only while more than one program exists.
        fExist = programTimeLineNameList.Count > 1
        removeProgramButton.Enabled = fExist
    End Sub

    'イベントタブのプログラム更新
    Private Sub updateEventProgramListBox()
    End Sub

    '--------------------------------------------------
    'プログラムの移動
    '--------------------------------------------------
    '上に
    Private Sub upProgramButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upProgramButton.Click

        If activeProgramIndex <= 0 Then
            Return
        End If
        Dim index As Integer = activeProgramIndex
        ' After the swap and rebuild, moving the selection up raises SelectedIndexChanged, so the
        ' moved program stays selected and is loaded again. SetupWindow's input info is swapped
        ' too so its ports follow the programs.
        swapProgramList(index, index - 1)
        updateProgramListBox()
        ProgramListBox.SelectedIndex -= 1
        SetupWindow.replaceInputInfo(1, index, index - 1)
    End Sub

    '下に
    Private Sub downProgramButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles downProgramButton.Click
        ' The last program cannot move down. Otherwise this mirrors moving up, with the selection
        ' and SetupWindow input info following the program.
        If activeProgramIndex >= programTimeLineListBase.Count - 1 Then
            Return
        End If
        Dim index As Integer = activeProgramIndex

        swapProgramList(index, index + 1)
        updateProgramListBox()
        ProgramListBox.SelectedIndex += 1
        SetupWindow.replaceInputInfo(1, index, index + 1)
    End Sub

    '入れ替え
    Private Sub swapProgramList(ByVal numA As Integer, ByVal numB As Integer)

        Dim tmpPattern As List(Of ProgramObject)
        Dim tmpPatternName As String
        Dim i, k As Integer

        'プログラムデータ入れ替え
        tmpPattern = programTimeLineListBase.Item(numA)
        programTimeLineListBase.Item(numA) = programTimeLineListBase.Item(numB)
        programTimeLineListBase.Item(numB) = tmpPattern

        'プログラム名前入れ替え
        tmpPatternName = programTimeLineNameList.Item(numA)
        programTimeLineNameList.Item(numA) = programTimeLineNameList.Item(numB)
        programTimeLineNameList.Item(numB) = tmpPatternName

        'エベントタイムラインを再設定
        For tlCount = 0 To EventControl.eventTimeLineList.Count - 1
            For evCount = 0 To EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Count - 1
                ' The ElseIf makes sure an event just changed from numA to numB is not switched
                ' straight back. Example: swapping 1 and 2 turns events on 1 into 2 and events on
                ' 2 into 1.
                If EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numA Then
                    EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numB
                ElseIf EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numB Then
                    EventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numA
                End If
            Next
        Next

        'smpte
        For tlCount = 0 To SmpteEventControl.eventTimeLineList.Count - 1
            ' SMPTE events are swapped the same way so they also follow their programs.
            For evCount = 0 To SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Count - 1
                If SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numA Then
                    SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numB
                ElseIf SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numB Then
                    SmpteEventControl.eventTimeLineList.Item(tlCount).eventObjectList.Item(evCount).Index = numA
                End If
            Next
        Next

    End Sub


    '--------------------------------------------------
    'プログラムリスト選択変更
    '--------------------------------------------------
    Private Sub ProgramListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgramListBox.SelectedIndexChanged
        ' The previous index is captured before activeProgramIndex is overwritten. If the box
        ' reports -1, changeActiveProgram loads nothing.
        Dim beforIndex As Integer = activeProgramIndex

        clearObjectProperty()
        activeProgramIndex = ProgramListBox.SelectedIndex


        changeActiveProgram(beforIndex, activeProgramIndex)

        '選択中のプログラムエフェクト
        updatePatternGroupLoopLabel()

        refreshView()
    End Sub

    '--------------------------------------------------
    'プログラムの変更（アクティブタップの切り替え及びボタンコントロール）
    '--------------------------------------------------
    'キャンパスコントロール
    Private Sub changeProgramCanvasControl(ByVal beforIndex As Integer, ByVal afterIndex As Integer)
        Dim count As Integer = 0 'for group object
        Dim timeLineCount As Integer = 0
        Dim selectCount As Integer = 0
        Dim selectGroupObjectCount As Integer = 0

        'keyframe Object item addition
        If afterIndex > -1 Then
            'キーオブジェクト設定
            For count = 0 To groupList.Count - 1
                'グループタイムラインオブジェクト設定
                groupProgramTimeLineList.Item(count).setProgramObject(programTimeLineListBase.Item(afterIndex).Item(count), -1)
                groupProgramTimeLineList.Item(count).refreshView()
            Next
        End If

    End Sub

#End Region



    'シュミレーション動作中は操作無効
    Private Sub switchSimulateControl(ByVal flag As Boolean)
        ' The same flag enables or disables every editing control listed here, including the
        ' program list buttons and the main menu.
        TimePatternButton_0.Enabled = flag
        TimePatternButton_1.Enabled = flag
        TimePatternButton_2.Enabled = flag
        TimePatternButton_3.Enabled = flag
        TimePatternButton_4.Enabled = flag
        TimePatternButton_5.Enabled = flag
        TimePatternButton_6.Enabled = flag
        TimePatternButton_7.Enabled = flag
        TimePatternButton_8.Enabled = flag
        TimePatternButton_9.Enabled = flag
        TimePatternButton_10.Enabled = flag
        TimePatternButton_11.Enabled = flag

        graphHScrollBar.Enabled = flag

        ProgramNameTextBox.Enabled = flag


        applicationMainMenuStrip.Enabled = flag
        SimulationControlPanel.aButton.Enabled = flag
        SimulationControlPanel.bButton.Enabled = flag
        leftTimeMoveButton.Enabled = flag
        rightTimeMoveButton.Enabled = flag
        addProgramButton.Enabled = flag
        removeProgramButton.Enabled = flag
        copyProgramButton.Enabled = flag
        upProgramButton.Enabled = flag
        downProgramButton.Enabled = flag
        ProgramListBox.Enabled = flag
    End Sub

#Region "イベントプログラムリストの処理"

    'プログラムリストにマウスダウン
    Private Sub eventProgramList_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)


    End Sub

    ''' <summary>
    ''' Works only while EventControl reports a program being dragged. The label shows the time
    ''' under the cursor, which is the scroll value times time_punc plus the index within the
    ''' visible timeline.
    ''' </summary>
    Private Sub eventProgramList_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'タイムラインのカーソル移動
        If Not EventControl.isGrabProgram Then
            Return
        End If
        '現在のマウス座標を更新
        EventControl.updateMouseParam()

        '時間表示
        activeTimelineLabel.Text = Common.timeCodeIntegerToString((EventControl.graphScrollBar.Value * EventControl.time_punc) + EventControl.indexOfTimeLine, time_punc, "H:m:s:f", False)


        ' The drag panel follows the cursor in form coordinates and is brought to the front so it
        ' stays above other controls.
        If EventControl.isGrabProgram Then
            grabProgramPanel.Visible = True
            grabProgramPanel.Location = Me.PointToClient(Cursor.Position)
            grabProgramPanel.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Ends any drag: hides the panel, restores the cursor and stops timer scrolling before
    ''' EventControl adds the dropped program.
    ''' </summary>
    Private Sub eventProgramList_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        grabProgramPanel.Visible = False
        Cursor.Current = Cursors.Default
        'タイマーのスクロールを停止
        fTimerScrollRun = False

        'DataGridView位置でマウスをアップした場合リストを追加する
        EventControl.addEventTimeLineObject()
    End Sub


    Private Sub grabProgramPanel_paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' Fills the whole visible area of the drag panel with black.
        g.FillRectangle(Brushes.Black, g.VisibleClipBounds)
    End Sub

#End Region

#Region "タイムラインコントロールリサイズイベント"
    Private Sub timeLineBasePanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
#End Region

End Class
