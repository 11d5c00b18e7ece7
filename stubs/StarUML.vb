' Stand-in for the StarUML host program, which this machine lacks. It is not StarUML: it holds only
' the types and members that the TorvoRix add-in calls, and keeps the model, the selection, the
' options and the profiles in memory. Profiles (*.prf) and options files (*.opt) are read from the
' modules folder below the registry value HKLM\SOFTWARE\StarUML\InstallDir, as the host installs
' them. A string that the host hands back is Nothing when it is empty, as an empty host string
' reaches .NET through COM.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

Public Enum UMLVisibilityKind
    vkPublic = 0
    vkProtected = 1
    vkPrivate = 2
    vkPackage = 3
End Enum

Public Enum UMLParameterDirectionKind
    pdkIn
    pdkInout
    pdkOut
    pdkReturn
    UMLP_RETURN = pdkReturn
End Enum

Public Enum UMLOrderingKind
    okUnordered
    okOrdered
End Enum

Public Enum UMLScopeKind
    skInstance
    skClassifier
End Enum

Public Enum UMLChangeableKind
    ckChangeable
    ckFrozen
    ckAddOnly
End Enum

Public Enum UMLCallConcurrencyKind
    cckSequential
    cckGuarded
    cckConcurrent
End Enum

Public Interface IStarUMLAddIn
    Sub InitializeAddIn()
    Sub FinalizeAddIn()
    Sub DoMenuAction(ByVal actionID As Integer)
End Interface

Public Interface IModel
    Function GetClassName() As String
    Function GetGuid() As String
    Function IsKindOf(ByVal className As String) As Boolean
End Interface

Public Interface IStereotype
    ReadOnly Property Name As String
End Interface

Public Interface IUMLModelElement
    Inherits IModel
    Property Name As String
    ReadOnly Property [Namespace] As IUMLNamespace
    ReadOnly Property Pathname As String
    Property StereotypeName As String
    Property Visibility As UMLVisibilityKind
    Property Documentation As String
    Property IsAbstract As Boolean
    Property IsLeaf As Boolean
    Function GetStereotype() As IStereotype
    Function GetTaggedValueAsString(ByVal profile As String, ByVal tagSet As String, ByVal tag As String) As String
    Function GetTaggedValueAsBoolean(ByVal profile As String, ByVal tagSet As String, ByVal tag As String) As Boolean
    Function GetTaggedValueAsEnum(ByVal profile As String, ByVal tagSet As String, ByVal tag As String) As String
    Sub SetTaggedValueAsString(ByVal profile As String, ByVal tagSet As String, ByVal tag As String, ByVal value As String)
End Interface

Public Interface IUMLNamespace
    Inherits IUMLModelElement
    Function GetOperationCount() As Integer
    Function GetOperationAt(ByVal index As Integer) As IUMLOperation
End Interface

