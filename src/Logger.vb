''' <summary>
''' Holds process-wide error and warning lists as shared instances of a private AbstractStringList
''' subclass, and the private constructor leaves the shared accessors as the only way in.
''' </summary>
Public Class Logger
    Private Class ImplementedStringList
            Inherits AbstractStringList
    End Class

    Private Shared _Errors As New ImplementedStringList
    Private Shared _Warnings As New ImplementedStringList

    Private Sub New()
        'cannot be instanciated
    End Sub


    Public Shared Function Errors() As AbstractStringList
        Return _Errors
    End Function


    Public Shared Function Warnings() As AbstractStringList
        Return _Warnings
    End Function

End Class
