' Issue 3: groupObject, FdsTimer and WaveEffect, through MainForm as the program joins them.
Public Class Issue3Tests

    ''' <summary>
    ''' Puts fixtures with these DMX addresses (-1: none) on the canvas and adds a group of them as
    ''' the group tab's Add does. Returns the group's index.
    ''' </summary>
    Private Shared Function AddGroupOfFixtures(main As MainForm, ParamArray addrs() As Integer) As Integer
        Dim items As New List(Of setupObject)
        For Each a In addrs
            Dim o As New setupObject With {.itemId = 0, .arrayIndex = main.setupCanvasObjects.Count, .addrIndex = a}
            main.setupCanvasObjects.Add(o)
            main.fixtureSimulateFillColorList.Add(Color.White)
            main.fixtureSimulateFillColorAnotherList.Add(0)
            items.Add(o)
        Next
        Assert.True(main.addNewGroupObject(main.groupList.Count + 1, items, "G"))
        main.addProgramByNewGroup(main.groupList.Count - 1)
        CallPrivate(main, "changeActiveProgram", main.activeProgramIndex, main.activeProgramIndex)
        Return main.groupList.Count - 1
    End Function

    Private Shared Function NewWave(startTime As Integer, endTime As Integer) As WaveEffect
        Return New WaveEffect(startTime, endTime) With {
            .MoveColor = Color.FromArgb(255, 0, 0), .AfterColor = Color.FromArgb(0, 0, 200),
            .MoveColorAnother = 7, .AfterColorAnother = 9, .MoveColorUserColor = -1, .AfterColorUserColor = 2,
            .MoveFixtureNum = 3, .DirInfo = 1, .MoveSpeed = 1.5F, .FadeIn = 0.5F, .FadeOut = 2.0F}
    End Function

    <Fact>
    Public Sub GroupFixturesGoToTheControllerInAddressOrder()
        Using main = LoadedMain()
            Dim g = AddGroupOfFixtures(main, 20, -1, 5)
            Dim group = main.groupList(g)
            Assert.Equal({5, 20, -1}, group.items.Select(Function(o) o.addrIndex).ToArray())

            ' Re-patching the fixture on 20 to 1 moves it first when the group is sent.
            main.setupCanvasObjects(0).addrIndex = 1
            Dim sent = main.createGroupBinary(g)
            ' Fixture numbers are canvas positions + 1, big-endian: addr 1 is #1, addr 5 #3, none #2.
            Assert.Equal(New Byte() {0, 1, 0, 3, 0, 2}, sent)
            Assert.Equal(3, group.enableFixtureNum)
        End Using
    End Sub

    <Fact>
    Public Sub WaveEffectSavedInTheProjectOpensTheSame()
        Dim dir = Path.Combine(Path.GetTempPath(), "issue3_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "p"))
        ' The program splits paths at "\"; the file is found the same way with or without MONO_IOMAP.
        Dim prj = Path.Combine(dir, "p") & "\w.prj"
        Using main = LoadedMain()
            Dim g = AddGroupOfFixtures(main, 0, 3)
            main.programTimeLineListBase(0)(g).colorObjectList.Add(NewWave(100, 900))
            main.filePath = prj
            CallPrivate(main, "saveProjectFile")

            AnswerDialogs(Sub()
                              CallPrivate(main, "clearProjectData")
                              main.filePath = prj
                              CallPrivate(main, "readFile", prj, -1)
                              Dim buffer = main.GetType().GetField("byteBuffer", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(main)
                              Assert.True(CBool(CallPrivate(main, "analyzeProjectData", buffer.toArray())))
                          End Sub)

            Dim wave = Assert.IsType(Of WaveEffect)(main.programTimeLineListBase(0)(g).colorObjectList.Single())
            Dim want = NewWave(100, 900)
            Assert.Equal({want.StartTime, want.EndTime, want.Duration}, {wave.StartTime, wave.EndTime, wave.Duration})
            Assert.Equal(want.MoveColor.ToArgb(), wave.MoveColor.ToArgb())
            Assert.Equal(want.AfterColor.ToArgb(), wave.AfterColor.ToArgb())
            Assert.Equal({7, 9, -1, 2, 3, 1}, {wave.MoveColorAnother, wave.AfterColorAnother, wave.MoveColorUserColor, wave.AfterColorUserColor, wave.MoveFixtureNum, wave.DirInfo})
            Assert.Equal({1.5F, 0.5F, 2.0F}, {wave.MoveSpeed, wave.FadeIn, wave.FadeOut})
        End Using
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub ConvertWritesTheWaveToWaveEffectDat()
        Dim dir = Path.Combine(Path.GetTempPath(), "issue3_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Effect"))
        Using main = LoadedMain()
            Dim g = AddGroupOfFixtures(main, 0, 3, 6)
            Dim wave = NewWave(1000, 3000)
            main.programTimeLineListBase(0)(g).colorObjectList.Add(wave)
            main.convertTargetLediocVersion = 1

            Assert.True(CBool(CallPrivate(main, "convertWave", dir)))

            Dim dat = File.ReadAllBytes(dir & "\Effect\WAVE_EFFECT.DAT")
            Dim pt = Common.getPaletteType(main.groupList(g).groupType)
            Dim want As New List(Of Byte) From {0, 3, 0, 15}   ' 3 fixtures wide, 1.5 s in tenths
            want.AddRange(Common.putColorData(pt, wave.MoveColor, 7))
            want.AddRange(Common.putColorData(pt, wave.AfterColor, 9))
            want.AddRange({0, 5, 0, 20, 1, 0})                   ' fade in 0.5 s, fade out 2 s, descending
            Assert.Equal(want.ToArray(), dat.Take(18).ToArray())
            Assert.Equal(0, dat.Length Mod 18)
            Assert.True(dat.Skip(18).All(Function(b) b = 0))
            ' The pattern record names the wave's slot, 1-based.
            Assert.Equal(New Byte() {0, 0, 0, 1}, wave.toByteBig(pt).Skip(8).Take(4).ToArray())
        End Using
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub PlayingAPatternNumbersItsWavesAndTheTimerAdvancesPlayback()
        Using main = LoadedMain()
            Dim g = AddGroupOfFixtures(main, 0, 3)
            Dim first = NewWave(0, 500)
            Dim second = NewWave(600, 900)
            main.programTimeLineListBase(0)(g).colorObjectList.AddRange({first, second})

            CallPrivate(main, "SimulationControlPanel_playButtonClick", main, EventArgs.Empty)
            Try
                Assert.Equal({0, 1}, {first.EffectId, second.EffectId})
                Assert.Equal(18, second.EffectData.Count)
                ' The FdsTimer ticks off the UI thread and the tick Invokes back to advance playback.
                Dim sw = Stopwatch.StartNew()
                While main.simulateTotalCounter < 2 AndAlso sw.ElapsedMilliseconds < 3000
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
                Assert.True(main.simulateTotalCounter >= 2)
            Finally
                CallPrivate(main, "stopSimulateTimer", False)
            End Try
        End Using
    End Sub

End Class