''' <summary>A package is handed to the add-in as a classifier too, as the add-in takes it.</summary>
Public Interface IUMLPackage
    Inherits IUMLClassifier
    Function GetOwnedElementCount() As Integer
    Function GetOwnedElementAt(ByVal index As Integer) As IUMLModelElement
End Interface

Public Interface IUMLModel
    Inherits IUMLPackage
End Interface

Public Interface IUMLClassifier
    Inherits IUMLNamespace
    Function GetAttributeCount() As Integer
    Function GetAttributeAt(ByVal index As Integer) As IUMLAttribute
    Function GetGeneralizationCount() As Integer
    Function GetGeneralizationAt(ByVal index As Integer) As IUMLGeneralization
    Function GetSpecializationCount() As Integer
    Function GetSpecializationAt(ByVal index As Integer) As IUMLGeneralization
    Function GetAssociationCount() As Integer
    Function GetAssociationAt(ByVal index As Integer) As IUMLAssociationEnd
    Function GetClientDependencyCount() As Integer
    Function GetClientDependencyAt(ByVal index As Integer) As IUMLDependency
End Interface

Public Interface IUMLClass
    Inherits IUMLClassifier
End Interface

Public Interface IUMLAssociationClass
    Inherits IUMLClass
    ReadOnly Property AssociationSide As IUMLAssociation
    ReadOnly Property ClassSide As IUMLClass
End Interface

Public Interface IUMLInterface
    Inherits IUMLClassifier
End Interface

Public Interface IUMLSignal
    Inherits IUMLClassifier
End Interface

Public Interface IUMLException
    Inherits IUMLSignal
End Interface

Public Interface IUMLEnumeration
    Inherits IUMLClassifier
    Function GetLiteralCount() As Integer
    Function GetLiteralAt(ByVal index As Integer) As IUMLEnumerationLiteral
End Interface

Public Interface IUMLEnumerationLiteral
    Inherits IUMLModelElement
End Interface

Public Interface IUMLAttribute
    Inherits IUMLModelElement
    ReadOnly Property Owner As IUMLClassifier
    Property TypeExpression As String
    Property Type_ As IUMLClassifier
    Property InitialValue As String
    Property Multiplicity As String
    Property OwnerScope As UMLScopeKind
    Property Changeability As UMLChangeableKind
End Interface

Public Interface IUMLOperation
    Inherits IUMLModelElement
    ReadOnly Property Owner As IUMLClassifier
    Property OwnerScope As UMLScopeKind
    Property Concurrency As UMLCallConcurrencyKind
    Function GetParameterCount() As Integer
    Function GetParameterAt(ByVal index As Integer) As IUMLParameter
    Function GetRaisedSignalCount() As Integer
    Function GetRaisedSignalAt(ByVal index As Integer) As IUMLSignal
    Sub AddRaisedSignal(ByVal signal As IUMLSignal)
End Interface

Public Interface IUMLParameter
    Inherits IUMLModelElement
    Property TypeExpression As String
    Property Type_ As IUMLClassifier
    Property DefaultValue As String
    Property DirectionKind As UMLParameterDirectionKind
End Interface

Public Interface IUMLAssociation
    Inherits IUMLModelElement
    Function GetConnectionAt(ByVal index As Integer) As IUMLAssociationEnd
    ReadOnly Property AssociationClass As IUMLAssociationClass
End Interface

Public Interface IUMLAssociationEnd
    Inherits IUMLModelElement
    ReadOnly Property Participant As IUMLClassifier
    Property Multiplicity As String
    Property IsNavigable As Boolean
    Property Ordering As UMLOrderingKind
    Function GetOtherSide() As IUMLAssociationEnd
End Interface

Public Interface IUMLGeneralization
    Inherits IUMLModelElement
    ReadOnly Property Child As IUMLClassifier
    ReadOnly Property Parent As IUMLClassifier
End Interface

Public Interface IUMLDependency
    Inherits IUMLModelElement
    ReadOnly Property Client As IUMLModelElement
    ReadOnly Property Supplier As IUMLModelElement
End Interface

Public Interface IUMLRealization
    Inherits IUMLDependency
End Interface

Public Interface IUMLInstance
    Inherits IUMLModelElement
    Property Classifier As IUMLClassifier
End Interface

Public Interface IUMLObject
    Inherits IUMLInstance
    ReadOnly Property Owner As IUMLModelElement
    Function GetSlotCount() As Integer
    Function GetSlotAt(ByVal index As Integer) As IUMLAttributeLink
    Function GetOwnedInstanceCount() As Integer
    Function GetOwnedInstanceAt(ByVal index As Integer) As IUMLInstance
    Function GetOwnedLinkCount() As Integer
    Function GetOwnedLinkAt(ByVal index As Integer) As IUMLLink
End Interface

Public Interface IUMLAttributeLink
    Inherits IUMLModelElement
    ReadOnly Property Instance As IUMLInstance
    ReadOnly Property Attribute As IUMLAttribute
    Property ValueExpression As String
End Interface

Public Interface IUMLLink
    Inherits IUMLModelElement
    ReadOnly Property Owner As IUMLModelElement
    Function GetConnectionAt(ByVal index As Integer) As IUMLLinkEnd
End Interface

Public Interface IUMLLinkEnd
    Inherits IUMLModelElement
    ReadOnly Property Instance As IUMLInstance
End Interface

Public Interface ISelectionManager
    Function GetSelectedModelAt(ByVal index As Integer) As IUMLModelElement
    Sub SelectModel(ByVal element As IUMLModelElement)
    Sub DeselectAll()
End Interface

Public Interface IProjectManager
    Sub OpenProject(ByVal fileName As String)
    ReadOnly Property FileName As String
End Interface

Public Interface IUMLFactory
    Function CreateModel(ByVal name As String) As IUMLModel
    Function CreatePackage(ByVal owner As IUMLPackage) As IUMLPackage
    Function CreateClass(ByVal owner As IUMLPackage) As IUMLClass
    Function CreateInterface(ByVal owner As IUMLPackage) As IUMLInterface
    Function CreateEnumeration(ByVal owner As IUMLPackage) As IUMLEnumeration
    Function CreateException(ByVal owner As IUMLPackage) As IUMLException
    Function CreateSignal(ByVal owner As IUMLPackage) As IUMLSignal
    Function CreateDataType(ByVal owner As IUMLPackage) As IUMLClassifier
    Function CreateEnumerationLiteral(ByVal owner As IUMLEnumeration) As IUMLEnumerationLiteral
    Function CreateAttribute(ByVal owner As IUMLClassifier) As IUMLAttribute
    Function CreateOperation(ByVal owner As IUMLClassifier) As IUMLOperation
    Function CreateParameter(ByVal owner As IUMLOperation) As IUMLParameter
    Function CreateAssociation(ByVal owner As IUMLPackage, ByVal end1 As IUMLClassifier, ByVal end2 As IUMLClassifier) As IUMLAssociation
    Function CreateAssociationClass(ByVal owner As IUMLPackage, ByVal association As IUMLAssociation) As IUMLAssociationClass
    Function CreateGeneralization(ByVal owner As IUMLPackage, ByVal child As IUMLClassifier, ByVal parent As IUMLClassifier) As IUMLGeneralization
    Function CreateDependency(ByVal owner As IUMLPackage, ByVal client As IUMLModelElement, ByVal supplier As IUMLModelElement) As IUMLDependency
    Function CreateRealization(ByVal owner As IUMLPackage, ByVal client As IUMLClassifier, ByVal supplier As IUMLClassifier) As IUMLRealization
    Function CreateObject(ByVal owner As IUMLModelElement, ByVal classifier As IUMLClassifier) As IUMLObject
    Function CreateAttributeLink(ByVal owner As IUMLObject, ByVal attribute As IUMLAttribute) As IUMLAttributeLink
    Function CreateLink(ByVal owner As IUMLModelElement, ByVal instance1 As IUMLInstance, ByVal instance2 As IUMLInstance) As IUMLLink
End Interface

Public Interface IStarUMLApplication
    ReadOnly Property SelectionManager As ISelectionManager
    ReadOnly Property ProjectManager As IProjectManager
    ReadOnly Property UMLFactory As IUMLFactory
    Function GetOptionValue(ByVal schemaID As String, ByVal key As String) As Object
    Sub SetOptionValue(ByVal schemaID As String, ByVal key As String, ByVal value As Object)
End Interface

''' <summary>
''' One application per process: every New StarUMLApplication sees the same selection, project,
''' factory and options, as every add-in object sees the one running StarUML.
''' </summary>
Public Class StarUMLApplication
    Implements IStarUMLApplication
    Private Shared ReadOnly _selection As New SelectionManager
    Private Shared ReadOnly _project As New ProjectManager
    Private Shared ReadOnly _factory As New UMLFactory
    Private Shared ReadOnly _options As New Dictionary(Of String, Object)

    Public ReadOnly Property SelectionManager As ISelectionManager Implements IStarUMLApplication.SelectionManager
        Get
            Return _selection
        End Get
    End Property

    Public ReadOnly Property ProjectManager As IProjectManager Implements IStarUMLApplication.ProjectManager
        Get
            Return _project
        End Get
    End Property

    Public ReadOnly Property UMLFactory As IUMLFactory Implements IStarUMLApplication.UMLFactory
        Get
            Return _factory
        End Get
    End Property

    ''' <summary>
    ''' The value set through the options dialog, else the default that the schema's options file
    ''' declares. An unknown key raises an error.
    ''' </summary>
    Public Function GetOptionValue(ByVal schemaID As String, ByVal key As String) As Object Implements IStarUMLApplication.GetOptionValue
        If _options.ContainsKey(schemaID & "." & key) Then Return _options(schemaID & "." & key)
        Return Install.OptionDefaults(schemaID)(key)
    End Function

    Public Sub SetOptionValue(ByVal schemaID As String, ByVal key As String, ByVal value As Object) Implements IStarUMLApplication.SetOptionValue
        _options(schemaID & "." & key) = value
    End Sub
End Class

Public Class SelectionManager
    Implements ISelectionManager
    Private ReadOnly _selected As New List(Of IUMLModelElement)

    Public Function GetSelectedModelAt(ByVal index As Integer) As IUMLModelElement Implements ISelectionManager.GetSelectedModelAt
        If index >= _selected.Count Then Return Nothing
        Return _selected(index)
    End Function

    Public Sub SelectModel(ByVal element As IUMLModelElement) Implements ISelectionManager.SelectModel
        _selected.Add(element)
    End Sub

    Public Sub DeselectAll() Implements ISelectionManager.DeselectAll
        _selected.Clear()
    End Sub
End Class

''' <summary>
''' The stand-in reads no project files: it keeps the name of the one it was asked to open.
''' </summary>
Public Class ProjectManager
    Implements IProjectManager
    Private _fileName As String

    Public Sub OpenProject(ByVal fileName As String) Implements IProjectManager.OpenProject
        _fileName = fileName
    End Sub

    Public ReadOnly Property FileName As String Implements IProjectManager.FileName
        Get
            Return _fileName
        End Get
    End Property
