' Runs a visitor over one StarUML element rather than a whole model. Each public accept overload
' stores the visitor through init, calls visitDomain on the host's domain, lets the base
' StarUMLHost traverse the element through the protected overload of the same name, and then calls
' postProcessing. With this order, a visitor such as ObjectsTransformerVisitor registers its root
' package first and resolves cross references only after everything under the element has been
' visited.
Imports StarUML


Public Class StarUMLCheckerHost
    Inherits StarUMLHost

    ''' <summary>
    ''' The package given here is passed to the base constructor as the domain.
    ''' </summary>
    Public Sub New(ByVal domain As IUMLPackage)
        'Note: AcceptModel disabled as it is a package, not a model
        MyBase.New(domain)
	End Sub


    ''' <summary>
    ''' Stores the visitor even when the element is Nothing; the caller then returns False without
    ''' visiting anything.
    ''' </summary>
    Private Function init(ByVal visitor As StarUMLVisitor, ByVal m As StarUML.IModel) As Boolean
        _visitor = visitor
        If m Is Nothing Then
            Return False
        End If
        Return True
    End Function

    Private Sub previsit()
        _visitor.visitDomain(_starDomain)
    End Sub

    Private Sub postvisit()
        _visitor.postProcessing()
    End Sub


    'Note: AcceptModel disabled as it is a package, not a model
    Public Function acceptPackage(ByVal visitor As StarUMLVisitor, ByVal pack As StarUML.IUMLPackage) As Boolean
        ' The one-argument call picks the protected forwarding overload below, not this method, so
        ' it does not recurse.
        If Not init(visitor, pack) Then Return False
        previsit()
        acceptPackage(pack)
        postvisit()
        Return True
    End Function

    Public Function acceptClass(ByVal visitor As StarUMLVisitor, ByVal claz As IUMLClass) As Boolean
        If Not init(visitor, claz) Then Return False
        previsit()
        acceptClass(claz)
        postvisit()
        Return True
    End Function


    Public Function acceptException(ByVal visitor As StarUMLVisitor, ByVal exc As IUMLException) As Boolean
        If Not init(visitor, exc) Then Return False
        previsit()
        acceptException(exc)
        postvisit()
        Return True
    End Function


    Public Function acceptInterface(ByVal visitor As StarUMLVisitor, ByVal inter As IUMLInterface) As Boolean
        If Not init(visitor, inter) Then Return False
        previsit()
        acceptInterface(inter)
        postvisit()
        Return True
    End Function

    Public Function acceptEnumeration(ByVal visitor As StarUMLVisitor, ByVal enumer As IUMLEnumeration) As Boolean
        If Not init(visitor, enumer) Then Return False
        previsit()
        acceptEnumeration(enumer)
        postvisit()
        Return True
    End Function


    Public Function acceptAssociation(ByVal visitor As StarUMLVisitor, ByVal assoc As IUMLAssociation) As Boolean
        If Not init(visitor, assoc) Then Return False
        previsit()
        acceptAssociation(assoc)
        postvisit()
        Return True
    End Function

    'Note: AcceptModel disabled as it is a package, not a model
    Protected Function acceptPackage(ByVal pack As StarUML.IUMLPackage) As Boolean
        Return MyBase.acceptPackage(pack)
    End Function

    Protected Function acceptClass(ByVal claz As IUMLClass) As Boolean
        Return MyBase.acceptClass(claz)
    End Function


    Protected Function acceptException(ByVal exc As IUMLException) As Boolean
        Return MyBase.acceptException(exc)
    End Function


    Protected Function acceptInterface(ByVal inter As IUMLInterface) As Boolean
        Return MyBase.acceptInterface(inter)
    End Function


    Protected Function acceptOperation(ByVal oper As StarUML.IUMLOperation) As Boolean
        Return MyBase.acceptOperation(oper)
    End Function


    Protected Function acceptAssociation(ByVal assoc As IUMLAssociation) As Boolean
        Return MyBase.acceptAssociation(assoc)
    End Function


    Protected Function acceptAssociationClass(ByVal assocclaz As IUMLAssociationClass) As Boolean
        Return MyBase.acceptAssociationClass(assocclaz)
    End Function

    Protected Function acceptEnumeration(ByVal eenum As IUMLEnumeration) As Boolean
        Return MyBase.acceptEnumeration(eenum)
    End Function

End Class
