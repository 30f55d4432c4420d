' Stand-in for the LED controller itself (there is none here). One model serves both paths:
' WinUsbDevice calls its Usb* members in-process, and ControllerServer (stubs/ControllerServer)
' serves it on LAN through Serve. Its answers are computed from what it is sent, and what it is
' sent is kept in the folder named by LEDCONTROLLER_STUB_DIR (default <temp>/LedControllerStub):
'   project/<step>[_<id>].bin  the project's files, by step (LAN code, e.g. CDS = the project file,
'                              CUS = SETUP.DAT, CPS_3 = pattern 3), cleared when a project starts
'   sim/                       simulation data: AS patch, GS_<group>, OS offsets, SW_/SM_ effects,
'                              S last frame, E external play, LEVELS the 1024 channel levels
'   RDM_<universe>.bin         the RDM devices, 42-byte records; created with two devices if absent
Public Class ControllerModel
    Public Const USB_DEVICE_PATH As String = "\\?\usb#vid_0000&pid_0000#stand-in#{a28baf1e-88ac-4643-9876-a08c14f366f7}"
    ' Firmware 5.3.0 (530): at or above every FARM_VER_* gate of Def.
    Private Shared ReadOnly VERSION As Byte() = {5, 3, 0}
    ' Set by a test to have the controller answer status "not ready".
    Public Shared NotReady As Boolean
    Private Shared ReadOnly lockObj As New Object

    ' The last USB vendor request, which the bulk transfer after it belongs to.
    Private usbRequest As Byte
    Private usbValue As UShort
    Private usbIndex As UShort

    Public Shared ReadOnly Property Folder As String
        Get
            Dim dir As String = Environment.GetEnvironmentVariable("LEDCONTROLLER_STUB_DIR")
            If String.IsNullOrEmpty(dir) Then dir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "LedControllerStub")
            Return dir
        End Get
    End Property

    '==================== USB ====================

    Public Sub UsbVendorRequest(bRequest As Byte, wValue As UShort, wIndex As UShort)
        SyncLock lockObj
            usbRequest = bRequest
            usbValue = wValue
            usbIndex = wIndex
            ' The data maximums go as the request's values only: pattern count, scene count.
            If bRequest = &H4D Then Store("project", "MS", -1, True, New Byte() {CByte(wValue >> 8), CByte(wValue And &HFF), CByte(wIndex)}, 0, 3)
        End SyncLock
    End Sub

    ' Control IN: the device writes the whole buffer.
    Public Sub UsbControlIn(buf As Byte(), bRequest As Byte, wValue As UShort)
        Dim ans(buf.Length - 1) As Byte
        SyncLock lockObj
            Select Case bRequest
                Case 1      ' status: byte 1 ready, 2 error, 4 busy (0 = ready, no error, not busy)
                    Dim st As Byte() = Status()
                    ans(1) = st(0)
                    ans(2) = st(1)
                Case &H56   ' version: major, minor, patch, 0
                    Array.Copy(VERSION, 0, ans, 1, 3)
                Case &H69   ' size of the universe's RDM reply, big endian at 3-4
                    Dim size As Integer = RdmReply(wValue).Length
                    ans(3) = CByte(size >> 8)
                    ans(4) = CByte(size And &HFF)
            End Select
        End SyncLock
        Array.Copy(ans, buf, buf.Length)
    End Sub

    Public Sub UsbBulkOut(buf As Byte(), len As Integer)
        SyncLock lockObj
            Dim code As String = UsbCode()
            Dim id As Integer = -1
            Select Case code
                Case "CPS", "CSS", "CES", "C4S", "CCS" : id = usbValue
                Case "CZS" : id = usbValue * 100 + usbIndex
            End Select
            If code.StartsWith("C") AndAlso len >= 6 AndAlso BitConverter.ToInt32(buf, 0) = len Then
                ' File steps: [Int32 LE frame length][UInt16 LE chunk number] then the data.
                If code = "CS" Then
                    StartProject(buf, 6, len - 6)
                Else
                    StoreProject(code, id, BitConverter.ToUInt16(buf, 4) <= 1, buf, 6, len - 6)
                End If
            ElseIf code = "UA" Then
                Store("", "RDM", usbValue, True, buf, 0, len)
            ElseIf code = "E" Then
                Store("sim", code, -1, True, buf, 1, len - 1)
            ElseIf code = "AS" OrElse code = "OS" Then
                Store("sim", code, -1, True, buf, 0, len)
            ElseIf code = "GS" OrElse code = "SW" OrElse code = "SM" Then
                Store("sim", code, usbValue, True, buf, 0, len)
            ElseIf len > 0 Then
                ' Data no request announced: a simulation frame.
                SimFrame(buf, 0, len)
            End If
            usbRequest = 0
        End SyncLock
    End Sub

    Public Sub UsbBulkIn(buf As Byte())
        Dim ans As Byte()
        SyncLock lockObj
            ans = If(usbRequest = &H57, MonitorFrame(), RdmReply(usbValue))
        End SyncLock
        Array.Clear(buf, 0, buf.Length)
        Array.Copy(ans, buf, Math.Min(ans.Length, buf.Length))
    End Sub

    ' The step (LAN code) whose data the last vendor request announces.
    Private Function UsbCode() As String
        Select Case usbRequest
            Case &H4E : Return "CS"
            Case &H52 : Return If(usbValue = 0, "CDS", "SM")
            Case &H54 : Return "CTS"
            Case &H50 : Return "CPS"
            Case &H46 : Return "CFS"
            Case &H4C : Return "CHS"
            Case &H56, &H64 : Return "CJS"
            Case &H53 : Return "CSS"
            Case &H45 : Return "CES"
            Case &H34 : Return "C4S"
            Case &H58 : Return "CXS"
            Case &H48 : Return "CGS"
            Case &H4A : Return "COS"
            Case &H4B : Return "CKS"
            Case &H59 : Return "CYS"
            Case &H55 : Return "CUS"
            Case &H44 : Return "CZS"
            Case &H30 : Return "C0S"
            Case &H51 : Return "CCS"
            Case &H38 : Return "CWS"
            Case &H39 : Return "CRS"
            Case &H36 : Return "CAS"
            Case &H35 : Return "CIS"
            Case &H42 : Return "CBS"
            Case &H62 : Return "CNS"
            Case &H63 : Return "CQS"
            Case &H41 : Return "AS"
            Case &H47 : Return "GS"
            Case &H4F : Return "OS"
            Case &H77 : Return "SW"
            Case &H49 : Return "E"
            Case &H74 : Return "UA"
        End Select
        Return ""
    End Function

    '==================== LAN ====================

    ' One request: body is what lies between the length field and the CR ("P", the code, its
    ' bytes). Returns the reply body ("L", the code in lower case, the reply bytes), or Nothing
    ' where the controller sends no reply.
    Public Function LanRequest(b As Byte()) As Byte()
        Dim code As String = Chr(b(1))
        If code = "C" AndAlso b.Length >= 5 AndAlso b(2) = &H53 AndAlso BitConverter.ToUInt16(b, 3) = b.Length - 5 Then
            code = "CS"
        ElseIf code = "C" AndAlso b.Length >= 4 AndAlso b(3) = &H53 Then
            code = System.Text.Encoding.ASCII.GetString(b, 1, 3)
        ElseIf code <> "E" AndAlso Not (code = "S" AndAlso (b(2) = &H31 OrElse b(2) = &H33)) Then
            code = System.Text.Encoding.ASCII.GetString(b, 1, 2)
        End If
        Dim p As Integer = 1 + code.Length
        Dim n As Integer = b.Length - p
        Dim reply As New List(Of Byte)
        SyncLock lockObj
            Select Case code
                Case "VR"
                    reply.AddRange(VERSION)
                    reply.AddRange(New Byte() {0, 0})
                Case "SR"
                    reply.AddRange(Status())
                Case "UR"
                    reply.Add(b(p))
                    Dim rdm As Byte() = RdmReply(b(p))
                    reply.AddRange(rdm.Skip(7).Take(rdm.Length - 8))
                Case "UA"
                    Store("", "RDM", b(p), True, b, p + 1, n - 1)
                Case "WS"
                    Return MonitorFrame().Skip(1).ToArray
                Case "CS"       ' name length (UInt16 LE), name
                    StartProject(b, p + 2, n - 2)
                Case "CDS"      ' Int16 block count, Int16 block number
                    StoreProject(code, -1, BitConverter.ToUInt16(b, p + 2) <= 1, b, p + 4, n - 4)
                Case "CTS", "CXS", "CGS", "COS", "CKS"  ' block count, block number
                    StoreProject(code, -1, b(p + 1) <= 1, b, p + 2, n - 2)
                Case "CPS", "CSS", "CES", "C4S", "CCS"  ' id UInt16 LE, block count, block number
                    StoreProject(code, BitConverter.ToUInt16(b, p), b(p + 3) <= 1, b, p + 4, n - 4)
                Case "CFS", "CHS", "CJS", "CWS", "CRS", "CBS", "CNS", "CQS"
                    ' 00 00 count number, or Int16 count and Int16 number
                    StoreProject(code, -1, If(b(p) = 0 AndAlso b(p + 1) = 0 AndAlso b(p + 3) <> 0, b(p + 3), b(p + 2)) <= 1, b, p + 4, n - 4)
                Case "CZS"      ' month, day
                    StoreProject(code, b(p) * 100 + b(p + 1), True, b, p + 2, n - 2)
                Case "CYS", "CUS", "CAS", "CIS", "C0S", "MS"
                    StoreProject(code, -1, True, b, p, n)
                Case "AS", "OS"  ' fixture count (2 bytes), data, 00
                    Store("sim", code, -1, True, b, p + 2, n - 3)
                Case "GS"       ' group id and fixture count (2 bytes each, firmware 430 on), data
                    Store("sim", code, b(p) * 256 + b(p + 1), True, b, p + 4, n - 4)
                Case "SW"       ' effect id (2 bytes, big endian from 430)
                    Store("sim", code, b(p) * 256 + b(p + 1), True, b, p + 2, n - 2)
                Case "SM"       ' effect id (1 byte)
                    Store("sim", code, b(p), True, b, p + 1, n - 1)
                Case "E"        ' external play
                    Store("sim", code, -1, True, b, p, n)
                Case "S"        ' simulation frame
                    SimFrame(b, p, n)
            End Select
        End SyncLock
        Select Case code
            Case "WE", "CR", "IR", "E", "S", "SC"
                Return Nothing
            Case "SA"
                ' &H45 ends the simulation, unanswered; the start (&H31) and parameters (&H33) get an ack.
                If b(p) = &H45 Then Return Nothing
        End Select
        If reply.Count = 0 Then reply.Add(1)
        reply.InsertRange(0, System.Text.Encoding.ASCII.GetBytes("L" & code.ToLower()))
        Return reply.ToArray
    End Function

    ' Serves LAN clients one at a time until the listener is stopped. Each request frame ('*',
    ' Int16 LE n, n bytes, CR) gets its reply frame in one write.
    Public Sub Serve(listener As System.Net.Sockets.TcpListener)
        Try
            Do
                Using client As System.Net.Sockets.TcpClient = listener.AcceptTcpClient()
                    Dim stream As System.Net.Sockets.NetworkStream = client.GetStream()
                    Try
                        Do
                            Dim head As Byte() = ReadBytes(stream, 3)
                            If head Is Nothing Then Exit Do
                            Dim body As Byte() = ReadBytes(stream, BitConverter.ToInt16(head, 1) + 1)
                            If body Is Nothing Then Exit Do
                            Dim reply As Byte() = LanRequest(body.Take(body.Length - 1).ToArray)
                            If reply IsNot Nothing Then
                                Dim frame As New List(Of Byte)
                                frame.Add(&H2A)
                                frame.AddRange(BitConverter.GetBytes(CShort(reply.Length)))
                                frame.AddRange(reply)
                                frame.Add(&HD)
                                stream.Write(frame.ToArray, 0, frame.Count)
                            End If
                        Loop
                    Catch ex As System.IO.IOException
                    End Try
                End Using
            Loop
        Catch ex As System.Net.Sockets.SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Shared Function ReadBytes(stream As System.IO.Stream, count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim got As Integer = 0
        While got < count
            Dim r As Integer = stream.Read(buf, got, count - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return buf
    End Function

    '==================== the controller ====================

    ' Ready flag, error flag (0, 0 = ready, no error).
    Private Shared Function Status() As Byte()
        Return New Byte() {CByte(If(NotReady, 1, 0)), 0}
    End Function

    Private Shared Function FileOf(subDir As String, name As String, id As Integer) As String
        Dim dir As String = System.IO.Path.Combine(Folder, subDir)
        System.IO.Directory.CreateDirectory(dir)
        Return System.IO.Path.Combine(dir, name & If(id >= 0, "_" & id, "") & ".bin")
    End Function

    Private Shared Function Load(subDir As String, name As String, id As Integer) As Byte()
        Dim path As String = FileOf(subDir, name, id)
        Return If(System.IO.File.Exists(path), System.IO.File.ReadAllBytes(path), New Byte() {})
    End Function

    ' Writes (first) or appends the data to the file of name and id.
    Private Shared Sub Store(subDir As String, name As String, id As Integer, first As Boolean, data As Byte(), start As Integer, count As Integer)
        Using fs As New System.IO.FileStream(FileOf(subDir, name, id), If(first, System.IO.FileMode.Create, System.IO.FileMode.Append))
            fs.Write(data, start, count)
        End Using
    End Sub

    Private Shared Sub StoreProject(code As String, id As Integer, first As Boolean, data As Byte(), start As Integer, count As Integer)
        Store("project", code, id, first, data, start, count)
    End Sub

    ' A project upload starts: the files of the last one are dropped; CS keeps the file name.
    Private Shared Sub StartProject(data As Byte(), start As Integer, count As Integer)
        Dim dir As String = System.IO.Path.Combine(Folder, "project")
        If System.IO.Directory.Exists(dir) Then System.IO.Directory.Delete(dir, True)
        StoreProject("CS", -1, True, data, start, count)
    End Sub

    ' A frame "1", 01, group (BE16), R, G, B, another, 00, 00 sets that group's fixtures'
    ' channels from the patch (4 bytes a fixture: start address BE16, channel count, flags) and
    ' the group (fixture numbers BE16) the simulation start sent; "1", 02, fixture (BE16), ... sets
    ' that one fixture's channels.
    Private Shared Sub SimFrame(data As Byte(), start As Integer, count As Integer)
        Store("sim", "S", -1, True, data, start, count)
        If data(start) <> &H31 OrElse count < 8 Then Return
        Dim levels As Byte() = Load("sim", "LEVELS", -1)
        If levels.Length <> 1024 Then ReDim levels(1023)
        Dim patch As Byte() = Load("sim", "AS", -1)
        Dim fixtures As Byte() = If(data(start + 1) = 2, New Byte() {data(start + 2), data(start + 3)}, Load("sim", "GS", data(start + 2) * 256 + data(start + 3)))
        For i As Integer = 0 To fixtures.Length - 2 Step 2
            Dim rec As Integer = (fixtures(i) * 256 + fixtures(i + 1) - 1) * 4
            If rec < 0 OrElse rec + 3 >= patch.Length Then Continue For
            Dim address As Integer = patch(rec) * 256 + patch(rec + 1) - 1
            For k As Integer = 0 To Math.Min(CInt(patch(rec + 2)), 4) - 1
                If address >= 0 AndAlso address + k < 1024 Then levels(address + k) = data(start + 4 + k)
            Next
        Next
        Store("sim", "LEVELS", -1, True, levels, 0, 1024)
    End Sub

    ' "*Lw", LED bits (0 power, 1 external play), 1024 channel levels, scene count, pattern count
    ' (Int16 LE), interrupt flag (external play running).
    Private Shared Function MonitorFrame() As Byte()
        Dim frame(1031) As Byte
        System.Text.Encoding.ASCII.GetBytes("*Lw").CopyTo(frame, 0)
        Dim play As Byte() = Load("sim", "E", -1)
        Dim playing As Boolean = play.Length > 0 AndAlso play(0) = AscW("S"c)
        frame(3) = CByte(If(playing, 3, 1))
        Dim levels As Byte() = Load("sim", "LEVELS", -1)
        Array.Copy(levels, 0, frame, 4, Math.Min(levels.Length, 1024))
        Dim max As Byte() = Load("project", "MS", -1)
        If max.Length >= 3 Then
            frame(1028) = max(2)
            frame(1029) = max(1)
            frame(1030) = max(0)
        End If
        frame(1031) = CByte(If(playing, 1, 0))
        Return frame
    End Function

    ' "*Lur", universe, device count (BE16), the 42-byte records, 01, CR.
    Private Shared Function RdmReply(univ As Integer) As Byte()
        If Not System.IO.File.Exists(FileOf("", "RDM", 0)) Then
            Dim seed As New List(Of Byte)
            seed.AddRange(SeedDevice(1, 1, "LED 1"))
            seed.AddRange(SeedDevice(2, 5, "LED 2"))
            Store("", "RDM", 0, True, seed.ToArray, 0, seed.Count)
            Store("", "RDM", 1, True, New Byte() {}, 0, 0)
        End If
        Dim records As Byte() = Load("", "RDM", univ)
        Dim reply As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes("*Lur"))
        reply.Add(CByte(univ))
        reply.Add(CByte(records.Length \ 42 >> 8))
        reply.Add(CByte(records.Length \ 42 And &HFF))
        reply.AddRange(records)
        reply.Add(1)
        reply.Add(&HD)
        Return reply.ToArray
    End Function

    Private Shared Function SeedDevice(serial As Byte, startAddress As Byte, label As String) As Byte()
        Dim r As New List(Of Byte)
        r.AddRange(New Byte() {&H7F, &HF0, 0, 0, 0, serial})   ' UID
        r.AddRange(New Byte() {1, 0, 0, 1, 1, 1})              ' protocol version, model, category
        r.AddRange(New Byte() {0, 0, 0, 1, 0, 4, 0, 1})        ' software version, footprint, personality
        r.AddRange(New Byte() {0, startAddress, 0, 0, 0, 0})   ' start address, sub-devices, sensors, connected
        r.AddRange(System.Text.Encoding.ASCII.GetBytes(label.PadRight(10)))
        r.AddRange(New Byte() {0, 0, 0, 0, 0, 0})              ' T/U address, T/U status, sub-device id, port
        Return r.ToArray
    End Function
End Class
