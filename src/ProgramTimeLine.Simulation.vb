' Works out, for each simulation tick, which color object is active for this control's fixture
' group, fills per-fixture color arrays and builds a byte packet that describes the object.
' updateSimulateColor is given a tick counter and looks up the object at that tick. It opens
' rainbow containers into their sub-objects and checks whether playback has moved to a different
' object. On such a change it precomputes a color and "another" value per tick for every fixture,
' fading in when asked. It then serializes a packet into simulateBinary and sets fSimulateSend.
' Running chase and rainbow objects, the last played start time and the loop index carry over
' between calls, so each call depends on the ones before it.
Partial Public Class ProgramTimeLine
    Inherits UserControl

    'for simulate

    Public Sub updateSimulateColor(ByVal counter As Integer, ByVal fCom As Boolean, ByVal version As Integer, Optional addSendTime As Integer = 0)
        'Make fixture color
        Dim currentObject As Object = indexAtColorObject(counter)
        ' Stays 0 for the whole call; it is still compared with simulateCurrentColorType, both to
        ' detect a change and to choose the loop-flag branch.
        Dim currentType As Integer = 0
        ' Position of the active object in colorObjectList; it is saved as
        ' simulateCurrentColorIndex and looked up in the loop lists.
        Dim currentIndex As Integer = colorObjectList.IndexOf(currentObject)
        Dim currentSubIndex As Integer = -1
        Dim currentEffectType As Integer = getEffectType(currentObject)
        ' Palette type of this group, passed to putColorData when the base color is packed.
        Dim currentPaletteType As Integer = getPaletteType(groupType)
        Dim fRainbowEffect As Boolean = False
        Dim rainbowObject As RainbowEffect = Nothing
        ' Set only for a rainbow sub-object that is the first (fLoopStart) or last (fLoopLast)
        ' step of a loop; they become the high flag bytes of the packet.
        Dim fLoopStart As Boolean = False
        Dim fLoopLast As Boolean = False
        ' Starting colors handed to a chase object, one per fixture of the group.
        Dim localFadeColors As List(Of Color) = New List(Of Color)
        Dim localFadeAnothers As List(Of Integer) = New List(Of Integer)
        ' Below version 260, effect types 7 and 8 are handled as an empty slot, so no packet is
        ' built for them.
        If version < 260 AndAlso (currentEffectType = 7 Or currentEffectType = 8) Then
            currentObject = Nothing
            currentIndex = -1
            currentEffectType = -1
        End If
        ' Every simulation field read or written below is changed only while main.syncObj is held.
        SyncLock main.syncObj
            If currentObject Is Nothing Then
                fSimulateCurrentObject = False
                fSimulatePatternStart = False
                ' Runs the nearby-loop search while the index is -1. A found loop sets
                ' simulateLoopIndex to its position, and no nearby object sets the marker &HFFF;
                ' either one stops the search until an object becomes active again.
                If simulateLoopIndex = -1 And simulateLoopIndex <> &HFFF Then
                    Dim nearIndex As Integer = getFasterNearObjectIndex(counter)
                    If nearIndex = -1 Then
                        simulateLoopIndex = &HFFF
                    Else
                        simulateLoopBaseLastObject = colorObjectList.Item(nearIndex)
                        simulateTotalLength = 0
                        Dim k As Integer
                        For k = 0 To simulateLoopList.Count - 1
                            If simulateLoopList(k).IndexOf(nearIndex) > -1 Then
                                simulateLoopIndex = k
                                ' Loop length is the last member's EndTime minus the first
                                ' member's StartTime; for members spanning 100 to 400 it is 300.
                                ' If no loop holds the object, the index stays -1 and the search
                                ' reruns on the next call.
                                simulateTotalLength = colorObjectList.Item(simulateLoopList(simulateLoopIndex)(simulateLoopList(simulateLoopIndex).Count - 1)).EndTime - colorObjectList.Item(simulateLoopList(simulateLoopIndex)(0)).StartTime
                                Exit For
                            End If
                        Next
                    End If
                End If

                If currentObject Is Nothing Then
                    ' With no object in the slot, a rainbow that is already running keeps playing.
                    If fRunRainbow Then
                        'Check next block will run
                        If counter >= runRainbowObject.EndTime Then
                            ' Once the stored rainbow has ended, a copy restarts at counter with
                            ' the same duration. Clearing fRunRainbowEntity keeps the repeat from
                            ' raising fSimulateCurrentObject or fSimulatePatternStart.
                            currentObject = New RainbowEffect(runRainbowObject)
                            currentObject.StartTime = counter
                            currentObject.EndTime = currentObject.StartTime + currentObject.Duration
                            fRunRainbowEntity = False
                            CType(currentObject, RainbowEffect).updateDataEffect(simulateMagnification)
                        Else
                            ' Before its end the same object is reused, and its sub-object is
                            ' picked from counter further down.
                            currentObject = runRainbowObject
                        End If
                        currentEffectType = getEffectType(currentObject)
                    End If
                End If
            Else
                ' An active object resets the loop index, so the search runs again after the slot
                ' empties.
                simulateLoopIndex = -1
            End If

            If currentObject IsNot Nothing Then
                ' For a repeating rainbow, only the run marked by fRunRainbowEntity counts as a
                ' current object.
                If fRunRainbow Then
                    If fRunRainbowEntity Then
                        fSimulateCurrentObject = True
                    End If
                Else
                    fSimulateCurrentObject = True
                End If
                fSimulatePatternStart = False

                ' Tick offset inside the object; it indexes the per-fixture arrays built below.
                Dim indexAtObject As Integer = counter - currentObject.StartTime

                ' Chase data is rebuilt when no chase is running, or within the first
                ' simulateMagnification ticks of the object, so a chase already in progress keeps
                ' its state.
                If getEffectType(currentObject) = 6 And (fRunChase = False Or (indexAtObject >= 0 And indexAtObject <= simulateMagnification)) Then
                    currentObject.setGroupFixtureNum(main.groupList(myId).items.Count)
                    localFadeColors.Clear()
                    localFadeAnothers.Clear()
                    Dim j As Integer
                    ' With parrent set, every fixture starts from this control's last color for
                    ' fixture 0. Otherwise each fixture starts from its own fill color in main,
                    ' found through arrayIndex.
                    If parrent IsNot Nothing Then
                        For j = 0 To main.groupList(myId).items.Count - 1
                            localFadeColors.Add(simulateCurrentColor)
                            localFadeAnothers.Add(simulateCurrentAnother)
                        Next
                    Else
                        For j = 0 To main.groupList(myId).items.Count - 1
                            localFadeColors.Add(main.fixtureSimulateFillColorList(main.groupList(myId).items(j).arrayIndex))
                            localFadeAnothers.Add(main.fixtureSimulateFillColorAnotherList(main.groupList(myId).items(j).arrayIndex))
                        Next
                    End If
                    currentObject.createChaseSimulateFixtureColorData(simulateMagnification, localFadeColors, localFadeAnothers)
                End If
                ' A rainbow (type 5) is a container: it is remembered for later calls and replaced
                ' by its sub-object at counter, with the offset taken from that sub-object.
                If currentEffectType = 5 Then
                    If fRunRainbow = False Then
                        fRunRainbowEntity = True
                    End If
                    fRainbowEffect = True
                    rainbowObject = currentObject
                    Dim rainbowSubObject As Object = currentObject.indexAtColorObject(counter)
                    If rainbowSubObject IsNot Nothing Then
                        currentSubIndex = currentObject.objectIndexOf(rainbowSubObject)
                        indexAtObject = counter - rainbowSubObject.StartTime
                        ' A loop start needs the container first in a loop and sub-index 0; a loop
                        ' end needs the container last in a loop and its last sub-object.
                        For i = 0 To simulateLoopList.Count - 1
                            If simulateLoopList.Item(i).IndexOf(Me.colorObjectList.IndexOf(currentObject)) = 0 AndAlso currentSubIndex = 0 Then
                                fLoopStart = True
                            End If
                            If simulateLoopList.Item(i).IndexOf(Me.colorObjectList.IndexOf(currentObject)) = simulateLoopList.Item(i).Count - 1 AndAlso currentSubIndex = currentObject.getDataEffectLength - 1 Then
                                fLoopLast = True
                            End If
                        Next
                        currentObject = rainbowSubObject
                        currentEffectType = getEffectType(currentObject)
                    End If
                End If

                ' And binds tighter than Or. The packet is rebuilt when a start time not yet
                ' played has been reached, or when the object index, type or sub-index differs
                ' from the last one sent.
                If simulatePlayedStartTime <> currentObject.StartTime And counter >= currentObject.StartTime Or Not (currentIndex = simulateCurrentColorIndex) Or Not (currentType = simulateCurrentColorType) Or Not (currentSubIndex = simulateCurrentSubColorIndex) Then
                    If fRainbowEffect Then
                        If fRunRainbowEntity Then
                            fSimulatePatternStart = True
                        End If
                    Else
                        fSimulatePatternStart = True
                    End If
                    ' Fade objects (types 0 and 3) ramp each fixture from its current fill color
                    ' to the base color.
                    If (currentEffectType = 0 Or currentEffectType = 3) AndAlso currentObject.FadeInTime > 0 Then
                        For fi As Integer = 0 To main.groupList(myId).items.Count - 1
                            Dim currentFadeColor As Color = main.fixtureSimulateFillColorList(main.groupList(myId).items(fi).arrayIndex)
                            Dim currentFadeAnother As Integer = main.fixtureSimulateFillColorAnotherList(main.groupList(myId).items(fi).arrayIndex)
                            Dim rs As Double = CDbl(currentFadeColor.R)
                            Dim gs As Double = CDbl(currentFadeColor.G)
                            Dim bs As Double = CDbl(currentFadeColor.B)
                            Dim as1 As Double = CDbl(currentFadeAnother)
                            Dim rce As Double = CDbl(currentObject.BaseColor.R) - rs
                            ' The step per tick is the gap divided by FadeInTime; for example, red
                            ' from 0 to 200 over 4 ticks gives 50, 100, 150, 200.
                            Dim rdv As Double = Math.Min(rce / CDbl(currentObject.FadeInTime), 255.0)
                            Dim gce As Double = CDbl(currentObject.BaseColor.G) - gs
                            Dim gdv As Double = Math.Min(gce / CDbl(currentObject.FadeInTime), 255.0)
                            Dim bce As Double = CDbl(currentObject.BaseColor.B) - bs
                            Dim bdv As Double = Math.Min(bce / CDbl(currentObject.FadeInTime), 255.0)
                            Dim ace As Double = CDbl(currentObject.Another) - as1
                            Dim adv As Double = Math.Min(ace / CDbl(currentObject.FadeInTime), 255.0)
                            simulateFixtureFadeColorArrays(fi).Clear()
                            simulateFixtureFadeColorAnotherArrays(fi).Clear()
                            For fIt As Object = 0 To currentObject.FadeInTime - 1
                                ' Each value is clamped to 0..255 and truncated to an integer for
                                ' the color.
                                rs = Math.Max(Math.Min(rs + rdv, 255.0), 0)
                                gs = Math.Max(Math.Min(gs + gdv, 255.0), 0)
                                bs = Math.Max(Math.Min(bs + bdv, 255.0), 0)
                                as1 = Math.Max(Math.Min(as1 + adv, 255.0), 0)
                                simulateFixtureFadeColorArrays(fi).Add(Color.FromArgb(CInt(Int(rs)), CInt(Int(gs)), CInt(Int(bs))))
                                simulateFixtureFadeColorAnotherArrays(fi).Add(as1)
                            Next
                            ' Holding entries run from FadeInTime to Duration, so both branches
                            ' produce Duration + 1 entries and any offset from 0 to Duration is
                            ' valid.
                            For fIt As Object = 0 To currentObject.Duration - currentObject.FadeInTime
                                simulateFixtureFadeColorArrays(fi).Add(currentObject.BaseColor)
                                simulateFixtureFadeColorAnotherArrays(fi).Add(currentObject.Another)
                            Next
                        Next
                    Else
                        For fi As Integer = 0 To main.groupList(myId).items.Count - 1
                            simulateFixtureFadeColorArrays(fi).Clear()
                            simulateFixtureFadeColorAnotherArrays(fi).Clear()
                            ' Without a fade, every tick holds the base color.
                            For fIt As Integer = 0 To currentObject.Duration
                                simulateFixtureFadeColorArrays(fi).Add(currentObject.BaseColor)
                                simulateFixtureFadeColorAnotherArrays(fi).Add(currentObject.Another)
                            Next
                        Next
                    End If

                    ' Remembered so that later calls rebuild only on a change.
                    simulatePlayedStartTime = currentObject.StartTime
                    simulateCurrentColorIndex = currentIndex
                    simulateCurrentColorType = currentType
                    simulateCurrentSubColorIndex = currentSubIndex

                    ' Each packet field is 32 bits, written with BitConverter's byte order
                    ' reversed (most-significant byte first on a little-endian machine). The
                    ' fields are group number myId + 1, start, end, an optional parameter, color
                    ' and flags.
                    simulateBinary.Clear()

                    Dim r() As Byte
                    r = BitConverter.GetBytes(myId + 1)
                    For i As Integer = r.Count - 1 To 0 Step -1
                        simulateBinary.Add(r(i))
                    Next
                    'Start
                    r = BitConverter.GetBytes(CInt(currentObject.StartTime + addSendTime))
                    For i As Integer = r.Count - 1 To 0 Step -1
                        simulateBinary.Add(r(i))
                    Next
                    'End.
                    r = BitConverter.GetBytes(CInt(currentObject.StartTime + currentObject.Duration / simulateMagnification + addSendTime))
                    For i As Integer = r.Count - 1 To 0 Step -1
                        simulateBinary.Add(r(i))
                    Next
                    'Parameter1, depend type.
                    Select Case currentEffectType
                        Case 0, 3
                            'Fade in time
                            r = BitConverter.GetBytes(CInt(currentObject.FadeInTime / simulateMagnification))
                            For i As Integer = r.Count - 1 To 0 Step -1
                                simulateBinary.Add(r(i))
                            Next
                        Case 1 ' Jump random color
                            'Update rate
                            r = BitConverter.GetBytes(CInt(currentObject.TimeRate))
                            For i As Integer = r.Count - 1 To 0 Step -1
                                simulateBinary.Add(r(i))
                            Next
                        Case 2
                            'Update rate
                            r = BitConverter.GetBytes(CInt(currentObject.TimeRate))
                            For i As Integer = r.Count - 1 To 0 Step -1
                                simulateBinary.Add(r(i))
                            Next
                        Case 6 ' Chase
                            'Chase id
                            r = BitConverter.GetBytes(CInt(currentObject.ChaseEffectId + 1))
                            For i As Integer = r.Count - 1 To 0 Step -1
                                simulateBinary.Add(r(i))
                            Next
                        Case 7
                            'Rainbow effect id
                            r = BitConverter.GetBytes(CInt(currentObject.EffectId + 1))
                            For i As Integer = r.Count - 1 To 0 Step -1
                                simulateBinary.Add(r(i))
                            Next
                        Case 8
                            'Rainbow effect id
                            r = BitConverter.GetBytes(CInt(currentObject.EffectId + 1))
                            For i As Integer = r.Count - 1 To 0 Step -1
                                simulateBinary.Add(r(i))
                            Next
                    End Select
                    'Base color
                    simulateBinary.AddRange(putColorData(currentPaletteType, currentObject.BaseColor, currentObject.Another))
                    'reserve
                    Dim otherParameter As UInteger = 0
                    ' The low byte of the flags word encodes the effect type: 1 becomes 2, 2
                    ' becomes 1, 6 becomes 3, 7 becomes 4, 8 becomes 5, and any other type 0.
                    Select Case currentEffectType
                        Case 1
                            otherParameter = &H2
                        Case 2
                            otherParameter = &H1
                        Case 6
                            otherParameter = &H3
                        Case 7
                            otherParameter = &H4
                        Case 8
                            otherParameter = &H5
                    End Select
                    ' A top byte of &HFF marks a loop start and &HFF in the next byte marks a loop
                    ' end; for example, a chase that starts a loop sends FF 00 00 03.
                    If fRainbowEffect Then ' Note for rainbow effect
                        If fLoopStart Then 'Begin of loop
                            otherParameter = otherParameter Or &HFF000000UI
                        End If
                        If fLoopLast Then 'End of loop
                            otherParameter = otherParameter Or &HFF0000UI
                        End If
                    ElseIf currentType = 0 AndAlso simulateCurrentColorType = 0 Then
                        ' For plain objects every loop is searched, and an object alone in a loop
                        ' gets both marks.
                        For i = 0 To simulateLoopList.Count - 1
                            If simulateLoopList(i).IndexOf(currentIndex) = 0 Then
                                otherParameter = otherParameter Or &HFF000000UI
                            End If
                            If simulateLoopList(i).IndexOf(currentIndex) = simulateLoopList(i).Count - 1 Then
                                otherParameter = otherParameter Or &HFF0000UI
                            End If
                        Next
                    End If
                    simulateBinary.AddRange(BitConverter.GetBytes(otherParameter).Reverse)
                    ' Marks simulateBinary as holding a new packet.
                    fSimulateSend = True
                    'Run color effect
                    If currentEffectType = 6 Then
                        fRunChase = True
                        fRunChaseEntity = True
                        runChaseObject = currentObject
                    Else
                        fRunChase = False
                        fRunChaseEntity = False
                    End If
                    If fRainbowEffect Then
                        fRunRainbow = True
                        runRainbowObject = rainbowObject
                    Else
                        fRunRainbow = False
                        fRunRainbowEntity = False
                    End If
                End If
                ' A negative offset means the object has not started yet, so the current colors
                ' are left unchanged.
                If indexAtObject >= 0 Then
                    If simulateFixtureFadeColorArrays.Count > 0 Then
                        ' Fixture 0's value also becomes simulateCurrentColor, which a chase uses
                        ' as its start color when parrent is set.
                        simulateCurrentColor = simulateFixtureFadeColorArrays(0)(indexAtObject)
                        simulateCurrentAnother = simulateFixtureFadeColorAnotherArrays(0)(indexAtObject)
                        For fi As Integer = 0 To main.groupList(myId).items.Count - 1
                            simulateFixtureColors(fi) = simulateFixtureFadeColorArrays(fi)(indexAtObject)
                            simulateFixtureAnothers(fi) = simulateFixtureFadeColorAnotherArrays(fi)(indexAtObject)
                        Next
                    End If
                End If
            End If

            ' A running chase overrides the fade colors on every tick with its own per-fixture
            ' output.
            If fRunChase Then
                runChaseObject.updateSimulateIndex(counter)
                If runChaseObject.chaseSimulateFixtureNum > 0 Then
                    simulateCurrentColor = runChaseObject.getFixtureColor(0)
                    simulateCurrentAnother = runChaseObject.getFixtureAnother(0)
                    For fi As Integer = 0 To main.groupList(myId).items.Count - 1
                        simulateFixtureColors(fi) = runChaseObject.getFixtureColor(fi)
                        simulateFixtureAnothers(fi) = runChaseObject.getFixtureAnother(fi)
                    Next
                End If
                ' Past its end the chase is no longer marked as the entity, while fRunChase stays
                ' set until the next packet is built.
                If counter > runChaseObject.EndTime Then
                    fRunChaseEntity = False
                End If
            End If
        End SyncLock
    End Sub
End Class
