' Collects the objects and links of the model into two dictionaries keyed by GUID, through a
' single shared instance that DeleteInstance resets. Each object or link that is newly added is
' shown in a message box. An object with no name stops the walk with an exception that names its
' package path. visitPackage keeps the last package reached in currentPackage.
Imports StarUML, System.Collections.ObjectModel, System.Collections.Generic

Public Class CollectObjectVisitor
    Inherits StarUMLVisitor

    Private currentPackage As IUMLPackage = Nothing

    Private Shared _instance As CollectObjectVisitor

    ''' <summary>
    ''' Field initializers run before the constructor body, so these dictionaries exist as soon as
    ''' New returns.
    ''' </summary>
    Private objectsMap As Dictionary(Of String, IUMLObject) = New Dictionary(Of String, IUMLObject)
    Private linksMap As Dictionary(Of String, IUMLLink) = New Dictionary(Of String, IUMLLink)

    Public Shared Function Instance() As CollectObjectVisitor
        If _instance Is Nothing Then
            _instance = New CollectObjectVisitor
        End If
        Return _instance
    End Function

    Public Shared Sub DeleteInstance()
        _instance = Nothing
    End Sub

    ''' <summary>
    ''' The constructor is Protected, so outside code gets an instance only through Instance.
    ''' </summary>
    Protected Sub New()
        'Initialization
        'do not initialize the dictionary here.
    End Sub

    Private Sub AddToObjectsMap(ByRef obj As IUMLObject)
        If Not objectsMap.ContainsKey(obj.Name) Then
            objectsMap.Add(obj.Name, obj)
        End If
    End Sub

    Private Sub AddToLinksMap(ByRef lnk As IUMLLink)
        MsgBox("Link: " + lnk.GetGuid + ", " + lnk.GetConnectionAt(0).Instance.Name + "Package: " & lnk.Owner.Name)
        If Not linksMap.ContainsValue(lnk) Then
            linksMap.Add(lnk.GetGuid, lnk)
        End If
    End Sub

    Public Overrides Function visitObject(ByVal obj As IUMLObject) As Boolean
        'NOTE:  Objects of AnonymousClass has no name.  For that reason the first statement is valid
        If obj.Name Is Nothing Or (String.Empty.Equals(obj.Name)) Then
            Throw New Exception("There is an object without name in package: " + obj.Pathname)
        End If

        ' The dictionary is keyed by GUID, so two objects with the same name are both kept, and a
        ' repeat visit of the same object adds nothing.
        If Not objectsMap.ContainsKey(obj.GetGuid) Then
            Dim pathname As String = "none"
            ' The pathname falls back to "none" when the object has no classifier.
            If Not obj.Classifier Is Nothing Then pathname = obj.Classifier.Pathname
            MsgBox("Object: " + obj.Name + "Package: " & pathname)
            objectsMap.Add(obj.GetGuid, obj)
        End If
        Return True
    End Function

    Public Overrides Function visitAttributeLink(ByVal attrLnk As IUMLAttributeLink) As Boolean
        MsgBox("AttributeLink: " + attrLnk.Instance.Name)
    End Function

    Public Overrides Function visitLink(ByVal lnk As IUMLLink) As Boolean
        ' The message reads link ends 0 and 1, so every link is expected to have at least two
        ' connections.
        If Not linksMap.ContainsKey(lnk.GetGuid) Then
            MsgBox("Link: " & lnk.Namespace.Pathname & "@0=" & lnk.GetConnectionAt(0).Instance.Name & ", @1=" & lnk.GetConnectionAt(1).Instance.Name)
            linksMap.Add(lnk.GetGuid, lnk)
        End If
        Return True
    End Function

    Public Overrides Function visitPackage(ByVal pack As IUMLPackage) As Boolean
        currentPackage = pack
        Return True
    End Function

End Class
