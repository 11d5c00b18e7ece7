Imports System
Imports StarUML
Imports BelraNia.SharedData
''' <summary>
''' Visitor that checks each model element once and writes warnings through Writer. Every visit
''' method returns False for an element it has already seen and True after running its checks. The
''' checks only report, except booleanParse, which also rewrites the attribute's initial value in
''' the model.
''' </summary>
Public Class JavaVisitor : Inherits StarUMLVisitor

    Dim GUIDCollector As CollectGUID
    'GUIDCollector collects GUIDs of all visited elements, so that they could be visited once

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        GUIDCollector = New CollectGUID
        'GUIDCollector collects GUIDs of all visited elements, so that they could be visited once
    End Sub

    ''' <summary>
    ''' Visits element class
    ''' </summary>
    ''' <param name="claz">class</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitClass(ByVal claz As IUMLClass) As Boolean
        ' The GUID is the identity used here, so an element reached twice in the traversal is
        ' checked and reported only once.
        If (GUIDCollector.elementVisited(claz.GetGuid)) Then
            Return False
        End If

        spaceCheck(claz)
        commaCheck(claz)
        abstractFinalClassCheck(claz)

        Return True
    End Function

    ''' <summary>
    ''' Visits element exception
    ''' </summary>
    ''' <param name="exc">exception</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitException(ByVal exc As IUMLException) As Boolean
        If (GUIDCollector.elementVisited(exc.GetGuid)) Then
            Return False
        End If

        spaceCheck(exc)
        commaCheck(exc)

        Return True
    End Function

    ''' <summary>
    ''' Visits element interface
    ''' </summary>
    ''' <param name="inter">interface</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitInterface(ByVal inter As IUMLInterface) As Boolean
        If (GUIDCollector.elementVisited(inter.GetGuid)) Then
            Return False
        End If

        spaceCheck(inter)
        commaCheck(inter)

        Return True
    End Function

    ''' <summary>
    ''' Visits element attribute
    ''' </summary>
    ''' <param name="attrib">attribute</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitAttribute(ByVal attrib As IUMLAttribute) As Boolean
        If (GUIDCollector.elementVisited(attrib.GetGuid)) Then
            Return False
        End If

        spaceCheck(attrib)
        commaCheck(attrib)
        initialValueAttrCheck(attrib)

        Return True
    End Function

    ''' <summary>
    ''' Visits element association
    ''' </summary>
    ''' <param name="assoc">association</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitAssociation(ByVal assoc As IUMLAssociation) As Boolean
        If (GUIDCollector.elementVisited(assoc.GetGuid)) Then
            Return False
        End If

        spaceCheck(assoc)
        commaCheck(assoc)

        Return True
    End Function

    ''' <summary>
    ''' Visits element association end
    ''' </summary>
    ''' <param name="assocEnd">association end</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitAssociationEnd(ByVal assocEnd As IUMLAssociationEnd) As Boolean
        If (GUIDCollector.elementVisited(assocEnd.GetGuid)) Then
            Return False
        End If

        spaceCheck(assocEnd)
        commaCheck(assocEnd)

        Return True
    End Function

    ''' <summary>
    ''' Visits element package
    ''' </summary>
    ''' <param name="pack">package</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitPackage(ByVal pack As IUMLPackage) As Boolean
        If (GUIDCollector.elementVisited(pack.GetGuid)) Then
            Return False
        End If

        spaceCheck(pack)
        commaCheck(pack)

        Return True
    End Function

    ''' <summary>
    ''' Visits element parameter
    ''' </summary>
    ''' <param name="param">parameter</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitParameter(ByVal param As IUMLParameter) As Boolean
        If (GUIDCollector.elementVisited(param.GetGuid)) Then
            Return False
        End If

        spaceCheck(param)
        commaCheck(param)
        initialValueParamCheck(param)

        Return True
    End Function

    ''' <summary>
    ''' Visits element operation
    ''' </summary>
    ''' <param name="oper">operation</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitOperation(ByVal oper As IUMLOperation) As Boolean
        If (GUIDCollector.elementVisited(oper.GetGuid)) Then
            Return False
        End If

        abstractClassCheck(oper)
        spaceCheck(oper)
        commaCheck(oper)
        accessRightsCheck(oper)

        Return True
    End Function

    ''' <summary>
    ''' Visits element generalization
    ''' </summary>
    ''' <param name="gen">generalization</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitGeneralization(ByVal gen As IUMLGeneralization) As Boolean
        If (GUIDCollector.elementVisited(gen.GetGuid)) Then
            Return False
        End If

        differentPackageCheck(gen)
        genClassInterfaceCheck(gen)

        Return True
    End Function

    ''' <summary>
    ''' Visits element realization
    ''' </summary>
    ''' <param name="real">realization</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitRealization(ByVal real As IUMLRealization) As Boolean
        If (GUIDCollector.elementVisited(real.GetGuid)) Then
            Return False
        End If

        realizationClassInterfaceCheck(real)

        Return True
    End Function

    ''' <summary>
    ''' Visits element association class
    ''' </summary>
    ''' <param name="assocClaz">association class</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitAssociationClass(ByVal assocClaz As IUMLAssociationClass) As Boolean
        ' Association classes are only marked as visited; no checks run on them.
        If (GUIDCollector.elementVisited(assocClaz.GetGuid)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Visits element enumeration
    ''' </summary>
    ''' <param name="enumer">enumeration</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitEnumeration(ByVal enumer As IUMLEnumeration) As Boolean
        If (GUIDCollector.elementVisited(enumer.GetGuid)) Then
            Return False
        End If

        spaceCheck(enumer)
        commaCheck(enumer)

        Return True
    End Function

    ''' <summary>
    ''' Visits element enumeration literal
    ''' </summary>
    ''' <param name="enumerLit">enumeration literal</param>
    ''' <returns>false if element visited before, true if not</returns>
    Public Overrides Function visitEnumerationLiteral(ByVal enumerLit As IUMLEnumerationLiteral) As Boolean
        If (GUIDCollector.elementVisited(enumerLit.GetGuid)) Then
            Return False
        End If

        spaceCheck(enumerLit)
        commaCheck(enumerLit)

        Return True
    End Function

    ''' <summary>
    ''' Checks name if contains space
    ''' </summary>
    ''' <param name="elem">element</param>
    ''' <returns>false if contains space, true if not</returns>
    Private Shared Function spaceCheck(ByVal elem As IUMLModelElement) As Boolean
        ' InStr is 1-based and returns 0 when the text is absent, so an empty name never warns.
        If (InStr(elem.Name, " ") <> 0) Then
            spaceWrite(elem)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks name if contains space
    ''' </summary>
    ''' <param name="assocEnd">association end</param>
    ''' <returns>false if contains space, true if not</returns>
    Private Shared Function spaceCheck(ByVal assocEnd As IUMLAssociationEnd) As Boolean
        ' This overload is picked at compile time for IUMLAssociationEnd arguments, so association
        ' ends are reported by assocEndNameText instead of Pathname.
        If (InStr(assocEnd.Name, " ") <> 0) Then
            spaceWrite(assocEnd)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Outputs warning SPACE that element contains space
    ''' </summary>
    ''' <param name="elem">element</param>
    Private Shared Sub spaceWrite(ByVal elem As IUMLModelElement)
        Dim errMessage As String = "Space is not allowed in " & elem.Pathname
        Writer.WriteText("SPACE", errMessage)
    End Sub

    ''' <summary>
    ''' Outputs warning SPACE that element contains space
    ''' </summary>
    ''' <param name="assocEnd">association end</param>
    Private Shared Sub spaceWrite(ByVal assocEnd As IUMLAssociationEnd)
        Dim errMessage As String = "Space is not allowed in " & assocEndNameText(assocEnd)
        Writer.WriteText("SPACE", errMessage)
    End Sub

    ''' <summary>
    ''' Checks name if contains comma
    ''' </summary>
    ''' <param name="elem">element</param>
    ''' <returns>false if contains comma, true if not</returns>
    Private Shared Function commaCheck(ByVal elem As IUMLModelElement) As Boolean
        If (InStr(elem.Name, ",") <> 0) Then
            commaWrite(elem)
            Return False
        End If

        Return True
    End Function

    Private Shared Function commaCheck(ByVal assocEnd As IUMLAssociationEnd) As Boolean
        If (InStr(assocEnd.Name, ",") <> 0) Then
            commaWrite(assocEnd)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Outputs warning COMMA that element contains comma
    ''' </summary>
    ''' <param name="elem">element</param>
    Private Shared Sub commaWrite(ByVal elem As IUMLModelElement)
        Dim errMessage As String = "Comma is not allowed in " & elem.Pathname
        Writer.WriteText("COMMA", errMessage)
    End Sub

    ''' <summary>
    ''' Outputs warning COMMA that element contains comma
    ''' </summary>
    ''' <param name="assocEnd">association end</param>
    Private Shared Sub commaWrite(ByVal assocEnd As IUMLAssociationEnd)
        Dim errMessage As String = "Comma is not allowed in " & assocEndNameText(assocEnd)
        Writer.WriteText("COMMA", errMessage)

    End Sub

    Private Shared Sub differentPackageCheck(ByVal gen As IUMLGeneralization)
        Dim parentPackage As String = gen.Parent.Namespace.Name
        Dim childPackage As String = gen.Child.Namespace.Name

        ' If either namespace name is empty, nothing is reported. Packages are compared by name
        ' only, so two distinct packages with the same name count as the same.
        If (Not (parentPackage = "") And Not (childPackage = "")) Then
            If Not (parentPackage.Equals(childPackage)) Then
                differentPackagesWrite(gen)
            End If
        End If

    End Sub

    Private Shared Sub differentPackagesWrite(ByVal gen As IUMLGeneralization)
        Dim errMessage As String = "Generalization " & gen.Pathname & " links classifiers from different packages" & vbCrLf & "(You will probably have to manually include header file for " & gen.Parent.Name & " into " & gen.Child.Name & ")"
        Writer.WriteText("DIFFERENT_PACKAGES", errMessage)
    End Sub

    ''' <summary>
    ''' Checks default value of attribute
    ''' </summary>
    ''' <param name="attr">attribute</param>
    Private Shared Sub initialValueAttrCheck(ByVal attr As IUMLAttribute)
        Try

            ' An attribute with no type or no initial value is skipped, which also guarantees a
            ' non-empty InitialValue to charParse and textParse.
            If ((attr.TypeExpression = "") Or (attr.InitialValue = "")) Then
                Exit Sub
            End If

            ' Type names must match exactly and case-sensitively; "Int" or "java.lang.String" are
            ' not checked at all.
            If (attr.TypeExpression.Equals("int")) Then
                ' A value like "3.5" raises FormatException and a value outside the Int32 range,
                ' such as 3000000000, raises OverflowException; both are reported. Parsing follows
                ' the current culture.
                Integer.Parse(attr.InitialValue)
            Else
                If (attr.TypeExpression.Equals("double")) Then
                    Double.Parse(attr.InitialValue)
                Else
                    If (attr.TypeExpression.Equals("boolean")) Then
                        booleanParse(attr)
                    Else
                        If (attr.TypeExpression.Equals("char")) Then
                            charParse(attr)
                        Else
                            If (attr.TypeExpression.Equals("String")) Then
                                textParse(attr)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As FormatException
            initialValueAttrWrite(attr)
        Catch ex As OverflowException
            initialValueAttrWrite(attr)
        End Try
    End Sub

    ''' <summary>
    ''' Outputs warning INITIAL_VALUE_ATTR that element has bad default value
    ''' </summary>
    ''' <param name="attr">attribute</param>
    Private Shared Sub initialValueAttrWrite(ByVal attr As IUMLAttribute)
        Dim errMessage As String = "Default value of " & attr.Pathname & " is not " & attr.TypeExpression
        Writer.WriteText("INITIAL_VALUE_ATTR", errMessage)
    End Sub

    ''' <summary>
    ''' Checks default value of parameter
    ''' </summary>
    ''' <param name="param">parameter</param>
    Private Shared Sub initialValueParamCheck(ByVal param As IUMLParameter)
        ' Any non-empty default value is reported, whatever the parameter's type.
        If Not (param.DefaultValue = "") Then
            initialValueParamWrite(param)
        End If
    End Sub


    ''' <summary>
    ''' Outputs warning INITIAL_VALUE_PARAM that parameter has default value
    ''' </summary>
    ''' <param name="param">parameter</param>
    Private Shared Sub initialValueParamWrite(ByVal param As IUMLParameter)
        Dim errMessage As String = "Parameters don't have initial values in Java: " & param.Pathname
        Writer.WriteText("INITIAL_VALUE_PARAM", errMessage)
    End Sub

    ''' <summary>
    ''' Parses the default value of boolean attribute
    ''' </summary>
    ''' <param name="attr">attribute</param>
    Private Shared Sub booleanParse(ByVal attr As IUMLAttribute)
        ' The match ignores case and writes the Java literal back to the model, for example "TRUE"
        ' becomes "true". Anything else, such as "yes", throws FormatException.
        If (attr.InitialValue.ToLower().Equals("true")) Then
            attr.InitialValue = "true"
        Else
            If (attr.InitialValue.ToLower().Equals("false")) Then
                attr.InitialValue = "false"
            Else
                Throw New FormatException
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses the default value of text attribute
    ''' </summary>
    ''' <param name="attr">attribute</param>
    Private Shared Sub textParse(ByVal attr As IUMLAttribute)
        Dim text As String = attr.InitialValue
        Dim textLength As Integer = text.Length

        ' Warns when the value starts and ends with the same quote character and has at least two
        ' characters. For example, "abc" inside double quotes warns, but 'abc" with mixed quotes
        ' does not, and neither does a lone quote. A quoted string is still accepted; only the
        ' warning is written.
        If (text.Chars(0) = text.Chars(textLength - 1) And textLength > 1) AndAlso (text.Chars(0) = "'"c Or text.Chars(0) = Chr(34)) Then
            textQuotationWrite(attr)
        End If

    End Sub

    ''' <summary>
    ''' Outputs warning that string in attribute default value is enclosed by quotation marks
    ''' </summary>
    ''' <param name="attr">attribute</param>
    Private Shared Sub textQuotationWrite(ByVal attr As IUMLAttribute)

        Dim errMessage As String = "String in default value of " & attr.Pathname & " must not be enclosed by quotation marks"
        ' This warning goes under CheckerOptionsEnum.SPWarning rather than a string key like the
        ' other checks.
        Writer.WriteText(CheckerOptionsEnum.SPWarning, errMessage)

    End Sub

    ''' <summary>
    ''' Parses the default value of character
    ''' </summary>
    ''' <param name="attr">attribute</param>
    Private Shared Sub charParse(ByVal attr As IUMLAttribute)
        Dim char_ As String = attr.InitialValue
        Dim length As Integer = char_.Length

        ' A quoted single character such as 'a' (length 3) only gets the quotation warning.
        ' Everything else must be exactly one character. For example, "ab" or an empty pair of
        ' quotes throws FormatException and is reported as INITIAL_VALUE_ATTR.
        If char_.Chars(0) = char_.Chars(length - 1) And length = 3 And (char_.Chars(0) = "'"c Or char_.Chars(0) = Chr(34)) Then
            charQuotationWrite(attr)
        Else

            If (char_.Length <> 1) Then
                Throw New FormatException
            End If
        End If

    End Sub

    ''' <summary>
    ''' Outputs warning that char in attribute default value is enclosed by quotation marks
    ''' </summary>
    ''' <param name="attr">attribute</param>
    Private Shared Sub charQuotationWrite(ByVal attr As IUMLAttribute)

        Dim errMessage As String = "Char in default value of " & attr.Pathname & " must not be enclosed by quotation marks"
        Writer.WriteText(CheckerOptionsEnum.SPWarning, errMessage)

    End Sub

    ''' <summary>
    ''' Checks if abstract operation is in abstract class
    ''' </summary>
    ''' <param name="oper">operation</param>
    Private Shared Sub abstractClassCheck(ByVal oper As IUMLOperation)
        ' Operations owned by an interface are skipped, since they are implicitly abstract in
        ' Java. The owner's metaclass is compared by its name string.
        If Not (oper.Owner.GetClassName() = "UMLInterface") Then
            If (oper.IsAbstract And Not (oper.Owner.IsAbstract)) Then
                abstractClassWrite(oper)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Outputs warning ABSTRACT_CLASS that abstract operation is in not abstract class
    ''' </summary>
    ''' <param name="oper">operation</param>
    Private Shared Sub abstractClassWrite(ByVal oper As IUMLOperation)
        Dim errMessage As String = "Abstract operation " & oper.Name & " in non-abstract class " & oper.Owner.Pathname
        Writer.WriteText("ABSTRACT_CLASS", errMessage)
    End Sub

    ''' <summary>
    ''' Each Try checks whether both ends cast to one type, and sets its flag when either end fails.
    ''' A warning is written only when no type fits both ends. For example, a class parent with an
    ''' interface child fails all three casts and warns. The cast results are discarded; only
    ''' whether the cast succeeds matters.
    ''' </summary>
    Private Shared Sub genClassInterfaceCheck(ByVal gener As IUMLGeneralization)
        Dim parClass As Boolean = False
        Dim parInter As Boolean = False
        Dim parExc As Boolean = False

        Try
            Dim parClass_ As IUMLClass = CType(gener.Parent, IUMLClass)
            Dim childClass_ As IUMLClass = CType(gener.Child, IUMLClass)
        Catch ex As InvalidCastException
            parClass = True
        End Try

        Try
            Dim parInter_ As IUMLInterface = CType(gener.Parent, IUMLInterface)
            Dim childInter_ As IUMLInterface = CType(gener.Child, IUMLInterface)
        Catch ex As InvalidCastException
            parInter = True
        End Try

        Try
            Dim parExc_ As IUMLException = CType(gener.Parent, IUMLException)
            Dim childExc_ As IUMLException = CType(gener.Child, IUMLException)
        Catch ex As InvalidCastException
            parExc = True
        End Try

        If parClass And parInter And parExc Then
            genClassInterfaceWrite(gener)
        End If

    End Sub

    Private Shared Sub genClassInterfaceWrite(ByVal gen As IUMLGeneralization)
        Dim errMessage As String = "In generalization, both " & gen.Parent.Name & " and " & gen.Child.Name & " must be either UMLClasses, UMLInterfaces or UMLException"
        Writer.WriteText("GEN_CLASS_INTERFACE", errMessage)
    End Sub

    Private Shared Sub realizationClassInterfaceCheck(ByVal inter As IUMLRealization)
        Try
            Dim clientClass As IUMLClass = CType(inter.Client, IUMLClass)
            Dim supplierInterface As IUMLInterface = CType(inter.Supplier, IUMLInterface)
        Catch ex As Exception
            realizationClassInterfaceWrite(inter)
        End Try
    End Sub

    Private Shared Sub realizationClassInterfaceWrite(ByVal inter As IUMLRealization)
        Dim errMessage As String = "In realization client " & inter.Client.Name & " must be UMLClass and supplier " & inter.Supplier.Name & " must be UMLInterface"
        Writer.WriteText("REALIZATION_CLASS_INTERFACE", errMessage)
    End Sub

    ''' <summary>
    ''' The two checks run independently, so one operation can get two ACCESS_RIGHTS warnings.
    ''' </summary>
    Private Shared Sub accessRightsCheck(ByVal oper As IUMLOperation)
        abstractStaticMethod(oper)
        abstractFinalMethod(oper)
    End Sub

    Private Shared Sub abstractStaticMethod(ByVal oper As IUMLOperation)
        ' Classifier scope is how a static operation is modelled.
        If (oper.IsAbstract And oper.OwnerScope = UMLScopeKind.skClassifier) Then
            abstractStaticWrite(oper)
        End If
    End Sub

    Private Shared Sub abstractFinalMethod(ByVal oper As IUMLOperation)
        ' IsLeaf is what maps to Java's final here.
        If (oper.IsAbstract And oper.IsLeaf) Then
            abstractFinalWrite(oper)
        End If
    End Sub

    Private Shared Sub abstractStaticWrite(ByVal oper As IUMLOperation)
        Dim errMessage As String = "Operation " & oper.Pathname & " can not be abstract and static at same time"
        Writer.WriteText("ACCESS_RIGHTS", errMessage)
    End Sub

    Private Shared Sub abstractFinalWrite(ByVal elem As IUMLModelElement)
        ' GetClassName puts the element's metaclass in front of the path, so one message serves
        ' both operations and classes.
        Dim errMessage As String = elem.GetClassName & " " & elem.Pathname & " can not be abstract and final at same time"
        Writer.WriteText("ACCESS_RIGHTS", errMessage)
    End Sub

    Private Shared Function abstractFinalClassCheck(ByVal claz As IUMLClass) As Boolean
        ' A leaf abstract class could never have a concrete subclass, so both flags together are
        ' reported.
        If (claz.IsAbstract And claz.IsLeaf) Then
            abstractFinalWrite(claz)
            Return False
        End If

        Return True
    End Function

End Class
