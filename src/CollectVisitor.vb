' Gathers the names of all classes, interfaces and enumerations reached during a visit, and maps
' each name to every classifier that carries it. CheckStarter fills the single shared instance
' before its other visitors run, and those visitors query it with type strings. A type string is
' normalised by JavaNameMapper.verilfyType before it is compared with the names. Unnamed
' classifiers are skipped, so they can never be found by a query.
Imports System.Collections.Specialized, System.Collections
Imports StarUML, System.Collections.Generic

Public Class CollectVisitor
    Inherits StarUMLVisitor
    'Collects all relative information we need about the model into
    'several lists. 

    Private Shared _instance As CollectVisitor

    Public Shared Function Instance() As CollectVisitor
        If _instance Is Nothing Then
            _instance = New CollectVisitor
        End If
        Return _instance
    End Function

    Public Shared Sub DeleteInstance()
        _instance = Nothing
    End Sub


    'Classifiers
    Private allClasses As StringCollection = New StringCollection
    ''' <summary>
    ''' Each of these collections holds a name only once, because the visit methods check Contains
    ''' before they add.
    ''' </summary>
    Private allEnumerations As StringCollection = New StringCollection
    Private allInterfaces As StringCollection = New StringCollection
    'Classes Map. Maps names to list of classes.
    'That name was found in the model.
    'Name can be from a primitive type, classes, interfaces, etc.
    Private classesMap As Dictionary(Of String, List(Of IUMLClassifier)) = New Dictionary(Of String, List(Of IUMLClassifier))


    Protected Sub New()

    End Sub

    ''' <summary>
    ''' The same name can belong to several classifiers, for example classes with the same name in
    ''' different packages, so each name maps to a list of them.
    ''' </summary>
    Private Sub AddToClassesMap(ByRef clz As IUMLClassifier)
        Dim lis As List(Of IUMLClassifier)
        If classesMap.ContainsKey(clz.Name) Then
            lis = classesMap.Item(clz.Name)
        Else
            lis = New List(Of IUMLClassifier)
        End If

        ' The same classifier is added only once to its list, even when it is visited again.
        If Not lis.Contains(clz) Then
            lis.Add(clz)
        End If

        If classesMap.ContainsKey(clz.Name) Then
            ' The list is stored back under its name, which adds a new entry when the name was not
            ' already present.
            classesMap(clz.Name) = lis
        Else
            classesMap.Add(clz.Name, lis)
        End If
    End Sub

    Public Overrides Function visitInterface(ByVal [int] As IUMLInterface) As Boolean
        ' Interfaces and classes go into separate name lists but share one classesMap.
        If ([int].Name <> "") Then
            If Not allInterfaces.Contains([int].Name) Then
                allInterfaces.Add([int].Name)
            End If
            AddToClassesMap([int])
        End If
        Return True
    End Function

    Public Overrides Function visitClass(ByVal claz As IUMLClass) As Boolean
        If (claz.Name <> "") Then
            If Not allClasses.Contains(claz.Name) Then
                allClasses.Add(claz.Name)
            End If
            AddToClassesMap(claz)
        End If
        Return True
    End Function

    Public Overrides Function visitEnumeration(ByVal eenum As IUMLEnumeration) As Boolean
        If (eenum.Name <> "") Then
            If Not allEnumerations.Contains(eenum.Name) Then
                allEnumerations.Add(eenum.Name)
            End If
            AddToClassesMap(eenum)
        End If
        Return True
    End Function

    ''' <summary>
    ''' For a name that was never collected this returns Nothing, not an empty list, so callers must
    ''' test for it.
    ''' </summary>
    Public Function getClassifiers(ByVal name As String) As List(Of IUMLClassifier)
        If classesMap.ContainsKey(name) Then
            Return classesMap(name)
        Else
            Return Nothing
        End If
    End Function

    Private Function isClass(ByVal type As String) As Boolean
        Dim nam As String
        ' The search is a linear, case-sensitive comparison of each stored class name.
        Dim en As StringEnumerator = allClasses.GetEnumerator()
        While (en.MoveNext())
            nam = en.Current()
            If nam.Equals(type) Then
                Return True
            End If
        End While
        Return False
    End Function

    Private Function isEnum(ByVal type As String) As Boolean
        Dim nam As String
        Dim en As StringEnumerator = allEnumerations.GetEnumerator()
        While (en.MoveNext())
            nam = en.Current()
            If nam.Equals(type) Then
                Return True
            End If
        End While
        Return False
    End Function

    Public Function isEnumeration(ByVal type As String) As Boolean
        ' The type is normalised first, and a null or empty result is treated as not found.
        type = JavaNameMapper.verilfyType(type)
        If (type Is Nothing Or type = "") Then
            Return False
        End If
        Return isEnum(type)
    End Function

    Public Function isModelClass(ByVal type As String) As Boolean
        type = JavaNameMapper.verilfyType(type)
        If (type Is Nothing Or type = "") Then
            Return False
        End If
        Return isClass(type)
    End Function

    Public Function isModelInterface(ByVal type As String) As Boolean
        type = JavaNameMapper.verilfyType(type)
        If (type Is Nothing Or type = "") Then
            Return False
        End If
        Return isInterface(type)
    End Function

    Private Function isInterface(ByVal type As String) As Boolean
        Dim nam As String
        Dim en As StringEnumerator = allInterfaces.GetEnumerator()
        While (en.MoveNext())
            nam = en.Current()
            If nam.Equals(type) Then
                Return True
            End If
        End While
        Return False
    End Function

    ''' <summary>
    ''' Enumerations are not counted here; only classes and interfaces match.
    ''' </summary>
    Public Function isClassifier(ByVal type As String) As Boolean
        Return (isModelClass(type) Or isModelInterface(type))
    End Function

End Class
