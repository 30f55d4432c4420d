' Runs three background RDM exchanges with the LED controller over USB (connectType 0, through
' myWinUsbDevice) or Ethernet (connectType 1, through the TCP helper calls): sending device info,
' searching for devices, and re-reading device info. Each DoWork handler is a step machine driven
' by a local connectStep. Every loop pass runs one step, sleeps 100 ms, and aborts if both links
' are down. Ethernet steps come in pairs: a send step clears fGetAck and starts the timeout timer,
' then the next step polls the shared receive state (fEtherReceived, tcpReceiveData, fTcpTimeout)
' until a frame with the expected four-character tag arrives. Each handler leaves its result text
' in ConnectErrorMessage, and its RunWorkerCompleted handler rebuilds the RDM grid and closes the
' communication window.
Imports LedColorPlayer.Common
Imports LedColorPlayer.GlobalVariables
Imports LedColorPlayer.FileControl
Imports LedColorPlayer.GraphicDrawing
Imports LedColorPlayer.Settings
Imports LedColorPlayer.SerialConnect
Imports LedColorPlayer.VideoConvert
Imports System.IO.Ports
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System
Imports System.Media
Imports System.Net.Sockets
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'ethernet

    'シミュレート結果

#Region "RDM送信処理"

    ''' <summary>
    ''' Sends RDM device information for indices 0 and 1, waits until the controller is idle again,
    ''' then reads device info back for both indices and parses it with analyzeRdmObject. The steps
    ''' run in this order: status request, firmware check, status reply, send loop, idle wait, read
    ''' loop, exit. Any failure sets fErr and leaves the loop, and the result message is chosen
    ''' after the loop from fErr and ConnectErrorMessage.
    ''' </summary>
    Private Sub RdmSaveTuBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RdmSaveTuBackgroundWorker.DoWork

        ' Index of the step to run on the next pass. Steps normally advance by one, and the loop
        ' steps go back one to repeat a send for the next index.
        Dim connectStep As Integer = 0
        ' Firmware version as an integer built from the concatenated version digits, tested
        ' against 310 in step 1.
        Dim versionNumber As Integer = 0
        ' Poll and retry counter for the waiting steps. It is reset to 0 when a step succeeds, so
        ' each wait starts its own count.
        Dim timerCount As Integer = 0
        ' Set by any failing step or exception. After the loop it selects between the success text
        ' and the failure text.
        Dim fErr As Boolean = False
        ' Becomes True once the awaited reply tag arrives. A timer expiry counts as an error only
        ' while this is still False.
        Dim fGetAck As Boolean = False
        ' Set whenever any frame arrives and cleared only when it is the expected reply. A frame
        ' with another tag therefore restarts the timeout timer instead of being taken as the
        ' answer.
        Dim fReceiveGetAck As Boolean = False
        'start時はRDM_Send_Device_Infoを受信するので2までで完了、stop時のみ使う
        Dim rdmGetDeviceStep(1) As Integer

        ' Endless loop. It ends only through Exit While, either at the final step, on an error, or
        ' from the Catch.
        While (1)
            Try
                Select Case connectStep
                    Case 0 'コントローラ状態取得
                        ' The controller version string is stored in the shared farmVersion field
                        ' before it is parsed.
                        farmVersion = connectLediocVersionStr
                        Dim vers As String() = farmVersion.Split(CChar("."))
                        ' The first three dot-separated parts are joined as text and then parsed.
                        ' For example, "3.1.0" becomes "310" and then 310. A string with fewer
                        ' than three parts, or with non-digit parts, throws, and the Catch turns
                        ' that into a failure.
                        versionNumber = Integer.Parse(vers(0) + vers(1) + vers(2))
                        If connectType = 0 Then
                            ReDim readData(5)
                            ' USB control read with request 1 into a six-byte buffer. Bytes 1, 2
                            ' and 4 must all be zero to continue. Otherwise the controller/SD-card
                            ' error message is set and the loop ends at once.
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            If readData(1) = 0 And readData(2) = 0 And readData(4) = 0 Then
                                connectStep += 1
                                timerCount = 0
                            Else
                                ConnectErrorMessage = "エラーが発生しました。コントローラ、SDカードの確認を行って下さい。"
                                fErr = True
                                Exit While
                            End If
                        ElseIf connectType = 1 Then
                            ' Ethernet only sends the status request here. Its reply is checked in
                            ' step 2, after the version check in step 1.
                            sendEtherGetControllerStatus()
                            fGetAck = False
                            startTimeoutTimer()
                            connectStep += 1
                        End If
                    Case 1 'バージョンコントロール
                        ' Versions below 310 stop with the not-RDM-capable message. For example,
                        ' 3.0.9 gives 309 and fails, while 3.1.0 gives 310 and passes.
                        If versionNumber < 310 Then
                            ConnectErrorMessage = "接続中のコントローラはRDM対応バージョンではありません。"
                            fErr = True
                            Exit While
                        End If
                        connectStep += 1
                    Case 2
                        ' USB status was already read in step 0, so this step only resets the
                        ' device index for the send loop.
                        If connectType = 0 Then
                            connectStep += 1
                            rdmGetDeviceStep(0) = 0
                        ElseIf connectType = 1 Then
                            ' Pulls any received TCP data into tcpReceiveData and raises
                            ' fEtherReceived when a frame is present.
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' Status reply tag. Bytes 4 and 5 must both be zero for the
                                    ' controller to count as ready. Any other values fail the
                                    ' step.
                                    If sendCommand.Equals("*Lsr") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        If tcpReceiveData(4) = 0 And tcpReceiveData(5) = 0 Then
                                            fErr = False
                                            connectStep += 1
                                            rdmGetDeviceStep(0) = 0
                                            timerCount = 0
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                ' A frame arrived but it was not the status reply, so the timeout
                                ' is restarted and polling continues.
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                ' Clearing the flag marks the frame as consumed, so the next pass
                                ' waits for a new one.
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            ' The timeout timer expired before the expected reply arrived.
                            If fTcpTimeout And fGetAck = False Then
                                fErr = True
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 3 'RDM start
                        ' Short pause before each send, including the send for the second index
                        ' after step 4 loops back here.
                        System.Threading.Thread.Sleep(100)
                        ' Sends device info for the index held in rdmGetDeviceStep(0): index 0
                        ' first, then index 1.
                        sendRdmSendDeviceInfo(rdmGetDeviceStep(0))
                        fGetAck = False
                        startTimeoutTimer()
                        connectStep += 1
                    Case 4 'RDM start after
                        If connectType = 0 Then
                            ' USB gets no acknowledgement, so the index advances right away. For
                            ' example, after index 0 the index becomes 1 and the step goes back to
                            ' 3. After index 1 the index becomes 2, so it is reset to 0 for the
                            ' later read loop and the step moves to 5.
                            rdmGetDeviceStep(0) += 1
                            If rdmGetDeviceStep(0) >= 2 Then
                                rdmGetDeviceStep(0) = 0
                                connectStep += 1
                            Else
                                connectStep -= 1
                            End If
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' Ethernet acknowledgement tag. Byte 4 equal to 1 means the
                                    ' send was accepted and the index/loop-back rule matches the
                                    ' USB branch. Any other value fails the step.
                                    If sendCommand.Equals("*Lua") Then
                                        If tcpReceiveData(4) = &H1 Then
                                            rdmGetDeviceStep(0) += 1
                                            If rdmGetDeviceStep(0) >= 2 Then
                                                rdmGetDeviceStep(0) = 0
                                                connectStep += 1
                                            Else
                                                connectStep -= 1
                                            End If
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            If fTcpTimeout And fGetAck = False Then
                                fErr = True
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 5 'コントローラ状態取得
                        'LEDIO　waitモードかの確認
                        If connectType = 0 Then
                            ReDim readData(5)
                            ' Reads the six status bytes again. Bytes 1, 2 and 4 all zero means
                            ' the controller is idle and error-free.
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            If readData(1) = 0 And readData(2) = 0 And readData(4) = 0 Then   'wait,end,noError
                                connectStep += 1
                                timerCount = 0
                            Else
                                ' Waits one second per busy reply. The step fails on the 701st
                                ' busy poll, when timerCount first exceeds 700, after roughly 701
                                ' × 1.1 s including the loop pause.
                                Thread.Sleep(1000)
                                timerCount += 1
                                If timerCount > 700 Then
                                    fErr = True
                                    Exit While
                                End If
                            End If
                        ElseIf connectType = 1 Then
                            ' Ethernet sends the status request here, and step 6 evaluates the
                            ' reply.
                            sendEtherGetControllerStatus()
                            fGetAck = False
                            startTimeoutTimer()
                            connectStep += 1
                        End If
                    Case 6 'コントローラ状態取得
                        ' USB was already confirmed idle in step 5.
                        If connectType = 0 Then
                            connectStep += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If sendCommand.Equals("*Lsr") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        ' Both status bytes zero means idle with no error.
                                        ' timerCount is cleared before the read steps.
                                        If tcpReceiveData(4) = 0 And tcpReceiveData(5) = 0  'wait,noError
                                            fErr = False
                                            timerCount = 0
                                            connectStep += 1
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            If fTcpTimeout And fGetAck = False Then
                                timerCount += 1
                                If timerCount < 1 Then
                                    connectStep -= 1
                                Else
                                    fErr = True
                                End If
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 7 'RDM_GET_DEVICE_INFO送信 start時のみ
                        ' Waits five seconds before each device-info request. In the Ethernet path
                        ' this wait repeats for index 1 when step 8 loops back.
                        System.Threading.Thread.Sleep(5000)
                        ' Requests device info for the current index, which is 0 here because step
                        ' 4 reset it after the send loop.
                        sendGetRdmDeviceInfo(rdmGetDeviceStep(0))
                        fGetAck = False
                        startTimeoutTimer()
                        connectStep += 1
                    Case 8 'RDM_GET_DEVICE_INFO受信
                        Dim sendCommand As String
                        Dim length(1) As Integer
                        If connectType = 0 Then
                            ReDim readData(6)
                            ' USB request 0x69 with value 0, and then with value 1, returns a
                            ' header per index. The 16-bit value at byte offset 3 gives the size
                            ' of that index's bulk data.
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 0, 0, CUShort(readData.Length))
                            length(0) = byteToInt16(readData, 3, True)
                            Thread.Sleep(100)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 1, 0, CUShort(readData.Length))
                            length(1) = byteToInt16(readData, 3, True)
                            Thread.Sleep(100)
                            ' VB array bounds are upper indices, so this buffer holds exactly
                            ' length(0) bytes. A length of 0 gives an empty array, and the index
                            ' check below then throws into the Catch.
                            Dim sendData(length(0) - 1) As Byte
                            ' The vendor request selects index 0, and the bulk read that follows
                            ' fills the buffer with its data.
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 0)
                            Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(sendData)
                            ' A zero in the second-to-last byte is treated as a failed result for
                            ' this index and ends the loop.
                            If sendData(sendData.Length - 2) = &H0 Then
                                fErr = True
                                Exit While
                            End If
                            ' Parses index 0 from the USB buffer. The third argument is False on
                            ' the USB path and True on the Ethernet path.
                            analyzeRdmObject(sendData, 0, False, False)
                            Thread.Sleep(100)
                            ' Reallocates the buffer to length(1) bytes and repeats the same
                            ' select, read and check sequence for index 1.
                            ReDim sendData(length(1) - 1)
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 1)
                            Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(sendData)
                            If sendData(sendData.Length - 2) = &H0 Then
                                fErr = True
                                Exit While
                            End If
                            analyzeRdmObject(sendData, 1, False, False)
                            ' Both indices are read in this single pass, so USB goes straight to
                            ' the final step.
                            connectStep += 1
                            timerCount = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    sendCommand = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' Device-info reply tag. Only this tag sets fGetAck in this
                                    ' step.
                                    If sendCommand.Equals("*Lur") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        'かぶらないかの確認
                                        If (tcpReceiveData(tcpReceiveData.Length - 2) = 1) And (tcpReceiveData(4) = rdmGetDeviceStep(0)) Then
                                            analyzeRdmObject(tcpReceiveData, rdmGetDeviceStep(0), True, False)
                                            ' After index 0 the step goes back to 7 to request
                                            ' index 1. After index 1 the index becomes 2 and the
                                            ' step advances to exit.
                                            rdmGetDeviceStep(0) += 1
                                            If rdmGetDeviceStep(0) >= 2 Then
                                                connectStep += 1
                                            Else
                                                connectStep -= 1
                                            End If
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                    ' Restarts the timeout when the received frame was not the
                                    ' device-info reply.
                                    If fReceiveGetAck Then
                                        startTimeoutTimer()
                                    End If
                                    fEtherReceived = False
                                End If
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            If fTcpTimeout And fGetAck = False Then
                                fErr = True
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 9 'Busy解除
                        ' Normal completion with fErr still False.
                        Exit While
                End Select
                ' Fixed 100 ms pause between steps, so the receive steps poll about ten times a
                ' second.
                Thread.Sleep(100)
                ' The exchange stops only when both the Ethernet link flag and USB device
                ' detection are off. It then sets the disconnect message and clears
                ' fSimulateStartNoError.
                If fConnectEther = False And myDeviceDetected = False Then
                    fErr = True
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    fSimulateStartNoError = False
                    Exit While
                End If
            Catch ex As Exception
                ' Any exception from a step ends the loop with the send-failure message. Because a
                ' message is already set, the generic text below is not used for exceptions in
                ' this handler.
                fErr = True
                ConnectErrorMessage = "RDMデバイス情報送信に失敗しました。"
                Exit While
            End Try
        End While

        ' ConnectErrorMessage carries the result text out of the worker. The success text is used
        ' when no step failed.
        If fErr = False Then
            ConnectErrorMessage = "RDMデバイス情報送信が完了しました。"
        Else
            ' The generic failure text, which asks the user to check that the controller is not
            ' playing a pattern/scene, is used only when no step has already set a specific
            ' message.
            If ConnectErrorMessage.Equals("") Then
                ConnectErrorMessage = "RDMデバイス情報送信に失敗しました。" + Environment.NewLine + _
                                            "コントローラがパターン/シーンを再生中で無いか確認の上" + Environment.NewLine + _
                                            "再度実行して下さい。"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised after DoWork returns. It rebuilds the RDM grid through RdmControl and closes the
    ''' communication window, on success and failure alike.
    ''' </summary>
    Private Sub RdmSaveTuBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RdmSaveTuBackgroundWorker.RunWorkerCompleted
        'ウィンドウを閉じる
        RdmControl.createRdmDataGridView()
        closeCommunicationWindow()
    End Sub

#End Region

#Region "RDMサーチ処理"

    ''' <summary>
    ''' Runs an RDM search, waits for the controller to become idle, requests the connection status,
    ''' waits for idle again, then reads device info for indices 0 and 1. The steps run in this
    ''' order: status request, firmware check, status reply, search send, search acknowledgement,
    ''' idle wait, connect-status request, idle wait, device-info loop, exit.
    ''' </summary>
    Private Sub RdmSearchBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RdmSearchBackgroundWorker.DoWork

        Dim connectStep As Integer = 0
        Dim versionNumber As Integer = 0
        Dim timerCount As Integer = 0
        Dim fErr As Boolean = False
        Dim fGetAck As Boolean = False
        Dim fReceiveGetAck As Boolean = False
        'start時はRDM_Send_Device_Infoを受信するので2までで完了、stop時のみ使う
        Dim rdmGetDeviceStep(1) As Integer

        While (1)
            Try
                Select Case connectStep
                    Case 0 'コントローラ状態取得
                        farmVersion = connectLediocVersionStr
                        Dim vers As String() = farmVersion.Split(CChar("."))
                        versionNumber = Integer.Parse(vers(0) + vers(1) + vers(2))
                        If connectType = 0 Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            ' This first USB check tests only bytes 1 and 2. The later idle checks
                            ' in steps 5 and 8 also require byte 4 to be zero.
                            If readData(1) = 0 And readData(2) = 0 Then
                                connectStep += 1
                                timerCount = 0
                            Else
                                ConnectErrorMessage = "エラーが発生しました。コントローラ、SDカードの確認を行って下さい。"
                                fErr = True
                                Exit While
                            End If
                        ElseIf connectType = 1 Then
                            sendEtherGetControllerStatus()
                            fGetAck = False
                            startTimeoutTimer()
                            connectStep += 1
                        End If
                    Case 1 'バージョンコントロール
                        ' Same 310 threshold as the send handler. Failing here ends the loop with
                        ' the not-RDM-capable message.
                        If versionNumber < 310 Then
                            fErr = True
                            ConnectErrorMessage = "接続中のコントローラはRDM対応バージョンではありません。"
                            fErr = True
                            Exit While
                        End If
                        connectStep += 1
                    Case 2 'コントローラ状態取得
                        'LEDIO　waitモードかの確認
                        If connectType = 0 Then
                            connectStep += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    ' The reply to the status request sent in step 0 is evaluated
                                    ' here, after the version check.
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If sendCommand.Equals("*Lsr") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        If tcpReceiveData(4) = 0 And tcpReceiveData(5) = 0  'wait,noError
                                            fErr = False
                                            connectStep += 1
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            If fTcpTimeout And fGetAck = False Then
                                fErr = True
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 3 'RDM search　送信
                        ' Sends the search command with argument False. Ethernet waits for its
                        ' acknowledgement in step 4, while USB moves on at once and relies on the
                        ' idle polling in step 5.
                        sendSearchRdm(False)
                        fGetAck = False
                        startTimeoutTimer()
                        connectStep += 1
                    Case 4 'RDM search 待機
                        If connectType = 0 Then
                            connectStep += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' Search acknowledgement tag. Byte 4 must be 1, and any other
                                    ' value fails the step.
                                    If sendCommand.Equals("*Lue") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        If tcpReceiveData(4) = &H1 Then
                                            connectStep += 1
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            If fTcpTimeout And fGetAck = False Then
                                fErr = True
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 5 'コントローラ状態取得
                        'LEDIO　waitモードかの確認
                        If connectType = 0 Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            ' USB waits here for the search to finish. It polls once a second and
                            ' fails after more than 700 busy polls.
                            If readData(1) = 0 And readData(2) = 0 And readData(4) = 0 Then    'wait,end,noError
                                connectStep += 1
                                timerCount = 0
                            Else
                                Thread.Sleep(1000)
                                timerCount += 1
                                If timerCount > 700 Then
                                    fErr = True
                                    Exit While
                                End If
                            End If
                        ElseIf connectType = 1 Then
                            ' Ethernet sends the status request here, and step 6 keeps resending
                            ' it until the controller reports idle.
                            sendEtherGetControllerStatus()
                            fGetAck = False
                            startTimeoutTimer()
                            connectStep += 1
                        End If
                    Case 6 'コントローラ状態取得
                        If connectType = 0 Then
                            connectStep += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If sendCommand.Equals("*Lsr") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        ' If the controller is still busy, the step waits a second
                                        ' and goes back to step 5 to resend the request. For
                                        ' example, the 700th busy reply makes timerCount 700 and
                                        ' fails the step.
                                        If tcpReceiveData(4) = 0 And tcpReceiveData(5) = 0  'wait,noError
                                            fErr = False
                                            timerCount = 0
                                            connectStep += 1
                                        Else
                                            Thread.Sleep(1000)
                                            timerCount += 1
                                            If timerCount < 700 Then
                                                connectStep -= 1
                                            Else
                                                fErr = True
                                            End If
                                        End If
                                    End If
                                End If
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            ' A timeout with no reply also goes back to resend after one second.
                            ' It shares the same 700-attempt counter with busy replies.
                            If fTcpTimeout And fGetAck = False Then
                                timerCount += 1
                                If timerCount < 700 Then
                                    connectStep -= 1
                                    Thread.Sleep(1000)
                                Else
                                    fErr = True
                                End If
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 7 'RDM_GET_CONNECT_STATUS送信
                        ' Requests the connection status without starting the timeout timer. The
                        ' status exchange in steps 8 and 9 detects when the controller is done.
                        sendRdmGetConnectStatus()
                        fGetAck = False
                        connectStep += 1
                    Case 8 'コントローラ状態取得
                        'LEDIO　waitモードかの確認
                        If connectType = 0 Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            ' Same once-per-second idle polling as step 5, with the same limit of
                            ' more than 700 busy polls.
                            If readData(1) = 0 And readData(2) = 0 And readData(4) = 0 Then    'wait,end,noError
                                connectStep += 1
                                timerCount = 0
                            Else
                                Thread.Sleep(1000)
                                timerCount += 1
                                If timerCount > 700 Then
                                    fErr = True
                                    Exit While
                                End If
                            End If
                        ElseIf connectType = 1 Then
                            sendEtherGetControllerStatus()
                            fGetAck = False
                            startTimeoutTimer()
                            connectStep += 1
                        End If
                    Case 9 'RDM_CONNECT_STATUS受信処理
                        ' USB resets the device index to 0 before the device-info loop.
                        If connectType = 0 Then
                            connectStep += 1
                            rdmGetDeviceStep(0) = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If sendCommand.Equals("*Lsr") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        ' Idle and error-free: the index and the counter are reset
                                        ' for the device-info loop.
                                        If tcpReceiveData(4) = 0 And tcpReceiveData(5) = 0  'wait,noError
                                            fErr = False
                                            connectStep += 1
                                            rdmGetDeviceStep(0) = 0
                                            timerCount = 0
                                        Else
                                            timerCount += 1
                                            If timerCount < 700 Then
                                                connectStep -= 1
                                            Else
                                                timerCount += 1
                                                If timerCount < 700 Then
                                                    connectStep -= 1
                                                Else
                                                    fErr = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            ' A timeout resends the status request through step 8 after one
                            ' second, up to 700 times, before failing.
                            If fTcpTimeout And fGetAck = False Then
                                timerCount += 1
                                If timerCount < 700 Then
                                    connectStep -= 1
                                    Thread.Sleep(1000)
                                Else
                                    fErr = True
                                End If
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    Case 10 'RDM_GET_DEVICE_INFO送信
                        ' Half-second pause before each request, repeated for index 1 after step
                        ' 11 loops back.
                        Thread.Sleep(500)
                        ' Requests device info for index 0 on the first pass and for index 1 on
                        ' the second.
                        sendGetRdmDeviceInfo(rdmGetDeviceStep(0))
                        'このタイミングで状態を保持しているデバイスが変わるので一旦待つ
                        fGetAck = False
                        startTimeoutTimer()
                        connectStep += 1
                    Case 11 'RDM_GET_DEVICE_INFO受信
                        Dim sendCommand As String
                        Dim length(1) As Integer
                        If connectType = 0 Then
                            ReDim readData(6)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 0, 0, CUShort(readData.Length))
                            ' The 16-bit length at byte offset 3 of each 0x69 header sizes the
                            ' bulk read for that index.
                            length(0) = byteToInt16(readData, 3, True)
                            Thread.Sleep(100)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 1, 0, CUShort(readData.Length))
                            length(1) = byteToInt16(readData, 3, True)
                            Thread.Sleep(100)
                            Dim sendData(length(0) - 1) As Byte
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 0)
                            ' Waits two seconds between selecting index 0 and reading its bulk
                            ' data. The send handler waits 100 ms here.
                            Thread.Sleep(2000)
                            myWinUsbDevice.ReadViaBulkTransfer(sendData)
                            ' A zero in the second-to-last byte marks a failed result and ends the
                            ' loop.
                            If sendData(sendData.Length - 2) = &H0 Then
                                fErr = True
                                Exit While
                            End If
                            analyzeRdmObject(sendData, 0, False, False)
                            Thread.Sleep(100)
                            ReDim sendData(length(1) - 1)
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 1)
                            Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(sendData)
                            If sendData(sendData.Length - 2) = &H0 Then
                                fErr = True
                                Exit While
                            End If
                            ' Parses index 1. Both USB indices are handled in this one pass before
                            ' the step advances.
                            analyzeRdmObject(sendData, 1, False, False)
                            connectStep += 1
                            timerCount = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    sendCommand = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If sendCommand.Equals("*Lur") Then
                                        'かぶらないかの確認
                                        If (tcpReceiveData(tcpReceiveData.Length - 2) = 1) And (tcpReceiveData(4) = rdmGetDeviceStep(0)) Then
                                            analyzeRdmObject(tcpReceiveData, rdmGetDeviceStep(0), True, False)
                                            ' Index 0 loops back to step 10 for index 1. When the
                                            ' index reaches 2, the step moves on to exit.
                                            rdmGetDeviceStep(0) += 1
                                            If rdmGetDeviceStep(0) >= 2 Then
                                                connectStep += 1
                                            Else
                                                connectStep -= 1
                                            End If
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            ' On timeout the step goes back to 10 and resends the request for the
                            ' same index, up to 700 times.
                            If fTcpTimeout And fGetAck = False Then
                                timerCount += 1
                                If timerCount < 700 Then
                                    connectStep -= 1
                                Else
                                    fErr = True
                                End If
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    ' Normal completion with fErr still False.
                    Case 12 'Busy解除
                        Exit While
                End Select
                Thread.Sleep(100)
                ' The handler aborts with the disconnect message only when both the Ethernet and
                ' USB links are gone.
                If fConnectEther = False And myDeviceDetected = False Then
                    fErr = True
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    fSimulateStartNoError = False
                    Exit While
                End If
            Catch ex As Exception
                ' Exceptions set no message here, so the generic search-failure text below applies
                ' to them.
                fErr = True
                Exit While
            End Try
        End While

        ' Search success text, stored for the UI to show after completion.
        If fErr = False Then
            ConnectErrorMessage = "RDM検索通信が完了しました。"
        Else
            ' The generic search-failure text, asking the user to check that nothing is playing,
            ' is used only when no step set a message.
            If ConnectErrorMessage.Equals("") Then
                ConnectErrorMessage = "RDM検索通信に失敗しました。" + Environment.NewLine + _
                                            "コントローラがパターン/シーンを再生中で無いか確認の上" + Environment.NewLine + _
                                            "再度実行して下さい。"
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the search finishes, the RDM grid is rebuilt through RdmControl and the communication
    ''' window is closed, whatever the result.
    ''' </summary>
    Private Sub RdmSearchBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RdmSearchBackgroundWorker.RunWorkerCompleted
        'ウィンドウを閉じる
        RdmControl.createRdmDataGridView()
        closeCommunicationWindow()
    End Sub

#End Region

#Region "RDM再取得処理"


    ''' <summary>
    ''' Re-reads device info for indices 0 and 1 without sending anything or searching: status
    ''' request, firmware check, status reply, then the device-info request/receive loop. It uses
    ''' the same result texts as the search handler.
    ''' </summary>
    Private Sub RdmDeviceGetBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RdmDeviceGetBackgroundWorker.DoWork

        Dim connectStep As Integer = 0
        Dim versionNumber As Integer = 0
        Dim timerCount As Integer = 0
        Dim fErr As Boolean = False
        Dim fGetAck As Boolean = False
        Dim fReceiveGetAck As Boolean = False
        'start時はRDM_Send_Device_Infoを受信するので2までで完了、stop時のみ使う
        Dim rdmGetDeviceStep(1) As Integer

        While (1)
            Try
                Select Case connectStep
                    Case 0 'コントローラ状態取得
                        farmVersion = connectLediocVersionStr
                        Dim vers As String() = farmVersion.Split(CChar("."))
                        versionNumber = Integer.Parse(vers(0) + vers(1) + vers(2))
                        If connectType = 0 Then
                            ReDim readData(5)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            ' Only bytes 1 and 2 of the USB status must be zero for this handler
                            ' to continue.
                            If readData(1) = 0 And readData(2) = 0 Then
                                connectStep += 1
                                timerCount = 0
                            Else
                                ConnectErrorMessage = "エラーが発生しました。コントローラ、SDカードの確認を行って下さい。"
                                fErr = True
                                Exit While
                            End If
                        ElseIf connectType = 1 Then
                            sendEtherGetControllerStatus()
                            fGetAck = False
                            startTimeoutTimer()
                            connectStep += 1
                        End If
                    Case 1 'バージョンコントロール
                        ' Firmware below 310, for example 3.0.9 parsed as 309, stops with the
                        ' not-RDM-capable message.
                        If versionNumber < 310 Then
                            fErr = True
                            ConnectErrorMessage = "接続中のコントローラはRDM対応バージョンではありません。"
                            fErr = True
                            Exit While
                        End If
                        connectStep += 1
                    Case 2 'コントローラ状態取得
                        'LEDIO　waitモードかの確認
                        If connectType = 0 Then
                            connectStep += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    Dim sendCommand As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If sendCommand.Equals("*Lsr") Then
                                        fGetAck = True
                                        fReceiveGetAck = False
                                        ' Both status bytes zero is required. Unlike the search
                                        ' handler's later waits, a busy reply here fails at once.
                                        If tcpReceiveData(4) = 0 And tcpReceiveData(5) = 0  'wait,noError
                                            fErr = False
                                            connectStep += 1
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                If fReceiveGetAck Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            If fTcpTimeout And fGetAck = False Then
                                fErr = True
                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If

                    Case 3 'RDM_GET_DEVICE_INFO送信
                        ' Half-second pause before each request, repeated for index 1 after step 4
                        ' loops back.
                        Threading.Thread.Sleep(500)
                        ' The index starts at 0 because rdmGetDeviceStep is a fresh local array.
                        sendGetRdmDeviceInfo(rdmGetDeviceStep(0))
                        fGetAck = False
                        startTimeoutTimer()
                        connectStep += 1
                    Case 4 'RDM_GET_DEVICE_INFO受信
                        Dim sendCommand As String
                        Dim length(1) As Integer
                        If connectType = 0 Then
                            ReDim readData(6)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 0, 0, CUShort(readData.Length))
                            ' The length at offset 3 of the first header sizes the bulk buffer for
                            ' index 0.
                            length(0) = byteToInt16(readData, 3, True)
                            Thread.Sleep(100)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 1, 0, CUShort(readData.Length))
                            length(1) = byteToInt16(readData, 3, True)
                            Thread.Sleep(100)
                            Dim sendData(length(0) - 1) As Byte
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 0)
                            ' Two-second wait between selecting index 0 and reading its bulk data.
                            Thread.Sleep(2000)
                            myWinUsbDevice.ReadViaBulkTransfer(sendData)
                            ' A zero in the second-to-last byte ends the loop as a failure for
                            ' that index.
                            If sendData(sendData.Length - 2) = &H0 Then
                                fErr = True
                                Exit While
                            End If
                            analyzeRdmObject(sendData, 0, False, False)
                            Thread.Sleep(100)
                            ' The same sequence is repeated for index 1 with its own length, then
                            ' the step moves to exit.
                            ReDim sendData(length(1) - 1)
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 1)
                            Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(sendData)
                            If sendData(sendData.Length - 2) = &H0 Then
                                fErr = True
                                Exit While
                            End If
                            analyzeRdmObject(sendData, 1, False, False)
                            connectStep += 1
                            timerCount = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                fReceiveGetAck = True
                                If tcpReceiveData.Length >= 4 Then
                                    sendCommand = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If sendCommand.Equals("*Lur") Then
                                        'かぶらないかの確認
                                        If (tcpReceiveData(tcpReceiveData.Length - 2) = 1) And (tcpReceiveData(4) = rdmGetDeviceStep(0)) Then
                                            analyzeRdmObject(tcpReceiveData, rdmGetDeviceStep(0), True, False)
                                            ' After index 0 the step goes back to 3 for index 1.
                                            ' After index 1 it advances to exit.
                                            rdmGetDeviceStep(0) += 1
                                            If rdmGetDeviceStep(0) >= 2 Then
                                                connectStep += 1
                                            Else
                                                connectStep -= 1
                                            End If
                                        Else
                                            fErr = True
                                        End If
                                    End If
                                End If
                                fEtherReceived = False
                            ElseIf fConnectEther = False Then
                                fErr = True
                            End If
                            ' A timeout resends the request for the same index through step 3,
                            ' failing once timerCount reaches 700.
                            If fTcpTimeout And fGetAck = False Then
                                timerCount += 1
                                If timerCount < 700 Then
                                    connectStep -= 1
                                Else
                                    fErr = True
                                End If

                            End If
                            If fErr = True Then
                                Exit While
                            End If
                        End If
                    ' Normal completion with fErr still False.
                    Case 5 'Busy解除
                        Exit While
                End Select
                Thread.Sleep(100)
                ' The handler ends with the disconnect message only when both the Ethernet and USB
                ' links are down.
                If fConnectEther = False And myDeviceDetected = False Then
                    fErr = True
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    fSimulateStartNoError = False
                    Exit While
                End If
            Catch ex As Exception
                ' Exceptions leave no message set, so the generic failure text below is used.
                fErr = True
                Exit While
            End Try
        End While

        ' Success and failure use the same texts as the search handler.
        If fErr = False Then
            ConnectErrorMessage = "RDM検索通信が完了しました。"
        Else
            If ConnectErrorMessage.Equals("") Then
                ConnectErrorMessage = "RDM検索通信に失敗しました。" + Environment.NewLine + _
                                            "コントローラがパターン/シーンを再生中で無いか確認の上" + Environment.NewLine + _
                                            "再度実行して下さい。"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the RDM grid through RdmControl, then closes the communication window, on success
    ''' and failure alike.
    ''' </summary>
    Private Sub RdmDeviceGetBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RdmDeviceGetBackgroundWorker.RunWorkerCompleted
        'ウィンドウを閉じる
        RdmControl.createRdmDataGridView()
        closeCommunicationWindow()
    End Sub

#End Region
End Class
