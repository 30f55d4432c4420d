' Runs the simulation-start exchange with the connected controller and manages the form state
' around it. openCommunicationWindow shows a modeless window, locks the simulation controls and
' sets main's step-communication flag. The backgroundWorker DoWork handler walks a numbered step
' machine that uploads patch, group, color-offset and per-effect data, then a start parameter,
' recording the outcome in fSimulateStartNoError and any failure text in ConnectErrorMessage. When
' the worker completes, closeCommunicationWindow undoes the locking and either marks the
' simulation as started or reports the error and stops the simulate timer. The same partial class
' also aligns the timeline controls, restores backed-up objects on cancel, and replays the newest
' undo entry into the redo list.
Imports System.Text
Imports System.Threading

Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

#Region "Component Plan"
#End Region

#Region "Main Plan"

    '* Undo/ReDo機能用変数 *

    ' Simulationの状態変数

    ' Simulate開始直後の状態変数(Simulate失敗時にSimulation連続実行不能なため設けた)

    ' フォームが開かれた時点でのオブジェクトリストのバックアップ
    ' ループバックアップ用リスト
    'Comunicationウィンドウ

    ' 各エフェクト数


    '-----------------------------------------------
    '   Communicationウィンドウを開く
    '-----------------------------------------------
    Public Sub openCommunicationWindow()
        ' A new window is created on every call and kept in cmnWindow, so closeCommunicationWindow
        ' closes only the most recently opened one.
        cmnWindow = New CommunicationWindow
        cmnWindow.StartPosition = FormStartPosition.CenterScreen
        cmnWindow.TopMost = False

        ' Setting Owner before Show makes the window stay above this form and close and minimize
        ' with it, while Show rather than ShowDialog leaves this thread free to handle the
        ' worker's completion event.
        cmnWindow.Owner = Me
        cmnWindow.Show()
        ' isSimulate and the disabled controls keep the user from starting a second simulation or
        ' editing while the start exchange runs; closeCommunicationWindow sets them back in the
        ' opposite direction.
        isSimulate = True
        switchSimulateControl(False)
        simulationControlPanel.Enabled = False

        ' 受信キュークリア
        main.clearEtherReceiveCue()

        ' ステップ通信フラグセット
        main.fStepCommunicate = True

    End Sub

    '-----------------------------------------------
    '   Communicationウィンドウを閉じる
    '-----------------------------------------------
    Private Sub closeCommunicationWindow()
        ' The Nothing check lets this run even when openCommunicationWindow was never called, in
        ' which case only the flags and controls are reset.
        If cmnWindow IsNot Nothing Then
            cmnWindow.Close()
        End If
        ' Unlocking happens before the outcome is checked, so the controls become usable again on
        ' both success and failure.
        isSimulate = False
        switchSimulateControl(True)
        simulationControlPanel.Enabled = True

        ' ステップ通信フラグリセット
        main.fStepCommunicate = False

        ' フラグ操作
        If fSimulateStartNoError Then

            ' Simulationステータスフラグをセットする
            setSimulateStartStatus(True)

        Else
            ' エラーメッセージがセットされていれば表示する
            If Not ConnectErrorMessage.Equals("") Then
                ' ConnectErrorMessage is the text DoWork stores on each failure path; the dialog
                ' is shown only when that text is non-empty.
                Common.showOkDialog("", ConnectErrorMessage)
            End If

            ' シミュレーション再生ボタンを戻す
            simulationControlPanel.changePlayButtonImage(0)
            ' Index 0 is passed to both image setters, the same value DoWork uses when it resets
            ' the buttons after a failed start.
            simulationControlPanel.changeFastPlayButtonImage(0)

            ' ボタンを有効化
            simulationControlPanel.changePlayButtonEnabled(True)
            ' Re-enabling Play and FastPlay together with the timer stop below returns the panel
            ' to its idle state, so the user can try the start again.
            simulationControlPanel.changeFastPlayButtonEnabled(True)

            ' タイマー停止
            stopSimulateTimer(False)
        End If

    End Sub

    '------------------------------------------------------------------------------------
    ' シミュレータースレッド処理
    '
    '   動作発生要因
    '       Communicateボタン押下
    '       Playボタン押下　（内部でIDをチェックして分岐する）
    '------------------------------------------------------------------------------------
    Private Sub backgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles backgroundWorker.DoWork
        ' Every local below lives across passes of the Do loop; each pass runs exactly one Case
        ' selected by step_index, so these values carry results from one step to the next.
        Dim binaryData As Byte() = Nothing
        Dim loopEndCount As Integer
        Dim loopStartCount As Integer
        Dim effectNumber As Integer
        Dim sendingBinarySize As Integer
        Dim errorCheck As Boolean = False   '通信でエラーの場合：　TRUE
        Dim timeoutCheck As Boolean = False '通信が過負荷の場合：　TRUE
        ' sleepCount counts consecutive not-ready polls in the read-transfer branches; those
        ' branches give up once it exceeds 200, and each successful poll resets it.
        Dim sleepCount As Integer = 0
        Dim step_index As Integer = 0
        Dim ethernetReceivedCommand As String = ""
        ' chaseEffectCount is reused as the running index for chase, then wave, then random
        ' effects; each group resets it to 0 before sending starts.
        Dim chaseEffectCount As Integer
        Dim restSendBinarySize As Integer
        Dim sendPacketMaxSize As Integer
        Dim currentDataNum As Integer
        Dim i As Integer
        Dim versionStr As String = ""
        Dim version As Integer = 0
        ' Assumes success until a step fails; closeCommunicationWindow and the check after the
        ' loop both read this flag.
        fSimulateStartNoError = True

        ' The packet size is read once and used to split chase data into chunks in steps 11 and
        ' 12.
        sendPacketMaxSize = main.getLanPacketSize()

        ' The loop ends only through Exit Do, either on success at step 25 or on any failure; a
        ' step that is waiting for a reply leaves step_index unchanged, so the same Case runs
        ' again on the next pass.
        Do
            Try
                ' Steps in order: 0 version and readiness check; 1-2 address patch; 3-5 one upload
                ' per group; 6-7 color offset; 8-13 chase effects; 14-18 wave effects; 19-23
                ' random effects; 24-25 start parameter. Send steps clear the receive flag, send
                ' and start the timeout timer; check steps poll for the matching reply.
                Select Case step_index
                    Case 0  'デバイス存在確認
                        ' The version string must have at least three dot-separated parts. For
                        ' example, "2.6.0" joins to "260" and parses to 260. Fewer parts, or a
                        ' non-numeric part, throws, and the Catch below turns that into a start
                        ' failure.
                        versionStr = main.connectLediocVersionStr
                        Dim versions() As String = versionStr.Split("."c)
                        version = Integer.Parse(versions(0) & versions(1) & versions(2))
                        ' An unsupported version ends the loop with fSimulateStartNoError False
                        ' but sets no new ConnectErrorMessage here.
                        If Not main.checkPossibleRunSimulate(version) Then 'シミュレート非対応
                            errorCheck = True
                            fSimulateStartNoError = False
                            Exit Do
                        End If

                        ' connectType 0 uses synchronous read transfers, polled in the same pass;
                        ' connectType 1 uses asynchronous receives handled through main's ether
                        ' receive flags.
                        If main.connectType = 0 Then
                            ' ReDim readData(5) makes a six-element array (indexes 0 to 5), and
                            ' its Length, 6, is passed as the transfer size. Every read-transfer
                            ' check in this method then treats byte 1 equal to 0 as ready.
                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))
                            If readData(1) = 0 Then
                                step_index = step_index + 1
                            Else
                                Common.showOkDialog("", "機器側がシミュレート動作の準備が出来ていません。")
                                simulationControlPanel.changePlayButtonImage()
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        ElseIf main.connectType = 1 Then
                            ' On connectType 1 no readiness check is made here; readiness is
                            ' confirmed later through the *Lsr status replies.
                            step_index = step_index + 1
                        End If

                    Case 1  'アドレスパッチデータ送信
                        ' The patch binary is built right before sending, so it reflects main's
                        ' current setupCanvasObjects, whose Count is sent with it.
                        binaryData = main.createPatchBinary()
                        ' コマンド準備
                        If main.connectType = 1 Then
                            ' Clearing fEtherReceived before sending means that a reply seen in
                            ' step 2 must have arrived after this command, not earlier.
                            main.fEtherReceived = False
                        End If
                        main.sendAddressPatchData(main.setupCanvasObjects.Count, binaryData)
                        ' The timeout timer is started after the send; fTcpTimeout is what the
                        ' check steps read, and it ends the exchange if no accepted reply arrives
                        ' in time.
                        main.startTimeoutTimer()
                        step_index = step_index + 1
                    Case 2  'アドレスパッチデータが送信されているか否か
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))
                            ' Until byte 1 reads zero, this step repeats on the next pass, up to
                            ' 200 times.
                            If readData(1) = 0 Then
                                step_index = step_index + 1
                                sleepCount = 0
                            Else
                                ' No sleep is taken on this path, so the limit of 200 counts polls
                                ' rather than a fixed time.
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If

                        ElseIf main.connectType = 1 Then

                            'Etherでデータ受信した場合
                            main.updateEtherReceiveData()

                            ' The code treats fEtherReceived True after updateEtherReceiveData as
                            ' a new packet waiting in tcpReceiveData; the flag is cleared at the
                            ' end of this block so each packet is looked at only once.
                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                ' The first four bytes are read as an ASCII command header. A
                                ' packet with another header leaves timeoutCheck True, so it is
                                ' discarded and the timeout timer restarts to keep waiting.
                                If main.tcpReceiveData.Length >= 4 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Las")) Then
                                        timeoutCheck = False
                                        ' Index 4 is the status byte after the header; a packet of
                                        ' exactly 4 bytes throws here and is caught as a start
                                        ' failure. A status other than 1 does not advance the step
                                        ' or restart the timer, so the step keeps waiting until
                                        ' fTcpTimeout is set.
                                        If main.tcpReceiveData(4) = 1 Then
                                            step_index = step_index + 1
                                            errorCheck = False
                                        End If

                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                ' fEtherReceived is False and the connection flag is down, so
                                ' there is nothing left to wait for; this is treated as a failure.
                                errorCheck = True
                            End If

                            ' The same failure test follows each Ether check step: either a
                            ' detected error or the timer having run out ends the exchange with
                            ' the generic start-failure message.
                            If (errorCheck = True Or main.fTcpTimeout = True) Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If

                        End If

                    Case 3  '起動する設定の分ループ　初期設定
                        ' loopEndCount is the last group index. For 3 groups it is 2, and steps 4
                        ' and 5 alternate until all three groups are sent.
                        loopEndCount = main.groupList.Count - 1
                        loopStartCount = 0
                        step_index = step_index + 1

                    Case 4  '起動する設定の分ループ　開始
                        ' loopStartCount indexes groupList from 0. The device-side group number
                        ' sent below is loopStartCount + 1, so it is 1-based.
                        binaryData = main.createGroupBinary(loopStartCount)

                        'コマンド準備
                        If main.connectType = 1 Then
                            main.fEtherReceived = False
                        End If
                        main.sendGroupData(loopStartCount + 1, main.groupList(loopStartCount).enableFixtureNum, binaryData)
                        ' The counter is advanced here, right after sending, so step 5 compares
                        ' the count already sent against loopEndCount. With 3 groups, after the
                        ' third send it is 3, which is greater than 2, and the loop moves on.
                        loopStartCount = loopStartCount + 1
                        main.startTimeoutTimer()

                        step_index = step_index + 1
                    Case 5  'グループデータが送信されているか否か
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))
                            If readData(1) = 0 Then
                                ' Going back one step resends the next group; moving forward
                                ' leaves the group loop. The same choice is made in the Ether
                                ' branch below once an *Lgs reply with status 1 arrives.
                                If loopStartCount > loopEndCount Then
                                    step_index = step_index + 1
                                Else
                                    step_index = step_index - 1
                                End If
                                sleepCount = 0
                            Else
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If

                        ElseIf main.connectType = 1 Then

                            'ETHERでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Lgs")) Then
                                        timeoutCheck = False
                                        If main.tcpReceiveData(4) = 1 Then
                                            If loopStartCount > loopEndCount Then
                                                step_index = step_index + 1
                                            Else
                                                step_index = step_index - 1
                                            End If
                                        End If
                                    End If
                                End If

                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            If (errorCheck = True Or main.fTcpTimeout = True) Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If

                    Case 6  'カラーオフセットデータ送信
                        ' The color offset data is sent with the setupCanvasObjects count, the
                        ' same count used by the patch step.
                        binaryData = main.createColorOffsetBinary()
                        ' コマンド準備
                        If main.connectType = 1 Then
                            main.fEtherReceived = False
                        End If
                        main.sendColorOffsetData(main.setupCanvasObjects.Count, binaryData)
                        main.startTimeoutTimer()
                        step_index = step_index + 1
                    Case 7  'カラーオフセットデータが送信されているか否か
                        If main.connectType = 0 Then

                            ' The read-transfer connection does not wait for an acknowledgement of
                            ' the color offset data and moves straight to the effect steps.
                            step_index = step_index + 1

                        ElseIf main.connectType = 1 Then

                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Los")) Then
                                        timeoutCheck = False
                                        If main.tcpReceiveData(4) = 1 Then
                                            step_index = step_index + 1
                                            errorCheck = False
                                        End If

                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            If (errorCheck = True Or main.fTcpTimeout = True) Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If

                        End If
                    Case 8  'chaseエフェクト有無
                        ' Without chase effects, +6 jumps from step 8 to step 14, skipping the
                        ' readiness check and all chase uploads.
                        If chaseEffectNum > 0 Then
                            'ある場合
                            chaseEffectCount = 0
                            step_index = step_index + 1
                        Else
                            'ない場合
                            step_index = step_index + 6
                        End If
                    ' Steps 9 and 10 confirm the controller is ready before the chase uploads. On
                    ' read transfer, step 9 does the polling and step 10 passes straight through;
                    ' on Ether, step 9 sends a status request and step 10 waits for the reply.
                    Case 9  'シミュレートスタート前にコントローラの準備が出来ているか否か
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))

                            If readData(1) = 0 Then
                                step_index = step_index + 1
                                sleepCount = 0
                            Else
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If
                            If (errorCheck = True) Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        ElseIf main.connectType = 1 Then

                            'ステータスを要求
                            main.sendEtherGetControllerStatus()

                            'タイムアウトを起動する
                            main.startTimeoutTimer()

                            ' The status request and the timeout timer are started in this step so
                            ' step 10 only has to watch for the *Lsr reply.
                            step_index = step_index + 1
                        End If

                    Case 10  'シミュレートスタート前にコントローラの準備が出来ているか否か
                        If main.connectType = 0 Then
                            step_index = step_index + 1
                        ElseIf main.connectType = 1 Then
                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Lsr")) Then
                                        timeoutCheck = False
                                        ' Here a status byte of 0 means ready, the opposite of the
                                        ' acknowledgement steps, which accept 1. Any other value
                                        ' sets errorCheck and ends the exchange below.
                                        If main.tcpReceiveData(4) = 0 Then
                                            errorCheck = False
                                            step_index = step_index + 1
                                        Else
                                            errorCheck = True
                                        End If

                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            ' On timeout sleepCount is incremented and, being at least 1
                            ' afterwards, leads to errorCheck, so a missed status reply fails the
                            ' start.
                            If (main.fTcpTimeout = True) Then
                                sleepCount = sleepCount + 1
                                If sleepCount < 1 Then
                                    step_index = step_index - 1
                                Else
                                    errorCheck = True
                                End If
                            End If

                            If (errorCheck = True) Then
                                errorCheck = True
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If

                        End If

                    Case 11
                        effectNumber = 0
                        ' Scans colorObjectList in order for effect type 6 and takes the
                        ' (chaseEffectCount + 1)th match. For example, with chaseEffectCount 1,
                        ' the first chase object is skipped and the second one's data is used.
                        For i = 0 To programTimeLine.colorObjectList.Count - 1
                            If Common.getEffectType(programTimeLine.colorObjectList(i)) = 6 Then
                                effectNumber = effectNumber + 1
                                If effectNumber > chaseEffectCount Then
                                    binaryData = programTimeLine.colorObjectList(i).chaseEffectData.toArray
                                    Exit For
                                End If
                            End If
                        Next

                        sendingBinarySize = 0
                        loopStartCount = 0

                        ' loopStartCount is reused here as the packet counter, and loopEndCount as
                        ' the packet total, for the current chase effect.
                        restSendBinarySize = binaryData.Length

                        '送信データ数計算（１度で送れるデータ/1パケットのサイズ）
                        loopEndCount = restSendBinarySize \ sendPacketMaxSize
                        ' This is integer ceiling division. For 2500 bytes with a packet size of
                        ' 1024: 2500 \ 1024 = 2, and 2 * 1024 = 2048 is less than 2500, so 3
                        ' packets are sent, of 1024, 1024 and 452 bytes.
                        If loopEndCount * sendPacketMaxSize < restSendBinarySize Then
                            loopEndCount = loopEndCount + 1
                        End If

                        step_index = step_index + 1

                    Case 12
                        'データを送る
                        currentDataNum = restSendBinarySize - sendingBinarySize
                        ' currentDataNum is whatever is left, capped at one packet;
                        ' sendingBinarySize is the offset of this chunk in binaryData.
                        If currentDataNum > sendPacketMaxSize Then
                            currentDataNum = sendPacketMaxSize
                        End If

                        loopStartCount = loopStartCount + 1
                        ' The packet number is 1-based, so it runs from 1 to loopEndCount. The
                        ' effect index, the byte offset and the chunk length let the receiver
                        ' place each chunk.
                        main.sendChaseEffectData(chaseEffectCount, binaryData, sendingBinarySize, currentDataNum, loopStartCount, loopEndCount)

                        sendingBinarySize = sendingBinarySize + currentDataNum
                        ' The effect counter moves forward only after the last packet of the
                        ' effect, so step 13 can tell whether every chase effect has been sent by
                        ' comparing it with chaseEffectNum.
                        If loopStartCount >= loopEndCount Then chaseEffectCount = chaseEffectCount + 1

                        '返りを待つ
                        main.startTimeoutTimer()

                        step_index = step_index + 1

                    Case 13
                        '返り：　エラーの場合　データを送ったところからリトライ   正常の場合次の処理へ
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            ' The 20 ms pause before each poll means the 200-poll limit in this
                            ' step allows at least about 4 seconds.
                            Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))


                            ' After a ready poll there are three cases. More packets remaining go
                            ' back one step to step 12; the last packet with more effects
                            ' remaining goes back two steps to step 11, which picks the next chase
                            ' object; the last packet of the last effect moves on to step 14.
                            If readData(1) = 0 Then
                                If loopStartCount >= loopEndCount Then
                                    If chaseEffectCount >= chaseEffectNum Then
                                        step_index = step_index + 1
                                    Else
                                        step_index = step_index - 2
                                    End If
                                Else
                                    step_index = step_index - 1
                                End If
                                errorCheck = False
                                sleepCount = 0
                            Else
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If

                        ElseIf main.connectType = 1 Then
                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                ' The chase acknowledgement has a five-character header, *Lccs, so
                                ' its status byte is at index 5 rather than 4, and both 1 and 2
                                ' are accepted.
                                If main.tcpReceiveData.Length >= 5 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 5)
                                    If (ethernetReceivedCommand.Equals("*Lccs")) Then
                                        timeoutCheck = False
                                        If main.tcpReceiveData(5) = 1 Or main.tcpReceiveData(5) = 2 Then
                                            If loopStartCount >= loopEndCount Then
                                                If chaseEffectCount >= chaseEffectNum Then
                                                    step_index = step_index + 1
                                                Else
                                                    step_index = step_index - 2
                                                End If
                                            Else
                                                step_index = step_index - 1
                                            End If
                                            ' fTcpTimeout is cleared on an accepted reply so that
                                            ' a timeout from the previous packet does not fail the
                                            ' next one.
                                            main.fTcpTimeout = False
                                            errorCheck = False
                                        End If

                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            ' A timeout here increments sleepCount, which is then at least 1, so
                            ' it sets errorCheck and the upload stops with the start-failure
                            ' message.
                            If main.fTcpTimeout = True Then
                                sleepCount = sleepCount + 1
                                If sleepCount < 1 Then
                                    step_index = step_index - 1
                                Else
                                    errorCheck = True
                                End If
                            End If

                            If errorCheck = True Then
                                errorCheck = True
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If

                    Case 14
                        'waveエフェクト有無
                        If version >= 260 Then
                            If waveEffectNum > 0 Then
                                'ある場合
                                chaseEffectCount = 0
                                step_index = step_index + 1
                            Else
                                'ない場合
                                step_index = step_index + 5
                            End If
                        Else
                            step_index = step_index + 10
                        End If

                    Case 15
                        'シミュレートスタート前にコントローラの準備が出来ているか否か
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))

                            If readData(1) = 0 Then
                                step_index = step_index + 1
                                sleepCount = 0
                            Else
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If

                        ElseIf main.connectType = 1 Then

                            'ステータスを要求
                            main.sendEtherGetControllerStatus()

                            'タイムアウトを起動する
                            main.startTimeoutTimer()

                            step_index = step_index + 1
                        End If
                    Case 16
                        'シミュレートスタート前にコントローラの準備が出来ているか否か
                        If main.connectType = 0 Then
                            step_index = step_index + 1
                        ElseIf main.connectType = 1 Then
                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Lsr")) Then
                                        timeoutCheck = False
                                        If main.tcpReceiveData(4) = 0 Then
                                            errorCheck = False
                                            step_index = step_index + 1
                                        Else
                                            errorCheck = True
                                        End If
                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            If (main.fTcpTimeout = True) Then
                                sleepCount = sleepCount + 1
                                If sleepCount < 1 Then
                                    step_index = step_index - 1
                                Else
                                    errorCheck = True
                                End If
                            End If

                            If (errorCheck = True) Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 17
                        effectNumber = 0
                        For i = 0 To programTimeLine.colorObjectList.Count - 1
                            If Common.getEffectType(programTimeLine.colorObjectList(i)) = 7 Then
                                effectNumber = effectNumber + 1
                                If effectNumber > chaseEffectCount Then
                                    ' Picks the (chaseEffectCount + 1)th effect of type 7 by the
                                    ' same scan as step 11. Wave data is sent whole, without the
                                    ' packet split used for chase data.
                                    binaryData = programTimeLine.colorObjectList(i).EffectData.toArray
                                    Exit For
                                End If
                            End If
                        Next
                        Thread.Sleep(10)

                        ' The parsed version is passed along with the data and the effect index.
                        main.sendSimulateWaveEffectData(binaryData, chaseEffectCount, version)

                        ' Incremented right after sending, so step 18's comparison with
                        ' waveEffectNum counts this effect as done.
                        chaseEffectCount = chaseEffectCount + 1
                        '返りを待つ
                        main.startTimeoutTimer()

                        step_index = step_index + 1

                    Case 18
                        '返り：　エラーの場合　データを送ったところからリトライ   正常の場合次の処理へ
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))


                            If readData(1) = 0 Then
                                If loopStartCount >= loopEndCount Then
                                    If chaseEffectCount >= waveEffectNum Then
                                        step_index = step_index + 1
                                    Else
                                        step_index = step_index - 1
                                    End If
                                Else
                                    step_index = step_index - 1
                                End If
                                errorCheck = False
                                sleepCount = 0
                            Else
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If

                        ElseIf main.connectType = 1 Then
                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 5 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Lsw")) Then
                                        timeoutCheck = False
                                        If main.tcpReceiveData(4) = 1 Or main.tcpReceiveData(4) = 2 Then
                                            ' Each accepted *Lsw reply returns to step 17 for the
                                            ' next wave effect until the count reaches
                                            ' waveEffectNum, then moves to step 19.
                                            If chaseEffectCount >= waveEffectNum Then
                                                step_index = step_index + 1
                                            Else
                                                step_index = step_index - 1
                                            End If
                                            main.fTcpTimeout = False
                                            errorCheck = False
                                        End If

                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            If main.fTcpTimeout = True Then
                                sleepCount = sleepCount + 1
                                If sleepCount < 1 Then
                                    step_index = step_index - 1
                                Else
                                    errorCheck = True
                                End If
                            End If

                            If errorCheck = True Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 19
                        'randomエフェクト有無
                        If randomEffectNum > 0 Then
                            'ある場合
                            chaseEffectCount = 0
                            ' chaseEffectCount is reset so it counts random effects from 0. With
                            ' no random effects, +5 jumps from step 19 to step 24.
                            step_index = step_index + 1
                        Else
                            'ない場合
                            step_index = step_index + 5
                        End If
                    Case 20
                        'シミュレートスタート前にコントローラの準備が出来ているか否か
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))

                            If readData(1) = 0 Then
                                step_index = step_index + 1
                                sleepCount = 0
                            Else
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If

                        ElseIf main.connectType = 1 Then

                            'ステータスを要求
                            main.sendEtherGetControllerStatus()

                            'タイムアウトを起動する
                            main.startTimeoutTimer()

                            step_index = step_index + 1
                        End If
                    Case 21
                        'シミュレートスタート前にコントローラの準備が出来ているか否か
                        If main.connectType = 0 Then
                            step_index = step_index + 1
                        ElseIf main.connectType = 1 Then
                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Lsr")) Then
                                        timeoutCheck = False
                                        If main.tcpReceiveData(4) = 0 Then
                                            errorCheck = False
                                            step_index = step_index + 1
                                        Else
                                            errorCheck = True
                                        End If
                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            If (main.fTcpTimeout = True) Then
                                sleepCount = sleepCount + 1
                                If sleepCount < 1 Then
                                    step_index = step_index - 1
                                Else
                                    errorCheck = True
                                End If
                            End If

                            If (errorCheck = True) Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 22
                        effectNumber = 0
                        For i = 0 To programTimeLine.colorObjectList.Count - 1
                            ' Effect type 8 objects are picked one per pass by the same counting
                            ' scan, and each is sent whole.
                            If Common.getEffectType(programTimeLine.colorObjectList(i)) = 8 Then
                                effectNumber = effectNumber + 1
                                If effectNumber > chaseEffectCount Then
                                    binaryData = programTimeLine.colorObjectList(i).EffectData.toArray
                                    Exit For
                                End If
                            End If
                        Next
                        Thread.Sleep(10)

                        ' Unlike the wave send, this call is not given the version.
                        main.sendSimulateRandomEffectData(binaryData, chaseEffectCount)

                        chaseEffectCount = chaseEffectCount + 1
                        '返りを待つ
                        main.startTimeoutTimer()

                        step_index = step_index + 1

                    Case 23
                        '返り：　エラーの場合　データを送ったところからリトライ   正常の場合次の処理へ
                        If main.connectType = 0 Then

                            ReDim readData(5)
                            Thread.Sleep(20)
                            main.sendReadTransfer(readData, 1, 0, 0, CType(readData.Length, UInt16))


                            If readData(1) = 0 Then
                                If loopStartCount >= loopEndCount Then
                                    If chaseEffectCount >= randomEffectNum Then
                                        step_index = step_index + 1
                                    Else
                                        step_index = step_index - 1
                                    End If
                                Else
                                    step_index = step_index - 1
                                End If
                                errorCheck = False
                                sleepCount = 0
                            Else
                                sleepCount = sleepCount + 1
                                If (sleepCount > 200) Then
                                    errorCheck = True
                                    ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                    fSimulateStartNoError = False
                                    Exit Do
                                End If
                            End If

                        ElseIf main.connectType = 1 Then
                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 5 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Lsm")) Then
                                        timeoutCheck = False
                                        If main.tcpReceiveData(4) = 1 Or main.tcpReceiveData(4) = 2 Then
                                            ' An *Lsm reply with status 1 or 2 goes back to step
                                            ' 22 until randomEffectNum effects have been sent,
                                            ' then moves to the start parameter in step 24.
                                            If chaseEffectCount >= randomEffectNum Then
                                                step_index = step_index + 1
                                            Else
                                                step_index = step_index - 1
                                            End If
                                            main.fTcpTimeout = False
                                            errorCheck = False
                                        End If

                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            If main.fTcpTimeout = True Then
                                sleepCount = sleepCount + 1
                                If sleepCount < 1 Then
                                    step_index = step_index - 1
                                Else
                                    errorCheck = True
                                End If
                            End If

                            If errorCheck = True Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If


                    Case 24 'シミュレートスタートパラメータ送信
                        ' Cleared before sending so that step 25 reacts only to the reply to this
                        ' start parameter.
                        If main.connectType = 1 Then
                            main.fEtherReceived = False
                        End If

                        ' fSimulateRestart selects mode 2 instead of 0, and the group count is
                        ' sent with it.
                        If fSimulateRestart Then
                            main.sendSimulateParameter(main.groupList.Count, 2)
                        Else
                            main.sendSimulateParameter(main.groupList.Count, 0)
                        End If
                        main.startTimeoutTimer()
                        step_index = step_index + 1

                    Case 25 'シミュレートスタートパラメータが送信されているか否か
                        ' For read transfer, success is reached right after sending the start
                        ' parameter, because no reply is checked.
                        If main.connectType = 0 Then

                            ' 応答確認不要のため終了
                            Exit Do

                        ElseIf main.connectType = 1 Then

                            'EtherInterfaceでデータ受信した場合
                            main.updateEtherReceiveData()

                            If main.fEtherReceived = True Then
                                timeoutCheck = True
                                If main.tcpReceiveData.Length >= 4 Then
                                    ethernetReceivedCommand = Encoding.ASCII.GetString(main.tcpReceiveData, 0, 4)
                                    If (ethernetReceivedCommand.Equals("*Lsa")) Then
                                        timeoutCheck = False
                                        ' An *Lsa reply with status 1 is the only way the Ether
                                        ' path ends in success; fSimulateStartNoError stays True
                                        ' from the top of the method.
                                        If main.tcpReceiveData(4) = 1 Then
                                            errorCheck = False
                                            Exit Do
                                        End If
                                    End If
                                End If
                                If timeoutCheck = True Then
                                    main.startTimeoutTimer()
                                End If
                                main.fEtherReceived = False
                            ElseIf main.fConnectEther = False Then
                                errorCheck = True
                            End If

                            If (errorCheck = True Or main.fTcpTimeout = True) Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If

                        End If
                End Select

                'デバイスのチェック
                If main.fConnectEther = False And main.myDeviceDetected = False Then
                    ' Checked after every step, so losing both the Ether connection and the
                    ' detected device aborts the exchange at whatever step it is on.
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    fSimulateStartNoError = False
                    Exit Do
                End If
            Catch ex As Exception
                ' Any exception, such as a failed version parse or a reply too short for its
                ' status index, ends the exchange as a generic start failure rather than leaving
                ' the worker thread.
                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                fSimulateStartNoError = False
                Exit Do
            End Try
        Loop

        ' The Play and FastPlay images are reset here as soon as the loop ends;
        ' closeCommunicationWindow later repeats this reset and also re-enables the buttons and
        ' stops the timer.
        If fSimulateStartNoError = False Then
            ' ボタンを戻す
            simulationControlPanel.changePlayButtonImage(0)
            simulationControlPanel.changeFastPlayButtonImage(0)
        End If

    End Sub

    ''' <summary>
    ''' BackgroundWorker raises RunWorkerCompleted on the thread that started it, where that thread
    ''' has a synchronization context, which lets closeCommunicationWindow change form controls
    ''' directly. It runs whether the exchange succeeded or failed.
    ''' </summary>
    Private Sub backgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backgroundWorker.RunWorkerCompleted
        'ダイアログを消す
        closeCommunicationWindow()
    End Sub

    '------------------------------------------------------------------------------------
    'プログラムタイムラインコントロールのサイズ、位置合わせ
    '------------------------------------------------------------------------------------
    Public Sub updateContaintsLocation()
        ' 無ければスルー
        If main Is Nothing Then Return

        ' The dock point is the graph area's top-left corner in this form's coordinates: the
        ' timeline's location plus the graph panel's offset inside it.
        Dim dockPosition As Point

        ' ドッキングポイント設定
        dockPosition = New Point(programTimeLine.Location.X, programTimeLine.Location.Y)

        ' 新しいドッキングポイントを計算してセットする
        dockPosition.X = dockPosition.X + programTimeLine.graphAreaPanel.Location.X
        ' The button positions below scale their pixel gaps by main's window magnification
        ' factors, so the layout follows the current window scale.
        dockPosition.Y = dockPosition.Y + programTimeLine.graphAreaPanel.Location.Y

        ' つまみボタンの上部にボタン設置
        rightTimeMoveButton.Location = New Point(rightTimeMoveButton.Location.X, dockPosition.Y - (rightTimeMoveButton.Height + 2 * main.windowHeightMag))
        ' The right button keeps its X and sits 2 scaled pixels above the graph area. The left
        ' button is placed 33 scaled pixels to the left of the right one at the same height.
        leftTimeMoveButton.Location = New Point(rightTimeMoveButton.Location.X - 33 * main.windowWidthMag, dockPosition.Y - (leftTimeMoveButton.Height + 2 * main.windowHeightMag))

        ' Centers the panel over the graph area. For example, a 400x200 graph area and a 100x50
        ' panel give an offset of (150, 75) from the dock point.
        simulationControlPanel.Location = New Point(dockPosition.X + (programTimeLine.graphAreaPanel.Width / 2 - simulationControlPanel.Width / 2), dockPosition.Y + (programTimeLine.graphAreaPanel.Height / 2 - simulationControlPanel.Height / 2))
    End Sub

#End Region

#Region "Design Plan"
    ''----------------------------------------------------------------------
    '' 終了
    ''----------------------------------------------------------------------
    Private Sub editEndButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles editEndButton.Click

        'プログラム編集画面表示
        Me.Close()

    End Sub

    Public Sub updateIndexOfTimeLineList()
    End Sub

    ''----------------------------------------------------------------------
    '' キャンセル
    ''----------------------------------------------------------------------
    Private Sub editCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles editCancelButton.Click

        ' Working variables for rebuilding the object and loop lists from the backups taken when
        ' the form opened.
        Dim ColorLoopTemp As New List(Of Integer)
        Dim bufcolorObject As Object
        Dim loopindex As Integer

        ' キャンセルダイアログ表示
        If Common.showOkCancelDialog("", "編集した内容をキャンセルします。宜しいですか？") = DialogResult.OK Then

            ' The cancel is marked before anything is restored, so fCancel is already True while
            ' this branch clears, rebuilds and closes.
            fCancel = True

            ' 選択解除
            programTimeLine.clearSelectInfo()

            ' オブジェクトリスト空化
            programTimeLine.colorObjectList.Clear()

            ' オブジェクトへのポインタは一つしかないので再生成
            For loopindex = 0 To programTimeLineColorObjectBackUp.Count - 1

                bufcolorObject = Nothing
                ' Each backed-up object is copied through its type's copy constructor, chosen by
                ' effect type. An effect type with no case here, such as 4, leaves bufcolorObject
                ' Nothing and that object is left out of the restored list.
                Select Case Common.getEffectType(programTimeLineColorObjectBackUp(loopindex))

                    Case 0  'シンプルカラーエフェクト
                        bufcolorObject = New SimpleColorEffect(CType(programTimeLineColorObjectBackUp(loopindex), SimpleColorEffect))
                    Case 1  'ランダムフラッシュエフェクト
                        bufcolorObject = New RandomFlashEffect(CType(programTimeLineColorObjectBackUp(loopindex), RandomFlashEffect))
                    Case 2  'カラーフラッシュエフェクト
                        bufcolorObject = New ColorFlashEffect(CType(programTimeLineColorObjectBackUp(loopindex), ColorFlashEffect))
                    Case 3  'ユーザーシンプルカラーエフェクト
                        bufcolorObject = New UserSimpleColorEffect(CType(programTimeLineColorObjectBackUp(loopindex), UserSimpleColorEffect))
                    Case 5  'レインボーエフェクト
                        bufcolorObject = New RainbowEffect(CType(programTimeLineColorObjectBackUp(loopindex), RainbowEffect))
                    Case 6
                        bufcolorObject = New ChaseEffect(CType(programTimeLineColorObjectBackUp(loopindex), ChaseEffect))
                    Case 7  'waveエフェクト
                        bufcolorObject = New WaveEffect(CType(programTimeLineColorObjectBackUp(loopindex), WaveEffect))
                    Case 8  'ランダムエフェクト
                        bufcolorObject = New RandomEffect(CType(programTimeLineColorObjectBackUp(loopindex), RandomEffect))

                End Select
                If bufcolorObject IsNot Nothing Then
                    programTimeLine.colorObjectList.Add(bufcolorObject)

                End If
            Next

            'colorLoopリストバックアップ
            'リスト全消去
            programTimeLine.colorLoopList.Clear()
            'オブジェクト生成
            For loopindex = 0 To colorLoopListBackup.Count - 1
                ' A fresh inner list is built for each loop, so the restored loops do not share
                ' list instances with colorLoopListBackup.
                ColorLoopTemp = New List(Of Integer)
                For loopObject = 0 To colorLoopListBackup.Item(loopindex).Count - 1
                    ColorLoopTemp.Add(colorLoopListBackup.Item(loopindex).Item(loopObject))
                Next
                ' Empty loop entries from the backup are dropped, so the restored list may have
                ' fewer entries than the backup.
                If ColorLoopTemp.Count > 0 Then
                    programTimeLine.colorLoopList.Add(ColorLoopTemp)
                End If
            Next
            ' Runs only after both the object list and the loop list are restored, so it sees the
            ' restored state; the form is closed afterward.
            updateUserEffectParameter(True)

            Me.Close()

        End If

    End Sub

#End Region

    Public Sub runUndo()
        Dim buf As UnRedoObject
        Dim index As Integer

        ' Takes the newest entry, so undo works last in, first out. undoList must hold at least
        ' one entry, because with none the index is -1.
        buf = undoList(undoList.Count - 1)
        index = undoList.Count - 1
        Dim redoObject As UnRedoObject = Nothing
        ' fRunUnRedo stays True while the handler runs, and selection and property display are
        ' cleared first so no stale selection points at objects the handler replaces.
        fRunUnRedo = True
        programTimeLine.clearSelectInfo()
        clearObjectProperty()

        ' Dispatches on controlType to the matching handler. A type with no case, such as 13,
        ' leaves redoObject Nothing, so the entry is still removed but nothing is added to the
        ' redo list.
        Select Case buf.controlType
            Case 0
                redoObject = runChangeCircleTimeUnRedoCommand(buf)
            Case 1
                redoObject = runProgramSetObjectUnRedoCommand(buf)
            Case 2
                redoObject = runProgramRemoveObjectUnRedoCommand(buf)
            Case 3
                redoObject = runProgramChangePropertyUnRedoCommand(buf)
            Case 4
                redoObject = runProgramChangePropertyUserColorUnRedoCommand(buf)
            Case 5
                redoObject = runProgramMouseCtrlUnRedoCommand(buf)
            Case 6
                redoObject = runAddLoopUnRedoCommand(buf)
            Case 7
                redoObject = runRemoveLoopUnRedoCommand(buf)
            Case 8
                redoObject = runAddUserColorBaseUnRedoCommand(buf)
            Case 9
                redoObject = runUnAddUserColorBaseUnRedoCommand(buf, True)
            Case 10
                redoObject = runRemoveUserColorBaseUnRedoCommand(buf)
            Case 11
                redoObject = runUnRemoveUserColorBaseUnRedoCommand(buf)
            Case 12
                redoObject = runChangeUserColorBaseUnRedoCommand(buf)
            Case 14
                redoObject = runChangeUserColorBasePropertyUnRedoCommand(buf)
        End Select
        ' The removal index was recorded before dispatch, so it is the same entry that was read
        ' even if a handler changes undoList.
        undoList.RemoveAt(index)
        ' Only handlers that return an object produce a redo entry; each one is appended so the
        ' newest redo is last.
        If redoObject IsNot Nothing Then
            redoList.Add(redoObject)
        End If
        fRunUnRedo = False
    End Sub
End Class
