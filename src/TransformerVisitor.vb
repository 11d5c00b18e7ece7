' Walks a StarUML model through visitor callbacks and builds a matching Java model for code
' generation. Element visits create one Java element each, fill it from the UML element, attach it
' to its owner and, for packages and classifiers, index it by a GUID decoded from the base64
' identifier. Generalizations, realizations and associations are only queued during the walk and
' resolved in postProcessing, once every classifier is indexed. Classifiers whose package was not
' yet indexed are queued and get their owner last. visitDomain must come before packages, and an
' operation or enumeration before its parameters or literals.
Option Explicit On
Imports StarUML
Imports System
Imports System.Collections.Generic

Public Class TransformerVisitor
    Inherits StarUMLVisitor


    ' --- static data
    Public Shared validClassIDChars As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    Private _externalDomains As New javaModelCollection(Of javaDomain)
    ''' <summary>
    ''' Holds classes and exceptions as well as interfaces, keyed by decoded GUID. Operations,
    ''' attributes and all post-processing steps find owners and participants here.
    ''' </summary>
    Private _interfaces As javaModelDictionary(Of JavaInterface)
    Private _enumerations As javaModelDictionary(Of javaEnumeration)
    ''' <summary>
    ''' Also holds the domain itself, so classifiers owned directly by the model resolve it as their
    ''' owner package.
    ''' </summary>
    Private _packages As javaModelDictionary(Of JavaPackage)

    ' Classifiers with Owners that can't be found
    ' immediately; to be taken care of before post-processing
    Private _missingOwners As New List(Of JavaClassifier)
    ' we save GUID of missing owner also
    Private _missingOwnerGUIDs As New List(Of Guid)

    ''' <summary>
    ''' Set by visitOperation and read by visitParameter, so each parameter attaches to the
    ''' operation visited just before it.
    ''' </summary>
    Private _currOperation As javaOperation

    ' This attribute is used for creating enum literals
    Private _currEnumeration As javaEnumeration

    ' We cannot process generalizations, realizations, associations and
    ' multiplicity in visit methods, since some classifiers may not be
    ' parsed by that time. So, they have to go into postProcessing()
    Private _generalizations As New List(Of IUMLGeneralization)
    Private _realizations As New List(Of IUMLRealization)
    Private _associations As New List(Of IUMLAssociation)

    ''' <summary>
    ''' Root of the Java model, created in the constructor, filled by visitDomain and returned by
    ''' getJavaDomain.
    ''' </summary>
    Private _spdom As javaDomain

