' Drives a depth-first walk over a StarUML model and calls a StarUMLVisitor for each element it
' reaches. accept stores the visitor, reports the model, recurses through packages starting at the
' model root, and calls postProcessing once when the whole tree has been visited. That lets
' visitors collect elements during the walk and resolve references between them afterwards.
' Package contents are dispatched on the element's class-name string. Classes, exceptions and
' interfaces descend into attributes, operations and parameters, while associations and links
' report two ends each. The Boolean results of visitor calls are never read.
Imports StarUML

Public Class StarUMLHost : Inherits Visitable

    Protected _starDomain As IUMLModel
    ''' <summary>
    ''' Set by accept and used by every accept* helper, so the helpers only work when called during
    ''' accept.
    ''' </summary>
    Protected _visitor As StarUMLVisitor

    Public Sub New(ByVal domain As IUMLModel)
        _starDomain = domain
    End Sub

#Region "Visitable Members"

    ''' <summary>
    ''' NotOverridable keeps the walk order fixed for subclasses. A missing model returns False
    ''' before any visitor method runs, including postProcessing.
    ''' </summary>
    Public NotOverridable Overrides Function accept(ByVal visitor As StarUMLVisitor) As Boolean
        _visitor = visitor

        'if _starDomain is empty 
        If (_starDomain Is Nothing) Then Return False

        ' Accept Domain
        _visitor.visitDomain(_starDomain)

        ' The model itself is walked as the root package, so its owned elements are handled like
        ' those of any package.
        Me.acceptPackage(_starDomain)

        ' Runs only after the whole tree has been walked, so the visitor holds every collected
        ' element at this point.
        _visitor.postProcessing()

        Return True
    End Function

