''' <summary>
''' Pairs a preserve section's marker value with its indent level.
''' </summary>
Public Class PreserveSectionMarker
    Public value As String
    Public indent As Integer
    Public Sub New(ByVal v As String, ByVal i As Integer)
        value = v
        indent = i
    End Sub
End Class