#Region "public intrface"
    Public Sub New()
        _interfaces = New javaModelDictionary(Of JavaInterface)
        _enumerations = New javaModelDictionary(Of javaEnumeration)
        _packages = New javaModelDictionary(Of JavaPackage)
        _spdom = New javaDomain
    End Sub

    Public Overrides Function visitDomain(ByVal starDomain As IUMLModel) As Boolean
        ' isValidDomain creates the output folder or throws, so an unusable generation path stops
        ' the walk before anything is built.
        If (Not isValidDomain(starDomain)) Then
            Return False
            ' We stop processing if the Domain is not a valid Domain for transformation
        End If

        setBasicFields(_spdom, starDomain)
        _spdom.Owner = Nothing
        _spdom.isFinal = starDomain.IsLeaf
        _spdom.isAbstract = starDomain.IsAbstract
        _spdom.CodeGenerationPath = TaggedValueFetcher.CodeGenerationPath()
        _spdom.JavaOwnerPackage = TaggedValueFetcher.JavaOwnerPackage()
        _spdom.OrderedSet = TaggedValueFetcher.OrderedSet()
        _spdom.UnorderedSet = TaggedValueFetcher.UnorderedSet()
        _spdom.OrderedList = TaggedValueFetcher.OrderedList()
        _spdom.UnorderedList = TaggedValueFetcher.UnorderedList()
        _spdom.Path = "" 'We begin from root package
        _spdom.Documentation = starDomain.Documentation
        ' Registering the domain as a package lets setClassifierFields resolve top-level packages
        ' and classifiers against it.
        _packages.Add(_spdom.guid, _spdom)
        Return True
    End Function

    Public Overrides Function visitPackage(ByVal pack As IUMLPackage) As Boolean
        ' A package already indexed under the same GUID is skipped, so a repeated visit adds no
        ' duplicate subpackage.
        If (Not _packages.ContainsKey(base64toRegistryGuid(pack.GetGuid()))) Then
            Dim npack As New JavaPackage
            setBasicFields(npack, pack)
            setClassifierFields(npack, pack)
            npack.setCodeGenerationPath(pack.GetTaggedValueAsString( _
                "UMLStandard", "Default", "Implementation"))
            npack.Documentation = pack.Documentation
            ' Relies on setClassifierFields having set Owner from a parent package that was
            ' already indexed.
            npack.Owner.Subpackages.Add(npack)
            _packages.Add(npack.guid, npack)
        End If
        Return True
    End Function

    Public Overrides Function visitClass(ByVal claz As IUMLClass) As Boolean
        Dim nclaz As New javaClass
        setBasicFields(nclaz, claz)
        setClassifierFields(nclaz, claz)
        nclaz.setCodeGenerationPath(claz.GetTaggedValueAsString( _
           "UMLStandard", "Default", "Implementation"))
        ' The extension is appended after setClassifierFields combined the owner path and the
        ' name.
        nclaz.Path = nclaz.Path + ".java"
        nclaz.Documentation = claz.Documentation
        ' A class without a stereotype gets an empty string, not Nothing.
        If (claz.GetStereotype() Is Nothing) Then
            nclaz.Stereotype = ""
        Else
            nclaz.Stereotype = claz.GetStereotype().Name
        End If
        nclaz.BaseClass = Nothing
        nclaz.isClass = True
        nclaz.Owner.Classes.Add(nclaz) ' Adds class to all classes
        ' Sharing this index with interfaces is what lets operations, attributes, generalizations
        ' and associations find classes by GUID.
        _interfaces.Add(nclaz.guid, nclaz) ' that is, to both
        Return True
    End Function

    Public Overrides Function visitException(ByVal exc As IUMLException) As Boolean
        Dim nclaz As New javaClass
        setBasicFields(nclaz, exc)
        setClassifierFields(nclaz, exc)
        nclaz.setCodeGenerationPath(exc.GetTaggedValueAsString( _
           "UMLStandard", "Default", "Implementation"))
        nclaz.Path = nclaz.Path + ".java"
        nclaz.Documentation = exc.Documentation
        nclaz.BaseClass = Nothing
        nclaz.isClass = True
        ' Defaults to exception and is replaced by the element's own stereotype name when that is
        ' not Nothing.
        nclaz.Stereotype = "exception"
        If (exc.StereotypeName IsNot Nothing) Then
            nclaz.Stereotype = exc.StereotypeName
        End If
        nclaz.Owner.Classes.Add(nclaz) ' Adds exception to all classes 
        _interfaces.Add(nclaz.guid, nclaz) 'that is, to both
        Return True
    End Function

    Public Overrides Function visitInterface(ByVal inter As IUMLInterface) As Boolean
        Dim ninter As New JavaInterface
        setBasicFields(ninter, inter)
        setClassifierFields(ninter, inter)
        ninter.setCodeGenerationPath(inter.GetTaggedValueAsString( _
           "UMLStandard", "Default", "Implementation"))
        ninter.Path = ninter.Path + ".java"
        ninter.Documentation = inter.Documentation
        ' isClass is not set here, unlike for classes; visitOperation and
        ' checkAssociationParticipants use isClass to tell classes from interfaces.
        ninter.Owner.Interfaces.Add(ninter)
        _interfaces.Add(ninter.guid, ninter)
        Return True
    End Function

    Public Overrides Function visitEnumeration(ByVal eenum As IUMLEnumeration) As Boolean
        Dim nenum As New javaEnumeration
        setBasicFields(nenum, eenum)
        setClassifierFields(nenum, eenum)
        nenum.setCodeGenerationPath(eenum.GetTaggedValueAsString( _
           "UMLStandard", "Default", "Implementation"))
        nenum.Path = nenum.Path + ".java"
        nenum.Documentation = eenum.Documentation
        ' Remembered so that the literals visited next are added to this enumeration.
        _currEnumeration = nenum
        nenum.Owner.Enumerations.Add(nenum)
        ' Enumerations are indexed apart from _interfaces, so owner and participant lookups made
        ' there do not find them.
        _enumerations.Add(nenum.guid, nenum)

        Return True
    End Function

    Public Overrides Function visitOperation(ByVal oper As IUMLOperation) As Boolean
        Dim noper As New javaOperation
        setBasicFields(noper, oper)
        noper.Documentation = oper.Documentation
        noper.IsFinal = oper.IsLeaf
        noper.IsAbstract = oper.IsAbstract
        ' Classifier scope in UML maps to static, and guarded call concurrency maps to
        ' synchronized.
        noper.IsStatic = oper.OwnerScope.Equals(UMLScopeKind.skClassifier)
        noper.isSynchronized = oper.Concurrency.Equals(UMLCallConcurrencyKind.cckGuarded)

        ' Each raised signal becomes a detached javaClass used only as a throws entry; it is not
        ' added to any package's class list or to _interfaces.
        For i As Integer = 0 To oper.GetRaisedSignalCount() - 1
            Dim starClassifier As IUMLSignal = oper.GetRaisedSignalAt(i)
            Dim exceptionClass As JavaClassifier = New javaClass
            setBasicFields(exceptionClass, starClassifier)
            setClassifierFields(exceptionClass, starClassifier)
            exceptionClass.Documentation = starClassifier.Documentation
            noper.ThrowsStatement.Add(exceptionClass)
        Next

        _currOperation = noper
        ' The owning classifier must already be indexed in _interfaces, so classifiers have to be
        ' visited before their operations.
        noper.Owner = _interfaces(base64toRegistryGuid _
            (oper.Owner.GetGuid()))
        ' An operation whose owner has isClass false, that is an interface, is forced abstract
        ' whatever the UML flag says.
        If (Not noper.Owner.isClass) Then
            noper.IsAbstract = True
        End If

        ' Unnamed operations are numbered by position: with two operations already on the owner,
        ' this one becomes operation3.
        If (noper.name.Equals(String.Empty)) Then
            noper.name = "operation" & (noper.Owner.Operations.Count + 1)
        End If

        noper.Owner.Operations.Add(noper)
        Return True
    End Function

    Public Overrides Function visitAssociation(ByVal assoc As IUMLAssociation) As Boolean
        _associations.Add(assoc)
        Return True
    End Function

