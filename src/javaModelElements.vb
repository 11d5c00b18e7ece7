' Builds an in-memory Java model of classifiers that derive package names, qualified names and
' file paths from a separator-delimited Path plus shared prefixes. Interfaces and classes hold
' attributes, operations, parent interfaces and association ends. addParent sorts a parent into
' the base-class slot or the interface list, and the operation getters walk those links
' recursively. A classifier with no code-generation path of its own takes its owning package's
' path.
Imports System.Collections.ObjectModel

''' <summary>
''' Plain collection subclass, used for every member list in this model.
''' </summary>
Public Class javaModelCollection(Of TIP)
    Inherits Collection(Of TIP)

End Class

''' <summary>
''' Dictionary keyed by Guid, the same type as each element's guid field.
''' </summary>
Public Class javaModelDictionary(Of TIP)
    Inherits Dictionary(Of Guid, TIP)

End Class


Public Class JavaModelElement
    Public name As String
    Public Documentation As String
    Public Visibility As String

    Public guid As Guid
    Public Stereotype As String
End Class


Public MustInherit Class JavaClassifier
    Inherits JavaModelElement

    Public isAbstract As Boolean
    Public isFinal As Boolean
    ''' <summary>
    ''' Shared by all classifiers: PackagePrefix goes in front of each UML package name, and
    ''' PathPrefix goes in front of the package folder in FullyQualifiedPath.
    ''' </summary>
    Public Shared PackagePrefix As String = String.Empty
    Public Shared PathPrefix As String = String.Empty

    Private clsfCodeGenerationPath As String = String.Empty
    Public Owner As JavaPackage
    Public Path As String

    ''' <summary>
    ''' Nothing is stored as an empty string, so an empty string alone means "no own path" and the
    ''' getter can call Equals without a null check.
    ''' </summary>
    Public Sub setCodeGenerationPath(ByVal codeGenPath As String)
        If codeGenPath Is Nothing Then
            clsfCodeGenerationPath = String.Empty
        Else
            clsfCodeGenerationPath = codeGenPath
        End If
    End Sub

    ''' <summary>
    ''' Returns the classifier's own path if one is set; otherwise it defers to the owning package,
    ''' or returns an empty string when there is no owner.
    ''' </summary>
    Public Overridable Function getCodeGenerationPath() As String
            If clsfCodeGenerationPath.Equals(String.Empty) Then
                If Not Owner Is Nothing Then Return Owner.getCodeGenerationPath()
                Return String.Empty
            Else
                Return clsfCodeGenerationPath
            End If

    End Function

    ''' <summary>
    ''' Swaps the UML separator for the Java one and lowercases the whole result, PackagePrefix
    ''' included.
    ''' </summary>
    Public Function getJavaPackageName() As String
        Return getUMLPackageName().Replace(PluginConstants.UML_NAME_SEPARATOR, PluginConstants.JAVA_NAME_SEPARATOR).ToLower()
    End Function

    Public Function getJavaFullyQualifiedName() As String
        Return getJavaPackageName() & PluginConstants.JAVA_NAME_SEPARATOR & name

    End Function

    ''' <summary>
    ''' Path must not be Nothing. Everything before the last file separator becomes the package,
    ''' with file separators turned into UML ones and PackagePrefix joined directly in front. A Path
    ''' with no file separator yields just PackagePrefix.
    ''' </summary>
    Public Function getUMLPackageName() As String

        Dim index As Integer = Path.LastIndexOf(PluginConstants.FILE_NAME_SEPARATOR)
        If index <> -1 Then
            Return PackagePrefix + Path.Substring(0, index).Replace(PluginConstants.FILE_NAME_SEPARATOR, PluginConstants.UML_NAME_SEPARATOR)
        End If
        Return PackagePrefix

    End Function

    Public Function getUMLFullyQualifiedName() As String
        Return getUMLPackageName() & PluginConstants.UML_NAME_SEPARATOR & name
    End Function

    ''' <summary>
    ''' Splits Path at its last file separator into a lowercased folder part prefixed with
    ''' PathPrefix and a file part that keeps its case, then joins them with Path.Combine. A Path
    ''' with no separator uses PathPrefix alone as the folder.
    ''' </summary>
    Public Function FullyQualifiedPath() As String

        Dim filename As String
        Dim pack As String

        Dim index As Integer = Path.LastIndexOf(PluginConstants.FILE_NAME_SEPARATOR)

        pack = String.Empty
        filename = String.Empty

        If index <> -1 Then
            pack = Path.Substring(0, index).ToLower()
            filename = Path.Substring(index + 1)
        Else
            filename = Path
        End If

        Return System.IO.Path.Combine(PathPrefix + pack, filename)

    End Function

    Public Overridable Function isEnumeration() As Boolean
        Return False
    End Function

    Public Persistence As Persistence

End Class

