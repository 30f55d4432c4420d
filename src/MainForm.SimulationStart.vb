' Starts a simulation on a controller over USB or LAN by stepping through a numbered state machine
' in the background worker. The steps run in this order: version check, patch table, groups, color
' offsets, chase, wave and random effect data, and finally the simulate parameters. Each send step
' is followed by a wait step that either polls USB byte 1 for 0 or waits for a LAN reply with a
' fixed ASCII header and a status byte; the wait then moves forward, steps back or ends the loop.
' The byte builders at the end produce the patch, group and color offset payloads that the send
' steps pass on. openCommunicationWindow clears ConnectErrorMessage and locks the form; when the
' worker completes, closeCommunicationWindow unlocks it and reads fSimulateStartNoError,
' ConnectErrorMessage and cmnMode, all written during the run, to report the outcome.
Option Strict Off

Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports System.Threading
Imports System.ComponentModel
Imports System.Net.Sockets

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the worker thread. status picks the current step, and each pass of the Do loop runs
    ''' one step. Only Exit Do leaves the loop, so every wait step must advance status, step it
    ''' back, or exit. The outcome leaves through the fields fSimulateStartNoError and
    ''' ConnectErrorMessage, not through e.Result. Steps: 0 version and readiness, 1–2 patch, 3–5
    ''' groups, 6–7 color offsets, 8–13 chase, 14–18 wave, 19–23 random, 24–25 parameters.
    ''' </summary>
    Private Sub backgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles backgroundWorker.DoWork
        ' シミュレート開始処理
        Dim status As Integer = 0
        Dim cmdList As New List(Of Byte)
        Dim returnStr As String = ""
        Dim isError As Boolean = False
        ' fNextStep marks a received reply that was not the expected one, so the wait restarts its
        ' timeout instead of moving on.
        Dim fNextStep As Boolean = False
        ' retryCnt counts busy USB reads within a wait step (limit 200, reset on each ready read)
        ' and LAN timeouts in steps 10 and later.
        Dim retryCnt As Integer = 0
        ' patchBinary is reused for every payload: patch, group, color offset and each effect's
        ' data.
        Dim patchBinary() As Byte
        ' loopCnt counts the effects already sent within the current chase, wave or random
        ' section; it is reset to 0 at steps 8, 14 and 19.
        Dim loopCnt As Integer
        Dim groupLengthLimit As Integer
        ' groupNum and groupIndex serve two sections: group sending in steps 3–5 (last index and
        ' next index) and chase chunking in steps 11–13 (chunk count and 1-based chunk number).
        Dim groupNum As Integer
        Dim groupIndex As Integer
        Dim strArray() As String
        Dim lediocVersionNum As Integer
        Dim progIndex, progCnt As Integer
        Dim effNum As Integer
        Dim dataIndex, totalDataLength As Integer
        Dim dataSendSize As Integer

        ' Chunk size for chase effect data in steps 11–13: 300 bytes when fConnectEther is set,
        ' 1400 otherwise.
        groupLengthLimit = If(fConnectEther, 300, 1400)
        lediocVersionNum = 0
        ' Starts as success; every failure path clears it, and closeCommunicationWindow reads it
        ' to choose between starting the simulation and restoring the play buttons.
        fSimulateStartNoError = True
        Do
            Try
                Select Case status
                    Case 0
                        farmVersion = connectLediocVersionStr

                        ' The first three dot-separated parts of the version string are joined and
                        ' parsed, so "2.6.0" becomes 260. This number gates the wave and random
                        ' steps (260 or above) and is passed to sendSimulateWaveEffectData. A
                        ' string with fewer than three parts throws and lands in the Catch.
                        strArray = farmVersion.Split(".")
                        lediocVersionNum = Integer.Parse(strArray(0) + strArray(1) + strArray(2))

                        ' ConnectErrorMessage is not set on this path, because
                        ' checkPossibleRunSimulate has already shown its own dialog.
                        If Not checkPossibleRunSimulate(lediocVersionNum) Then
                            isError = True
                            fSimulateStartNoError = False
                            Exit Do
                        End If

                        ' Over USB, a single control read must report byte 1 = 0 before anything
                        ' is sent; any other value ends the run at once with the not-ready
                        ' message. LAN skips this check.
                        If connectType = CONNECT_TYPE.USB Then
                            'simulateRequest
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                status += 1
                            Else
                                ConnectErrorMessage = "機器側がシミュレート動作の準備が出来ていません。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            status += 1
                        End If
                    Case 1
                        ' The patch payload is four bytes per setup object (see createPatchBinary)
                        ' and is sent together with setupCanvasObjects.Count.
                        patchBinary = createPatchBinary()
                        If connectType = CONNECT_TYPE.LAN Then
                            ' Clearing fEtherReceived before sending means step 2 reacts only to a
                            ' flag raised after this point.
                            fEtherReceived = False
                        End If
                        ' A 10 ms pause comes before each send in steps 1, 4, 6, 12, 17 and 22.
                        Threading.Thread.Sleep(10)
                        sendAddressPatchData(setupCanvasObjects.Count, patchBinary)
                        ' The timeout timer is restarted after each send so that the following LAN
                        ' wait step can end on fTcpTimeout.
                        startTimeoutTimer()
                        status += 1
                    Case 2
                        ' Over USB this step repeats until byte 1 reads 0, for up to 200 not-ready
                        ' reads, or until the connection check below sees the device is gone.
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                status += 1
                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            ' LAN wait in steps 2, 5, 7 and 25: a reply with a different header
                            ' leaves fNextStep True and restarts the timer to keep waiting. A
                            ' matching header with the success byte advances. A matching header
                            ' with any other byte keeps waiting without restarting the timer, so
                            ' the wait ends on fTcpTimeout. With no reply, a dropped fConnectEther
                            ' is an error.
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 4 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If returnStr.Equals("*Las") Then
                                        fNextStep = False
                                        ' Example: "*Las" followed by byte 1 moves to step 3;
                                        ' "*Las" followed by 0 waits until the timeout ends the
                                        ' run.
                                        If tcpReceiveData(4) = 1 Then
                                            'success
                                            status += 1
                                            isError = False
                                        End If
                                    End If
                                End If
                                ' Any reply other than the expected one restarts the timeout, so
                                ' unrelated traffic extends the wait.
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            ' Unlike steps 10 and later, a timeout here fails at once, with no
                            ' retry count involved.
                            If isError Or fTcpTimeout Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 3
                        ' groupNum holds the last group index, not the count. With 3 groups it is
                        ' 2, and step 5 leaves the group loop once groupIndex reaches 3.
                        groupNum = groupList.Count - 1
                        groupIndex = 0
                        status += 1
                    Case 4
                        ' createGroupBinary must run before the sendGroupData call because it
                        ' recomputes enableFixtureNum, which that call reads. Group numbers on the
                        ' wire are 1-based (groupIndex + 1). groupIndex is advanced right after
                        ' sending so step 5 can tell whether any group remains.
                        patchBinary = createGroupBinary(groupIndex)
                        ' Unlike steps 1 and 6, the flag is cleared for USB too; the USB branch of
                        ' step 5 does not read it.
                        fEtherReceived = False
                        Threading.Thread.Sleep(10)
                        sendGroupData(groupIndex + 1, groupList(groupIndex).enableFixtureNum, patchBinary)
                        groupIndex += 1
                        startTimeoutTimer()
                        status += 1
                    Case 5
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)
                            ' After each acknowledged group the step goes back to 4 for the next
                            ' one, or on to 6 after the last. A busy controller is polled again,
                            ' up to 200 times, and the counter resets on each ready read.
                            If readData(1) = 0 Then
                                If groupIndex > groupNum Then
                                    status += 1
                                Else
                                    status -= 1
                                End If
                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 4 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' "*Lgs" with byte 4 = 1 is the group acknowledgement. The
                                    ' same back-to-4 or on-to-6 choice as the USB branch follows.
                                    If returnStr.Equals("*Lgs") Then
                                        fNextStep = False
                                        If tcpReceiveData(4) = 1 Then
                                            'success
                                            If groupIndex > groupNum Then
                                                status += 1
                                            Else
                                                status -= 1
                                            End If
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If isError Or fTcpTimeout Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 6
                        ' One color entry per setup object in setupCanvasObjects order, the same
                        ' order as the patch payload.
                        patchBinary = createColorOffsetBinary()
                        If connectType = CONNECT_TYPE.LAN Then
                            fEtherReceived = False
                        End If
                        Threading.Thread.Sleep(10)
                        sendColorOffsetData(setupCanvasObjects.Count, patchBinary)
                        startTimeoutTimer()
                        status += 1
                    Case 7
                        ' USB reads no acknowledgement for color offsets and goes straight on.
                        If connectType = CONNECT_TYPE.USB Then
                            status += 1
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 4 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' "*Los" with byte 4 = 1 acknowledges the color offsets.
                                    If returnStr.Equals("*Los") Then
                                        fNextStep = False
                                        If tcpReceiveData(4) = 1 Then
                                            'success
                                            status += 1
                                            isError = False
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If isError Or fTcpTimeout Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 8
                        ' With no chase effects, adding 6 skips steps 9–13 and lands on step 14.
                        If chaseEffectNum > 0 Then
                            loopCnt = 0
                            status += 1
                        Else
                            status += 6
                        End If
                    Case 9
                        ' Before effect data, USB polls until byte 1 reads 0 (up to 200 busy
                        ' reads). LAN instead sends a status request, and step 10 waits for its
                        ' "*Lsr" reply.
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                status += 1
                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            sendEtherGetControllerStatus()
                            startTimeoutTimer()
                            status += 1
                        End If
                    Case 10
                        'check ready ok
                        If connectType = CONNECT_TYPE.USB Then
                            status += 1
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 4 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If returnStr.Equals("*Lsr") Then
                                        fNextStep = False
                                        ' Here byte 4 = 0 means ready, the opposite of the 1 used
                                        ' by the send acknowledgements; any other value fails the
                                        ' start.
                                        If tcpReceiveData(4) = 0 Then
                                            'success
                                            isError = False
                                            status += 1
                                        Else
                                            'fail
                                            isError = True
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            ' retryCnt is reset only on USB paths, so on LAN it starts at 0. The
                            ' first timeout makes it 1 and sets isError rather than going back to
                            ' step 9.
                            If fTcpTimeout Then
                                retryCnt += 1
                                If retryCnt < 1 Then
                                    status -= 1
                                Else
                                    isError = True
                                End If
                            End If
                            ' The timeout is handled separately above, so isError alone decides
                            ' the exit here.
                            If isError Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 11
                        effNum = 0
                        ' Picks the (loopCnt + 1)-th chase object, counting across every
                        ' timeline's colorObjectList in order; both loops exit once effNum passes
                        ' loopCnt. Example: with loopCnt = 1 and chase objects at timeline 0 item
                        ' 3 and timeline 2 item 0, the second object's chaseEffectData is taken.
                        For progIndex = 0 To groupProgramTimeLineList.Count - 1
                            For progCnt = 0 To groupProgramTimeLineList(progIndex).colorObjectList.Count - 1
                                If getEffectType(groupProgramTimeLineList(progIndex).colorObjectList(progCnt)) = EFFECT_TYPE.CHASE Then
                                    effNum += 1
                                    If effNum > loopCnt Then
                                        patchBinary = (groupProgramTimeLineList(progIndex).colorObjectList(progCnt).chaseEffectData).toArray()
                                        Exit For
                                    End If
                                End If
                            Next
                            If effNum > loopCnt Then
                                Exit For
                            End If
                        Next
                        dataIndex = 0
                        groupIndex = 0
                        totalDataLength = patchBinary.Length
                        ' The chunk count is a ceiling division. Example: 700 bytes with a
                        ' 300-byte limit gives 700 \ 300 = 2; since 600 < 700 it becomes 3 chunks
                        ' of 300, 300 and 100.
                        groupNum = totalDataLength \ groupLengthLimit
                        If groupNum * groupLengthLimit < totalDataLength Then
                            groupNum += 1
                        End If
                        status += 1
                    Case 12
                        ' Each chunk is the rest of the data capped at groupLengthLimit.
                        ' groupIndex becomes the 1-based chunk number, sent with the total
                        ' groupNum, and dataIndex then moves to the next unsent byte.
                        dataSendSize = totalDataLength - dataIndex
                        If dataSendSize > groupLengthLimit Then
                            dataSendSize = groupLengthLimit
                        End If

                        groupIndex += 1

                        Threading.Thread.Sleep(10)
                        sendChaseEffectData(loopCnt, patchBinary, dataIndex, dataSendSize, groupIndex, groupNum)

                        dataIndex += dataSendSize
                        ' An effect counts as done only when its last chunk has gone out; step 13
                        ' compares this count with chaseEffectNum.
                        If groupIndex >= groupNum Then loopCnt += 1

                        startTimeoutTimer()
                        status += 1
                    Case 13
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            System.Threading.Thread.Sleep(20)
                            sendReadTransfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                ' On acknowledgement, more chunks go back to 12, and a finished
                                ' effect with more left goes back two steps to 11 to pick the next
                                ' one. After the last effect the step moves to 14. Example with 2
                                ' effects of 3 chunks each: 11, 12, 13, 12, 13, 12, 13, 11, then
                                ' the same again, then 14.
                                If groupIndex >= groupNum Then
                                    If loopCnt >= chaseEffectNum Then
                                        status += 1
                                    Else
                                        status -= 2
                                    End If
                                Else
                                    status -= 1
                                End If
                                isError = False

                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 5 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' The chase acknowledgement uses the five-byte header "*Lccs",
                                    ' so its status is byte 5, and both 1 and 2 count as accepted.
                                    If returnStr.Equals("*Lccs") Then
                                        fNextStep = False
                                        If tcpReceiveData(5) = 1 Or tcpReceiveData(5) = 2 Then
                                            If groupIndex >= groupNum Then
                                                If loopCnt >= chaseEffectNum Then
                                                    status += 1
                                                Else
                                                    status -= 2
                                                End If
                                            Else
                                                status -= 1
                                            End If
                                            fTcpTimeout = False
                                            isError = False
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If fTcpTimeout Then
                                retryCnt += 1
                                If retryCnt < 1 Then
                                    status -= 1
                                Else
                                    isError = True
                                End If
                            End If
                            If isError Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 14
                        ' Wave and random data are sent only to controllers at version 260 or
                        ' above; older ones jump by 10 straight to step 24. With no wave effects,
                        ' adding 5 reaches the random section at 19.
                        If lediocVersionNum >= 260 Then
                            If waveEffectNum > 0 Then
                                loopCnt = 0
                                status += 1
                            Else
                                status += 5
                            End If
                        Else
                            status += 10
                        End If
                    Case 15
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                status += 1
                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            sendEtherGetControllerStatus()
                            startTimeoutTimer()
                            status += 1
                        End If
                    Case 16
                        'check ready ok
                        If connectType = CONNECT_TYPE.USB Then
                            status += 1
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 4 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If returnStr.Equals("*Lsr") Then
                                        fNextStep = False
                                        If tcpReceiveData(4) = 0 Then
                                            'success
                                            isError = False
                                            status += 1
                                        Else
                                            'fail
                                            isError = True
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If fTcpTimeout Then
                                retryCnt += 1
                                If retryCnt < 1 Then
                                    status -= 1
                                Else
                                    isError = True
                                End If
                            End If
                            If isError Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 17
                        effNum = 0
                        For progIndex = 0 To groupProgramTimeLineList.Count - 1
                            For progCnt = 0 To groupProgramTimeLineList(progIndex).colorObjectList.Count - 1
                                ' Same selection as step 11, but for WAVE objects and their
                                ' EffectData. The whole payload goes out in one call with no
                                ' chunking, and loopCnt advances at once.
                                If getEffectType(groupProgramTimeLineList(progIndex).colorObjectList(progCnt)) = EFFECT_TYPE.WAVE Then
                                    effNum += 1
                                    If effNum > loopCnt Then
                                        patchBinary = (groupProgramTimeLineList(progIndex).colorObjectList(progCnt).EffectData).toArray()
                                        Exit For
                                    End If
                                End If
                            Next
                            If effNum > loopCnt Then
                                Exit For
                            End If
                        Next
                        Thread.Sleep(10)
                        sendSimulateWaveEffectData(patchBinary, loopCnt, lediocVersionNum)
                        loopCnt += 1
                        startTimeoutTimer()
                        status += 1
                    Case 18
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            System.Threading.Thread.Sleep(20)
                            sendReadTransfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                If groupIndex >= groupNum Then
                                    If loopCnt >= waveEffectNum Then
                                        status += 1
                                    Else
                                        status -= 1
                                    End If
                                Else
                                    status -= 1
                                End If
                                isError = False
                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 5 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If returnStr.Equals("*Lsw") Then
                                        fNextStep = False
                                        If tcpReceiveData(4) = 1 Or tcpReceiveData(4) = 2 Then
                                            ' Goes back to 17 for the next wave effect until
                                            ' loopCnt reaches waveEffectNum, then on to 19. "*Lsw"
                                            ' with byte 4 of 1 or 2 is accepted.
                                            If loopCnt >= waveEffectNum Then
                                                status += 1
                                            Else
                                                status -= 1
                                            End If
                                            fTcpTimeout = False
                                            isError = False
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If fTcpTimeout Then
                                retryCnt += 1
                                If retryCnt < 1 Then
                                    status -= 1
                                Else
                                    isError = True
                                End If
                            End If
                            If isError Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 19
                        ' With no random effects, adding 5 goes straight to the parameter step 24.
                        If randomEffectNum > 0 Then
                            loopCnt = 0
                            status += 1
                        Else
                            status += 5
                        End If
                    Case 20
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                status += 1
                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            sendEtherGetControllerStatus()
                            startTimeoutTimer()
                            status += 1
                        End If
                    Case 21
                        'check ready ok
                        If connectType = CONNECT_TYPE.USB Then
                            status += 1
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 4 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If returnStr.Equals("*Lsr") Then
                                        fNextStep = False
                                        If tcpReceiveData(4) = 0 Then
                                            'success
                                            isError = False
                                            status += 1
                                        Else
                                            'fail
                                            isError = True
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If fTcpTimeout Then
                                retryCnt += 1
                                If retryCnt < 1 Then
                                    status -= 1
                                Else
                                    isError = True
                                End If
                            End If
                            If isError Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 22
                        effNum = 0
                        For progIndex = 0 To groupProgramTimeLineList.Count - 1
                            For progCnt = 0 To groupProgramTimeLineList(progIndex).colorObjectList.Count - 1
                                ' Same selection as steps 11 and 17, for RANDOM objects. The data
                                ' is sent whole, without the version number.
                                If getEffectType(groupProgramTimeLineList(progIndex).colorObjectList(progCnt)) = EFFECT_TYPE.RANDOM Then
                                    effNum += 1
                                    If effNum > loopCnt Then
                                        patchBinary = (groupProgramTimeLineList(progIndex).colorObjectList(progCnt).EffectData).toArray()
                                        Exit For
                                    End If
                                End If
                            Next
                            If effNum > loopCnt Then
                                Exit For
                            End If
                        Next
                        Thread.Sleep(10)
                        sendSimulateRandomEffectData(patchBinary, loopCnt)
                        loopCnt += 1
                        startTimeoutTimer()
                        status += 1
                    Case 23
                        If connectType = CONNECT_TYPE.USB Then
                            ReDim readData(5)
                            System.Threading.Thread.Sleep(20)
                            sendReadTransfer(readData, 1, 0, 0, readData.Length)
                            If readData(1) = 0 Then
                                If groupIndex >= groupNum Then
                                    If loopCnt >= randomEffectNum Then
                                        status += 1
                                    Else
                                        status -= 1
                                    End If
                                Else
                                    status -= 1
                                End If
                                isError = False
                                retryCnt = 0
                            Else
                                retryCnt += 1
                                If retryCnt > 200 Then
                                    isError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 5 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If returnStr.Equals("*Lsm") Then
                                        fNextStep = False
                                        If tcpReceiveData(4) = 1 Or tcpReceiveData(4) = 2 Then
                                            ' Goes back to 22 until every random effect is sent,
                                            ' then on to 24. "*Lsm" with byte 4 of 1 or 2 is
                                            ' accepted.
                                            If loopCnt >= randomEffectNum Then
                                                status += 1
                                            Else
                                                status -= 1
                                            End If
                                            fTcpTimeout = False
                                            isError = False
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If fTcpTimeout Then
                                retryCnt += 1
                                If retryCnt < 1 Then
                                    status -= 1
                                Else
                                    isError = True
                                End If
                            End If
                            If isError Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                    Case 24
                        If connectType = CONNECT_TYPE.LAN Then
                            fEtherReceived = False
                        End If
                        ' The group count and a mode value go last: the mode is 2 when
                        ' fSimulateRestart is set, 0 otherwise.
                        sendSimulateParameter(groupList.Count, If(fSimulateRestart, 2, 0))
                        startTimeoutTimer()
                        status += 1
                    Case 25
                        '状態遷移が無ければシミュレート開始処理完了
                        If connectType = CONNECT_TYPE.USB Then
                            Exit Do
                        ElseIf connectType = CONNECT_TYPE.LAN Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fNextStep = True
                                If tcpReceiveData.Length >= 4 Then
                                    returnStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If returnStr.Equals("*Lsa") Then
                                        fNextStep = False
                                        If tcpReceiveData(4) = 1 Then
                                            'success
                                            isError = False
                                            ConnectErrorMessage = ""
                                            Exit Do
                                        End If
                                    End If
                                End If
                                If fNextStep Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    isError = True
                                End If
                            End If
                            If isError Or fTcpTimeout Then
                                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                                fSimulateStartNoError = False
                                Exit Do
                            End If
                        End If
                End Select
                ' Checked after every step, so the check also runs during waits. When neither the
                ' LAN link nor the USB device is present, the run ends with the disconnect
                ' message.
                If Not fConnectEther And Not myDeviceDetected Then
                    'not connection high level
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    fSimulateStartNoError = False
                    Exit Do
                End If
            Catch ex As Exception
                ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
                fSimulateStartNoError = False
                Exit Do
            End Try
        Loop

        ' USB waits that give up after 200 busy reads exit with isError set but no message, so
        ' this fills in the generic one. Paths that already cleared fSimulateStartNoError keep
        ' their own message.
        If isError And fSimulateStartNoError Then
            ConnectErrorMessage = "シミュレート開始通信に失敗しました。"
            fSimulateStartNoError = False
        End If

        If Not fSimulateStartNoError Then

            'error
            If simulateMagnification = 1 Then
                SimulationControlPanel.changePlayButtonImage()
            Else
                SimulationControlPanel.changeFastPlayButtonImage()
            End If
        End If

    End Sub

    ''' <summary>
    ''' BackgroundWorker raises this on the thread that started it when that thread has a
    ''' synchronization context, such as the UI thread, where closeCommunicationWindow touches the
    ''' form's controls.
    ''' </summary>
    Private Sub backgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backgroundWorker.RunWorkerCompleted

        closeCommunicationWindow()
    End Sub

    ''' <summary>
    ''' Locks the form for the duration of a controller exchange and shows the progress window. mode
    ''' goes to cmnMode, which closeCommunicationWindow checks: 0 means a simulation start, whose
    ''' result then starts or cancels the simulation, and other values only report
    ''' ConnectErrorMessage. The message is cleared here so that an empty message later means there
    ''' is no failure text to show.
    ''' </summary>
    Public Sub openCommunicationWindow(Optional ByRef mode As Integer = 0)

        cmnWindow = New CommunicationWindow()
        cmnWindow.StartPosition = FormStartPosition.CenterScreen
        cmnWindow.TopMost = False
        cmnWindow.Owner = Me
        cmnMode = mode
        ConnectErrorMessage = ""
        cmnWindow.Show()

        'メイン画面操作無効化
        setupCanvas.Enabled = False
        itemCanvas.Enabled = False

        ' isSimulate and fStepCommunicate stay set until closeCommunicationWindow clears them; the
        ' simulate controls and the control panel are disabled alongside them.
        isSimulate = True
        switchSimulateControl(False)
        SimulationControlPanel.Enabled = False
        clearEtherReceiveCue()
        fStepCommunicate = True

        TemplateLoadButton.Enabled = False
        TemplateDeleteButton.Enabled = False
        TemplateMoveCheckBox.Enabled = False
        TemplateViewButton.Enabled = False

        RdmSearchButton.Enabled = False
        RdmDeviceGetButton.Enabled = False
        RdmGetDeviceLabelButton.Enabled = False
        RdmConnectCheckButton.Enabled = False
        RdmTuCheckButton.Enabled = False
        RdmSaveCsvButton.Enabled = False
        RdmSetTuComboBox.Enabled = False
        TuSettingButton.Enabled = False
        RdmSaveButton.Enabled = False

    End Sub

    ''' <summary>
    ''' Undoes every lock set by openCommunicationWindow, in the same groups, then reports the
    ''' result. cmnWindow is closed only if it exists, so the controls are restored even without an
    ''' open window.
    ''' </summary>
    Private Sub closeCommunicationWindow()

        If cmnWindow IsNot Nothing Then
            cmnWindow.Close()
        End If

        setupCanvas.Enabled = True
        itemCanvas.Enabled = True

        isSimulate = False
        switchSimulateControl(True)
        SimulationControlPanel.Enabled = True
        fStepCommunicate = False

        TemplateLoadButton.Enabled = True
        TemplateDeleteButton.Enabled = True
        TemplateMoveCheckBox.Enabled = True
        TemplateViewButton.Enabled = True

        RdmSearchButton.Enabled = True
        RdmDeviceGetButton.Enabled = True
        RdmGetDeviceLabelButton.Enabled = True
        RdmConnectCheckButton.Enabled = True
        RdmTuCheckButton.Enabled = True
        RdmSaveCsvButton.Enabled = True
        RdmSetTuComboBox.Enabled = True
        TuSettingButton.Enabled = True
        RdmSaveButton.Enabled = True

        If statusViewWindow IsNot Nothing Then
            statusViewWindow.setSendFlag(True)
        End If

        ' For mode 0, success starts the simulation via setSimulateStartStatus(True). Failure
        ' resets both play buttons to image 0, re-enables them, shows ConnectErrorMessage if it is
        ' not empty and calls stopSimulateTimer(False).
        If cmnMode = 0 Then
            If fSimulateStartNoError Then
                setSimulateStartStatus(True)
            Else
                SimulationControlPanel.changePlayButtonImage(0)
                SimulationControlPanel.changeFastPlayButtonImage(0)
                SimulationControlPanel.changePlayButtonEnabled(True)
                SimulationControlPanel.changeFastPlayButtonEnabled(True)

                If Not ConnectErrorMessage.Equals("") Then
                    showOkDialog("", ConnectErrorMessage)
                End If
                stopSimulateTimer(False)
            End If
        Else
            If Not ConnectErrorMessage.Equals("") Then
                showOkDialog("", ConnectErrorMessage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Whether the connected controller (version as "2.6.0" gives 260) can take this project's
    ''' simulation. Below FARM_VER_UPPER_LIMIT group numbers go out as one byte
    ''' (sendSimulateParameter, sendGroupData), so more than 255 groups can't be sent. On False the
    ''' reason is shown here; the callers only stop the start.
    ''' </summary>
    Public Function checkPossibleRunSimulate(ByVal version As Integer) As Boolean
        ' Example: with 256 groups on a controller below FARM_VER_UPPER_LIMIT this shows the
        ' dialog and returns False. With 255 groups, or at or above the limit, it returns True.
        If version < FARM_VER_UPPER_LIMIT AndAlso groupList.Count > 255 Then
            Common.showOkDialog("", "接続中の機器(" & connectLediocVersionStr & ")はグループ数が255を超えるプロジェクトをシミュレート出来ません。" & vbCrLf & _
                                "(現在のグループ数:" & groupList.Count & ")")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the color offset payload for step 6. For each setup object, in setupCanvasObjects
    ''' order, it appends the bytes putColorData returns for that object's palette type and its two
    ''' offset values. With no setup objects the result is empty.
    ''' </summary>
    Function createColorOffsetBinary() As Byte()

        Dim binBuf As New List(Of Byte)
        Dim setupObj As setupObject
        Dim paletteType As Integer
        Dim status As Integer

        For status = 0 To setupCanvasObjects.Count - 1
            setupObj = setupCanvasObjects(status)

            paletteType = getPaletteType(setupObjectAttr(setupObj.itemId))
            binBuf.AddRange(putColorData(paletteType, setupObj.colorOffset, setupObj.colorOffsetAnother))
            setupObj = Nothing
        Next
        Return binBuf.ToArray()
    End Function

    ''' <summary>
    ''' Builds the patch payload for step 1, four bytes per setup object in setupCanvasObjects
    ''' order: the 1-based start address (addrIndex + 1) as two bytes high first, then the channel
    ''' count, then a flag byte.
    ''' </summary>
    Function createPatchBinary() As Byte()

        Dim binBuf As New List(Of Byte)
        Dim status As Integer
        Dim binArray() As Byte
        Dim objIndex As Integer
        Dim sinFlag As Byte

        For status = 0 To setupCanvasObjects.Count - 1
            'start address
            binArray = System.BitConverter.GetBytes(CUShort(setupCanvasObjects(status).addrIndex + 1))
            For objIndex = binArray.Length - 1 To 0 Step -1
                binBuf.Add(binArray(objIndex))
            Next
            'using channel num
            binBuf.Add(setupObjectChannelNums(setupCanvasObjects(status).itemId))

            ' Only bit &H2 is used: it is set when the object's sin-curve parameter equals 1,
            ' otherwise the byte is 0.
            sinFlag = 0
            If setupObjectSinCurveParams(setupCanvasObjects(status).itemId) = 1 Then
                sinFlag = sinFlag Or &H2
            End If
            binBuf.Add(sinFlag)
        Next

        Return binBuf.ToArray()
    End Function

    ''' <summary>
    ''' Builds a fixed-size member table for one group. It writes the 1-based setupCanvasObjects
    ''' position of every member whose addrIndex is not -1, two bytes each, high first, then zeros
    ''' up to groupLimitNum * 2 bytes. Example: a limit of 4 with two placed members gives 4 bytes
    ''' of positions and 4 zero bytes. With more members than the limit nothing is padded or
    ''' trimmed, so the result is longer.
    ''' </summary>
    Private Function createGroupSetupBinary(index As Integer) As Byte()

        Dim binBuf As New List(Of Byte)
        Dim status, groupLimitNum As Integer
        Dim binArray() As Byte
        Dim objIndex, groupIndex As Integer

        groupLimitNum = GroupInFixtureMaxTables(convertTargetLediocVersion)

        For status = 0 To groupList(index).items.Count - 1
            If groupList(index).items(status).addrIndex <> -1 Then
                'start address
                binArray = System.BitConverter.GetBytes(CUShort(setupCanvasObjects.IndexOf(groupList(index).items(status)) + 1))
                For objIndex = binArray.Length - 1 To 0 Step -1
                    binBuf.Add(binArray(objIndex))
                Next
            End If
        Next

        For groupIndex = binBuf.Count To (groupLimitNum * 2) - 1
            binBuf.Add(0)
        Next

        Return binBuf.ToArray()
    End Function

    ''' <summary>
    ''' Builds the step 4 payload for one group: two bytes per member, high first, holding its
    ''' 1-based position in setupCanvasObjects. It first sorts the group's items in place, so the
    ''' byte order follows sortItems. It also rewrites enableFixtureNum to the member count, which
    ''' step 4 reads right after. Unlike createGroupSetupBinary, it includes members with addrIndex
    ''' -1 and adds no padding; a member missing from setupCanvasObjects gets IndexOf -1, so
    ''' position 0.
    ''' </summary>
    Function createGroupBinary(index As Integer) As Byte()

        Dim binBuf As New List(Of Byte)
        Dim status As Integer
        Dim binArray() As Byte
        Dim objIndex As Integer

        groupList(index).sortItems()
        groupList(index).enableFixtureNum = 0
        For status = 0 To groupList(index).items.Count - 1
            binArray = System.BitConverter.GetBytes(CUShort(setupCanvasObjects.IndexOf(groupList(index).items(status)) + 1))
            For objIndex = binArray.Length - 1 To 0 Step -1
                binBuf.Add(binArray(objIndex))
            Next
            groupList(index).enableFixtureNum += 1
        Next

        Return binBuf.ToArray()
    End Function
End Class