Public Overrides Function visitAssociationClass(ByVal assocclaz As IUMLAssociationClass) As Boolean
        ' Association classes add nothing to the Java model.
        Return True
    End Function

    Public Overrides Function visitGeneralization(ByVal gen As IUMLGeneralization) As Boolean
        _generalizations.Add(gen)
        Return True
    End Function

    Public Overrides Function visitRealization(ByVal real As IUMLRealization) As Boolean
        _realizations.Add(real)
        Return True
    End Function

    ''' <summary>
    ''' A Java type in the unnamed package cannot be imported from a named package, so such a
    ''' reference is fatal. A Nothing type passes, as does a reference where both sides are unnamed
    ''' or the type is in a named package.
    ''' </summary>
    Protected Sub CheckTypeReferencing(ByRef type As JavaClassifier, ByRef clazz As JavaClassifier)
        If (Not type Is Nothing) Then
            Dim typeInUnnamedPackage As Boolean
            Dim clazzInNamedPackage As Boolean
            typeInUnnamedPackage = type.getJavaPackageName() Is Nothing _
                   Or type.getJavaPackageName().Equals(String.Empty)
            clazzInNamedPackage = Not (clazz.getJavaPackageName() Is Nothing _
                Or clazz.getJavaPackageName().Equals(String.Empty))

            ' Example: an unpackaged type Money used from com.shop.Order throws; Money used from
            ' another unpackaged class passes.
            If (typeInUnnamedPackage And clazzInNamedPackage) Then

                Throw New FatalException("ERROR: Type [" +
                type.name + "], defined in an unnamed package is referenced " +
                "from class [" + clazz.getJavaFullyQualifiedName() + "]!")
            End If
        End If
    End Sub

    Public Overrides Function visitAttribute(ByVal attrib As IUMLAttribute) As Boolean
        Dim nattr As New javaAttibute
        setBasicFields(nattr, attrib)
        nattr.Documentation = attrib.Documentation
        ' Without a model type, the textual type expression is kept, and a collection expression
        ' also records its element classifier as TemplateType.
        If (attrib.Type_ Is Nothing) Then
            nattr.Type = attrib.TypeExpression
            nattr.TemplateType = checkAndAddTemplateType(nattr.Type)
        Else
            nattr.Type = attrib.Type_.Name
            ' Both the plain type name and a classifier object for the type are kept; the object
            ' is what the package check below inspects.
            nattr.RealTypeAndNotTypeNameAsItIsTypeAttribute = GetJavaClassifierAca(attrib.Type_)
            nattr.Documentation = attrib.Documentation
        End If
        ' A missing type falls back to the default type name and gets no initial value. A
        ' boolean's initial value is lowercased, so True becomes true, and an empty one is
        ' skipped. Any other type copies the value as given.
        If (nattr.Type Is Nothing) Then
            nattr.Type = JavaNameMapper.getDefaultTypeName()
        ElseIf (nattr.Type.Equals("boolean")) Then
            If (attrib.InitialValue <> Nothing) Then
                nattr.InitialValue = attrib.InitialValue.ToLower
            End If
        Else
            nattr.InitialValue = attrib.InitialValue
        End If

        ' The multiplicity text is appended to the type name, so int with multiplicity 0..*
        ' becomes int[0..*].
        If (Not attrib.Multiplicity Is Nothing) Then
            nattr.Type += "[" + attrib.Multiplicity + "]"
        End If

        nattr.IsStatic = attrib.OwnerScope.Equals(UMLScopeKind.skClassifier)
        ' Frozen changeability maps to final; other kinds leave IsFinal as it was.
        If (attrib.Changeability.Equals(UMLChangeableKind.ckFrozen)) Then
            nattr.IsFinal = True
        End If

        nattr.Owner = _interfaces(base64toRegistryGuid _
            (attrib.Owner.GetGuid()))
        ' A type copy whose package was not indexed when it was built sits in _missingOwners with
        ' no Owner assigned, so the package check is skipped for it.
        If Not _missingOwners.Contains(nattr.RealTypeAndNotTypeNameAsItIsTypeAttribute) Then

            CheckTypeReferencing(nattr.RealTypeAndNotTypeNameAsItIsTypeAttribute, nattr.Owner)
        End If

        ' Unnamed attributes are numbered by position, so the first unnamed attribute on an owner
        ' with none yet becomes attribute1.
        If (nattr.name.Equals(String.Empty)) Then
            nattr.name = "attribute" & (nattr.Owner.Attribs.Count + 1)
        End If

        nattr.Owner.Attribs.Add(nattr)

        Return True
    End Function

    Public Overrides Function visitParameter(ByVal param As IUMLParameter) As Boolean
        Dim npar As New javaParameter
        setBasicFields(npar, param)
        npar.Documentation = param.Documentation
        ' Without a model type, the type expression is used, or the default type name when there
        ' is none, before collection element types are resolved as for attributes.
        If (param.Type_ Is Nothing) Then
            npar.Type = param.TypeExpression
            If (param.TypeExpression Is Nothing) Then
                npar.Type = JavaNameMapper.getDefaultTypeName()
            End If
            npar.TemplateType = checkAndAddTemplateType(npar.Type)
        Else
            npar.Type = param.Type_.Name
            npar.RealTypeAndNotTypeNameAsItIsTypeAttribute = GetJavaClassifierAca(param.Type_)
            npar.Documentation = param.Documentation
        End If

        ' Relies on the enclosing operation having just been visited; the package check uses that
        ' operation's owning classifier.
        npar.Owner = _currOperation
        If Not _missingOwners.Contains(npar.RealTypeAndNotTypeNameAsItIsTypeAttribute) Then

            CheckTypeReferencing(npar.RealTypeAndNotTypeNameAsItIsTypeAttribute, npar.Owner.Owner)
        End If

        ' The return parameter is stored apart and does not count towards input parameters or
        ' their auto-numbering.
        If (param.DirectionKind = UMLParameterDirectionKind.pdkReturn) Then
            _currOperation.ReturnParameter = npar
        Else
            If (npar.name.Equals(String.Empty)) Then
                ' Unnamed input parameters are named from their position, one past the inputs
                ' already on the operation.
                npar.name = AutoNameGenerator.getAutoGeneratedArgumentName(_currOperation, _currOperation.InputParemeters.Count + 1)
            End If

            _currOperation.InputParemeters.Add(npar)
        End If

        Return True
    End Function

    Public Overrides Function visitAssociationEnd(ByVal asend As IUMLAssociationEnd) As Boolean
        Return True
    End Function ' Processed in postProcessing()

    Public Overrides Function visitEnumerationLiteral(ByVal eenumlit As IUMLEnumerationLiteral) As Boolean
        Dim neenumlit As New javaEnumerationLiteral
        setBasicFields(neenumlit, eenumlit)

        neenumlit.Documentation = eenumlit.Documentation
        ' Literals go to the enumeration set by the most recent visitEnumeration.
        _currEnumeration.literals.Add(neenumlit)
        Return True
    End Function

    ''' <summary>
    ''' Called once after the walk, when every package and classifier visited is indexed, so the
    ''' queued relationships and owners can be looked up by GUID.
    ''' </summary>
    Public Overrides Function postProcessing() As Boolean
        generalizationsPostProcessing()
        realizationsPostProcessing()
        assocciationsPostProcessing()
        findMissingOwner() ' We must do this before routing
        Return True
    End Function

    ' Checks whether type is a collection and returns the classifier of its element type if it is the case. Otherwise returns Nothing
    Private Function checkAndAddTemplateType(ByVal type As String) As JavaClassifier
        If (JavaNameMapper.isCollection(type)) Then

            type = (JavaNameMapper.verilfyType(type))

            Dim classifiers As List(Of IUMLClassifier) = CollectVisitor.Instance.getClassifiers(type)

            ' No match gives Nothing, and several matches are logged as an error and also give
            ' Nothing. Only a single match yields a classifier copy.
            If (classifiers Is Nothing) Then  ' specified type not found
                Return Nothing
            End If

            If (classifiers.Count > 1) Then  ' ambiguous type
                Dim foundClassifiers As String = ""
                For Each clz As IUMLClassifier In classifiers
                    ' Each candidate goes on its own line as path::name so the user can tell them
                    ' apart.
                    foundClassifiers += vbCrLf + clz.Pathname + "::" + clz.Name
                Next
                Logger.Errors.Add("Ambiguous type name: " + type + vbCrLf + _
                                  "Classifiers found: " + foundClassifiers)
            End If

            If (classifiers.Count = 1) Then
                Return GetJavaClassifierAca(classifiers.Item(0))

            End If
        End If

        Return Nothing

    End Function

    Private Function GetJavaClassifierAca(ByRef clz As IUMLClassifier) As JavaClassifier
        ' Builds a new javaEnumeration for an enumeration and a javaClass for any other
        ' classifier, an interface too. The result is a detached copy, not the indexed element.
        Dim classifier As JavaClassifier = New javaClass
        If TypeOf clz Is IUMLEnumeration Then classifier = New javaEnumeration
        setBasicFields(classifier, clz)
        ' setClassifierFields sets owner and path here, or queues this copy in _missingOwners when
        ' its package is not indexed yet.
        setClassifierFields(classifier, clz)
        classifier.Path += ".java"


        Return classifier
    End Function

#End Region

#Region "public interface for testing javaModel"
    Public Function getJavaDomain() As javaDomain
        Return _spdom
    End Function

    Public Function getJavaPackage(ByVal base64 As String) As JavaPackage
        ' Each getter decodes the base64 identifier exactly as the visit methods did, so the same
        ' UML identifier finds the same element.
        Return _packages(base64toRegistryGuid(base64))
    End Function

    Public Function getJavaClass(ByVal base64 As String) As javaClass
        Return _interfaces(base64toRegistryGuid(base64))
    End Function

    Public Function getJavaInterface(ByVal base64 As String) As JavaInterface
        Return _interfaces(base64toRegistryGuid(base64))
    End Function

    Public Function getJavaEnumeration(ByVal base64 As String) As javaEnumeration
        Return _enumerations(base64toRegistryGuid(base64))
    End Function
#End Region

#Region "private functions"

    ' ---------------<new private functions>------------

    ' sets basic fields like name, visibility...; can be used for domains, packages, classes, 
    ' interfaces, attributes, operations and parameters
    Private Sub setBasicFields(ByRef sp As JavaModelElement, ByVal el As IUMLModelElement)
        ' A missing UML name becomes an empty string, which the auto-naming checks rely on when
        ' they call Equals(String.Empty).
        sp.name = el.Name
        If (sp.name Is Nothing) Then
            sp.name = String.Empty
        End If

        sp.Visibility = getVisibilityString(el.Visibility)
        sp.guid = base64toRegistryGuid(el.GetGuid())
        sp.Documentation = el.Documentation

    End Sub

    ' sets owner fields for javaClassifier objects
    Private Sub setClassifierFields(ByRef sp As JavaClassifier, ByVal el As IUMLClassifier)
        ' The owner is the classifier's UML namespace. If that package is indexed, owner and path
        ' are set now. Otherwise the element and the owner GUID go into the two missing-owner
        ' lists at the same position.
        Dim ownerRGuid As Guid = base64toRegistryGuid(el.Namespace.GetGuid())
        sp.Persistence = TaggedValueFetcher.Persistence(el)
        If (_packages.ContainsKey(ownerRGuid)) Then
            sp.Owner = _packages(ownerRGuid)
            ' For example, an owner path "com\shop" and the name "Order" give "com\shop\Order",
            ' whatever the folder separator of the machine.
            sp.Path = System.IO.Path.Combine(sp.Owner.Path, sp.name).Replace(System.IO.Path.DirectorySeparatorChar, PluginConstants.FILE_NAME_SEPARATOR)
        Else
            _missingOwners.Add(sp)
            _missingOwnerGUIDs.Add(ownerRGuid)
        End If

        sp.isFinal = el.IsLeaf
        sp.isAbstract = el.IsAbstract
        sp.Documentation = el.Documentation
    End Sub

    ' translates visibility kinds from StarUML to SPModel notation
    Private Function getVisibilityString(ByVal vis As Integer) As String
        ' Package visibility maps to an empty string, Java's default access with no modifier; any
        ' other unknown value is fatal.
        Select Case vis
            Case UMLVisibilityKind.vkPublic
                Return "public"
            Case UMLVisibilityKind.vkProtected
                Return "protected"
            Case UMLVisibilityKind.vkPrivate
                Return "private"
            Case UMLVisibilityKind.vkPackage
                Return ""
            Case Else
                Throw New System.Exception("Unknown visibility type")
        End Select
    End Function

    ' Converts multiplicity options to SPModel notation
    Private Function getValidMultiplicityString(ByVal mul As String) As String
        ' Only the five listed forms pass unchanged; anything else, such as 2..5 or an empty
        ' string, becomes *.
        Dim defaultMult As String = "*"
        Select Case mul
            Case "1", "0..1", "0..*", "1..*", "*"
                Return mul
            Case Else
                Return defaultMult
        End Select
    End Function

    ' ---------------</new private functions>------------


#End Region

#Region "postProcessing functions"
    ' Processes generalization and adds superclasses to classifier and subclasses to parent
    Private Sub generalizationsPostProcessing()

        For i As Integer = 0 To _generalizations.Count - 1
            Dim gen As IUMLGeneralization = _generalizations.Item(i)
            ' Child and parent are both looked up in the shared class and interface index, and the
            ' parent's package is checked against the child's before they are linked.
            Dim childClassifier As JavaInterface = _interfaces(base64toRegistryGuid(gen.Child.GetGuid()))
            Dim parentClassifier As JavaInterface = _interfaces(base64toRegistryGuid(gen.Parent.GetGuid()))
            CheckTypeReferencing(parentClassifier, childClassifier)

            If Not childClassifier Is Nothing Then
                childClassifier.addParent(parentClassifier)
            End If
        Next


    End Sub

    Private Sub realizationsPostProcessing()

        Dim classifier, supplier As JavaInterface

        For i As Integer = 0 To _realizations.Count - 1
            Dim realiz As IUMLRealization = _realizations.Item(i)
            Dim supplierElement As IUMLModelElement = realiz.Supplier
            Dim classifierElement As IUMLModelElement = realiz.Client

            ' The client is the implementing classifier and the supplier the realized one; the
            ' supplier is added to the client.
            classifier = _interfaces(base64toRegistryGuid(classifierElement.GetGuid()))
            supplier = _interfaces(base64toRegistryGuid(supplierElement.GetGuid()))

            If Not classifier Is Nothing Then
                classifier.addSupplier(supplier)
            End If
        Next
    End Sub

    ' We must check weather associations are between classes and interfaces, since there can be no association
    ' from classifier to interface, while some other languages and code generators can allow this
    Private Sub checkAssociationParticipants(ByVal assoc As IUMLAssociation)
        ' Only the first two connections are read, so each association is handled as binary.
        Dim end1 As IUMLAssociationEnd = assoc.GetConnectionAt(0)
        Dim end2 As IUMLAssociationEnd = assoc.GetConnectionAt(1)
        Dim class1, class2 As JavaInterface
        Dim report1, report2 As String
        ' Participants not in _interfaces, such as enumerations, stay Nothing and are not checked.
        _interfaces.TryGetValue(base64toRegistryGuid(end1.Participant.GetGuid()), class1)
        _interfaces.TryGetValue(base64toRegistryGuid(end2.Participant.GetGuid()), class2)

        ' A navigable end2 would be added to class1 by assocciationsPostProcessing, so when class1
        ' is an interface the association is rejected as fatal.
        If Not class1 Is Nothing AndAlso Not class1.isClass AndAlso end2.IsNavigable Then
            report1 = "Classifier [" + class1.getUMLFullyQualifiedName() + _
                      "] that is participating in the association [" + assoc.Name + _
                      "] is Interface." + vbCrLf
            report1 += "So, associationEnd [" + end2.Name + _
                      "] MUST NOT be navigable!"
            Throw New FatalException(report1)
        End If

        If Not class2 Is Nothing AndAlso Not class2.isClass AndAlso end1.IsNavigable Then
            report2 = "Classifier [" + class2.getUMLFullyQualifiedName() + _
                      "] that is participating in the association [" + assoc.Name + _
                      "] is Interface." + vbCrLf
            report2 += "So, associationEnd [" + end1.Name + _
                      "] MUST NOT be navigable!"
            Throw New FatalException(report2)
        End If
    End Sub

    ' Processes associations and adds end1 and end2 to starClasses; Fills out multiplicity, targetScope,..
    Private Sub assocciationsPostProcessing()
        Dim assocEnd1, assocEnd2 As javaAssocEnd
        Dim end1, end2 As IUMLAssociationEnd
        Dim class1, class2 As JavaInterface

        For i As Integer = 0 To _associations.Count - 1
            Dim assoc As IUMLAssociation = _associations.Item(i)

            checkAssociationParticipants(assoc)

            ' Ends are taken by position 0 and 1, matching the order checkAssociationParticipants
            ' used.
            end1 = assoc.GetConnectionAt(0)
            end2 = assoc.GetConnectionAt(1)

            assocEnd1 = New javaAssocEnd()
            assocEnd2 = New javaAssocEnd()

            setBasicFields(assocEnd1, end1)
            setBasicFields(assocEnd2, end2)

            assocEnd1.IsNavigable = end1.IsNavigable                        ' Null pointers!!!
            assocEnd2.IsNavigable = end2.IsNavigable

            assocEnd1.ReferedClassName = end1.Participant.Name              ' NOT COOL!!!
            assocEnd2.ReferedClassName = end2.Participant.Name              ' NOT COOL!!!

            ' Navigability and the referenced class name are set before this point, so the name
            ' generator receives an end that already carries them.
            If (assocEnd1.name Is Nothing Or assocEnd1.name.Equals(String.Empty)) Then
                assocEnd1.name = AutoNameGenerator.getAutoGeneratedAssociationName(assocEnd1)
            End If

            If (assocEnd2.name Is Nothing Or assocEnd2.name.Equals(String.Empty)) Then
                assocEnd2.name = AutoNameGenerator.getAutoGeneratedAssociationName(assocEnd2)
            End If

            assocEnd1.Multiplicity = getValidMultiplicityString(end1.Multiplicity)  ' Modified because of verifying multiplicity 04-12-2008
            assocEnd2.Multiplicity = getValidMultiplicityString(end2.Multiplicity)  ' Modified because of verifying multiplicity 04-12-2008

            assocEnd1.Ordered = end1.Ordering.Equals(UMLOrderingKind.okOrdered)    ' Name unclear, better "IsOrdered" 
            assocEnd2.Ordered = end2.Ordering.Equals(UMLOrderingKind.okOrdered)    ' Name unclear, better  "IsOrdered" 

            ' Uniqueness and custom collection names come from tagged values on the association,
            ' one tag per end.
            assocEnd1.Unique = TaggedValueFetcher.End1Unique(assoc)
            assocEnd2.Unique = TaggedValueFetcher.End2Unique(assoc)

            assocEnd1.CustomCollectionName = TaggedValueFetcher.End1CollectionName(assoc)
            assocEnd2.CustomCollectionName = TaggedValueFetcher.End2CollectionName(assoc)

            ' A participant that is not a class or an interface, such as an enumeration, gives Nothing.
            _interfaces.TryGetValue(base64toRegistryGuid(end1.Participant.GetGuid()), class1)
            _interfaces.TryGetValue(base64toRegistryGuid(end2.Participant.GetGuid()), class2)

            assocEnd1.ReferedClassObject = class1
            assocEnd2.ReferedClassObject = class2

            ' Each end is stored on the opposite participant. If end1 is navigable, class2 gets
            ' assocEnd1 as a reference to class1. An end is kept only when both participants are known.
            If (Not class1 Is Nothing AndAlso Not class2 Is Nothing AndAlso end1.IsNavigable) Then
                class2.addAssocEnd(assocEnd1)
            End If

            If (Not class2 Is Nothing AndAlso Not class1 Is Nothing AndAlso end2.IsNavigable) Then
                class1.addAssocEnd(assocEnd2)
            End If
        Next

    End Sub

    ' We loop though missingOwners list to see weather we found an owner in the meantime
    Private Sub findMissingOwner()
        Dim classifier As JavaClassifier
        Dim ownerGUID As Guid

        ' Both lists are filled together in setClassifierFields, so index i in one matches index i
        ' in the other.
        For i As Integer = 0 To _missingOwners.Count - 1
            classifier = _missingOwners.Item(i)
            ownerGUID = _missingOwnerGUIDs.Item(i)
            If (_packages.ContainsKey(ownerGUID)) Then
                classifier.Owner = _packages(ownerGUID)
                ' The path is built the same way setClassifierFields builds it, now that the owner
                ' is known.
                classifier.Path = System.IO.Path.Combine(classifier.Owner.Path, classifier.name).Replace(System.IO.Path.DirectorySeparatorChar, PluginConstants.FILE_NAME_SEPARATOR)
            Else
                ' An owner still missing after the whole walk only produces a warning; the
                ' classifier stays without an owner.
                Logger.Warnings.Add("Cannot find owner for javaClassifier " & classifier.name)
            End If
        Next
    End Sub
#End Region

#Region "shared utility functions"
    ''' <summary>
    ''' Decodes a base64 identifier and builds a Guid from its first 16 bytes. The decoded data must
    ''' be at least 16 bytes long, and any extra bytes are ignored; the zeroed buffer is fully
    ''' overwritten by the copy.
    ''' </summary>
    Public Shared Function base64toRegistryGuid(ByVal base64 As String) As Guid
        Dim def As Guid ' empty guid
        Dim bytesDef() As Byte = def.ToByteArray()
        Dim i As Integer
        For i = 0 To 15
            bytesDef.SetValue(CByte(0), i)
        Next

        Dim bytesOld() As Byte = System.Convert.FromBase64String(base64)
        Array.Copy(bytesOld, bytesDef, 16)
        Return New Guid(bytesDef)
    End Function

    ''' <summary>
    ''' Climbs namespaces from the element's owner to the first one whose stereotype is domain in
    ''' any letter case, prefixing names with dots. For Order in package shop inside domain Store,
    ''' curr starts at shop and the result is Store.shop.
    ''' </summary>
    Public Shared Function getFullDomainPath(ByVal el As IUMLModelElement) As String
        Dim curr As IUMLNamespace = el.Namespace
        Dim res As String = curr.Name
        While (LCase(curr.StereotypeName) <> "domain")
            curr = curr.Namespace
            res = curr.Name & "." & res
        End While
        Return res

    End Function

    Public Shared Function isValidDomain(ByVal starDomain As IUMLModel) As Boolean
        ' Returns True only once the output folder exists; a missing path tag or a failed folder
        ' creation becomes a FatalException.
        Dim pathstr As String = TaggedValueFetcher.CodeGenerationPath()
        If (pathstr Is Nothing) Then
            Throw New FatalException("You must specify output directory" + vbCrLf +
                                     "(tagged value in Model)")
        End If

        Try
            ' The folder is created from the lowercased path, while messages show the path as
            ' given; CreateDirectory does not fail when the folder already exists.
            IO.Directory.CreateDirectory(pathstr.toLower())
        Catch e As Exception
            Dim mess As String = "Could not create output directory:[" & pathstr & "]" & vbCrLf
            mess += "(tagged value in Model)" + vbCrLf
            mess += e.Message()
            Throw New FatalException(mess)
        End Try

        Return True

    End Function

    Public Shared Sub checkDomainInitials(ByVal ini As String)
        ' Accepts exactly two characters, each found in validClassIDChars: AB passes, A0 passes
        ' with a warning, and ab or ABC logs an error. Problems are logged rather than thrown.
        If (ini Is Nothing OrElse ini.Length <> 2 OrElse
            (validClassIDChars.IndexOf(ini(0)) < 0 Or validClassIDChars.IndexOf(ini(1)) < 0)) Then

            Logger.Errors.Add("You must specify two uppercase " +
                 "letter domain initials. (tagged value in SOLoist profile)")
        Else
            If CStr(ini(1)) = "0" Then
                Logger.Warnings.Add("Only SOLoist system domains have" +
                 " zero as a second initial" + vbCrLf +
                 "Are you sure you know what you are doing?")
            End If
        End If
    End Sub

#End Region

End Class
