' Turns objects, links and dependencies read from a StarUML model into JavaObject, JavaLink and
' JavaSignal instances. During the walk, visitObject and visitDependency only collect raw UML
' elements. postProcessing then converts them in a fixed order: objects come first because links
' and signals find their ends in the _jobjects table that the object pass fills. All collected
' state lives in one shared instance, so DeleteInstance is what starts a fresh transformation.
' Objects stereotyped "return" are also gathered into javaReturnObjects.
Imports StarUML

Public Class ObjectsTransformerVisitorSpecific

    Inherits ObjectsTransformerVisitor

    ''' <summary>
    ''' Shared singleton created by Instance; DeleteInstance clears it, including just before a
    ''' fatal error is thrown, so the next run starts with empty collections.
    ''' </summary>
    Private Shared _instance As ObjectsTransformerVisitorSpecific

    ''' <summary>
    ''' Raw dependencies gathered during the walk and turned into JavaSignal objects only in
    ''' dependencyPostProcessing.
    ''' </summary>
    Private _dependencies As List(Of IUMLDependency)
    Private _jdependencies As javaModelCollection(Of JavaSignal)


    ''' <summary>
    ''' Filled by objectsPostProcessing with every resolved object, top-level or nested, whose
    ''' stereotype is exactly "return" (case-sensitive comparison).
    ''' </summary>
    Public javaReturnObjects As List(Of JavaObject)

    ''' <summary>
    ''' Shadows hides the base Instance, so callers asking this type get this subclass's singleton,
    ''' created lazily on the first call.
    ''' </summary>
    Public Shared Shadows Function Instance() As ObjectsTransformerVisitorSpecific
        If (_instance Is Nothing) Then
            _instance = New ObjectsTransformerVisitorSpecific()
        End If
        Return _instance
    End Function

    Public Shared Sub DeleteInstance()
        _instance = Nothing
    End Sub

    ''' <summary>
    ''' Protected so that outside code obtains the object through Instance rather than building
    ''' extra copies.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        _dependencies = New List(Of IUMLDependency)()
        _jdependencies = New javaModelCollection(Of JavaSignal)()
        javaReturnObjects = New List(Of JavaObject)
    End Sub

    Public Overrides Function visitObject(ByVal obj As Global.StarUML.IUMLObject) As Boolean
        ' Adding the object before recursing puts every owner ahead of its nested objects in
        ' _objects, and objectsPostProcessing relies on that order to find the owner already in
        ' _jobjects.
        _objects.Add(obj)
        Dim index As Integer
        Dim count As Integer = obj.GetSlotCount()

        ' umlObject slots
        For index = 0 To count - 1
            Dim slot As IUMLAttributeLink = obj.GetSlotAt(index)
            visitAttributeLink(slot)
        Next

        ' nested objects and links
        count = obj.GetOwnedInstanceCount()
        For index = 0 To count - 1
            Dim ownedInstance As IUMLInstance = obj.GetOwnedInstanceAt(index)
            ' Only owned instances of kind UMLObject are recursed into; other instance kinds are
            ' skipped.
            If ownedInstance.IsKindOf("UMLObject") Then
                Dim nestedObj As IUMLObject = ownedInstance
                visitObject(nestedObj)
            End If
        Next
        count = obj.GetOwnedLinkCount()
        For index = 0 To count - 1
            Dim lnk As IUMLLink = obj.GetOwnedLinkAt(index)
            ' Links owned by an object go through the same visitLink as links owned by a package;
            ' linksPostProcessing later tells the two apart by Namespace.
            visitLink(lnk)
        Next
        Return True
    End Function


    Public Overrides Function visitDependency(ByVal dep As Global.StarUML.IUMLDependency) As Boolean
        _dependencies.Add(dep)
        Return Nothing
    End Function

    Private Sub objectsPostProcessing()

        Dim i As Integer
        For i = 0 To _objects.Count - 1
            Dim obj As IUMLObject = _objects.Item(i)
            Dim jobj As JavaObject = New JavaObject()
            Me.setBasicFields(jobj, obj)
            Dim g As System.Guid
            'The object is represented by PRINEVIK instance
            If (Not obj.Namespace Is Nothing) Then

                ' If the namespace package is not in _packages, the object gets no owner and no
                ' classifier, but it is still registered in _jobjects below.
                g = base64toRegistryGuid(obj.Namespace.GetGuid())
                If (_packages.ContainsKey(g)) Then

                    jobj.Owner = _packages.Item(g)

                    If (obj.Classifier Is Nothing) Then
                        ' Resets the singleton before aborting, so a later Instance() call does
                        ' not reuse the half-filled lists.
                        DeleteInstance()
                        Throw New FatalException("There is no classifier seting for object: " & jobj.Owner.getUMLFullyQualifiedName & jobj.name)
                    End If
                    jobj.classifierPathName = obj.Classifier.Pathname
                    g = base64toRegistryGuid(obj.Classifier.GetGuid())
                    If _interfaces.ContainsKey(g) Then
                        jobj._myClass = _interfaces.Item(g)
                    End If
                    ' add jobject to it's owner package
                    jobj.Owner.Objects.Add(jobj)
                    If "return".Equals(jobj.Stereotype) Then
                        javaReturnObjects.Add(jobj)
                    End If
                End If

            Else 'The object is nested object
                ' With no namespace the object is nested: its owner object must already be in
                ' _jobjects, and that object's package becomes this object's Owner as well.
                g = base64toRegistryGuid(obj.Owner.GetGuid())

                If _jobjects.ContainsKey(g) Then
                    jobj.OwnerObject = _jobjects.Item(g)
                    jobj.Owner = _jobjects.Item(g).Owner
                    If obj.Classifier Is Nothing Then
                        Me.DeleteInstance()
                        Throw New FatalException("There is no classifier seting for object: " & jobj.Owner.getUMLFullyQualifiedName & jobj.name)
                    End If
                    jobj.classifierPathName = obj.Classifier.Pathname
                    g = base64toRegistryGuid(obj.Classifier.GetGuid())
                    If _interfaces.ContainsKey(g) Then
                        jobj._myClass = _interfaces.Item(g)
                    End If

                    jobj.OwnerObject.nestedObjects.Add(jobj)
                    If "return".Equals(jobj.Stereotype) Then
                        javaReturnObjects.Add(jobj)
                    End If
                End If
            End If

            jobj.Documentation = obj.Documentation
            ' Every object is registered, resolved or not, so that links and dependencies can
            ' still find it by GUID.
            _jobjects.Add(jobj.guid, jobj)

        Next

    End Sub

    Private Sub linksPostProcessing()

        For i As Integer = 0 To _links.Count - 1
            Dim lnk As IUMLLink = _links.Item(i)
            Dim jlnk As New JavaLink
            Me.setBasicFields(jlnk, lnk)
            jlnk.Documentation = lnk.Documentation
            ' The link is read as having exactly two ends; slot names come from connections 0 and
            ' 1.
            jlnk.Slot1 = lnk.GetConnectionAt(0).Name
            jlnk.Slot2 = lnk.GetConnectionAt(1).Name
            ' A name such as "a/b" gives hop "a" and downcast "b"; an empty name leaves both
            ' unset.
            If Not "".Equals(jlnk.name) Then
                jlnk.hop = Me.extractFirstParam(jlnk.name)
                jlnk.downcast = Me.extractSecondParam(jlnk.name)
            End If
            Dim g As System.Guid
            g = base64toRegistryGuid(lnk.GetConnectionAt(0).Instance.GetGuid())
            If _jobjects.ContainsKey(g) Then
                Dim jobj As JavaObject = _jobjects.Item(g)
                jlnk.Object1 = jobj
            End If

            g = base64toRegistryGuid(lnk.GetConnectionAt(1).Instance.GetGuid())
            If _jobjects.ContainsKey(g) Then
                Dim jobj As JavaObject = _jobjects.Item(g)
                jlnk.Object2 = jobj
            End If

            ' A link in a package is added to that package's Links. A link owned by an object is
            ' added to the Links of the object's package and also records the object in
            ' OwnerObject.
            If (Not lnk.Namespace Is Nothing) Then

                g = base64toRegistryGuid(lnk.Namespace.GetGuid())
                If (_packages.ContainsKey(g)) Then
                    jlnk.Owner = _packages.Item(g)
                    jlnk.Owner.Links.Add(jlnk)
                End If
            Else
                g = base64toRegistryGuid(lnk.Owner.GetGuid())
                If (_jobjects.ContainsKey(g)) Then
                    jlnk.Owner = _jobjects.Item(g).Owner
                    jlnk.OwnerObject = _jobjects.Item(g)
                    jlnk.Owner.Links.Add(jlnk)
                End If
            End If
        Next

    End Sub

    Private Sub dependencyPostProcessing()
        For i As Integer = 0 To _dependencies.Count - 1
            Dim dep As IUMLDependency = _dependencies.Item(i)
            Dim jsig As JavaSignal = New JavaSignal()
            Me.setBasicFields(jsig, dep)
            Dim g As System.Guid
            ' Only dependencies that sit in a package are converted; any other dependency just
            ' produces a message box and no JavaSignal.
            If (Not dep.Namespace Is Nothing) Then
                g = base64toRegistryGuid(dep.Namespace.GetGuid())
                If (_packages.ContainsKey(g)) Then
                    jsig.Owner = _packages.Item(g)
                End If
                jsig.Documentation = dep.Documentation
                If (Not dep.Client Is Nothing) Then
                    g = base64toRegistryGuid(dep.Client.GetGuid())
                    If (_jobjects.ContainsKey(g)) Then
                        Dim jobj As JavaObject = _jobjects.Item(g)
                        jsig.Client = jobj
                    End If
                End If
                If (Not dep.Supplier Is Nothing) Then
                    g = base64toRegistryGuid(dep.Supplier.GetGuid())
                    If (_jobjects.ContainsKey(g)) Then
                        Dim jobj As JavaObject = _jobjects.Item(g)
                        jsig.Supplier = jobj
                    End If
                End If

                ' A name such as "evt/sig/par" gives _event "evt", _signal "sig" and _parametar
                ' "par"; "evt/sig" leaves the parameter empty.
                If (Not dep.Name Is Nothing) Then
                    jsig._event = Me.extractFirstParam(dep.Name)
                    jsig._signal = Me.extractSecondParam(dep.Name)
                    jsig._parametar = Me.extractThirdParam(dep.Name)
                End If

                jsig.Owner.Signals.Add(jsig)
            Else
                MsgBox("Dependencies must be located in the packages!")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the text before the first slash, or "" when there is none: "a/b/c" gives "a".
    ''' </summary>
    Private Function extractFirstParam(ByVal s As String) As String
        If (s.IndexOf("/") <> -1) Then
            Return s.Substring(0, s.IndexOf("/"))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' With two or more slashes it returns the text between the first and last slash ("a/b/c/d"
    ''' gives "b/c"); with one slash it returns everything after it ("a/b" gives "b"); with none it
    ''' returns "".
    ''' </summary>
    Private Function extractSecondParam(ByVal s As String) As String
        If (s.IndexOf("/") <> -1) Then
            If (Not (s.LastIndexOf("/") = -1) And Not (s.IndexOf("/") = s.LastIndexOf("/"))) Then
                Return s.Substring(s.IndexOf("/") + 1, s.LastIndexOf("/") - s.IndexOf("/") - 1)
            End If
            Return s.Substring(s.IndexOf("/") + 1)
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Returns the text after the last slash only when there are at least two slashes: "a/b/c"
    ''' gives "c", while "a/b" and "abc" give "".
    ''' </summary>
    Private Function extractThirdParam(ByVal s As String) As String
        If (s.IndexOf("/") <> -1) Then
            If (Not (s.LastIndexOf("/") = -1) And Not (s.IndexOf("/") = s.LastIndexOf("/"))) Then
                Return s.Substring(s.LastIndexOf("/") + 1)
            End If
            Return ""
        End If
        Return ""

    End Function

    ''' <summary>
    ''' The inherited passes run first. Objects must be processed before attribute links, links and
    ''' dependencies, because those passes look up JavaObjects in _jobjects.
    ''' </summary>
    Public Overrides Function postProcessing() As Boolean

        Me.generalizationsPostProcessing()
        Me.realizationsPostProcessing()
        Me.assocciationsPostProcessing()
        Me.objectsPostProcessing()
        Me.attributesLinksPostProcessing()
        Me.linksPostProcessing()
        Me.dependencyPostProcessing()
        Return True
    End Function
End Class
