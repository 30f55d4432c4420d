' Holds one timeline event as integer start and end times, a duration, a name, an index and a fill
' color, and converts it to and from a 32-byte record. toByte writes start, end, a 20-byte
' space-padded UTF-8 name and the index in that order. readByte reads the same layout but skips
' the name bytes, so Name keeps its current value. The first constructor and readByte derive
' Duration as end minus start, while the copy constructor copies it as stored.
Imports System.Drawing

Public Class EventObject
    Dim _index As Integer
    Dim _name As String
    Dim start_time As Integer
    Dim end_time As Integer
    Dim _duration As Integer
    Dim fill_color As System.Drawing.Color

    ''' <summary>
    ''' FillColor is not set here, so it keeps the default Color value until assigned.
    ''' </summary>
    Public Sub New(ByVal _start As Integer, ByVal _end As Integer, setName As String, setIndex As Integer)
        Me.StartTime = _start
        Me.EndTime = _end
        Me.Duration = Me.EndTime - Me.StartTime
        Me.Name = setName
        Me.Index = setIndex
    End Sub

    Public Sub New(ByVal obj As EventObject)
        Me.StartTime = obj.StartTime
        Me.EndTime = obj.EndTime
        Me.Duration = obj.Duration
        Me.Name = obj.Name
        Me.Index = obj.Index
        Me.FillColor = obj.FillColor
    End Sub

    ''' <summary>
    ''' Stored as Integer but exposed as String, so values convert implicitly on get and set; toByte
    ''' converts back with CInt.
    ''' </summary>
    Public Property Index As String
        Set(value As String)
            _index = value
        End Set
        Get
            Return _index
        End Get

    End Property

    Public Property Name As String
        Set(value As String)
            _name = value
        End Set
        Get
            Return _name
        End Get

    End Property

    Public Property StartTime As Integer
        Set(value As Integer)
            start_time = value
        End Set
        Get
            Return start_time
        End Get
    End Property

    Public Property EndTime As Integer
        Set(value As Integer)
            end_time = value
        End Set
        Get
            Return end_time
        End Get
    End Property

    Public Property Duration As Integer
        Set(value As Integer)
            _duration = value
        End Set
        Get
            Return _duration
        End Get
    End Property
    Public Property FillColor As Color
        Set(value As Color)
            fill_color = value
        End Set
        Get
            Return fill_color
        End Get
    End Property
    ''' <summary>
    ''' Reads one record at cntIndex and returns the offset just past it, so records can be read
    ''' back to back. From cntIndex 0 it reads bytes 0-3 (start) and 4-7 (end), skips 8-27 (name),
    ''' reads 28-31 (index) and returns 32. The byte order is BitConverter's, the same one toByte
    ''' uses.
    ''' </summary>
    Public Function readByte(ByVal buffer() As Byte, ByVal cntIndex As Integer) As Integer
        '変数コピー
        Dim index As Integer = cntIndex
        Dim i As Integer
        Dim temp(3) As Byte

        For i = 0 To temp.Length - 1
            temp(i) = buffer(index)
            index = index + 1
        Next

        Me.StartTime = BitConverter.ToInt32(temp, 0)

        For i = 0 To temp.Length - 1
            temp(i) = buffer(index)
            index = index + 1
        Next

        Me.EndTime = BitConverter.ToInt32(temp, 0)

        '名前 20byteをスキップ
        index = index + 20

        For i = 0 To temp.Length - 1
            temp(i) = buffer(index)
            index = index + 1
        Next

        Me.Index = BitConverter.ToInt32(temp, 0)

        ' For example, start 100 and end 250 give 150.
        Me.Duration = Me.EndTime - Me.StartTime

        Return index

    End Function

    Public Function toByte() As Byte()
        Dim buffer As New List(Of Byte)
        Dim b() As Byte
        Dim index As Integer

        buffer.AddRange(BitConverter.GetBytes(Me.StartTime))
        buffer.AddRange(BitConverter.GetBytes(Me.EndTime))

        ' Only the first 20 UTF-8 bytes of the name are kept, and shorter names are padded with
        ' spaces (&H20), so every record is 32 bytes.
        b = System.Text.Encoding.UTF8.GetBytes(Me.Name)
        For index = 0 To 19
            If index < b.Length Then
                buffer.Add(b(index))
            Else
                buffer.Add(&H20)
            End If
        Next

        buffer.AddRange(BitConverter.GetBytes(CInt(Me.Index)))

        Return buffer.ToArray

    End Function

End Class
