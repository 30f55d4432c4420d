''' <summary>
''' Holds one device record as a fixed 42-byte layout: readBytes fills the properties from a buffer,
''' and toBytes writes them back in the same order. The UID read from the buffer is also copied into
''' BaseUID. An edited UID can then be compared with isUidChanged or restored with resetUidChange.
''' UID text helpers render and parse the six bytes as twelve uppercase hex digits, optionally with
''' a sub-device suffix, and equialUid matches against that text. The remaining functions turn
''' status bytes into display labels.
''' </summary>
Public Class RdmDeviceObject
    ''' <summary>
    ''' Six-byte UID; readBytes, setUidByString and resetUidChange overwrite its elements in place
    ''' rather than replacing the array.
    ''' </summary>
    Private _uid As Byte() = New Byte(5) {}
    ''' <summary>
    ''' Copy of the UID as last read by readBytes, kept as a separate array so edits to _uid can be
    ''' detected and undone.
    ''' </summary>
    Private _baseUid As Byte() = New Byte(5) {}
    Private protocol_version As UInt16
    Private device_model As UInt16
    Private product_category As UInt16
    Private software_version As UInt32
    Private dmx_footprint As UInt16
    Private dmx_personality As UInt16
    Private dmx_startaddress As UInt16
    Private sub_device_count As UInt16
    Private sensor_count As Byte
    Private connect_status As Byte
    Private device_label As String
    Private in_tu_address As UInt16
    Private in_tu_status As Byte
    Private sub_device_id As UInt16
    Private port_id As Byte
    ''' <summary>
    ''' Cleared by readBytes; nothing in this class sets it to True.
    ''' </summary>
    Private f_delete As Boolean
    ''' <summary>
    ''' Cleared by resetUidChange; setUidByString does not set it, so callers that edit the UID must
    ''' manage it themselves.
    ''' </summary>
    Private f_change_uid As Boolean

    ''' <summary>
    ''' The setter keeps the caller's array itself, not a copy, so later changes to that array show
    ''' through UID.
    ''' </summary>
    Public Property UID() As Byte()
        Get
            Return _uid
        End Get
        Set(ByVal value As Byte())
            _uid = value
        End Set
    End Property

    Public Property BaseUID() As Byte()
        Get
            Return _baseUid
        End Get
        Set(ByVal value As Byte())
            _baseUid = value
        End Set
    End Property

    Public Property ProtocolVersion() As UInt16
        Get
            Return protocol_version
        End Get
        Set(ByVal value As UInt16)
            protocol_version = value
        End Set
    End Property

    Public Property DeviceModel() As UInt16
        Get
            Return device_model
        End Get
        Set(ByVal value As UInt16)
            device_model = value
        End Set
    End Property

    Public Property ProductCategory() As UInt16
        Get
            Return product_category
        End Get
        Set(ByVal value As UInt16)
            product_category = value
        End Set
    End Property

    Public Property SoftwareVersion() As UInt32
        Get
            Return software_version
        End Get
        Set(ByVal value As UInt32)
            software_version = value
        End Set
    End Property

    Public Property DmxFootprint() As UInt16
        Get
            Return dmx_footprint
        End Get
        Set(ByVal value As UInt16)
            dmx_footprint = value
        End Set
    End Property

    Public Property DmxPersonality() As UInt16
        Get
            Return dmx_personality
        End Get
        Set(ByVal value As UInt16)
            dmx_personality = value
        End Set
    End Property

    Public Property DmxStartAddress() As UInt16
        Get
            Return dmx_startaddress
        End Get
        Set(ByVal value As UInt16)
            dmx_startaddress = value
        End Set
    End Property

    Public Property SubDeviceCount() As UInt16
        Get
            Return sub_device_count
        End Get
        Set(ByVal value As UInt16)
            sub_device_count = value
        End Set
    End Property

    Public Property SensorCount() As Byte
        Get
            Return sensor_count
        End Get
        Set(ByVal value As Byte)
            sensor_count = value
        End Set
    End Property

    Public Property ConnectStatus() As Byte
        Get
            Return connect_status
        End Get
        Set(ByVal value As Byte)
            connect_status = value
        End Set
    End Property

    Public Property DeviceLabel() As String
        Get
            Return device_label
        End Get
        Set(ByVal value As String)
            device_label = value
        End Set
    End Property

    Public Property InTuAddress() As UInt16
        Get
            Return in_tu_address
        End Get
        Set(ByVal value As UInt16)
            in_tu_address = value
        End Set
    End Property

    Public Property InTuStatus() As Byte
        Get
            Return in_tu_status
        End Get
        Set(ByVal value As Byte)
            in_tu_status = value
        End Set
    End Property

    Public Property SubDeviceId() As UInt16
        Get
            Return sub_device_id
        End Get
        Set(ByVal value As UInt16)
            sub_device_id = value
        End Set
    End Property

    Public Property fDelete() As Boolean
        Get
            Return f_delete
        End Get
        Set(ByVal value As Boolean)
            f_delete = value
        End Set
    End Property

    Public Property fChangeUid() As Boolean
        Get
            Return f_change_uid
        End Get
        Set(ByVal value As Boolean)
            f_change_uid = value
        End Set
    End Property

    Public Property PortID() As Byte
        Get
            Return port_id
        End Get
        Set(ByVal value As Byte)
            port_id = value
        End Set
    End Property

    ''' <summary>
    ''' Reads a 42-byte record starting at cnt and leaves cnt at the byte after it, so several
    ''' records can be read back to back from one buffer. Field order matches toBytes: UID (6),
    ''' seven 2-byte fields with the 4-byte SoftwareVersion among them, two status bytes, a 10-byte
    ''' label, InTuAddress (2), InTuStatus, SubDeviceId (2), PortID. A buffer shorter than cnt + 42
    ''' fails with an exception.
    ''' </summary>
    Public Sub readBytes(dat As Byte(), ByRef cnt As Integer)
        Dim i As Integer
        For i = 0 To UID.Length - 1
            UID(i) = dat(cnt)
            cnt += 1
        Next
        ' Element-wise copy keeps BaseUID a separate array; assigning BaseUID = UID would make
        ' later UID edits move the baseline too.
        For i = 0 To BaseUID.Length - 1
            BaseUID(i) = UID(i)
        Next
        ProtocolVersion = Common.byteToUInt16(dat, cnt, True)
        DeviceModel = Common.byteToUInt16(dat, cnt, True)
        ProductCategory = Common.byteToUInt16(dat, cnt, True)
        SoftwareVersion = CUInt(Common.byteToInt32(dat, cnt, True))
        DmxFootprint = Common.byteToUInt16(dat, cnt, True)
        DmxPersonality = Common.byteToUInt16(dat, cnt, True)
        DmxStartAddress = Common.byteToUInt16(dat, cnt, True)
        SubDeviceCount = Common.byteToUInt16(dat, cnt, True)
        SensorCount = dat(cnt) : cnt += 1
        ConnectStatus = dat(cnt) : cnt += 1
        ' The label is decoded from exactly 10 Shift_JIS bytes and is not trimmed, so the space
        ' padding written by toBytes stays in DeviceLabel.
        DeviceLabel = System.Text.Encoding.GetEncoding("shift_jis").GetString(dat, cnt, 10)
        cnt += 10
        InTuAddress = Common.byteToUInt16(dat, cnt, True)
        InTuStatus = dat(cnt) : cnt += 1
        SubDeviceId = Common.byteToUInt16(dat, cnt, True)
        PortID = dat(cnt) : cnt += 1
        ' fDelete is cleared on every read; fChangeUid is left as it was.
        fDelete = False
    End Sub

    ''' <summary>
    ''' Builds the 42-byte record that readBytes parses. BitConverter emits machine byte order;
    ''' reversing each field puts the most significant byte first on a little-endian host, e.g.
    ''' DmxStartAddress 513 (0x0201) becomes 02 01.
    ''' </summary>
    Public Function toBytes() As Byte()
        Dim tmp = New List(Of Byte)
        tmp.AddRange(UID)
        tmp.AddRange(BitConverter.GetBytes(ProtocolVersion).Reverse)
        tmp.AddRange(BitConverter.GetBytes(DeviceModel).Reverse)
        tmp.AddRange(BitConverter.GetBytes(ProductCategory).Reverse)
        tmp.AddRange(BitConverter.GetBytes(SoftwareVersion).Reverse)
        tmp.AddRange(BitConverter.GetBytes(DmxFootprint).Reverse)
        tmp.AddRange(BitConverter.GetBytes(DmxPersonality).Reverse)
        tmp.AddRange(BitConverter.GetBytes(DmxStartAddress).Reverse)
        tmp.AddRange(BitConverter.GetBytes(SubDeviceCount).Reverse)
        tmp.Add(SensorCount)
        tmp.Add(ConnectStatus)

        ' The label always occupies 10 bytes: longer encodings are cut at byte 10 and shorter ones
        ' padded with 0x20, e.g. "ABC" becomes ABC followed by seven 0x20 bytes.
        Dim dat = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(DeviceLabel)
        Dim i As Integer
        For i = 0 To 9
            If i < dat.Length Then
                tmp.Add(dat(i))
            Else
                tmp.Add(&H20)
            End If
        Next

        tmp.AddRange(BitConverter.GetBytes(InTuAddress).Reverse)
        tmp.Add(InTuStatus)
        tmp.AddRange(BitConverter.GetBytes(SubDeviceId).Reverse)
        tmp.Add(PortID)

        Return tmp.ToArray
    End Function

    ''' <summary>
    ''' Undoes UID edits by copying BaseUID back element by element, keeping UID's own array, and
    ''' clears fChangeUid.
    ''' </summary>
    Public Sub resetUidChange()
        Dim i As Integer
        For i = 0 To UID.Length - 1
            UID(i) = BaseUID(i)
        Next
        fChangeUid = False
    End Sub

    ''' <summary>
    ''' Parses the first 12 characters of str as six hex pairs, e.g. "0A1B2C3D4E5F" gives 0A 1B 2C
    ''' 3D 4E 5F. Anything after them, such as a ":03" suffix from getUidString, is ignored. Fewer
    ''' than 12 characters throw ArgumentOutOfRangeException, and non-hex pairs throw
    ''' FormatException.
    ''' </summary>
    Public Sub setUidByString(str As String)
        Dim i As Integer
        For i = 0 To UID.Length - 1
            Dim tmp As String = str.Substring(i * 2, 2)
            UID(i) = Convert.ToByte(tmp, 16)
        Next
    End Sub

    ''' <summary>
    ''' Returns twelve uppercase hex digits. When fAddSubID is true and SubDeviceId is nonzero, it
    ''' appends ":" and the sub-device id padded to at least two digits, e.g. id 3 gives ":03" and
    ''' id 123 gives ":123".
    ''' </summary>
    Public Function getUidString(Optional fAddSubID As Object = True) As String
        Dim result As String = ""
        Dim b As Byte
        For Each b In UID
            result += b.ToString("X2")
        Next
        result += If(fAddSubID, If(SubDeviceId <> 0, ":" + SubDeviceId.ToString.PadLeft(2, "0"c), ""), "")
        Return result
    End Function

    ''' <summary>
    ''' Same format as getUidString, but built from BaseUID, so it shows the UID as last read rather
    ''' than as edited.
    ''' </summary>
    Public Function getBaseUidString(Optional fAddSubID As Object = True) As String
        Dim result As String = ""
        Dim b As Byte
        For Each b In BaseUID
            result += b.ToString("X2")
        Next
        result += If(fAddSubID, If(SubDeviceId <> 0, ":" + SubDeviceId.ToString.PadLeft(2, "0"c), ""), "")
        Return result
    End Function

    ''' <summary>
    ''' Returns True at the first byte that differs from BaseUID. The loop runs over UID's length,
    ''' so BaseUID must be at least that long.
    ''' </summary>
    Public Function isUidChanged() As Boolean
        Dim result As Boolean = False
        Dim i As Integer
        For i = 0 To UID.Length - 1
            If UID(i) <> BaseUID(i) Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Maps 0x00, 0x40 and 0x80 to Japanese display labels; any other value yields an empty string.
    ''' </summary>
    Public Function getConnectStatusString() As String
        Dim result As String = ""
        If ConnectStatus = &H0 Then
            result = "接続"
        ElseIf ConnectStatus = &H40 Then
            result = "未設定"
        ElseIf ConnectStatus = &H80 Then
            result = "未接続"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Like getConnectStatusString, but 0x00 and 0x01 are shown as OFF and ON; unmatched values
    ''' give an empty string.
    ''' </summary>
    Public Function getInTuStatusString() As String
        Dim result As String = ""
        If InTuStatus = &H0 Then
            result = "OFF"
        ElseIf InTuStatus = &H1 Then
            result = "ON"
        ElseIf InTuStatus = &H40 Then
            result = "未設定"
        ElseIf InTuStatus = &H80 Then
            result = "未接続"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Compares against getUidString(True), including any sub-device suffix, with an ordinal
    ''' case-sensitive match. destUid therefore needs uppercase hex and the same ":NN" form to
    ''' match.
    ''' </summary>
    Public Function equialUid(destUid As String) As Boolean
        Dim myUid As String = getUidString(True)
        Return myUid.Equals(destUid)
    End Function

End Class
