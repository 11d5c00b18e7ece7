' Fills in what the model leaves blank while a visitor walks it: automatic names for associations,
' association ends and return parameters, a default type for attributes and parameters, and "*" as
' the multiplicity for association ends. Each of these steps runs only when its preferences
' option, read through ReadOptions, allows it. Each visit method first checks the shared GUID
' collector, so an element reached more than once is changed only on its first visit. Before an
' end name is given, the class hierarchy on the other side is searched for the same name. When a
' name can't be made, a CANT_AUTONAME message goes to Writer and the element is left unnamed.
Imports StarUML

Public Class ChangeModelVisitor
    Inherits StarUMLVisitor
    'Changes the model:
    '- Fills in automatic names if the corresponding option is set in preferences
    '- Sets default type for attributes and parameter that don't have it.

    Private GUIDCollector As CollectGUID = New CollectGUID 'Collects elements that have already been visited (sometimes elements are visited more than once)
    Private counter As Integer = 0

    Public Overrides Function visitAttribute(ByVal attrib As IUMLAttribute) As Boolean
        ' elementVisited records the GUID on its first call and returns True on every later call,
        ' so a repeat visit returns False here and changes nothing.
        If (GUIDCollector.elementVisited(attrib.GetGuid)) Then
            Return False
        End If

        setDefaultType(attrib)
        Return True
    End Function

    Public Overrides Function visitAssociation(ByVal assoc As IUMLAssociation) As Boolean
        If (GUIDCollector.elementVisited(assoc.GetGuid)) Then
            Return False
        End If

        ' An association is named only when its name is empty and the option is AutoName, so names
        ' the user typed are never overwritten.
        Dim nameOption As NameEnum = ReadOptions.getNameEnumOption("ASSOC_AUTONAME")
        If (assoc.Name = "" AndAlso nameOption = NameEnum.AutoName) Then
            genAssociationName(assoc)
        End If
        Return True
    End Function

    Public Overrides Function visitAssociationEnd(ByVal assocEnd As IUMLAssociationEnd) As Boolean
        If (GUIDCollector.elementVisited(assocEnd.GetGuid)) Then
            Return False
        End If

        ' The end is named before its multiplicity is set, but the two steps read and write
        ' separate properties and don't depend on each other.
        assocEndName(assocEnd)
        setMultiplicity(assocEnd)

        Return True
    End Function

    'Don't need visitOperation since it has no name.

    Public Overrides Function visitParameter(ByVal param As IUMLParameter) As Boolean
        If (GUIDCollector.elementVisited(param.GetGuid())) Then
            Return False
        End If

        ' paramName changes only return parameters, while setDefaultType applies to every
        ' direction kind.
        paramName(param)
        setDefaultType(param)

        Return True
    End Function

    'CLASS TO NAME ASSOCIATIONS AUTOMATICALLY
    Private Shared Sub cantAutoName(ByVal assocEnd As IUMLAssociationEnd)
        ' Both overloads report only when the name is still empty after the naming attempt.
        If assocEnd.Name = "" Then
            cantAutoNameWrite(assocEnd)
        End If
    End Sub

    Private Shared Sub cantAutoName(ByVal elem As IUMLModelElement)
        If elem.Name = "" Then
            cantAutoNameWrite(elem)
        End If
    End Sub

    Private Shared Sub cantAutoNameWrite(ByVal assocEnd As IUMLAssociationEnd)
        ' The message identifies the end by the class on its other side, which is where the end's
        ' name would appear as a member.
        Dim text As String = assocEnd.GetClassName() & " in class " & assocEnd.GetOtherSide().Participant.Name & " can't automatically obtain name"
        Writer.WriteText("CANT_AUTONAME", text)
    End Sub

    Private Shared Sub cantAutoNameWrite(ByVal elem As IUMLModelElement)
        Dim text As String = elem.GetClassName() & " in " & elem.Pathname & " can't automatically obtain name"
        Writer.WriteText("CANT_AUTONAME", text)
    End Sub

    Private Shared Sub checkPartAssocName(ByVal classifier As IUMLClassifier)
        If Not validClassifierName(classifier) Then
            ' InvalidCastException is used here as a signal; genAssociationName catches it and
            ' reports that the element can't be named.
            Throw New InvalidCastException()
        End If
    End Sub

    Private Shared Sub genAssociationName(ByVal assoc As IUMLAssociation)
        Try
            ' The code assumes the association has ends at index 0 and 1, and it names the
            ' association only when both participants pass the name check.
            checkPartAssocName(assoc.GetConnectionAt(0).Participant)
            checkPartAssocName(assoc.GetConnectionAt(1).Participant)

            Dim newName As String = SharedData.genAssociationName(assoc)

            assoc.Name = newName
        Catch ex As InvalidCastException
            ' The cast picks the IUMLModelElement overload, so the report gives the association's
            ' pathname.
            cantAutoName(CType(assoc, IUMLModelElement))
        End Try
    End Sub

    Private Shared Sub genAssEndName(ByVal assocEnd As IUMLAssociationEnd)
        Try
            Dim classifier As IUMLClassifier = assocEnd.Participant
            If Not validClassifierName(classifier) Then
                Throw New InvalidCastException()
            End If
            Dim newName As String

            ' An empty result from SharedData is treated as a failure to name and is reported.
            newName = SharedData.genAssEndName(assocEnd)
            If newName <> "" Then

                ' If the generated name already exists in the other side's hierarchy, the end is
                ' reported and stays unnamed rather than taking a clashing name.
                If nameHierarchy(assocEnd, newName) Then
                    cantAutoName(assocEnd)
                Else
                    assocEnd.Name = newName
                End If

            Else
                cantAutoName(assocEnd)
            End If
        Catch ex As InvalidCastException
            cantAutoName(assocEnd)
        End Try
    End Sub

    Private Shared Sub assocEndName(ByVal assocEnd As IUMLAssociationEnd)
        Dim nameOption As NameEnum = ReadOptions.getNameEnumOption("ASSOCEND_AUTONAME")
        If (assocEnd.Name = "" AndAlso nameOption = NameEnum.AutoName) Then
            ' For a self-association both ends have the same participant, so a generated name
            ' would be the same for both ends; such ends are reported instead.
            If assocEnd.GetOtherSide().Participant Is assocEnd.Participant Then
                cantAutoName(assocEnd)
            Else
                genAssEndName(assocEnd)
            End If
        End If
    End Sub


    'CLASS TO NAME PARAMETERS AND RETURN PARAMETERS
    Private Shared Sub paramName(ByVal param As IUMLParameter)
        If (param.DirectionKind = StarUML.UMLParameterDirectionKind.pdkReturn) Then
            Dim retenum As NameEnum = ReadOptions.getNameEnumOption("RET_PARAM_AUTONAME")

            If (param.Name = "" AndAlso retenum = NameEnum.AutoName) Then
                param.Name = SharedData.genRetParamName() 'name ret param as otherside association name
            End If
        End If
    End Sub

    'This class can also be put in a Utilities directory
    Private Shared Function validClassifierName(ByVal classifier As IUMLClassifier) As Boolean
        ' This is true only if the name has no space and no comma, so "Order" passes while "Map<K,
        ' V>" fails on both counts.
        Return (InStr(classifier.Name, " ") = 0 And InStr(classifier.Name, ",") = 0)
    End Function


    'CLASS TO SET MULTIPLICITY
    Private Shared Sub setMultiplicity(ByVal assocEnd As IUMLAssociationEnd)
        ' Existing multiplicities are kept; only an empty one becomes "*".
        If ReadOptions.getBoolOption("AUTO_MULTIPLICITY") AndAlso assocEnd.Multiplicity = "" Then
            assocEnd.Multiplicity = "*"
        End If
    End Sub


    'CLASS TO SET DEFAULT TYPE
    Private Shared Sub setDefaultType(ByVal attrib As IUMLAttribute)
        If attrib.TypeExpression = "" Then
            attrib.TypeExpression = ReadOptions.getStrOption("DEFAULT_TYPE")
        End If
    End Sub

    Private Shared Sub setDefaultType(ByVal param As IUMLParameter)
        ' Emptiness is tested through SharedData.retType, not the raw TypeExpression, and return
        ' parameters get their own default type.
        If SharedData.retType(param) = "" Then
            If param.DirectionKind = UMLParameterDirectionKind.pdkReturn Then
                param.TypeExpression = ReadOptions.getStrOption("RET_PARAM_DEFAULT_TYPE")
            Else
                param.TypeExpression = ReadOptions.getStrOption("DEFAULT_TYPE")
            End If
        End If
    End Sub

    'ClASS TO DO AUTOMATIC NAMING OF ATTRIBUTES AND METHODS
    Private Shared Function nameHierarchy(ByVal assocEnd As IUMLAssociationEnd, ByVal name As String) As Boolean
        Dim find As Boolean = False
        Try
            ' If the other side's participant is not a class, the cast throws and the catch below
            ' treats the name as free.
            Dim otherClass As IUMLClass = assocEnd.GetOtherSide.Participant()

            find = findName(otherClass, assocEnd, name)

            ' The search goes upward only while a class has exactly one generalization. A class
            ' with two or more parents has its ancestors skipped.
            If otherClass.GetGeneralizationCount = 1 AndAlso Not find Then
                find = nameHierarchyParent(otherClass.GetGeneralizationAt(0).Parent(), assocEnd, name)
            End If

            ' Every specialization subtree is searched, but the loop stops descending once a match
            ' is found.
            Dim count As Integer = otherClass.GetSpecializationCount()
            For i As Integer = 0 To count - 1
                If Not find Then
                    find = nameHierarchyChild(otherClass.GetSpecializationAt(i).Child(), assocEnd, name)
                End If
            Next
        Catch ex As InvalidCastException
            Return False
        End Try

        Return find
    End Function

    Private Shared Function nameHierarchyParent(ByVal claz As IUMLClass, ByVal assocEnd As IUMLAssociationEnd, ByVal name As String) As Boolean
        ' The search climbs the parent chain recursively under the same single-generalization rule
        ' as nameHierarchy.
        Dim find As Boolean = findName(claz, assocEnd, name)
        If claz.GetGeneralizationCount = 1 AndAlso Not find Then
            find = nameHierarchyParent(claz.GetGeneralizationAt(0).Parent(), assocEnd, name)
        End If

        Return find
    End Function

    Private Shared Function nameHierarchyChild(ByVal claz As IUMLClass, ByVal assocEnd As IUMLAssociationEnd, ByVal name As String) As Boolean
        ' The class itself is checked first, then each child subtree depth-first until a match is
        ' found.
        Dim find As Boolean = findName(claz, assocEnd, name)

        Dim count As Integer = claz.GetSpecializationCount()
        For i As Integer = 0 To count - 1
            If Not find Then
                find = nameHierarchyChild(claz.GetSpecializationAt(i).Child(), assocEnd, name)
            End If
        Next
        Return find
    End Function

    Private Shared Function findName(ByVal claz As IUMLClass, ByVal assocEnd As IUMLAssociationEnd, ByVal name As String) As Boolean
        ' A clash is either an attribute with the same name or a far end of one of the class's
        ' associations with the same name.
        Dim count As Integer = claz.GetAttributeCount()
        For i As Integer = 0 To count - 1
            If name.Equals(claz.GetAttributeAt(i).Name) Then
                Return True
            End If
        Next

        count = claz.GetAssociationCount()
        For i As Integer = 0 To count - 1
            ' The end whose GUID equals assocEnd is skipped, because that is the very end being
            ' named and it would otherwise be compared with itself.
            If Not claz.GetAssociationAt(i).GetOtherSide().GetGuid().Equals(assocEnd.GetGuid()) Then
                If name.Equals(claz.GetAssociationAt(i).GetOtherSide().Name) Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function
End Class