Public Class javaClass
    Inherits JavaInterface

    Public BaseClass As javaClass

    ''' <summary>
    ''' javaClass derives from JavaInterface, so the class test must come first. A class parent
    ''' fills the single BaseClass slot and replaces any earlier one, an interface is appended to
    ''' Interfaces, and anything else returns False.
    ''' </summary>
    Public Overrides Function addParent(ByVal parent As JavaClassifier) As Boolean

        If TypeOf parent Is javaClass Then
            Me.BaseClass = CType(parent, javaClass)
            Return True
        End If

        If TypeOf parent Is JavaInterface Then
            Me.Interfaces.Add(CType(parent, JavaInterface))
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Suppliers are treated exactly like parents, whereas a plain interface refuses every
    ''' supplier.
    ''' </summary>
    Public Overrides Function addSupplier(ByVal supplier As JavaClassifier) As Boolean
            Return addParent(supplier)
    End Function

    ''' <summary>
    ''' Takes the base version's result (own operations plus those of all interfaces), then appends
    ''' everything the base class chain gathers. Nothing is deduplicated, so an interface reached by
    ''' two routes contributes its operations twice.
    ''' </summary>
    Public Overrides Function getAllOperations() As javaModelCollection(Of javaOperation)

        Dim result As javaModelCollection(Of javaOperation) = New javaModelCollection(Of javaOperation)
        Dim opers As javaModelCollection(Of javaOperation) = MyBase.getAllOperations()
        Dim baseOperations As javaModelCollection(Of javaOperation)
        Dim i As Integer

        For i = 0 To opers.Count - 1
            result.Add(opers(i))
        Next

        If Not BaseClass Is Nothing Then
            baseOperations = BaseClass.getAllOperations
            For i = 0 To baseOperations.Count - 1
                result.Add(baseOperations(i))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same walk as getAllOperations but leaves out this class's own Operations: interface
    ''' operations come first, then all of the base class's.
    ''' </summary>
    Public Overrides Function getAllInheritedOperations() As javaModelCollection(Of javaOperation)

        Dim result As javaModelCollection(Of javaOperation) = New javaModelCollection(Of javaOperation)
        Dim inters, baseOperations As javaModelCollection(Of javaOperation)
        Dim i, j As Integer

            If Not Interfaces Is Nothing Then
                For i = 0 To Interfaces.Count - 1
                    inters = (Interfaces(i)).getAllOperations
                    For j = 0 To inters.Count - 1
                        result.Add(inters(j))
                    Next
                Next
            End If

        If Not BaseClass Is Nothing Then
            baseOperations = BaseClass.getAllOperations
            For i = 0 To baseOperations.Count - 1
                result.Add(baseOperations(i))
            Next
        End If
        Return result
    End Function

End Class

Public Class javaDomain
    Inherits JavaPackage

    Public CodeGenerationPath As String
    Public JavaOwnerPackage As String
    Public OrderedSet As String
    Public UnorderedSet As String
    Public OrderedList As String
    Public UnorderedList As String
End Class

Public Class javaEnumeration
    Inherits JavaClassifier

    Public literals As javaModelCollection(Of javaEnumerationLiteral) = New javaModelCollection(Of javaEnumerationLiteral)

    ''' <summary>
    ''' The only override in this model, so every other classifier reports False from the base.
    ''' </summary>
    Public Overrides Function isEnumeration() As Boolean
        Return True
    End Function

End Class

Public Class JavaInterface
    Inherits JavaClassifier

    Public isClass As Boolean = False

    Public Attribs As javaModelCollection(Of javaAttibute) = New javaModelCollection(Of javaAttibute)
    Public Operations As javaModelCollection(Of javaOperation) = New javaModelCollection(Of javaOperation)
    Public Interfaces As javaModelCollection(Of JavaInterface) = New javaModelCollection(Of JavaInterface)
    Public AssocEnds As javaModelCollection(Of javaAssocEnd) = New javaModelCollection(Of javaAssocEnd)

    ''' <summary>
    ''' A class is refused before the interface test, which it would otherwise pass because
    ''' javaClass derives from JavaInterface.
    ''' </summary>
    Public Overridable Function addParent(ByVal parent As JavaClassifier) As Boolean
        If TypeOf parent Is javaClass Then
            Return False
        End If

        If TypeOf parent Is JavaInterface Then
            Me.Interfaces.Add(CType(parent, JavaInterface))
            Return True
        End If
        Return False

    End Function

    Public Overridable Function addSupplier(ByVal supplier As JavaClassifier) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' An end with an empty name gets "_" plus the lowercased referred class name; for example,
    ''' ReferedClassName "Order" gives "_order". The name must not be Nothing, and duplicate ends
    ''' are appended without any check.
    ''' </summary>
    Public Overridable Function addAssocEnd(ByVal aend As javaAssocEnd) As Boolean

        If aend.name.Equals("") Then
            aend.name = "_" & aend.ReferedClassName.ToLower
        End If

        AssocEnds.Add(aend)
        Return True

    End Function

    ''' <summary>
    ''' Own operations come first, then each parent interface's full set in Interfaces order,
    ''' gathered recursively through the whole interface hierarchy.
    ''' </summary>
    Public Overridable Function getAllOperations() As javaModelCollection(Of javaOperation)

        Dim result As javaModelCollection(Of javaOperation) = New javaModelCollection(Of javaOperation)
        Dim inters As javaModelCollection(Of javaOperation)
        Dim i, j As Integer

        If Not Operations Is Nothing Then
            For i = 0 To Operations.Count - 1
                    result.Add(Operations(i))
            Next
        End If

            If Not Interfaces Is Nothing Then
                For i = 0 To Interfaces.Count - 1
                    inters = (Interfaces(i)).getAllOperations
                    For j = 0 To inters.Count - 1
                        result.Add(inters(j))
                    Next
                Next
            End If

        Return result
    End Function

    ''' <summary>
    ''' Returns only the operations reached through parent interfaces, leaving out this element's
    ''' own Operations.
    ''' </summary>
    Public Overridable Function getAllInheritedOperations() As javaModelCollection(Of javaOperation)

        Dim result As javaModelCollection(Of javaOperation) = New javaModelCollection(Of javaOperation)
        Dim inters As javaModelCollection(Of javaOperation)
        Dim i, j As Integer

            If Not Interfaces Is Nothing Then
                For i = 0 To Interfaces.Count - 1
                    inters = (Interfaces(i)).getAllOperations
                    For j = 0 To inters.Count - 1
                        result.Add(inters(j))
                    Next
                Next
            End If

        Return result
    End Function

End Class
