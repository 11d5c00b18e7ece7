' Shared helpers that build message text, generated default names and type strings from StarUML
' model elements and from the plug-in's javaOperation and javaParameter objects. None of them
' keeps state, so they can be called in any order.
Imports StarUML

Public Class SharedData

    'returns text describing owner of association end and association end itself
    Public Shared Function assocEndNameText(ByVal assocEnd As IUMLAssociationEnd) As String
        ' The class comes from the other end's participant, so end "items" opposite class Order
        ' gives "items in class " followed by Order's pathname.
        Return assocEnd.Name + " in class " + assocEnd.GetOtherSide.Participant.Pathname
    End Function

    Public Shared Function textGener(ByVal elem As IUMLModelElement) As String
        Dim text As String = "This error should never happen"
        ' Tells element kinds apart by their class-name text. Only attributes and association
        ' ends, the two kinds hashTableAttr passes in, get real text.
        If elem.GetClassName = "UMLAttribute" Then
            text = elem.Pathname
        ElseIf elem.GetClassName = "UMLAssociationEnd" Then
            text = "AssociationEnd " + assocEndNameText(elem)
        End If
        Return text
    End Function

    'methods to generate unique name
    Public Shared Function genRetParamName() As String
        Return "ReturnParameter"
    End Function

    Public Shared Function genAssEndName(ByVal assocEnd As IUMLAssociationEnd) As String
        Dim name As String = ""
        Try
            If assocEnd.Participant.Name <> "" Then
                ' Lowercases only the first character: participant "Customer" gives "customer",
                ' and an empty participant name gives an empty string.
                name = Char.ToLower(assocEnd.Participant.Name.Chars(0))
                name += assocEnd.Participant.Name.Substring(1)
            End If
        Catch ex As ArgumentOutOfRangeException
            ' not a problem
        End Try
        Return name
    End Function

    Public Shared Function genAssEndName(ByVal jassocEnd As javaAssocEnd) As String
        Dim name As String = ""
        Try
            If jassocEnd.name <> "" Then
                name = Char.ToLower(jassocEnd.name.Chars(0))
                name += jassocEnd.name.Substring(1)
            End If
        Catch ex As ArgumentOutOfRangeException
            ' not a problem
        End Try
        Return name
    End Function

    Public Shared Function genAssociationName(ByVal assoc As IUMLAssociation) As String
        Dim name As String = "as"
        ' Needs at least two connections; participants Order and Item give "asOrderItem".
        name += assoc.GetConnectionAt(0).Participant.Name
        name += assoc.GetConnectionAt(1).Participant.Name
        Return name
    End Function

    Public Shared Function retType(ByVal param As IUMLParameter) As String
        ' The type reference is used only when the expression is empty, so a non-empty expression
        ' wins. With neither set, the empty expression is returned.
        Dim cond As Boolean = (Not param.Type_ Is Nothing) And param.TypeExpression = ""
        If cond Then Return param.Type_.Name
        Return param.TypeExpression
    End Function

    Public Shared Function getOperationReturnType(ByVal oper As javaOperation) As String
        Dim type As String = "void"
        Dim returnParam As javaParameter = oper.ReturnParameter
        ' No return parameter gives "void", and one without a type also gives "void" plus a
        ' warning. A mapped type replaces the name unless the mapping is empty, in which case the
        ' name is kept. Unmapped names that JavaNameMapper treats as collections are rewritten by
        ' mapToList.
        If Not returnParam Is Nothing Then
            If returnParam.Type Is Nothing Then
                Logger.Warnings.Add("Return type not defined in " + oper.name + " assumed void")
            ElseIf JavaNameMapper.getMapList.ContainsKey(returnParam.Type) Then
                type = JavaNameMapper.getMapList.Item(returnParam.Type)
                If type.Equals("") Then   'first return parameter must be Java type
                    type = returnParam.Type
                End If
            Else : type = returnParam.Type
                If JavaNameMapper.isCollection(type) Then
                    type = JavaNameMapper.mapToList(type)
                End If
            End If
        End If
        Return type
    End Function

End Class
