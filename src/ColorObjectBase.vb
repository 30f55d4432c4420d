''' <summary>
''' Holds the shared timing header of a colour display object (type, start and end time) along with
''' a duration and an image, and converts that header to and from bytes. toByteBase writes the type,
''' start and end in that order. readByteBase reads them back in the same order, skipping the type
''' field for data below version 3, and recomputes Duration from the two times instead of reading
''' it. The base versions of the Overridable conversion methods return Nothing or 0.
''' </summary>
Public Class ColorObjectBase

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 物件類型
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private object_type As Int16

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 起始時間
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private start_time As Integer
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 結束時間
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private end_time As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 顯示時間 (整段)
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private _duration As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 顯示內容的圖片
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private image As Bitmap

    Public Property ObjectType() As Integer
        Get
            Return object_type
        End Get
        Set(ByVal value As Integer)
            ' CShort narrows the value into the Int16 field, so a value outside -32768..32767
            ' raises an OverflowException under default checked arithmetic.
            object_type = CShort(value)
        End Set
    End Property

    Public Property StartTime() As Integer
        Get
            Return start_time
        End Get
        Set(ByVal value As Integer)
            start_time = value
        End Set
    End Property

    Public Property EndTime() As Integer
        Get
            Return end_time
        End Get
        Set(ByVal value As Integer)
            end_time = value
        End Set
    End Property

    Public Property Duration() As Integer
        Get
            Return _duration
        End Get
        Set(ByVal value As Integer)
            _duration = value
        End Set
    End Property

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 轉成byte[]
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Function toByte() As Byte()
        Return Nothing
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 轉成byte[]
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Function toByteBig(ByVal type As Integer) As Byte()
        Return Nothing
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' 由 byte[] 填入資料
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Function readByte(ByVal buffer As Byte(), ByVal indexCnt As Integer, ByVal version As Integer) As Integer
        Return 0
    End Function

    Public Function toByteBase() As Byte()
        Dim ms As New List(Of Byte)

        ' ObjectType is read through the Integer property, so the type takes 4 bytes even though
        ' it is stored as Int16. The header is therefore 12 bytes, in the machine's byte order as
        ' BitConverter produces it.
        ms.AddRange(BitConverter.GetBytes(ObjectType))
        ms.AddRange(BitConverter.GetBytes(StartTime))
        ms.AddRange(BitConverter.GetBytes(EndTime))

        Return ms.ToArray()
    End Function

    Public Function readByteBase(ByVal buffer As Byte(), ByVal cntIndex As Integer, ByVal version As Integer) As Integer
        Dim indexCnt As Integer = cntIndex
        Dim cnt4 As Byte() = New Byte(3) {}

        ' Data older than version 3 has no type field, so nothing is read for it and the type
        ' defaults to 0.
        If version >= 3 Then
            ObjectType = Common.byteToInt32(buffer, indexCnt, False)
        Else
            ObjectType = 0
        End If
        StartTime = Common.byteToInt32(buffer, indexCnt, False)
        EndTime = Common.byteToInt32(buffer, indexCnt, False)
        ' Duration is not part of the byte layout and is derived here; for example, a start of 100
        ' and an end of 350 give 250.
        Duration = EndTime - StartTime


        ' The returned position is where a caller continues reading its own fields after the
        ' header.
        Return indexCnt
    End Function

End Class