#End Region

    Protected Function acceptPackage(ByVal pack As IUMLPackage) As Boolean

        ' Accept Package
        _visitor.visitPackage(pack)

        ' Visit all elements in Package
        For i As Integer = 0 To pack.GetOwnedElementCount() - 1
            Dim el As IUMLModelElement = pack.GetOwnedElementAt(i)

            ' Class names not listed here fall through the Select and are skipped. Generalizations
            ' and realizations go straight to the visitor with no child walk.
            Select Case el.GetClassName()
                Case "UMLPackage"
                    Dim subpack As IUMLPackage = el
                    ' Recursing here visits a subpackage's whole contents before the next sibling
                    ' element.
                    Me.acceptPackage(subpack)
                    Exit Select
                Case "UMLClass"
                    Dim clasz As IUMLClass = el
                    Me.acceptClass(clasz)
                    Exit Select
                Case "UMLException"
                    Dim exc As IUMLException = el
                    Me.acceptException(exc)
                    Exit Select
                Case "UMLInterface"
                    Dim inter As IUMLInterface = el
                    Me.acceptInterface(inter)
                    Exit Select
                Case "UMLAssociation"
                    Dim assoc As IUMLAssociation = el
                    Me.acceptAssociation(assoc)
                    Exit Select
                Case "UMLAssociationClass"
                    Dim assocClazz As IUMLAssociationClass = el
                    Me.acceptAssociationClass(assocClazz)
                    Exit Select
                Case "UMLEnumeration"
                    Dim eenum As IUMLEnumeration = el
                    Me.acceptEnumeration(eenum)
                    Exit Select
                Case "UMLGeneralization"
                    Dim gener As IUMLGeneralization = el
                    _visitor.visitGeneralization(gener)
                    Exit Select
                Case "UMLRealization"
                    Dim real As IUMLRealization = el
                    _visitor.visitRealization(real)
                    Exit Select
                Case "UMLObject"
                    Dim obj As IUMLObject = el
                    Me.acceptObject(obj)
                    Exit Select
                Case "UMLLink"
                    Dim lnk As IUMLLink = el
                    Me.acceptLink(lnk)
                    Exit Select
                Case "UMLDependency"
                    Dim dep As IUMLDependency = el
                    Me.acceptDependency(dep)
                    Exit Select
            End Select

        Next

    End Function

    Protected Function acceptClass(ByVal claz As IUMLClass) As Boolean

        'Accept class
        _visitor.visitClass(claz)

        ' Visit all attributes
        For i As Integer = 0 To claz.GetAttributeCount() - 1
            Dim attr As IUMLAttribute = claz.GetAttributeAt(i)
            _visitor.visitAttribute(attr)
        Next

        ' Visit all operations
        For i As Integer = 0 To claz.GetOperationCount() - 1
            Dim oper As IUMLOperation = claz.GetOperationAt(i)
            Me.acceptOperation(oper)
        Next

    End Function

    Protected Function acceptException(ByVal exc As IUMLException) As Boolean

        'Accept exception
        _visitor.visitException(exc)

        ' Visit all attributes
        For i As Integer = 0 To exc.GetAttributeCount() - 1
            Dim attr As IUMLAttribute = exc.GetAttributeAt(i)
            _visitor.visitAttribute(attr)
        Next

        ' Visit all operations
        For i As Integer = 0 To exc.GetOperationCount() - 1
            Dim oper As IUMLOperation = exc.GetOperationAt(i)
            Me.acceptOperation(oper)
        Next

    End Function

    Protected Function acceptInterface(ByVal inter As IUMLInterface) As Boolean

        ' Accept interface
        _visitor.visitInterface(inter)

        ' Visit all attributes
        For i As Integer = 0 To inter.GetAttributeCount() - 1
            _visitor.visitAttribute(inter.GetAttributeAt(i))
        Next

        ' Visit all operations
        For i As Integer = 0 To inter.GetOperationCount() - 1
            Me.acceptOperation(inter.GetOperationAt(i))
        Next

    End Function

    Protected Function acceptOperation(ByVal oper As IUMLOperation) As Boolean

        ' Accept Operation
        _visitor.visitOperation(oper)

        ' Visit all parameters
        For i As Integer = 0 To oper.GetParameterCount() - 1
            Dim param As IUMLParameter = oper.GetParameterAt(i)
            _visitor.visitParameter(param)
        Next

    End Function

    Protected Function acceptAssociation(ByVal assoc As IUMLAssociation) As Boolean

        ' Accept Association
        _visitor.visitAssociation(assoc)

        ' Accept Association End
        _visitor.visitAssociationEnd(assoc.GetConnectionAt(0))
        ' Only connections 0 and 1 are visited, so an association is treated as binary.
        _visitor.visitAssociationEnd(assoc.GetConnectionAt(1))

    End Function

    Protected Function acceptAssociationClass(ByVal assocclaz As IUMLAssociationClass) As Boolean

        ' Accept Association Class
        _visitor.visitAssociationClass(assocclaz)

        ' Accept nested association and class
        _visitor.visitAssociation(assocclaz.AssociationSide)
        ' Both sides go directly to the visitor, so the association ends and the class side's
        ' attributes and operations are not walked here.
        _visitor.visitClass(assocclaz.ClassSide)

    End Function

    Protected Function acceptEnumeration(ByVal eenum As IUMLEnumeration) As Boolean

        ' Accept Enumeration
        _visitor.visitEnumeration(eenum)

        ' Accept enumeration Literals
        For i As Integer = 0 To eenum.GetLiteralCount() - 1
            _visitor.visitEnumerationLiteral(eenum.GetLiteralAt(i))
        Next

    End Function

    Protected Function acceptObject(ByVal obj As IUMLObject) As Boolean

        ' Accept Object
        _visitor.visitObject(obj)

    End Function

    Protected Function acceptLink(ByVal lnk As IUMLLink) As Boolean

        ' Accept Link
        _visitor.visitLink(lnk)

        ' Accept Link End
        _visitor.visitLinkEnd(lnk.GetConnectionAt(0))
        ' As with associations, only the first two link ends are reported.
        _visitor.visitLinkEnd(lnk.GetConnectionAt(1))

    End Function

    Protected Function acceptDependency(ByVal dep As IUMLDependency) As Boolean

        ' Accept Dependency
        _visitor.visitDependency(dep)

    End Function

End Class
