' ProgramObject, a pattern's list of effects: its copy keeps each effect's type and properties. A
' rainbow's colour steps share its length.
Public Class ProgramObjectTests

    <Fact>
    Public Sub CopyColorObjectListKeepsEachEffectWithItsOwnProperties()
        Dim program As New ProgramObject()
        Dim chase As New ChaseEffect(0, 1000)
        chase.FixtureWidth = 3
        Dim flash As New RandomFlashEffect(1000, 2000)
        program.colorObjectList.Add(chase)
        program.colorObjectList.Add(flash)

        Dim copy = program.copyColorObjectList()

        Assert.IsType(Of ChaseEffect)(copy(0))
        Assert.NotSame(chase, copy(0))
        Assert.Equal(3, CType(copy(0), ChaseEffect).FixtureWidth)
        Assert.IsType(Of RandomFlashEffect)(copy(1))
        Assert.Equal(2000, CType(copy(1), RandomFlashEffect).EndTime)
    End Sub

    <Fact>
    Public Sub RainbowStepsAreRoundedAndNoneRunsPastItsEnd()
        Dim steps = Function(length As Integer, colours As Integer)
                        Dim rainbow As New RainbowEffect(0, length)
                        rainbow.setColorNum(colours)
                        rainbow.updateDataEffect(1)
                        Return rainbow.DataEffect.Select(Function(s) s.Duration)
                    End Function
        Assert.Equal({4, 4, 3}, steps(11, 3))
        ' Rounded up, six steps of 2 would leave the seventh -1.
        Assert.Equal({1, 1, 1, 1, 1, 1, 5}, steps(11, 7))
    End Sub

End Class
