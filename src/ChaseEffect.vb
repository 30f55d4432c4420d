''' <summary>
''' Holds a chase: an ordered table of colors, each with a parallel Another value and a user-color
''' link, stepped across segments of fixtures with a fade between steps. readByte and toByte move
''' the table through a record in BitConverter's host byte order. toByteBig and
''' createChaseEffectPlayData build reversed, big-endian data for a fixture group. For preview,
''' createChaseEffectPlayData sizes the per-segment lists through setGroupFixtureNum, and
''' createChaseSimulateFixtureColorData then precomputes one frame per Duration unit.
''' updateSimulateIndex must run for a time before getFixtureColor or getFixtureAnother read a
''' segment's frame for it.
''' </summary>
Public Class ChaseEffect
    Inherits ColorObjectBase

    ''' <summary>
    ''' Read here only by toByteBig; the copy constructor does not copy it, so a copy keeps White
    ''' from New().
    ''' </summary>
    Private base_color As Color
    Private fade_time As Integer
    Private dir_info As Integer
    Private fixture_width As Integer
    Private color_complement As Integer
    Private color_table As New List(Of Color)
    Private another_table As New List(Of Integer)
    Private usercolor_flags As New List(Of Integer)
    Private data_effect As New List(Of SimpleColorEffect)
    ''' <summary>
    ''' Set by createChaseEffectPlayData; toByteBig writes it plus one.
    ''' </summary>
    Private chase_effect_id As Integer

    ''' <summary>
    ''' Big-endian play header followed by one palette entry per color; createChaseEffectPlayData
    ''' clears and rebuilds it.
    ''' </summary>
    Public chaseEffectData As New List(Of Byte)
    ''' <summary>
    ''' Looping frame track shared by all segments, one entry per Duration unit; its step 0 fades in
    ''' from the last color, so the end of the track joins its start.
    ''' </summary>
    Public chaseSimulateFixtureColorData As New List(Of Color)
    Public chaseSimulateFixtureColorAnotherData As New List(Of Integer)
    ''' <summary>
    ''' One first-run track per segment: its first entry is the segment's prior color, and the track
    ''' then fades into the table.
    ''' </summary>
    Public chaseFirstSimulateFixtureColorData As New List(Of List(Of Color))
    Public chaseFirstSimulateFixtureColorAnotherData As New List(Of List(Of Integer))
    ''' <summary>
    ''' Per segment, set to True when updateSimulateIndex finds the segment in state 1 at the start
    ''' of a call.
    ''' </summary>
    Public chaseFirstRunFlagList As New List(Of Boolean)
    ''' <summary>
    ''' Step count after any midpoint insertion.
    ''' </summary>
    Public chaseSimulateMaxStep As Integer
    ''' <summary>
    ''' Duration units given to each step, rounded from Duration divided by the step count.
    ''' </summary>
    Public chaseSimulateRate As Integer
    ''' <summary>
    ''' Fade length used in simulation; it is halved when midpoints are inserted and raised to at
    ''' least 1.
    ''' </summary>
    Public chaseSimulateFade As Integer
    Public chaseSimulateTimeIndex As Integer
    Public chaseSimulateFixtureNum As Integer
    ''' <summary>
    ''' Per segment, the frame index chosen by updateSimulateIndex.
    ''' </summary>
    Public chaseSimulateFixtureRefIndexList As New List(Of Integer)
    Public chaseSimulateGroupId As Integer
    ''' <summary>
    ''' Per segment: 0 waits and shows the first frame of its first-run track, 1 plays the first-run
    ''' track, 2 plays the looping track.
    ''' </summary>
    Public chaseSimulateStateList As New List(Of Integer)
    ''' <summary>
    ''' Fade expressed as a percentage of one color's share of Duration; updateChaseFadePer and
    ''' updateFadeTime convert between it and FadeTime.
    ''' </summary>
    Public chaseFadePer As Double

    Public Property BaseColor() As Color
        Get
            Return base_color
        End Get
        Set(ByVal value As Color)
            base_color = value
        End Set
    End Property

    Public Property Another() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Property FadeTime() As Integer
        Get
            Return fade_time
        End Get
        Set(ByVal value As Integer)
            fade_time = value
        End Set
    End Property

    ''' <summary>
    ''' Shares fade_time with FadeTime, so setting either changes both.
    ''' </summary>
    Public Property FadeInTime() As Integer
        Get
            Return fade_time
        End Get
        Set(ByVal value As Integer)
            fade_time = value
        End Set
    End Property

    ''' <summary>
    ''' In updateSimulateIndex, 0 walks the segments forward and any other value walks them from the
    ''' last segment back.
    ''' </summary>
    Public Property DirInfo() As Integer
        Get
            Return dir_info
        End Get
        Set(ByVal value As Integer)
            dir_info = value
        End Set
    End Property

    ''' <summary>
    ''' Number of adjacent fixtures that form one segment; it must be at least 1, because
    ''' setGroupFixtureNum, getFixtureColor and getFixtureAnother divide by it.
    ''' </summary>
    Public Property FixtureWidth() As Integer
        Get
            Return fixture_width
        End Get
        Set(ByVal value As Integer)
            fixture_width = value
        End Set
    End Property

    ''' <summary>
    ''' Midpoint colors are inserted in simulation only when this is 1.
    ''' </summary>
    Public Property ColorComplement() As Integer
        Get
            Return color_complement
        End Get
        Set(ByVal value As Integer)
            color_complement = value
        End Set
    End Property

    Public Property DataEffect() As List(Of SimpleColorEffect)
        Get
            Return data_effect
        End Get
        Set(ByVal value As List(Of SimpleColorEffect))
            data_effect = value
        End Set
    End Property

    Public Property ColorTable() As List(Of Color)
        Get
            Return color_table
        End Get
        Set(ByVal value As List(Of Color))
            color_table = value
        End Set
    End Property

    Public Property AnotherTable() As List(Of Integer)
        Get
            Return another_table
        End Get
        Set(ByVal value As List(Of Integer))
            another_table = value
        End Set
    End Property

    Public Property UserColorFlags() As List(Of Integer)
        Get
            Return usercolor_flags
        End Get
        Set(ByVal value As List(Of Integer))
            usercolor_flags = value
        End Set
    End Property

    Public Property ChaseEffectId() As Integer
        Get
            Return chase_effect_id
        End Get
        Set(ByVal value As Integer)
            chase_effect_id = value
        End Set
    End Property

    ''' <summary>
    ''' Starts the table with one Black entry that has no user link, so every constructor calling
    ''' Me.New() begins with a count of 1.
    ''' </summary>
    Public Sub New()
        ObjectType = 6
        BaseColor = Color.White
        clearColorTable()
        addNewColor(Color.Black, 0, -1)
        FixtureWidth = 1
        ColorComplement = 1

    End Sub

    Public Sub New(ByVal _start As Integer, ByVal _end As Integer)
        Me.New()
        ObjectType = 6
        StartTime = _start
        EndTime = _end
        Duration = EndTime - StartTime
        ' The table holds only the default entry here, so FadeTime equals Duration; e.g. start
        ' 1000 and end 3000 give Duration 2000 and FadeTime 2000, and chaseFadePer becomes 2000 /
        ' (2000 / 1) * 100 = 100.
        FadeTime = Duration / ColorTable.Count

        updateChaseFadePer()
    End Sub

    ''' <summary>
    ''' Copies only timing and ObjectType; the table keeps the single Black entry from New(), and
    ''' chaseFadePer is left unset.
    ''' </summary>
    Public Sub New(ByVal baseObj As ColorObjectBase)
        Me.New()
        ObjectType = baseObj.ObjectType
        StartTime = baseObj.StartTime
        EndTime = baseObj.EndTime
        Duration = baseObj.Duration
    End Sub

    ''' <summary>
    ''' Copies settings and all three tables, but not BaseColor or any simulation list, which keep
    ''' the defaults from New() until createChaseEffectPlayData runs.
    ''' </summary>
    Public Sub New(ByVal obj As ChaseEffect)
        Me.New()

        ObjectType = 6
        StartTime = obj.StartTime
        EndTime = obj.EndTime
        Duration = obj.Duration
        FadeTime = obj.FadeTime
        FixtureWidth = obj.FixtureWidth
        DirInfo = obj.DirInfo
        ColorComplement = obj.ColorComplement
        ChaseEffectId = obj.ChaseEffectId
        chaseFadePer = obj.chaseFadePer
        ColorTable.Clear()
        For i As Integer = 0 To obj.ColorTable.Count - 1
            ' Rebuilding through FromArgb stores unnamed colors with the same ARGB values, so a
            ' named color such as Color.Red will not compare equal by Equals.
            ColorTable.Add(Color.FromArgb(obj.ColorTable(i).A, obj.ColorTable(i).R, obj.ColorTable(i).G, obj.ColorTable(i).B))
        Next

        AnotherTable.Clear()
        For i As Integer = 0 To obj.AnotherTable.Count - 1
            AnotherTable.Add(obj.AnotherTable(i))
        Next

        UserColorFlags.Clear()
        For i As Integer = 0 To obj.UserColorFlags.Count - 1
            UserColorFlags.Add(obj.UserColorFlags(i))
        Next
    End Sub

    ''' <summary>
    ''' Clears all three parallel lists together, so their lengths stay equal.
    ''' </summary>
    Public Sub clearColorTable()
        ColorTable.Clear()
        AnotherTable.Clear()
        UserColorFlags.Clear()
    End Sub

    ''' <summary>
    ''' An out-of-range index is ignored; the user-color link is left alone, so updateUserColor
    ''' overwrites a linked entry again.
    ''' </summary>
    Public Sub changeColorTable(ByVal index As Integer, ByVal col As Color, ByVal another As Integer)
        If index >= 0 And index < ColorTable.Count Then
            ColorTable(index) = col
            AnotherTable(index) = another
        End If
    End Sub


    Public Sub addNewColor(ByVal col As Color, ByVal another As Integer, Optional ByVal userColorId As Integer = -1)
        ColorTable.Add(col)
        AnotherTable.Add(another)
        UserColorFlags.Add(userColorId)
    End Sub

    ''' <summary>
    ''' Grows or trims all three lists at their ends; e.g. with 3 entries, num 5 appends two Black
    ''' entries with no user link, and num 1 removes the last two entries.
    ''' </summary>
    Public Sub setColorNum(ByVal num As Integer)
        If num > ColorTable.Count Then
            Dim diffNum As Integer
            diffNum = num - ColorTable.Count
            For i As Integer = 0 To diffNum - 1
                addNewColor(Color.Black, 0)
            Next
        Else
            Dim diffNum As Integer
            diffNum = ColorTable.Count - num
            For i As Integer = 0 To diffNum - 1
                ColorTable.RemoveAt(ColorTable.Count - 1)
                AnotherTable.RemoveAt(AnotherTable.Count - 1)
                UserColorFlags.RemoveAt(UserColorFlags.Count - 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads an Int32 fade, three single bytes, an Int32 count, then count RGB triples, and returns
    ''' the index just past the record. E.g. count 2 at version 14 or above reads 4+1+1+1+4 + 6 + 2
    ''' + 8 = 27 bytes.
    ''' </summary>
    Public Overrides Function readByte(ByVal buffer() As Byte, ByVal cntIndex As Integer, ByVal version As Integer) As Integer
        Dim index As Integer = cntIndex
        Dim i As Integer
        Dim total As Integer = 0

        FadeTime = BitConverter.ToInt32(buffer, index)
        index += 4
        DirInfo = buffer(index)
        index += 1
        FixtureWidth = buffer(index)
        index += 1
        ColorComplement = buffer(index)
        index += 1
        total = BitConverter.ToInt32(buffer, index)
        index += 4

        'Color_Table
        clearColorTable()
        For i = 0 To total - 1
            'R G B
            ColorTable.Add(Color.FromArgb(buffer(index), buffer(index + 1), buffer(index + 2)))
            index += 3
        Next

        'Another_Table
        AnotherTable.Clear()
        ' Older records have no Another bytes, so each entry gets 0 and the read index does not
        ' move.
        If version >= 14 Then
            For i = 0 To total - 1
                AnotherTable.Add(buffer(index))
                index += 1
            Next
        Else
            For i = 0 To total - 1
                AnotherTable.Add(0)
            Next
        End If

        'UserColorFlag
        UserColorFlags.Clear()
        ' Older records have no user links, so each entry gets -1, meaning unlinked.
        If (version >= 11) Then
            For i = 0 To total - 1
                UserColorFlags.Add(BitConverter.ToInt32(buffer, index))
                index += 4
            Next
        Else
            For i = 0 To total - 1
                UserColorFlags.Add(-1)
            Next
        End If

        ' Recomputes the percentage from the loaded FadeTime and table so that a later
        ' updateFadeTime keeps the same fade.
        updateChaseFadePer()

        Return index
    End Function
    ''' <summary>
    ''' Writes the base fields, then the layout readByte expects at version 14 or above, always
    ''' including the Another bytes and the user-link Int32s.
    ''' </summary>
    Public Overrides Function toByte() As Byte()
        Dim buffer As New List(Of Byte)
        buffer.AddRange(toByteBase())
        buffer.AddRange(BitConverter.GetBytes(FadeTime))
        ' These values and each Another value are written as single bytes, so they must fit in
        ' 0–255.
        buffer.Add(DirInfo)
        buffer.Add(FixtureWidth)
        buffer.Add(ColorComplement)
        buffer.AddRange(BitConverter.GetBytes(ColorTable.Count))
        For i = 0 To ColorTable.Count - 1
            'R G B
            buffer.Add(ColorTable(i).R)
            buffer.Add(ColorTable(i).G)
            buffer.Add(ColorTable(i).B)
        Next
        'Another_Table
        For i = 0 To AnotherTable.Count - 1
            buffer.Add(AnotherTable(i))
        Next
        'UserColorFlag
        For i = 0 To UserColorFlags.Count - 1
            buffer.AddRange(BitConverter.GetBytes(UserColorFlags(i)))
        Next
        Return buffer.ToArray()
    End Function


    ''' <summary>
    ''' Builds 16 bytes: start, end and ChaseEffectId + 1 as reversed Int32s, then four channel
    ''' bytes chosen by type, the fourth of which is always 0.
    ''' </summary>
    Public Overrides Function toByteBig(ByVal type As Integer) As Byte()
        Dim buffer As New List(Of Byte)
        buffer.AddRange(BitConverter.GetBytes(StartTime).Reverse())
        buffer.AddRange(BitConverter.GetBytes(EndTime).Reverse())
        buffer.AddRange(BitConverter.GetBytes(ChaseEffectId + 1).Reverse())
        Select Case type
            Case 1
                'Color Effect
                buffer.Add(BaseColor.R)
                buffer.Add(BaseColor.G)
                buffer.Add(BaseColor.B)
                buffer.Add(0)
            Case 2
                'WhiteW
                buffer.Add(BaseColor.R)
                buffer.Add(BaseColor.G)
                buffer.Add(Another)
                buffer.Add(0)
            Case 0
                'White
                buffer.Add(Another)
                buffer.Add(0)
                buffer.Add(0)
                buffer.Add(0)
            Case 4
                'Dimmer
                buffer.Add(BaseColor.R)
                buffer.Add(BaseColor.G)
                buffer.Add(0)
                buffer.Add(0)
            Case Else
                'Shutter
                buffer.Add(0)
                buffer.Add(0)
                buffer.Add(0)
                buffer.Add(0)
        End Select

        Return buffer.ToArray()
    End Function

    ''' <summary>
    ''' Header values are scaled by simulateMag and rounded by CInt; e.g. Duration 4000, FadeTime
    ''' 1000, mag 2 and 4 colors give 2000, 500 and 2000 / 4 = 500 per color.
    ''' </summary>
    Public Sub createChaseEffectPlayData(ByVal group As groupObject, ByVal chaseId As Integer, ByVal simulateMag As Double)
        ChaseEffectId = chaseId
        clearChaseEffectData()
        chaseEffectData.AddRange(BitConverter.GetBytes(CInt(Duration / (1 * simulateMag))).Reverse)
        chaseEffectData.AddRange(BitConverter.GetBytes(CInt(FadeTime / (1 * simulateMag))).Reverse)
        chaseEffectData.AddRange(BitConverter.GetBytes(CInt((Duration / (1 * simulateMag)) / ColorTable.Count)).Reverse)
        ' Clamped so the width byte never exceeds the group's fixture count.
        chaseEffectData.Add(Math.Min(FixtureWidth, group.items.Count))
        chaseEffectData.Add(DirInfo)
        chaseEffectData.Add(ColorComplement)
        chaseEffectData.Add(0) 'PAD
        ' The palette type comes from the group type, and Common.putColorData encodes each color
        ' with its Another value in that palette.
        Dim palleteType As Integer = Common.getPaletteType(group.groupType)
        For i As Integer = 0 To ColorTable.Count - 1
            'color_table
            chaseEffectData.AddRange(Common.putColorData(palleteType, ColorTable(i), AnotherTable(i)))
        Next
        ' Sizes the per-segment simulation lists for this group;
        ' createChaseSimulateFixtureColorData relies on them.
        setGroupFixtureNum(group.items.Count)
        chaseSimulateGroupId = group.id

    End Sub

    ''' <summary>
    ''' Rounds the segment count up; e.g. 10 fixtures with width 3 give 10 \ 3 = 3, plus 1 for the
    ''' remainder, so 4 segments.
    ''' </summary>
    Public Sub setGroupFixtureNum(ByVal num As Integer)
        chaseSimulateFixtureNum = num \ FixtureWidth + If(num Mod FixtureWidth > 0, 1, 0)

        chaseFirstSimulateFixtureColorData.Clear()
        chaseFirstSimulateFixtureColorAnotherData.Clear()
        chaseSimulateStateList.Clear()
        chaseSimulateFixtureRefIndexList.Clear()
        chaseFirstRunFlagList.Clear()

        ' Every segment restarts in state 0 at frame 0 with its first-run flag cleared.
        For i As Integer = 0 To chaseSimulateFixtureNum - 1
            chaseFirstSimulateFixtureColorData.Add(New List(Of Color))
            chaseFirstSimulateFixtureColorAnotherData.Add(New List(Of Integer))
            chaseSimulateFixtureRefIndexList.Add(0)
            chaseSimulateStateList.Add(0)
            chaseFirstRunFlagList.Add(False)
        Next
    End Sub

    Public Sub clearChaseEffectData()
        chaseEffectData.Clear()
    End Sub

    ''' <summary>
    ''' Precomputes frames: a first-run track per segment, fading from that segment's prior color,
    ''' and one looping track. beforeColors and beforeAnother need at least chaseSimulateFixtureNum
    ''' entries, and setGroupFixtureNum must already have sized the per-segment lists.
    ''' </summary>
    Public Sub createChaseSimulateFixtureColorData(ByVal simulateMag As Double, ByVal beforeColors As List(Of Color), ByVal beforeAnother As List(Of Integer))
        Dim g As Integer
        Dim deltaR As Double
        Dim deltaG As Double
        Dim deltaB As Double
        Dim deltaAnother As Double
        Dim simulateColorList As New List(Of Color)
        Dim simulateAnotherList As New List(Of Integer)
        Dim rx, gx, bx As Double
        Dim ax, beforeA, beforeR, beforeG, beforeB As Double
        Dim vr, vg, vb, va As Integer
        Dim beforeColor As Color
        Dim beforeAnotherData As Integer
        Dim i, j, chaseStep, currentFade As Integer
        Dim colorData As New List(Of Byte)
        Dim currentColor As Color
        Dim currentAnotherData As Integer
        Dim showSimulateStep As Integer
        Dim lastIndex As Integer
        Dim simulateData As New List(Of SimpleColorEffect)
        Dim stepRate As Long
        Dim insertColorNum As Integer
        Dim enhanceNum As Double = 4

        stepRate = (Duration / (1 * simulateMag) * enhanceNum) \ ColorTable.Count

        ' Copies the table so that inserting midpoints leaves ColorTable unchanged.
        simulateColorList.AddRange(ColorTable)
        simulateAnotherList.AddRange(AnotherTable)

        Dim dataArray(3), anotherDataArray(3) As Integer

        '作成データのコピー
        chaseSimulateFade = FadeTime

        'フェードがある場合
        i = 1
        ' Inserts the halfway color between each adjacent pair; e.g. Black then (255,0,0) gives
        ' red 0 + 255 / 2 = 127.5, which rounds to 128 when stored as an Integer.
        If chaseSimulateFade > 0 And ColorComplement = 1 And ColorTable.Count > 1 Then
            For j = 0 To ColorTable.Count - 2
                insertColorNum = Math.Max(CInt(ColorTable(j).R) + ((CInt(ColorTable(j + 1).R) - ColorTable(j).R) / 2), 0)
                vg = Math.Max(CInt(ColorTable(j).G) + ((CInt(ColorTable(j + 1).G) - ColorTable(j).G) / 2), 0)
                vb = Math.Max(CInt(ColorTable(j).B) + ((CInt(ColorTable(j + 1).B) - ColorTable(j).B) / 2), 0)
                vr = Math.Max(AnotherTable(j) + ((AnotherTable(j + 1) - AnotherTable(j)) / 2), 0)
                simulateColorList.Insert(i, Color.FromArgb(insertColorNum, vg, vb))
                simulateAnotherList.Insert(i, vr)
                ' Each insert shifts the later entries by one, so the next gap is two positions
                ' on; 3 colors A, B, C become A, ab, B, bc, C.
                i += 2
            Next
            lastIndex = ColorTable.Count - 1

            ' With twice as many steps, the fade is halved; e.g. 400 becomes 200.
            chaseSimulateFade = chaseSimulateFade / 2
        End If

        chaseSimulateMaxStep = simulateColorList.Count
        ' E.g. Duration 2000 with 5 steps gives 400 units per step.
        chaseSimulateRate = Duration / simulateColorList.Count
        ' A zero fade becomes 1, which writes a single frame of the previous color before the new
        ' one.
        If chaseSimulateFade = 0 Then
            chaseSimulateFade = 1
        End If

        '各状態に対して作成
        For g = 0 To chaseSimulateFixtureNum - 1
            chaseFirstSimulateFixtureColorData(g).Clear()
            chaseFirstSimulateFixtureColorAnotherData(g).Clear()
            For chaseStep = 0 To simulateColorList.Count - 1
                colorData.Clear()
                '初期化
                showSimulateStep = chaseSimulateRate
                currentColor = simulateColorList(chaseStep)
                currentAnotherData = simulateAnotherList(chaseStep)
                currentFade = chaseSimulateFade
                'フェード時間を超えないようにする
                If currentFade > showSimulateStep Then
                    currentFade = showSimulateStep
                End If


                '開始点の設定
                If chaseStep = 0 Then
                    chaseFirstSimulateFixtureColorData(g).Add(beforeColors(g))
                    chaseFirstSimulateFixtureColorAnotherData(g).Add(beforeAnother(g))
                    beforeColor = beforeColors(g)
                    beforeAnotherData = beforeAnother(g)
                Else
                    beforeColor = simulateColorList(chaseStep - 1)
                    beforeAnotherData = simulateAnotherList(chaseStep - 1)
                End If
                '開始点からフェードがある場合
                If currentFade > 0 Then
                    showSimulateStep -= currentFade

                    '最後の区間かつ時間が残っていることをチェック
                    If (chaseStep = simulateColorList.Count - 1) And (showSimulateStep <= 0) Then
                        If (chaseFirstSimulateFixtureColorData(g).Count) - 1 + currentFade < Duration Then
                            currentFade += (Duration - (chaseFirstSimulateFixtureColorData(g).Count + currentFade))
                        ElseIf (chaseFirstSimulateFixtureColorData(g).Count) - 1 + currentFade > Duration Then
                            currentFade -= (chaseFirstSimulateFixtureColorData(g).Count + currentFade - Duration)
                        End If
                    End If

                    ''変化点の検出
                    rx = CDbl(currentColor.R) - CDbl(beforeColor.R)
                    rx = CDbl(rx) / CDbl(currentFade)
                    deltaR = Math.Min(rx, 255)
                    gx = CDbl(currentColor.G) - CDbl(beforeColor.G)
                    gx = CDbl(gx) / CDbl(currentFade)
                    deltaG = Math.Min(gx, 255)
                    bx = CDbl(currentColor.B) - CDbl(beforeColor.B)
                    bx = CDbl(bx) / CDbl(currentFade)
                    deltaB = Math.Min(bx, 255)
                    ax = CDbl(currentAnotherData) - CDbl(beforeAnotherData)
                    ax = CDbl(ax) / CDbl(currentFade)
                    deltaAnother = Math.Min(ax, 255)

                    ''色の算出
                    beforeR = CDbl(beforeColor.R)
                    beforeG = CDbl(beforeColor.G)
                    beforeB = CDbl(beforeColor.B)
                    beforeA = CDbl(beforeAnotherData)

                    ' A one-frame fade writes the previous color unchanged.
                    If currentFade = 1 Then
                        chaseFirstSimulateFixtureColorData(g).Add(Color.FromArgb(Int(beforeR), Int(beforeG), Int(beforeB)))
                        chaseFirstSimulateFixtureColorAnotherData(g).Add(Int(beforeA))
                    Else
                        ' Steps toward the target and floors each value; e.g. from 0 to 200 over 4
                        ' frames, the delta of 50 gives 50, 100, 150, 200, which ends on the
                        ' target.
                        For i = 0 To currentFade - 1
                            beforeR = Math.Max(Math.Min(beforeR + deltaR, 255), 0)
                            beforeG = Math.Max(Math.Min(beforeG + deltaG, 255), 0)
                            beforeB = Math.Max(Math.Min(beforeB + deltaB, 255), 0)
                            beforeA = Math.Max(Math.Min(beforeA + deltaAnother, 255), 0)

                            chaseFirstSimulateFixtureColorData(g).Add(Color.FromArgb(Int(beforeR), Int(beforeG), Int(beforeB)))
                            chaseFirstSimulateFixtureColorAnotherData(g).Add(Int(beforeA))
                        Next
                    End If

                End If
                'フェード後の時間を通常色でうめる
                For i = 0 To showSimulateStep - 1
                    If chaseFirstSimulateFixtureColorData(g).Count < Duration Then
                        If chaseFirstSimulateFixtureColorData(g).Count = 0 And currentFade = 1 And i = 0 Then
                            chaseFirstSimulateFixtureColorData(g).Add(beforeColors(g))
                            chaseFirstSimulateFixtureColorAnotherData(g).Add(beforeAnother(g))
                        Else
                            chaseFirstSimulateFixtureColorData(g).Add(currentColor)
                            chaseFirstSimulateFixtureColorAnotherData(g).Add(currentAnotherData)
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the shared looping track the same way, without a leading entry.
        chaseSimulateFixtureColorData.Clear()
        chaseSimulateFixtureColorAnotherData.Clear()
        For chaseStep = 0 To simulateColorList.Count - 1
            colorData.Clear()
            '初期化
            showSimulateStep = chaseSimulateRate
            currentColor = simulateColorList(chaseStep)
            currentAnotherData = simulateAnotherList(chaseStep)
            currentFade = chaseSimulateFade
            'フェード時間を超えないようにする
            If currentFade > showSimulateStep Then
                currentFade = showSimulateStep
            End If

            '開始点の設定
            If chaseStep = 0 Then
                beforeColor = simulateColorList(simulateColorList.Count - 1)
                beforeAnotherData = simulateAnotherList(simulateAnotherList.Count - 1)
            Else
                beforeColor = simulateColorList(chaseStep - 1)
                beforeAnotherData = simulateAnotherList(chaseStep - 1)
            End If
            '開始点からフェードがある場合
            If currentFade > 0 Then
                showSimulateStep -= currentFade

                '最後の区間かつ時間が残っていることをチェック
                If (chaseStep = simulateColorList.Count - 1) And (showSimulateStep <= 0) Then
                    ' No - 1 here, because this track has no leading entry.
                    If (chaseSimulateFixtureColorData.Count) + currentFade < Duration Then
                        currentFade += (Duration - (chaseSimulateFixtureColorData.Count + currentFade))
                    ElseIf (chaseSimulateFixtureColorData.Count) + currentFade > Duration Then
                        currentFade -= (chaseSimulateFixtureColorData.Count + currentFade - Duration)
                    End If
                End If

                ''変化点の検出
                rx = CDbl(currentColor.R) - CDbl(beforeColor.R)
                rx = CDbl(rx) / CDbl(currentFade)
                deltaR = Math.Min(rx, 255)
                gx = CDbl(currentColor.G) - CDbl(beforeColor.G)
                gx = CDbl(gx) / CDbl(currentFade)
                deltaG = Math.Min(gx, 255)
                bx = CDbl(currentColor.B) - CDbl(beforeColor.B)
                bx = CDbl(bx) / CDbl(currentFade)
                deltaB = Math.Min(bx, 255)
                ax = CDbl(currentAnotherData) - CDbl(beforeAnotherData)
                ax = CDbl(ax) / CDbl(currentFade)
                deltaAnother = Math.Min(ax, 255)

                ''色の算出
                beforeR = CDbl(beforeColor.R)
                beforeG = CDbl(beforeColor.G)
                beforeB = CDbl(beforeColor.B)
                beforeA = CDbl(beforeAnotherData)

                If currentFade = 1 Then
                    chaseSimulateFixtureColorData.Add(Color.FromArgb(Int(beforeR), Int(beforeG), Int(beforeB)))
                    chaseSimulateFixtureColorAnotherData.Add(Int(beforeA))
                Else
                    For i = 0 To currentFade - 1
                        beforeR = Math.Max(Math.Min(beforeR + deltaR, 255), 0)
                        beforeG = Math.Max(Math.Min(beforeG + deltaG, 255), 0)
                        beforeB = Math.Max(Math.Min(beforeB + deltaB, 255), 0)
                        beforeA = Math.Max(Math.Min(beforeA + deltaAnother, 255), 0)

                        chaseSimulateFixtureColorData.Add(Color.FromArgb(Int(beforeR), Int(beforeG), Int(beforeB)))
                        chaseSimulateFixtureColorAnotherData.Add(Int(beforeA))
                    Next
                End If

            End If
            'フェード後の時間を通常色でうめる
            For i = 0 To showSimulateStep - 1
                If chaseSimulateFixtureColorData.Count < Duration Then
                    chaseSimulateFixtureColorData.Add(currentColor)
                    chaseSimulateFixtureColorAnotherData.Add(currentAnotherData)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Advances each segment's state and frame index for an absolute time. Segment i is offset by i
    ''' * chaseSimulateRate, so the segments form a chase.
    ''' </summary>
    Public Sub updateSimulateIndex(ByVal totalTime As Integer)
        Dim i, j, k As Integer
        chaseSimulateTimeIndex = (totalTime - StartTime) Mod Duration
        For i = 0 To chaseSimulateFixtureNum - 1
            If DirInfo = 0 Then
                k = i
            Else
                ' Reversed order maps step i to the last segment first.
                k = chaseSimulateFixtureRefIndexList.Count - 1 - i
            End If
            ' Set before the state is advanced, so a segment reaching state 1 in this call can
            ' switch to 2 through the j = 0 rule only in a later call.
            If chaseSimulateStateList(k) = 1 Then
                chaseFirstRunFlagList(k) = True
            End If

            If chaseSimulateStateList(k) = 0 Then
                ' Segment i starts at StartTime + rate * i; e.g. rate 250 starts segment 2 at
                ' StartTime + 500.
                If totalTime >= StartTime + (chaseSimulateRate * i) Then
                    chaseSimulateStateList(k) = 1
                End If
            ElseIf chaseSimulateStateList(k) = 1 Then
                ' It switches to the looping track no later than StartTime + 2 * rate * (i + 1).
                If totalTime >= StartTime + ((chaseSimulateRate * (i + 1)) * 2) Then
                    chaseSimulateStateList(k) = 2
                End If
            End If
            ' E.g. Duration 1000, rate 250, i 2 and elapsed 300 give j = 300 - 500 = -200, which
            ' wraps to Count - 200, or 800 on a 1000-frame track.
            j = chaseSimulateTimeIndex - ((i * chaseSimulateRate) Mod Duration)
            If chaseSimulateStateList(k) = 0 Then
                j = 0
            ElseIf j < 0 Then
                j = chaseSimulateFixtureColorData.Count - Math.Abs(j)
            End If
            ' Clamps j into the looping track's index range; an empty track gives 0.
            If j >= chaseSimulateFixtureColorData.Count Then
                j = chaseSimulateFixtureColorData.Count - 1
            End If
            If j < 0 Then
                j = 0
            End If
            ' A running segment whose index returns to 0 after its first pass has finished the
            ' first run and moves to the looping track.
            If chaseSimulateStateList(k) = 1 And chaseFirstRunFlagList(k) And j = 0 Then
                chaseSimulateStateList(k) = 2
            End If
            chaseSimulateFixtureRefIndexList(k) = j
        Next
    End Sub

    ''' <summary>
    ''' Maps a fixture to its segment by integer division; e.g. width 3 puts fixture 7 in segment 2.
    ''' Returns Black until frames exist.
    ''' </summary>
    Public Function getFixtureColor(ByVal fixtureIndex As Integer) As Color
        Dim returnColor As Color
        Dim k, l As Integer
        returnColor = Color.Black
        k = fixtureIndex \ FixtureWidth
        If (chaseFirstSimulateFixtureColorData.Count = 0) OrElse (chaseFirstSimulateFixtureColorData(k).Count = 0) OrElse (chaseSimulateFixtureColorData.Count = 0) Then
            Return Color.Black
        End If

        '状態に合わせた色の取得
        If chaseSimulateStateList(k) = 2 Then
            l = chaseSimulateFixtureRefIndexList(k)
            returnColor = chaseSimulateFixtureColorData(l)
        ElseIf chaseSimulateStateList(k) = 0 Then
            l = 0
            returnColor = chaseFirstSimulateFixtureColorData(k)(l)
        ElseIf chaseSimulateStateList(k) = 1 Then
            l = chaseSimulateFixtureRefIndexList(k)
            returnColor = chaseFirstSimulateFixtureColorData(k)(l)
        End If

        Return returnColor
    End Function

    ''' <summary>
    ''' Mirrors getFixtureColor for the Another value and returns 0 until frames exist.
    ''' </summary>
    Public Function getFixtureAnother(ByVal fixtureIndex As Integer) As Integer
        Dim k, l As Integer
        Dim returnAnother As Integer = 0
        k = fixtureIndex \ FixtureWidth
        If (chaseFirstSimulateFixtureColorData.Count = 0) OrElse (chaseFirstSimulateFixtureColorAnotherData(k).Count = 0) OrElse (chaseSimulateFixtureColorAnotherData.Count = 0) Then
            Return 0
        End If

        '状態に合わせた色の取得
        If chaseSimulateStateList(k) = 2 Then
            l = chaseSimulateFixtureRefIndexList(k)
            returnAnother = chaseSimulateFixtureColorAnotherData(l)
        ElseIf chaseSimulateStateList(k) = 0 Then
            l = 0
            returnAnother = chaseFirstSimulateFixtureColorAnotherData(k)(l)
        ElseIf chaseSimulateStateList(k) = 1 Then
            l = chaseSimulateFixtureRefIndexList(k)
            returnAnother = chaseFirstSimulateFixtureColorAnotherData(k)(l)
        End If

        Return returnAnother

    End Function

    ''' <summary>
    ''' Each list item is read late-bound through its BaseColor and Another members; a link value
    ''' other than -1 is an index into list.
    ''' </summary>
    Public Sub updateUserColor(ByVal list As List(Of Object))
        For i = 0 To UserColorFlags.Count - 1
            If UserColorFlags(i) <> -1 Then
                ColorTable(i) = list(UserColorFlags(i)).BaseColor
                AnotherTable(i) = list(UserColorFlags(i)).Another
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlinks entries that point at the removed index, keeping their current color, and moves
    ''' higher links down by one. Returns (position, old link, new link) triples; e.g. links [-1, 2,
    ''' 3] with index 2 give [1, 2, -1, 2, 3, 2].
    ''' </summary>
    Public Function removeUserColor(ByVal index As Integer, ByVal list As List(Of Object)) As List(Of Integer)
        Dim room As New List(Of Integer)
        For i = 0 To UserColorFlags.Count - 1
            If UserColorFlags(i) = index Then
                room.Add(i)
                room.Add(UserColorFlags(i))
                room.Add(-1)

                UserColorFlags(i) = -1
            ElseIf UserColorFlags(i) > index Then
                room.Add(i)
                room.Add(UserColorFlags(i))
                room.Add(UserColorFlags(i) - 1)

                UserColorFlags(i) -= 1
                ' Reads list at the lowered index, so list is expected in its positions after the
                ' removal.
                ColorTable(i) = list(UserColorFlags(i)).BaseColor
                AnotherTable(i) = list(UserColorFlags(i)).Another
            End If
        Next
        Return room
    End Function

    ''' <summary>
    ''' Restores the old link from each of the first num triples that removeUserColor returned; the
    ''' colors are left as they are.
    ''' </summary>
    Public Sub unRemoveUserColor(ByVal num As Integer, ByVal list As List(Of Integer))
        Dim index As Integer = 0
        For i = 0 To num - 1
            UserColorFlags(list(index)) = list(index + 1)
            index += 3
        Next
    End Sub

    ''' <summary>
    ''' E.g. FadeTime 250, Duration 2000 and 4 colors give a step of 500, so 50 percent.
    ''' </summary>
    Public Sub updateChaseFadePer()
        chaseFadePer = (CDbl(FadeTime) / (CDbl(Duration) / CDbl(ColorTable.Count))) * 100
    End Sub

    ''' <summary>
    ''' Reverses updateChaseFadePer for the current Duration and table, so the fade keeps its
    ''' percentage; e.g. 50 percent with a step of 500 gives floor(50 * 5) = 250.
    ''' </summary>
    Public Sub updateFadeTime()
        Dim unit As Double
        unit = CDbl(Duration) / CDbl(ColorTable.Count)
        unit = unit / 100
        FadeTime = Math.Floor(chaseFadePer * unit)
    End Sub
End Class
