''' <summary>
''' Variant of the initializer generator that also emits nested objects, parent-child links, GUI
''' bindings and signals, and can make init return one object. Its
''' generateObjectStructureInitializer, generateObjectsInPackage, generateObject, generateLink and
''' fillMethod shadow the base members rather than overriding them, so they run only when reached
''' through this class; fillMethodS and extractReturnParameterType are real overrides. As in the
''' base class, bodies and the initializer's Operations are filled in the same order and paired by
''' index in fillMethodS.
''' </summary>
Public Class ObjectsCodeGeneratorSpecific
    Inherits ObjectsCodeGenerator

    ''' <summary>
    ''' The return object found for the current package; it is read only when exactly one was found.
    ''' </summary>
    Dim javaReturnObject As JavaObject

    Public Sub New(ByVal d As javaDomain)
        MyBase.New(d)
    End Sub

#Region "initializer classes generation"
    ''' <summary>
    ''' Follows the same flow as the base entry point, plus a check that at most one
    ''' &lt;&lt;return&gt;&gt; object belongs directly to p.
    ''' </summary>
    Public Overloads Sub generateObjectStructureInitializer(ByVal p As JavaPackage)

        If String.Empty.Equals(p.getCodeGenerationPath) Then
            ObjectsTransformerVisitorSpecific.DeleteInstance()
            Throw New FatalException("ERROR: Code generation path for the package must be specified!")
        End If
        codeGenerationPath = p.getCodeGenerationPath
        generateObjectsInPackage(p)

        ' checking if only one <<return>> object
        Dim iRoots As Integer = 0

        Dim m As Integer
        ' Only objects whose Owner is p itself, compared by reference, are counted, and the last
        ' match is kept; return objects owned by subpackages are not counted.
        For m = 0 To ObjectsTransformerVisitorSpecific.Instance().javaReturnObjects.Count - 1
            If ObjectsTransformerVisitorSpecific.Instance().javaReturnObjects(m).Owner Is p Then
                javaReturnObject = ObjectsTransformerVisitorSpecific.Instance().javaReturnObjects(m)

                iRoots = iRoots + 1
            End If
        Next
        ' Two or more matches abort generation after the transformer's shared instance is deleted.
        If iRoots > 1 Then
            ObjectsTransformerVisitorSpecific.DeleteInstance()
            Throw New FatalException("ERROR: Only one object in the package may have stereotype <<return>>!")
        End If

        ' Added only after the return-object check, as entry 0 to match init, the first operation
        ' added.
        bodies.Add(init_body)

        ' adding the initalizer class to the model
        Dim initalizerClass As New javaClass


        initalizerClass.name = p.name + "Initializer"


        initalizerClass.Path = "myPackage\"
        initalizerClass.Owner = New JavaPackage


        ' generating init method
        Dim initializerMethod As javaOperation
        Dim mainMethod As javaOperation

        initializerMethod = New javaOperation
        Dim exc As New javaClass
        exc.name = "ActionExecutionFailedException"
        ' Differs from the base generator's "rs\prinevik\" path.
        exc.Path = "rs\prinevik\soloist\server\uml\exceptions\"
        initializerMethod.Visibility = PluginConstants.VISIBILITY_PUBLIC
        initializerMethod.name = "init"
        initializerMethod.guid = New System.Guid
        initializerMethod.HasBody = True
        initializerMethod.ThrowsStatement.Add(exc)
        '' is return object retrun method must be set here if there exists only one return object
        If iRoots = 1 Then
            Dim retParameter As New javaParameter
            retParameter.Type = javaReturnObject._myClass.name
            retParameter.name = getObjectNamePrefix(javaReturnObject) & "_" & javaReturnObject.name
            initializerMethod.ReturnParameter = retParameter
        End If

        initalizerClass.Operations.Add(initializerMethod)

        mainMethod = New javaOperation
        mainMethod.Visibility = PluginConstants.VISIBILITY_PUBLIC
        mainMethod.IsStatic = True
        mainMethod.guid = New System.Guid("00000000-0000-0000-0000-000000000001")
        mainMethod.name = "main"
        mainMethod.HasBody = True
        main_body = "      new " & initalizerClass.name & "().init();"
        bodies.Add(main_body)
        Dim param As New javaParameter
        param.name = "args"
        param.Type = "String..."
        mainMethod.InputParemeters.Add(param)
        initalizerClass.Operations.Add(mainMethod)

        ' generating the initalizer class
        generateClass(initalizerClass)
    End Sub

    ''' <summary>
    ''' Order within a package: objects with their nested objects and nested links, then
    ''' subpackages, then parent-child links, then signals, then package links. Parent-child links,
    ''' signals and links therefore follow every declaration made for this package and its
    ''' subpackages.
    ''' </summary>
    Public Sub generateObjectsInPackage(ByVal pack As JavaPackage)
        IDENT_COUNTER_PCK = IDENT_COUNTER_PCK + 1

        init_body = init_body & vbCrLf & vbCrLf & getIndentationPck() & "// Package: " & pack.getUMLFullyQualifiedName & vbCrLf
        init_body = init_body & getIndentationPck() & vbCrLf
        Dim i As Integer, j As Integer
        Dim obj As JavaObject
        For i = 0 To pack.Objects.Count - 1
            obj = pack.Objects(i)
            generateObject(obj, getIndentationPck)
        Next

        Dim subPack As JavaPackage
        For i = 0 To pack.Subpackages.Count - 1
            subPack = pack.Subpackages(i)
            generateObjectsInPackage(subPack)
            IDENT_COUNTER_PCK = IDENT_COUNTER_PCK - 1
        Next

        'generating parent-child parent relation second time so that all objects are created even if they belong to other 
        'java package

        init_body = init_body & vbCrLf
        Dim o As JavaObject

        ' Only this package's top-level objects start the walk; generateParentChildRelation
        ' descends to deeper levels itself.
        For i = 0 To pack.Objects.Count - 1
            o = pack.Objects(i)

            For j = 0 To o.nestedObjects.Count - 1
                generateParentChildRelation(o.nestedObjects(j), getIndentationPck)
            Next
        Next


        init_body = init_body & vbCrLf
        Dim sgnl As JavaSignal
        For i = 0 To pack.Signals.Count - 1
            sgnl = pack.Signals(i)
            generateSignal(sgnl, getIndentationPck)
        Next

        init_body = init_body & vbCrLf
        Dim lnk As JavaLink
        For i = 0 To pack.Links.Count - 1
            lnk = pack.Links(i)
            generateLink(lnk, getIndentationPck)
        Next
        init_body = init_body & getIndentationPck() & vbCrLf
    End Sub

    ''' <summary>
    ''' Extends the base generateObject in two ways: Layout and LayoutData values are passed to set
    ''' as written, and nested objects are declared right after their parent, each level indented
    ''' further.
    ''' </summary>
    Public Sub generateObject(ByVal obj As JavaObject, ByVal ident As String)
        '  obj uniquejavaobjtype uniqueobjectname = uniquejavaobjtype()
        init_body = init_body & "  " & ident & obj._myClass.name & " " & getObjectNamePrefix(obj) & "_" & obj.name & " = new " & obj._myClass.name & "();" & vbCrLf
        Dim i As Integer, j As Integer
        For i = 0 To obj.AttributeLinks.Count - 1
            If Not obj.AttributeLinks(i).isEnumeration Then
                Dim att As JavaObjectAttribute = obj.AttributeLinks(i)
                ' For these two types, Value is used as the whole Java expression, as in
                ' P_panel.layout.set(Value); every other non-enumeration type wraps it as new
                ' Type(Value).
                If att.Type.Equals("Layout") Or att.Type.Equals("LayoutData") Then
                    init_body = init_body & "  " & ident & getObjectNamePrefix(obj) & "_" & obj.name & "." & att.name & ".set(" & att.Value & ");" & vbCrLf
                Else
                    init_body = init_body & "  " & ident & getObjectNamePrefix(obj) & "_" & obj.name & "." & att.name & ".set(new " & att.Type & "(" & att.Value & "));" & vbCrLf
                End If
            Else
                Dim att2 As JavaObjectAttribute = obj.AttributeLinks(i)
                init_body = init_body & "  " & ident & getObjectNamePrefix(obj) & "_" & obj.name & "." & att2.name & ".set(" & att2.Type & "." & att2.Value & ");" & vbCrLf
                AddToImportList(att2.enumeration)
            End If
        Next

        ' The counter is raised before recursing. At a counter of 1 it becomes 2, so nested
        ' objects get ident plus three INDENTs (getIndentationObj returns counter + 1 copies).
        ' Their own children add four more on top of that prefix. The decrement afterwards
        ' restores the level for the next sibling.
        IDENT_COUNTER_OBJ = IDENT_COUNTER_OBJ + 1
        For j = 0 To obj.nestedObjects.Count - 1
            generateObject(obj.nestedObjects(j), ident & getIndentationObj)
        Next
        IDENT_COUNTER_OBJ = IDENT_COUNTER_OBJ - 1

        ' Nested links come after all nested objects so that both ends are declared; they use the
        ' parent's indentation.
        init_body = init_body & vbCrLf
        For j = 0 To obj.nestedLinks.Count - 1
            generateLink(obj.nestedLinks(j), ident)
        Next

        AddToImportList(obj._myClass)
    End Sub

    ''' <summary>
    ''' Emits a GUIUtilities.createBinding call, with slot names as Java string literals. An unnamed
    ''' link gives createBinding(P_a,"text",P_b,"value"); a named link also passes hop and downcast
    ''' exactly as written.
    ''' </summary>
    Public Sub generateLink(ByVal lnk As JavaLink, ByVal ident As String)

        ' An empty link name selects the four-argument form.
        If "".Equals(lnk.name) Then
            init_body = init_body & "  " & ident & "GUIUtilities.createBinding(" & getObjectNamePrefix(lnk.Object1) & "_" & lnk.Object1.name & ",""" & lnk.Slot1 & """," & getObjectNamePrefix(lnk.Object2) & "_" & lnk.Object2.name & ",""" & lnk.Slot2 & """);" & vbCrLf
        Else

            ' ok here is a hack we need to loop through link of association class construct
            ' and produce appropriate param list eather through temp param list or something
            ' move to GuiUtils.createBinding

            init_body = init_body & "  " & ident & "GUIUtilities.createBinding(" & getObjectNamePrefix(lnk.Object1) & "_" & lnk.Object1.name & ",""" & lnk.Slot1 & """," & getObjectNamePrefix(lnk.Object2) & "_" & lnk.Object2.name & ",""" & lnk.Slot2 & """," & lnk.hop & "," & lnk.downcast & ");" & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Emits GUIUtilities.createSignal with the client and supplier variables, then the event, the
    ''' signal and the parameter as quoted strings. An empty parameter becomes the Java null literal
    ''' rather than an empty string.
    ''' </summary>
    Public Sub generateSignal(ByVal sgnl As JavaSignal, ByVal ident As String)
        init_body = init_body & "  " & ident & "GUIUtilities.createSignal(" & getObjectNamePrefix(sgnl.Client) & "_" & sgnl.Client.name & "," & _
                getObjectNamePrefix(sgnl.Supplier) & "_" & sgnl.Supplier.name & ",""" & sgnl._event & """,""" & sgnl._signal & """"
        If "".Equals(sgnl._parametar) Then
            init_body = init_body & ", null);" & vbCrLf
        Else
            init_body = init_body & ",""" + sgnl._parametar & """);" & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Emits Action.createLink(OwnerVar.children, ChildVar.parent) for childObj, then recurses
    ''' through its nested objects with the same ident, so a whole nested tree is linked at one
    ''' indentation level. childObj.OwnerObject must be set, since its name builds the first
    ''' argument.
    ''' </summary>
    Public Sub generateParentChildRelation(ByVal childObj As JavaObject, ByVal ident As String)
        Dim associationEndNameChil As String = "children"
        Dim associationEndNameParent As String = "parent"

        init_body = init_body & "  " & ident & "Action.createLink(" & getObjectNamePrefix(childObj.OwnerObject) & "_" & childObj.OwnerObject.name & "." & associationEndNameChil & "," & _
            getObjectNamePrefix(childObj) & "_" & childObj.name & "." & associationEndNameParent & ");" & vbCrLf

        Dim j As Integer
        For j = 0 To childObj.nestedObjects.Count - 1
            generateParentChildRelation(childObj.nestedObjects(j), ident)
        Next
    End Sub

    Private Function findAssociationEnd(ByVal childObj As JavaObject, ByVal flag As Integer) As String
        Dim assocEndName1 As String = ""
        Dim assocEndName As String = ""

        ' finding parent association end
        Dim parentClass As javaClass = childObj.OwnerObject._myClass

        Dim childClass As javaClass = childObj._myClass

        Dim i As Integer
        If flag = 0 Then
            While parentClass IsNot Nothing
                For i = 0 To parentClass.AssocEnds.Count - 1
                    If parentClass.AssocEnds(i).ReferedClassObject Is childClass AndAlso parentClass.AssocEnds(i).Multiplicity.Equals("*") Then
                        assocEndName = parentClass.AssocEnds(i).name
                    End If
                Next
                parentClass = parentClass.BaseClass
            End While
            Return assocEndName
        Else
            While childClass IsNot Nothing
                For i = 0 To childClass.AssocEnds.Count - 1
                    If childClass.AssocEnds(i).ReferedClassObject Is childClass AndAlso childClass.AssocEnds(i).ReferedClassObject Is parentClass AndAlso childClass.AssocEnds(i).Multiplicity.Equals("1") Then
                        assocEndName1 = parentClass.AssocEnds(i).name

                    End If
                Next
                childClass = childClass.BaseClass
            End While
        End If
        Return assocEndName1
    End Function
#End Region

    ''' <summary>
    ''' Supplies the return type that fillMethod places in $ReturnType$: the return parameter's
    ''' Type, or void when there is none, as for main.
    ''' </summary>
    Protected Overrides Function extractReturnParameterType(ByVal method As javaOperation) As String
        If method.ReturnParameter IsNot Nothing Then
            Return method.ReturnParameter.Type
        Else
            Return "void"
        End If

    End Function

    ''' <summary>
    ''' Same as the base version, except that a body operation with a return parameter also gets a
    ''' return of that parameter's name, such as return P_win; for init.
    ''' </summary>
    Protected Overrides Function fillMethodS(ByVal ifc As JavaInterface) As String
        ' get all operations of the java interface
        Dim method As String = String.Empty
        ' copy operations into cs methods and fill abstract ones

        Dim methodFromOperation As String
        Dim operation As javaOperation
        Dim counter As Integer
        For counter = 0 To ifc.Operations.Count - 1
            operation = ifc.Operations(counter)
            methodFromOperation = String.Empty
            If Not (isConstructor(operation) Or isDestructor(operation)) Then ' skip constructors and destructors
                If operation.HasBody Then
                    If operation.ReturnParameter Is Nothing Then
                        methodFromOperation = fillMethod(operation, False, bodies(counter), Nothing)
                    Else
                        methodFromOperation = fillMethod(operation, False, bodies(counter), "    return " & operation.ReturnParameter.name & ";")
                    End If
                Else
                    methodFromOperation = fillMethod(operation, True, Nothing, Nothing)
                End If

                method += methodFromOperation
            End If
        Next

        ' done
        Return method
    End Function

    ''' <summary>
    ''' Fills the template as the base fillMethod does, except that a retStmt other than Nothing
    ''' goes into $ReturnStatement$ instead of an empty string.
    ''' </summary>
    Protected Function fillMethod(ByVal method As javaOperation, ByVal throwExceptionIfNotImplemented As Boolean, ByVal body As String, ByVal retStmt As String) As String

        Dim methodDoc As String
        Dim methodName As String
        Dim paramList As String
        Dim preservedThrows As String
        Dim returnType As String
        Dim synchronizedStr As String = ""
        Dim throwsStr As String
        Dim visibility As String
        Dim methodFromTemplate As CodeTemplate
        Dim scopeStr As String

        ' Static wins over abstract: IsAbstract is cleared on the model, so the scope chosen below
        ' is static.
        If method.IsStatic And method.IsAbstract Then
            Dim message As String = "Method " & method.name & " in class " & method.Owner.name
            message += " is declared both static and abstract" & vbCrLf & "Abstract property will be ignored"
            Logger.Warnings().Add(message)
            method.IsAbstract = False
        End If

        ' template
        If method.IsAbstract Then
            methodFromTemplate = New CodeTemplate("jOperation")
        Else
            If body IsNot Nothing Then
                methodFromTemplate = New CodeTemplate("jMethodWithBody")
                methodFromTemplate.add("$MethodBody$", body)
                If retStmt IsNot Nothing Then
                    methodFromTemplate.add("$ReturnStatement$", retStmt)
                Else
                    methodFromTemplate.add("$ReturnStatement$", "")
                End If
            Else
                methodFromTemplate = New CodeTemplate("jMethod")
            End If

            Dim finalString As String
            If method.IsFinal Then
                finalString = "final "
            Else
                finalString = String.Empty
            End If
            methodFromTemplate.add("$Final$", finalString)

            ' body
            Dim preservedBody As String = _extractor.getSectionByID(method.name, javaMarkers.Body)
            Dim parts() As String = preservedBody.Split(Microsoft.VisualBasic.vbCr)
            If parts.Length = 2 Then
                preservedBody = parts(0)
                preservedBody += vbCrLf & "        // TODO: implement this"
                If throwExceptionIfNotImplemented Then
                    preservedBody += vbCrLf & "        throw new RuntimeException(""Not Implemented"");"
                End If
                preservedBody += parts(1)
            End If
            methodFromTemplate.add("$PreservedMethodBody$", preservedBody)
        End If

        ' visibility
        visibility = method.Visibility
        methodFromTemplate.add("$Visibility$", visibility)

        If method.IsStatic Then
            scopeStr = "static "
        ElseIf method.IsAbstract Then
            scopeStr = "abstract "
        Else
            scopeStr = String.Empty
        End If

        ' Scope
        methodFromTemplate.add("$Scope$", scopeStr)

        ' sync
        If method.isSynchronized Then
            synchronizedStr = "synchronized "
        End If
        methodFromTemplate.add("$Synchronized$", synchronizedStr)

        ' return type
        returnType = extractReturnParameterType(method)

        methodFromTemplate.add("$ReturnType$", returnType)

        ' method doc
        methodDoc = GetClassJavaDoc(method.Documentation, "    ")
        methodFromTemplate.add("$MethodDoc$", methodDoc)

        ' Method Name
        methodName = method.name
        methodFromTemplate.add("$MethodName$", methodName)

        ' param list
        paramList = fillParamList(method.InputParemeters)
        methodFromTemplate.add("$ParamList$", paramList)

        ' throw
        throwsStr = fillThrowsList(method.ThrowsStatement)
        methodFromTemplate.add("$Throws$", throwsStr)

        ' preserved throws
        preservedThrows = _extractor.getSectionByID(method.guid.ToString, javaMarkers.Throws)
        methodFromTemplate.add("$PreservedThrows$", preservedThrows)

        Return methodFromTemplate.ToString
    End Function

End Class
