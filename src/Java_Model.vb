' Declares the plain data classes of the Java-side model: packages, features, parameters, and the
' object, link and signal elements, each a set of public fields with no behavior. Children hold an
' Owner back-reference to their container, while containers keep javaModelCollection lists of
' children, so code that adds an element must set both sides itself. Selected holds the integer
' kind codes used to choose what to generate, check or name.
Imports StarUML

#Region "Model Elements"
''' <summary>
''' Container node that holds, besides nested packages and classifiers, the object instances, links
''' and signals of the package.
''' </summary>
Public Class JavaPackage
    Inherits JavaClassifier
    Public Subpackages As New javaModelCollection(Of JavaPackage)
    Public Classes As New javaModelCollection(Of javaClass)
    Public Enumerations As New javaModelCollection(Of javaEnumeration)
    Public Interfaces As New javaModelCollection(Of JavaInterface)
    'for objects
    Public Objects As New javaModelCollection(Of JavaObject)
    Public Links As New javaModelCollection(Of JavaLink)
    'signals goes here
    Public Signals As New javaModelCollection(Of JavaSignal)

End Class


Public Class javaEnumerationLiteral
    Inherits JavaModelElement
End Class

Public MustInherit Class javaFeature
    Inherits JavaModelElement

    Public IsFinal As Boolean
    Public IsStatic As Boolean
    ''' <summary>
    ''' Back-reference to the containing classifier, typed as JavaInterface.
    ''' </summary>
    Public Owner As JavaInterface
End Class


Public Class javaAttibute
    Inherits javaFeature
    Public Type As String
    ''' <summary>
    ''' Type keeps the type only as a name string, while this field and TemplateType hold resolved
    ''' classifier references.
    ''' </summary>
    Public RealTypeAndNotTypeNameAsItIsTypeAttribute As JavaClassifier
    Public TemplateType As JavaClassifier
    Public InitialValue As String
End Class

Public Class javaOperation
    Inherits javaFeature
    Public IsAbstract As Boolean
    Public isSynchronized As Boolean
    Public InputParemeters As New javaModelCollection(Of javaParameter)
    Public ReturnParameter As javaParameter
    Public ThrowsStatement As New javaModelCollection(Of JavaClassifier)
    ''' <summary>
    ''' False unless set, so a new operation starts without a body.
    ''' </summary>
    Public HasBody As Boolean = False
End Class

'for objects
Public Class JavaLink
    Inherits JavaModelElement
    Public Owner As JavaPackage
    Public OwnerObject As JavaObject
    Public Object1 As JavaObject
    Public Object2 As JavaObject
    Public AssocEnd1 As javaAssocEnd
    Public AssocEnd2 As javaAssocEnd
    Public Slot1 As String
    Public Slot2 As String
    Public hop As String
    Public downcast As String
End Class

Public Class JavaObject
    Inherits JavaModelElement
    Public _myClass As javaClass
    Public classifierPathName As String
    Public Owner As JavaPackage
    Public AttributeLinks As New javaModelCollection(Of JavaObjectAttribute)
    ''' <summary>
    ''' Nothing by default; set for an object nested inside another object.
    ''' </summary>
    Public OwnerObject As JavaObject = Nothing
    Public nestedObjects As New javaModelCollection(Of JavaObject)
    Public nestedLinks As New javaModelCollection(Of JavaLink)
End Class

Public Class JavaObjectAttribute
    Inherits JavaModelElement
    ''' <summary>
    ''' When True, the enumeration field refers to the enumeration type of this attribute.
    ''' </summary>
    Public isEnumeration As Boolean = False
    Public enumeration As javaEnumeration
    Public Type As String
    Public Value As String
    Public Owner As JavaObject
End Class

'signal goes here
Public Class JavaSignal
    Inherits JavaModelElement
    Public Owner As JavaPackage
    Public Client As JavaObject
    Public Supplier As JavaObject
    Public _event As String
    Public _signal As String
    Public _parametar As String
End Class


Public Class javaParameter
    Inherits JavaModelElement
    Public Type As String
    Public RealTypeAndNotTypeNameAsItIsTypeAttribute As JavaClassifier
    Public TemplateType As JavaClassifier
    Public Owner As javaOperation
End Class


Class Selected
    ''' <summary>
    ''' Kind codes passed to generateSelected, CheckStarter.checkSelected and autoNameSelected; they
    ''' are plain Integers rather than an Enum, so any integer compiles where a kind is expected.
    ''' </summary>
    Public Shared sModel As Integer = 0
    Public Shared sPackage As Integer = 1
    Public Shared sClass As Integer = 2
    Public Shared sInterface As Integer = 3
    Public Shared sException As Integer = 4
    Public Shared sEnumeration As Integer = 5
    Public Shared sAssociation As Integer = 6
End Class

#End Region
