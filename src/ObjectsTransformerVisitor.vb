''' <summary>
''' Builds a Java-side model from a StarUML model in two phases. During traversal, the visit methods
''' create packages, classes, interfaces and enumerations at once and register them in GUID-keyed
''' dictionaries, while generalizations, realizations, associations, objects, attribute links and
''' links are only queued as raw StarUML elements. postProcessing then resolves the queued elements
''' against those dictionaries in a fixed order: inheritance and realization first, then association
''' ends, then objects and their attribute values, and finally links, which need both objects and
''' association ends. All state lives on one shared instance, which DeleteInstance drops before the
''' fatal errors raised for objects, attribute links and associations.
''' </summary>
Public Class ObjectsTransformerVisitor
    Inherits StarUMLVisitor
#Region "Fields"

    ''' <summary>
    ''' Shared singleton, created lazily by Instance and cleared by DeleteInstance; every dictionary
    ''' and list below belongs to it.
    ''' </summary>
    Private Shared _instance As ObjectsTransformerVisitor
    ''' <summary>
    ''' Root package for the visited domain; visitDomain registers it in _packages so top-level
    ''' elements find it as their owner.
    ''' </summary>
    Private _spdom As New JavaPackage
    ''' <summary>
    ''' Holds both classes and interfaces, keyed by the Guid from base64toRegistryGuid;
    ''' generalization, realization, association and object steps resolve their ends through it.
    ''' </summary>
    Protected _interfaces As New javaModelDictionary(Of JavaInterface)
    ''' <summary>
    ''' Includes the root package; setClassifierFields and the object and link steps find owners
    ''' here by namespace GUID, so a parent must be registered before its children are visited.
    ''' </summary>
    Protected _packages As New javaModelDictionary(Of JavaPackage)
    ''' <summary>
    ''' Filled by objectsPostProcessing; attribute links and links find their instances here, so
    ''' objects must be processed before either.
    ''' </summary>
    Protected _jobjects As New javaModelDictionary(Of JavaObject)
    Private _jlinks As New javaModelDictionary(Of JavaLink)
    Private _jenumerations As New javaModelDictionary(Of javaEnumeration)
    ''' <summary>
    ''' Most recently visited enumeration; visitEnumerationLiteral appends to it, so literals must
    ''' be visited right after their own enumeration.
    ''' </summary>
    Private _currEnumeration As javaEnumeration
    ''' <summary>
    ''' Keyed by simple name rather than GUID so attributesLinksPostProcessing can match an
    ''' attribute's type name; a second enumeration with the same name makes Dictionary.Add throw.
    ''' </summary>
    Private _enumerations As New Dictionary(Of String, javaEnumeration)

    ''' <summary>
    ''' Raw elements queued during traversal and resolved only in postProcessing, once every
    ''' classifier they can refer to has been registered.
    ''' </summary>
    Private _generalizations As New List(Of StarUML.IUMLGeneralization)
    Private _realizations As New List(Of StarUML.IUMLRealization)
    Private _associations As New List(Of StarUML.IUMLAssociation)
    Protected _objects As New List(Of StarUML.IUMLObject)
    Private _attributeLinks As New List(Of StarUML.IUMLAttributeLink)
    Protected _links As New List(Of StarUML.IUMLLink)
