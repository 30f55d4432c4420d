' Uploads a project's data files to a connected controller from a background worker, over either a
' WinUSB control channel (connectType 0) or a TCP link (connectType 1). One Select Case on
' sendStep acts as a state machine. Most stages read a file into byteBuffer, send it one block at
' a time through a dedicated send helper, and then poll for an acknowledgement before sending the
' next block or moving on. Optional stages are entered or skipped by comparing romVer, taken from
' the controller's version string, and convertTargetLediocVersion. The loop ends through Exit Do
' on completion, error, timeout or disconnection, and ConnectErrorMessage keeps the text for the
' caller.
Imports System.ComponentModel
Imports System.Threading
Imports System.Text
Imports System.IO


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "★　送信処理系関数 バックグランドスレッド (対CT)★"
    ''' <summary>
    ''' fProcess is never set to False, so the loop can only be left through Exit Do. Each pass runs
    ''' exactly one Case, so a sending case and the polling case after it alternate across passes.
    ''' The form fields read here (connectType, fEtherReceived, tcpReceiveData, fTcpTimeout,
    ''' fConnectEther, myDeviceDetected, byteBuffer) are set by other members. That is why every
    ''' send is followed by startTimeoutTimer and then a poll, and why this order must not change.
    ''' </summary>
    Private Sub SendProjectBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles SendProjectBackgroundWorker.DoWork
        ' Becomes True when the reply code expected for the current request has arrived. Every
        ' sending case clears it again. The TCP polling cases treat fTcpTimeout as a failure only
        ' while this flag is still False.
        Dim fAckComplete As Boolean
        ' Set by any failing check. After the loop it selects the error branch that writes
        ' ConnectErrorMessage instead of the completion text.
        Dim fError As Boolean

        Dim fProcess As Boolean = True
        fError = False
        ' Current stage of the state machine, starting at 0. No Case exists for 8, 9 or 71 to 99.
        ' Cases 100 and 101 are a shared block-transfer pair for the pack files; they return to
        ' the step stored in dataMaxNum.
        Dim sendStep As Integer = 0
        ' Position in whichever file list is being sent: patterns, scenes, DAY files, chase, SMPTE
        ' or RDM. It is reset to 0 at the start of each list and is also passed to some send
        ' helpers as the file number.
        Dim sendDayNum As Integer
        ' The controller version as a plain integer, compared against 206, 230, 260 and 310 to
        ' gate the optional stages.
        Dim romVer As Integer
        ' Largest number of bytes sent in one block. It sets both the size of each slice and the
        ' block count of every file.
        Dim lanPacketSize As Integer

        '送信用

        Dim lastDataSize As Integer
        ' Blocks already sent for the current file. It is counted up before each send, so the
        ' helper receives a 1-based block number. A poll case compares it with sendBlockSize to
        ' decide whether the file is finished.
        Dim sendDataCount As Integer
        ' Offset into byteBuffer where the next block starts. It is moved forward by the size just
        ' sent.
        Dim readOnlyIndex As Integer
        Dim receiveCode As String
        Dim sendCode As String

        ' Number of blocks the current file needs, which is its byte count divided by
        ' lanPacketSize and rounded up.
        Dim sendBlockSize As Integer
        ' Step that Case 101 jumps to after the last block of a pack file. It is set by each of
        ' Cases 62 to 67 to the next step in that sequence.
        Dim dataMaxNum As Integer
        Dim dataMaxFilePath As String
        ' Passed unchanged to sendFileData with each pack-file block. Cases 62 and 64 set it to
        ' True; Cases 63, 65, 66 and 67 set it to False.
        Dim fIndexComplete As Boolean
        Dim dataMaxFiles() As String
        ' Sorted working list of pattern, scene, SMPTE or RDM files. It is cleared and refilled at
        ' the start of each of those stages.
        Dim filePathList As List(Of String)
        ' The block character, send code and expected reply code for the pack file being sent
        ' through Cases 100 and 101, all set together by Cases 62 to 67.
        Dim id As Char, dataMaxReceiveCode As String, dataMaxSendCode As String

        'オプション設定
        Dim lastYear As Integer
        Dim lastMonth As Integer

        ' True while the last received message did not match the reply code expected by the
        ' current step. In that case the timeout timer is restarted.
        Dim fFalseReceived As Boolean
        ' Counts consecutive failed USB status reads and TCP timeouts. It is reset to 0 after each
        ' successful USB read.
        Dim falseReceviedCount As Integer

        sendCode = ""
        dataMaxFiles = Nothing
        filePathList = New List(Of String)
        lastYear = 0
        lastMonth = 0
        dataMaxFilePath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        fFalseReceived = False
        falseReceviedCount = 0
        ' Read once here, so every block in this run has the same maximum size.
        lanPacketSize = getLanPacketSize()

        romVer = 0
        dataMaxSendCode = ""
        dataMaxReceiveCode = ""
        dataMaxNum = 0
        fIndexComplete = False
        dataMaxFilePath = filePath.Substring(0, dataMaxFilePath.LastIndexOf("\"c))

        ' Cleared so that the code after the loop can tell whether a step already stored a
        ' specific message. If none did, a generic error text is chosen there.
        ConnectErrorMessage = ""

        'プロジェクトデータを送信

        Do While fProcess 'Applicationを終了するまで繰り返し


            ' Any exception raised inside a step ends the transfer with fError set. Examples are a
            ' missing file, a version string with fewer than three parts, or a short file name in
            ' Case 35.
            Try


                ' Cases fall into three groups. Preparation cases choose files and compute block
                ' counts. Sending cases call a helper and start the timer. Polling cases wait for
                ' the reply and move sendStep forward, back by one for the next block, or back by
                ' two for the next file.
                Select Case sendStep

                    Case 0
                        '接続と日付あわせ                            

                        farmVersion = connectLediocVersionStr

                        Dim versionNumStrArr() As String
                        versionNumStrArr = farmVersion.Split("."c)
                        ' Joins the first three dot-separated parts of the version and parses the
                        ' result. For example, "3.1.0" becomes "310" and then 310. If the string
                        ' has fewer than three parts, an exception is thrown and the transfer
                        ' fails at step 0.
                        romVer = Integer.Parse(versionNumStrArr(0) + versionNumStrArr(1) + versionNumStrArr(2))  '比較用 数字に変換


                        ' For USB, step 0 itself reads the device status. A reply with bytes 1 and
                        ' 2 both zero moves straight on, and Case 1 then passes through for USB.
                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            ' Non-zero status bytes are retried on the next pass with no delay
                            ' here. Only the 200 ms wait after the Select slows these retries
                            ' down.
                            If (readData(1) = 0) And (readData(2) = 0) Then
                                sendStep += 1
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                ' The transfer is abandoned on the 201st consecutive non-zero
                                ' status read. Exit Do runs at once, so the disconnection check at
                                ' the bottom is skipped.
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf Me.connectType = 1 Then

                            ' Over TCP, step 0 only sends the status request and starts the timer.
                            ' Case 1 then waits for the reply.
                            sendEtherGetControllerStatus()
                            fAckComplete = False
                            startTimeoutTimer()
                            sendStep += 1

                        End If

                    Case 1

                        If Me.connectType = 0 Then   'LPT接続時
                            sendStep += 1
                        ElseIf Me.connectType = 1 Then   'LAN接続時_ソケット

                            ' Case 1 relies on this call to update fEtherReceived and
                            ' tcpReceiveData. Those flags are read right after it.
                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                ' The first four bytes are read as ASCII. Only the "*Lsr" reply
                                ' counts as the acknowledgement; any other message leaves
                                ' fFalseReceived True.
                                If tcpReceiveData.Length >= 4 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    If receiveCode.Equals("*Lsr") = True Then
                                        fAckComplete = True
                                        fFalseReceived = False

                                        '※仮　0でない場合には、コントローラにまだSDメニューが表示されSDセットが必要
                                        '0以外ならループに戻る　0の場合に次の処理へ
                                        If (tcpReceiveData(4) = 0) And (tcpReceiveData(5) = 0) Then
                                            fError = False
                                            sendStep += 1
                                        Else
                                            fError = True
                                        End If

                                    End If
                                End If

                                ' A message that arrives but is not the expected reply restarts
                                ' the timer, so the timeout is measured again from that moment.
                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                ' When nothing was received and the TCP connection flag is down,
                                ' the step fails. It does not wait for the timeout.
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            ' After a timeout with no acknowledgement, the counter goes up and
                            ' fError is set, and the check below leaves the loop.
                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If

                        End If


                    ' Announces the start of the project transfer. The acknowledgement is awaited
                    ' in Case 3.
                    Case 2

                        'プロジェクト開始データ送信
                        sendProjectStart()

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 3

                        ' Every USB polling case from here on follows the same pattern. It sets
                        ' byte 1 of a fresh six-byte buffer, waits 20 ms, reads the status, and
                        ' treats bytes 1 and 2 both being zero as an acknowledgement.
                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                sendStep += 1
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 4 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' The start request is accepted only when the "*Lcs" reply
                                    ' carries status 1 at index 4. Another status leaves the step
                                    ' unchanged.
                                    If receiveCode.Equals("*Lcs") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If tcpReceiveData(4) = 1 Then
                                            fError = False
                                            sendStep += 1
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    Case 4

                        'ファイルデータ読み込み
                        readFile(filePath, -1)

                        ' Loads the main project file named by filePath into byteBuffer and resets
                        ' the block counters. The chunking that follows runs on byteBuffer.
                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count

                        ' The division rounds down and the check below adds the partial block. For
                        ' 2500 bytes and a packet size of 1024: 2500 \ 1024 = 2, and 2 × 1024 =
                        ' 2048 < 2500, so there are 3 blocks of 1024, 1024 and 452 bytes. A packet
                        ' size of 0 throws here and ends the transfer.
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep += 1


                    Case 5

                        Dim sendSize As Integer

                        ' Sends whatever is left, capped at one packet. An empty file still leads
                        ' to one call with size 0, after which sendDataCount (1) ≥ sendBlockSize
                        ' (0) ends the file.
                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' The helper receives the whole buffer together with the offset, the
                        ' length, the 1-based block number and the total block count, and picks
                        ' out its slice from these.
                        sendProjectData(byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 6

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            ' After a USB acknowledgement, the last block moves on to Case 7.
                            ' Otherwise the step goes back to Case 5 to send the next block.
                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Block replies use a five-character code, with the status at
                                    ' index 5. Status 1 and status 2 are both accepted as an
                                    ' acknowledgement.
                                    If receiveCode.Equals("*Lcds") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            ' Only this step clears fTcpTimeout directly after an
                                            ' accepted block. Other steps rely on the next
                                            ' startTimeoutTimer call.
                                            fTcpTimeout = False
                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    Case 7

                        ' Adds 3 so that the next pass runs Case 10, since there are no cases 8
                        ' and 9.
                        sendStep += 3

                    ' Individual pattern files are sent only to targets below version 4. For
                    ' version 4 and above, the step jumps straight to the scene stage, Case 14,
                    ' which makes the same check.
                    Case 10

                        '全てのパターンのパスを取得
                        If convertTargetLediocVersion >= 4 Then
                            sendStep += 4
                        Else
                            sendDayNum = 0
                            ' "PATTERN*" also matches the pack files, left out here, and the
                            ' PATTERN_MAX file removed below. Files are numbered in name order, so
                            ' PATTERN003 goes as 3 (GetFiles returns the file system's order).
                            dataMaxFiles = System.IO.Directory.GetFiles(dataMaxFilePath + "\Pattern", "PATTERN*")
                            Array.Sort(dataMaxFiles, StringComparer.Ordinal)
                            filePathList.Clear()
                            filePathList.AddRange(dataMaxFiles)
                            filePathList.RemoveAll(Function(f) System.IO.Path.GetFileName(f).Contains("_PACK"))


                            'パターン最大設定ファイル削除
                            For i As Integer = 0 To filePathList.Count - 1 Step 1
                                ' Only the first name containing PATTERN_MAX is removed, and Exit
                                ' For stops the loop before the shifted indexes could be misread.
                                If filePathList.Item(i).IndexOf("PATTERN_MAX") >= 0 Then
                                    filePathList.RemoveAt(i)
                                    Exit For
                                End If
                            Next

                            ' An empty list skips Cases 11 to 13 and goes to Case 14.
                            If filePathList.Count > 0 Then
                                sendStep += 1
                            Else
                                sendStep += 4
                            End If
                        End If


                    Case 11

                        ' Case 11 is entered again after each file finishes. Once sendDayNum
                        ' reaches the list size, it jumps to Case 14.
                        If (sendDayNum >= filePathList.Count) Then

                            sendStep += 3
                        Else
                            'ファイルデータ読み込み
                            readFile(filePathList.Item(sendDayNum), -1)

                            lastDataSize = byteBuffer.Count
                            sendBlockSize = lastDataSize \ lanPacketSize
                            If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1


                            sendDataCount = 0
                            readOnlyIndex = 0
                            ' The counter is increased before the send, so sendPatternData in Case
                            ' 12 receives a 1-based file number. For the first file in the list it
                            ' receives 1.
                            sendDayNum += 1
                            sendStep += 1

                        End If


                    Case 12

                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' All blocks of one pattern file go with the same file number, and the
                        ' block counters restart for each file.
                        sendPatternData(sendDayNum, byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 13

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            ' Going back by 2 returns to Case 11 to load the next pattern file.
                            ' Going back by 1 returns to Case 12 for the next block of the same
                            ' file.
                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    sendStep -= 2
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' The pattern reply code is "*Lcps". Status 1 or 2 at index 5
                                    ' moves the transfer on, in the same way as the USB branch
                                    ' above.
                                    If receiveCode.Equals("*Lcps") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep -= 2
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    Case 14

                        '全てのシーンのパスを取得
                        If convertTargetLediocVersion >= 4 Then
                            ' Targets of version 4 and above skip the individual scene files and
                            ' go to the DMX patch stage, Case 18.
                            sendStep += 4
                        Else
                            sendDayNum = 0
                            ' Lists the SCENE* files in ordinal name order, then drops pack files
                            ' and the first SCENE_MAX entry, as the pattern stage does.
                            dataMaxFiles = System.IO.Directory.GetFiles(dataMaxFilePath + "\Scene", "SCENE*")
                            Array.Sort(dataMaxFiles, StringComparer.Ordinal)
                            filePathList.Clear()
                            filePathList.AddRange(dataMaxFiles)
                            filePathList.RemoveAll(Function(f) System.IO.Path.GetFileName(f).Contains("_PACK"))

                            'シーン最大設定ファイル削除
                            For i As Integer = 0 To filePathList.Count - 1 Step 1
                                If filePathList.Item(i).IndexOf("SCENE_MAX") >= 0 Then
                                    filePathList.RemoveAt(i)
                                    Exit For
                                End If
                            Next

                            If filePathList.Count > 0 Then
                                sendStep += 1
                            Else
                                sendStep += 4
                            End If
                        End If

                    Case 15
                        ' When every scene file has been sent, the step adds 3 to go to Case 18.
                        If (sendDayNum >= filePathList.Count) Then

                            sendStep += 3
                        Else
                            'ファイルデータ読み込み
                            readFile(filePathList.Item(sendDayNum), -1)

                            lastDataSize = byteBuffer.Count
                            sendBlockSize = lastDataSize \ lanPacketSize
                            If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1


                            sendDataCount = 0
                            readOnlyIndex = 0
                            sendDayNum += 1
                            sendStep += 1

                        End If

                    Case 16

                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' As with patterns, the scene number passed here is 1-based, because
                        ' sendDayNum was already increased in Case 15.
                        sendSceneData(sendDayNum, byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 17

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' Going back by 2 returns to Case 15 for the next scene file.
                                    ' Going back by 1 returns to Case 16 for the next block.
                                    sendStep -= 2
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Scene blocks are acknowledged with "*Lcss" and status 1 or 2
                                    ' at index 5.
                                    If receiveCode.Equals("*Lcss") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep -= 2
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    Case 18

                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Setup\DMX_PATCH.DAT", -1)

                        ' Setup\DMX_PATCH.DAT is sent through Cases 18 to 20 with the usual block
                        ' counters. A missing file raises an exception, which ends the transfer.
                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count

                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep += 1


                    Case 19

                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        sendDmxPatchData(byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 20

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' After the last DMX patch block the step moves on to the
                                    ' group file in Case 21. Otherwise it returns to Case 19.
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' DMX patch blocks are acknowledged with "*Lcxs".
                                    If receiveCode.Equals("*Lcxs") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    Case 21

                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Setup\GROUP.DAT", -1)

                        readOnlyIndex = 0
                        sendDataCount = 0

                        lastDataSize = byteBuffer.Count
                        ' The / operator gives a Double, which is rounded when stored as an
                        ' Integer. The check below still gives the rounded-up block count. For
                        ' 1800 / 1024 = 1.76, the result rounds to 2 and 2048 ≥ 1800, so no block
                        ' is added. For 1500 / 1024, the result rounds to 1 and a second block is
                        ' added.
                        sendBlockSize = lastDataSize / lanPacketSize

                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep += 1


                    Case 22

                        Dim sendSize As Integer
                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' Sends one slice of Setup\GROUP.DAT. Case 23 waits for its
                        ' acknowledgement.
                        sendGroupData(byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 23

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' After the last group block the step goes to the RGB offset
                                    ' file in Case 24. Otherwise it returns to Case 22.
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If
                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Group blocks are acknowledged with "*Lcgs".
                                    If receiveCode.Equals("*Lcgs") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 24

                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Setup\RGB_OFFSET.DAT", -1)


                        ' Setup\RGB_OFFSET.DAT is sent through Cases 24 to 26 with fresh block
                        ' counters.
                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep += 1

                    Case 25

                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        sendRgbOffsetData(byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 26

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' After the last RGB offset block the step moves to Case 27.
                                    ' Otherwise it returns to Case 25.
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' RGB offset blocks are acknowledged with "*Lcos".
                                    If receiveCode.Equals("*Lcos") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 27
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Setup\KIKAN.DAT", -1)

                        ' Setup\KIKAN.DAT is read and split into blocks in the same way, then sent
                        ' through Cases 28 and 29.
                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1
                        sendStep += 1

                    Case 28

                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' sendKikanData receives the shared buffer, offset, length and block
                        ' numbers, like the other file helpers.
                        sendKikanData(byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 29

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' After the last block the step goes to Case 30. Otherwise it
                                    ' returns to Case 28.
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' KIKAN blocks are acknowledged with "*Lcks".
                                    If receiveCode.Equals("*Lcks") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 30

                        'Youbi.dat
                        sendYoubiData()

                        ' sendYoubiData takes no buffer or block arguments, so this stage is a
                        ' single request with one acknowledgement in Case 31.
                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 31

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ
                                sendStep += 1

                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    If receiveCode.Equals("*Lcys") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        ' Only status 1 is accepted here. This step has no retry
                                        ' counter: in the check below, any error or an
                                        ' unacknowledged timeout ends the transfer immediately.
                                        If (tcpReceiveData(5) = 1) Then
                                            sendStep += 1
                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If (fError) Or (fTcpTimeout And (fAckComplete = False)) Then   '6秒タイムアウトの場合
                                fError = True
                                Exit Do

                            End If
                        End If

                    Case 32
                        'setup.dat
                        sendSetupData()

                        ' sendSetupData is also a single request, acknowledged in Case 33.
                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 33

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                sendStep += 1

                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' The setup request is acknowledged with "*Lcus" and status 1
                                    ' at index 5.
                                    If receiveCode.Equals("*Lcus") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Then
                                            sendStep += 1
                                            fError = False

                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 34

                        '日数分繰り返し
                        sendDayNum = 0

                        ' DAY* files are not sorted here, so they are sent in the order GetFiles
                        ' returns them. This stage has no version check.
                        dataMaxFiles = System.IO.Directory.GetFiles(dataMaxFilePath + "\Setup", "DAY*")


                        ' With no DAY files, the step adds 3 to go to Case 37 and skips Cases 35
                        ' and 36.
                        If dataMaxFiles.Length > 0 Then
                            sendStep += 1
                        Else
                            sendStep += 3
                        End If

                    Case 35

                        ' Month and year come from fixed positions counted back from the end of
                        ' the full path. For a name ending in MMYY and a four-character extension
                        ' such as .DAT, Length-8 selects MM and Length-6 selects YY. A name too
                        ' short for this throws, which ends the transfer.
                        lastMonth = CInt(dataMaxFiles(sendDayNum).Substring(dataMaxFiles(sendDayNum).Length - 8, 2))
                        lastYear = CInt(dataMaxFiles(sendDayNum).Substring(dataMaxFiles(sendDayNum).Length - 6, 2))

                        ' Only the parsed month and year are passed on, and the file contents are
                        ' not read at this step.
                        sendTokuteiData(lastMonth, lastYear)

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 36

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                ' Moves to the next DAY file. After the last one the step goes to
                                ' Case 37; otherwise it returns to Case 35 to send the next month.
                                sendDayNum += 1

                                If sendDayNum >= dataMaxFiles.Length Then
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Each month is acknowledged with "*Lczs" and status 1. As in
                                    ' Case 31, any error or timeout here exits with no retry.
                                    If receiveCode.Equals("*Lczs") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Then
                                            sendDayNum += 1

                                            If sendDayNum >= dataMaxFiles.Length Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If (fError) Or (fTcpTimeout And (fAckComplete = False)) Then   '6秒タイムアウトの場合
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 37
                        ' Chase files are sent one by one only to targets below version 4.
                        ' Otherwise the step adds 4 and goes to the SMPTE stage, Case 41.
                        If convertTargetLediocVersion >= 4 Then
                            sendStep += 4
                        Else
                            sendDayNum = 0
                            ' The pack files are left out; the loop reads dataMaxFiles directly.
                            dataMaxFiles = System.IO.Directory.GetFiles(dataMaxFilePath + "\Chase", "CHASE*")
                            ' This stage keeps its list in dataMaxFiles instead of filePathList,
                            ' and no CHASE_MAX entry is removed.
                            dataMaxFiles = Array.FindAll(dataMaxFiles, Function(f) Not System.IO.Path.GetFileName(f).Contains("_PACK"))
                            Array.Sort(dataMaxFiles, StringComparer.Ordinal)

                            If dataMaxFiles.Length > 0 Then
                                sendStep += 1
                            Else
                                sendStep += 4
                            End If
                        End If


                    Case 38

                        ' Once every chase file has been sent, the step adds 3 to go to Case 41.
                        ' Otherwise the file at sendDayNum is loaded.
                        If sendDayNum >= dataMaxFiles.Count Then
                            sendStep += 3
                        Else
                            'ファイルデータ読み込み
                            readFile(dataMaxFiles(sendDayNum), -1)

                            lastDataSize = byteBuffer.Count
                            sendBlockSize = lastDataSize \ lanPacketSize
                            If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                            sendDataCount = 0
                            readOnlyIndex = 0

                            sendStep += 1
                        End If

                    Case 39
                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' Unlike the pattern and scene loops, sendDayNum is still the 0-based
                        ' index of the file being sent here. So the first chase file goes as 0,
                        ' and the index is increased just below only after its last block.
                        sendChaseEffectData(sendDayNum, byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        ' The index moves on as soon as the last block is handed over, before the
                        ' acknowledgement. Case 40 then goes back to Case 38, which loads the file
                        ' at the new index.
                        If sendDataCount >= sendBlockSize Then sendDayNum += 1

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 40

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' Going back by 2 returns to Case 38 for the next chase file.
                                    ' Going back by 1 returns to Case 39 for the next block.
                                    sendStep -= 2
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Chase blocks are acknowledged with "*Lccs" and status 1 or
                                    ' 2.
                                    If receiveCode.Equals("*Lccs") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep -= 2
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    Case 41
                        '全てのSMPTEシーンのパスを取得

                        sendDayNum = 0
                        ' SMPTE scenes are the *.SMP files in the Scene folder, sorted by ordinal
                        ' name. The first name containing SCENE_MAX is removed below.
                        dataMaxFiles = System.IO.Directory.GetFiles(dataMaxFilePath + "\Scene", "*.SMP")
                        Array.Sort(dataMaxFiles, StringComparer.Ordinal)

                        filePathList.Clear()
                        filePathList.AddRange(dataMaxFiles)

                        For i As Integer = 0 To filePathList.Count - 1 Step 1
                            'シーン最大設定ファイル削除
                            If filePathList.Item(i).IndexOf("SCENE_MAX") >= 0 Then
                                filePathList.RemoveAt(i)
                                Exit For
                            End If
                        Next

                        ' The SMPTE scenes are sent only when romVer is at least 206. Otherwise
                        ' the step adds 4 and goes to Case 45.
                        If romVer >= 206 Then
                            'コントローラVerが対応している場合

                            If filePathList.Count > 0 Then
                                sendStep += 1
                            Else
                                sendStep += 4
                            End If
                        Else
                            If filePathList.Count > 0 Then
                                ' A dialog says that SMPTE scene data exists but the controller
                                ' version does not support it, so it will not be sent. The
                                ' transfer then goes on without it.
                                Common.showOkDialog("", "SMPTEシーンデータがありますが、コントローラがSMPTEに対応していないバージョンの為" + vbCrLf + _
                                                        "SMPTEデータの送信は行われません。")
                            End If

                            sendStep += 4
                        End If


                    Case 42
                        ' When every SMPTE file has been sent, the step adds 3 to go to Case 45.
                        If sendDayNum >= filePathList.Count Then

                            sendStep += 3
                        Else
                            'ファイルデータ読み込み
                            readFile(filePathList.Item(sendDayNum), -1)

                            lastDataSize = byteBuffer.Count
                            sendBlockSize = lastDataSize \ lanPacketSize
                            If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                            sendDataCount = 0
                            readOnlyIndex = 0

                            ' The counter is increased before sending, so sendSmpteSceneData gets
                            ' a 1-based file number, as the scene stage does.
                            sendDayNum += 1
                            sendStep += 1
                        End If

                    Case 43

                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' Sends one slice of the current SMPTE file. Case 44 waits for its
                        ' acknowledgement.
                        sendSmpteSceneData(sendDayNum, byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 44

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' Going back by 2 returns to Case 42 for the next SMPTE file.
                                    ' Going back by 1 returns to Case 43 for the next block.
                                    sendStep -= 2
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' SMPTE blocks are acknowledged with "*Lc4s".
                                    If receiveCode.Equals("*Lc4s") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If sendDataCount >= sendBlockSize Then
                                                sendStep -= 2
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    Case 45
                        'エリア情報を送信
                        If (romVer >= 230) And (convertTargetLediocVersion >= 1) Then
                            ' Area information is sent only when romVer is at least 230 and the
                            ' target version is at least 1.
                            sendAreaInfo()

                            fAckComplete = False
                            startTimeoutTimer()

                            sendStep += 1
                        Else
                            ' Setting the step to 49 skips both the area acknowledgement and the
                            ' SMPTE index stage, Cases 46 to 48.
                            sendStep = 49
                        End If


                    Case 46
                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            ' After the area acknowledgement the step goes on to the SMPTE index
                            ' in Case 47, so that index is sent only when the area information
                            ' was.
                            If (readData(1) = 0) And (readData(2) = 0) Then
                                sendStep += 1
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If (Me.fEtherReceived = True) Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 4 Then
                                    ' The reply code here is "*Lcas", followed by status 1 at
                                    ' index 5.
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    If receiveCode.Equals("*Lcas") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Then
                                            fError = False
                                            sendStep += 1
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If (fTcpTimeout) And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 47
                        'SMPTEインデックスファイルを送信
                        sendSmpteIndexData()


                        ' sendSmpteIndexData is a single request with no block loop. Case 48 waits
                        ' for "*Lcis".
                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 48

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                sendStep += 1
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 4 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' After "*Lcis" with status 1, the step goes to the wave
                                    ' effect stage, Case 49.
                                    If receiveCode.Equals("*Lcis") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Then
                                            fError = False
                                            sendStep += 1
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                    ' Effect\WAVE_EFFECT.DAT is sent only when romVer is at least 260 and the
                    ' target version is at least 1. The else branch jumps to Case 55, which skips
                    ' both the wave effect and the random effect in Cases 52 to 54.
                    Case 49
                        'ウェーブエフェクト
                        If (romVer >= 260) And (convertTargetLediocVersion >= 1) Then
                            'ファイルデータ読み込み
                            readFile(dataMaxFilePath + "\Effect\WAVE_EFFECT.DAT", -1)

                            lastDataSize = byteBuffer.Count
                            sendBlockSize = lastDataSize \ lanPacketSize
                            If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                            sendDataCount = 0
                            readOnlyIndex = 0
                            sendStep += 1
                        Else
                            'ver.2.6未満以下はウェーブがないので行いません
                            sendStep = 55
                        End If
                    Case 50
                        Dim sendSize As Integer
                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize
                        sendDataCount = sendDataCount + 1

                        ' Sends one slice of the wave effect file. Case 51 waits for its
                        ' acknowledgement.
                        sendWaveEffectData(byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)
                        readOnlyIndex += sendSize


                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1
                    Case 51

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' After the last wave block the step goes to the random effect
                                    ' file in Case 52. Otherwise it returns to Case 50.
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Wave effect blocks are acknowledged with "*Lcws".
                                    If receiveCode.Equals("*Lcws") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If (sendDataCount >= sendBlockSize) Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 52
                        'ランダムエフェクト
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Effect\RANDOM_EFFECT.DAT", -1)

                        ' Effect\RANDOM_EFFECT.DAT has no version check of its own; it is reached
                        ' only through the wave effect stage.
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendDataCount = 0
                        readOnlyIndex = 0
                        sendStep += 1

                    Case 53
                        Dim sendSize As Integer
                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize
                        sendDataCount = sendDataCount + 1

                        ' Sends one slice of the random effect file. Case 54 waits for its
                        ' acknowledgement.
                        sendRandomEffectData(byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)
                        readOnlyIndex += sendSize


                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 54

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' After the last random effect block the step goes to Case 55.
                                    ' Otherwise it returns to Case 53.
                                    sendStep += 1
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Random effect blocks are acknowledged with "*Lcrs".
                                    If receiveCode.Equals("*Lcrs") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then
                                            If (sendDataCount >= sendBlockSize) Then
                                                sendStep += 1
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 55

                        'スケジュールデータ
                        'バージョン照合を行う
                        If (romVer >= 310) And (convertTargetLediocVersion >= 2) Then
                            ' RDM schedule files (*.DAT in the RDM folder, ordinal order) are sent
                            ' only when romVer is at least 310 and the target version is at least
                            ' 2. Otherwise the step adds 4 and goes to Case 59.
                            sendDayNum = 0
                            dataMaxFiles = System.IO.Directory.GetFiles(dataMaxFilePath + "\RDM", "*.DAT")
                            Array.Sort(dataMaxFiles, StringComparer.Ordinal)
                            filePathList.Clear()
                            filePathList.AddRange(dataMaxFiles)


                            If filePathList.Count > 0 Then
                                sendStep += 1
                            Else
                                sendStep += 4
                            End If
                        Else
                            sendStep += 4
                        End If

                    Case 56
                        ' When every RDM file has been sent, the step adds 3 to go to the version
                        ' data in Case 59.
                        If (sendDayNum >= filePathList.Count) Then

                            sendStep += 3
                        Else
                            'ファイルデータ読み込み
                            readFile(filePathList.Item(sendDayNum), -1)

                            lastDataSize = byteBuffer.Count
                            sendBlockSize = lastDataSize \ lanPacketSize
                            If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                            sendDataCount = 0
                            readOnlyIndex = 0

                            ' The counter is increased before the send, so sendRdmScheduleData
                            ' receives a 1-based file number.
                            sendDayNum += 1
                            sendStep += 1
                        End If

                    Case 57
                        Dim sendSize As Integer

                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        'DMレシーバースケジュールデータファイル
                        sendRdmScheduleData(sendDayNum, byteBuffer.toArray, readOnlyIndex, sendSize, sendDataCount, sendBlockSize)

                        ' Moves the offset forward by the bytes just sent, so that Case 57 on its
                        ' next run continues the same file.
                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1


                    Case 58

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                'エラーでない場合には、次へ

                                If sendDataCount >= sendBlockSize Then
                                    ' Going back by 2 returns to Case 56 for the next RDM file.
                                    ' Going back by 1 returns to Case 57 for the next block.
                                    sendStep -= 2
                                Else
                                    sendStep -= 1
                                End If

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If


                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    If receiveCode.Equals("*Lces") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        ' Unlike most block replies, "*Lces" is accepted only with
                                        ' status 1. A status of 2 leaves the step where it is.
                                        If (tcpReceiveData(5) = 1) Then
                                            If (sendDataCount >= sendBlockSize) Then
                                                sendStep -= 2
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False

                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 59
                        'バージョンデータ
                        If (romVer >= 310) And (convertTargetLediocVersion >= 2) Then
                            ' Version data uses the same gate as the RDM stage. When it is
                            ' skipped, the step adds 2 and goes to Case 61.
                            sendVersionData()
                            fAckComplete = False
                            startTimeoutTimer()

                            sendStep += 1
                        Else
                            sendStep += 2
                        End If

                    Case 60
                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            ' This USB poll waits 100 ms before reading, compared with 20 ms in
                            ' the other polling cases.
                            Thread.Sleep(100)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                sendStep += 1
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If (Me.fEtherReceived = True) Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Version data is acknowledged with "*Lc0s" and status 1.
                                    If receiveCode.Equals("*Lc0s") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Then
                                            sendStep += 1
                                            fError = False
                                        End If
                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 61

                        'コントローラが対応している場合、パターンパックデータ　シーンパックデータ　チェイスパックデータを送信

                        If convertTargetLediocVersion >= 3 Then
                            ' Pack and pack-index files are sent only for target version 3 and
                            ' above. Otherwise the step jumps to the record-version stage, Case
                            ' 68.
                            sendStep += 1
                        Else
                            sendStep = 68
                        End If

                    Case 62

                        'パターンパックデータ
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Pattern\PATTERN_PACK.PAT", -1)

                        ' Cases 62 to 67 form a chain. Each one loads a file and sets the
                        ' parameters for Cases 100 and 101, and stores the next case of the chain
                        ' in dataMaxNum, so that Case 101 returns here in sequence and ends at
                        ' Case 68.
                        dataMaxNum = 63

                        ' The block character, send code and reply code set here must stay
                        ' together: Case 100 sends with *PCBS and Case 101 waits for *Lcbs.
                        id = "B"c

                        dataMaxSendCode = "*PCBS"
                        dataMaxReceiveCode = "*Lcbs"
                        fIndexComplete = True

                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        ' Sends this file through the shared Cases 100 and 101 instead of
                        ' dedicated sending and polling cases.
                        sendStep = 100



                    Case 63

                        'パターンパックインデックスデータ
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Pattern\PATTERN_PACK_INDEX.PAT", -1)

                        ' The pattern pack index is sent next with *PCFS and *Lcfs, and the chain
                        ' then goes on to Case 64.
                        dataMaxNum = 64

                        id = "F"c

                        dataMaxSendCode = "*PCFS"
                        dataMaxReceiveCode = "*Lcfs"
                        fIndexComplete = False

                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep = 100

                    Case 64

                        'シーンパックデータ
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Scene\SCENE_PACK.SCE", -1)

                        ' The scene pack file uses *PCHS and *Lchs, and fIndexComplete is True, as
                        ' for the pattern pack.
                        dataMaxNum = 65

                        id = "L"c

                        dataMaxSendCode = "*PCHS"
                        dataMaxReceiveCode = "*Lchs"
                        fIndexComplete = True

                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep = 100


                    Case 65

                        'シーンパックインデックスデータ
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Scene\SCENE_PACK_INDEX.SCE", -1)

                        ' The scene pack index uses *PCJS and *Lcjs, and the chain then goes on to
                        ' Case 66.
                        dataMaxNum = 66

                        id = "d"c

                        dataMaxSendCode = "*PCJS"
                        dataMaxReceiveCode = "*Lcjs"
                        fIndexComplete = False

                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep = 100

                    Case 66

                        'チェイスパックデータ
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Chase\CHASE_PACK.CHS", -1)

                        ' The chase pack uses *PCNS and *Lcns. Unlike the pattern and scene packs,
                        ' fIndexComplete is False here.
                        dataMaxNum = 67

                        id = "b"c

                        dataMaxSendCode = "*PCNS"
                        dataMaxReceiveCode = "*Lcns"
                        fIndexComplete = False

                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep = 100

                    Case 67

                        'チェイスパックインデックスデータ
                        'ファイルデータ読み込み
                        readFile(dataMaxFilePath + "\Chase\CHASE_PACK_INDEX.CHS", -1)

                        ' The chase pack index is the last file in the chain. Its dataMaxNum of 68
                        ' takes the transfer to the record-version stage.
                        dataMaxNum = 68

                        id = "c"c

                        dataMaxSendCode = "*PCQS"
                        dataMaxReceiveCode = "*Lcqs"
                        fIndexComplete = False

                        readOnlyIndex = 0
                        sendDataCount = 0
                        lastDataSize = byteBuffer.Count
                        sendBlockSize = lastDataSize \ lanPacketSize
                        If (sendBlockSize * lanPacketSize) < lastDataSize Then sendBlockSize += 1

                        sendStep = 100

                    Case 68
                        'レコードバージョンを送る

                        sendDataMaxInfo()

                        ' Every path that does not fail reaches this request: either after the
                        ' pack chain, or directly from Case 61.
                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 69

                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then
                                sendStep += 1
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 4 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                    ' This reply has a four-character code, "*Lms", with its
                                    ' status at index 4 instead of index 5.
                                    If receiveCode.Equals("*Lms") = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(4) = 1) Then
                                            sendStep += 1
                                            fError = False
                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If (fTcpTimeout And (fAckComplete = False)) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If (fError) Then
                                fError = True
                                Exit Do
                            End If
                        End If

                    Case 70


                        ' This is the only successful way out of the loop. fError stays False, so
                        ' the completion message is set below.
                        Exit Do

                    Case 100
                        '最大データを送信


                        Dim sendSize As Integer

                        ' The shared block sender for the pack files. It uses the offset and
                        ' counters that the Case 62 to 67 step just reset.
                        sendSize = lastDataSize - readOnlyIndex
                        If sendSize > lanPacketSize Then sendSize = lanPacketSize

                        sendDataCount = sendDataCount + 1

                        ' Unlike the dedicated helpers, sendFileData receives the send code and
                        ' block character chosen by the calling step, together with the flag for
                        ' pack or index files.
                        sendFileData(byteBuffer.toArray, dataMaxSendCode, id, readOnlyIndex, sendSize, sendDataCount, sendBlockSize, fIndexComplete)

                        readOnlyIndex += sendSize

                        fAckComplete = False
                        startTimeoutTimer()

                        sendStep += 1

                    Case 101
                        '最大データを送信した後
                        If Me.connectType = 0 Then

                            readData = New Byte(5) {}
                            readData(1) = 1    '次のコマンド要求
                            Thread.Sleep(20)
                            myWinUsbDevice.Do_Control_Read_Transfer(readData, 1, 0, 0, readData.Length)

                            If (readData(1) = 0) And (readData(2) = 0) Then

                                ' After the last block, the step jumps to the chain position
                                ' stored in dataMaxNum. Otherwise it goes back to Case 100.
                                If sendDataCount >= sendBlockSize Then
                                    sendStep = dataMaxNum
                                Else
                                    sendStep -= 1
                                End If

                                ' Adds a 100 ms pause after each acknowledged USB pack block, on
                                ' top of the 20 ms wait before the read.
                                Thread.Sleep(100)

                                fError = False
                                falseReceviedCount = 0
                            Else
                                falseReceviedCount += 1
                                If falseReceviedCount > 200 Then
                                    fError = True
                                    Exit Do
                                End If
                            End If

                        ElseIf Me.connectType = 1 Then

                            updateEtherReceiveData()

                            If Me.fEtherReceived = True Then
                                fFalseReceived = True

                                If tcpReceiveData.Length >= 5 Then
                                    receiveCode = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 5)
                                    ' Compared with the reply code set by the calling step. For
                                    ' example, after Case 62 only "*Lcbs" counts as the
                                    ' acknowledgement.
                                    If receiveCode.Equals(dataMaxReceiveCode) = True Then
                                        fFalseReceived = False
                                        fAckComplete = True

                                        If (tcpReceiveData(5) = 1) Or (tcpReceiveData(5) = 2) Then

                                            If sendDataCount >= sendBlockSize Then
                                                ' Over TCP the jump is the same as for USB. Status 1
                                                ' or 2 continues, and after the last block the step
                                                ' goes to the next file of the chain.
                                                sendStep = dataMaxNum
                                            Else
                                                sendStep -= 1
                                            End If

                                            fError = False

                                        End If

                                    End If
                                End If

                                If fFalseReceived Then startTimeoutTimer()     'なにも通信されてこない場合にタイムアウトへ

                                Me.fEtherReceived = False
                            Else
                                If Me.fConnectEther = False Then
                                    fError = True
                                End If
                            End If

                            If fTcpTimeout And (fAckComplete = False) Then   '6秒タイムアウトの場合
                                falseReceviedCount += 1
                                If falseReceviedCount < 1 Then
                                    sendStep -= 1
                                Else
                                    fError = True
                                End If
                            End If

                            If fError Then
                                fError = True
                                Exit Do
                            End If
                        End If


                End Select


                ' Whenever fConnectEther is False, each pass waits an extra 200 ms after its step.
                ' This adds to the 20 ms or 100 ms waits inside the USB polling cases.
                If fConnectEther = False Then
                    Thread.Sleep(200)
                End If

                ' When neither the TCP link nor the USB device is present, a disconnection message
                ' is stored. This message is kept, because the final block fills in text only when
                ' ConnectErrorMessage is still empty.
                If fConnectEther = False And myDeviceDetected = False Then
                    '通信状況で発生する失敗
                    ConnectErrorMessage = "コントローラとの通信が切断されました。"
                    fError = True
                    ' Clears fSimulateStartNoError whenever a disconnection ends the transfer.
                    fSimulateStartNoError = False

                    Exit Do

                End If

            Catch ex As Exception
                ' The exception is not kept. Only sendStep decides which generic message the
                ' caller sees.
                fError = True
                Exit Do
            End Try
        Loop


        ' The outcome is reported only through ConnectErrorMessage. A message already set by a
        ' step, such as the disconnection text, is left unchanged.
        If fError Then
            If ConnectErrorMessage.Equals("") Then

                ' A failure at step 0 or 1, which is the status or SD check, asks the user to
                ' check the controller and the SD card. A failure at any later step warns that the
                ' SD data on the controller may be damaged.
                If sendStep <= 1 Then
                    ConnectErrorMessage = "エラーが発生しました。コントローラ、SDカードの確認を行って下さい。"
                Else
                    ConnectErrorMessage = "エラーが発生しました。コントローラのSDデータが破損した可能性がありますのでを確認して下さい。"
                End If

            End If
        Else
            ' Stored only when the loop ended without fError, which happens only through Case 70.
            ConnectErrorMessage = "送信処理が完了しました。"
        End If


    End Sub


#End Region




End Class
