''' <summary>
''' Keeps bytes in a fixed-size array plus a fill count: clear allocates the array and zeroes the
''' count, add writes at the count, and getValue/setValue only reach indices below the count.
''' </summary>
Public Class ByteBuffer
    Private _buffer As Byte()
    Public Property Buffer() As Byte()
        Get
            Return _buffer
        End Get
        Set(ByVal value As Byte())
            _buffer = value
            ' Assigning an array marks every element as filled, so clear must reset Count
            ' afterwards.
            Me._count = value.Length
        End Set
    End Property
    Private _count As Integer
    Public Property Count() As Integer
        Get
            Return _count
        End Get
        Set(ByVal value As Integer)
            _count = value
        End Set
    End Property
    Public Sub New(Optional ByVal size As Integer = 0)
        clear(size)
    End Sub
    Public Sub clear(Optional ByVal size As Integer = 0)
        ' The size is an upper bound, so size 0 gives one slot and size 4 gives five.
        Dim buff(size) As Byte
        Me.Buffer = buff
        Me.Count = 0
    End Sub

    ''' <summary>
    ''' The array is never grown, so add fits at most Buffer.Length bytes.
    ''' </summary>
    Public Sub add(ByVal b As Byte)
        _buffer(Me.Count) = b
        Me.Count += 1
    End Sub

    Public Sub setValue(ByVal b As Byte, ByVal index As Integer)
        ' Any index not below Count, negative included, is silently skipped.
        Try
            If index >= Me.Count Then
                Throw New System.ApplicationException("指定インデクスがサイズを超えています。")
            End If
            Me.Buffer(index) = b
        Catch ex As Exception

        End Try
    End Sub

    Public Function getValue(ByVal index As Integer) As Integer
        ' Misses return 0, indistinguishable from a stored zero.
        Try
            If index >= Me.Count Then
                Throw New System.ApplicationException("指定インデクスがサイズを超えています。")
            End If
            Return Me.Buffer(index)
        Catch ex As Exception

        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns the backing array itself, including unused slots past Count.
    ''' </summary>
    Public Function toArray() As Byte()
        Return Me.Buffer
    End Function
End Class
