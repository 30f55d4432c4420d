''' <summary>
''' Stores a color effect that extends ColorObjectBase with a base color, an extra Another value,
''' fade settings and an integer UserEffectIndex. Constructors build it empty, from a time range, or
''' by copying another color object. toByte appends its own fields after the output of toByteBase,
''' and readByte reads those same fields back in the same order, so the two must change together.
''' toByteBig packs the start time, end time, fade-in time and a type-dependent tail into a fixed
''' 16-byte message for sending.
''' </summary>
Public Class UserSimpleColorEffect
    Inherits ColorObjectBase

    '継承元のカラーオブジェクトコンストラクタ
#Region "コンストラクタ"
    '空のデフォルトコンストラクタ
    Public Sub New()
        ' Every other constructor calls this one first, so every instance starts with black colors
        ' before any values are copied in.
        Me.ObjectType = 3
        BaseColor = Color.Black
        FadeInColor = Color.Black
        FadeOutColor = Color.Black
    End Sub

    '開始時間、終了時間を引数に受け取るコンストラクタ
    Public Sub New(ByVal _start As Integer, ByVal _end As Integer)
        Call Me.New()
        ObjectType = 3
        StartTime = _start
        EndTime = _end
        ' Duration is derived rather than passed: start 100 and end 250 give 150, and an end
        ' before the start gives a negative duration.
        Duration = EndTime - StartTime
    End Sub

    '既存のカラーオブジェクトに基づき生成するコンストラクタ
    Public Sub New(baseObj As ColorObjectBase)
        Call Me.New()
        ' Unlike the other constructors, this one keeps the source's ObjectType instead of forcing
        ' 3. Only timing is copied, so the colors stay black and the fade times stay 0.
        ObjectType = baseObj.ObjectType
        StartTime = baseObj.StartTime
        EndTime = baseObj.EndTime
        Duration = baseObj.Duration
    End Sub

    '既存のシンプルカラーオブジェクトから生成するコンストラクタ
    Public Sub New(obj As SimpleColorEffect)
        ' UserEffectIndex is not copied from a SimpleColorEffect, so it keeps its default of 0.
        Call Me.New()
        ObjectType = 3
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

    '既存のユーザーシンプルカラーオブジェクトから生成するコンストラクタ
    Public Sub New(obj As UserSimpleColorEffect)
        Call Me.New()
        Me.ObjectType = 3
        StartTime = obj.StartTime
        EndTime = obj.EndTime
        Duration = obj.Duration
        FadeInTime = obj.FadeInTime
        FadeOutTime = obj.FadeOutTime
        FadeInColor = obj.FadeInColor
        FadeOutColor = obj.FadeOutColor
        BaseColor = obj.BaseColor
        UserEffectIndex = obj.UserEffectIndex
        Another = obj.Another
    End Sub
