' Builds and sends controller transfer commands over one of two links chosen by connectType. For
' 0, a WinUSB vendor control request goes out, often followed by a bulk payload with a 4-byte
' length, a 2-byte block number and data. For 1, data is wrapped in an ASCII frame that starts
' with '*P' and ends with CR. Many senders read their payload with readFile from folders under the
' grandparent of filePath, through the shared byteBuffer; others slice a caller's buffer. Every
' bulk write goes through sendData, which needs myDeviceDetected, and every LAN frame goes through
' sendEther, which needs fConnectEther and may insert a 2-byte length.
Partial Public Class MainForm
    Inherits Form

    '通信オブジェクト

    Private Sub sendGroupData(dataBuff As Byte(), index As Integer, size As Integer, nowNum As Integer, maxNum As Integer)

        ' Sends one block of a multi-block transfer: the size bytes starting at index in dataBuff,
        ' with nowNum as this block's number and maxNum as the block count. The buffer is copied
        ' into a list only so GetRange can slice it, so index + size must stay within dataBuff.
        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                ' The block count rides in the control request (&H48) before the block itself goes
                ' out as bulk data, 20 ms later.
                myWinUsbDevice.Do_Control_VendorRequest(&H48, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                ' USB block header: the 4-byte length counts itself and the 2-byte block number,
                ' so size 100 gives a length of 106, and 106 bytes go out in total.
                dataList.AddRange(BitConverter.GetBytes(size + 6))
                ' The block number takes 2 bytes, and CUShort needs nowNum between 0 and 65535.
                dataList.AddRange(BitConverter.GetBytes(CUShort(nowNum)))
                dataList.AddRange(sendBuff.GetRange(index, size))

            Case 1
                ' LAN frame: '*PCGS', then the block count and block number as single bytes (each
                ' must fit 0 to 255), the slice, then CR; sendEther may later insert a length
                ' after the '*'.
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H47)  'G
                dataList.Add(&H53)  'S
                dataList.Add(maxNum)
                dataList.Add(nowNum)
                dataList.AddRange(sendBuff.GetRange(index, size))
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Uses the same block framing as sendGroupData, with control request &amp;H4A and LAN tag
    ''' '*PCOS'.
    ''' </summary>
    Private Sub sendRgbOffsetData(dataBuff As Byte(), index As Integer, size As Integer, nowNum As Integer, maxNum As Integer)

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)
        Dim dirPath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H4A, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(size + 6))
                dataList.AddRange(BitConverter.GetBytes(CUShort(nowNum)))
                dataList.AddRange(sendBuff.GetRange(index, size))

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H4F)  'O
                dataList.Add(&H53)  'S
                dataList.Add(maxNum)
                dataList.Add(nowNum)
                dataList.AddRange(sendBuff.GetRange(index, size))
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Uses the same block framing as sendGroupData, with control request &amp;H4B and LAN tag
    ''' '*PCKS'.
    ''' </summary>
    Private Sub sendKikanData(dataBuff As Byte(), index As Integer, size As Integer, nowNum As Integer, maxNum As Integer)

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H4B, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(size + 6))
                dataList.AddRange(BitConverter.GetBytes(CUShort(nowNum)))
                dataList.AddRange(sendBuff.GetRange(index, size))

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H4B)  'K
                dataList.Add(&H53)  'S
                dataList.Add(maxNum)
                dataList.Add(nowNum)
                dataList.AddRange(sendBuff.GetRange(index, size))
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub


    Private Sub sendYoubiData()

        Dim dataList = New List(Of Byte)
        Dim dirPath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        ' dirPath is a prefix of filePath, so cutting filePath at dirPath's last backslash gives
        ' the grandparent folder: for C:\Proj\Sub\file, dirPath becomes C:\Proj\Sub and then
        ' C:\Proj.
        dirPath = filePath.Substring(0, dirPath.LastIndexOf("\"c))

        ' readFile leaves the file's bytes in the shared byteBuffer, which the frame below reads,
        ' so nothing may refill byteBuffer in between.
        readFile(dirPath + "\Setup\YOUBI.DAT", -1)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H59, 0, 0, 0)
                Threading.Thread.Sleep(20)
                ' Whole-file USB frame: the same 6-byte header as a block send, but the block
                ' number is 0, written as two zero bytes.
                dataList.AddRange(BitConverter.GetBytes(byteBuffer.Count + 6))
                dataList.Add(0)
                dataList.Add(0)
                dataList.AddRange(byteBuffer.toArray())

            Case 1
                ' The LAN frame '*PCYS' has no block fields; the whole file follows the tag.
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H59)  'Y
                dataList.Add(&H53)  'S
                dataList.AddRange(byteBuffer.toArray())
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Follows the whole-file pattern of sendYoubiData, with Setup\SETUP.DAT, control request
    ''' &amp;H55 and LAN tag '*PCUS'.
    ''' </summary>
    Private Sub sendSetupData()

        Dim dataList = New List(Of Byte)
        Dim dirPath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        dirPath = filePath.Substring(0, dirPath.LastIndexOf("\"c))

        readFile(dirPath + "\Setup\SETUP.DAT", -1)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H55, 0, 0, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(byteBuffer.Count + 6))
                dataList.Add(0)
                dataList.Add(0)
                dataList.AddRange(byteBuffer.toArray())


            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H55)  'U
                dataList.Add(&H53)  'S
                dataList.AddRange(byteBuffer.toArray())
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    Private Sub sendTokuteiData(monthParam As Integer, dayParam As Integer)

        Dim dataList = New List(Of Byte)
        Dim dirPath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        dirPath = filePath.Substring(0, dirPath.LastIndexOf("\"c))
        ' The file name is DAY plus a two-digit month and day, so month 3, day 7 reads
        ' Setup\DAY0307.DAT. PadLeft only widens, so three-digit values pass unchanged.
        readFile(dirPath + "\Setup\DAY" + monthParam.ToString().PadLeft(2, "0"c) + dayParam.ToString().PadLeft(2, "0"c) + ".DAT", -1)

        Select Case connectType
            Case 0
                ' On USB, month and day travel in the control request instead of in the payload.
                myWinUsbDevice.Do_Control_VendorRequest(&H44, monthParam, dayParam, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(byteBuffer.Count + 6))
                dataList.Add(0)
                dataList.Add(0)
                dataList.AddRange(byteBuffer.toArray())

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H5A)  'Z
                dataList.Add(&H53)  'S
                ' On LAN, month and day follow the tag '*PCZS' as single bytes, so each must fit 0
                ' to 255.
                dataList.Add(monthParam)
                dataList.Add(dayParam)
                dataList.AddRange(byteBuffer.toArray())
                dataList.Add(&HD)


        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Builds an external-play command: 'S' when flag is True, else 'E', then a playMode/scene byte
    ''' pair for each entry, then every pattern as 2 bytes. sceneList and patternList must be at
    ''' least as long as playModeList, and the function returns True whatever happens.
    ''' </summary>
    Public Function sendExternalPlay(flag As Boolean, playModeList() As Integer, sceneList() As Integer, patternList() As Integer) As Boolean

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)
        Dim patternTmp As Byte()

        sendBuff.Add(Asc(If(flag = True, "S"c, "E"c)))

        For i = 0 To playModeList.Count - 1
            sendBuff.Add(playModeList(i))
            sendBuff.Add(sceneList(i))
        Next

        For i = 0 To playModeList.Count - 1
            ' Patterns go in BitConverter order, and CUShort needs each one between 0 and 65535.
            patternTmp = BitConverter.GetBytes(CUShort(patternList(i)))
            sendBuff.AddRange(patternTmp)
        Next

        Select Case connectType
            Case 0
                ' This USB send has no 6-byte header: the bulk payload is &H49 followed by the
                ' buffer. With four entries the buffer is 1 + 8 + 8 = 17 bytes, or 18 with the
                ' prefix.
                myWinUsbDevice.Do_Control_VendorRequest(&H49, 0, 18, 0)
                sendBuff.Insert(0, &H49)
                sendData(sendBuff.ToArray(), sendBuff.Count)

            Case 1
                ' The LAN frame is '*PE', the same buffer, then CR.
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H45)  'E
                dataList.AddRange(sendBuff)
                dataList.Add(&HD)

                sendData(dataList.ToArray(), dataList.Count)

        End Select

        Return (True)

    End Function

    ''' <summary>
    ''' Requests monitor state and stores flag in fControllStatus; the flag is stored even when
    ''' neither link is up.
    ''' </summary>
    Public Sub SendMonitorState(flag As Boolean)

        Dim sendData = New List(Of Byte)

        If (fConnectEther = True) Or (myDeviceDetected = True) Then

            If (connectType = 0) Then
                ' USB reads up to 1333 bytes (indices 0 to 1332) into a fresh usbMonitorDat after
                ' the request; flag is not sent to the device on this path.
                usbMonitorDat = New Byte(1332) {}
                myWinUsbDevice.Do_Control_VendorRequest(&H57, 0)
                myWinUsbDevice.ReadViaBulkTransfer(usbMonitorDat)
            ElseIf (connectType = 1) Then

                ' LAN frame: '*PW', 'S' for True or 'E' for False, a zero byte and CR, handed
                ' straight to sendEther. With the length insert on a little-endian machine it
                ' leaves as 2A 04 00 50 57 53 00 0D.
                sendData.Add(&H2A)  '*
                sendData.Add(&H50)  'P
                sendData.Add(&H57)  'W
                sendData.Add(If(flag = True, &H53, &H45))
                sendData.Add(0)
                sendData.Add(&HD)
                sendEther(sendData.ToArray)
            End If
        End If

        'フラグの状態を変更。
        fControllStatus = flag
    End Sub

    ''' <summary>
    ''' Sends the pattern and scene maximums read from Pattern\PATTERN_MAX and Scene\SCENE_MAX.
    ''' </summary>
    Private Sub sendDataMaxInfo()

        Dim dataList = New List(Of Byte)
        Dim patternMaxNum As Integer
        Dim sceneMaxNum As Integer
        Dim dirPath = filePath.Substring(0, filePath.LastIndexOf("\"c))
        Dim maxData = New List(Of Byte)

        dirPath = filePath.Substring(0, dirPath.LastIndexOf("\"c))
        readFile(dirPath + "\Pattern\PATTERN_MAX", -1)
        maxData.AddRange(byteBuffer.toArray())

        ' The pattern maximum is the first two file bytes, high byte first: 01 2C gives 300. The
        ' masks keep each part within its own byte.
        patternMaxNum = (CInt(byteBuffer.getValue(0)) << 8 And &HFF00) Or (CInt(byteBuffer.getValue(1)) And &HFF)

        readFile(dirPath + "\Scene\SCENE_MAX", -1)
        maxData.AddRange(byteBuffer.toArray())

        ' The scene maximum is just the first byte of SCENE_MAX.
        sceneMaxNum = byteBuffer.getValue(0)

        Select Case connectType
            Case 0
                ' USB passes both maximums as control request arguments; the LAN frame instead
                ' carries the raw bytes of both files after '*PMS'.
                myWinUsbDevice.Do_Control_VendorRequest(&H4D, patternMaxNum, sceneMaxNum, 0)

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H4D)  'M
                dataList.Add(&H53)  'S
                dataList.AddRange(maxData)
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    Private Sub sendVersionData()

        Dim dataList = New List(Of Byte)
        Dim dirPath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        Dim dat = New List(Of Byte)
        dirPath = filePath.Substring(0, dirPath.LastIndexOf("\"c))
        ' Follows the whole-file pattern with Version\VERSION.DAT, copied into dat; control
        ' request &H30 with 1, and LAN tag '*PC0S'.
        readFile(dirPath + "\Version\VERSION.DAT", -1)

        dat.AddRange(byteBuffer.toArray())

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H30, 0, 1, 0)
                dataList.AddRange(BitConverter.GetBytes(dat.Count + 6))
                dataList.Add(0)
                dataList.Add(0)
                dataList.AddRange(dat.ToArray())

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H30)  '0
                dataList.Add(&H53)  'S
                dataList.AddRange(dat)
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Block send for a chase effect, like sendGroupData, plus the effect number idNum + 1: on USB
    ''' it is the control request's second argument (&amp;H51), and on LAN it is 2 bytes after
    ''' '*PCCS'.
    ''' </summary>
    Public Sub sendChaseEffectData(idNum As Integer, dataBuff As Byte(), index As Integer, size As Integer, nowNum As Integer, maxNum As Integer)

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H51, idNum + 1, maxNum, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(size + 6))
                dataList.AddRange(BitConverter.GetBytes(CUShort(nowNum)))
                dataList.AddRange(sendBuff.GetRange(index, size))

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H43)  'C
                dataList.Add(&H53)  'S
                ' The effect number goes in BitConverter order here, not reversed as in
                ' sendSimulateWaveEffectData.
                dataList.AddRange(BitConverter.GetBytes(CUShort(idNum + 1)))
                dataList.Add(maxNum)
                dataList.Add(nowNum)
                dataList.AddRange(sendBuff.GetRange(index, size))
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Sends a whole effect buffer for simulation; the USB path has no header, just control request
    ''' &amp;H77 with effId + 1, then dataBuff as is.
    ''' </summary>
    Public Sub sendSimulateWaveEffectData(dataBuff As Byte(), effId As Integer, version As Integer)

        Dim datalist = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H77, CShort(effId + 1))
                Threading.Thread.Sleep(20)
                datalist.AddRange(sendBuff)

            Case 1
                datalist.Add(&H2A)  '*
                datalist.Add(&H50)  'P
                datalist.Add(&H53)  'S
                datalist.Add(&H57)  'W
                ' Controllers that report a version below 430 get the effect number as one byte,
                ' so effId + 1 must fit 0 to 255; from 430 on, it goes as two bytes, high byte
                ' first.
                If connectLediocVersion < 430 Then
                    datalist.Add(effId + 1)
                Else
                    ' GetBytes gives the low byte first on a little-endian machine, so the loop
                    ' reverses it: effId 299 gives 300 = &H012C, sent as 01 2C.
                    Dim effNoTmp = BitConverter.GetBytes(CUShort(effId + 1))
                    For i As Integer = effNoTmp.Length - 1 To 0 Step -1
                        datalist.Add(effNoTmp(i))
                    Next
                End If
                datalist.AddRange(sendBuff)
                datalist.Add(&HD)

        End Select

        sendData(datalist.ToArray(), datalist.Count)

    End Sub

    ''' <summary>
    ''' Block send like sendGroupData, with control request &amp;H38; the LAN frame '*PCWS' carries
    ''' two zero bytes before the block count.
    ''' </summary>
    Public Sub sendWaveEffectData(dataBuff As Byte(), index As Integer, size As Integer, nowNum As Integer, maxNum As Integer)

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H38, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(size + 6))
                dataList.AddRange(BitConverter.GetBytes(CUShort(nowNum)))
                dataList.AddRange(sendBuff.GetRange(index, size))

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H57)  'W
                dataList.Add(&H53)  'S
                dataList.AddRange(BitConverter.GetBytes(CUShort(0)))
                dataList.Add(maxNum)
                dataList.Add(nowNum)
                dataList.AddRange(sendBuff.GetRange(index, size))
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Works like sendSimulateWaveEffectData, with control request &amp;H52 and LAN tag '*PSM', but
    ''' the LAN effect number is always a single byte.
    ''' </summary>
    Public Sub sendSimulateRandomEffectData(dataBuff As Byte(), effId As Integer)

        Dim datalist = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H52, CShort(effId + 1))
                Threading.Thread.Sleep(20)
                datalist.AddRange(sendBuff)

            Case 1
                datalist.Add(&H2A)  '*
                datalist.Add(&H50)  'P
                datalist.Add(&H53)  'S
                datalist.Add(&H4D)  'M
                datalist.Add(effId + 1)
                datalist.AddRange(sendBuff)
                datalist.Add(&HD)

        End Select

        sendData(datalist.ToArray(), datalist.Count)

    End Sub

    ''' <summary>
    ''' Block send with control request &amp;H39; the LAN tag is '*PCRS', with two zero bytes before
    ''' the block count.
    ''' </summary>
    Public Sub sendRandomEffectData(dataBuff As Byte(), index As Integer, size As Integer, nowNum As Integer, maxNum As Integer)

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        sendBuff.AddRange(dataBuff)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H39, 0, maxNum, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(size + 6))
                dataList.AddRange(BitConverter.GetBytes(CUShort(nowNum)))
                dataList.AddRange(sendBuff.GetRange(index, size))

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H52)  'R
                dataList.Add(&H53)  'S
                dataList.AddRange(BitConverter.GetBytes(CUShort(0)))
                dataList.Add(maxNum)
                dataList.Add(nowNum)
                dataList.AddRange(sendBuff.GetRange(index, size))
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    Private Sub sendAreaInfo()

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)

        ' Area data from SetupWindow.toByteConvertArea goes out as a single block numbered 1 on
        ' USB (request &H36), and after '*PCAS' on LAN.
        sendBuff.AddRange(SetupWindow.toByteConvertArea())

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H36, 0, 1, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(sendBuff.Count + 6))
                dataList.AddRange(BitConverter.GetBytes(CUShort(1)))
                dataList.AddRange(sendBuff)

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H41)  'A
                dataList.Add(&H53)  'S
                dataList.AddRange(sendBuff)
                dataList.Add(&HD)

        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    Private Sub sendSmpteIndexData()

        Dim dataList = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)
        Dim dirPath = filePath.Substring(0, filePath.LastIndexOf("\"c))

        dirPath = filePath.Substring(0, dirPath.LastIndexOf("\"c))
        ' Sends Scene\SMPTE.IDX as a single block numbered 1 on USB (request &H35), and after
        ' '*PCIS' on LAN.
        readFile(dirPath + "\Scene\SMPTE.IDX", -1)
        sendBuff.AddRange(byteBuffer.toArray())

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H35, 0, 1, 0)
                Threading.Thread.Sleep(20)
                dataList.AddRange(BitConverter.GetBytes(sendBuff.Count + 6))
                dataList.AddRange(BitConverter.GetBytes(CUShort(1)))
                dataList.AddRange(sendBuff)

            Case 1
                dataList.Add(&H2A)  '*
                dataList.Add(&H50)  'P
                dataList.Add(&H43)  'C
                dataList.Add(&H49)  'I
                dataList.Add(&H53)  'S
                dataList.AddRange(sendBuff)
                dataList.Add(&HD)


        End Select

        sendData(dataList.ToArray(), dataList.Count)

    End Sub

    ''' <summary>
    ''' Starts an RDM search: a full search is coded 1 on USB and 0 on LAN, any other search 2 on
    ''' USB and 1 on LAN. The USB path is a control request only, with no bulk data.
    ''' </summary>
    Public Sub sendSearchRdm(fAllSearch As Boolean)

        Dim datalist = New List(Of Byte)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H75, If(fAllSearch = True, 1, 2), 0, 0)

            Case 1
                datalist.Add(&H2A)  '*
                datalist.Add(&H50)  'P
                datalist.Add(&H55)  'U
                datalist.Add(&H45)  'E
                datalist.Add(If(fAllSearch = True, 0, 1))
                datalist.Add(&HD)

                sendData(datalist.ToArray(), datalist.Count)

        End Select

    End Sub

    Public Sub sendRdmSendDeviceInfo(univ As Integer)

        Dim datalist = New List(Of Byte)
        Dim personality As Integer
        Dim sendBuff = New List(Of Byte)
        personality = 0
        ' Only devices not marked fDelete are serialized, and their count goes into the USB
        ' control request but not into the LAN frame. An empty universe gives a count of 0 and no
        ' device bytes; univ must index RdmDeviceList and fit a byte for LAN.
        For Each data As RdmDeviceObject In RdmDeviceList(univ)
            If (data.fDelete = False) Then
                sendBuff.AddRange(data.toBytes)
                personality += 1
            End If
        Next

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H74, univ, personality, 0)
                Threading.Thread.Sleep(20)
                datalist.AddRange(sendBuff.ToArray)

            Case 1
                datalist.Add(&H2A)  '*
                datalist.Add(&H50)  'P
                datalist.Add(&H55)  'U
                datalist.Add(&H41)  'A
                datalist.Add(univ)
                datalist.AddRange(sendBuff.ToArray)
                datalist.Add(&HD)

        End Select

        sendData(datalist.ToArray(), datalist.Count)

    End Sub

    ''' <summary>
    ''' A query with no payload: USB sends control request &amp;H6D with &amp;HFFFF and nothing
    ''' else, and LAN sends '*PCR', 0, CR.
    ''' </summary>
    Public Sub sendRdmGetConnectStatus()

        Dim datalist = New List(Of Byte)

        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H6D, &HFFFF)
            Case 1
                datalist.Add(&H2A)            '*
                datalist.Add(&H50)            'P
                datalist.Add(&H43)            'C
                datalist.Add(&H52)            'R
                datalist.Add(&H0)
                datalist.Add(&HD)

                sendData(datalist.ToArray(), datalist.Count)

        End Select

    End Sub

    ''' <summary>
    ''' A query with no payload: USB sends control request &amp;H6C with 0, and LAN sends '*PLE', 0,
    ''' CR.
    ''' </summary>
    Public Sub sendRdmGetDeviceLabel()
        Dim datalist = New List(Of Byte)
        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H6C, 0)

            Case 1
                datalist.Add(&H2A)            '*
                datalist.Add(&H50)            'P
                datalist.Add(&H4C)            'L
                datalist.Add(&H45)            'E
                datalist.Add(&H0)
                datalist.Add(&HD)

                sendData(datalist.ToArray(), datalist.Count)

        End Select

    End Sub

    ''' <summary>
    ''' A query with no payload: USB sends control request &amp;H76 with &amp;HFFFF, and LAN sends
    ''' '*PIR', 0, CR.
    ''' </summary>
    Public Sub sendRdmGetTuStatus()
        Dim datalist = New List(Of Byte)
        Select Case connectType
            Case 0
                myWinUsbDevice.Do_Control_VendorRequest(&H76, &HFFFF)
            Case 1
                datalist.Add(&H2A)            '*
                datalist.Add(&H50)            'P
                datalist.Add(&H49)            'I
                datalist.Add(&H52)            'R
                datalist.Add(&H0)
                datalist.Add(&HD)

                sendData(datalist.ToArray(), datalist.Count)

        End Select
    End Sub

    ''' <summary>
    ''' Output is silently dropped when the selected link is not up, and a connectType other than 0
    ''' or 1 sends nothing. len is passed on only on USB; the LAN path sends all of dat.
    ''' </summary>
    Public Sub sendData(dat As Byte(), len As Integer)
        Select Case connectType
            Case 0
                If (myDeviceDetected = True) Then
                    myWinUsbDevice.SendViaBulkTransfer(dat.ToArray(), len)
                End If

            Case 1
                If (fConnectEther = True) Then
                    sendEther(dat)
                End If

        End Select
    End Sub
    Public Sub sendData(dat As Byte(), index As Integer, len As Integer)

        ' Copies len bytes starting at index into a new array, so index + len must lie within dat;
        ' a len of 0 gives an empty array.
        Dim datTmp = New Byte(len - 1) {}

        Array.Copy(dat, index, datTmp, 0, len)

        sendData(datTmp, len)

    End Sub
    Public Sub sendEther(dat As Byte(), Optional fInsertSize As Boolean = False)

        Dim datlen As Integer = 0
        Dim datalist = New List(Of Byte)
        Dim sendBuff = New List(Of Byte)
        sendBuff.AddRange(dat)

        ' For controller version 230 and later, or when asked, a 2-byte length of dat.Length - 2
        ' goes in after the first byte; for a '*'...CR frame this counts everything except those
        ' two bytes.
        If (connectLediocVersion >= 230) Or (fInsertSize = True) Then
            sendBuff.InsertRange(1, BitConverter.GetBytes(CShort(dat.Length - 2)))
        End If

        If (fConnectEther = True) Then
            Try
                datlen = sock.Send(sendBuff.ToArray)
                ' A send count of zero or less is treated as a dropped LAN link: the user is told
                ' and the connection is closed. Any exception from Send is caught and handled the
                ' same way.
                If datlen <= 0 Then
                    showOkDialog("", "LAN通信が切断されました。")
                    closeConnection(False)
                End If
            Catch ex As Exception
                ' Closed first, so that sends during the dialog find the link already closed.
                closeConnection(False)
                showOkDialog("", "LAN通信が切断されました。")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation, clears the status window's send flag if one is open, and converts the
    ''' project; only if conversion succeeds does it open the communication window and start the
    ''' background sender. RunWorkerAsync throws if the worker is still busy.
    ''' </summary>
    Private Sub ToolStripMenuItem_Function_SendProject_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem_Function_SendProject.Click

        If showOkCancelDialog("", "プロジェクトフォルダに含まれるデータを" + vbCrLf + "コントローラへ送信します。宜しいですか？") = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        If (statusViewWindow IsNot Nothing) Then
            statusViewWindow.setSendFlag(False)
        End If

        If (projectConvert() = False) Then
            showOkDialog("", "コンバートに失敗しました。")
            Exit Sub
        End If

        openCommunicationWindow(1)
        SendProjectBackgroundWorker.RunWorkerAsync()

    End Sub
End Class
