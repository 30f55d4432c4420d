''' <summary>
''' Holds one undo or redo entry: an integer control type with lists of objects and integer
''' parameters.
''' </summary>
Public Class UnRedoObject

    Public Sub New()
        objectBuffer = New List(Of Object)
        parameterBuffer = New List(Of Integer)
    End Sub

    Public controlType As Integer
    Public objectBuffer As List(Of Object)
    Public parameterBuffer As List(Of Integer)

End Class