#End Region

    ''' <summary>
    ''' Returns the same object until DeleteInstance clears it, so state from one traversal stays in
    ''' place for the next unless the instance is deleted in between.
    ''' </summary>
    Public Shared Function Instance() As ObjectsTransformerVisitor
        If _instance Is Nothing Then
            _instance = New ObjectsTransformerVisitor
        End If
        Return _instance
    End Function

    ''' <summary>
    ''' Dropping the reference discards all collected dictionaries and lists; the next Instance call
    ''' starts from an empty model.
    ''' </summary>
    Public Shared Sub DeleteInstance()
        _instance = Nothing
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Has to run before any package or classifier visit, since their owner lookups need the root
    ''' already in _packages.
    ''' </summary>
    Public Overrides Function visitDomain(ByVal domain As StarUML.IUMLModel) As Boolean
        setBasicFields(_spdom, domain)
        ' Clearing Path makes the root the base of all paths: IO.Path.Combine("", "Order") yields
        ' just "Order" for a class directly under the root.
        _spdom.Owner = Nothing
        _spdom.Path = ""
        _packages.Add(_spdom.guid, _spdom)
        Return True
    End Function

    Public Overrides Function visitPackage(ByVal pack As StarUML.IUMLPackage) As Boolean
        ' A package already registered under the same GUID is skipped, so visiting it again
        ' neither duplicates it nor adds it twice to its owner's Subpackages.
        If Not _packages.ContainsKey(base64toRegistryGuid(pack.GetGuid())) Then
            Dim sppack As New JavaPackage
            setBasicFields(sppack, pack)
            setClassifierFields(sppack, pack)
            sppack.setCodeGenerationPath(pack.GetTaggedValueAsString( _
                                          "UMLStandard", _
                                          "Default", _
                                          "Implementation"))
            sppack.Documentation = pack.Documentation
            ' Owner is set by setClassifierFields only when the parent namespace is a registered
            ' package, so the parent must have been visited first.
            sppack.Owner.Subpackages.Add(sppack)
            _packages.Add(sppack.guid, sppack)
        End If
        Return True
    End Function

    Public Overrides Function visitClass(ByVal claz As StarUML.IUMLClass) As Boolean
        Dim spclz As New javaClass
        setBasicFields(spclz, claz)
        setClassifierFields(spclz, claz)
        spclz.setCodeGenerationPath(claz.GetTaggedValueAsString( _
                                       "UMLStandard", _
                                       "Default", _
                                       "Implementation"))
        ' Path comes from setClassifierFields as owner path plus name; e.g. owner path "com\acme"
        ' and class Order give "com\acme\Order.java".
        spclz.Path = spclz.Path + ".java"
        spclz.Documentation = claz.Documentation
        ' Replaces the StereotypeName set by setBasicFields with the stereotype object's Name, or
        ' an empty string when there is no stereotype.
        If claz.GetStereotype() Is Nothing Then
            spclz.Stereotype = ""
        Else
            spclz.Stereotype = claz.GetStereotype().Name
        End If
        spclz.BaseClass = Nothing
        spclz.isClass = True
        spclz.Owner.Classes.Add(spclz)
        ' Classes go into the same dictionary as interfaces, so every later lookup by GUID finds
        ' either kind.
        _interfaces.Add(spclz.guid, spclz)
        Return True
    End Function

    Public Overrides Function visitEnumeration(ByVal eenum As StarUML.IUMLEnumeration) As Boolean
        Dim spenum As New javaEnumeration
        setBasicFields(spenum, eenum)
        setClassifierFields(spenum, eenum)
        spenum.setCodeGenerationPath(eenum.GetTaggedValueAsString( _
                                       "UMLStandard", _
                                       "Default", _
                                       "Implementation"))
        spenum.Path = spenum.Path + ".java"
        spenum.Documentation = eenum.Documentation
        ' Remembered so the literals visited next are attached to this enumeration.
        _currEnumeration = spenum
        spenum.Owner.Enumerations.Add(spenum)
        _jenumerations.Add(spenum.guid, spenum)
        _enumerations.Add(spenum.name, spenum)
        Return True
    End Function

    Public Overrides Function visitEnumerationLiteral(ByVal eenumlit As StarUML.IUMLEnumerationLiteral) As Boolean
        Dim spenumlit As New javaEnumerationLiteral
        setBasicFields(spenumlit, eenumlit)
        spenumlit.Documentation = eenumlit.Documentation
        _currEnumeration.literals.Add(spenumlit)
        Return True
    End Function

    Public Overrides Function visitInterface(ByVal inter As StarUML.IUMLInterface) As Boolean
        Dim spint As New JavaInterface
        setBasicFields(spint, inter)
        setClassifierFields(spint, inter)
        spint.setCodeGenerationPath(inter.GetTaggedValueAsString( _
                                       "UMLStandard", _
                                       "Default", _
                                       "Implementation"))
        spint.Path = spint.Path + ".java"
        spint.Documentation = inter.Documentation
        spint.Owner.Interfaces.Add(spint)
        _interfaces.Add(spint.guid, spint)
        Return True
    End Function

    ''' <summary>
    ''' Only queued: building ends needs both participants registered, which holds only after the
    ''' whole traversal.
    ''' </summary>
    Public Overrides Function visitAssociation(ByVal assoc As StarUML.IUMLAssociation) As Boolean
        _associations.Add(assoc)
        Return True
    End Function

    ''' <summary>
    ''' Each slot is queued as an attribute link before the object itself; both are resolved in
    ''' postProcessing, where objects are built first so the slots can find their owners.
    ''' </summary>
    Public Overrides Function visitObject(ByVal obj As StarUML.IUMLObject) As Boolean
        Dim index As Integer
        Dim slotcount As Integer = obj.GetSlotCount()
        Dim attrLnk As StarUML.IUMLAttributeLink

        For index = 0 To slotcount - 1
            attrLnk = obj.GetSlotAt(index)
            visitAttributeLink(attrLnk)
        Next
        _objects.Add(obj)
        Return True
    End Function

    Public Overrides Function visitGeneralization(ByVal gen As StarUML.IUMLGeneralization) As Boolean
        _generalizations.Add(gen)
        Return True
    End Function

    Public Overrides Function visitRealization(ByVal real As StarUML.IUMLRealization) As Boolean
        _realizations.Add(real)
        Return True
    End Function

	Public Overrides Function visitAttributeLink(ByVal attrLnk As StarUML.IUMLAttributeLink) As Boolean
        _attributeLinks.Add(attrLnk)
        Return True
    End Function

    Public Overrides Function visitLink(ByVal lnk As StarUML.IUMLLink) As Boolean
		_links.Add(lnk)
        Return True
    End Function

    ''' <summary>
    ''' Link ends need no work of their own; linksPostProcessing reads them through each link's
    ''' connections.
    ''' </summary>
    Public Overrides Function visitLinkEnd(ByVal lnkEnd As StarUML.IUMLLinkEnd) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Order matters: association ends must sit on classes before links search them, and objects
    ''' must be in _jobjects before attribute links and links look up their owners.
    ''' </summary>
    Public Overrides Function postProcessing() As Boolean
        generalizationsPostProcessing()
        realizationsPostProcessing()
        assocciationsPostProcessing()
        objectsPostProcessing()
        attributesLinksPostProcessing()
        linksPostProcessing()
        Return True
    End Function

    ''' <summary>
    ''' Copies the name, GUID, documentation and stereotype name shared by every element; a name of
    ''' Nothing becomes an empty string.
    ''' </summary>
    Protected Sub setBasicFields(ByRef sp As JavaModelElement, ByVal el As StarUML.IUMLModelElement)
        sp.name = el.Name
        If sp.name Is Nothing Then
            sp.name = String.Empty
        End If
        ' All dictionaries in this class are keyed by this converted value, so every lookup must
        ' convert StarUML GUIDs the same way.
        sp.guid = base64toRegistryGuid(el.GetGuid())
        sp.Documentation = el.Documentation
        sp.Stereotype = el.StereotypeName
    End Sub

    ''' <summary>
    ''' Resolves the owning package from the element's namespace; when that namespace is not in
    ''' _packages, Owner and Path are left unset.
    ''' </summary>
    Protected Sub setClassifierFields(ByRef sp As JavaClassifier, ByVal el As StarUML.IUMLClassifier)
        Dim guid As Guid
        guid = base64toRegistryGuid(el.Namespace.GetGuid)
        sp.Persistence = TaggedValueFetcher.Persistence(el)
        If _packages.ContainsKey(guid) Then
            sp.Owner = _packages(guid)
            ' IO.Path.Combine joins with the platform separator, which is then replaced by
            ' FILE_NAME_SEPARATOR.
            sp.Path = IO.Path.Combine(sp.Owner.Path, sp.name).Replace(IO.Path.DirectorySeparatorChar, PluginConstants.FILE_NAME_SEPARATOR)
        End If
        sp.isFinal = el.IsLeaf
        sp.isAbstract = el.IsAbstract
        sp.Documentation = el.Documentation
    End Sub

    ''' <summary>
    ''' Decodes the base64 string and builds a Guid from its first 16 bytes; extra bytes are
    ''' ignored, fewer than 16 make Array.Copy throw, and text that is not base64 makes
    ''' FromBase64String throw FormatException.
    ''' </summary>
    Public Shared Function base64toRegistryGuid(ByVal base64 As String) As Guid
        Dim datalist(15) As Byte
        Dim data As Byte() = Convert.FromBase64String(base64)

        Array.Copy(data, datalist, 16)
        Return New Guid(datalist)
    End Function

    ''' <summary>
    ''' Package visibility gives no modifier, which is package-private in Java. Any other value
    ''' throws.
    ''' </summary>
    Private Function getVisibilityString(ByVal vis As Integer) As String
        Select Case vis
            Case StarUML.UMLVisibilityKind.vkPublic
                Return "public"
            Case StarUML.UMLVisibilityKind.vkProtected
                Return "protected"
            Case StarUML.UMLVisibilityKind.vkPrivate
                Return "private"
            Case StarUML.UMLVisibilityKind.vkPackage
                'implementation
                Return ""
            Case Else
                Throw New Exception("Unknown visibility type")
        End Select
    End Function

    ''' <summary>
    ''' Keeps only the five listed multiplicities; anything else, such as "2..5", "3" or Nothing,
    ''' becomes "*".
    ''' </summary>
    Private Function getValidMultiplicityString(ByVal mul As String) As String
        Dim multip As String = "*"
        Select Case mul
            Case "1", "0..1", "0..*", "1..*", "*"
                multip = mul
        End Select
        Return multip
    End Function

    ''' <summary>
    ''' For each generalization, looks up child and parent among classes and interfaces; a side that
    ''' is Nothing in the model stays Nothing here.
    ''' </summary>
    Protected Sub generalizationsPostProcessing()
        Dim index As Integer
        For index = 0 To _generalizations.Count - 1

            Dim g As StarUML.IUMLGeneralization
            g = _generalizations(index)
            Dim spclz1, spclz2 As JavaInterface
            spclz1 = Nothing
            spclz2 = Nothing
            If g.Child IsNot Nothing Then
                spclz1 = _interfaces(base64toRegistryGuid(g.Child.GetGuid()))
            End If
            If g.Parent IsNot Nothing Then
                spclz2 = _interfaces(base64toRegistryGuid(g.Parent.GetGuid()))
            End If
            ' Rejects a parent in an unnamed package referenced from a child in a named one,
            ' before the parent is recorded.
            CheckTypeReferencing(spclz2, spclz1)
            If spclz1 IsNot Nothing Then
                spclz1.addParent(spclz2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each realization that has a supplier records that supplier on the client classifier;
    ''' realizations without a supplier are skipped.
    ''' </summary>
    Protected Sub realizationsPostProcessing()
        Dim index As Integer
        Dim supp, client As StarUML.IUMLModelElement
        For index = 0 To _realizations.Count - 1
            Dim e As StarUML.IUMLRealization
            e = _realizations(index)
            supp = e.Supplier
            client = e.Client

            If supp IsNot Nothing Then
                Dim spclz1, spclz2 As JavaInterface
                spclz1 = _interfaces(base64toRegistryGuid(client.GetGuid()))
                spclz2 = _interfaces(base64toRegistryGuid(supp.GetGuid()))
                If spclz1 IsNot Nothing Then
                    spclz1.addSupplier(spclz2)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Builds two javaAssocEnd values from connections 0 and 1 of each association, after
    ''' checkAssociationParticipants has rejected navigable ends that would land on interfaces.
    ''' </summary>
    Protected Sub assocciationsPostProcessing()
        Dim index As Integer
        For index = 0 To _associations.Count - 1
            Dim party1, party2 As javaAssocEnd
            Dim spclz1, spclz2 As JavaInterface
            Dim end1, end2 As StarUML.IUMLAssociationEnd
            Dim assoc As StarUML.IUMLAssociation = _associations(index)

			checkAssociationParticipants(assoc)

             end1 = assoc.GetConnectionAt(0)
             end2 = assoc.GetConnectionAt(1)
            party1 = New javaAssocEnd
            party2 = New javaAssocEnd
            setBasicFields(party1, end1)
            setBasicFields(party2, end2)
            party1.IsNavigable = end1.IsNavigable
            party2.IsNavigable = end2.IsNavigable
            ' Unnamed ends get a generated name from AutoNameGenerator, which receives the end
            ' with ReferedClassName already filled in.
            party1.ReferedClassName = end1.Participant.Name
            party2.ReferedClassName = end2.Participant.Name
            If (party1.name Is Nothing) Or (party1.name.Equals(String.Empty)) Then
                party1.name = AutoNameGenerator.getAutoGeneratedAssociationName(party1)
            End If
            If (party2.name Is Nothing) Or (party2.name.Equals(String.Empty)) Then
                party2.name = AutoNameGenerator.getAutoGeneratedAssociationName(party2)
            End If
            ' e.g. "0..1" is kept as is, while "3" becomes "*".
            party1.Multiplicity = getValidMultiplicityString(end1.Multiplicity)
            party2.Multiplicity = getValidMultiplicityString(end2.Multiplicity)
            party1.Ordered = end1.Ordering.Equals(StarUML.UMLOrderingKind.okOrdered)
            party2.Ordered = end2.Ordering.Equals(StarUML.UMLOrderingKind.okOrdered)
            ' Uniqueness and custom collection names come from the association's tagged values,
            ' read per end by TaggedValueFetcher, not from the ends themselves.
            party1.Unique = TaggedValueFetcher.End1Unique(assoc)
            party2.Unique = TaggedValueFetcher.End2Unique(assoc)
            party1.CustomCollectionName = TaggedValueFetcher.End1CollectionName(assoc)
            party2.CustomCollectionName = TaggedValueFetcher.End2CollectionName(assoc)
            ' A participant that is not a class or an interface, such as an enumeration, gives Nothing.
            _interfaces.TryGetValue(base64toRegistryGuid(end1.Participant.GetGuid), spclz1)
            _interfaces.TryGetValue(base64toRegistryGuid(end2.Participant.GetGuid), spclz2)
            party1.ReferedClassObject = spclz1
            party2.ReferedClassObject = spclz2
            ' An end is stored on the opposite participant. party1 points at participant 1, so
            ' when end1 is navigable participant 2 gains a reference to participant 1. An end is
            ' kept only when both participants are known.
            If (spclz1 IsNot Nothing) AndAlso (spclz2 IsNot Nothing) AndAlso end1.IsNavigable Then
                spclz2.addAssocEnd(party1)
            End If
            If (spclz2 IsNot Nothing) AndAlso (spclz1 IsNot Nothing) AndAlso end2.IsNavigable Then
                spclz1.addAssocEnd(party2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one JavaObject per queued object; Owner is set only when the object's namespace is a
    ''' registered package, and the classifier is required only in that case.
    ''' </summary>
    Protected Sub objectsPostProcessing()
        Dim index As Integer
        For index = 0 To _objects.Count - 1
            Dim o As JavaObject
            Dim stobj As StarUML.IUMLObject
            Dim guid As Guid
            stobj = _objects(index)
            o = New JavaObject
            setBasicFields(o, stobj)
            guid = base64toRegistryGuid(stobj.Namespace.GetGuid())
            If _packages.ContainsKey(guid) Then
                o.Owner = _packages(guid)
                ' A missing classifier is fatal; the shared state is dropped first so a later
                ' Instance call does not see this partial model.
                If (stobj.Classifier Is Nothing) Then
                    DeleteInstance()
                    Throw New FatalException("There is no classifier seting for object: " & o.Owner.getUMLFullyQualifiedName & o.name)
                Else
                    o.classifierPathName = stobj.Classifier.Pathname
                End If
            End If
            guid = base64toRegistryGuid(stobj.Classifier.GetGuid())
            If _interfaces.ContainsKey(guid) Then
                ' _myClass is the class getAsocEnd starts from when links are resolved.
                o._myClass = CType(_interfaces(guid), javaClass)
            End If
            o.Documentation = stobj.Documentation
            o.Owner.Objects.Add(o)
            _jobjects.Add(o.guid, o)
        Next
    End Sub

    ''' <summary>
    ''' Builds one attribute value per queued slot, finding its owner object in _jobjects by the
    ''' slot's instance GUID.
    ''' </summary>
    Protected Sub attributesLinksPostProcessing()
        Dim index As Integer
        For index = 0 To _attributeLinks.Count - 1
            Dim o As JavaObjectAttribute
            Dim stattr As StarUML.IUMLAttributeLink
            Dim guid As Guid
            stattr = _attributeLinks(index)
            o = New JavaObjectAttribute
            setBasicFields(o, stattr)
            guid = base64toRegistryGuid(stattr.Instance.GetGuid())
            If _jobjects.ContainsKey(guid) Then
                o.Owner = _jobjects(guid)
            End If

            ' Value, attribute and attribute type are each mandatory; a missing one drops the
            ' shared state and throws with object and package in the message.
            o.Value = stattr.ValueExpression
            If o.Value Is Nothing Then
                DeleteInstance()
                Throw New FatalException("There is no Value seting for attribute " & o.name & " of object: " & o.Owner.name & " in package:  " & o.Owner.Owner.getUMLFullyQualifiedName)
            End If
            If stattr.Attribute Is Nothing Then
                DeleteInstance()
                Throw New FatalException("There is no Attribute seting for attribute " & o.name & " of object: " & o.Owner.name & " in package:  " & o.Owner.Owner.getUMLFullyQualifiedName)
            End If
            If stattr.Attribute.Type_ Is Nothing Then
                DeleteInstance()
                Throw New FatalException("There is no Type seting for attribute " & o.name & " of object: " & o.Owner.name & " in package:  " & o.Owner.Owner.getUMLFullyQualifiedName)
            End If
            ' Type holds the simple type name; a match in _enumerations marks the value as
            ' belonging to that enumeration.
            o.Type = stattr.Attribute.Type_.Name
            If _enumerations.ContainsKey(o.Type) Then
                o.isEnumeration = True
                o.enumeration = _enumerations(o.Type)
            End If
            ' Replaces the slot's own name from setBasicFields with the defining attribute's name;
            ' the error messages above still use the slot name.
            o.name = stattr.Attribute.Name
            o.Owner.AttributeLinks.Add(o)
        Next
    End Sub

    ''' <summary>
    ''' For each link, takes its owner from the namespace, its two objects from connections 0 and 1,
    ''' and one association end for each direction.
    ''' </summary>
    Private Sub linksPostProcessing()
        Dim link As JavaLink
        Dim stlnk As StarUML.IUMLLink
        Dim guid As Guid
        Dim obj1, obj2 As JavaObject
        Dim index As Integer
        For index = 0 To _links.Count - 1
            stlnk = _links(index)
            link = New JavaLink
            setBasicFields(link, stlnk)
            guid = base64toRegistryGuid(stlnk.Namespace.GetGuid())
            If _packages.ContainsKey(guid) Then
                link.Owner = _packages(guid)
            End If
            link.Documentation = stlnk.Documentation
            guid = base64toRegistryGuid(stlnk.GetConnectionAt(0).Instance.GetGuid())
            If _jobjects.ContainsKey(guid) Then
                obj1 = _jobjects(guid)
                link.Object1 = obj1
            End If
            guid = base64toRegistryGuid(stlnk.GetConnectionAt(1).Instance.GetGuid())
            If _jobjects.ContainsKey(guid) Then
                obj2 = _jobjects(guid)
                link.Object2 = obj2
            End If
            ' Each direction looks for the single end on the first object's class hierarchy that
            ' refers to the second object's class hierarchy.
            link.AssocEnd1 = getAsocEnd(link.Object1, link.Object2)
            link.AssocEnd2 = getAsocEnd(link.Object2, link.Object1)
            ' A link is added to its package only when both directions resolve; none or several
            ' matching ends give a warning and the link is dropped.
            If (link.AssocEnd1 Is Nothing) Or (link.AssocEnd2 Is Nothing) Then
                Logger.Warnings().Add("WARNING: Relation between " & link.Object1.name & " and " & link.Object2.name & " is not unique")
            Else
                link.Owner.Links.Add(link)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects every end of obj1's class and its BaseClass ancestors whose ReferedClassObject is
    ''' obj2's class or one of its ancestors, and returns it only when exactly one matches; e.g.
    ''' Order with end "items" to Item, and an object whose class has BaseClass Item, matches once
    ''' and returns "items".
    ''' </summary>
    Private Function getAsocEnd(ByRef obj1 As JavaObject, ByRef obj2 As JavaObject) As javaAssocEnd
        Dim index As Integer
        Dim res As New List(Of javaAssocEnd)
        Dim cls2 As javaClass
        Dim aend As javaAssocEnd
        Dim clz As javaClass = obj1._myClass
        While (clz IsNot Nothing)
            cls2 = obj2._myClass
            For index = 0 To clz.AssocEnds.Count - 1
                aend = clz.AssocEnds(index)
                While (cls2 IsNot Nothing)
                    If aend.ReferedClassObject Is cls2 Then
                        res.Add(aend)
                    End If
                    cls2 = cls2.BaseClass
                End While
                ' Restarts the inner walk at obj2's own class for the next end.
                cls2 = obj2._myClass
            Next ' aassocend
            clz = clz.BaseClass
        End While ' class

        If res.Count.Equals(1) Then
            Return res.Item(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Throws when type is in an unnamed Java package (name Nothing or empty) while clazz is in a
    ''' named one; a type of Nothing passes without a check.
    ''' </summary>
    Protected Sub CheckTypeReferencing(ByRef type As JavaClassifier, ByRef clazz As JavaClassifier)
        If type IsNot Nothing Then
            Dim unnamedCheck As Boolean = (type.getJavaPackageName Is Nothing) Or type.getJavaPackageName.Equals(String.Empty)
            Dim namedCheck As Boolean = Not ((clazz.getJavaPackageName Is Nothing) Or clazz.getJavaPackageName.Equals(String.Empty))
            If unnamedCheck And namedCheck Then
                Throw New FatalException("ERROR: Type [" & type.name & "], defined in an unnamed package is referenced from class [" & clazz.getJavaFullyQualifiedName() & "]!")
            End If

        End If
    End Sub

	''' <summary>
	''' Since each navigable end is stored on the opposite participant, a navigable end facing an
	''' interface would add a reference to that interface; such models drop the shared state and
	''' throw, while participants that are not classes or interfaces pass.
	''' </summary>
	Private Sub checkAssociationParticipants(ByVal assoc As StarUML.IUMLAssociation)
		Dim participant1Classifier, participant2Classifier As JavaInterface
		
		Dim end1 As StarUML.IUMLAssociationEnd = assoc.GetConnectionAt(0)
		Dim end2 As StarUML.IUMLAssociationEnd = assoc.GetConnectionAt(1)

		_interfaces.TryGetValue(base64toRegistryGuid(end1.Participant.GetGuid), participant1Classifier)
		_interfaces.TryGetValue(base64toRegistryGuid(end2.Participant.GetGuid), participant2Classifier)

		If Not (participant1Classifier Is Nothing) AndAlso participant1Classifier.isClass = False AndAlso end2.IsNavigable = True Then
			Dim errMsg As String = "Classifier [" & participant1Classifier.getUMLFullyQualifiedName() & "] that is participating in the association [" & assoc.Name & "] is Interface." & vbNewLine
			errMsg += "So, associationEnd [" & end2.Name & "] MUST NOT be navigable!"
			DeleteInstance()
			Throw New FatalException(errMsg)
		End If
		If Not (participant2Classifier Is Nothing) AndAlso participant2Classifier.isClass = False AndAlso end1.IsNavigable = True Then
			Dim errMsg As String = "Classifier [" & participant2Classifier.getUMLFullyQualifiedName() & "] that is participating in the association [" & assoc.Name & "] is Interface." & vbNewLine
			errMsg += "So, associationEnd [" & end1.Name & "] MUST NOT be navigable!"
			DeleteInstance()
			Throw New FatalException(errMsg)
		End If
	End Sub

    ''' <summary>
    ''' Returns the registered package for the element's GUID, or a new empty JavaPackage when none
    ''' is registered, so callers never receive Nothing.
    ''' </summary>
    Public Function getJavaPackage(ByVal el As StarUML.IUMLModelElement) As JavaPackage
        Dim guid As Guid
        Dim res As New JavaPackage
        guid = base64toRegistryGuid(el.GetGuid())
        If _packages.ContainsKey(guid) Then
            res = _packages(guid)
        End If
        Return res
    End Function

End Class
