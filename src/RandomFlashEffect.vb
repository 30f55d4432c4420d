''' <summary>
''' Holds a random-flash effect: a timed color object with a base color and an integer flash rate,
''' which it converts to and from bytes. readByte reads the color and, from format version 4, the
''' rate from a shared buffer, and returns the next read position. toByte writes that same layout
''' after the header from toByteBase, so the two must change together. toByteBig writes a separate
''' big-endian layout of the times and rate, then color data from Common.putColorData. Another and
''' FadeInTime always read 0 and drop assignments.
''' </summary>
Public Class RandomFlashEffect
    Inherits ColorObjectBase
    Public Sub New()
        ObjectType = EFFECT_TYPE.RANDOM_FLASH
        BaseColor = Color.White
    End Sub
    Public Sub New(ByVal _start As Integer, ByVal _end As Integer)
        Me.New()
        ObjectType = EFFECT_TYPE.RANDOM_FLASH
        Me.StartTime = _start
        Me.EndTime = _end
        ' Duration is derived from the two bounds; for example, start 100 and end 250 give 150.
        Me.Duration = EndTime - StartTime
    End Sub
    Public Sub New(ByVal baseObj As ColorObjectBase)
        Me.New()
        ' ObjectType is copied as it is, so it can differ from RANDOM_FLASH, while BaseColor stays
        ' white and TimeRate stays 0.
        Me.ObjectType = baseObj.ObjectType
        Me.StartTime = baseObj.StartTime
        Me.EndTime = baseObj.EndTime
        Me.Duration = baseObj.Duration
    End Sub
    Public Sub New(ByVal obj As RandomFlashEffect)
        Me.New()
        Me.ObjectType = EFFECT_TYPE.RANDOM_FLASH
        Me.StartTime = obj.StartTime
        Me.EndTime = obj.EndTime
        Me.Duration = obj.Duration
        Me.BaseColor = obj.BaseColor
        Me.TimeRate = obj.TimeRate
    End Sub
    Public Overrides Function readByte(ByVal buffer() As Byte, ByVal cntIndex As Integer, ByVal version As Integer) As Integer
        Dim i As Integer = cntIndex
        Dim read_byte(3) As Byte
        'BaseColorに代入
        Me.BaseColor = Color.FromArgb(buffer(i), buffer(i + 1), buffer(i + 2))
        i = i + 3
        ' Skips the padding byte that toByte writes after the three color bytes.
        i = i + 1
        If version >= 4 Then
            For index As Integer = 0 To read_byte.Length - 1
                read_byte(index) = buffer(i)
                i = i + 1
            Next
            Me.TimeRate = BitConverter.ToInt32(read_byte, 0)
        Else
            Me.TimeRate = 0
        End If
        ' For example, cntIndex 10 returns 18 for version 4 (3 color bytes, 1 padding byte, 4 rate
        ' bytes) and 14 for older versions.
        Return i
    End Function
    Public Overrides Function toByte() As Byte()
        Dim bytedata As New List(Of Byte)
        '-------------------------------
        'オブジェクトごとの基本情報
        bytedata.AddRange(toByteBase())
        '-------------------------------
        '個別情報
        bytedata.Add(Me.BaseColor.R)      '赤
        bytedata.Add(Me.BaseColor.G)      '緑
        bytedata.Add(Me.BaseColor.B)      '青
        bytedata.Add(0)      '余白
        'フラッシュスピード
        bytedata.AddRange(BitConverter.GetBytes(Me.TimeRate))

        Return bytedata.ToArray
    End Function
    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        Dim ary As New List(Of Byte)
        ' Reverse flips BitConverter's machine byte order, so each integer is big-endian on
        ' little-endian machines.
        ary.AddRange(BitConverter.GetBytes(Me.StartTime).Reverse)
        ary.AddRange(BitConverter.GetBytes(Me.EndTime).Reverse)
        ary.AddRange(BitConverter.GetBytes(Me.TimeRate).Reverse)
        ary.AddRange(Common.putColorData(type, Me.BaseColor, Me.Another))
        Return ary.ToArray
    End Function
    Public Property BaseColor As Color
    Public Property Another() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Public Property FadeInTime() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    Public Property TimeRate As Integer
End Class
