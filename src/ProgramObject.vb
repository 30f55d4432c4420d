''' <summary>
''' Keeps a program's colour effect objects in a list, kept ordered by StartTime, plus loops that
''' refer to those effects by index. Effects are added only when their time span overlaps no
''' existing one. Adding sets fSort, and sortColorObjectList drops effects with invalid times and
''' quick-sorts the rest by start time. Adding or removing an effect shifts the loop indices so they
''' keep pointing at the same objects. Effects are held as Object, so their members are resolved at
''' run time.
''' </summary>
Public Class ProgramObject

    Public colorObjectList As List(Of Object)
    ''' <summary>
    ''' Each inner list holds indices into colorObjectList; add, remove and replace must keep these
    ''' indices in step with the list.
    ''' </summary>
    Public colorLoopList As List(Of List(Of Integer))

    ''' <summary>
    ''' Set when the list may be out of order; sortColorObjectList does nothing while it is False
    ''' and clears it after sorting.
    ''' </summary>
    Public fSort As Boolean

    Public Sub New()

        colorObjectList = New List(Of Object)
        colorLoopList = New List(Of List(Of Integer))

    End Sub

    ''' <summary>
    ''' Builds a deep copy by choosing the matching copy constructor from the effect type, so
    ''' editing the copy leaves the originals untouched.
    ''' </summary>
    Public Function copyColorObjectList() As List(Of Object)
        Dim result As New List(Of Object)
        Dim obj As Object
        obj = Nothing
        Dim i As Integer

        For i = 0 To colorObjectList.Count - 1

            Select Case getEffectType(colorObjectList(i))
                Case EFFECT_TYPE.SIMPLE
                    obj = New SimpleColorEffect(CType(colorObjectList(i), SimpleColorEffect))

                Case EFFECT_TYPE.RANDOM_FLASH
                    obj = New RandomFlashEffect(CType(colorObjectList(i), RandomFlashEffect))

                Case EFFECT_TYPE.COLOR_FLASH
                    obj = New ColorFlashEffect(CType(colorObjectList(i), ColorFlashEffect))

                Case EFFECT_TYPE.USER_SIMPLE
                    obj = New UserSimpleColorEffect(CType(colorObjectList(i), UserSimpleColorEffect))

                Case EFFECT_TYPE.RAINBOW
                    obj = New RainbowEffect(CType(colorObjectList(i), RainbowEffect))

                Case EFFECT_TYPE.CHASE
                    obj = New ChaseEffect(CType(colorObjectList(i), ChaseEffect))

                Case EFFECT_TYPE.WAVE
                    obj = New WaveEffect(CType(colorObjectList(i), WaveEffect))

                Case EFFECT_TYPE.RANDOM
                    obj = New RandomEffect(CType(colorObjectList(i), RandomEffect))

            End Select

            result.Add(obj)

        Next

        Return result

    End Function

    '追加固有の処理はない
    Public Function addColorObject(ByVal obj As Object, Optional ByVal flag As Boolean = True) As Boolean

        Dim targetIndex As Integer = -1

        Dim et As Integer = getEffectType(obj)

        ' Passing -1 means no existing index is skipped, since list indices start at 0.
        If checkColorObjectTimeIntersects(obj.StartTime, obj.EndTime, -1) = False Then
            colorObjectList.Add(obj)
            fSort = True

            '追加されたオブジェクトが単一色オブジェクトもしくはランダムフラッシュ
            '単一色が追加された場合、同じ場所の加色パターンに対して
            '自動的に背景色を設定する
            'ランダムフラッシュオブジェクト追加の場合対象なしで処理される

            sortColorObjectList()

            'ランダムフラッシュの場合対象がないためここで終了する
            If et = EFFECT_TYPE.SIMPLE Or et = EFFECT_TYPE.USER_SIMPLE Then
                ' Looks the object up again because sorting may have moved it or dropped it for
                ' invalid times.
                targetIndex = colorObjectList.IndexOf(obj)

                If colorObjectList.Count > 1 AndAlso targetIndex > 0 Then

                    'フェードアウト設定されている場合
                    If obj.FadeOutTime <> 0 Then
                        ' The new effect's fade-in colour comes from the effect just before it:
                        ' that effect's FadeOutColor if the new one has a FadeOutTime, otherwise
                        ' its BaseColor.
                        obj.FadeInColor = colorObjectList(targetIndex - 1).FadeOutColor
                    Else
                        obj.FadeInColor = colorObjectList(targetIndex - 1).BaseColor
                    End If
                End If

                For i = 0 To colorLoopList.Count - 1
                    For ii = 0 To colorLoopList(i).Count - 1
                        ' Loop entries at or after the insertion point move up by one; for
                        ' example, a loop holding {2, 5} becomes {3, 6} when the new effect lands
                        ' at index 2.
                        If colorLoopList(i)(ii) >= targetIndex Then
                            colorLoopList(i)(ii) += 1
                        End If
                    Next
                Next

            End If

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Runs the same overlap test as addColorObject but leaves the list unchanged.
    ''' </summary>
    Public Function checkAddColorObject(ByVal obj As Object) As Boolean

        Dim targetIndex As Integer = -1

        If checkColorObjectTimeIntersects(obj.StartTime, obj.EndTime, -1) = False Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Appends without the overlap test and without setting fSort, so the caller is responsible for
    ''' ordering.
    ''' </summary>
    Public Sub noCheckAddColorObject(ByVal obj As Object)
        colorObjectList.Add(obj)
    End Sub

    ''' <summary>
    ''' Same test as the single-index overload, but skips every index listed in neglectIndexs, so
    ''' several effects can be moved together.
    ''' </summary>
    Public Function checkColorObjectTimeIntersects(ByVal startTime As Integer, ByVal endTime As Integer, ByVal neglectIndexs() As Integer) As Boolean

        ' Each span is a rectangle one unit high. Touching spans do not count as overlapping: 0–10
        ' and 10–20 give no intersection because the first ends exactly where the second begins.
        Dim r1 As New Rectangle(startTime, 0, endTime - startTime, 1)
        Dim r2 As Rectangle
        Dim bAdd As Boolean
        Dim i, ii As Integer

        For i = colorObjectList.Count - 1 To 0 Step -1

            bAdd = False
            For ii = 0 To neglectIndexs.Count - 1
                If neglectIndexs(ii) = i Then
                    bAdd = True
                    Exit For

                End If
            Next

            If bAdd Then
                Continue For
            End If

            r2 = New Rectangle(colorObjectList(i).StartTime, 0, colorObjectList(i).EndTime - colorObjectList(i).StartTime, 1)

            If r1.IntersectsWith(r2) Then
                Return True
            End If

            If r1.Contains(r2) Then
                Return True
            End If

        Next

        Return False

    End Function

    Public Function checkColorObjectTimeIntersects(ByVal startTime As Integer, ByVal endTime As Integer, ByVal neglectIndex As Integer) As Boolean

        Dim r1 As New Rectangle(startTime, 0, endTime - startTime, 1)
        Dim r2 As Rectangle

        For i = colorObjectList.Count - 1 To 0 Step -1

            If i = neglectIndex Then
                Continue For
            End If

            r2 = New Rectangle(colorObjectList(i).StartTime, 0, colorObjectList(i).EndTime - colorObjectList(i).StartTime, 1)

            If r1.IntersectsWith(r2) Then
                Return True
            End If

            If r1.Contains(r2) Then
                Return True
            End If

        Next

        Return False

    End Function

    Public Sub sortColorObjectList()

        '並べ替えフラグ(fsort)がFALSEの場合処理は行わない
        If fSort = False Then
            Exit Sub
        End If

        ' Walks backwards so RemoveAt does not shift indices that have not been checked yet.
        ' Effects with a negative start or end, or a duration of zero or less, are dropped.
        For i = colorObjectList.Count - 1 To 0 Step -1
            If colorObjectList(i).StartTime < 0 Or _
                colorObjectList(i).EndTime < 0 Or _
                colorObjectList(i).Duration <= 0 Then

                colorObjectList.RemoveAt(i)

            End If
        Next

        quickSort(0, colorObjectList.Count - 1)

        fSort = False

    End Sub

    ''' <summary>
    ''' Sorts in place using the first element's StartTime as the pivot, moving smaller start times
    ''' in front of it. For start times {30, 10, 40, 20}, the pivot 30 ends at index 2, giving {20,
    ''' 10, 30, 40}, and the two sides are then sorted separately.
    ''' </summary>
    Private Sub quickSort(ByVal start As Integer, ByVal fine As Integer)

        If fine <= start Then
            Return
        End If
        Dim base As Integer = colorObjectList(start).StartTime 'pivot element
        Dim top As Integer = start
        Dim i As Integer
        For i = start + 1 To fine
            If colorObjectList(i).StartTime < base Then
                top += 1
                Swap(top, i)
            End If
        Next i
        Swap(start, top)
        quickSort(start, top - 1)
        quickSort(top + 1, fine)
    End Sub

    Private Sub Swap(ByVal f As Integer, ByVal e As Integer)
        Dim c As Object = colorObjectList(f)
        colorObjectList(f) = colorObjectList(e)
        colorObjectList(e) = c
    End Sub

    ''' <summary>
    ''' Removes the effect, removes its index from every loop and deletes loops left empty, then
    ''' lowers the higher indices. For example, removing index 2 turns a loop {2, 5} into {4}.
    ''' </summary>
    Public Sub removeColorObject(ByVal index As Integer, Optional ByVal fUpdate As Boolean = True)

        Dim i, ii, iii As Integer

        '削除するオブジェクトを参照するループを削除
        colorObjectList.RemoveAt(index)

        For i = colorLoopList.Count - 1 To 0 Step -1

            For ii = 0 To colorLoopList(i).Count - 1

                If colorLoopList(i).IndexOf(index) > -1 Then
                    colorLoopList(i).RemoveAt(colorLoopList(i).IndexOf(index))

                    '指定のループ内色パターン群が存在しない場合
                    'ループデータを削除する
                    If colorLoopList(i).Count = 0 Then
                        colorLoopList.RemoveAt(i)
                    End If

                    Exit For

                End If

            Next

        Next

        '削除されたオブジェクトよりも後ろを示すインデックジオを１ずつ下げる
        For i = colorLoopList.Count - 1 To 0 Step -1

            For ii = 0 To colorLoopList(i).Count - 1

                If colorLoopList(i)(ii) > index Then
                    colorLoopList(i)(ii) -= 1
                End If

            Next
        Next

        If colorObjectList.Count = 0 Then
            For iii = 0 To colorLoopList.Count - 1
                colorLoopList.RemoveAt(iii)
            Next

        End If

        ' Only marks the list for sorting; the sort itself happens on the next call to
        ' sortColorObjectList.
        If fUpdate = True Then
            fSort = True
        End If

    End Sub

    ''' <summary>
    ''' Moves every user single-colour effect that uses user effect baseIndex over to toIndex. Each
    ''' one is cloned with the new index and that entry's BaseColor, the originals are removed, and
    ''' the list is re-sorted.
    ''' </summary>
    Public Sub replaceSimpleUserEffect(ByVal _userEffectList As List(Of Object), ByVal baseIndex As Integer, ByVal toIndex As Integer)

        '登録されている加色オブジェクトに対して
        '該当のユーザー単一色オブジェクトを
        '指定のユーザー単一色に対して

        Dim simpleInstanceList As New List(Of Object)
        Dim i As Integer

        ' The loop bound is fixed when the loop starts, so clones appended here are not scanned
        ' again in this pass.
        For i = 0 To colorObjectList.Count - 1
            If getEffectType(colorObjectList(i)) = EFFECT_TYPE.USER_SIMPLE Then
                Dim usc As UserSimpleColorEffect = colorObjectList(i)
                If usc.UserEffectIndex = baseIndex Then
                    Dim newSimpleObj As New UserSimpleColorEffect(usc)
                    newSimpleObj.UserEffectIndex = toIndex
                    newSimpleObj.BaseColor = _userEffectList(toIndex).BaseColor
                    colorObjectList.Add(newSimpleObj)
                End If
            End If
        Next

        ' Walks backwards so that removing an item leaves the remaining indices valid.
        For i = colorObjectList.Count - 1 To 0 Step -1
            If getEffectType(colorObjectList(i)) = EFFECT_TYPE.USER_SIMPLE Then
                Dim usc As UserSimpleColorEffect = colorObjectList(i)
                If usc.UserEffectIndex = baseIndex Then
                    colorObjectList.RemoveAt(i)
                End If
            End If
        Next

        fSort = True
        sortColorObjectList()

    End Sub

End Class
