' Describes a color flash effect on the timeline: a base color, an "another" value, a time rate
' and an optional index into a user color list. readByte and toByte must use the same field order.
' toByteBig writes a separate big-endian layout. updateUserColor, removeUserColor and
' unRemoveUserColor keep the user-color index in step with that list, where -1 means no linked
' user color.
Imports System.Drawing

Public Class ColorFlashEffect
    Inherits ColorObjectBase

    Public Property BaseColor() As Color
        Get
            Return base_color
        End Get
        Set(ByVal value As Color)
            base_color = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as one byte by toByte and readByte, so only 0-255 survives a round trip, and CByte
    ''' throws for larger values.
    ''' </summary>
    Public Property Another() As Integer
        Get
            Return another_num
        End Get
        Set(ByVal value As Integer)
            another_num = value
        End Set
    End Property

    ''' <summary>
    ''' Index into the user color list, or -1 when the effect uses its own color.
    ''' </summary>
    Public Property UserColorFlag() As Integer
        Get
            Return usercolor_flag
        End Get
        Set(ByVal value As Integer)
            usercolor_flag = value
        End Set
    End Property

    Public Property FadeInTime() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
            '渡されても値は0
        End Set
    End Property

    Public Property TimeRate() As Integer
        Get
            Return time_rate
        End Get
        Set(ByVal value As Integer)
            time_rate = value
        End Set
    End Property

    Private base_color As Color
    Private another_num As Integer
    Private usercolor_flag As Integer
    Private time_rate As Integer

    '追加ここから
    Public Sub New()
        ' White with no linked user color is the default that the other constructors build on.
        Me.ObjectType = 2
        Me.BaseColor = Color.White
        Me.UserColorFlag = -1
    End Sub
    Public Sub New(ByVal _start As Integer, ByVal _end As Integer)

        Me.New()

        Me.ObjectType = 2
        Me.StartTime = _start
        Me.EndTime = _end
        Me.Duration = Me.EndTime - Me.StartTime

        Me.UserColorFlag = -1
    End Sub

    ''' <summary>
    ''' Copies the source's ObjectType and timing only; the color fields keep the defaults from
    ''' New().
    ''' </summary>
    Public Sub New(ByVal baseObj As ColorObjectBase)
        Me.New()
        Me.ObjectType = baseObj.ObjectType
        Me.StartTime = baseObj.StartTime
        Me.EndTime = baseObj.EndTime
        Me.Duration = baseObj.Duration
    End Sub
    Public Sub New(ByVal obj As ColorFlashEffect)
        Me.New()

        Me.ObjectType = 2
        Me.StartTime = obj.StartTime
        Me.EndTime = obj.EndTime
        Me.Duration = obj.Duration
        Me.BaseColor = obj.BaseColor
        Me.UserColorFlag = obj.UserColorFlag
        Me.TimeRate = obj.TimeRate
        Me.Another = obj.Another
    End Sub
    '--ここまで

    Public Overrides Function readByte(ByVal buffer() As Byte, ByVal cntIndex As Integer, ByVal version As Integer) As Integer
        ' cntIndex points at the RGB bytes, and the returned offset is just past this record. For
        ' example, version 11 reads 3+1+4+4 = 12 bytes, version 4 reads 8, and older versions read
        ' 4.
        Dim cnt As Integer = cntIndex
        Dim tempArray(3) As Byte

        BaseColor = Color.FromArgb(buffer(cnt), buffer(cnt + 1), buffer(cnt + 2))
        cnt += 3

        Me.Another = buffer(cnt)
        cnt += 1

        If version >= 4 Then
            For i As Integer = 0 To tempArray.Length - 1
                tempArray(i) = buffer(cnt)
                cnt += 1
            Next
            TimeRate = BitConverter.ToInt32(tempArray, 0)
        Else
            TimeRate = 0
        End If

        If version >= 11 Then
            UserColorFlag = BitConverter.ToInt32(buffer, cnt)
            cnt += 4
        Else
            UserColorFlag = -1
        End If

        Return cnt

    End Function

    ''' <summary>
    ''' Writes in the latest-version order that readByte expects: base fields, RGB, the Another
    ''' byte, then TimeRate and UserColorFlag as 4-byte integers.
    ''' </summary>
    Public Overrides Function toByte() As Byte()
        Dim data As List(Of Byte) = New List(Of Byte)

        data.AddRange(toByteBase())

        data.Add(BaseColor.R)
        data.Add(BaseColor.G)
        data.Add(BaseColor.B)
        data.Add(CByte(Another))

        data.AddRange(BitConverter.GetBytes(TimeRate))

        data.AddRange(BitConverter.GetBytes(Me.UserColorFlag()))

        Return data.ToArray
    End Function

    ''' <summary>
    ''' Reversing BitConverter's host-order bytes gives big-endian on little-endian machines. The
    ''' color bytes come from Common.putColorData, and the user color index is not written.
    ''' </summary>
    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        Dim data As List(Of Byte) = New List(Of Byte)

        data.AddRange(BitConverter.GetBytes(Me.StartTime()).Reverse())
        data.AddRange(BitConverter.GetBytes(Me.EndTime()).Reverse())

        data.AddRange(BitConverter.GetBytes(Me.TimeRate()).Reverse())

        data.AddRange(Common.putColorData(type, Me.BaseColor(), Me.Another()))

        Return data.ToArray
    End Function

    '★追加
    Public Sub updateUserColor(ByVal list As List(Of Object))
        If Me.UserColorFlag <> -1 Then
            Me.BaseColor = list.Item(Me.UserColorFlag).BaseColor
            Me.Another = list.Item(Me.UserColorFlag).Another
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty list when this effect is unaffected, otherwise {0, old index, new index}.
    ''' For example, removing index 2 with UserColorFlag 5 yields {0,5,4}, and with flag 2 it yields
    ''' {0,2,-1}.
    ''' </summary>
    Public Function removeUserColor(ByVal index As Integer, ByVal list As List(Of Object)) As List(Of Integer)
        Dim retList As New List(Of Integer)

        If Me.UserColorFlag = index Then
            retList.Add(0)
            retList.Add(Me.UserColorFlag)
            retList.Add(-1)
            Me.UserColorFlag = -1
        ElseIf Me.UserColorFlag > index Then
            retList.Add(0)
            retList.Add(Me.UserColorFlag)
            retList.Add(Me.UserColorFlag - 1)

            Me.UserColorFlag -= 1
            ' Only BaseColor is refreshed from the shifted entry; Another keeps its value.
            Me.BaseColor = list.Item(Me.UserColorFlag).BaseColor
        End If

        Return retList
    End Function

    Public Sub unRemoveUserColor(ByVal num As Integer, ByVal list As List(Of Integer))
        ' Restores the index from before the removal, read from slot 1 of the list that
        ' removeUserColor returned.
        Me.UserColorFlag = list.Item(1)
    End Sub
End Class
