''' <summary>
''' Holds an ordered cycle of colours for a timed object and expands it into one SimpleColorEffect
''' step per colour, each step fading in from the colour before it. Three parallel lists carry, for
''' each colour, the colour itself, a per-colour byte value and a user-colour link, where -1 means
''' no link; addNewColor, setColorNum and readByte grow or shrink all three together.
''' updateDataEffect must run after the timing or the tables change, because indexAtColorObject,
''' setTopEffectFadeParam and getLastEffectColor read only the generated steps. readByte and toByte
''' move the tables to and from a byte buffer, and the user-colour methods refresh or relink entries
''' against an external colour list.
''' </summary>
Public Class RainbowEffect
    Inherits LedColorPlayer.ColorObjectBase

    Private base_color As Color
    ''' <summary>
    ''' Entry i here, in another_table and in userColor_flags describes the same colour step.
    ''' </summary>
    Private color_table As New List(Of Color)
    Private another_table As New List(Of Integer)
    ''' <summary>
    ''' A value of -1 means the colour is set directly; any other value is a position in the list
    ''' passed to updateUserColor and removeUserColor.
    ''' </summary>
    Private userColor_flags As New List(Of Integer)
    ''' <summary>
    ''' Generated steps, replaced as a whole by updateDataEffect and empty until it first runs.
    ''' </summary>
    Private data_effect As New List(Of SimpleColorEffect)

    Public Property BaseColor As Color
        Get
            Return base_color
        End Get
        Set(value As Color)
            base_color = value
        End Set
    End Property

    ''' <summary>
    ''' Reads always give 0 and writes are discarded; the per-colour values live in AnotherTable.
    ''' </summary>
    Public Property Another As Integer
    Get
        Return 0
    End Get
    Set(value As Integer)
    End Set
    End Property

    Public Property DataEffect As List(Of SimpleColorEffect)
    Get
        Return data_effect
    End Get
    Set(value As List(Of SimpleColorEffect))
        data_effect = value
    End Set
    End Property

    ''' <summary>
    ''' Reads always give 0 and assigned values are discarded.
    ''' </summary>
    Public Property FadeInTime As Integer
        Get
            Return 0
        End Get
        Set(value As Integer)
        End Set
    End Property


    Public Property ColorTable As List(Of Color)
        Get
            Return color_table
        End Get
        Set(value As List(Of Color))
            color_table = value
        End Set
    End Property
    Public Property AnotherTable As List(Of Integer)
        Get
            Return another_table
        End Get
        Set(value As List(Of Integer))
            another_table = value
        End Set
    End Property
    Public Property UserColorFlags As List(Of Integer)
        Get
            Return userColor_flags
        End Get
        Set(value As List(Of Integer))
            userColor_flags = value
        End Set
    End Property

    ''' <summary>
    ''' Starts with one black entry that has value 0 and no user link, so a new object has a
    ''' non-empty table.
    ''' </summary>
    Sub New()
        Me.ObjectType = 5
        Me.BaseColor = Color.White
        Me.clearColorTable()
        Me.addNewColor(Color.Black, 0)
    End Sub

    Sub New(ByVal _start As Integer, ByVal _end As Integer)
        MyClass.New()
        Me.ObjectType = 5
        Me.StartTime = _start
        Me.EndTime = _end
        ' Duration is derived from the two times, so start 100 and end 160 give 60.
        Me.Duration = Me.EndTime - Me.StartTime
    End Sub

    Sub New(ByVal baseObj As ColorObjectBase)
        MyClass.New()
        Me.ObjectType = baseObj.ObjectType
        Me.StartTime = baseObj.StartTime
        Me.EndTime = baseObj.EndTime
        Me.Duration = baseObj.Duration
    End Sub

    ''' <summary>
    ''' Copies the timing and all three tables but not DataEffect, so updateDataEffect must run
    ''' before the steps are used.
    ''' </summary>
    Sub New(ByVal obj As RainbowEffect)
        MyClass.New()
        Me.ObjectType = 5
        Me.StartTime = obj.StartTime
        Me.EndTime = obj.EndTime
        Me.Duration = obj.Duration
        ' Clear drops the default black entry that MyClass.New added before copying.
        Me.ColorTable.Clear()
        For i As Integer = 0 To obj.ColorTable.Count - 1
            ' Rebuilt from R, G and B only, so the copy is fully opaque even if the source colour
            ' had alpha.
            Me.ColorTable.Add(Color.FromArgb(obj.ColorTable(i).R, _
                obj.ColorTable(i).G, _
                obj.ColorTable(i).B))
        Next

        Me.AnotherTable.Clear()
        For i As Integer = 0 To obj.AnotherTable.Count - 1
            Me.AnotherTable.Add(obj.AnotherTable(i))
        Next

        Me.UserColorFlags.Clear()
        For i As Integer = 0 To obj.UserColorFlags.Count - 1
            Me.UserColorFlags.Add(obj.UserColorFlags(i))
        Next

    End Sub

    Public Sub clearColorTable()
        Me.ColorTable.Clear()
        Me.UserColorFlags.Clear()
    End Sub

    ''' <summary>
    ''' An index outside the table is ignored without error, and the user-colour link at that index
    ''' is left as it was.
    ''' </summary>
    Public Sub changeColorTable(ByVal index As Integer, ByVal col As Color, ByVal another As Integer)
        If index >= 0 AndAlso index < Me.ColorTable.Count Then
            Me.ColorTable(index) = col
            Me.AnotherTable(index) = another
        End If
    End Sub

    Public Sub addNewColor(ByVal col As Color, ByVal another As Integer, Optional ByVal userColorId As Integer = -1)
        Me.ColorTable.Add(col)
        Me.AnotherTable.Add(another)
        Me.UserColorFlags.Add(userColorId)
    End Sub

    ''' <summary>
    ''' Appends black entries or removes entries from the end, keeping all three lists the same
    ''' length; 3 colours with num 5 append two, and num equal to the count changes nothing.
    ''' </summary>
    Public Sub setColorNum(ByVal num As Integer)
        Dim i As Integer
        Dim loops As Integer
        If num > Me.ColorTable.Count Then
            loops = num - Me.ColorTable.Count
            For i = 0 To loops - 1
                Me.addNewColor(Color.Black, 0)
            Next
        Else
            loops = Me.ColorTable.Count - num
            For i = 0 To loops - 1
                Me.ColorTable.RemoveAt(Me.ColorTable.Count - 1)
                Me.AnotherTable.RemoveAt(Me.AnotherTable.Count - 1)
                Me.UserColorFlags.RemoveAt(Me.UserColorFlags.Count - 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Every step except the last gets frame frames, and the last takes what is left, so the steps
    ''' end at StartTime + Duration. Each step fades in over its whole length. With an empty colour
    ''' table the division gives a non-finite Double and CInt throws OverflowException.
    ''' </summary>
    Public Sub updateDataEffect(simulateMag As Double)
        Dim i As Integer
        Dim frame As Integer
        Dim modFrame As Integer
        Dim totallen As Integer
        Dim itr As SimpleColorEffect
        Dim addtime As Integer

        'determine each effect times
        totallen = Me.Duration
        ' CInt rounds, so the last step takes the remainder. For a duration of 10 and 3 colours,
        ' the steps are 3, 3 and 4. For 11 and 3, they are 4, 4 and 3. Where rounding up would leave
        ' the last step below zero (11 and 7), the steps are cut down instead.
        frame = CInt(totallen / Me.ColorTable.Count)
        ' Integer division rounds down, so the first n-1 steps fit inside the duration and the
        ' last step's length stays non-negative.
        If frame * (Me.ColorTable.Count - 1) > totallen Then frame = totallen \ Me.ColorTable.Count
        modFrame = totallen Mod Me.ColorTable.Count
        addtime = 0

        Me.DataEffect.Clear()
        For i = 0 To Me.ColorTable.Count - 1
            itr = New SimpleColorEffect
            itr.StartTime = Me.StartTime + i * frame
            ' addtime sums the earlier steps, so the last duration is the exact remainder.
            itr.Duration = If(i = Me.ColorTable.Count - 1, totallen - addtime, frame)
            itr.EndTime = itr.StartTime + itr.Duration
            itr.BaseColor = Me.ColorTable(i)
            itr.Another = Me.AnotherTable(i)

            If i = 0 Then
                itr.FadeInTime = itr.Duration
                ' Wraps to the last colour: with red, green and blue, the red step fades in from
                ' blue.
                itr.FadeInColor = Me.ColorTable(Me.ColorTable.Count - 1)
            ElseIf i > 0 Then
                itr.FadeInTime = itr.Duration
                itr.FadeInColor = Me.ColorTable(i - 1)
            End If

            addtime += itr.Duration
            Me.DataEffect.Add(itr)
        Next
    End Sub

    Public Function indexAtColorObject(ByVal index As Integer) As Object
        For i As Integer = 0 To Me.DataEffect.Count - 1
            ' Because both rectangles are one unit high, the test becomes StartTime <= index <
            ' StartTime + Duration. A step starting at 100 with duration 3 matches 100 to 102, a
            ' zero-length step matches nothing, and the first match wins.
            Dim rect = New System.Drawing.Rectangle(Me.DataEffect(i).StartTime, 0, Me.DataEffect(i).Duration, 1)
            If rect.Contains(New System.Drawing.Rectangle(index, 0, 1, 1)) Then
                Return Me.DataEffect(i)
            End If
        Next
        ' Nothing is returned when index falls before the first step or at or after the end, or
        ' when DataEffect is empty.
        Return Nothing
    End Function
    Public Function objectIndexOf(ByVal obj As Object) As Integer
        ' Returns -1 when obj is not one of the generated steps.
        Return Me.DataEffect.IndexOf(obj)
    End Function

    ''' <summary>
    ''' Replaces the wrap-around fade source that updateDataEffect gave step 0, and does nothing
    ''' when no steps exist.
    ''' </summary>
    Public Sub setTopEffectFadeParam(ByVal col As Color)
        If Me.DataEffect.Count > 0 Then
            Me.DataEffect(0).FadeInColor = col
            Me.DataEffect(0).FadeInTime = Me.DataEffect(0).Duration
        End If
    End Sub
    Public Function getLastEffectColor() As Color
        If Me.DataEffect.Count > 0 Then
            Return Me.DataEffect(Me.DataEffect.Count - 1).BaseColor
        End If
        ' Black is returned when no steps have been generated.
        Return Color.Black
    End Function

    ''' <summary>
    ''' Reads the colour tables starting at cntIndex. The layout is an Int32 count, then count RGB
    ''' triples, then from version 14 one byte per colour, then from version 11 one Int32 user link
    ''' per colour. Older versions fill the missing lists with 0 and -1.
    ''' </summary>
    Public Overrides Function readByte(ByVal buffer As Byte(), ByVal cntIndex As Integer, version As Integer) As Integer
        Dim index As Integer = cntIndex
        Dim i As Integer
        Dim num As Integer = 0

        'color num
        num = System.BitConverter.ToInt32(buffer, index)
        index += 4
        Dim bytesPerColor As Integer = 3
        If version >= 14 Then bytesPerColor += 1
        If version >= 11 Then bytesPerColor += 4
        ' The whole block is checked to fit before any state changes, and CLng keeps the product
        ' from overflowing; version 14 with 2 colours needs 2 × 8 = 16 bytes after the count.
        If num < 0 OrElse CLng(num) * bytesPerColor > CLng(buffer.Length) - index Then
            Throw New System.ArgumentOutOfRangeException("buffer")
        End If
        Me.clearColorTable()
        For i = 0 To num - 1
            Me.ColorTable.Add(Color.FromArgb(buffer(index), buffer(index + 1), buffer(index + 2)))
            index += 3
        Next

        'another 
        Me.AnotherTable.Clear()
        ' The Clear just above is needed because clearColorTable leaves AnotherTable untouched.
        If version >= 14 Then
            For i = 0 To num - 1
                Me.AnotherTable.Add(buffer(index))
                index += 1
            Next
        Else
            For i = 0 To num - 1
                Me.AnotherTable.Add(0)
            Next
        End If

        'user color
        If version >= 11 Then
            For i = 0 To num - 1
                Me.UserColorFlags.Add(System.BitConverter.ToInt32(buffer, index))
                index += 4
            Next
        Else
            For i = 0 To num - 1
                Me.UserColorFlags.Add(-1)
            Next
        End If

        'init effect
        updateDataEffect(1)

        ' Points just past the last field read, and by now DataEffect has been rebuilt from the
        ' loaded tables.
        Return index
    End Function

    ''' <summary>
    ''' Writes the base fields first, then always the newest layout that readByte accepts: count,
    ''' RGB bytes, one byte per value and one Int32 per link. The side lists have no counts of their
    ''' own, so each needs ColorTable.Count entries to read back.
    ''' </summary>
    Public Overrides Function toByte() As Byte()
        Dim retBuf As List(Of Byte) = New List(Of Byte)
        Dim i As Integer

        retBuf.AddRange(toByteBase())
        'add color num
        retBuf.AddRange(System.BitConverter.GetBytes(Me.ColorTable.Count))
        'add colors
        For i = 0 To Me.ColorTable.Count - 1
            retBuf.Add(Me.ColorTable(i).R)
            retBuf.Add(Me.ColorTable(i).G)
            retBuf.Add(Me.ColorTable(i).B)
        Next

        For i = 0 To Me.AnotherTable.Count - 1
            ' CByte throws OverflowException for values outside 0 to 255.
            retBuf.Add(CByte(Me.AnotherTable(i)))
        Next

        'add userflags
        For i = 0 To Me.UserColorFlags.Count - 1
            retBuf.AddRange(System.BitConverter.GetBytes(Me.UserColorFlags(i)))
        Next

        Return retBuf.ToArray
    End Function

    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        Return Nothing
    End Function

    Public Function getDataEffectLength() As Integer
        Return Me.DataEffect.Count
    End Function

    '///////////////////////////////////////////////////////////////
    '///  user color
    '///////////////////////////////////////////////////////////////
    Public Sub updateUserColor(ByVal list As List(Of Object))
        ' Copies BaseColor and Another from list for each linked entry and leaves -1 entries
        ' alone; those members are reached late-bound, and a link past the end of list throws.
        Dim i As Integer
        For i = 0 To Me.UserColorFlags.Count - 1
            If Me.UserColorFlags(i) <> -1 Then
                Me.ColorTable(i) = list(Me.UserColorFlags(i)).BaseColor
                Me.AnotherTable(i) = CInt(list(Me.UserColorFlags(i)).Another)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlinks entries that pointed at index and shifts higher links down by one, refreshing their
    ''' colour from list at the new position. Returns triples of position, old link and new link;
    ''' links -1, 2, 4 with index 2 give 1, 2, -1 and 2, 4, 3.
    ''' </summary>
    Public Function removeUserColor(ByVal index As Integer, ByVal list As List(Of Object)) As List(Of Integer)
        Dim ret As New List(Of Integer)
        Dim i As Integer
        For i = 0 To Me.UserColorFlags.Count - 1
            If Me.UserColorFlags(i) = index Then
                ret.Add(i)
                ret.Add(Me.UserColorFlags(i))
                ret.Add(-1)
                Me.UserColorFlags(i) = -1
            ElseIf Me.UserColorFlags(i) > index Then
                ret.Add(i)
                ret.Add(Me.UserColorFlags(i))
                ret.Add(Me.UserColorFlags(i) - 1)
                Me.UserColorFlags(i) -= 1

                Me.ColorTable(i) = list(Me.UserColorFlags(i)).BaseColor
                Me.AnotherTable(i) = CInt(list(Me.UserColorFlags(i)).Another)
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' num is the number of triples to undo, for example the Count of a removeUserColor result
    ''' divided by 3. Only links are restored; colours stay as they are until updateUserColor runs.
    ''' </summary>
    Public Sub unRemoveUserColor(ByVal num As Integer, ByVal list As List(Of Integer))
        Dim i As Integer
        Dim index As Integer = 0
        For i = 0 To num - 1
            ' list(index) is the position and list(index + 1) the old link, and the stride of 3
            ' skips the new link at index + 2.
            Me.UserColorFlags(list(index)) = list(index + 1)
            index += 3
        Next
    End Sub
End Class
