''' <summary>
''' A group of fixtures. groupType and anotherType stay -1 (no fixture) until the first fixture
''' added gives them its attribute.
''' </summary>
Public Class groupObject
    Public id As Integer
    ' Written to the project file as a 20-byte field.
    Public name As String
    Public groupType As Integer = -1
    Public anotherType As Integer = -1
    Public items As New List(Of setupObject)
    ' Number of fixtures sent to the controller, counted by createGroupBinary.
    Public enableFixtureNum As Integer

    ''' <summary>
    ''' Orders the fixtures by DMX address, those without an address (-1) last. The controller gets
    ''' only addressed fixtures (createGroupSetupBinary skips the rest), so they keep the same
    ''' positions there as in the simulation. Fixtures on the same address keep their order.
    ''' </summary>
    Public Sub sortItems()
        Dim sorted As List(Of setupObject) = items.OrderBy(Function(o) If(o.addrIndex = -1, Integer.MaxValue, o.addrIndex)).ToList()
        items.Clear()
        items.AddRange(sorted)
    End Sub
End Class
