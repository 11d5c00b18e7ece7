' Base visitor in which every method does nothing and returns True, so a subclass overrides only
' the element kinds it needs. StarUMLHost calls these methods during its model walk and calls
' postProcessing once at the end.
Imports StarUML

Public Class StarUMLVisitor

    ''' <summary>
    ''' Called first, with the model, before any of the model's contents.
    ''' </summary>
    Public Overridable Function visitDomain(ByVal domain As IUMLModel) As Boolean
        Return True
    End Function

    Public Overridable Function visitPackage(ByVal pack As IUMLPackage) As Boolean
        Return True
    End Function

    Public Overridable Function visitClass(ByVal claz As IUMLClass) As Boolean
        Return True
    End Function

    Public Overridable Function visitException(ByVal claz As IUMLException) As Boolean
        Return True
    End Function

    Public Overridable Function visitInterface(ByVal inter As IUMLInterface) As Boolean
        Return True
    End Function

    Public Overridable Function visitOperation(ByVal oper As IUMLOperation) As Boolean
        Return True
    End Function

    Public Overridable Function visitAssociation(ByVal assoc As IUMLAssociation) As Boolean
        Return True
    End Function

    Public Overridable Function visitAssociationClass(ByVal assocclaz As IUMLAssociationClass) As Boolean
        Return True
    End Function

    Public Overridable Function visitEnumeration(ByVal enumer As IUMLEnumeration) As Boolean
        Return True
    End Function

    Public Overridable Function visitGeneralization(ByVal gen As IUMLGeneralization) As Boolean
        Return True
    End Function

    Public Overridable Function visitRealization(ByVal real As IUMLRealization) As Boolean
        Return True
    End Function

    Public Overridable Function visitAttribute(ByVal attrib As IUMLAttribute) As Boolean
        Return True
    End Function

    Public Overridable Function visitParameter(ByVal param As IUMLParameter) As Boolean
        Return True
    End Function

    Public Overridable Function visitAssociationEnd(ByVal assocEnd As IUMLAssociationEnd) As Boolean
        Return True
    End Function

    Public Overridable Function visitEnumerationLiteral(ByVal enumerLit As IUMLEnumerationLiteral) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' StarUMLHost calls this only for objects owned directly by a package; nested objects are
    ''' reached only if an override recurses into them.
    ''' </summary>
    Public Overridable Function visitObject(ByVal obj As IUMLObject) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Not called by StarUMLHost; it runs only when a visitObject override forwards slots, as
    ''' ObjectsTransformerVisitorSpecific does.
    ''' </summary>
    Public Overridable Function visitAttributeLink(ByVal attrLnk As IUMLAttributeLink) As Boolean
        Return True
    End Function

    Public Overridable Function visitLink(ByVal lnk As IUMLLink) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' StarUMLHost calls this twice per link, for connections 0 and 1, right after visitLink.
    ''' </summary>
    Public Overridable Function visitLinkEnd(ByVal lnkEnd As IUMLLinkEnd) As Boolean
        Return True
    End Function

    Public Overridable Function visitNestedObject(ByVal instance As IUMLInstance) As Boolean
        Return True
    End Function

    Public Overridable Function visitDependency(ByVal dep As IUMLDependency) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Called once after the full walk; override it to build results that need every element
    ''' already collected.
    ''' </summary>
    Public Overridable Function postProcessing() As Boolean
        Return True
    End Function
End Class