End Class

''' <summary>
''' The profiles and options files of the installed modules, read once from the install folder.
''' </summary>
Friend Class Install
    ''' <summary>Profile name to "TagSet.Tag" to default value. UMLStandard is built in.</summary>
    Friend Shared ReadOnly Profiles As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>Schema id to option key to default value.</summary>
    Friend Shared ReadOnly OptionDefaults As New Dictionary(Of String, Dictionary(Of String, Object))

    Shared Sub New()
        Profiles("UMLStandard") = New Dictionary(Of String, String) From {{"Default.Implementation", ""}}
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\StarUML")
        Dim modules As String = Path.Combine(CStr(key.GetValue("InstallDir")), "modules")
        For Each file As String In Directory.GetFiles(modules, "*.prf", SearchOption.AllDirectories)
            Dim doc As New XmlDocument
            doc.Load(file)
            Dim tags As New Dictionary(Of String, String)
            For Each tag As XmlElement In doc.GetElementsByTagName("TAG")
                tags(tag.ParentNode.Attributes("name").Value & "." & tag.GetAttribute("name")) = tag.GetAttribute("default")
            Next
            Profiles(doc.DocumentElement.GetAttribute("name")) = tags
        Next
        For Each file As String In Directory.GetFiles(modules, "*.opt", SearchOption.AllDirectories)
            Dim doc As New XmlDocument
            doc.Load(file)
            Dim values As New Dictionary(Of String, Object)
            For Each opt As XmlElement In doc.GetElementsByTagName("OPTION")
                values(opt.GetAttribute("key")) = opt.GetAttribute("default")
            Next
            OptionDefaults(doc.DocumentElement.GetAttribute("schema")) = values
        Next
    End Sub
End Class

Public Class Stereotype
    Implements IStereotype
    Private ReadOnly _name As String

    Friend Sub New(ByVal name As String)
        _name = name
    End Sub

    Public ReadOnly Property Name As String Implements IStereotype.Name
        Get
            Return _name
        End Get
    End Property
End Class

