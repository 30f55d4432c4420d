' Looks up timeline objects in colorObjectList by time position. Most searches walk the list in
' index order and return the first match, or else Nothing or -1. getContaintsViewObject searches
' only the entries named in viewObjectIndexList, using times offset from the current cycle start.
' getIntersectObject scans from a given index toward the end or the start, depending on the move
' direction. clearRangeSelectInfo resets the shared range-selection state.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    Public Function getContaintsViewObject(ByVal index As Integer)
        Dim con As Integer
        Dim starttime As Integer = getCircleStartTime()
        Dim endtime As Integer = starttime + circleTime
        ' con is an absolute time. For example, a cycle start of 1000 and index 25 give 1025,
        ' which is tested against the half-open span [StartTime, EndTime).
        con = getCircleStartTime() + index
        For i As Integer = 0 To viewObjectIndexList.Count - 1
            Dim k As Object = colorObjectList(viewObjectIndexList(i))
            ' viewObjectTypeList is read at the same position i as viewObjectIndexList, and only
            ' entries of type 0 can match.
            If viewObjectTypeList(i) = 0 AndAlso (con >= k.StartTime And con < k.EndTime) Then
                Return colorObjectList(viewObjectIndexList(i))
            End If
            k = Nothing
        Next
        Return Nothing
    End Function

    '以起始时间+音乐时长作为最长的时间查找。。。
    Private Function getFasterNearObjectIndex(ByVal time As Integer) As Integer
        ' An object is picked only if it starts less than the timeline length before time. If none
        ' does, -1 is returned.
        Dim mumin As Integer = main.timeline_len
        Dim res As Integer = -1
        For i As Integer = 0 To colorObjectList.Count - 1
            If colorObjectList(i).StartTime < time Then
                If time - colorObjectList(i).StartTime < mumin Then
                    mumin = time - colorObjectList(i).StartTime
                    res = i
                End If
            Else
                ' Stops at the first object starting at or after time, which relies on the list
                ' being ordered by StartTime.
                Exit For
            End If
        Next
        Return res
    End Function

    Public Function indexAtColorObject(ByVal timelineIndex As Integer)
        For i As Integer = 0 To colorObjectList.Count - 1
            ' Height-1 rectangles make this a one-dimensional span check. An object with start 5
            ' and duration 5 matches indexes 5 to 9, but not 10.
            Dim k As New Rectangle(colorObjectList(i).StartTime, 0, colorObjectList(i).Duration, 1)
            Dim ts As New Rectangle(timelineIndex, 0, 1, 1)
            If k.Contains(ts) Then
                Return colorObjectList(i)
            End If
        Next
        Return Nothing
    End Function

    Public Sub clearRangeSelectInfo()
        rangeStart = -1
        rangeEnd = -1
        rangeObjectList.Clear()
    End Sub

    Public Function findStartTime(ByVal startTime As Integer) As Integer
        For i As Integer = 0 To colorObjectList.Count - 1
            Dim k As Object = colorObjectList(i)
            If k.StartTime = startTime Then
                Return i
            End If
            k = Nothing
        Next
        Return -1
    End Function

    Public Function getIntersectObject(ByVal id As Integer, ByVal moveNum As Double)
        Dim itl As New Rectangle(colorObjectList(id).StartTime, 0, colorObjectList(id).Duration, 1)
        Dim kk As Rectangle
        ' A moveNum of zero scans forward, the same as a positive move.
        Dim k As Integer = If(moveNum >= 0, 1, -1)
        Dim end_id As Integer = If(moveNum >= 0, colorObjectList.Count - 1, 0)
        For i As Integer = id To end_id Step k
            If i = id Then Continue For
            kk = New Rectangle(colorObjectList(i).StartTime, 0, colorObjectList(i).Duration, 1)
            ' Spans that only touch do not intersect. With start 0 and duration 5, an object
            ' starting at 5 is not returned.
            If itl.IntersectsWith(kk) Then
                Return colorObjectList(i)
            ElseIf itl.Contains(kk) Then
                Return colorObjectList(i)
            End If
        Next
        Return Nothing
    End Function

End Class
