' Holds a named time span with a type index and fill colour, and converts it to and from a fixed
' 32-byte record. The record holds StartTime and EndTime as 4-byte integers, a 20-byte UTF-8 name,
' then the type as a 4-byte integer. readByte parses a record at a given offset and returns the
' next offset, and toByte writes the same layout. Duration is never stored in the record; the
' first constructor and readByte derive it as EndTime minus StartTime.
Imports System.Drawing
Imports System.Text

Public Class RdmEventObject

    Private _type As Integer
    Private _name As String
    Private start_time As Integer
    Private end_time As Integer
    Private _duration As Integer
    Private fill_color As Color

    ''' <summary>
    ''' Exposed as String but stored as Integer, so values convert implicitly in both directions;
    ''' the constructor passes an Integer index, and toByte converts back with CInt.
    ''' </summary>
    Public Property Type As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property StartTime As Integer
        Get
            Return start_time
        End Get
        Set(value As Integer)
            start_time = value
        End Set
    End Property

    Public Property EndTime As Integer
        Get
            Return end_time
        End Get
        Set(value As Integer)
            end_time = value
        End Set
    End Property

    Public Property Duration As Integer
        Get
            Return _duration
        End Get
        Set(value As Integer)
            _duration = value
        End Set
    End Property

    Public Property FillColor As Color
        Get
            Return fill_color
        End Get
        Set(value As Color)
            fill_color = value
        End Set
    End Property

    Public Sub New(_start As Integer, _end As Integer, setName As String, setIndex As Integer)
        StartTime = _start
        EndTime = _end
        Duration = EndTime - StartTime
        Name = setName
        Type = setIndex
    End Sub

    ''' <summary>
    ''' Copy constructor; unlike the byte record, it also carries FillColor and takes Duration from
    ''' the source instead of recomputing it.
    ''' </summary>
    Public Sub New(obj As RdmEventObject)
        StartTime = obj.StartTime
        EndTime = obj.EndTime
        Duration = obj.Duration
        Name = obj.Name
        Type = obj.Type
        FillColor = obj.FillColor
    End Sub

    ''' <summary>
    ''' Reads integers in BitConverter's machine byte order with no reversal, unlike the device
    ''' record. The return value is cntIndex plus 32, e.g. 32 for cntIndex 0, which lets callers
    ''' chain reads.
    ''' </summary>
    Public Function readByte(buffer As Byte(), cntIndex As Integer) As Integer
        Dim result As Integer = cntIndex
        Dim i As Integer
        Dim tmp As Byte() = New Byte(3) {}
        For i = 0 To tmp.Length - 1
            tmp(i) = buffer(result)
            result += 1
        Next
        StartTime = BitConverter.ToInt32(tmp, 0)
        For i = 0 To tmp.Length - 1
            tmp(i) = buffer(result)
            result += 1
        Next
        EndTime = BitConverter.ToInt32(tmp, 0)
        ' Trim strips the space padding added by toByte, along with any other leading or trailing
        ' whitespace in the name.
        Name = Encoding.UTF8.GetString(buffer.ToArray, result, 20).Trim()
        result += 20
        For i = 0 To tmp.Length - 1
            tmp(i) = buffer(result)
            result += 1
        Next
        Type = BitConverter.ToInt32(tmp, 0)
        Duration = EndTime - StartTime

        Return result
    End Function

    ''' <summary>
    ''' Names longer than 20 UTF-8 bytes are cut, and shorter ones are padded with 0x20, which
    ''' readByte trims off. FillColor and Duration are not written.
    ''' </summary>
    Public Function toByte() As Byte()

        Dim tmp = New List(Of Byte)
        tmp.AddRange(BitConverter.GetBytes(StartTime))
        tmp.AddRange(BitConverter.GetBytes(EndTime))

        Dim dat = Encoding.UTF8.GetBytes(Name)
        Dim i As Integer
        For i = 0 To 19
            If i < dat.Length Then
                tmp.Add(dat(i))
            Else
                tmp.Add(&H20)
            End If
        Next

        tmp.AddRange(BitConverter.GetBytes(CInt(Type)))

        Return tmp.ToArray
    End Function

End Class
