''' <summary>
''' Holds a pie slice's start and end angles; AngleSize is their absolute difference, so 90 and 30
''' give 60.
''' </summary>
Public Class PieParam

    Public StartAngle As Single
    Public EndAngle As Single
    Public AngleSize As Single

    Public Sub New(ByVal sa As Single, ByVal a As Single)
        StartAngle = sa
        EndAngle = a
        AngleSize = Math.Max(EndAngle, StartAngle) - Math.Min(EndAngle, StartAngle)
    End Sub

End Class
