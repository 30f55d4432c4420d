''' <summary>
''' Holds public fields for one item: identifiers, a Double X/Y position, an address index and two
''' colour offsets.
''' </summary>
Public Class setupObject

    Public itemId As Integer
    Public arrayIndex As Integer
    Public x As Double
    Public y As Double
    Public addrIndex As Integer
    Public colorOffset As System.Drawing.Color = System.Drawing.Color.Black
    Public colorOffsetAnother As Integer = 0    'Integer.

End Class
