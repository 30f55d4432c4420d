' Manages the controller link over a WinUSB device or a TCP socket, and also handles project-file
' menu commands, saving and loading. A poll timer calls FindMyDevice to attach the USB device, and
' connectEther opens the LAN link. Both then read the device version, and closeConnection returns
' every link flag to the USB defaults. TCP data arrives in ReceiveCallback, which rebuilds "*…L"
' frames under syncObj and puts finished commands on etherReceiveCueList while fStepCommunicate is
' set. A split-receive timer drops a half-built frame if the rest never arrives. Project files are
' written and read as a fixed sequence of sections, so writeProjectData and analyzeProjectData
' must keep the same order.
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Math
Imports Microsoft.Win32.SafeHandles
Imports System.IO.File

Imports System.Net.Sockets
Imports System.IO.Ports
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Device interface class GUID that FindMyDevice parses and hands to FindDeviceFromGuid and
    ''' RegisterForDeviceNotifications to find and watch the controller.
    ''' </summary>
    Private Const WINUSB_DEMO_GUID_STRING As String = "{A28BAF1E-88AC-4643-9876-A08C14F366F7}"
    ' of USB device events.

    '通信関係

    'プロジェクトファイル関連 

    '０セットアップモード　１ドラム２パターン３イベント

    '選択されているタイムライン関連

    '選択されている時間情報


    'セットアップ情報関連


    Public Sub resizeProgramView()
        Dim intCntr As Integer
        ' Each program timeline recomputes its own panel size, so this is called after a layout
        ' change that affects all of them.
        For intCntr = 0 To groupProgramTimeLineList.Count - 1
            groupProgramTimeLineList(intCntr).updatePanelSize()
        Next
    End Sub

    Private Sub refreshCanvasView()
        ' Repaints the item canvas and both patch canvases at once; Refresh paints synchronously
        ' instead of only invalidating.
        itemCanvas.Refresh()
        patchCanvas_One.Refresh()
        patchCanvas_Two.Refresh()
    End Sub

    Private Sub updateFormTitle()
        ' Shows only the text after the last backslash; "無題" has no backslash, so LastIndexOf
        ' gives -1 and the whole string is shown.
        Me.Text = "ColorController (" & filePath.Substring(filePath.LastIndexOf("\"c) + 1) & ")"
    End Sub

    'グラデーションの指定位置の色を取得する
    Public Function getIndexOfGradationColor(ByVal startColor As Color, ByVal endColor As Color, ByVal len As Integer, ByVal index As Integer) As Color
        ' Linear interpolation per channel: each step is (end − start) / len, and the colour at
        ' index is start + step × index. For example, start (0,0,0), end (255,100,0), len 5 and
        ' index 2 give steps 51 and 20 and the colour (102,40,0).
        Dim diffB, diffG, diffR As Integer
        Dim stepB, stepG, stepR As Double
        Dim colorList As List(Of Color)
        Dim resultColor As Color

        ' An index beyond len returns the default Color value, which has zero alpha and zero
        ' channels.
        If index > len Then
            Return resultColor
        End If

        colorList = New List(Of Color)
        diffR = CInt(endColor.R) - CInt(startColor.R)
        diffG = CInt(endColor.G) - CInt(startColor.G)
        diffB = CInt(endColor.B) - CInt(startColor.B)
        stepR = diffR / len
        stepG = diffG / len
        stepB = diffB / len

        ' The alpha of the result comes from FromArgb's three-argument form, so it is fully opaque
        ' whatever the alphas of the inputs; CInt rounds each channel to the nearest integer.
        Return Color.FromArgb(CInt(startColor.R + stepR * index), CInt(startColor.G + stepG * index), CInt(startColor.B + stepB * index))
    End Function

    Private Sub ScrollTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scrollTimer.Tick
        ' The timer ticks freely, and fTimerScrollRun gates all work, so starting or stopping
        ' auto-scroll only flips the flag.
        If fTimerScrollRun Then
            Dim intCntr As Integer
            ' Direction 1 scrolls left by SmallChange and clamps at 0. Any other value scrolls
            ' right while Value is below Maximum.
            If timerScrollDir = 1 Then
                If graphHScrollBar.Value > 0 And graphHScrollBar.Value > graphHScrollBar.SmallChange Then
                    graphHScrollBar.Value -= graphHScrollBar.SmallChange
                Else : graphHScrollBar.Value = 0
                End If
                ' Mode 0 drags simulation point A and also moves the running counter with it. Mode
                ' 1 drags point B only. Either point is Value × time_punc + indexOfTimeLine; for
                ' example, Value 10, time_punc 4 and offset 3 give 43.
                If scrollTimerMode = 0 Then
                    simulate_A_point = (graphHScrollBar.Value * time_punc) + indexOfTimeLine
                    simulateTotalCounter = simulate_A_point
                ElseIf scrollTimerMode = 1 Then
                    simulate_B_point = (graphHScrollBar.Value * time_punc) + indexOfTimeLine
                End If
            Else
                If graphHScrollBar.Value < graphHScrollBar.Maximum Then
                    graphHScrollBar.Value += graphHScrollBar.SmallChange
                End If
                If scrollTimerMode = 0 Then
                    simulate_A_point = (graphHScrollBar.Value * time_punc) + indexOfTimeLine
                    simulateTotalCounter = simulate_A_point
                ElseIf scrollTimerMode = 1 Then
                    simulate_B_point = (graphHScrollBar.Value * time_punc) + indexOfTimeLine
                End If
            End If
            ' Forces the scrollbar to paint now, before the timelines redraw against the new
            ' position.
            graphHScrollBar.Update()

            For intCntr = 0 To groupProgramTimeLineList.Count - 1
                groupProgramTimeLineList(intCntr).refreshView()
            Next
            refreshView()
        End If
    End Sub

    'USBポートの監視タイマー用
    Private Sub PortCheckTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortCheckTimer.Tick

        ' Only connectType 0 (USB) is polled; a LAN link is left alone.
        Select Case connectType
            Case 0
                '16.01.18
                If myDeviceDetected = False Then
                    ' While no device is attached, each tick probes again; on success it shows the
                    ' connected state, then queries the device version and shows any version
                    ' warning, in that order.
                    If FindMyDevice() = True Then
                        PortCheckTimer.Enabled = True
                        updateConnectLabel(True)
                        updateConnectedLediocVersion()
                        showConnectedLediocVersionWarning()
                    Else
                        ' A failed probe clears the version to 0 and the version text to the
                        ' failure text, and other code reads these to tell that no device is
                        ' connected.
                        connectLediocVersion = 0
                        connectLediocVersionStr = SYSTEM_VERSION_GET_FAILD
                        connectLediocVersionStr_base = SYSTEM_VERSION_GET_FAILD
                        updateConnectLabel(False)
                    End If
                Else
                    ' FindMyDevice does not probe when myDeviceDetected is already True and
                    ' returns that flag directly.
                    If FindMyDevice() = False Then
                        myDeviceDetected = False
                        fSimulateCommunication = False
                        updateConnectLabel(False)
                        firstStep = 0
                        connectLediocVersion = 0
                        connectLediocVersionStr = SYSTEM_VERSION_GET_FAILD
                        connectLediocVersionStr_base = SYSTEM_VERSION_GET_FAILD
                    End If
                End If
        End Select


    End Sub

    '====================================================================================
    'Lan接続の開始
    '====================================================================================
    Private Function connectEther(host As String, hostPort As Integer) As Boolean
        If host.Equals("0.0.0.0") Then
            Return False
        End If
        Try
            '16.08.29
            connectType = 1
            ' The TcpClient constructor connects synchronously, so an unreachable host blocks here
            ' until the socket gives up, then jumps to the Catch.
            tcpClient = New TcpClient(host, hostPort) 'disposeで自動的にcloseされる
            sock = tcpClient.Client 'Dispose 時に自動的に閉じられる

            '非同期データの読み込みを開始
            sock.BeginReceive(etherReceiveBuffer, 0, etherReceiveBuffer.Length, SocketFlags.None, AddressOf Me.ReceiveCallback, sock)
        Catch ex As Exception
            ' Either object may be Nothing or half set up when the connect fails, so each is
            ' closed only if it exists.
            If tcpClient IsNot Nothing Then
                tcpClient.Close()
            End If
            If sock IsNot Nothing Then
                sock.Close()
            End If
            showOkDialog("", "LAN接続に失敗しました。接続設定を確認して下さい。")
            Return False
        End Try

        ' The endpoint and fConnectEther are recorded only after the receive loop is running.
        connectIP = host            '16.08.29
        connectPort = hostPort
        fConnectEther = True
        updateConnectLabel(True)
        ' Pauses the calling thread for 100 ms before asking the device for its version.
        System.Threading.Thread.Sleep(100)
        updateConnectedLediocVersion()
        ' A zero version means the device did not answer, so the new link is torn down again and
        ' the function returns False even though the socket connected.
        If connectLediocVersion <> 0 Then
            showConnectedLediocVersionWarning()
        Else
            showOkDialog("", "接続中の機器からバージョン情報を取得できませんでした。" + vbCrLf + "機器の状態を確認の上、再接続して下さい。")
            closeConnection()
        End If
        Return connectLediocVersion <> 0
    End Function

    Private Sub ReceiveCallback(ByVal AR As IAsyncResult)

        ' Firmware versions at or above this value, and unknown version 0, get frame reassembly.
        ' Lower nonzero versions get each read handled as one whole message.
        Const startCommandWatchVersion = 230
        ' syncObj is shared with splitReceiveTimeoutCallback, so the timer cannot clear the
        ' reassembly buffer while a read is being added to it.
        SyncLock syncObj
            '切断された場合、ソケットが無効になるのでチェック
            '2703
            If sock Is Nothing Then Exit Sub
            Dim bytesRead As Integer
            Dim fDisable As Boolean = False     'ソケットが無効状態になっていないか
            Dim fStatusDataReceive As Boolean = False       'ステータス送信レスポンス
            Dim cutEndIndex As Integer = 0

            Dim writeSize As Integer
            Dim reservWriteSize As Integer = 0


            Dim data As String          'ステータス受信時に使用


            Try
                ' EndReceive throws ObjectDisposedException or SocketException once
                ' closeConnection has closed the socket; both are treated as a lost link, not as
                ' errors.
                bytesRead = sock.EndReceive(AR)
            Catch ex As ObjectDisposedException
                fDisable = True
            Catch ex As SocketException
                fDisable = True
            End Try


            '受信データが０の場合接続終了とする。
            '接続が無効化されていても終了
            If bytesRead <= 0 Or fDisable = True Then
                ' The disconnect dialog is suppressed during step communication; closeConnection
                ' marshals itself to the UI thread when called from this I/O thread.
                If fStepCommunicate = False Then
                    showOkDialog("", "コントローラとの通信が切断されました。")
                End If
                closeConnection()
                Exit Sub
            End If


            '読み込んだデータを書き込む
            Dim bytRead_Buff(bytesRead - 1) As Byte
            ' Copies the received bytes out of etherReceiveBuffer, since the next BeginReceive
            ' reuses that buffer.
            Array.Copy(etherReceiveBuffer, bytRead_Buff, bytesRead)
            '多くの受信データが来る場合ここでデータの上書き作業等が行われる可能性がある。

            If fGetVersion Then
                'バージョン情報取得時
                If Not (bytRead_Buff.Length >= 4 AndAlso Chr(bytRead_Buff(0)) = "*"c AndAlso Chr(bytRead_Buff(3)) = "L"c) Then
                    ' A reply without the "*" … "L" header is queued unchanged.
                    etherReceiveCueList.Add(bytRead_Buff)
                Else
                    ' The two length bytes after "*" are removed: byte 0 is kept, then bytes 3
                    ' onward follow. An 8-byte reply becomes 6 bytes starting "*L".
                    Dim commandData(bytRead_Buff.Length - 3) As Byte
                    commandData(0) = bytRead_Buff(0)
                    Array.Copy(bytRead_Buff, 3, commandData, 1, bytRead_Buff.Length - 3)
                    etherReceiveCueList.Add(commandData)
                End If

            Else
                '通常動作時
                '分割受信の場合、パケットをつなげて受け取るようにする。
                '2703
                If connectLediocVersion = 0 Or connectLediocVersion >= startCommandWatchVersion Then

                    '判定部分に問題あり connectLediocVersion 2.42 から
                    writeSize = bytesRead
                    ' One read may hold the tail of one frame, whole frames and the start of
                    ' another, so the loop takes up to the bytes still owed to the current frame
                    ' each time.
                    While writeSize > 0
                        ' readOffset is where the unread part starts; for example, 20 bytes read
                        ' with 6 still unread gives offset 14.
                        Dim readOffset As Integer = bytesRead - writeSize

                        If etherReceiveCueBufferWriteSize = 0 Then
                            ' A frame may start only when no frame is in progress and the unread
                            ' bytes open with '*' at their byte 0 and 'L' at their byte 3. Bytes 1-2 hold a signed
                            ' Int16 in the machine's byte order (little-endian on Windows
                            ' x86/x64), and the frame length is that value plus 4. For example,
                            ' bytes 0x0A 0x00 mean 14 bytes are expected. A negative length, or
                            ' unread bytes without this header, stop the loop and are not
                            ' queued.
                            If writeSize >= 4 AndAlso Chr(bytRead_Buff(readOffset)) = "*"c AndAlso Chr(bytRead_Buff(readOffset + 3)) = "L"c AndAlso BitConverter.ToInt16(bytRead_Buff, readOffset + 1) >= 0 Then
                                ' etherReceiveCueReservWriteSize holds the bytes still owed to the
                                ' current frame, header included.
                                etherReceiveCueReservWriteSize = CShort(BitConverter.ToInt16(bytRead_Buff, readOffset + 1)) + 4
                            Else
                                Exit While
                            End If
                        End If
                        ' The chunk is the smaller of the unread bytes and the bytes still owed.
                        ' For example, a 14-byte frame arriving as 9 bytes leaves 5 owed for the
                        ' next read.
                        If writeSize > etherReceiveCueReservWriteSize Then
                            cutEndIndex = etherReceiveCueReservWriteSize
                        Else
                            cutEndIndex = writeSize
                        End If

                        Dim frameChunk(cutEndIndex - 1) As Byte
                        Array.Copy(bytRead_Buff, readOffset, frameChunk, 0, cutEndIndex)
                        etherReceiveCueBuffer.AddRange(frameChunk)
                        writeSize -= cutEndIndex
                        etherReceiveCueBufferWriteSize += cutEndIndex
                        etherReceiveCueReservWriteSize -= cutEndIndex
                        ' The frame is complete; it is kept only if its last byte is a carriage
                        ' return (&HD), and any other completed frame is dropped.
                        If etherReceiveCueReservWriteSize <= 0 Then
                            If etherReceiveCueBuffer(etherReceiveCueBufferWriteSize - 1) = &HD Then

                                ' The same header stripping as in version mode: 1 + (n − 3) = n −
                                ' 2 bytes, so a 14-byte frame yields a 12-byte command.
                                Dim commandData(etherReceiveCueBuffer.Count - 1 - 2) As Byte

                                commandData(0) = etherReceiveCueBuffer(0)
                                Array.Copy(etherReceiveCueBuffer.ToArray, 3, commandData, 1, etherReceiveCueBufferWriteSize - 3)
                                ' With status monitoring on, a command whose first three bytes are
                                ' "*Lw" and that is longer than 5 bytes goes to the status window
                                ' and is not queued.
                                If fControllStatus Then
                                    If commandData.Length > 5 Then
                                        data = System.Text.Encoding.ASCII.GetString(commandData, 0, 3)
                                        If data.Equals("*Lw") Then
                                            If statusViewWindow IsNot Nothing Then
                                                statusViewWindow.analyzeByteBuffer(commandData)
                                            End If
                                            fStatusDataReceive = True
                                        End If
                                    End If
                                End If
                                ' Other commands are queued for the step-communication reader only
                                ' while fStepCommunicate is set; at other times they are
                                ' discarded.
                                If fStepCommunicate And fStatusDataReceive = False Then
                                    etherReceiveCueList.Add(commandData)
                                End If
                            End If
                            ' Resets the reassembly state whether the frame was kept or dropped,
                            ' so the next byte must open a new header.
                            etherReceiveCueBuffer.Clear()
                            etherReceiveCueBufferWriteSize = 0
                            etherReceiveCueReservWriteSize = 0
                        End If
                    End While
                Else

                    'レスポンス受信中にもレスポンスがくるため　ローカル変数処理にする 16.03.16
                    fStatusDataReceive = False

                    '230でない場合
                    If fControllStatus Then
                        ' For older firmware the raw read is checked directly, with no reassembly
                        ' and no header stripping.
                        If bytRead_Buff.Length > 5 Then
                            data = System.Text.Encoding.ASCII.GetString(bytRead_Buff, 0, 3)
                            If data.Equals("*Lw") Then
                                If statusViewWindow IsNot Nothing Then
                                    statusViewWindow.analyzeByteBuffer(bytRead_Buff)
                                End If
                                fStatusDataReceive = True
                            End If
                        End If
                    End If
                    If fStepCommunicate And fStatusDataReceive = False Then
                        etherReceiveCueList.Add(bytRead_Buff)
                    End If
                End If
            End If


            '非同期受信ステートメント
            '接続が無効化されたらたとおりぬける
            sock.BeginReceive(etherReceiveBuffer, 0, etherReceiveBuffer.Length, SocketFlags.None, AddressOf Me.ReceiveCallback, sock)
            ' A frame is still incomplete, so the split-receive timer is restarted; if the rest
            ' does not arrive before it fires, the partial frame is dropped.
            If etherReceiveCueReservWriteSize > 0 Then
                startSplitReceiveTimer()
            End If
        End SyncLock

    End Sub

    Public Sub startTimeoutTimer()
        ' Timeout tracking applies only to the LAN link; Stop then Start restarts the full
        ' interval on each call.
        If fConnectEther Then
            fTcpTimeout = False
            tcpTimeoutTimer.Stop()
            tcpTimeoutTimer.Start()
        End If
    End Sub

    Public Sub stopTimeoutTimer()
        ' Clears any earlier timeout so a caller polling fTcpTimeout does not see a stale True.
        fTcpTimeout = False
        tcpTimeoutTimer.Stop()
    End Sub

    '通信途中に来た場合初期状態に戻す処理
    Private Sub TimeoutCallback()
        '通信失敗
        fTcpTimeout = True
        ' Only the flag is set; the socket stays open, and closing it is left to the code that
        ' reads the flag.
        tcpTimeoutTimer.Stop()
    End Sub

    Private Sub startSplitReceiveTimer()
        ' Stop then Start restarts the interval, so the timeout is measured from the latest
        ' partial read.
        splitReceiveTimeoutTimer.Stop()
        splitReceiveTimeoutTimer.Start()
    End Sub

    Private Sub splitReceiveTimeoutCallback()
        SyncLock syncObj
            ' Takes the same lock as ReceiveCallback, then discards the partial frame so the next
            ' read must begin with a fresh header.
            etherReceiveCueBuffer.Clear()
            etherReceiveCueBufferWriteSize = 0
            etherReceiveCueReservWriteSize = 0
            splitReceiveTimeoutTimer.Stop()
        End SyncLock
    End Sub


    Public Sub closeConnection(Optional ByVal errorDisconnect As Boolean = False)

        ' Socket callbacks call this from I/O threads. It is re-posted to the UI thread with the
        ' same argument, and no post is made once the form is closing.
        If Me.InvokeRequired Then

            '強制切断を行ったがるがあったから問題がおこった ver911
            'いくつもの同じデリゲートを発行してしまっていたらしい。
            '16.11.18
            If isFormClosing = False Then

                Me.BeginInvoke(New closeConnectionDelegate(AddressOf closeConnection), errorDisconnect)
            End If
            Exit Sub
        End If
        Dim sendBuffer As New List(Of Byte)

        'lanでの終了処理
        If sock IsNot Nothing Then
            Try
                ' Shutdown can throw when the peer has already gone or the socket is disposed;
                ' both cases are ignored so the close still happens.
                sock.Shutdown(SocketShutdown.Both)
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            End Try
            sock.Close()

            ' ReceiveCallback checks for Nothing here, so a late callback after this point exits
            ' at once.
            sock = Nothing
        End If
        If tcpClient IsNot Nothing Then
            tcpClient.Close()
            tcpClient = Nothing
        End If
        ' After a LAN session, the menu is switched back to USB, matching the connectType reset
        ' below.
        If connectType = 1 Then
            ToolStripMenuItem_Communication_ConnectType_USB.Checked = True
            ToolStripMenuItem_Communication_ConnectType_Lan.Checked = False
        Else
            'usbでの終了処理        
            'usbの場合
            If myDeviceDetected = True And errorDisconnect = False Then

                myWinUsbDevice.CloseDeviceHandle()

            End If
            myDeviceDetected = False
        End If

        ' All link state returns to USB defaults, with no endpoint, port −1 and version unknown,
        ' so the poll timer takes over USB probing again.
        connectIP = ""          '16.08.29
        connectPort = -1
        connectType = 0
        fConnectEther = False

        connectLediocVersion = 0
        connectLediocVersionStr = SYSTEM_VERSION_GET_FAILD
        connectLediocVersionStr_base = SYSTEM_VERSION_GET_FAILD

        updateConnectLabel(False)

        clearEtherReceiveCue() '16.08.10

    End Sub

    Public Function USB_Port_Open() As Boolean
        ' Wraps FindMyDevice, which opens the device only if it is not already detected.
        USB_Port_Open = FindMyDevice()
    End Function

    '===========================================================================================
    '  名称  FindMyDevice
    '
    '       デバイスの存在確認と接続を行う。
    '===========================================================================================
    Private Function FindMyDevice() As Boolean
        Dim deviceFound As Boolean
        Dim devicePathName As String = ""
        Dim myGuid As Guid
        Try

            ' Probing runs only while no device is detected; otherwise the function just returns
            ' True.
            If myDeviceDetected = False Then
                Dim gotHandle As Boolean

                '=========================================================
                ' 1. Retrieve the device path name 
                '   that Windows provides for the device interface class.
                ' 2. Open a handle to the device.
                ' 3. Register for device notifications.
                '=========================================================

                'デバイスのGUIDを文字列から変換
                myGuid = New Guid(WINUSB_DEMO_GUID_STRING)

                ' ***            
                ' API function: FindDeviceFromGuid
                '
                ' Purpose: This function uses the GUID to check 
                '         each connected device for a match.
                '   Retrieves the device path name of an attached device with a matching GUID.
                '
                ' Accepts: 
                '   An interface class GUID.
                '   A string that will receive the device path name.
                '   The function returns true if it finds a device that 
                '   has the interface GUID. 
                ' 

                deviceFound = myDeviceManagement.FindDeviceFromGuid(myGuid, devicePathName)

                ' **
                ' API function: GetDeviceHandle (myWinUsbDevice.GetDeviceHandle)
                '
                ' Purpose: Retrieves a handle to a device.
                '
                ' Accepts: A device path name returned by FindDeviceFromGuid
                '=========================================================


                If deviceFound = True Then
                    ' The path from FindDeviceFromGuid is opened as a WinUSB handle; the path is
                    ' kept so removal messages can be matched in OnDeviceChange.
                    gotHandle = myWinUsbDevice.GetDeviceHandle(devicePathName)


                    If gotHandle Then
                        myDeviceDetected = True
                        myDevicePathName = devicePathName

                    Else
                        myDeviceDetected = False
                        ' A failed open still calls CloseDeviceHandle to release anything partly
                        ' opened.
                        myWinUsbDevice.CloseDeviceHandle()

                    End If

                End If

                '=========================================================
                ' If the device is an open handle to the device,
                ' register to receive notifications when devices are added and removed.
                ' 
                ' Requires
                ' A Windows handle to the form to receive the notification messages.
                ' A GUID for the device interface class.
                ' A device notification handle.
                '
                ' Returns: True on success, False on failure.
                '=========================================================

                If myDeviceDetected = True Then

                    ' Registration sends WM_DEVICECHANGE messages to frmMy's window, which WndProc
                    ' routes to OnDeviceChange; the device is initialised only if registration
                    ' succeeds.
                    gotHandle = myDeviceManagement.RegisterForDeviceNotifications(myDevicePathName, frmMy.Handle, myGuid, deviceNotificationHandle)

                    If gotHandle = True Then
                        '接続時に送る処理の設定と一度データを送っておくことにより再接続を行いやすいようにしてある        
                        myWinUsbDevice.InitializeDevice()

                    End If

                End If

            End If
            ' The result is the detection flag, so a found device whose handle failed to open
            ' still returns False.
            FindMyDevice = myDeviceDetected
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub GetReceivedBulkData(ByVal ar As System.IAsyncResult)
        Const intCommandTimeoutMS As Integer = 1000
        Dim numBytesRead As UInteger
        Dim ascii As New System.Text.ASCIIEncoding()
        Dim strReceivedCommand As String = ""

        Try

            Dim bytRead_Buff() As Byte = Nothing


            '受信データの待ち受け開始
            ' The End method for the asynchronous call ReadFromDevice.
            ' The state of object is an instance of ReadFromDeviceDelegate.
            '===============

            Dim readDelegate As MainForm.ReadFromDeviceDelegate = CType(ar.AsyncState, MainForm.ReadFromDeviceDelegate)
            '==========
            ' Blocks until data is available or the read request times out.

            Dim intRet As Boolean

            '16.08.10
            readDelegate.EndInvoke(Me.gbytRead_Buff, numBytesRead, intRet, ar)

            ' Posts deg_updateDelegate to the UI thread instead of touching form state from this
            ' callback thread.
            BeginInvoke(deg_updateDelegate)

            '==========
            ' Read completed.
            '==========

            If Not (ar.IsCompleted And intRet) Then
                '無限ループに入る問題があるため対処 ver911
                myDeviceDetected = False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub updateDelegateWork()

        ' Sets the received flag when a read buffer exists and clears it when the buffer is
        ' Nothing.
        fCommunicateRecived = Not (gbytRead_Buff Is Nothing)

    End Sub

#Region "デバイス"

    '===========================================================================================
    '  名称  WndProc
    '
    '       デバイス接続時に実行 FindMyDeviceが実行されていない場合１回だけ存在を返答
    '===========================================================================================
    Protected Overrides Sub WndProc(ByRef m As Message)

        Const WM_DEVICECHANGE As Integer = &H219

        ' Only device-change messages are inspected; every message, this one included, still goes
        ' to the base WndProc.
        If (m.Msg = WM_DEVICECHANGE) Then
            OnDeviceChange(m)
        End If

        MyBase.WndProc(m)
    End Sub

    '===========================================================================================
    '  名称  OnDeviceChange
    '
    '       USBデバイスが検出された時の処理
    '===========================================================================================
    Friend Sub OnDeviceChange(ByVal m As Message)
        Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004

        Try

            '離れたデバイスが自分のコントロール用デバイスかどうか判別 
            If m.WParam.ToInt32 = DBT_DEVICEREMOVECOMPLETE Then

                '離れた情報があればそれはdeviceであるため外れたら用済みであるため        
                If (myDeviceManagement.DeviceNameMatch(m, myDevicePathName)) Then

                    ' Clears the flag on frmMy, so the next poll tick finds no device and begins
                    ' probing again.
                    frmMy.myDeviceDetected = False
                End If
            End If

            'ほかのデバイスが離れてもスルー
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

    Private Sub ToolStripMenuItem_Setting_AlwaysSimulate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Setting_AlwaysSimulate.Click
        ' Toggles the setting and its menu check together; turning it off sends the end-simulation
        ' command at once.
        alwaysSimulate = Not (alwaysSimulate)
        ToolStripMenuItem_Setting_AlwaysSimulate.Checked = alwaysSimulate
        If alwaysSimulate = False Then
            sendEndSimulate()
        End If
    End Sub

    Private Sub ToolStripMenuItem_File_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_File_New.Click
        ' Cancel keeps the current project untouched; on OK the data is cleared only after the
        ' create dialog also returns OK.
        If showOkCancelDialog("", "現在編集中のデータはクリアされます。" + vbCrLf + "よろしいですか?") = DialogResult.Cancel Then
            Exit Sub
        End If

        Using cpw As New CreateProjectWindow
            Dim subPath As String
            Dim prjPath As String
            With cpw
                ' "無題" is the untitled marker; an untitled project opens the dialog with defaults
                ' instead of the current path.
                If filePath.Equals("無題") Then
                    .init()
                Else
                    .init(filePath)
                End If
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    clearProjectData()
                    prjPath = .getProjectName
                    ' Project layout: <projectPath>\Project\<name>.prj, with Setup, Scene and
                    ' Pattern folders beside Project. For example, D:\Shows and Demo give
                    ' D:\Shows\Project\Demo.prj.
                    filePath = .getProjectPath & "\Project\" & prjPath & ".prj"
                    ''1015
                    subPath = filePath.Substring(0, filePath.LastIndexOf("\"c))
                    Directory.CreateDirectory(subPath)
                    Directory.CreateDirectory(.getProjectPath & "\Setup")
                    Directory.CreateDirectory(.getProjectPath & "\Scene")
                    Directory.CreateDirectory(.getProjectPath & "\Pattern")

                    ' The new, empty project is written at once so the file exists before it is
                    ' added to the history list.
                    saveProjectFile()
                    updateFormTitle()
                    addFileHistoryList(filePath)
                    showOkDialog("", "プロジェクトの作成が完了しました。")
                End If
            End With
            ' Runs whether the dialog was accepted or cancelled.
            refreshView()
        End Using
    End Sub

    Private Sub writeProjectData()
        ' binaryWriter is Nothing when openBinaryFile could not open the file.
        If binaryWriter Is Nothing Then
            showOkDialog("エラー", "書き込みファイルが開けませんでした。")
            Exit Sub
        End If

        ' Header: the 4-byte "PRJ3" magic, then a 5-character version; analyzeProjectData reads
        ' these same widths back.
        binaryWriter.Write(System.Text.Encoding.UTF8.GetBytes("PRJ3".ToCharArray))
        binaryWriter.Write(System.Text.Encoding.UTF8.GetBytes("00.26".ToCharArray))

        ' Sections are written one after another with no index, so this order must match the
        ' analyze calls in analyzeProjectData exactly.
        writeSetupData()
        writeGroupData()
        writeProgramData()
        writeEventData()
        writeSmpteEventData()
        writeRdmScheduleData()
        writeConfigData()
        writeUserEffectData()
        writeNetWorkSettingData()

    End Sub

    Private Function analyzeProjectData(buffer() As Byte) As Boolean
        Dim index As Integer = 0
        Dim data As String = System.Text.Encoding.UTF8.GetString(buffer, index, "PRJ2".Length)
        Dim fVersionUpped As Boolean = False            'バージョンアップしたかどうか

        Dim sorceSystemVersion = "00.26"
        Dim versionInfo() As String = sorceSystemVersion.Split(CType(".", Char))
        ' Only the part after the dot of the program's version (26) is used for comparison.
        Dim systemBaseVersion As Integer = CInt(versionInfo(1))

        Dim fileFolderPath = filePath.Substring(0, filePath.LastIndexOf("\"c))        'バージョンアップ用
        ' Base file name between the last backslash and the last dot; for D:\Shows\Demo.prj, the
        ' folder is D:\Shows and the name is Demo.
        Dim fileName = filePath.Substring(filePath.LastIndexOf("\"c) + 1, filePath.LastIndexOf("."c) - (filePath.LastIndexOf("\"c) + 1))

        ' Only the "PRJ2" and "PRJ3" magics are accepted.
        If Not (data = "PRJ2") And Not (data = "PRJ3") Then
            showOkDialog("エラー", "このデータはプロジェクトデータではありません。")
            Return False
        End If
        index += "PRJ2".Length

        fLoadingProject = True

        ' PRJ2 files have no version string. The file is moved into the new layout:
        ' D:\Shows\Demo.prj becomes D:\Shows\Demo\Project\Demo.prj, with the folders created here
        ' and the file written at the end of loading.
        If data = "PRJ2" Then
            projectVersion = "0.0.0"
            fVersionUpped = True
            filePath = fileFolderPath & "\" & fileName & "\Project\" & fileName & ".prj"
            Directory.CreateDirectory(fileFolderPath & "\" & fileName)
            Directory.CreateDirectory(fileFolderPath & "\" & fileName & "\Project")
            Directory.CreateDirectory(fileFolderPath & "\" & fileName & "\Setup")
            Directory.CreateDirectory(fileFolderPath & "\" & fileName & "\Scene")
            Directory.CreateDirectory(fileFolderPath & "\" & fileName & "\Pattern")
            showOkDialog("", "プロジェクトデータのバージョンが古いので新バージョンの構成で" & vbCrLf & "プロジェクトファイルを作成しなおします。" & vbCrLf & "新しいプロジェクトファイルは[" & fileFolderPath & "\" & fileName & "\Project]に保存されます。")
        Else
            projectVersion = System.Text.Encoding.UTF8.GetString(buffer, index, "00.26".Length)
            index += "00.26".Length
        End If

        Dim versionInfo2() As String = projectVersion.Split(CType(".", Char))
        ' Compares the second dot-separated part only: "00.27" gives 27 > 26 and is refused, and
        ' "0.0.7" gives 0 and is accepted.
        If CDbl(versionInfo2(1)) > systemBaseVersion Then
            showOkDialog("", "バージョンが新しいプロジェクトデータであるため開くことが出来ません。")
            Return False
        End If

        fCompletionAnalyzeProject = False
        If Not projectVersion = "00.26" Then
            'バージョンの古いプロジェクトデータを開いた場合のみ警告を表示
            If projectVersion = "0.0.7" And systemBaseVersion > 7 Then
                showOkDialog("", "バージョンの違うプロジェクトデータを開いたため、バージョンの補完を行います。上書き保存を行う前にプロジェクトファイルのバックアップをお勧めします。")
                fCompletionAnalyzeProject = True
            End If
        End If
        ' Each analyzer starts at the index given and returns the index after its section.
        index = analyzeSetupData(buffer, index)
        index = analyzeGroupData(buffer, index)
        index = analyzeProgramData(buffer, index)
        index = analyzeEventData(buffer, index)
        index = analyzeSmpteEventData(buffer, index)
        index = analyzeRdmScheduleData(buffer, index)
        index = analyzeConfigData(buffer, index)
        index = analyzeUserEffectData(buffer, index)
        index = analyzeNetWorkSettingData(buffer, index)

        '予備として読み込みを終えた段階でオブジェクトリストに全てのオブジェクトがはいっているようにして、破損防止策にする。
        clearObjectProperty()

        '背景イメージの読み込み
        Dim setupBgPath = fileFolderPath & "\setupBG"
        setupBgImage = Nothing
        ' The background image is optional; without a setupBG file next to the project file it
        ' stays Nothing.
        If File.Exists(setupBgPath) Then
            Dim imgFileStream As FileStream = Nothing
            Try
                '読み込み終了後は閉じないとエラーになる。
                imgFileStream = New FileStream(setupBgPath, FileMode.Open, FileAccess.Read)
                setupBgImage = Image.FromStream(imgFileStream)
            Finally
                If imgFileStream IsNot Nothing Then
                    imgFileStream.Close()
                    imgFileStream.Dispose()
                End If
            End Try
        End If

        'iniversionの読み込みを終えた時点で上書き保存を行う。
        If fVersionUpped = True Then
            ' An upgraded PRJ2 project is saved right away at its new path in PRJ3 form.
            saveProjectFile()
        End If

        ' Loading ends by clearing fLoadingProject, selecting program 0 and then refreshing the
        ' controls that depend on the area settings.
        fLoadingProject = False
        changeActiveProgram(0, 0)
        Me.EventControl.updateEventTimeLineAreaSelectControlEnabled(Me.SetupWindow.getAreaSettingParameter)
        SmpteEventControl.updateEventTimeLineAreaSelectControlEnabled(Me.SetupWindow.getAreaSettingParameter)
        checkAreaSetting()
        updateProjectEffectNumLabel()
        updatePatternGroupLoopLabel()
        initFixtureSimulateParam()

        Return True
    End Function

    Private Sub ToolStripMenuItem_File_Load_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_File_Load.Click
        If showOkCancelDialog("", "現在編集中のデータはクリアされます。" + vbCrLf + "よろしいですか?") = DialogResult.Cancel Then
            Exit Sub
        End If
        'すでに読み込まれているすべてのデータをクリア
        clearProjectData()

        Using ofd As New OpenFileDialog()
            '最初のフォルダを指定する
            '指定しない（空の文字列）の時は、現在のディレクトリが表示される
            ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            With ofd
                .CheckFileExists = True
                .Filter = "プロジェクトファイル|*.prj"
                .Multiselect = False
                .ShowDialog()
                ' ShowDialog's result is not checked; an empty FileName is taken as a cancel.
                If .FileName = "" Then Exit Sub

                ' The project code splits paths at "\"; the dialog gives the system's separator.
                filePath = .FileName.Replace(Path.DirectorySeparatorChar, "\"c)
                readFile(filePath, -1)
                ' readFile fills byteBuffer, and its whole contents are parsed as one project
                ' image.
                Dim analyzeFlag As Boolean = analyzeProjectData(byteBuffer.toArray)

                If analyzeFlag = False Then
                    ' On failure the title reverts to untitled, so a later Save cannot overwrite
                    ' the file that failed to load.
                    filePath = "無題"
                    updateFormTitle()
                    showOkDialog("エラー", "ファイルの読み込みに失敗しました。")
                    Exit Sub
                End If
            End With

            updateFormTitle()
            addFileHistoryList(filePath)
            refreshView()
            showOkDialog("", "ファイルの読み込みが完了しました。")
        End Using
    End Sub

    Private Sub ToolStripMenuItem_File_NewSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_File_NewSave.Click
        Using cpw As New CreateProjectWindow
            Dim subPath As String
            Dim prjPath As String
            With cpw
                If filePath.Equals("無題") Then
                    .init()
                Else
                    ' The dialog starts on the desktop, under the current file's name up to its
                    ' first dot; for example, Demo.prj gives <Desktop>\Demo.
                    .init(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\" & filePath.Substring(filePath.LastIndexOf("\"c) + 1).Split(CType(".", Char))(0))
                End If
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    prjPath = .getProjectName
                    filePath = .getProjectPath & "\Project\" & prjPath & ".prj"
                    subPath = filePath.Substring(0, filePath.LastIndexOf("\"c))
                    Directory.CreateDirectory(subPath)
                    Directory.CreateDirectory(.getProjectPath & "\Setup")
                    Directory.CreateDirectory(.getProjectPath & "\Scene")
                    Directory.CreateDirectory(.getProjectPath & "\Pattern")

                    saveProjectFile()
                    If setupBgImage IsNot Nothing Then
                        ' The background is copied into a new Bitmap and saved as JPEG to
                        ' Project\setupBG, the file analyzeProjectData loads back.
                        Dim tempBgImage As Bitmap = New Bitmap(setupBgImage)
                        tempBgImage.Save((.getProjectPath & "\Project\" & "setupBG").Replace("\"c, Path.DirectorySeparatorChar), Imaging.ImageFormat.Jpeg)
                        tempBgImage.Dispose()
                    End If


                    updateFormTitle()
                    addFileHistoryList(filePath)
                    showOkDialog("", "プロジェクトを保存しました")
                End If
            End With
            refreshView()
        End Using

    End Sub

    Private Sub saveProjectFile()
        ' FileMode.Create replaces any existing file, so each save rewrites the whole project.
        openBinaryFile(filePath, FileMode.Create)
        writeProjectData()
        closeBinaryFile()
    End Sub

    Private Sub ToolStripMenuItem_File_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_File_Save.Click
        ' Save needs an existing path; an untitled project must go through Save As first.
        If filePath = "無題" Then
            showOkDialog("", "このプロジェクトのファイルが作成されていません" + vbCrLf + "一度名前をつけて保存をして下さい。")
            Exit Sub
        End If

        saveProjectFile()
        addFileHistoryList(filePath)
        showOkDialog("", "ファイルを保存しました。")
    End Sub

    Private Sub ToolStripMenuItem_File_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_File_Exit.Click
        Me.Close()

    End Sub

    Private Sub objectPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim G As Graphics = e.Graphics
        ' Width and height are reduced by 1 so the right and bottom edges of the border fall
        ' inside the clip area.
        G.DrawRectangle(Pens.Black, 0, 0, G.ClipBounds.Width - 1, G.ClipBounds.Height - 1)
    End Sub

    Private Sub SplitContainer_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs)
        ' Redraws are skipped until fLunch is set.
        If fLunch Then
            refreshView()
        End If
    End Sub

    Private Sub MainCtrlTab_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainCtrlTab.SelectedIndexChanged
        updateMainCtrlTabMode()
        resizePatchCanvasPanel()
        ' Switching tabs drops any range selection and its saved coordinates from the previous
        ' tab.
        rangeSetupObjects.Clear()
        rangeSetupObjectBeforeCoords.Clear()
        refreshView()
    End Sub

    Private Sub MainCtrlTab_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles MainCtrlTab.Selecting
        ' Tab changes are blocked during step communication, and blocked in modes 3, 4 and 5 while
        ' that mode's simulation is running.
        If fStepCommunicate Then
            e.Cancel = True
        End If

        If mainMode = 3 Then
            If isSimulate Then
                e.Cancel = True
            End If
        ElseIf mainMode = 4 Then
            If Me.EventControl.isSimulate Then
                e.Cancel = True
            End If
        ElseIf mainMode = 5 Then
            If SmpteEventControl.isSimulate Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub switchModeControlObjectState(ByVal mode As Integer)
    End Sub
End Class
