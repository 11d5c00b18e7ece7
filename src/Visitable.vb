''' <summary>
''' Abstract root for anything that can lead a StarUMLVisitor through accept.
''' </summary>
Public MustInherit Class Visitable

    Public MustOverride Function accept(ByVal visitor As StarUMLVisitor) As Boolean

End Class
