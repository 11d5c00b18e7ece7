''' <summary>
''' Holds one association end: the referred classifier by name and object, a multiplicity that
''' defaults to "*", and ordering, uniqueness and navigability flags.
''' </summary>
Public Class javaAssocEnd
    Inherits JavaModelElement

    Public ReferedClassName As String
    Public ReferedClassObject As JavaClassifier
    Public Multiplicity As String = "*"

    Public Ordered As Boolean = False
    Public Unique As Boolean = False

    Public CustomCollectionName As String = Nothing

    Public IsNavigable As Boolean

End Class
