' Validates a StarUML model as a visitor. Each visit method first asks the CollectGUID instance
' whether the element's GUID was already seen; if it was, the method returns False without
' checking anything. Otherwise it runs the checks that fit the element kind and returns True.
' Every failed check builds a message and passes it to Writer.WriteText under a category name such
' as NAME_EMPTY or DUPLICATE_NAME. Type checks consult JavaNameMapper and CollectVisitor.Instance,
' so their answers depend on what CollectVisitor has gathered when these checks run. The only
' instance state is the GUID collector and the name dictionary that is rebuilt for each class.
Imports System
Imports System.Windows.Forms
Imports StarUML
Imports System.Collections.Specialized
'import unique model elements checks

Public Class ModelVisitor
    Inherits StarUMLVisitor
    ''' <summary>
    ''' Allowed association-end multiplicities. The match is exact, so "0..*" passes while "0 .. *"
    ''' or "1..5" is reported as improper.
    ''' </summary>
    Private Shared myMultiplicities() As String = {"1", "0..1", "0..*", "1..*", "*", "2..*"}
    ''' <summary>
    ''' Shared lookup list that the shared constructor fills once from myMultiplicities and that
    ''' multiplicityCheck searches.
    ''' </summary>
    Private Shared Multiplicities As New SList
    ''' <summary>
    ''' Maps each name seen in the class under check to its message text and kind.
    ''' uniqueAttrNameCheck replaces it for every class, so names never carry over from one class to
    ''' another.
    ''' </summary>
    Private attrNames As Dictionary(Of String, PathAndType)
    ''' <summary>
    ''' Remembers the GUIDs visited by this visitor instance; every visit method consults it before
    ''' doing anything else.
    ''' </summary>
    Private GUIDCollector As New CollectGUID()

    Private Class SList
        Inherits LinkedList(Of String)
    End Class

    ''' <summary>
    ''' Pairs the message text of an attribute or association end with its UML class name. It is
    ''' stored as the dictionary value so that a later duplicate can quote the earlier element.
    ''' </summary>
    Private Class PathAndType
        Public text As String
        Public UMLtype As String
        Public Sub New(ByVal ttext As String, ByVal type As String)
            text = ttext
            UMLtype = type
        End Sub
    End Class

    ''' <summary>
    ''' Runs once before the class is first used and copies the array into the list in the same
    ''' order.
    ''' </summary>
    Shared Sub New() 'build multiplicities
        Dim i As Integer
        Dim tmp As String
        For i = 0 To myMultiplicities.Length - 1
            tmp = CType(myMultiplicities.GetValue(i), String)
            Multiplicities.AddLast(tmp)
        Next
    End Sub

    ''' <summary>
    ''' Checks a class for an empty name and for more than one generalization. It also looks for
    ''' duplicate attribute and association-end names across the class and its single-inheritance
    ''' ancestors, and for duplicate operation signatures.
    ''' </summary>
    Public Overrides Function visitClass(ByVal claz As IUMLClass) As Boolean
        If GUIDCollector.elementVisited(claz.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(claz)
        multInheritanceCheck(claz)
        uniqueAttrNameCheck(claz)
        uniqueOperNameCheck(claz)
        Return True
    End Function

    Public Overrides Function visitException(ByVal exc As IUMLException) As Boolean
        If GUIDCollector.elementVisited(exc.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(exc)
        uniqueOperNameCheck(exc)
        Return True
    End Function

    Public Overrides Function visitInterface(ByVal inter As IUMLInterface) As Boolean
        If GUIDCollector.elementVisited(inter.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(inter)
        uniqueOperNameCheck(inter)
        Return True
    End Function

    ''' <summary>
    ''' An empty type expression is reported under ATTR_TYPE_EMPTY and is then still passed to
    ''' attrTypeCheck.
    ''' </summary>
    Public Overrides Function visitAttribute(ByVal attrib As IUMLAttribute) As Boolean
        If GUIDCollector.elementVisited(attrib.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(attrib)
        attrTypeEmptyCheck(attrib)
        attrTypeCheck(attrib)
        Return True
    End Function

    Public Overrides Function visitAssociation(ByVal assoc As IUMLAssociation) As Boolean
        If GUIDCollector.elementVisited(assoc.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(assoc)
        nameEqualityCheck(assoc)
        Return True
    End Function

    ''' <summary>
    ''' Because assocEnd is typed IUMLAssociationEnd, the association-end overload of nameEmptyCheck
    ''' is chosen, and its message names the class on the other side.
    ''' </summary>
    Public Overrides Function visitAssociationEnd(ByVal assocEnd As IUMLAssociationEnd) As Boolean
        If GUIDCollector.elementVisited(assocEnd.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(assocEnd)
        multiplicityCheck(assocEnd)
        Return True
    End Function

    Public Overrides Function visitPackage(ByVal pack As IUMLPackage) As Boolean
        If GUIDCollector.elementVisited(pack.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(pack)
        Return True
    End Function

    Public Overrides Function visitParameter(ByVal param As IUMLParameter) As Boolean
        If GUIDCollector.elementVisited(param.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(param)
        paramTypeEmptyCheck(param)
        paramTypeCheck(param)
        Return True
    End Function

    ''' <summary>
    ''' Parameter names are compared only when the operation has a name, because an unnamed
    ''' operation has just been reported by nameEmptyCheck.
    ''' </summary>
    Public Overrides Function visitOperation(ByVal oper As IUMLOperation) As Boolean
        If GUIDCollector.elementVisited(oper.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(oper)
        multiRetParamsCheck(oper)
        constructorRetCheck(oper)
        If oper.Name <> "" Then uniqueParamNameCheck(oper)
        Return True
    End Function

    ''' <summary>
    ''' Generalizations, realizations and association classes are only marked as visited; no checks
    ''' run for them.
    ''' </summary>
    Public Overrides Function visitGeneralization(ByVal gen As IUMLGeneralization) As Boolean
        If GUIDCollector.elementVisited(gen.GetGuid) Then
            Return False
        End If
        Return True
    End Function

    Public Overrides Function visitRealization(ByVal real As IUMLRealization) As Boolean
        If GUIDCollector.elementVisited(real.GetGuid) Then
            Return False
        End If
        Return True
    End Function

    Public Overrides Function visitAssociationClass(ByVal assocclaz As IUMLAssociationClass) As Boolean
        If GUIDCollector.elementVisited(assocclaz.GetGuid) Then
            Return False
        End If
        Return True
    End Function

    Public Overrides Function visitEnumeration(ByVal enumer As IUMLEnumeration) As Boolean
        If GUIDCollector.elementVisited(enumer.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(enumer)
        uniqueEnumerLitNameCheck(enumer)
        Return True
    End Function

    Public Overrides Function visitEnumerationLiteral(ByVal enumerLit As IUMLEnumerationLiteral) As Boolean
        If GUIDCollector.elementVisited(enumerLit.GetGuid) Then
            Return False
        End If
        nameEmptyCheck(enumerLit)
        Return True
    End Function

    'Name empty check, governed by NAME_EMPTY error category
    Private Shared Sub nameEmptyCheck(ByVal assocEnd As IUMLAssociationEnd)
        If assocEnd.Name = "" Then
            nameEmptyWrite(assocEnd)
        End If
    End Sub

    ''' <summary>
    ''' General overload for any model element; arguments typed as association ends resolve to the
    ''' overload above instead.
    ''' </summary>
    Private Shared Sub nameEmptyCheck(ByVal elem As IUMLModelElement)
        If elem.Name = "" Then
            nameEmptyWrite(elem)
        End If
    End Sub

    Private Shared Sub nameEmptyWrite(ByVal assocEnd As IUMLAssociationEnd)
        ' The class in the message comes from GetOtherSide.Participant, not from this end's own
        ' participant.
        Dim msg As String = assocEnd.GetClassName & " in class " + assocEnd.GetOtherSide.Participant.Name + " must have name"
        Writer.WriteText("NAME_EMPTY", msg)
    End Sub

    Private Shared Sub nameEmptyWrite(ByVal elem As IUMLModelElement)
        Dim msg As String = elem.GetClassName + " in " + elem.Pathname + " must have name"
        Writer.WriteText("NAME_EMPTY", msg)
    End Sub

    'Attribute type empty check, governed by ATTR_TYPE_EMPTY error category
    Private Shared Sub attrTypeEmptyCheck(ByVal attr As IUMLAttribute)
        If attr.TypeExpression = "" Then
            attrTypeEmptyWrite(attr)
        End If
    End Sub

    Private Shared Sub attrTypeEmptyWrite(ByVal attr As IUMLAttribute)
        Dim msg As String
        msg = "Attribute " + attr.Pathname + "  must have associated type"
        Writer.WriteText("ATTR_TYPE_EMPTY", msg)
    End Sub

    'Parameter type empty check, governed by PARAM_TYPE_EMPTY error category
    Private Shared Sub paramTypeEmptyCheck(ByVal param As IUMLParameter)
        ' Reports only when neither a type expression nor a type reference is set. A parameter
        ' with Type_ assigned but an empty expression passes, which matches how retType reads the
        ' type.
        If param.TypeExpression = "" And param.Type_ Is Nothing Then
            paramTypeEmptyWrite(param)
        End If
    End Sub

    Private Shared Sub paramTypeEmptyWrite(ByVal param As IUMLParameter)
        Dim msg As String = param.Pathname + "  must have associated type"
        ' Return parameters and ordinary parameters get different message prefixes.
        If param.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then
            msg = "Return parameter of" + msg
        Else : msg = "Parameter " + msg
        End If
        Writer.WriteText("PARAM_TYPE_EMPTY", msg)
    End Sub

    'ATTR_TYPE check, governed by ATTR_TYPE error category
    Private Shared Function isCorrectBrackets(ByVal type As String) As Boolean
        ' Nothing is invalid, and a type without "[]" is valid. After the first "[]" only further
        ' "[]" pairs may follow: "int[][]" passes, "int[]x" and "int[]x[]" fail. Text before the
        ' first "[]" is not checked here.
        Dim br As String = "[]"
        Dim index As Integer
        If type Is Nothing Then Return False
        index = type.IndexOf(br)
        If index < 0 Then Return True
        ' Drops the first "[]" and everything before it, so only the tail is checked from here on.
        type = type.Substring(index + 2)
        ' Each pass must find "[]" at the very start of the tail; a tail shorter than two
        ' characters ends the loop.
        While type.Length >= 2
            index = type.IndexOf(br)
            If index = 0 Then
                type = type.Substring(index + 2)
            Else : Return False
            End If
        End While
        ' A one-character leftover fails here. For example, "int[]]" leaves "]" and returns False,
        ' while "int[][]" leaves an empty tail and returns True.
        Return (type.Length = 0)
    End Function

    Private Shared Sub attrTypeCheck(ByVal attr As IUMLAttribute)
        ' Malformed brackets raise the error. So does a whole expression, brackets included, that
        ' is neither a Java type nor a collected enumeration or classifier. Either cause gives the
        ' same single ATTR_TYPE message.
        Dim error_ As Boolean = Not isCorrectBrackets(attr.TypeExpression)
        If Not JavaNameMapper.isJavaType(attr.TypeExpression) _
        AndAlso Not CollectVisitor.Instance.isEnumeration(attr.TypeExpression) _
        AndAlso Not CollectVisitor.Instance.isClassifier(attr.TypeExpression) Then error_ = True
        If error_ Then
            attrTypeWrite(attr)
        End If
    End Sub

    Private Shared Sub attrTypeWrite(ByVal attr As IUMLAttribute)
        Dim msg As String
        msg = "The attribute " + attr.Pathname + " must contain Java type or enumeration or class name"
        Writer.WriteText("ATTR_TYPE", msg)
    End Sub

    'PARAM_TYPE check, governed by PARAM_TYPE error category
    Private Shared Sub paramTypeCheck(ByVal param As IUMLParameter)
        ' Reads the type through retType, so a parameter typed only by reference is checked by the
        ' referenced element's name; the rest mirrors attrTypeCheck.
        Dim type As String = SharedData.retType(param)
        Dim error_ As Boolean = Not isCorrectBrackets(type)
        If Not JavaNameMapper.isJavaType(type) _
        AndAlso Not CollectVisitor.Instance.isEnumeration(type) _
        AndAlso Not CollectVisitor.Instance.isClassifier(type) Then error_ = True
        If error_ Then
            paramTypeWrite(param)
        End If
    End Sub

    Private Shared Sub paramTypeWrite(ByVal param As IUMLParameter)
        Dim msg As String = param.Pathname + " must contain Java type or enumeration or class name"
        If param.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then
            msg = "Return parameter " + msg
        Else : msg = "The parameter " + msg
        End If
        Writer.WriteText("PARAM_TYPE", msg)
    End Sub

    'MULTI_RET_PARAMS check
    Private Shared Function retParams(ByVal oper As IUMLOperation) As Integer
        Dim counter As Integer = 0
        Dim i As Integer
        For i = 0 To oper.GetParameterCount - 1
            Dim param As IUMLParameter = oper.GetParameterAt(i)
            If param.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then counter = counter + 1
        Next
        Return counter
    End Function

    Private Shared Sub multiRetParamsCheck(ByVal oper As IUMLOperation)
        ' Zero or one return parameter is accepted; two or more produce one MULTI_RET_PARAMS
        ' message for the operation.
        If retParams(oper) > 1 Then
            multiRetParamsWrite(oper)
        End If
    End Sub

    Private Shared Sub multiRetParamsWrite(ByVal oper As IUMLOperation)
        Dim msg As String = "Multiple return parameters in " + oper.Pathname
        Writer.WriteText("MULTI_RET_PARAMS", msg)
    End Sub

    'CONSTRUCTOR_RET check
    Private Shared Sub constructorRetCheck(ByVal oper As IUMLOperation)
        ' An operation counts as a constructor when its name equals its owner's name exactly, case
        ' included. Operation "Account" in class "Account" with one return parameter is reported;
        ' "account" is not. An owner without a name skips the test.
        If oper.Owner.Name <> "" Then
            If oper.Owner.Name.Equals(oper.Name) And retParams(oper) > 0 Then
                constructorRetWrite(oper)
            End If
        End If
    End Sub

    Private Shared Sub constructorRetWrite(ByVal oper As IUMLOperation)
        Dim msg As String = "Constructor " + oper.Pathname + " can not contain return parameter"
        Writer.WriteText("CONSTRUCTOR_RET", msg)
    End Sub

    'MULT_INHERITANCE check
    Private Shared Sub multInheritanceCheck(ByVal claz As IUMLClass)
        ' Any class with two or more generalizations is reported once.
        If claz.GetGeneralizationCount > 1 Then
            multInheritanceWrite(claz)
        End If
    End Sub

    Private Shared Sub multInheritanceWrite(ByVal claz As IUMLClass)
        Dim msg As String = "Multiple parents not supported in Java (class " + claz.Pathname + ")"
        Writer.WriteText("MULT_INHERITANCE", msg)
    End Sub

    'MULTIPLICITY check
    Private Shared Sub multiplicityCheck(ByVal asend As IUMLAssociationEnd)
        ' An empty multiplicity and one outside the allowed list are reported under the same
        ' category with different text. The empty case is tested first, so it never reaches the
        ' list lookup.
        If asend.Multiplicity = "" Then
            multiplicityEmptyWrite(asend)
        ElseIf Not Multiplicities.Contains(asend.Multiplicity) Then
            multiplicityImproperWrite(asend)
        End If
    End Sub

    Private Shared Sub multiplicityImproperWrite(ByVal asend As IUMLAssociationEnd)
        Dim msg As String = "Improper multiplicity in " + SharedData.assocEndNameText(asend)
        Writer.WriteText("MULTIPLICITY", msg)
    End Sub

    Private Shared Sub multiplicityEmptyWrite(ByVal asend As IUMLAssociationEnd)
        Dim msg As String = "Multiplicity not set in UMLAssociationEnd: " + SharedData.assocEndNameText(asend)
        Writer.WriteText("MULTIPLICITY", msg)
    End Sub

    'NAME_EQUALITY check
    'if only AssociationClass is set 
    'and AssociationClass name is not empty
    'and association name is not empty 
    'first letter must be equal in names or 
    '(association names are equal (necessary equal first letter in this case)
    Private Shared Sub nameEqualityCheck(ByVal assoc As IUMLAssociation)
        ' Runs only when an association class is attached and both names are non-empty; names that
        ' are exactly equal pass without further work.
        If Not assoc.AssociationClass Is Nothing Then
            Dim assClazzName As String = assoc.AssociationClass.ClassSide.Name
            Dim assName As String = assoc.Name
            If assClazzName <> "" And assName <> "" Then
                If Not assClazzName.Equals(assName) Then
                    Dim first, second As Char
                    Dim restAssClazz, restAss As String
                    Try
                        restAssClazz = assClazzName.Substring(1)
                    Catch ex As NullReferenceException
                        restAssClazz = ""
                    End Try
                    Try
                        restAss = assName.Substring(1)
                    Catch ex As NullReferenceException
                        restAss = ""
                    End Try
                    ' Only the first letter is compared case-insensitively; the rest must match
                    ' exactly. Class "Order" with association "order" passes, since 'o' equals 'o'
                    ' and "rder" equals "rder". "Order" with "orders" is reported, since "rder"
                    ' differs from "rders".
                    first = Char.ToLower(assClazzName.Chars(0))
                    second = Char.ToLower(assName.Chars(0))
                    If Not (first = second And (restAssClazz = "" And restAss = "" Or restAssClazz.Equals(restAss))) Then
                        nameEqualityWrite(assoc)
                    End If
                End If
            End If
        End If
    End Sub

    Private Shared Sub nameEqualityWrite(ByVal assoc As IUMLAssociation)
        Dim assClazz As IUMLClass = assoc.AssociationClass.ClassSide
        Dim msg As String = "AssociationClass " + assClazz.Pathname + " and linked association don't have equal names"
        Writer.WriteText("NAME_EQUALITY", msg)
    End Sub

    'uniqueness name checks
    'checks if all names in set are unique
    'UNIQUE ELEMENT NAMES
    Private Sub hashTableAttr(ByVal elem As IUMLModelElement, ByVal parent As Boolean)
        Dim msg As String
        Dim Name As String = elem.Name
        ' textGener gives the pathname for attributes and an AssociationEnd description for ends;
        ' duplicate messages quote this text.
        msg = SharedData.textGener(elem)

        Dim elemData As PathAndType = New PathAndType(msg, elem.GetClassName)
        ' Unnamed elements are skipped before the lookup, so empty names never collide.
        If Name = "" Then Exit Sub   'handled by name empty check

        ' The first element registered under a name is kept, and any later one with that name is
        ' reported against it. Ancestor names (parent True) are looked up but never added. So two
        ' ancestors sharing a name are not reported, while a class member matching an ancestor's
        ' name is.
        If attrNames.ContainsKey(Name) Then
            uniqueAttrWrite(attrNames(elem.Name), elemData)
        ElseIf Not parent Then
            attrNames.Add(Name, elemData)
        End If
    End Sub

    Private Sub classAttr(ByVal claz As IUMLClass, Optional ByVal parent As Boolean = False)
        Dim attrCount As Integer = claz.GetAttributeCount
        For i As Integer = 0 To attrCount - 1
            Dim attr As IUMLAttribute = claz.GetAttributeAt(i)
            hashTableAttr(attr, parent)
        Next i
    End Sub

    Private Sub classAssEnd(ByVal claz As IUMLClass, Optional ByVal parent As Boolean = False)
        Dim assCount As Integer = claz.GetAssociationCount
        For i As Integer = 0 To assCount - 1
            ' Registers the opposite end of each association, so role names on the far side
            ' compete with attribute names.
            Dim assEnd As IUMLAssociationEnd = claz.GetAssociationAt(i).GetOtherSide
            hashTableAttr(assEnd, parent)
        Next i
    End Sub

    Private Sub uniqueAttrNameCheck(ByVal claz As IUMLClass)
        ' Names are registered in this order: own attributes, own association ends, then each
        ' ancestor in turn. The order decides which element appears first in a duplicate message.
        attrNames = New Dictionary(Of String, PathAndType)
        Dim firstClass As IUMLClass = claz
        classAttr(claz)
        classAssEnd(claz)
        'if single inheritance
        If firstClass.GetGeneralizationCount = 1 Then
            Try
                ' Parents are walked only along single-inheritance chains. A parent that cannot be
                ' converted to IUMLClass raises InvalidCastException, which ends the walk quietly
                ' and keeps the names gathered so far. The recursion in parentUniqueAttrName runs
                ' inside this Try, so the same holds for a failed conversion further up the chain.
                parentUniqueAttrName(firstClass.GetGeneralizationAt(0).Parent)
            Catch ex As InvalidCastException
                'no error it must be interface
            End Try
        End If
    End Sub

    Private Sub parentUniqueAttrName(ByVal current As IUMLClass)
        classAttr(current, True)
        classAssEnd(current, True)
        ' Recursion stops at an ancestor with zero or several generalizations.
        If current.GetGeneralizationCount = 1 Then
            Dim parent As IUMLClass = CType(current.GetGeneralizationAt(0).Parent, IUMLClass)
            parentUniqueAttrName(parent)
        End If
    End Sub

    'check param names
    Private Shared Sub uniqueParamNameCheck(ByVal oper As IUMLOperation)
        Dim uniqueNames As New StringCollection
        Dim numParam As Integer = oper.GetParameterCount
        Dim i As Integer
        For i = 0 To numParam - 1
            Dim param As IUMLParameter = oper.GetParameterAt(i)
            ' Return parameters and unnamed parameters are ignored. The first occurrence of a name
            ' is kept and each later one with the same case-sensitive name is reported, so
            ' parameters (a, b, a, a) give two messages.
            If Not param.Name = "" And Not param.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then
                If uniqueNames.Contains(param.Name) Then
                    uniqueNameWrite(param)
                Else : uniqueNames.Add(param.Name)
                End If
            End If
        Next i
    End Sub

    Private Shared Sub uniqueNameWrite(ByVal elem As IUMLModelElement)
        Dim msg As String = "Duplicate " + elem.GetClassName + ": " + elem.Pathname
        Writer.WriteText("DUPLICATE_NAME", msg)
    End Sub

    Private Shared Sub uniqueAttrWrite(ByVal Comb1 As PathAndType, ByVal Comb2 As PathAndType)
        Dim msg As String = "Duplicate name ("
        msg = msg + Comb1.text + " and "
        msg = msg + Comb2.text + ")"
        Writer.WriteText("DUPLICATE_NAME", msg)
    End Sub

    'check operation names
    Private Shared Sub uniqueOperNameCheck(ByVal clazOrInter As IUMLNamespace)
        Dim operCount As Integer = clazOrInter.GetOperationCount

        ' Compares every pair i < j once and reports an operation when any later operation matches
        ' it. Three identical operations therefore give two messages, for the first and the
        ' second, and the last is never named.
        For i As Integer = 0 To operCount - 2
            Dim equalOpFound As Boolean = False
            Dim firstOper As IUMLOperation = clazOrInter.GetOperationAt(i)
            For j As Integer = i + 1 To operCount - 1
                Dim secondOper As IUMLOperation = clazOrInter.GetOperationAt(j)
                equalOpFound = equalOper(firstOper, secondOper)
                If equalOpFound Then Exit For
            Next
            If equalOpFound Then uniqueNameWrite(firstOper)
        Next
    End Sub

    Private Shared Function equalOper(ByVal first As IUMLOperation, ByVal second As IUMLOperation) As Boolean
        ' Unnamed operations never match. Otherwise the names must be equal and the parameters
        ' must match by count and types. Parameter names are not compared, so f(x: int) and f(y:
        ' int) are duplicates.
        If first.Name = "" Or second.Name = "" Then Return False
        Return (first.Name.Equals(second.Name) AndAlso equalParamNumbers(first, second) AndAlso equalOperParam(first, second))
    End Function

    Private Shared Function equalParamNumbers(ByVal first As IUMLOperation, ByVal second As IUMLOperation) As Boolean
        ' Requires the same total parameter count and the same number of return parameters. Any
        ' pair where a side has more than one return parameter is rejected. c1 and c2 start at
        ' zero, as Integer locals do.
        If first.GetParameterCount <> second.GetParameterCount Then Return False
        Dim i As Integer
        Dim c1, c2 As Integer
        For i = 0 To first.GetParameterCount - 1
            Dim f1 As IUMLParameter = first.GetParameterAt(i)
            Dim f2 As IUMLParameter = second.GetParameterAt(i)
            If f1.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then c1 = c1 + 1
            If f2.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then c2 = c2 + 1
        Next
        If c1 <> c2 Then Return False
        If c1 > 1 Or c2 > 1 Then Return False
        Return True
    End Function

    Private Shared Function equalOperParam(ByVal first As IUMLOperation, ByVal second As IUMLOperation) As Boolean
        Dim pnum As Integer = first.GetParameterCount
        Dim index As Integer = 0
        'compare return parameters
        Dim i As Integer
        ' Compares return parameter types. After equalParamNumbers each side has at most one, so
        ' this is a single comparison when both have one and none when neither does.
        For i = 0 To pnum - 1
            Dim param As IUMLParameter = first.GetParameterAt(i)
            If param.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then
                Dim j As Integer
                For j = 0 To pnum - 1
                    Dim secondParam As IUMLParameter = second.GetParameterAt(j)
                    If secondParam.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN Then
                        Dim equal As Boolean = equalParam(param, secondParam)
                        If Not equal Then Return False
                    End If
                Next
            End If
        Next
        'compare other parameters
        index = 0
        ' Non-return parameters are matched in order, with index skipping return parameters on the
        ' second side. First (a: int, return: String) and second (return: String, b: int) compare
        ' a with b once index steps past position 0.
        For i = 0 To pnum - 1
            Dim firstParam As IUMLParameter = first.GetParameterAt(i)
            If firstParam.DirectionKind <> UMLParameterDirectionKind.UMLP_RETURN Then
                Dim secondParam As IUMLParameter = second.GetParameterAt(index)
                While secondParam.DirectionKind = UMLParameterDirectionKind.UMLP_RETURN
                    index = index + 1
                    secondParam = second.GetParameterAt(index)
                End While
                Dim equal As Boolean = equalParam(firstParam, secondParam)
                If Not equal Then Return False
                index = index + 1
            End If
        Next
        Return True
    End Function

    Private Shared Function equalParam(ByVal param1 As IUMLParameter, ByVal param2 As IUMLParameter) As Boolean
        Dim type1 As String = SharedData.retType(param1)
        Dim type2 As String = SharedData.retType(param2)
        ' Both types must be non-empty and textually equal. Any untyped parameter therefore makes
        ' two operations differ, so they are never reported as duplicates.
        If Not type1 = "" And Not type2 = "" Then
            If Not type1.Equals(type2) Then Return False
        Else : Return False
        End If
        Return True
    End Function
    'check enumeration literals names
    Private Shared Sub uniqueEnumerLitNameCheck(ByVal enumer As IUMLEnumeration)
        Dim enumLitCount As Integer = enumer.GetLiteralCount
        ' Works like uniqueOperNameCheck, but the inner loop does not stop early and only names
        ' are compared. For literals A, B, A the first A is reported once and the second A is not.
        For i As Integer = 0 To enumLitCount - 2
            Dim equalOpFound As Boolean = False
            Dim firstLit As IUMLEnumerationLiteral = enumer.GetLiteralAt(i)
            For j As Integer = i + 1 To enumLitCount - 1
                Dim secondLit As IUMLEnumerationLiteral = enumer.GetLiteralAt(j)
                If Not firstLit.Name = "" And Not secondLit.Name = "" Then
                    If firstLit.Name.Equals(secondLit.Name) Then equalOpFound = True
                End If
            Next
            If equalOpFound Then uniqueNameWrite(firstLit)
        Next
    End Sub

End Class
