''' <summary>
''' RandomEffect holds one timed colour effect: a base colour with an extra byte, an optional link
''' by index into a user colour list, a fixture number, a move speed, fade times and a mode. toByte
''' and readByte write and read these settings as a fixed little-endian record. toByteBig builds a
''' big-endian timing header, and createEffectPlayData fills EffectData with a big-endian play
''' payload. The user colour methods keep BaseColor and Another in step with the linked list entry
''' and move the index when entries are removed.
''' </summary>
Public Class RandomEffect
    Inherits ColorObjectBase
    Dim base_color As Color
    Dim _another As Integer
    ''' <summary>
    ''' -1 means no link; otherwise it is an index into the list passed to updateUserColor and
    ''' removeUserColor.
    ''' </summary>
    Dim usercolor_flag As Integer
    Dim fixture_num As Integer
    Dim move_speed As Single
    Dim fade_in As Single
    Dim fade_out As Single
    Dim _mode As Integer
    Dim effect_id As Integer

    Public Property BaseColor As Color
        Get
            Return base_color
        End Get
        Set(ByVal value As Color)
            base_color = value
        End Set
    End Property
    Public Property Another As Integer
        Get
            Return _another
        End Get
        Set(ByVal value As Integer)
            _another = value
        End Set
    End Property
    Public Property UserColorFlag As Integer
        Get
            Return usercolor_flag
        End Get
        Set(ByVal value As Integer)
            usercolor_flag = value
        End Set
    End Property
    Public Property FixtureNum As Integer
        Get
            Return fixture_num
        End Get
        Set(ByVal value As Integer)
            fixture_num = value
        End Set
    End Property
    Public Property MoveSpeed As Single
        Get
            Return move_speed
        End Get
        Set(ByVal value As Single)
            move_speed = value
        End Set
    End Property
    'dummy for ver-up
    Public Property FadeInTime As Integer
        Get
            ' Reads always give 0 and writes are dropped, so this property carries no data.
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    Public Property FadeIn As Single
        Get
            Return fade_in
        End Get
        Set(ByVal value As Single)
            fade_in = value
        End Set
    End Property
    Public Property FadeOut As Single
        Get
            Return fade_out
        End Get
        Set(ByVal value As Single)
            fade_out = value
        End Set
    End Property
    Public Property Mode As Integer
        Get
            Return _mode
        End Get
        Set(ByVal value As Integer)
            _mode = value
        End Set
    End Property
    Public Property EffectId As Integer
        Get
            Return effect_id
        End Get
        Set(ByVal value As Integer)
            effect_id = value
        End Set
    End Property
    ''' <summary>
    ''' The field and EffectData share one list, and clearEffectData empties it in place, so anyone
    ''' holding the reference sees it cleared.
    ''' </summary>
    Public effect_data As List(Of Byte)
    Public Property EffectData As List(Of Byte)
        Get
            Return effect_data
        End Get
        Set(ByVal value As List(Of Byte))
            effect_data = value
        End Set
    End Property

    Public Sub New()
        effect_data = New List(Of Byte)
        ObjectType = 8
        BaseColor = Color.White
        Another = 0
        ' The effect starts with no user colour link, so updateUserColor leaves the default white
        ' untouched.
        UserColorFlag = -1
        FixtureNum = 1
        FadeIn = 0
        FadeOut = 0
        MoveSpeed = 0.1
        Mode = 0
    End Sub

    Public Sub New(ByVal _start As Integer, ByVal _end As Integer)
        Me.New()
        ObjectType = 8
        StartTime = _start
        EndTime = _end
        Duration = EndTime - StartTime
    End Sub
    Public Sub New(ByVal baseObj As ColorObjectBase)
        Me.New()
        ' This is the only constructor that keeps the source's ObjectType instead of forcing 8.
        ObjectType = baseObj.ObjectType
        StartTime = baseObj.StartTime
        EndTime = baseObj.EndTime
        Duration = baseObj.Duration
    End Sub
    ''' <summary>
    ''' EffectData is not copied; the copy starts with the empty list made by Me.New.
    ''' </summary>
    Public Sub New(ByVal obj As RandomEffect)
        Me.New()
        ObjectType = 8
        StartTime = obj.StartTime
        EndTime = obj.EndTime
        Duration = obj.Duration
        BaseColor = obj.BaseColor
        Another = obj.Another
        UserColorFlag = obj.UserColorFlag
        FixtureNum = obj.FixtureNum
        MoveSpeed = obj.MoveSpeed
        FadeIn = obj.FadeIn
        FadeOut = obj.FadeOut
        Mode = obj.Mode
        EffectId = obj.EffectId
    End Sub


    ''' <summary>
    ''' The record is 3 colour bytes, 1 byte for Another, then five 4-byte values, 28 bytes in all,
    ''' so a cntIndex of 10 returns 38. Fields come in the same order toByte writes them after
    ''' toByteBase.
    ''' </summary>
    Public Overrides Function readByte(ByVal buffer() As Byte, ByVal cntIndex As Integer, ByVal version As Integer) As Integer
        Dim idx As Integer
        Dim byt As [Byte]() = New [Byte](3) {}
        idx = cntIndex
        ' FromArgb with three arguments sets alpha to 255.
        BaseColor = Color.FromArgb(buffer(idx), buffer(idx + 1), buffer(idx + 2))
        idx += 3
        Another = buffer(idx)
        idx += 1
        UserColorFlag = BitConverter.ToInt32(buffer, idx)
        idx += 4
        FadeIn = BitConverter.ToSingle(buffer, idx)
        idx += 4
        FadeOut = BitConverter.ToSingle(buffer, idx)
        idx += 4
        FixtureNum = BitConverter.ToInt32(buffer, idx)
        idx += 4
        MoveSpeed = BitConverter.ToSingle(buffer, idx)
        idx += 4
        Mode = BitConverter.ToInt32(buffer, idx)
        idx += 4
        Return idx
    End Function

    Public Overrides Function toByte() As Byte()
        Dim ans As New List(Of Byte)
        ans.AddRange(toByteBase)
        ans.Add(BaseColor.R)
        ans.Add(BaseColor.G)
        ans.Add(BaseColor.B)
        ' CByte throws an OverflowException if Another is outside 0 to 255.
        ans.Add(CByte(Another))
        ans.AddRange(System.BitConverter.GetBytes(UserColorFlag))
        ans.AddRange(System.BitConverter.GetBytes(CSng(FadeIn)))
        ans.AddRange(System.BitConverter.GetBytes(CSng(FadeOut)))
        ans.AddRange(System.BitConverter.GetBytes(FixtureNum))
        ans.AddRange(System.BitConverter.GetBytes(MoveSpeed))
        ans.AddRange(System.BitConverter.GetBytes(Mode))
        Return ans.ToArray
    End Function

    ''' <summary>
    ''' The result is 16 bytes: StartTime, EndTime and EffectId + 1, each reversed to big-endian on
    ''' a little-endian host, then four zero bytes. An EffectId of 0 goes out as 1.
    ''' </summary>
    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        Dim ans As New List(Of Byte)
        ans.AddRange(System.BitConverter.GetBytes(StartTime).Reverse)
        ans.AddRange(System.BitConverter.GetBytes(EndTime).Reverse)
        ans.AddRange(System.BitConverter.GetBytes(EffectId + 1).Reverse)
        ans.Add(0)
        ans.Add(0)
        ans.Add(0)
        ans.Add(0)
        Return ans.ToArray
    End Function

    ''' <summary>
    ''' This sets EffectId, then rebuilds EffectData from the start: FixtureNum and MoveSpeed as
    ''' 16-bit values, colour bytes from putColorData, both fades as 16-bit values, then Mode and a
    ''' zero byte.
    ''' </summary>
    Public Sub createEffectPlayData(ByVal group As groupObject, ByVal waveId As Integer, ByVal simulateMag As Double)
        EffectId = waveId
        clearEffectData()
        ' The Short conversion throws an OverflowException outside -32768 to 32767.
        EffectData.AddRange(BitConverter.GetBytes(CType(FixtureNum, Short)).Reverse)
        ' Times ten, rounded half to even, so 0.1 gives 1 and 0.25 gives 2.
        Dim _s As Integer = (MoveSpeed * 10)
        EffectData.AddRange(BitConverter.GetBytes(CType(_s, Short)).Reverse)
        Dim paletteType As Integer = Common.getPaletteType(group.groupType)
        EffectData.AddRange(Common.putColorData(paletteType, BaseColor, Another))
        _s = (FadeIn * 10)
        EffectData.AddRange(BitConverter.GetBytes(CType(_s, Short)).Reverse)
        _s = (FadeOut * 10)
        EffectData.AddRange(BitConverter.GetBytes(CType(_s, Short)).Reverse)
        EffectData.Add(CType(Mode, Byte))
        EffectData.Add(0)
    End Sub
    Public Sub clearEffectData()
        EffectData.Clear()
    End Sub
    ''' <summary>
    ''' Members are looked up late-bound on each list item, and a flag past the end of the list
    ''' throws.
    ''' </summary>
    Public Sub updateUserColor(ByVal list As List(Of Object))
        If Not UserColorFlag = -1 Then
            BaseColor = list.Item(UserColorFlag).BaseColor
            Another = list.Item(UserColorFlag).Another
        End If
    End Sub
    ''' <summary>
    ''' The returned pair is the old and new link, for unRemoveUserColor. For example, a flag of 5
    ''' with entry 2 removed becomes 4 and returns {5, 4}. A link below index, or no link, returns
    ''' an empty list.
    ''' </summary>
    Public Function removeUserColor(ByVal index As Integer, ByVal list As List(Of Object)) As List(Of Integer)
        Dim ans As New List(Of Integer)
        If UserColorFlag = index Then
            ans.Add(UserColorFlag)
            ans.Add(-1)
            UserColorFlag = -1
        ElseIf UserColorFlag > index Then
            ans.Add(UserColorFlag)
            ans.Add(UserColorFlag - 1)
            UserColorFlag = UserColorFlag - 1
            ' The colour is re-read at the new index, which assumes the entry has already been
            ' removed from list.
            BaseColor = list.Item(UserColorFlag).BaseColor
            Another = list.Item(UserColorFlag).Another
        End If
        Return ans
    End Function
    ''' <summary>
    ''' Only the index is restored; BaseColor and Another keep their values until updateUserColor
    ''' runs. An empty record throws.
    ''' </summary>
    Public Sub unRemoveUserColor(ByVal list As List(Of Integer))
        ' list is the record from removeUserColor: the link before the removal, then after it.
        UserColorFlag = list.Item(0)
    End Sub
End Class