''' <summary>
''' An element of the model. Its class name is the StarUML class name that GetClassName gives, and
''' its base classes are the kinds that IsKindOf follows. Children are kept in creation order.
''' </summary>
Public MustInherit Class UMLModelElement
    Implements IUMLModelElement
    Private ReadOnly _guid As String = Convert.ToBase64String(Guid.NewGuid().ToByteArray())
    Private ReadOnly _tags As New Dictionary(Of String, String)
    Private _name, _stereotype, _documentation As String
    Friend _owner As UMLModelElement
    Friend ReadOnly Children As New List(Of UMLModelElement)

    ''' <summary>An empty host string reaches the add-in as Nothing.</summary>
    Protected Shared Function HostString(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return Nothing
        Return value
    End Function

    Friend Function ChildrenOf(Of T)() As List(Of T)
        Return Children.OfType(Of T)().ToList()
    End Function

    Public Function GetClassName() As String Implements IModel.GetClassName
        Return Me.GetType().Name
    End Function

    Public Function GetGuid() As String Implements IModel.GetGuid
        Return _guid
    End Function

    Public Function IsKindOf(ByVal className As String) As Boolean Implements IModel.IsKindOf
        Dim t As Type = Me.GetType()
        While t IsNot Nothing
            If t.Name = className Then Return True
            t = t.BaseType
        End While
        Return False
    End Function

    Public Property Name As String Implements IUMLModelElement.Name
        Get
            Return HostString(_name)
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>The owner, when the owner is a namespace; a nested object has none.</summary>
    Public ReadOnly Property [Namespace] As IUMLNamespace Implements IUMLModelElement.Namespace
        Get
            Return TryCast(_owner, IUMLNamespace)
        End Get
    End Property

    ''' <summary>"::Model::pkg::Class", through the owners.</summary>
    Public ReadOnly Property Pathname As String Implements IUMLModelElement.Pathname
        Get
            Dim ownerPath As String = If(_owner Is Nothing, "", _owner.Pathname)
            Return ownerPath & "::" & _name
        End Get
    End Property

    Public Property StereotypeName As String Implements IUMLModelElement.StereotypeName
        Get
            Return HostString(_stereotype)
        End Get
        Set(ByVal value As String)
            _stereotype = value
        End Set
    End Property

    Public Property Visibility As UMLVisibilityKind Implements IUMLModelElement.Visibility

    Public Property Documentation As String Implements IUMLModelElement.Documentation
        Get
            Return HostString(_documentation)
        End Get
        Set(ByVal value As String)
            _documentation = value
        End Set
    End Property

    Public Property IsAbstract As Boolean Implements IUMLModelElement.IsAbstract

    Public Property IsLeaf As Boolean Implements IUMLModelElement.IsLeaf

    Public Function GetStereotype() As IStereotype Implements IUMLModelElement.GetStereotype
        If String.IsNullOrEmpty(_stereotype) Then Return Nothing
        Return New Stereotype(_stereotype)
    End Function

    ''' <summary>
    ''' The profile's tag definition, which the model must include; UMLStandard is always included.
    ''' </summary>
    Private Function TagKey(ByVal profile As String, ByVal tagSet As String, ByVal tag As String) As String
        Dim root As UMLModelElement = Me
        While root._owner IsNot Nothing
            root = root._owner
        End While
        Dim model As UMLModel = TryCast(root, UMLModel)
        If profile <> "UMLStandard" AndAlso (model Is Nothing OrElse Not model.Profiles.Contains(profile)) Then
            Throw New InvalidOperationException("Profile " & profile & " is not included in the model")
        End If
        If Not Install.Profiles.ContainsKey(profile) OrElse Not Install.Profiles(profile).ContainsKey(tagSet & "." & tag) Then
            Throw New InvalidOperationException("Tag definition " & tagSet & "." & tag & " not found in profile " & profile)
        End If
        Return profile & "." & tagSet & "." & tag
    End Function

    ''' <summary>The value set on the element, else the default that the profile declares.</summary>
    Public Function GetTaggedValueAsString(ByVal profile As String, ByVal tagSet As String, ByVal tag As String) As String Implements IUMLModelElement.GetTaggedValueAsString
        Dim key As String = TagKey(profile, tagSet, tag)
        If _tags.ContainsKey(key) Then Return HostString(_tags(key))
        Return HostString(Install.Profiles(profile)(tagSet & "." & tag))
    End Function

    Public Function GetTaggedValueAsBoolean(ByVal profile As String, ByVal tagSet As String, ByVal tag As String) As Boolean Implements IUMLModelElement.GetTaggedValueAsBoolean
        Return CBool(If(GetTaggedValueAsString(profile, tagSet, tag), "False"))
    End Function

    Public Function GetTaggedValueAsEnum(ByVal profile As String, ByVal tagSet As String, ByVal tag As String) As String Implements IUMLModelElement.GetTaggedValueAsEnum
        Return GetTaggedValueAsString(profile, tagSet, tag)
    End Function

    Public Sub SetTaggedValueAsString(ByVal profile As String, ByVal tagSet As String, ByVal tag As String, ByVal value As String) Implements IUMLModelElement.SetTaggedValueAsString
        _tags(TagKey(profile, tagSet, tag)) = value
    End Sub
End Class

