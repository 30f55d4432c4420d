Imports System.Text
Imports System.IO.Ports
Imports System.Threading
Imports System.Net.Sockets
Imports System.ComponentModel

Imports System.Runtime.InteropServices
Imports System.IO.Directory

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "フィールド"

#Region "コントロール関連"
#End Region

#Region "共用"

#End Region

#Region "通信"

#End Region

#Region "コントローラ情報"

#End Region

#End Region


#Region "RDM入力T/Uステータス取得通信用バックグラウンドワーカー"

    ''' <summary>
    ''' Steps:
    ''' </summary>
    Private Sub RdmTuStatusBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RdmTuStatusBackgroundWorker.DoWork

        ' [step] drives the state machine, and each loop pass runs one case. Steps 0 to 2 check
        ' the status and version, and step 3 sends the T/U status request. Steps 4 and 5 wait
        ' until the controller stops reporting busy, steps 6 and 7 fetch the device lists, and
        ' step 8 jumps to Cmp. A case moves on with += 1, moves back with -= 1 to resend, or
        ' leaves the value alone to poll again.
        Dim [step] As Integer = 0
        ' Filled in step 0 and read in step 1. A failed parse throws and ends the run, so step 1
        ' only ever sees a parsed value.
        Dim versionValue As Integer = 0
        ' Counts busy replies and timeouts while a wait step repeats. It is reset whenever a wait
        ' step succeeds, so each wait gets its own allowance of about 700 tries.
        Dim retryCount As Integer = 0
        ' The universe whose device list step 6 requests and step 7 expects. Over Ethernet it goes
        ' 0 then 1, and reaching 2 moves on to step 8.
        Dim rdmUniverse As Integer = 0
        ' Set by any failed check. Cmp reads it to choose the final message. Some failure paths
        ' jump to Cmp at once, and others set it and jump at the error check at the end of the
        ' case.
        Dim error_flag As Boolean = False
        ' True once the awaited reply has been taken. It is cleared each time a request is sent,
        ' so the test fTcpTimeout And Not connectFinished counts a timeout only when no reply was
        ' taken.
        Dim connectFinished As Boolean = False

        ' True while the last received message was not the awaited reply. If it is still true
        ' after a message is handled, the timeout timer is restarted.
        Dim rdmReceiveFinished As Boolean = False
        Dim commandStr As String
        ' New Integer(1) gives two slots, the byte lengths of the universe 0 and universe 1 lists
        ' read over USB.
        Dim rdmDataSize As Integer() = New Integer(1) {}
        ' Bulk-read buffer. It is reallocated for each universe to the size reported in
        ' rdmDataSize.
        Dim rdmBytes() As Byte

        ' The loop is left only by GoTo Cmp or by Exit While on disconnect. Both land on Cmp,
        ' because the label follows the loop.
        While True

            Try

                Select Case [step]
                    Case 0
                        ' farmVersion is overwritten from connectLediocVersionStr at the start of
                        ' each run, so each run checks the version string held at that moment.
                        farmVersion = connectLediocVersionStr
                        Dim versions As String() = farmVersion.Split(".")
                        ' The parts are joined as text, not added, so "3.1.0" gives 310 and passes
                        ' the step 1 check, while "3.0.9" gives 309 and fails it. A two-digit part
                        ' shifts the result: "3.10.0" gives 3100. Fewer than three parts, or a
                        ' part that is not a number, throws here and the Catch ends the run as a
                        ' failure.
                        versionValue = Integer.Parse(versions(0) + versions(1) + versions(2))
                        ' connectType 0 takes the USB path through myWinUsbDevice, and 1 takes the
                        ' Ethernet path. For any other value neither branch runs, step stays at 0,
                        ' and the loop repeats this case.
                        If connectType = 0 Then
                            ' New Byte(5) allocates six bytes, the length passed to the control
                            ' read below.
                            readData = New Byte(5) {}
                            ' A control read with request &H1 fills readData with the controller
                            ' status. The bytes are checked as soon as the call returns.
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            ' The step advances only when bytes 1, 2 and 4 of the status reply are
                            ' all zero. Otherwise the error flag is set and the run ends.
                            If (readData(1) = 0 And readData(2) = 0 And readData(4) = 0) Then
                                [step] += 1
                                retryCount = 0
                            Else
                                ConnectErrorMessage = "エラーが発生しました。コントローラ、SDカードの確認を行って下さい。"
                                error_flag = True
                                GoTo Cmp
                            End If
                        ElseIf connectType = 1 Then
                            ' Over Ethernet the status request is only sent here. Its reply is
                            ' read in step 2, after the version check in step 1 has passed.
                            sendEtherGetControllerStatus()
                            connectFinished = False
                            ' Starts the wait that step 2 judges through fTcpTimeout.
                            startTimeoutTimer()
                            [step] += 1
                        End If

                    Case 1
                        ' A joined version below 310 cannot do RDM. For Ethernet, the status
                        ' request sent in step 0 is already out, and its reply is left unread.
                        If versionValue < 310 Then
                            ConnectErrorMessage = "接続中のコントローラはRDM対応バージョンではありません。"
                            error_flag = True
                            GoTo Cmp
                        End If
                        [step] += 1

                    Case 2
                        ' The USB status was read synchronously in step 0, so nothing is awaited
                        ' here.
                        If connectType = 0 Then
                            [step] += 1
                            retryCount = 0
                            ' Step 6 requests rdmUniverse, so it starts at 0 before the device
                            ' lists are fetched.
                            rdmUniverse = 0
                        ElseIf connectType = 1 Then
                            ' Refreshes fEtherReceived and tcpReceiveData, which the checks below
                            ' read. Each pass through this step polls once, at the loop's 300 ms
                            ' pace.
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                ' A message shorter than four bytes cannot hold a command code and
                                ' is passed over. rdmReceiveFinished stays true, so the timer is
                                ' restarted below.
                                If tcpReceiveData.Length >= 4 Then
                                    ' The first four bytes are the ASCII command code that tells
                                    ' one reply kind from another.
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lsr") Then
                                        connectFinished = True
                                        rdmReceiveFinished = False
                                        ' Bytes 4 and 5 after the command code must both be zero
                                        ' for the controller to count as ready.
                                        If tcpReceiveData(4) = &H0 And tcpReceiveData(5) = &H0 Then
                                            error_flag = False
                                            [step] += 1
                                            retryCount = 0
                                            rdmUniverse = 0
                                        Else
                                            ' Nonzero status bytes mean the controller is not
                                            ' ready. The run ends at the error check below, and
                                            ' this step does not retry.
                                            error_flag = True
                                        End If
                                    End If
                                End If

                                ' A message other than "*Lsr" arrived. Restarting the timer means
                                ' unrelated traffic lengthens the wait instead of being taken as
                                ' the reply.
                                If rdmReceiveFinished Then
                                    startTimeoutTimer()
                                End If

                                ' Clearing the flag keeps the same message from being handled
                                ' again on the next pass.
                                fEtherReceived = False
                            Else
                                ' No message has arrived yet. The wait continues unless the
                                ' Ethernet connection flag has dropped.
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If
                            ' The timer ran out and no "*Lsr" reply was seen. In this step that is
                            ' not retried.
                            If fTcpTimeout And Not connectFinished Then
                                error_flag = True
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If

                        End If

                    Case 3
                        ' Sends the T/U status request over the active connection. No timer is
                        ' started here: over USB step 4 polls, and over Ethernet step 4 starts its
                        ' own wait.
                        sendRdmGetTuStatus()
                        connectFinished = False
                        [step] += 1

                    Case 4
                        ' Over USB, the status is polled here until bytes 1, 2 and 4 are all zero,
                        ' so step 5 has nothing left to wait for.
                        If connectType = 0 Then
                            readData = New Byte(5) {}
                            ' The same status read as in step 0. Bytes 1, 2 and 4 must all be zero
                            ' for the controller to count as idle.
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            If (readData(1) = 0 And readData(2) = 0 And readData(4) = 0) Then
                                [step] += 1
                                rdmUniverse = 0
                                retryCount = 0
                            Else
                                ' step is left at 4, so the next pass reads the status again after
                                ' this pause.
                                Thread.Sleep(1000)
                                retryCount += 1
                                ' The test is "> 700", so the run fails on the 701st busy reply.
                                ' With the 1 s sleep here plus the 300 ms loop pause, that is
                                ' roughly 701 × 1.3 s, about 15 minutes.
                                If retryCount > 700 Then
                                    error_flag = True
                                    GoTo Cmp
                                End If
                            End If
                        ElseIf connectType = 1 Then
                            ' Over Ethernet a fresh status request is sent on every entry,
                            ' including each time step 5 steps back to resend.
                            sendEtherGetControllerStatus()
                            connectFinished = False
                            startTimeoutTimer()
                            [step] += 1
                        End If


                    Case 5
                        If connectType = 0 Then
                            [step] += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lsr") Then
                                        connectFinished = True
                                        rdmReceiveFinished = False
                                        ' Both status bytes being zero means the controller is
                                        ' idle. The retry count is reset, and the device-list
                                        ' fetch begins at step 6 with universe 0.
                                        If tcpReceiveData(4) = &H0 And tcpReceiveData(5) = &H0 Then
                                            error_flag = False
                                            retryCount = 0
                                            rdmUniverse = 0
                                            [step] += 1
                                        Else
                                            ' A busy reply counts toward the same retryCount as
                                            ' the timeouts below, so a mix of the two shares the
                                            ' 700 limit.
                                            retryCount += 1
                                            If retryCount < 700 Then
                                                ' The controller is still busy. Stepping back to 4
                                                ' resends the status request. The run fails on the
                                                ' 700th busy reply.
                                                [step] -= 1
                                            Else
                                                error_flag = True
                                            End If
                                        End If
                                    End If
                                End If
                                ' As in step 2, a message other than the status reply restarts the
                                ' timer.
                                If rdmReceiveFinished Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If
                            ' No status reply arrived before the timer ran out. The request is
                            ' resent after a 1 s pause, up to 700 times, before the run fails.
                            If fTcpTimeout And Not connectFinished Then
                                ' At most 699 resends happen. Each follows a 1 s pause on top of
                                ' the 300 ms loop pause, and the 700th timeout ends the run.
                                retryCount += 1
                                If retryCount < 700 Then
                                    [step] -= 1
                                    Thread.Sleep(1000)
                                Else
                                    error_flag = True
                                End If
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    Case 6
                        ' Sends the device-list request for rdmUniverse. Over Ethernet, step 7
                        ' returns here once more for universe 1.
                        Thread.Sleep(500)
                        ' sendGetRdmDeviceInfo takes the universe index. Over USB only universe 0
                        ' is requested here.
                        sendGetRdmDeviceInfo(rdmUniverse)
                        connectFinished = False
                        ' connectFinished is never set in step 7, so the timer alone decides when
                        ' a device-list wait has run out.
                        startTimeoutTimer()
                        [step] += 1

                    Case 7
                        ' Over USB, both universes are sized and read in this single pass, even
                        ' though step 6 only sent the request for rdmUniverse 0.
                        If connectType = 0 Then
                            ' New Byte(6) gives seven bytes, the length of the size reply.
                            readData = New Byte(6) {}
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 0, 0, CUShort(readData.Length))   'Get RDM Universe 0 Size
                            ' The size is a 16-bit value at offset 3 of the 7-byte reply. The
                            ' request value 0 or 1 picks the universe.
                            rdmDataSize(0) = Common.byteToInt16(readData, 3, True)
                            ' Each USB transfer in this step is followed by a 100 ms pause before
                            ' the next one.
                            System.Threading.Thread.Sleep(100)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 1, 0, CUShort(readData.Length))   'Get RDM Universe 1 Size
                            rdmDataSize(1) = Common.byteToInt16(readData, 3, True)
                            System.Threading.Thread.Sleep(100)
                            ' New Byte(n - 1) gives exactly n bytes, the length reported for
                            ' universe 0.
                            rdmBytes = New Byte(rdmDataSize(0) - 1) {}
                            ' Vendor request &H69 with value 0 asks for the universe 0 list, which
                            ' the bulk read below receives into rdmBytes.
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 0)   'Get RDM Universe 0 Object
                            System.Threading.Thread.Sleep(100)
                            ' rdmBytes is exactly rdmDataSize(0) bytes long. A reported size below
                            ' 2 throws before any parsing, either at the allocation or at the flag
                            ' check below, and the Catch ends the run.
                            myWinUsbDevice.ReadViaBulkTransfer(rdmBytes)
                            ' The second-to-last byte is treated as a completion flag. Zero ends
                            ' the run as a failure before anything is parsed. The Ethernet path
                            ' below requires it to be 1.
                            If rdmBytes(rdmBytes.Length - 2) = 0 Then
                                error_flag = True
                                GoTo Cmp
                            End If
                            ' False gives a start index of 7 in analyzeRdmObject. Universe 0 is
                            ' stored before universe 1 is read, so a failure on universe 1 still
                            ' leaves the new universe 0 list in RdmDeviceList.
                            analyzeRdmObject(rdmBytes, 0, False)
                            System.Threading.Thread.Sleep(100)
                            ' The buffer is replaced, not reused, so its length matches universe
                            ' 1's reported size.
                            rdmBytes = New Byte(rdmDataSize(1) - 1) {}
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 1)   'Get RDM Universe 1 Object
                            System.Threading.Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(rdmBytes)
                            If rdmBytes(rdmBytes.Length - 2) = 0 Then
                                error_flag = True
                                GoTo Cmp
                            End If
                            analyzeRdmObject(rdmBytes, 1, False)
                            ' Both universes were read in this one pass, so step 8 follows and
                            ' ends the run as a success.
                            [step] += 1
                            retryCount = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' Other command codes cause no action here, so the wait for
                                    ' the list continues.
                                    If commandStr.Equals("*Lur") Then
                                        ' The universe echoed at byte 4 must equal the one
                                        ' requested. A reply for the other universe is treated as
                                        ' an error and is never stored in the wrong list.
                                        If tcpReceiveData(tcpReceiveData.Length - 2) = &H1 And tcpReceiveData(4) = rdmUniverse Then
                                            ' True gives a start index of 5, which skips the
                                            ' command code and the echoed universe byte.
                                            analyzeRdmObject(tcpReceiveData, rdmUniverse, True)
                                            rdmUniverse += 1
                                            If rdmUniverse >= 2 Then
                                                [step] += 1
                                            Else
                                                ' Goes back to step 6 so the device-list request is
                                                ' sent again, now for universe 1.
                                                [step] -= 1
                                            End If
                                        Else
                                            error_flag = True
                                        End If
                                    End If
                                End If
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If

                            ' A timeout steps back to 6, which pauses 500 ms and requests the same
                            ' universe again. retryCount is not reset between the two universes,
                            ' so their timeouts share one allowance.
                            If fTcpTimeout And Not connectFinished Then
                                retryCount += 1
                                If retryCount < 700 Then
                                    [step] -= 1
                                Else
                                    error_flag = True
                                End If
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    ' Reached only while error_flag is still false, so Cmp reports success.
                    Case 8
                        GoTo Cmp

                End Select

                ' Pause between steps. The Ethernet wait steps poll the receive buffer at this
                ' rate.
                Thread.Sleep(300)

                ' Checked after every step. When neither the Ethernet nor the USB connection is
                ' flagged, the run stops with the disconnect message.
                If fConnectEther = False And myDeviceDetected = False Then
                    error_flag = True
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    ' fSimulateStartNoError is cleared only on this disconnect path, not on the
                    ' other failures.
                    fSimulateStartNoError = False
                    ' Leaving the loop falls straight through to Cmp. The disconnect message set
                    ' above is kept there, because it is not empty.
                    Exit While
                End If

            Catch ex As Exception
                ' Any exception ends the run as a failure with the generic message. Examples are a
                ' failed version parse, an index past the end of a reply, or a USB transfer error.
                error_flag = True
                GoTo Cmp
            End Try
        End While

Cmp:
        ' DoWork never sets e.Result. The outcome reaches the UI only through ConnectErrorMessage.
        If Not error_flag Then
            ' The success text replaces whatever ConnectErrorMessage held before the run.
            ConnectErrorMessage = "RDM 入力T/Uステータス取得通信が完了しました。"
        Else
            ' A specific message set earlier is kept, such as the version, SD card or disconnect
            ' text. The generic text is used only when none was set.
            If ConnectErrorMessage.Equals("") Then
                ConnectErrorMessage = "RDM 入力T/Uステータス取得通信に失敗しました。" + vbCrLf + "コントローラがパターン/シーンを再生中で無いか確認の上" + vbCrLf + "再度実行して下さい。"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after DoWork whatever the outcome. The grid is refreshed from RdmDeviceList even after
    ''' a failure. A universe that was not read keeps its earlier devices.
    ''' </summary>
    Private Sub RdmTuStatusBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RdmTuStatusBackgroundWorker.RunWorkerCompleted
        Me.RdmControl.updateRdmDataGridView()
        ' DoWork has returned by the time this handler runs, so ConnectErrorMessage already holds
        ' its final text.
        closeCommunicationWindow()
    End Sub

#End Region

#Region "RDM接続確認通信用バックグラウンドワーカー"

    ''' <summary>
    ''' Same step sequence as the T/U status worker, except that step 3 sends
    ''' sendRdmGetConnectStatus.
    ''' </summary>
    Private Sub RdmConnectStatusBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RdmConnectStatusBackgroundWorker.DoWork

        ' The locals have the same roles as in the T/U status worker: step drives the cases, and
        ' retryCount, rdmUniverse, connectFinished and rdmReceiveFinished track the waits.
        Dim [step] As Integer = 0
        Dim versionValue As Integer = 0
        Dim retryCount As Integer = 0
        Dim rdmUniverse As Integer = 0
        Dim error_flag As Boolean = False
        Dim connectFinished As Boolean = False

        Dim rdmReceiveFinished As Boolean = False
        Dim commandStr As String
        Dim rdmDataSize As Integer() = New Integer(1) {}
        Dim rdmBytes() As Byte

        While True

            Try

                Select Case [step]
                    Case 0
                        farmVersion = connectLediocVersionStr
                        Dim versions As String() = farmVersion.Split(".")
                        ' The version is joined as text, as in the T/U status worker, so "3.1.0"
                        ' gives 310 and passes step 1.
                        versionValue = Integer.Parse(versions(0) + versions(1) + versions(2))
                        If connectType = 0 Then
                            readData = New Byte(5) {}
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            If (readData(1) = 0 And readData(2) = 0 And readData(4) = 0) Then
                                [step] += 1
                                retryCount = 0
                            Else
                                ConnectErrorMessage = "エラーが発生しました。コントローラ、SDカードの確認を行って下さい。"
                                error_flag = True
                                GoTo Cmp
                            End If
                        ElseIf connectType = 1 Then
                            sendEtherGetControllerStatus()
                            connectFinished = False
                            startTimeoutTimer()
                            [step] += 1
                        End If

                    Case 1
                        If versionValue < 310 Then
                            ConnectErrorMessage = "接続中のコントローラはRDM対応バージョンではありません。"
                            error_flag = True
                            GoTo Cmp
                        End If
                        [step] += 1

                    Case 2
                        ' retryCount is not reset on this USB path. It is still 0 from step 0.
                        If connectType = 0 Then
                            [step] += 1
                            rdmUniverse = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lsr") Then
                                        connectFinished = True
                                        rdmReceiveFinished = False
                                        If tcpReceiveData(4) = &H0 And tcpReceiveData(5) = &H0 Then
                                            error_flag = False
                                            [step] += 1
                                            retryCount = 0
                                            rdmUniverse = 0
                                        Else
                                            error_flag = True
                                        End If
                                    End If
                                End If

                                If rdmReceiveFinished Then
                                    startTimeoutTimer()
                                End If

                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If
                            If fTcpTimeout And Not connectFinished Then
                                error_flag = True
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If

                        End If

                    Case 3
                        ' Steps 4 and 5 then wait until the controller no longer reports busy, as
                        ' in the T/U status worker.
                        sendRdmGetConnectStatus()
                        connectFinished = False
                        [step] += 1

                    Case 4
                        If connectType = 0 Then
                            readData = New Byte(5) {}
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            If (readData(1) = 0 And readData(2) = 0 And readData(4) = 0) Then
                                [step] += 1
                                rdmUniverse = 0
                                retryCount = 0
                            Else
                                Thread.Sleep(1000)
                                retryCount += 1
                                ' The run fails on the 701st busy USB reply, after roughly 701 ×
                                ' 1.3 s.
                                If retryCount > 700 Then
                                    error_flag = True
                                    GoTo Cmp
                                End If
                            End If
                        ElseIf connectType = 1 Then
                            sendEtherGetControllerStatus()
                            connectFinished = False
                            startTimeoutTimer()
                            [step] += 1
                        End If

                    Case 5
                        If connectType = 0 Then
                            [step] += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lsr") Then
                                        connectFinished = True
                                        rdmReceiveFinished = False
                                        If tcpReceiveData(4) = &H0 And tcpReceiveData(5) = &H0 Then
                                            error_flag = False
                                            retryCount = 0
                                            rdmUniverse = 0
                                            [step] += 1
                                        Else
                                            ' A busy reply steps back to 4 to resend the status
                                            ' request. When the count reaches 700, the run fails.
                                            retryCount += 1
                                            If retryCount < 700 Then
                                                [step] -= 1
                                            Else
                                                retryCount += 1
                                                If retryCount < 700 Then
                                                    [step] -= 1
                                                Else
                                                    error_flag = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If rdmReceiveFinished Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If
                            ' Timeouts and busy replies share retryCount here as well, with a 1 s
                            ' pause before each resend.
                            If fTcpTimeout And Not connectFinished Then
                                retryCount += 1
                                If retryCount < 700 Then
                                    [step] -= 1
                                    Thread.Sleep(1000)
                                Else
                                    error_flag = True
                                End If
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    Case 6
                        Thread.Sleep(500)
                        ' A half-second pause comes before each device-list request, including the
                        ' second one for universe 1 over Ethernet.
                        sendGetRdmDeviceInfo(rdmUniverse)
                        connectFinished = False
                        startTimeoutTimer()
                        [step] += 1

                    Case 7
                        If connectType = 0 Then
                            readData = New Byte(6) {}
                            ' Over USB both universes are sized and read in this one pass, as in
                            ' the T/U status worker.
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 0, 0, CUShort(readData.Length))   'Get RDM Universe 0 Size
                            rdmDataSize(0) = Common.byteToInt16(readData, 3, True)
                            System.Threading.Thread.Sleep(100)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 1, 0, CUShort(readData.Length))   'Get RDM Universe 1 Size
                            rdmDataSize(1) = Common.byteToInt16(readData, 3, True)
                            System.Threading.Thread.Sleep(100)
                            rdmBytes = New Byte(rdmDataSize(0) - 1) {}
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 0)   'Get RDM Universe 0 Object
                            System.Threading.Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(rdmBytes)
                            If rdmBytes(rdmBytes.Length - 2) = 0 Then
                                error_flag = True
                                GoTo Cmp
                            End If
                            analyzeRdmObject(rdmBytes, 0, False)
                            System.Threading.Thread.Sleep(100)
                            rdmBytes = New Byte(rdmDataSize(1) - 1) {}
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 1)   'Get RDM Universe 1 Object
                            System.Threading.Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(rdmBytes)
                            If rdmBytes(rdmBytes.Length - 2) = 0 Then
                                error_flag = True
                                GoTo Cmp
                            End If
                            analyzeRdmObject(rdmBytes, 1, False)
                            [step] += 1
                            retryCount = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lur") Then
                                        ' The reply must carry 1 in its second-to-last byte and
                                        ' echo the requested universe at byte 4. Anything else
                                        ' ends the run.
                                        If tcpReceiveData(tcpReceiveData.Length - 2) = &H1 And tcpReceiveData(4) = rdmUniverse Then
                                            analyzeRdmObject(tcpReceiveData, rdmUniverse, True)
                                            rdmUniverse += 1
                                            If rdmUniverse >= 2 Then
                                                [step] += 1
                                            Else
                                                ' Goes back to step 6, which requests universe 1.
                                                [step] -= 1
                                            End If
                                        Else
                                            error_flag = True
                                        End If
                                    End If
                                End If
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If

                            ' Unlike the T/U status worker, running out of time while waiting for
                            ' a device list is not retried here. It ends the run.
                            If fTcpTimeout And Not connectFinished Then
                                error_flag = True
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    Case 8
                        GoTo Cmp

                End Select

                Thread.Sleep(300)

                If fConnectEther = False And myDeviceDetected = False Then
                    error_flag = True
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    fSimulateStartNoError = False
                    Exit While
                End If

            Catch ex As Exception
                error_flag = True
                GoTo Cmp
            End Try
        End While

Cmp:
        If Not error_flag Then
            ' Success text for the connection check. A specific failure text set earlier is kept
            ' in the Else branch, as in the other workers.
            ConnectErrorMessage = "RDM 接続監視通信が完了しました。"
        Else
            If ConnectErrorMessage.Equals("") Then
                ConnectErrorMessage = "RDM 接続監視通信に失敗しました。" + vbCrLf + "コントローラがパターン/シーンを再生中で無いか確認の上" + vbCrLf + "再度実行して下さい。"
            End If
        End If
    End Sub

    Private Sub RdmConnectStatusBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RdmConnectStatusBackgroundWorker.RunWorkerCompleted
        ' The grid is refreshed from RdmDeviceList whatever the outcome, and then the
        ' communication window is closed.
        Me.RdmControl.updateRdmDataGridView()
        closeCommunicationWindow()
    End Sub

#End Region

#Region "RDMデバイスラベル取得通信用バックグラウンドワーカー"

    ''' <summary>
    ''' The order differs from the other two workers. The label request is sent in step 3 and its
    ''' acceptance awaited in step 4. The busy status is then polled in steps 5 and 6, and the
    ''' device lists are read in steps 7 and 8.
    ''' </summary>
    Private Sub RdmGetDeviceLabelBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RdmGetDeviceLabelBackgroundWorker.DoWork

        ' The locals are the same as in the other workers, but the step numbers run to 9 because
        ' the label request and its reply come before the busy wait.
        Dim [step] As Integer = 0
        Dim versionValue As Integer = 0
        Dim retryCount As Integer = 0
        Dim rdmUniverse As Integer = 0
        Dim error_flag As Boolean = False
        Dim connectFinished As Boolean = False

        Dim rdmReceiveFinished As Boolean = False
        Dim commandStr As String
        Dim rdmDataSize As Integer() = New Integer(1) {}
        Dim rdmBytes() As Byte


        While True

            Try

                Select Case [step]
                    Case 0
                        farmVersion = connectLediocVersionStr
                        Dim versions As String() = farmVersion.Split(".")
                        versionValue = Integer.Parse(versions(0) + versions(1) + versions(2))
                        If connectType = 0 Then
                            readData = New Byte(5) {}
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            If (readData(1) = 0 And readData(2) = 0 And readData(4) = 0) Then
                                [step] += 1
                                retryCount = 0
                            Else
                                ConnectErrorMessage = "エラーが発生しました。コントローラ、SDカードの確認を行って下さい。"
                                error_flag = True
                                GoTo Cmp
                            End If
                        ElseIf connectType = 1 Then
                            sendEtherGetControllerStatus()
                            connectFinished = False
                            startTimeoutTimer()
                            [step] += 1
                        End If

                    Case 1
                        If versionValue < 310 Then
                            ConnectErrorMessage = "接続中のコントローラはRDM対応バージョンではありません。"
                            error_flag = True
                            GoTo Cmp
                        End If
                        [step] += 1

                    Case 2
                        ' Over USB, retryCount is not reset here. It is still 0 from step 0, and
                        ' step 5 counts busy replies from there.
                        If connectType = 0 Then
                            [step] += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lsr") Then
                                        connectFinished = True
                                        rdmReceiveFinished = False
                                        If tcpReceiveData(4) = &H0 And tcpReceiveData(5) = &H0 Then
                                            error_flag = False
                                            retryCount = 0
                                            [step] += 1
                                        Else
                                            error_flag = True
                                        End If
                                    End If
                                End If

                                If rdmReceiveFinished Then
                                    startTimeoutTimer()
                                End If

                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If
                            If fTcpTimeout And Not connectFinished Then
                                error_flag = True
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    Case 3
                        ' Over Ethernet the timer started here bounds the wait for the acceptance
                        ' reply in step 4. Over USB, step 4 moves on without using it.
                        sendRdmGetDeviceLabel()
                        connectFinished = False
                        startTimeoutTimer()
                        [step] += 1

                    Case 4
                        If connectType = 0 Then
                            ' Over USB, no acceptance reply is read. The busy poll in step 5
                            ' follows directly.
                            [step] += 1
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' "*Lle" is the label reply. Byte 4 must be 1 for the request
                                    ' to count as accepted.
                                    If commandStr.Equals("*Lle") Then
                                        connectFinished = True
                                        rdmReceiveFinished = False
                                        If tcpReceiveData(4) = &H1 Then
                                            [step] += 1
                                        Else
                                            error_flag = True
                                        End If
                                    End If

                                    ' These lines sit inside the length check. So the timer
                                    ' restart and the clearing of fEtherReceived happen only for
                                    ' messages at least four bytes long.
                                    If rdmReceiveFinished Then
                                        startTimeoutTimer()
                                    End If
                                    fEtherReceived = False
                                Else
                                    ' Reached when a message arrived but was shorter than four
                                    ' bytes.
                                    If Not fConnectEther Then
                                        error_flag = True
                                    End If
                                End If
                            End If
                            ' A timeout while awaiting the label reply ends the run, and it is not
                            ' retried.
                            If fTcpTimeout And Not connectFinished Then
                                error_flag = True
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    Case 5
                        If connectType = 0 Then
                            readData = New Byte(5) {}
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H1, 0, 0, CUShort(readData.Length))
                            ' The busy poll over USB works as in the other workers: six status
                            ' bytes, and bytes 1, 2 and 4 must be zero.
                            If (readData(1) = 0 And readData(2) = 0 And readData(4) = 0) Then
                                [step] += 1
                                retryCount = 0
                            Else
                                Thread.Sleep(1000)
                                retryCount += 1
                                ' The run fails on the 701st busy reply. With the 1 s sleep and
                                ' this worker's 100 ms loop pause, that is roughly 701 × 1.1 s,
                                ' about 13 minutes.
                                If retryCount > 700 Then
                                    error_flag = True
                                    GoTo Cmp
                                End If
                            End If
                        ElseIf connectType = 1 Then
                            ' Each entry sends a fresh status request, including each time step 6
                            ' steps back to resend.
                            sendEtherGetControllerStatus()
                            connectFinished = False
                            startTimeoutTimer()
                            [step] += 1
                        End If

                    Case 6
                        If connectType = 0 Then
                            [step] += 1
                            ' rdmUniverse is reset to 0 before the list fetch in step 7.
                            rdmUniverse = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lsr") Then
                                        connectFinished = True
                                        rdmReceiveFinished = False
                                        If tcpReceiveData(4) = &H0 And tcpReceiveData(5) = &H0 Then
                                            error_flag = False
                                            rdmUniverse = 0
                                            retryCount = 0
                                            [step] += 1
                                        Else
                                            ' Busy replies and timeouts share retryCount. Stepping
                                            ' back to 5 resends the status request.
                                            retryCount += 1
                                            If retryCount < 700 Then
                                                [step] -= 1
                                            Else
                                                error_flag = True
                                            End If
                                        End If
                                    End If
                                End If
                                If rdmReceiveFinished Then
                                    startTimeoutTimer()
                                End If
                                fEtherReceived = False
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If
                            If fTcpTimeout And Not connectFinished Then
                                retryCount += 1
                                If retryCount < 700 Then
                                    [step] -= 1
                                    ' A 1 s pause comes before the status request is resent after
                                    ' a timeout.
                                    Thread.Sleep(1000)
                                Else
                                    error_flag = True
                                End If
                            End If
                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    Case 7
                        ' The pause is longer than in the other workers.
                        Thread.Sleep(1000)
                        ' Requests the list for rdmUniverse: 0 first, and 1 when step 8 returns
                        ' here over Ethernet.
                        sendGetRdmDeviceInfo(rdmUniverse)
                        connectFinished = False
                        startTimeoutTimer()
                        [step] += 1

                    Case 8
                        If connectType = 0 Then
                            ' Over USB both universes' sizes and lists are read in one pass, as
                            ' the other workers do.
                            readData = New Byte(6) {}
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 0, 0, CUShort(readData.Length))   'Get RDM Universe 0 Size
                            rdmDataSize(0) = Common.byteToInt16(readData, 3, True)
                            System.Threading.Thread.Sleep(100)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, &H69, 1, 0, CUShort(readData.Length))   'Get RDM Universe 1 Size
                            rdmDataSize(1) = Common.byteToInt16(readData, 3, True)
                            System.Threading.Thread.Sleep(100)
                            rdmBytes = New Byte(rdmDataSize(0) - 1) {}
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 0)   'Get RDM Universe 0 Object
                            ' No pause separates the vendor request and the bulk read for universe
                            ' 0. Universe 1 below has a 100 ms pause there.
                            myWinUsbDevice.ReadViaBulkTransfer(rdmBytes)
                            If rdmBytes(rdmBytes.Length - 2) = 0 Then
                                error_flag = True
                                GoTo Cmp
                            End If
                            ' Universe 0 is stored at once, so a later failure on universe 1 still
                            ' leaves universe 0's new list in place.
                            analyzeRdmObject(rdmBytes, 0, False)
                            System.Threading.Thread.Sleep(100)
                            rdmBytes = New Byte(rdmDataSize(1) - 1) {}
                            myWinUsbDevice.Do_Control_VendorRequest(&H69, 1)   'Get RDM Universe 1 Object
                            System.Threading.Thread.Sleep(100)
                            myWinUsbDevice.ReadViaBulkTransfer(rdmBytes)
                            If rdmBytes(rdmBytes.Length - 2) = 0 Then
                                error_flag = True
                                GoTo Cmp
                            End If
                            analyzeRdmObject(rdmBytes, 1, False)
                            [step] += 1
                            retryCount = 0
                        ElseIf connectType = 1 Then
                            updateEtherReceiveData()
                            If fEtherReceived Then
                                rdmReceiveFinished = True
                                If tcpReceiveData.Length >= 4 Then
                                    commandStr = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If commandStr.Equals("*Lur") Then
                                        If tcpReceiveData(tcpReceiveData.Length - 2) = &H1 And tcpReceiveData(4) = rdmUniverse Then
                                            analyzeRdmObject(tcpReceiveData, rdmUniverse, True)
                                            rdmUniverse += 1
                                            If rdmUniverse >= 2 Then
                                                [step] += 1
                                            Else
                                                ' Goes back to step 7, which requests universe 1.
                                                [step] -= 1
                                            End If
                                        Else
                                            error_flag = True
                                        End If
                                    End If
                                End If
                            Else
                                If Not fConnectEther Then
                                    error_flag = True
                                End If
                            End If

                            ' A timeout in the list wait ends the run here. It is not retried, as
                            ' in the connection-check worker.
                            If fTcpTimeout And Not connectFinished Then
                                error_flag = True
                            End If

                            If error_flag = True Then
                                GoTo Cmp
                            End If
                        End If

                    Case 9
                        ' createRdmDataGridView runs here, before updateRdmDataGridView in
                        ' RunWorkerCompleted.
                        Me.RdmControl.createRdmDataGridView()

                        ' Jumps to Cmp with error_flag still false, which gives the success
                        ' message.
                        GoTo Cmp

                End Select

                ' This worker pauses 100 ms between steps; the other two pause 300 ms.
                Thread.Sleep(100)

                If fConnectEther = False And myDeviceDetected = False Then
                    error_flag = True
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    ' fSimulateStartNoError is cleared only when the connection is lost.
                    fSimulateStartNoError = False
                    Exit While
                End If

            Catch ex As Exception
                error_flag = True
                GoTo Cmp
            End Try
        End While

