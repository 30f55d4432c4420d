' WaveEffect, through MainForm as the program joins it: saved in the project and opened again,
' written to WAVE_EFFECT.DAT by the convert, and numbered and played by the FdsTimer in the simulation.
Public Class WaveEffectTests

    ''' <summary>
    ''' Every field gets a distinct, non-default value, so a round trip that drops, swaps or zeroes
    ''' a field changes at least one assertion.
    ''' </summary>
    Private Shared Function NewWave(startTime As Integer, endTime As Integer) As WaveEffect
        Return New WaveEffect(startTime, endTime) With {
            .MoveColor = Color.FromArgb(255, 0, 0), .AfterColor = Color.FromArgb(0, 0, 200),
            .MoveColorAnother = 7, .AfterColorAnother = 9, .MoveColorUserColor = -1, .AfterColorUserColor = 2,
            .MoveFixtureNum = 3, .DirInfo = 1, .MoveSpeed = 1.5F, .FadeIn = 0.5F, .FadeOut = 2.0F}
    End Function

    <Fact>
    Public Sub WaveEffectSavedInTheProjectOpensTheSame()
        ' A fresh GUID-named folder per run keeps runs from sharing or overwriting each other's
        ' project files.
        Dim dir = Path.Combine(Path.GetTempPath(), "wave_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "p"))
        ' The program splits paths at "\"; the file is found the same way with or without MONO_IOMAP.
        Dim prj = Path.Combine(dir, "p") & "\w.prj"
        Using main = LoadedMain()
            Dim g = AddGroupOfFixtures(main, 0, 3)
            main.programTimeLineListBase(0)(g).colorObjectList.Add(NewWave(100, 900))
            main.filePath = prj
            ' saveProjectFile writes to main.filePath, so filePath must be set first.
            CallPrivate(main, "saveProjectFile")

            AnswerDialogs(Sub()
                              ' Clearing first means the Single() check below sees only what was
                              ' read back, not the wave added before saving.
                              CallPrivate(main, "clearProjectData")
                              main.filePath = prj
                              ' readFile leaves the file contents in the private byteBuffer field,
                              ' which is fetched by reflection and parsed by analyzeProjectData;
                              ' the read must come before the analysis.
                              CallPrivate(main, "readFile", prj, -1)
                              Dim buffer = main.GetType().GetField("byteBuffer", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(main)
                              Assert.True(CBool(CallPrivate(main, "analyzeProjectData", buffer.toArray())))
                          End Sub)

            Dim wave = Assert.IsType(Of WaveEffect)(main.programTimeLineListBase(0)(g).colorObjectList.Single())
            Dim want = NewWave(100, 900)
            ' Duration is compared alongside both ends, so a reload that keeps start and end but
            ' rebuilds the length differently still fails.
            Assert.Equal({want.StartTime, want.EndTime, want.Duration}, {wave.StartTime, wave.EndTime, wave.Duration})
            Assert.Equal(want.MoveColor.ToArgb(), wave.MoveColor.ToArgb())
            Assert.Equal(want.AfterColor.ToArgb(), wave.AfterColor.ToArgb())
            Assert.Equal({7, 9, -1, 2, 3, 1}, {wave.MoveColorAnother, wave.AfterColorAnother, wave.MoveColorUserColor, wave.AfterColorUserColor, wave.MoveFixtureNum, wave.DirInfo})
            Assert.Equal({1.5F, 0.5F, 2.0F}, {wave.MoveSpeed, wave.FadeIn, wave.FadeOut})
        End Using
        ' Recursive delete removes the project file along with the folder.
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub ConvertWritesTheWaveToWaveEffectDat()
        Dim dir = Path.Combine(Path.GetTempPath(), "wave_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Effect"))
        Using main = LoadedMain()
            ' With fixtures 3 and 6 the group is three fixtures wide, and that width is the first
            ' field of the record.
            Dim g = AddGroupOfFixtures(main, 0, 3, 6)
            Dim wave = NewWave(1000, 3000)
            main.programTimeLineListBase(0)(g).colorObjectList.Add(wave)
            main.convertTargetLediocVersion = 1

            Assert.True(CBool(CallPrivate(main, "convertWave", dir)))

            Dim dat = File.ReadAllBytes(dir & "\Effect\WAVE_EFFECT.DAT")
            ' The expected colors come from the same Common.putColorData call with the group's
            ' palette type, so the test checks field order and placement, not the color encoding.
            Dim pt = Common.getPaletteType(main.groupList(g).groupType)
            ' Big-endian 16-bit fields: width 3 gives 0,3 and MoveSpeed 1.5 × 10 gives 0,15; the
            ' record is 18 bytes, so the two colors take 8 bytes between them.
            Dim want As New List(Of Byte) From {0, 3, 0, 15}   ' 3 fixtures wide, 1.5 s in tenths
            want.AddRange(Common.putColorData(pt, wave.MoveColor, 7))
            want.AddRange(Common.putColorData(pt, wave.AfterColor, 9))
            ' Fades are in tenths too: 0.5 × 10 = 5 and 2.0 × 10 = 20; DirInfo 1 gives the 1.
            want.AddRange({0, 5, 0, 20, 1, 0})                   ' fade in 0.5 s, fade out 2 s, descending
            Assert.Equal(want.ToArray(), dat.Take(18).ToArray())
            ' The file holds whole 18-byte records, and every byte after the first record must be
            ' zero.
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

            ' Starting playback numbers the waves from 0 in list order and fills each EffectData
            ' with one 18-byte record.
            CallPrivate(main, "SimulationControlPanel_playButtonClick", main, EventArgs.Empty)
            Try
                Assert.Equal({0, 1}, {first.EffectId, second.EffectId})
                Assert.Equal(18, second.EffectData.Count)
                ' The FdsTimer ticks off the UI thread and the tick Invokes back to advance playback.
                Dim sw = Stopwatch.StartNew()
                ' DoEvents pumps the message loop so the timer's Invoke can run here; the loop
                ' gives up after 3 seconds.
                While main.simulateTotalCounter < 2 AndAlso sw.ElapsedMilliseconds < 3000
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
                Assert.True(main.simulateTotalCounter >= 2)
            Finally
                ' Stopping in Finally keeps the timer from ticking on after a failed assertion
                ' while main is disposed.
                CallPrivate(main, "stopSimulateTimer", False)
            End Try
        End Using
    End Sub

End Class
