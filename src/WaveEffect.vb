''' <summary>
''' Wave effect: a MoveColor band MoveFixtureNum fixtures wide runs over the group's fixtures in
''' direction DirInfo (0 ascending, 1 descending) at MoveSpeed, leaving AfterColor behind, with
''' FadeIn and FadeOut. The controller plays it from EffectData. The *UserColor fields are indices
''' into the user colour list, -1 for none.
''' </summary>
Public Class WaveEffect
    Inherits ColorObjectBase
    Dim base_color As Color
    Dim _another As Integer
    Dim move_color As Color
    Dim after_color As Color
    Dim move_color_another As Integer
    Dim after_color_another As Integer
    Dim move_color_usercolor As Integer
    Dim after_color_usercolor As Integer
    Dim move_fixture_num As Integer
    Dim dir_info As Integer
    Dim move_speed As Single
    Dim fade_in As Single
    Dim fade_out As Single
    Dim effect_id As Integer
    Dim effect_data As List(Of Byte)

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
    Public Property MoveColor As Color
        Get
            Return move_color
        End Get
        Set(ByVal value As Color)
            move_color = value
        End Set
    End Property
    Public Property AfterColor As Color
        Get
            Return after_color
        End Get
        Set(ByVal value As Color)
            after_color = value
        End Set
    End Property
    Public Property MoveColorAnother As Integer
        Get
            Return move_color_another
        End Get
        Set(ByVal value As Integer)
            move_color_another = value
        End Set
    End Property
    Public Property AfterColorAnother As Integer
        Get
            Return after_color_another
        End Get
        Set(ByVal value As Integer)
            after_color_another = value
        End Set
    End Property
    Public Property MoveColorUserColor As Integer
        Get
            Return move_color_usercolor
        End Get
        Set(ByVal value As Integer)
            move_color_usercolor = value
        End Set
    End Property
    Public Property AfterColorUserColor As Integer
        Get
            Return after_color_usercolor
        End Get
        Set(ByVal value As Integer)
            after_color_usercolor = value
        End Set
    End Property
    Public Property MoveFixtureNum As Integer
        Get
            Return move_fixture_num
        End Get
        Set(ByVal value As Integer)
            move_fixture_num = value
        End Set
    End Property
    Public Property DirInfo As Integer
        Get
            Return dir_info
        End Get
        Set(ByVal value As Integer)
            dir_info = value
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
    Public Property EffectId As Integer
        Get
            Return effect_id
        End Get
        Set(ByVal value As Integer)
            effect_id = value
        End Set
    End Property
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
        ObjectType = 7
        BaseColor = Color.White
        Another = 0
        MoveColor = Color.White
        AfterColor = Color.Black
        MoveColorAnother = 0
        AfterColorAnother = 0
        MoveColorUserColor = -1
        AfterColorUserColor = -1
        MoveFixtureNum = 1
        DirInfo = 0
        MoveSpeed = 0.1
        FadeIn = 0
        FadeOut = 0
    End Sub

    Public Sub New(ByVal _start As Integer, ByVal _end As Integer)
        Me.New()
        ObjectType = 7
        StartTime = _start
        EndTime = _end
        Duration = EndTime - StartTime
    End Sub
    Public Sub New(ByVal baseObj As ColorObjectBase)
        Me.New()
        ObjectType = baseObj.ObjectType
        StartTime = baseObj.StartTime
        EndTime = baseObj.EndTime
        Duration = baseObj.Duration
    End Sub
    ''' <summary>
    ''' EffectData is not copied, so the new object starts with an empty list.
    ''' </summary>
    Public Sub New(ByVal obj As WaveEffect)
        Me.New()
        ObjectType = 7
        StartTime = obj.StartTime
        EndTime = obj.EndTime
        Duration = obj.Duration
        BaseColor = obj.BaseColor
        Another = obj.Another
        MoveColor = obj.MoveColor
        AfterColor = obj.AfterColor
        MoveColorAnother = obj.MoveColorAnother
        AfterColorAnother = obj.AfterColorAnother
        MoveColorUserColor = obj.MoveColorUserColor
        AfterColorUserColor = obj.AfterColorUserColor
        MoveFixtureNum = obj.MoveFixtureNum
        DirInfo = obj.DirInfo
        MoveSpeed = obj.MoveSpeed
        FadeIn = obj.FadeIn
        FadeOut = obj.FadeOut
        EffectId = obj.EffectId
    End Sub

    ''' <summary>
    ''' Reads the 36 bytes that toByte writes after the base data, in the same order: move RGB,
    ''' move another, move user colour, after RGB, after another, after user colour, FadeIn,
    ''' FadeOut, MoveFixtureNum, MoveSpeed, DirInfo. Returns the index just past them. BaseColor,
    ''' Another and EffectId are not stored.
    ''' </summary>
    Public Overrides Function readByte(ByVal buffer() As Byte, ByVal cntIndex As Integer, ByVal version As Integer) As Integer
        Dim idx As Integer = cntIndex
        MoveColor = Color.FromArgb(buffer(idx), buffer(idx + 1), buffer(idx + 2))
        idx += 3
        MoveColorAnother = buffer(idx)
        idx += 1
        MoveColorUserColor = BitConverter.ToInt32(buffer, idx)
        idx += 4
        AfterColor = Color.FromArgb(buffer(idx), buffer(idx + 1), buffer(idx + 2))
        idx += 3
        AfterColorAnother = buffer(idx)
        idx += 1
        AfterColorUserColor = BitConverter.ToInt32(buffer, idx)
        idx += 4
        FadeIn = BitConverter.ToSingle(buffer, idx)
        idx += 4
        FadeOut = BitConverter.ToSingle(buffer, idx)
        idx += 4
        MoveFixtureNum = BitConverter.ToInt32(buffer, idx)
        idx += 4
        MoveSpeed = BitConverter.ToSingle(buffer, idx)
        idx += 4
        DirInfo = BitConverter.ToInt32(buffer, idx)
        idx += 4
        Return idx
    End Function

    ''' <summary>
    ''' Field order and sizes must match readByte, or project files will not read back.
    ''' </summary>
    Public Overrides Function toByte() As Byte()
        Dim ans As New List(Of Byte)
        ans.AddRange(toByteBase)
        ans.Add(MoveColor.R)
        ans.Add(MoveColor.G)
        ans.Add(MoveColor.B)
        ans.Add(CByte(MoveColorAnother))
        ans.AddRange(BitConverter.GetBytes(MoveColorUserColor))
        ans.Add(AfterColor.R)
        ans.Add(AfterColor.G)
        ans.Add(AfterColor.B)
        ans.Add(CByte(AfterColorAnother))
        ans.AddRange(BitConverter.GetBytes(AfterColorUserColor))
        ans.AddRange(BitConverter.GetBytes(FadeIn))
        ans.AddRange(BitConverter.GetBytes(FadeOut))
        ans.AddRange(BitConverter.GetBytes(MoveFixtureNum))
        ans.AddRange(BitConverter.GetBytes(MoveSpeed))
        ans.AddRange(BitConverter.GetBytes(DirInfo))
        Return ans.ToArray
    End Function

    ''' <summary>
    ''' Pattern-file record, big-endian, 16 bytes: start, end, EffectId + 1 (the slot in
    ''' WAVE_EFFECT.DAT, set by createEffectPlayData), four zero bytes.
    ''' </summary>
    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        Dim ans As New List(Of Byte)
        ans.AddRange(BitConverter.GetBytes(StartTime).Reverse)
        ans.AddRange(BitConverter.GetBytes(EndTime).Reverse)
        ans.AddRange(BitConverter.GetBytes(EffectId + 1).Reverse)
        ans.Add(0)
        ans.Add(0)
        ans.Add(0)
        ans.Add(0)
        Return ans.ToArray
    End Function

    ''' <summary>
    ''' Builds the 18-byte record the controller plays (one WAVE_EFFECT.DAT slot): width, speed,
    ''' move colour, after colour, fade in, fade out, direction, pad. Shorts are big-endian and
    ''' times go in tenths of a second, as in RandomEffect.
    ''' </summary>
    Public Sub createEffectPlayData(ByVal group As groupObject, ByVal waveId As Integer, ByVal simulateMag As Double)
        EffectId = waveId
        clearEffectData()
        EffectData.AddRange(BitConverter.GetBytes(CType(MoveFixtureNum, Short)).Reverse)
        Dim _s As Integer = (MoveSpeed * 10)
        EffectData.AddRange(BitConverter.GetBytes(CType(_s, Short)).Reverse)
        Dim paletteType As Integer = Common.getPaletteType(group.groupType)
        EffectData.AddRange(Common.putColorData(paletteType, MoveColor, MoveColorAnother))
        EffectData.AddRange(Common.putColorData(paletteType, AfterColor, AfterColorAnother))
        _s = (FadeIn * 10)
        EffectData.AddRange(BitConverter.GetBytes(CType(_s, Short)).Reverse)
        _s = (FadeOut * 10)
        EffectData.AddRange(BitConverter.GetBytes(CType(_s, Short)).Reverse)
        EffectData.Add(CType(DirInfo, Byte))
        EffectData.Add(0)
    End Sub
    Public Sub clearEffectData()
        EffectData.Clear()
    End Sub

    ''' <summary>
    ''' Takes the linked colours again from list, whose items are late-bound and expose BaseColor
    ''' and Another.
    ''' </summary>
    Public Sub updateUserColor(ByVal list As List(Of Object))
        If MoveColorUserColor <> -1 Then
            MoveColor = list.Item(MoveColorUserColor).BaseColor
            MoveColorAnother = list.Item(MoveColorUserColor).Another
        End If
        If AfterColorUserColor <> -1 Then
            AfterColor = list.Item(AfterColorUserColor).BaseColor
            AfterColorAnother = list.Item(AfterColorUserColor).Another
        End If
    End Sub
    ''' <summary>
    ''' The user colour at index has been removed from list. A link to it becomes -1 and keeps its
    ''' colour; a link above it moves down one. Returns old move, new move, old after, new after
    ''' links when either changes, and an empty list otherwise.
    ''' </summary>
    Public Function removeUserColor(ByVal index As Integer, ByVal list As List(Of Object)) As List(Of Integer)
        Dim ans As New List(Of Integer)
        Dim oldMove As Integer = MoveColorUserColor
        Dim oldAfter As Integer = AfterColorUserColor
        If MoveColorUserColor = index Then
            MoveColorUserColor = -1
        ElseIf MoveColorUserColor > index Then
            MoveColorUserColor -= 1
        End If
        If AfterColorUserColor = index Then
            AfterColorUserColor = -1
        ElseIf AfterColorUserColor > index Then
            AfterColorUserColor -= 1
        End If
        If oldMove <> MoveColorUserColor Or oldAfter <> AfterColorUserColor Then
            ans.Add(oldMove)
            ans.Add(MoveColorUserColor)
            ans.Add(oldAfter)
            ans.Add(AfterColorUserColor)
            updateUserColor(list)
        End If
        Return ans
    End Function
    ''' <summary>
    ''' Puts back the links from a removeUserColor record: its items 0 and 2 are the old links.
    ''' </summary>
    Public Sub unRemoveUserColor(ByVal list As List(Of Integer))
        MoveColorUserColor = list.Item(0)
        AfterColorUserColor = list.Item(2)
    End Sub
End Class