Cmp:
        If Not error_flag Then
            ConnectErrorMessage = "RDM デバイスラベル取得通信が完了しました。"
        Else
            If ConnectErrorMessage.Equals("") Then
                ConnectErrorMessage = "RDM デバイスラベル取得通信に失敗しました。" + vbCrLf + "コントローラがパターン/シーンを再生中で無いか確認の上" + vbCrLf + "再度実行して下さい。"
            End If
        End If

    End Sub

    Private Sub RdmGetDeviceLabelBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RdmGetDeviceLabelBackgroundWorker.RunWorkerCompleted
        ' On success this follows the createRdmDataGridView call made in step 9. On failure the
        ' grid is refreshed without being recreated.
        Me.RdmControl.updateRdmDataGridView()
        closeCommunicationWindow()
    End Sub

#End Region

    ''' <summary>
    ''' Replaces the device list of one universe with the records parsed from a raw reply.
    ''' </summary>
    Private Sub analyzeRdmObject(ByVal dat() As Byte, ByVal univ As Integer, ByVal fSkipDataSize As Boolean, Optional fReadLocal As Boolean = False)

        ' 5 skips the four-byte Ethernet command code and the universe byte at index 4. 7 is used
        ' for USB buffers and 4 for local data. fReadLocal takes precedence over fSkipDataSize.
        Dim dataIndex As Integer = If(fReadLocal, 4, If(fSkipDataSize, 5, 7))
        ' RdmDeviceList must already hold one list per universe passed in. The workers only pass 0
        ' and 1.
        Dim deviceList As List(Of RdmDeviceObject) = RdmDeviceList(univ)

        ' The universe's list is emptied first, so devices from an earlier read never linger. A
        ' reply with no complete record leaves the list empty.
        deviceList.Clear()

        ' Nothing in this loop changes dataIndex except readBytes, so the loop ends only if
        ' readBytes moves it forward. A tail shorter than 42 bytes is never parsed, such as the
        ' trailing flag bytes of a reply.
        While (dat.Length - dataIndex) >= 42
            ' Each record gets a new object, so list entries share no state.
            Dim deviceObject As New RdmDeviceObject
            ' readBytes reads one record starting at dataIndex. The loop calls it only when at
            ' least 42 bytes remain.
            deviceObject.readBytes(dat, dataIndex)
            ' Records are appended in buffer order, so the list keeps the device order of the
            ' reply.
            deviceList.Add(deviceObject)
        End While

    End Sub

End Class
