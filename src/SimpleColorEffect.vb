' Holds one colour effect over a time span: a base colour, fade-in and fade-out colours and times,
' and an integer Another, on top of the timing kept by ColorObjectBase. Constructors build it with
' defaults, from a start/end pair, or by copying another object. readByte and toByte move the
' fade-in time, base RGB and Another to and from a byte array. toByteBig writes the times most
' significant byte first and passes the colour to putColorData. The fade colours and fade-out time
' are not part of any byte layout here.
Imports System.Text
Public Class SimpleColorEffect
    Inherits ColorObjectBase

    Private base_color As Color
    Public Property BaseColor() As Color
        Set(ByVal value As Color)
            base_color = value
        End Set
        Get
            Return base_color
        End Get
    End Property
    Private another_num As Integer
    Public Property Another() As Integer
        Set(ByVal value As Integer)
            another_num = value
        End Set
        Get
            Return another_num
        End Get
    End Property
    Private fade_in_color As Color
    Public Property FadeInColor() As Color
        Set(ByVal value As Color)
            fade_in_color = value
        End Set
        Get
            Return fade_in_color
        End Get
    End Property

    Private fade_in_time As Integer
    Public Property FadeInTime() As Integer
        Set(ByVal value As Integer)
            fade_in_time = value
        End Set
        Get
            Return fade_in_time
        End Get
    End Property

    Private FadeInTimeNum As Integer

    Private fade_out_color As Color
    Public Property FadeOutColor() As Color
        Set(ByVal value As Color)
            fade_out_color = value
        End Set
        Get
            Return fade_out_color
        End Get
    End Property
    Private fade_out_time As Integer
    Public Property FadeOutTime() As Integer
        Set(ByVal value As Integer)
            fade_out_time = value
        End Set
        Get
            Return fade_out_time
        End Get
    End Property

    Public rainbowLoopTop As Boolean
    Public rainbowLoopEnd As Boolean

    ''' <summary>
    ''' Gives every field a defined start: black colours, Another 0 and both rainbow flags off. The
    ''' other constructors chain here first through Me.New.
    ''' </summary>
    Public Sub New()
        ObjectType = 0
        BaseColor = Color.Black
        FadeInColor = Color.Black
        FadeOutColor = Color.Black
        Another = 0
        rainbowLoopTop = False
        rainbowLoopEnd = False
    End Sub
    Public Sub New(ByVal _start As Integer, ByVal _end As Integer)
        Me.New()
        ObjectType = 0
        StartTime = _start
        EndTime = _end
        ' Duration is derived rather than passed: a span from 100 to 350 gives 250, and an end
        ' before the start gives a negative value.
        Duration = EndTime - StartTime
    End Sub

    Public Sub New(ByVal baseObj As ColorObjectBase)
        Me.New()
        ' Keeps the source's ObjectType instead of forcing 0, unlike the other constructors, and
        ' copies only the base timing.
        ObjectType = baseObj.ObjectType
        StartTime = baseObj.StartTime
        EndTime = baseObj.EndTime
        Duration = baseObj.Duration
    End Sub

    Public Sub New(ByVal obj As SimpleColorEffect)
        Me.New()
        ObjectType = 0
        StartTime = obj.StartTime
        EndTime = obj.EndTime
        Duration = obj.Duration

        ' Copies the fade, colour and Another settings, while the rainbow flags keep the False set
        ' by Me.New.
        FadeInTime = obj.FadeInTime
        FadeOutTime = obj.FadeOutTime
        FadeInColor = obj.FadeInColor
        FadeOutColor = obj.FadeOutColor
        BaseColor = obj.BaseColor
        Another = obj.Another
    End Sub

    Public Sub New(ByVal obj As UserSimpleColorEffect)
        Me.New()
        ObjectType = 0
        StartTime = obj.StartTime
        EndTime = obj.EndTime
        Duration = obj.Duration

        FadeInTime = obj.FadeInTime
        FadeOutTime = obj.FadeOutTime
        FadeInColor = obj.FadeInColor
        FadeOutColor = obj.FadeOutColor
        BaseColor = obj.BaseColor
        Another = obj.Another
    End Sub
    Public Overrides Function readByte(ByVal buffer() As Byte, ByVal cntIndex As Integer, ByVal version As Integer) As Integer
        Dim index As Integer = cntIndex

        ' Reads the fade-in time with False as byteToInt32's third argument, then three bytes as
        ' R, G and B, with FromArgb setting alpha to 255, then one byte for Another.
        FadeInTime = byteToInt32(buffer, index, False)
        BaseColor = Color.FromArgb(buffer(index), buffer(index + 1), buffer(index + 2))
        index = index + 3
        Another = buffer(index)
        index = index + 1
        ' Returns the position after the Another byte, so the caller can continue reading from
        ' there.
        Return index
    End Function

    Public Overrides Function toByte() As Byte()
        Dim arr As New List(Of Byte)
        arr.AddRange(toByteBase)
        ' BitConverter uses the machine's byte order, so these four bytes are little-endian on
        ' common hardware, unlike in toByteBig.
        arr.AddRange(BitConverter.GetBytes(FadeInTime))
        arr.Add(BaseColor.R)
        arr.Add(BaseColor.G)
        arr.Add(BaseColor.B)
        ' CByte raises OverflowException when Another is outside 0 to 255, the range that one byte
        ' holds and readByte restores.
        arr.Add(CByte(Another))
        Return arr.ToArray
    End Function

    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        Dim arr_list = New List(Of Byte)
        Dim arr = New Byte(3) {}
        ' Each 32-bit value is written most significant byte first by reversing BitConverter's
        ' output. On a little-endian machine, StartTime 258 (0x102) becomes 00 00 01 02.
        arr = BitConverter.GetBytes(StartTime)
        arr_list.Add(arr(3))
        arr_list.Add(arr(2))
        arr_list.Add(arr(1))
        arr_list.Add(arr(0))
        arr = BitConverter.GetBytes(EndTime)
        arr_list.Add(arr(3))
        arr_list.Add(arr(2))
        arr_list.Add(arr(1))
        arr_list.Add(arr(0))
        arr = BitConverter.GetBytes(FadeInTime)
        arr_list.Add(arr(3))
        arr_list.Add(arr(2))
        arr_list.Add(arr(1))
        arr_list.Add(arr(0))
        ' After the twelve bytes of times, putColorData produces the colour and Another bytes, and
        ' its output depends on type.
        arr_list.AddRange(putColorData(type, BaseColor, Another))
        Return arr_list.ToArray
    End Function
End Class