Public MustInherit Class UMLNamespace
    Inherits UMLModelElement
    Implements IUMLNamespace

    Public Function GetOperationCount() As Integer Implements IUMLNamespace.GetOperationCount
        Return ChildrenOf(Of UMLOperation).Count
    End Function

    Public Function GetOperationAt(ByVal index As Integer) As IUMLOperation Implements IUMLNamespace.GetOperationAt
        Return ChildrenOf(Of UMLOperation)(index)
    End Function
End Class

''' <summary>
''' UMLPackage derives from UMLClassifier here, so packages and the model answer true to
''' IsKindOf("UMLClassifier") and to TypeOf checks against IUMLClassifier. In StarUML's metamodel,
''' as in UML, a package is a namespace but not a classifier.
''' </summary>
Public Class UMLPackage
    Inherits UMLClassifier
    Implements IUMLPackage

    Public Function GetOwnedElementCount() As Integer Implements IUMLPackage.GetOwnedElementCount
        Return Children.Count
    End Function

    Public Function GetOwnedElementAt(ByVal index As Integer) As IUMLModelElement Implements IUMLPackage.GetOwnedElementAt
        Return Children(index)
    End Function
End Class

Public Class UMLModel
    Inherits UMLPackage
    Implements IUMLModel
    Friend ReadOnly Profiles As New List(Of String)

    ''' <summary>What a user does with Ctrl-F8: the model takes in the profile's tag definitions.</summary>
    Public Sub IncludeProfile(ByVal profile As String)
        If Not Install.Profiles.ContainsKey(profile) Then Throw New InvalidOperationException("Profile " & profile & " is not installed")
        Profiles.Add(profile)
    End Sub
End Class

Public MustInherit Class UMLClassifier
    Inherits UMLNamespace
    Implements IUMLClassifier
    Friend ReadOnly Generalizations As New List(Of UMLGeneralization)
    Friend ReadOnly Specializations As New List(Of UMLGeneralization)
    Friend ReadOnly AssociationEnds As New List(Of UMLAssociationEnd)
    Friend ReadOnly ClientDependencies As New List(Of UMLDependency)

    Public Function GetAttributeCount() As Integer Implements IUMLClassifier.GetAttributeCount
        Return ChildrenOf(Of UMLAttribute).Count
    End Function

    Public Function GetAttributeAt(ByVal index As Integer) As IUMLAttribute Implements IUMLClassifier.GetAttributeAt
        Return ChildrenOf(Of UMLAttribute)(index)
    End Function

    Public Function GetGeneralizationCount() As Integer Implements IUMLClassifier.GetGeneralizationCount
        Return Generalizations.Count
    End Function

    Public Function GetGeneralizationAt(ByVal index As Integer) As IUMLGeneralization Implements IUMLClassifier.GetGeneralizationAt
        Return Generalizations(index)
    End Function

    Public Function GetSpecializationCount() As Integer Implements IUMLClassifier.GetSpecializationCount
        Return Specializations.Count
    End Function

    Public Function GetSpecializationAt(ByVal index As Integer) As IUMLGeneralization Implements IUMLClassifier.GetSpecializationAt
        Return Specializations(index)
    End Function

    ''' <summary>The association ends whose participant this classifier is.</summary>
    Public Function GetAssociationCount() As Integer Implements IUMLClassifier.GetAssociationCount
        Return AssociationEnds.Count
    End Function

    Public Function GetAssociationAt(ByVal index As Integer) As IUMLAssociationEnd Implements IUMLClassifier.GetAssociationAt
        Return AssociationEnds(index)
    End Function

    Public Function GetClientDependencyCount() As Integer Implements IUMLClassifier.GetClientDependencyCount
        Return ClientDependencies.Count
    End Function

    Public Function GetClientDependencyAt(ByVal index As Integer) As IUMLDependency Implements IUMLClassifier.GetClientDependencyAt
        Return ClientDependencies(index)
    End Function
End Class

Public Class UMLClass
    Inherits UMLClassifier
    Implements IUMLClass
End Class

''' <summary>Joins an association to a class; the class side is the association class itself.</summary>
Public Class UMLAssociationClass
    Inherits UMLClass
    Implements IUMLAssociationClass
    Friend _association As UMLAssociation

    Public ReadOnly Property AssociationSide As IUMLAssociation Implements IUMLAssociationClass.AssociationSide
        Get
            Return _association
        End Get
    End Property

    Public ReadOnly Property ClassSide As IUMLClass Implements IUMLAssociationClass.ClassSide
        Get
            Return Me
        End Get
    End Property
End Class

Public Class UMLInterface
    Inherits UMLClassifier
    Implements IUMLInterface
End Class

Public Class UMLSignal
    Inherits UMLClassifier
    Implements IUMLSignal
End Class

Public Class UMLException
    Inherits UMLSignal
    Implements IUMLException
End Class

