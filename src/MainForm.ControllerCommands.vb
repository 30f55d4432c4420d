' Builds the controller commands and sends them over the link that connectType selects. With
' connectType 0 (USB) a command goes to the WinUSB device as a vendor request code, followed by a
' payload. With connectType 1 (LAN) it goes over TCP as a byte frame that starts with bytes 42, 80
' and ends with 13. Most senders build the frame in a byte list and hand it to sendData, while a
' few call sendEther or the USB device directly. Several LAN layouts depend on
' connectLediocVersion, so updateConnectedLediocVersion must run after connecting and before those
' sends.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ' Data buffer for incoming data.

    Private Sub ToolStripMenuItem_Communication_ConnectType_USB_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem_Communication_ConnectType_USB.Click
        ' Drops any current link before switching. Only the type and the menu ticks change here,
        ' and this handler opens no USB connection.
        Call closeConnection(False)
        Me.connectType = 0
        ToolStripMenuItem_Communication_ConnectType_USB.Checked = True
        ToolStripMenuItem_Communication_ConnectType_Lan.Checked = False
    End Sub

    Private Sub ToolStripMenuItem_Communication_ConnectType_Lan_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem_Communication_ConnectType_Lan.Click
        Call closeConnection(False)
        ' connectEther is given the stored IP and port, and the menu ticks move to LAN only when
        ' it succeeds.
        If connectEther(connectSettingIP, connectSettingPort) Then
            Call Common.showOkDialog("", "LAN接続を行いました。")
            ToolStripMenuItem_Communication_ConnectType_USB.Checked = False
            ToolStripMenuItem_Communication_ConnectType_Lan.Checked = True
        Else
            ' On failure the ticks fall back to USB and closeConnection is called again.
            ToolStripMenuItem_Communication_ConnectType_USB.Checked = True
            ToolStripMenuItem_Communication_ConnectType_Lan.Checked = False
            Call closeConnection(False)
        End If
    End Sub

    ''' <summary>
    ''' Can be called from any thread. Off the UI thread it re-posts itself with BeginInvoke, so the
    ''' caller does not wait for the UI. On the UI thread it shows the connected or not-connected
    ''' text and enables the six RDM buttons only while connected.
    ''' </summary>
    Public Sub updateConnectLabel(flag As Boolean)
        If Me.InvokeRequired Then
            ' Posting is skipped once isFormClosing is set, so no update is queued for a form that
            ' is shutting down.
            If isFormClosing = False Then
                Me.BeginInvoke(New updateConnectLabelDelegate(AddressOf updateConnectLabel), New Object() {flag})
            End If
        Else

            If flag Then
                ' The connected text names the link: connectType 0 shows "USB" and any other value
                ' shows "LAN".
                statusLabel.Text = SYSTEM_CONNECTION + "(" + If(Me.connectType = 0, "USB", "LAN") + ")"
                statusLabel.ForeColor = Color.Blue
            Else
                statusLabel.Text = SYSTEM_NOT_CONNECTION
                statusLabel.ForeColor = Color.Red
            End If

            RdmSaveButton.Enabled = flag
            RdmSearchButton.Enabled = flag
            RdmDeviceGetButton.Enabled = flag
            RdmGetDeviceLabelButton.Enabled = flag
            RdmConnectCheckButton.Enabled = flag
            RdmTuCheckButton.Enabled = flag
        End If
    End Sub

    ''' <summary>
    ''' Sends a six-byte status query only when connectType is 1, and does nothing for USB. The
    ''' reply is not read here.
    ''' </summary>
    Sub sendEtherGetControllerStatus()
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Select Case Me.connectType
            Case 1
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(83)
                sendDat.Add(82)
                sendDat.Add(0)
                sendDat.Add(13)
                Call sendEther(sendDat.ToArray, False)
        End Select
    End Sub

    ''' <summary>
    ''' Reads the controller version as "a.b.c", adding a "(x)" suffix when fGetSpecial is set. USB
    ''' does one control read, while LAN sends a query frame and polls for the reply. A missing USB
    ''' device, a LAN timeout or an unknown connectType all end at the SYSTEM_VERSION_GET_FAILD
    ''' return.
    ''' </summary>
    Public Function sendGetVersion(Optional fGetSpecial As Boolean = True, Optional fVersionCommandInSizeData As Boolean = True) As String
        Dim fRead As Boolean
        Dim fRecomd As Boolean
        Dim version As String = ""

        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim timer As Timers.Timer = New Timers.Timer()

        ' fStepCommunicate is forced True during the LAN exchange. Its previous value is kept here
        ' and put back on both the success path and the timeout path.
        fRecomd = fStepCommunicate
        Select Case Me.connectType
            Case 0  ' USB
                If myDeviceDetected Then
                    ' ReDim readData(6) gives seven bytes. Index 0 is not used, indexes 1 to 3 are
                    ' the version numbers, and index 4 is the suffix.
                    ReDim readData(6)
                    myWinUsbDevice.Do_Control_Read_Transfer(readData, &H56, 0, 0, CUShort(readData.Length))
                    version = CType(readData(1), String) + "." + CType(readData(2), String) + "." + CType(readData(3), String)
                    ' A suffix byte of 0 means no suffix. Values 1 to 9 are shown as a number, so
                    ' bytes 4, 2, 1, 3 give "4.2.1(3)". Values of 10 and above are turned into a
                    ' character with Chr.
                    If fGetSpecial AndAlso readData(4) <> 0 Then
                        If readData(4) <= 9 Then
                            version = version + "(" + CType(readData(4), String) + ")"
                        Else
                            version = version + "(" + CType(Chr(readData(4)), String) + ")"
                        End If
                    End If

                    Return version
                End If
            Case 1  ' LAN
                fStepCommunicate = True
                ' If the LAN link is not up, the loop is skipped and the method falls through to
                ' the failure return.
                If Me.fConnectEther Then
                    Me.fGetVersion = True
                    ' fEtherReceived is cleared before sending, so only a reply that arrives after
                    ' this request can end the wait.
                    Me.fEtherReceived = False
                    sendDat.Add(42)
                    sendDat.Add(80)
                    sendDat.Add(86)
                    sendDat.Add(82)
                    sendDat.Add(0)
                    sendDat.Add(13)
                    ' The timer is started before the send so that the timeout covers the whole
                    ' round trip.
                    Call startTimeoutTimer()
                    Call sendEther(sendDat.ToArray, fVersionCommandInSizeData)
                    ' The loop ends when the link drops, when a matching reply is parsed, or when
                    ' fTcpTimeout becomes true.
                    While fConnectEther
                        Call updateEtherReceiveData()
                        If fEtherReceived Then
                            fRead = True
                            ' Only replies of at least 9 bytes are examined: four header bytes,
                            ' three version bytes and the suffix byte at index 7.
                            If tcpReceiveData.Length >= 9 Then
                                Dim ackStr As String = System.Text.Encoding.ASCII.GetString(tcpReceiveData, 0, 4)
                                ' A matching header marks the version reply. It is parsed with the
                                ' same rules as the USB read, shifted so that the numbers start at
                                ' index 4.
                                If ackStr.Equals("*Lvr") Then
                                    fRead = False
                                    version = CType(tcpReceiveData(4), String) + "." + CType(tcpReceiveData(5), String) + "." + CType(tcpReceiveData(6), String)
                                    If fGetSpecial AndAlso tcpReceiveData(7) <> 0 Then
                                        If tcpReceiveData(7) <= 9 Then
                                            version = version + "(" + CType(tcpReceiveData(7), String) + ")"
                                        Else
                                            version = version + "(" + CType(Chr(tcpReceiveData(7)), String) + ")"
                                        End If
                                    End If

                                    ' Before returning, the saved flag is restored, fGetVersion is
                                    ' cleared and the receive queue is emptied, so later commands
                                    ' do not see this reply.
                                    fStepCommunicate = fRecomd
                                    fGetVersion = False
                                    Call clearEtherReceiveCue()

                                    Return version
                                End If

                                ' A long enough reply with a different header restarts the
                                ' timeout, so other traffic extends the wait instead of ending it.
                                ' Replies shorter than 9 bytes do not restart it.
                                If fRead Then
                                    Call startTimeoutTimer()
                                End If
                            End If
                        End If
                        If fTcpTimeout Then
                            Exit While
                        End If
                    End While
                End If
                fStepCommunicate = fRecomd
        End Select
        ' fGetVersion is cleared on every failure path as well.
        fGetVersion = False
        Return SYSTEM_VERSION_GET_FAILD
    End Function

    '接続中コントローラのバージョン取得 "5.3.0(2)" → _base "5.3.0(2)", Str "5.3.0", 数値 530 (失敗時 0)
    Public Sub updateConnectedLediocVersion()
        connectLediocVersionStr_base = sendGetVersion()
        If connectLediocVersionStr_base = SYSTEM_VERSION_GET_FAILD Then
            connectLediocVersionStr = SYSTEM_VERSION_GET_FAILD
            ' Zero makes every version threshold test, such as the 430 checks in the senders,
            ' treat the controller as older.
            connectLediocVersion = 0
        Else
            connectLediocVersionStr = connectLediocVersionStr_base.Split("("c)(0)
            ' The dots are removed and the remaining digits are parsed as one integer, which is
            ' the value the 430 tests in the senders compare against.
            connectLediocVersion = Integer.Parse(connectLediocVersionStr.Replace(".", ""))
        End If
    End Sub

    '全機能の対応バージョン(FARM_VER_DAYACROSS)に満たないコントローラへの警告
    Public Sub showConnectedLediocVersionWarning()
        ' The warning shows the full string including the suffix, taken from
        ' connectLediocVersionStr_base rather than the trimmed string.
        If connectLediocVersion < FARM_VER_DAYACROSS Then
            showOkDialog("", "接続中のコントローラのバージョン(" + connectLediocVersionStr_base + ")は" + vbCrLf + "一部の機能に対応していません。")
        End If
    End Sub

    ''' <summary>
    ''' Wraps simulation bytes built by the caller. USB sends them unchanged, while LAN adds a
    ''' three-byte prefix in front and a trailing 13.
    ''' </summary>
    Sub sendSimulateData(ByVal simDat As Byte())

        Dim sendDat As List(Of Byte) = New List(Of Byte)

        ' データ作成
        Select Case Me.connectType
            Case 0  ' USB
                Call sendDat.AddRange(simDat)
            Case 1  ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(83)
                sendDat.AddRange(simDat)
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Ends the simulation. USB sends only a vendor request and LAN sends a fixed ten-byte frame.
    ''' Each path first checks that its link is up, so calling it while disconnected does nothing.
    ''' </summary>
    Sub sendEndSimulate()

        Dim sendDat As List(Of Byte) = New List(Of Byte)

        ' データ作成
        Select Case Me.connectType
            Case 0  ' USB
                If myDeviceDetected Then
                    myWinUsbDevice.Do_Control_VendorRequest(&H45, 0, 0, 0)
                End If
            Case 1  ' LAN
                ' データ作成
                If Me.fConnectEther Then
                    sendDat.Add(42)
                    sendDat.Add(80)
                    sendDat.Add(83)
                    sendDat.Add(65)
                    sendDat.Add(69)
                    sendDat.Add(0)
                    sendDat.Add(0)
                    sendDat.Add(0)
                    sendDat.Add(0)
                    sendDat.Add(13)
                    Call sendEther(sendDat.ToArray, False)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sends one parameter for a group. On LAN the width of the group field depends on
    ''' connectLediocVersion, so that value must have been read beforehand.
    ''' </summary>
    Sub sendSimulateParameter(ByVal groupNum As Integer, ByVal param As Integer)

        Dim sendDat As List(Of Byte) = New List(Of Byte)

        ' データ作成
        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H33, groupNum, param, 0)
            Case 1  ' LAN
                If Me.fConnectEther Then
                    sendDat.Add(42)
                    sendDat.Add(80)
                    sendDat.Add(83)
                    sendDat.Add(65)
                    sendDat.Add(&H33)
                    ' Below 430 the group is one byte (0 to 255) and a zero pad follows param.
                    ' From 430 the group is two bytes and no pad is added, so both frames are nine
                    ' bytes long.
                    If connectLediocVersion < 430 Then
                        sendDat.Add(groupNum)
                    Else
                        ' GetBytes returns the machine's byte order and the loop adds the bytes
                        ' backwards, giving high byte first on a little-endian machine. For
                        ' example, group 300 (&H012C) is sent as &H01, &H2C. CUShort throws for
                        ' values outside 0 to 65535.
                        Dim val() As Byte = BitConverter.GetBytes(CUShort(groupNum))
                        For i As Integer = val.Length - 1 To 0 Step -1
                            sendDat.Add(val(i))
                        Next
                    End If
                    ' param is added as a single byte, so it must be 0 to 255.
                    sendDat.Add(param)
                    If connectLediocVersion < 430 Then
                        sendDat.Add(0)
                    End If
                    sendDat.Add(13)
                    Call sendEther(sendDat.ToArray, False)
                End If
        End Select

    End Sub


    ''' <summary>
    ''' Sends one fixture's color offsets. USB sends a vendor request carrying fixtureNum, then the
    ''' offset bytes through sendData. LAN puts fixtureNum as two reversed bytes between the
    ''' four-byte header and the data, followed by 0 and 13.
    ''' </summary>
    Sub sendColorOffsetData(ByVal fixtureNum As Integer, ByVal colorOffsetDat As Byte())
        Dim sendDat As List(Of Byte) = New List(Of Byte)

        ' データ作成
        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H4F, fixtureNum, 0, 0)
                Call sendDat.AddRange(colorOffsetDat)
            Case 1  ' Lan
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(79)
                sendDat.Add(83)
                Dim val() As Byte = BitConverter.GetBytes(CUShort(fixtureNum))
                For i As Integer = val.Length - 1 To 0 Step -1
                    sendDat.Add(val(i))
                Next
                sendDat.AddRange(colorOffsetDat)
                sendDat.Add(0)
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)

        ' The 20 ms sleep after sending spaces out consecutive calls, and it blocks the calling
        ' thread while it waits.
        Threading.Thread.Sleep(20)
    End Sub

    ''' <summary>
    ''' Sends one group's data for a fixture. The LAN groupId field follows the same version rule as
    ''' sendSimulateParameter. Below 430 it is one byte with a trailing zero, and from 430 it is two
    ''' reversed bytes with no zero, so the frame length is the same either way.
    ''' </summary>
    Sub sendGroupData(ByVal groupId As Integer, ByVal fixtureNum As Integer, ByVal groupDat As Byte())
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        ' データ作成
        Select Case Me.connectType
            Case 0      ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H47, groupId, fixtureNum, 0)
                Call sendDat.AddRange(groupDat)
            Case 1
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H47)
                sendDat.Add(83)
                If connectLediocVersion < 430 Then
                    sendDat.Add(groupId)
                Else
                    Dim val() As Byte = BitConverter.GetBytes(CUShort(groupId))
                    For i As Integer = val.Length - 1 To 0 Step -1
                        sendDat.Add(val(i))
                    Next
                End If
                ' fixtureNum is always two bytes, reversed like the group id, whatever the
                ' version.
                Dim fixNum() As Byte = BitConverter.GetBytes(CUShort(fixtureNum))
                For i As Integer = fixNum.Length - 1 To 0 Step -1
                    sendDat.Add(fixNum(i))
                Next
                sendDat.AddRange(groupDat)
                If connectLediocVersion < 430 Then
                    sendDat.Add(0)
                End If
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)

        Threading.Thread.Sleep(20)
    End Sub

    ''' <summary>
    ''' Uses the same frame pattern as sendColorOffsetData, with its own command byte and request
    ''' code and no sleep afterwards.
    ''' </summary>
    Sub sendAddressPatchData(ByVal fixtureNum As Integer, ByVal addrDat As Byte())
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Select Case Me.connectType
            Case 0      ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H41, fixtureNum, 0, 0)
                sendDat.AddRange(addrDat)
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H41)
                sendDat.Add(83)
                Dim val() As Byte = BitConverter.GetBytes(CUShort(fixtureNum))
                For i As Integer = val.Length - 1 To 0 Step -1
                    sendDat.Add(val(i))
                Next
                sendDat.AddRange(addrDat) ' データをコピー
                sendDat.Add(0)
                sendDat.Add(13)
        End Select
        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)

    End Sub

    Sub sendProjectStart()
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim fileName As String
        Dim nameDat As Byte()
        ' データ作成
        fileName = filePath.Substring(filePath.LastIndexOf("\"c) + 1)
        ' The length sent is the count of encoded bytes, not of characters, since Shift-JIS uses
        ' two bytes for many characters.
        nameDat = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(fileName.ToCharArray) ' shift_jisに変換
        Dim val As Integer = 0
        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H4E, nameDat.Length, 0, 0)
                Threading.Thread.Sleep(20)
                ' The USB payload is a four-byte length that counts itself plus the two zero
                ' bytes, then the two zeros, then the name. A 10-byte name gives a length of 16.
                sendDat.AddRange(BitConverter.GetBytes(nameDat.Length + 6)) ' 4 byte
                sendDat.Add(0)
                sendDat.Add(0) ' 6 byte
                sendDat.AddRange(nameDat)
            Case 1  ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H53)
                ' LAN sends the name length as two bytes in machine order, not reversed like the
                ' fixture numbers.
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nameDat.Length)))
                sendDat.AddRange(nameDat) ' データをコピー
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)

    End Sub

    ''' <summary>
    ''' Sends one chunk of project data: the size bytes starting at index of dataBuff, tagged with
    ''' its chunk number nowNum and the total maxNum. GetRange throws if index plus size runs past
    ''' the end of the buffer.
    ''' </summary>
    Private Sub sendProjectData(ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)

        ' The whole buffer is copied into a list so that GetRange can slice out the chunk.
        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                ' USB passes maxNum in the vendor request and waits 20 ms before sending the
                ' chunk.
                myWinUsbDevice.Do_Control_VendorRequest(&H52, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                ' The chunk header is six bytes: a four-byte length that includes those six bytes,
                ' then nowNum as two bytes. A 512-byte chunk therefore starts with the length 518.
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))

            Case 1  ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H44)
                sendDat.Add(&H53)
                ' LAN writes maxNum and nowNum as two-byte Short values in machine order, and the
                ' CType to Short throws above 32767.
                sendDat.AddRange(BitConverter.GetBytes(CType(maxNum, Short)))
                sendDat.AddRange(BitConverter.GetBytes(CType(nowNum, Short)))

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Follows the same chunk scheme as sendProjectData with its own codes. On LAN, maxNum and
    ''' nowNum are single bytes, so both must be 0 to 255.
    ''' </summary>
    Private Sub sendProjectTemplateData(ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)

        transData.AddRange(dataBuff) ' データをコピー

        ' データ作成
        Select Case Me.connectType
            Case 0  ' USB
                ' The USB path here also sleeps 20 ms before the vendor request, not only after
                ' it.
                Threading.Thread.Sleep(20)
                myWinUsbDevice.Do_Control_VendorRequest(&H54, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1  ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H54)
                sendDat.Add(&H53)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Sends one chunk of the pattern given by id. USB passes id and maxNum in the vendor request.
    ''' LAN puts id as two bytes, then single-byte maxNum and nowNum.
    ''' </summary>
    Private Sub sendPatternData(ByVal id As Integer, ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)
        Dim idData As Byte()

        ' The id is not reversed, so id 300 becomes &H2C, &H01 on a little-endian machine, the
        ' opposite order from the group and fixture fields.
        idData = BitConverter.GetBytes(CUShort(id))
        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H50, id, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H50)
                sendDat.Add(&H53)
                sendDat.AddRange(idData)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Generic chunk sender. The caller supplies the first five characters of lanHeader as the LAN
    ''' header and usbHeader as the USB request code. A lanHeader shorter than five characters makes
    ''' idData(4) throw.
    ''' </summary>
    Private Sub sendFileData(ByVal dataBuff() As Byte, ByVal lanHeader As String, ByVal usbHeader As Char, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer, Optional fNum2Byte As Boolean = False)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)
        Dim idData As Char() = lanHeader.ToCharArray

        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                ' Asc turns usbHeader into its character code, which is used as the request code.
                myWinUsbDevice.Do_Control_VendorRequest(Asc(usbHeader), 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(Asc(idData(0)))
                sendDat.Add(Asc(idData(1)))
                sendDat.Add(Asc(idData(2)))
                sendDat.Add(Asc(idData(3)))
                sendDat.Add(Asc(idData(4)))
                ' Both LAN count layouts take four bytes. With fNum2Byte set, maxNum and nowNum
                ' are two-byte Shorts in machine order. Otherwise two zero bytes come first,
                ' followed by single-byte counts limited to 0 to 255.
                If fNum2Byte Then
                    sendDat.AddRange(BitConverter.GetBytes(CType(maxNum, Short)))
                    sendDat.AddRange(BitConverter.GetBytes(CType(nowNum, Short)))
                Else
                    sendDat.Add(0)
                    sendDat.Add(0)
                    sendDat.Add(maxNum)
                    sendDat.Add(nowNum)
                End If

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Uses the same LAN layout as the default (fNum2Byte False) form of sendFileData, with a fixed
    ''' header, and the shared six-byte chunk header on USB.
    ''' </summary>
    Private Sub sendPatternIndexData(ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)


        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H46, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H46)
                sendDat.Add(&H53)

                sendDat.Add(0)
                sendDat.Add(0)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Has the same shape as sendPatternIndexData; only the USB request code and the fourth LAN
    ''' header byte differ.
    ''' </summary>
    Private Sub sendSceneAllData(ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)


        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H4C, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H48)
                sendDat.Add(&H53)

                sendDat.Add(0)
                sendDat.Add(0)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Has the same shape again, with its own request code and its own fourth header byte.
    ''' </summary>
    Private Sub sendSceneIndexData(ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)


        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H56, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H4A)
                sendDat.Add(&H53)

                sendDat.Add(0)
                sendDat.Add(0)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Uses the same layout as sendPatternData: on LAN the id is sent unreversed as two bytes, and
    ''' on USB it is passed in the vendor request.
    ''' </summary>
    Private Sub sendSceneData(ByVal id As Integer, ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)
        Dim idDat As Byte()

        idDat = BitConverter.GetBytes(CUShort(id))
        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H53, id, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H53)
                sendDat.Add(&H53)
                sendDat.AddRange(idDat)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Asks for RDM device information for one universe over LAN. univ is added as a single byte,
    ''' so it must be 0 to 255.
    ''' </summary>
    Private Sub sendGetRdmDeviceInfo(ByVal univ As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Select Case Me.connectType
            Case 0  ' USB
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H55)
                sendDat.Add(&H52)

                sendDat.Add(univ)
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Uses the same layout as sendPatternData and sendSceneData, with the schedule's own codes.
    ''' </summary>
    Private Sub sendRdmScheduleData(ByVal id As Integer, ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)
        Dim idDat As Byte()

        idDat = BitConverter.GetBytes(CUShort(id))
        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H45, id, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H45)
                sendDat.Add(&H53)
                sendDat.AddRange(idDat)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub


    ''' <summary>
    ''' Uses the same layout again, with &amp;H34 as both the USB request code and the fourth LAN
    ''' header byte.
    ''' </summary>
    Private Sub sendSmpteSceneData(ByVal id As Integer, ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)
        Dim idDat As Byte()

        idDat = BitConverter.GetBytes(CUShort(id))
        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H34, id, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1      ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H34)
                sendDat.Add(&H53)
                sendDat.AddRange(idDat)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub

    ''' <summary>
    ''' Chunk sender shaped like sendProjectTemplateData: on LAN the single-byte counts follow the
    ''' five-byte header directly.
    ''' </summary>
    Private Sub sendDmxPatchData(ByVal dataBuff() As Byte, ByVal index As Integer, ByVal size As Integer, ByVal nowNum As Integer, ByVal maxNum As Integer)
        Dim sendDat As List(Of Byte) = New List(Of Byte)
        Dim transData As List(Of Byte) = New List(Of Byte)
        Dim fileName As String

        fileName = filePath.Substring(0, filePath.LastIndexOf("\"c))

        transData.AddRange(dataBuff) ' データをコピー

        Select Case Me.connectType
            Case 0  ' USB
                myWinUsbDevice.Do_Control_VendorRequest(&H58, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                sendDat.AddRange(BitConverter.GetBytes(size + 6)) ' 4 byte
                sendDat.AddRange(BitConverter.GetBytes(CUShort(nowNum))) ' 2 byte
                sendDat.AddRange(transData.GetRange(index, size))
            Case 1  ' LAN
                sendDat.Add(42)
                sendDat.Add(80)
                sendDat.Add(&H43)
                sendDat.Add(&H58)
                sendDat.Add(&H53)
                sendDat.Add(maxNum)
                sendDat.Add(nowNum)

                sendDat.AddRange(transData.GetRange(index, size))
                sendDat.Add(13)
        End Select

        ' データ送信
        Call sendData(sendDat.ToArray, sendDat.Count)
    End Sub
End Class