#End Region

    ''' <summary>
    ''' Consumes 12 bytes starting at cntIndex: FadeInTime as 4 bytes, then R, G and B at one byte
    ''' each, Another as one byte, and UserEffectIndex as 4 bytes. It returns the index just past
    ''' them, so cntIndex 20 returns 32. The caller must pass a cntIndex that already points past
    ''' the base part written by toByteBase.
    ''' </summary>
    Public Overrides Function readByte(buffer As Byte(), cntIndex As Integer, version As Integer) As Integer
        Dim index As Integer = cntIndex
        Dim timeBuffer As Byte() = New Byte(3) {}
        For i = 0 To timeBuffer.Length - 1
            timeBuffer(i) = buffer(index)
            index += 1
        Next
        ' BitConverter uses the host's byte order, which matches what toByte wrote on the same
        ' kind of host.
        FadeInTime = BitConverter.ToInt32(timeBuffer, 0)

        ' FromArgb with three channels yields an opaque color, since alpha is never stored.
        BaseColor = Color.FromArgb(buffer(index), buffer(index + 1), buffer(index + 2))
        index += 3
        Another = buffer(index)
        index += 1
        For i = 0 To timeBuffer.Length - 1
            timeBuffer(i) = buffer(index)
            index += 1
        Next
        UserEffectIndex = BitConverter.ToInt32(timeBuffer, 0)

        Return index
    End Function

    Public Overrides Function toByte() As Byte()
        Dim buffer As List(Of Byte) = New List(Of Byte)
        buffer.AddRange(Me.toByteBase())
        ' Only FadeInTime, the RGB of BaseColor, Another and UserEffectIndex follow the base part,
        ' so the fade-in color, fade-out color and fade-out time are not serialized.
        buffer.AddRange(BitConverter.GetBytes(FadeInTime))
        buffer.Add(BaseColor.R)
        buffer.Add(BaseColor.G)
        buffer.Add(BaseColor.B)
        ' Another is written as a single byte, matching the one byte readByte reads back.
        buffer.Add(Another)
        buffer.AddRange(BitConverter.GetBytes(UserEffectIndex))
        Return buffer.ToArray
    End Function

    '送信用の16バイト列を取得するメソッド
    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        ' The new array starts zeroed, so a type other than 0, 1, 2 or 4 leaves bytes 12 to 15 at
        ' 0.
        Dim buffer(15) As Byte
        Dim temp(3) As Byte
        temp = BitConverter.GetBytes(StartTime)
        ' Bytes are copied in reverse of BitConverter order, which puts the most significant byte
        ' first on a little-endian host; StartTime 1000 (0x3E8) becomes 00 00 03 E8.
        buffer(0) = temp(3)
        buffer(1) = temp(2)
        buffer(2) = temp(1)
        buffer(3) = temp(0)
        temp = BitConverter.GetBytes(EndTime)
        buffer(4) = temp(3)
        buffer(5) = temp(2)
        buffer(6) = temp(1)
        buffer(7) = temp(0)
        temp = BitConverter.GetBytes(FadeInTime)
        buffer(8) = temp(3)
        buffer(9) = temp(2)
        buffer(10) = temp(1)
        buffer(11) = temp(0)
        ' type decides which color channels precede Another. Type 1 sends R, G, B and then
        ' Another. Type 2 drops B. Type 0 sends only Another. Type 4 sends R and G and leaves out
        ' Another.
        Select Case type
            Case 1
                buffer(12) = BaseColor.R
                buffer(13) = BaseColor.G
                buffer(14) = BaseColor.B
                buffer(15) = Another
            Case 2
                buffer(12) = BaseColor.R
                buffer(13) = BaseColor.G
                buffer(14) = Another
                buffer(15) = 0
            Case 0
                buffer(12) = Another
                buffer(13) = 0
                buffer(14) = 0
                buffer(15) = 0
            Case 4
                buffer(12) = BaseColor.R
                buffer(13) = BaseColor.G
                buffer(14) = 0
                buffer(15) = 0
        End Select

        Return buffer
    End Function

#Region "プロパティ"

    '基色
    Private base_color As Color
    Public Property BaseColor() As Color
        Get
            Return Me.base_color
        End Get
        Set(value As Color)
            Me.base_color = value
        End Set
    End Property

    '付加情報
    Private another_num As Integer
    Public Property Another() As Integer
        Get
            Return Me.another_num
        End Get
        Set(value As Integer)
            Me.another_num = value
        End Set
    End Property


    'シンプルカラーオブジェクト独自の変数
    Private fade_in_color As Color
    Public Property FadeInColor() As Color
        Get
            Return Me.fade_in_color
        End Get
        Set(value As Color)
            Me.fade_in_color = value
        End Set
    End Property

    Private fade_in_time As Integer
    Public Property FadeInTime() As Integer
        Get
            Return Me.fade_in_time
        End Get
        Set(value As Integer)
            Me.fade_in_time = value
        End Set
    End Property

    Private FadeInTimeNum As Integer

    Private fade_out_color As Color
    Public Property FadeOutColor() As Color
        Get
            Return Me.fade_out_color
        End Get
        Set(value As Color)
            Me.fade_out_color = value
        End Set
    End Property
    Private fade_out_time As Integer
    Public Property FadeOutTime() As Integer
        Get
            Return Me.fade_out_time
        End Get
        Set(value As Integer)
            Me.fade_out_time = value
        End Set
    End Property

    'ユーザーエフェクトリストを参照するためのインデックス
    Private user_effect_index As Integer
    Public Property UserEffectIndex() As Integer
        Get
            Return Me.user_effect_index
        End Get
        Set(value As Integer)
            Me.user_effect_index = value
        End Set
    End Property

#End Region

End Class