''' <summary>A type such as Integer or Text that an attribute's Type_ can name.</summary>
Public Class UMLDataType
    Inherits UMLClassifier
End Class

Public Class UMLEnumeration
    Inherits UMLClassifier
    Implements IUMLEnumeration

    Public Function GetLiteralCount() As Integer Implements IUMLEnumeration.GetLiteralCount
        Return ChildrenOf(Of UMLEnumerationLiteral).Count
    End Function

    Public Function GetLiteralAt(ByVal index As Integer) As IUMLEnumerationLiteral Implements IUMLEnumeration.GetLiteralAt
        Return ChildrenOf(Of UMLEnumerationLiteral)(index)
    End Function
End Class

Public Class UMLEnumerationLiteral
    Inherits UMLModelElement
    Implements IUMLEnumerationLiteral
End Class

Public Class UMLAttribute
    Inherits UMLModelElement
    Implements IUMLAttribute
    Private _typeExpression, _initialValue, _multiplicity As String

    Public ReadOnly Property Owner As IUMLClassifier Implements IUMLAttribute.Owner
        Get
            Return _owner
        End Get
    End Property

    Public Property TypeExpression As String Implements IUMLAttribute.TypeExpression
        Get
            Return HostString(_typeExpression)
        End Get
        Set(ByVal value As String)
            _typeExpression = value
        End Set
    End Property

    Public Property Type_ As IUMLClassifier Implements IUMLAttribute.Type_

    Public Property InitialValue As String Implements IUMLAttribute.InitialValue
        Get
            Return HostString(_initialValue)
        End Get
        Set(ByVal value As String)
            _initialValue = value
        End Set
    End Property

    Public Property Multiplicity As String Implements IUMLAttribute.Multiplicity
        Get
            Return HostString(_multiplicity)
        End Get
        Set(ByVal value As String)
            _multiplicity = value
        End Set
    End Property

    Public Property OwnerScope As UMLScopeKind Implements IUMLAttribute.OwnerScope

    Public Property Changeability As UMLChangeableKind Implements IUMLAttribute.Changeability
End Class

Public Class UMLOperation
    Inherits UMLModelElement
    Implements IUMLOperation
    Private ReadOnly _raisedSignals As New List(Of IUMLSignal)

    Public ReadOnly Property Owner As IUMLClassifier Implements IUMLOperation.Owner
        Get
            Return _owner
        End Get
    End Property

    Public Property OwnerScope As UMLScopeKind Implements IUMLOperation.OwnerScope

    Public Property Concurrency As UMLCallConcurrencyKind Implements IUMLOperation.Concurrency

    Public Function GetParameterCount() As Integer Implements IUMLOperation.GetParameterCount
        Return ChildrenOf(Of UMLParameter).Count
    End Function

    Public Function GetParameterAt(ByVal index As Integer) As IUMLParameter Implements IUMLOperation.GetParameterAt
        Return ChildrenOf(Of UMLParameter)(index)
    End Function

    Public Function GetRaisedSignalCount() As Integer Implements IUMLOperation.GetRaisedSignalCount
        Return _raisedSignals.Count
    End Function

    Public Function GetRaisedSignalAt(ByVal index As Integer) As IUMLSignal Implements IUMLOperation.GetRaisedSignalAt
        Return _raisedSignals(index)
    End Function

    Public Sub AddRaisedSignal(ByVal signal As IUMLSignal) Implements IUMLOperation.AddRaisedSignal
        _raisedSignals.Add(signal)
    End Sub
End Class

Public Class UMLParameter
    Inherits UMLModelElement
    Implements IUMLParameter
    Private _typeExpression, _defaultValue As String

    Public Property TypeExpression As String Implements IUMLParameter.TypeExpression
        Get
            Return HostString(_typeExpression)
        End Get
        Set(ByVal value As String)
            _typeExpression = value
        End Set
    End Property

    Public Property Type_ As IUMLClassifier Implements IUMLParameter.Type_

    Public Property DefaultValue As String Implements IUMLParameter.DefaultValue
        Get
            Return HostString(_defaultValue)
        End Get
        Set(ByVal value As String)
            _defaultValue = value
        End Set
    End Property

    Public Property DirectionKind As UMLParameterDirectionKind Implements IUMLParameter.DirectionKind
End Class

Public Class UMLAssociation
    Inherits UMLModelElement
    Implements IUMLAssociation
    Friend _associationClass As UMLAssociationClass

    Public Function GetConnectionAt(ByVal index As Integer) As IUMLAssociationEnd Implements IUMLAssociation.GetConnectionAt
        Return ChildrenOf(Of UMLAssociationEnd)(index)
    End Function

    Public ReadOnly Property AssociationClass As IUMLAssociationClass Implements IUMLAssociation.AssociationClass
        Get
            Return _associationClass
        End Get
    End Property
End Class

Public Class UMLAssociationEnd
    Inherits UMLModelElement
    Implements IUMLAssociationEnd
    Friend _participant As UMLClassifier
    Private _multiplicity As String

    Public ReadOnly Property Participant As IUMLClassifier Implements IUMLAssociationEnd.Participant
        Get
            Return _participant
        End Get
    End Property

    Public Property Multiplicity As String Implements IUMLAssociationEnd.Multiplicity
        Get
            Return HostString(_multiplicity)
        End Get
        Set(ByVal value As String)
            _multiplicity = value
        End Set
    End Property

    Public Property IsNavigable As Boolean = True Implements IUMLAssociationEnd.IsNavigable

    Public Property Ordering As UMLOrderingKind Implements IUMLAssociationEnd.Ordering

    Public Function GetOtherSide() As IUMLAssociationEnd Implements IUMLAssociationEnd.GetOtherSide
        Return _owner.ChildrenOf(Of UMLAssociationEnd).First(Function(e) e IsNot Me)
    End Function
End Class

Public Class UMLGeneralization
    Inherits UMLModelElement
    Implements IUMLGeneralization
    Friend _child, _parent As UMLClassifier

    Public ReadOnly Property Child As IUMLClassifier Implements IUMLGeneralization.Child
        Get
            Return _child
        End Get
    End Property

    Public ReadOnly Property Parent As IUMLClassifier Implements IUMLGeneralization.Parent
        Get
            Return _parent
        End Get
    End Property
End Class

Public Class UMLDependency
    Inherits UMLModelElement
    Implements IUMLDependency
    Friend _client, _supplier As IUMLModelElement

    Public ReadOnly Property Client As IUMLModelElement Implements IUMLDependency.Client
        Get
            Return _client
        End Get
    End Property

    Public ReadOnly Property Supplier As IUMLModelElement Implements IUMLDependency.Supplier
        Get
            Return _supplier
        End Get
    End Property
End Class

Public Class UMLRealization
    Inherits UMLDependency
    Implements IUMLRealization
End Class

Public MustInherit Class UMLInstance
    Inherits UMLModelElement
    Implements IUMLInstance

    Public Property Classifier As IUMLClassifier Implements IUMLInstance.Classifier
End Class

Public Class UMLObject
    Inherits UMLInstance
    Implements IUMLObject

    Public ReadOnly Property Owner As IUMLModelElement Implements IUMLObject.Owner
        Get
            Return _owner
        End Get
    End Property

    Public Function GetSlotCount() As Integer Implements IUMLObject.GetSlotCount
        Return ChildrenOf(Of UMLAttributeLink).Count
    End Function

    Public Function GetSlotAt(ByVal index As Integer) As IUMLAttributeLink Implements IUMLObject.GetSlotAt
        Return ChildrenOf(Of UMLAttributeLink)(index)
    End Function

    Public Function GetOwnedInstanceCount() As Integer Implements IUMLObject.GetOwnedInstanceCount
        Return ChildrenOf(Of UMLInstance).Count
    End Function

    Public Function GetOwnedInstanceAt(ByVal index As Integer) As IUMLInstance Implements IUMLObject.GetOwnedInstanceAt
        Return ChildrenOf(Of UMLInstance)(index)
    End Function

    Public Function GetOwnedLinkCount() As Integer Implements IUMLObject.GetOwnedLinkCount
        Return ChildrenOf(Of UMLLink).Count
    End Function

    Public Function GetOwnedLinkAt(ByVal index As Integer) As IUMLLink Implements IUMLObject.GetOwnedLinkAt
        Return ChildrenOf(Of UMLLink)(index)
    End Function
End Class

Public Class UMLAttributeLink
    Inherits UMLModelElement
    Implements IUMLAttributeLink
    Friend _attribute As IUMLAttribute
    Private _value As String

    Public ReadOnly Property Instance As IUMLInstance Implements IUMLAttributeLink.Instance
        Get
            Return _owner
        End Get
    End Property

    Public ReadOnly Property Attribute As IUMLAttribute Implements IUMLAttributeLink.Attribute
        Get
            Return _attribute
        End Get
    End Property

    Public Property ValueExpression As String Implements IUMLAttributeLink.ValueExpression
        Get
            Return HostString(_value)
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property
End Class

Public Class UMLLink
    Inherits UMLModelElement
    Implements IUMLLink

    Public ReadOnly Property Owner As IUMLModelElement Implements IUMLLink.Owner
        Get
            Return _owner
        End Get
    End Property

    Public Function GetConnectionAt(ByVal index As Integer) As IUMLLinkEnd Implements IUMLLink.GetConnectionAt
        Return ChildrenOf(Of UMLLinkEnd)(index)
    End Function
End Class

Public Class UMLLinkEnd
    Inherits UMLModelElement
    Implements IUMLLinkEnd
    Friend _instance As IUMLInstance

    Public ReadOnly Property Instance As IUMLInstance Implements IUMLLinkEnd.Instance
        Get
            Return _instance
        End Get
    End Property
End Class

''' <summary>
''' Creates each element inside its owner, at the end of the owner's children.
''' </summary>
Public Class UMLFactory
    Implements IUMLFactory

    Private Shared Function Create(Of T As {UMLModelElement, New})(ByVal owner As IUMLModelElement) As T
        Dim element As New T
        element._owner = owner
        If owner IsNot Nothing Then element._owner.Children.Add(element)
        Return element
    End Function

    ''' <summary>What a user's Delete does: the element leaves its owner.</summary>
    Public Sub DeleteModel(ByVal element As IUMLModelElement)
        Dim e As UMLModelElement = element
        e._owner.Children.Remove(e)
    End Sub

    Public Function CreateModel(ByVal name As String) As IUMLModel Implements IUMLFactory.CreateModel
        Dim model As UMLModel = Create(Of UMLModel)(Nothing)
        model.Name = name
        Return model
    End Function

    Public Function CreatePackage(ByVal owner As IUMLPackage) As IUMLPackage Implements IUMLFactory.CreatePackage
        Return Create(Of UMLPackage)(owner)
    End Function

    Public Function CreateClass(ByVal owner As IUMLPackage) As IUMLClass Implements IUMLFactory.CreateClass
        Return Create(Of UMLClass)(owner)
    End Function

    Public Function CreateInterface(ByVal owner As IUMLPackage) As IUMLInterface Implements IUMLFactory.CreateInterface
        Return Create(Of UMLInterface)(owner)
    End Function

    Public Function CreateEnumeration(ByVal owner As IUMLPackage) As IUMLEnumeration Implements IUMLFactory.CreateEnumeration
        Return Create(Of UMLEnumeration)(owner)
    End Function

    Public Function CreateException(ByVal owner As IUMLPackage) As IUMLException Implements IUMLFactory.CreateException
        Return Create(Of UMLException)(owner)
    End Function

    Public Function CreateSignal(ByVal owner As IUMLPackage) As IUMLSignal Implements IUMLFactory.CreateSignal
        Return Create(Of UMLSignal)(owner)
    End Function

    Public Function CreateDataType(ByVal owner As IUMLPackage) As IUMLClassifier Implements IUMLFactory.CreateDataType
        Return Create(Of UMLDataType)(owner)
    End Function

    Public Function CreateEnumerationLiteral(ByVal owner As IUMLEnumeration) As IUMLEnumerationLiteral Implements IUMLFactory.CreateEnumerationLiteral
        Return Create(Of UMLEnumerationLiteral)(owner)
    End Function

    Public Function CreateAttribute(ByVal owner As IUMLClassifier) As IUMLAttribute Implements IUMLFactory.CreateAttribute
        Return Create(Of UMLAttribute)(owner)
    End Function

    Public Function CreateOperation(ByVal owner As IUMLClassifier) As IUMLOperation Implements IUMLFactory.CreateOperation
        Return Create(Of UMLOperation)(owner)
    End Function

    Public Function CreateParameter(ByVal owner As IUMLOperation) As IUMLParameter Implements IUMLFactory.CreateParameter
        Return Create(Of UMLParameter)(owner)
    End Function

    Public Function CreateAssociation(ByVal owner As IUMLPackage, ByVal end1 As IUMLClassifier, ByVal end2 As IUMLClassifier) As IUMLAssociation Implements IUMLFactory.CreateAssociation
        Dim association As UMLAssociation = Create(Of UMLAssociation)(owner)
        For Each participant As UMLClassifier In New IUMLClassifier() {end1, end2}
            Dim assocEnd As UMLAssociationEnd = Create(Of UMLAssociationEnd)(association)
            assocEnd._participant = participant
            participant.AssociationEnds.Add(assocEnd)
        Next
        Return association
    End Function

    Public Function CreateAssociationClass(ByVal owner As IUMLPackage, ByVal association As IUMLAssociation) As IUMLAssociationClass Implements IUMLFactory.CreateAssociationClass
        Dim associationClass As UMLAssociationClass = Create(Of UMLAssociationClass)(owner)
        associationClass._association = association
        associationClass._association._associationClass = associationClass
        Return associationClass
    End Function

    Public Function CreateGeneralization(ByVal owner As IUMLPackage, ByVal child As IUMLClassifier, ByVal parent As IUMLClassifier) As IUMLGeneralization Implements IUMLFactory.CreateGeneralization
        Dim generalization As UMLGeneralization = Create(Of UMLGeneralization)(owner)
        generalization._child = child
        generalization._parent = parent
        generalization._child.Generalizations.Add(generalization)
        generalization._parent.Specializations.Add(generalization)
        Return generalization
    End Function

    Private Shared Function Depend(Of T As {UMLDependency, New})(ByVal owner As IUMLPackage, ByVal client As IUMLModelElement, ByVal supplier As IUMLModelElement) As T
        Dim dependency As T = Create(Of T)(owner)
        dependency._client = client
        dependency._supplier = supplier
        Dim clientClassifier As UMLClassifier = TryCast(client, UMLClassifier)
        If clientClassifier IsNot Nothing Then clientClassifier.ClientDependencies.Add(dependency)
        Return dependency
    End Function

    Public Function CreateDependency(ByVal owner As IUMLPackage, ByVal client As IUMLModelElement, ByVal supplier As IUMLModelElement) As IUMLDependency Implements IUMLFactory.CreateDependency
        Return Depend(Of UMLDependency)(owner, client, supplier)
    End Function

    Public Function CreateRealization(ByVal owner As IUMLPackage, ByVal client As IUMLClassifier, ByVal supplier As IUMLClassifier) As IUMLRealization Implements IUMLFactory.CreateRealization
        Return Depend(Of UMLRealization)(owner, client, supplier)
    End Function

    Public Function CreateObject(ByVal owner As IUMLModelElement, ByVal classifier As IUMLClassifier) As IUMLObject Implements IUMLFactory.CreateObject
        Dim obj As UMLObject = Create(Of UMLObject)(owner)
        obj.Classifier = classifier
        Return obj
    End Function

    Public Function CreateAttributeLink(ByVal owner As IUMLObject, ByVal attribute As IUMLAttribute) As IUMLAttributeLink Implements IUMLFactory.CreateAttributeLink
        Dim slot As UMLAttributeLink = Create(Of UMLAttributeLink)(owner)
        slot._attribute = attribute
        Return slot
    End Function

    Public Function CreateLink(ByVal owner As IUMLModelElement, ByVal instance1 As IUMLInstance, ByVal instance2 As IUMLInstance) As IUMLLink Implements IUMLFactory.CreateLink
        Dim link As UMLLink = Create(Of UMLLink)(owner)
        For Each instance As IUMLInstance In New IUMLInstance() {instance1, instance2}
            Create(Of UMLLinkEnd)(link)._instance = instance
        Next
        Return link
    End Function
End Class
