''' <summary>
''' Generates Java source for model classes and enumerations by overriding the base CodeGenerator
''' fill hooks, expanding named CodeTemplate objects and registering each referenced type with
''' AddToImportList. For a class, fillFields turns every attribute into a final attribute-value
''' field and then emits the FQ_TYPE_NAME, CLASSIFIER, FQPropertyNames and PROPERTIES members. While
''' doing so it stores each attribute's initial-value statement in initializationInConstructor.
''' fillConstructors later splices those statements into the request-taking constructor, so they
''' appear only if fillFields ran for the same class first. Association ends touching a
''' TRANSITORY-persistence class are handed to the base generator and get no property entries.
''' Enumerations use a separate template that restores hand-kept sections looked up by the
''' enumeration's GUID.
''' </summary>
Public Class SOLoistCodeGenerator
    Inherits CodeGenerator
    ''' <summary>
    ''' One Java statement per attribute with an initial value, in attribute order. It is written by
    ''' fillFields and read by fillConstructors, and cleared at the start of each fillFields call so
    ''' statements never carry over from one class to the next.
    ''' </summary>
    Dim initializationInConstructor As javaModelCollection(Of String)

    Public Sub New(ByVal s As javaDomain)
        MyBase.New(s)
        initializationInConstructor = New javaModelCollection(Of String)
    End Sub

    ''' <summary>
    ''' Each attribute becomes a field of type I_ATTRIBUTE_VALUE_CLASS_NAME&lt;javaType&gt;,
    ''' initialized with a new attribute value bound to PROPERTIES.&lt;name&gt; and this. The loop
    ''' also builds the DEFAULT_ constants, which are appended after the classifier members at the
    ''' end.
    ''' </summary>
    Protected Overrides Function fillFields(ByVal ifc As JavaInterface) As String
        Dim fqTypeName As String
        Dim i As Integer
        Dim visibility, sStatic, ConstantName, dType, value, Final, defaultAttributes As String
        visibility = ""
        sStatic = ""
        Final = ""
        ConstantName = ""
        dType = ""
        value = ""
        defaultAttributes = ""

        ' Must run before the loop: the constructor statements of the class generated previously
        ' would otherwise be spliced into this class's constructor.
        initializationInConstructor.Clear()

        Dim fieldSection As String = ""
        fillFields = ""
        For i = 0 To ifc.Attribs.Count - 1
            Dim template As New CodeTemplate("jField")

            With ifc.Attribs.Item(i)
                visibility = .Visibility
                ' sStatic is declared outside the loop, so it is reset explicitly to keep a static
                ' attribute from making the following ones static too.
                If .IsStatic Then sStatic = " static" Else sStatic = String.Empty
                ' Every attribute field is final; the value object is created once and its content
                ' changes only through set calls such as those collected below.
                Final = " final"
                dType = SOLoistClassesTable.I_ATTRIBUTE_VALUE_CLASS_NAME
                AddToImportList(SOLoistClassesTable.I_ATTRIBUTE_VALUE_CLASS_PATH)
                ConstantName = .name
                value = .InitialValue

                Dim javaType As String = String.Empty
                Dim isEnumeration As Boolean = False

                ' Type precedence: first the resolved model classifier, whose name is used and
                ' imported; then the declared type string; then "Text". isEnumeration can only
                ' become true through a resolved classifier that is a javaEnumeration.
                If .RealTypeAndNotTypeNameAsItIsTypeAttribute IsNot Nothing Then
                    javaType = .RealTypeAndNotTypeNameAsItIsTypeAttribute.name
                    If TypeOf (.RealTypeAndNotTypeNameAsItIsTypeAttribute) Is javaEnumeration Then
                        isEnumeration = True
                    End If
                    AddToImportList(.RealTypeAndNotTypeNameAsItIsTypeAttribute)
                Else
                    If .Type IsNot Nothing Then
                        javaType = .Type
                    Else
                        javaType = "Text"
                        AddToImportList(SOLoistClassesTable.SOLOIST_TEXT_CLASS_PATH)
                    End If
                End If
                Dim isCommented As Boolean = False
                ' Only attributes with a non-Nothing initial value produce a constructor
                ' statement, which also keeps getInitializationConstruct from ever receiving
                ' Nothing.
                If value IsNot Nothing Then
                    If value.StartsWith("//") Then
                        isCommented = True
                        value = value.Substring(2)
                    End If
                    If isCommented Then
                        value = "//TODO: " & value
                    ElseIf javaType = "Boolean" Or isEnumeration Then
                        value = ConstantName & ".set(" & getInitializationConstruct(javaType, value, isEnumeration) & ")"
                    Else
                        ' Other types get a private static final DEFAULT_<name> constant plus a
                        ' set call. For example, attribute count of type Integer with initial
                        ' value 5 yields a DEFAULT_count initialized to Integer.valueOf(5) and the
                        ' statement "count.set(DEFAULT_count)".
                        Dim valueName As String = "DEFAULT_" & ConstantName
                        Dim constantCode As New CodeTemplate("jField")
                        constantCode.Add("$FieldDoc$", "")
                        constantCode.Add("$Visibility$", "private ")
                        constantCode.Add("$Static$", "static ")
                        constantCode.Add("$Final$", "final")
                        constantCode.Add("$Type$", javaType)
                        constantCode.Add("$Name$", valueName)
                        constantCode.Add("$Default$", " = " & getInitializationConstruct(javaType, value, isEnumeration))
                        defaultAttributes = defaultAttributes + constantCode.ToString() + vbCrLf
                        value = ConstantName & ".set(" & valueName & ")"
                    End If
                    initializationInConstructor.Add(value)
                End If
                ' Overwrites value regardless of the branch above: the field initializer never
                ' contains the initial value, which reaches the object only through the collected
                ' constructor statement.
                value = " = new SOLoistAttributeValue<" & javaType & ">(PROPERTIES." & ConstantName & ", this)"

                template.Add("$FieldDoc$", GetClassJavaDoc(.Documentation, "    "))
                template.Add("$Visibility$", visibility)
                template.Add("$Static$", sStatic)
                template.Add("$Type$", dType & "<" & javaType & ">")
                template.Add("$Name$", ConstantName)
                template.Add("$Default$", value)
                template.Add("$Final$", Final)
                fieldSection += template.ToString() + vbCrLf
            End With
        Next
        ' The class-level members follow the attribute fields in this order. CLASSIFIER's
        ' initializer reads FQ_TYPE_NAME, PROPERTIES entries read FQPropertyNames, and the
        ' attribute fields read PROPERTIES.
        fqTypeName = GetFQTypeName(ifc.getUMLFullyQualifiedName(), "class")
        fieldSection += vbCrLf + fqTypeName + vbCrLf

        fieldSection += vbCrLf & GetClassRef() & vbCrLf

        fieldSection += vbCrLf & GetFQPropertyNames(ifc) & vbCrLf

        fieldSection += vbCrLf & GetProperties(ifc) & vbCrLf

        fieldSection += vbCrLf + defaultAttributes + vbCrLf

        fillFields = fieldSection
    End Function

    ''' <summary>
    ''' kind only changes the javadoc wording ("class" or "enumeration"); fqName is placed between
    ''' double quotes as the String value of FQ_TYPE_NAME.
    ''' </summary>
    Private Function GetFQTypeName(ByVal fqName As String, ByVal kind As String) As String
        Dim template As New CodeTemplate("jField")
        template.Add("$FieldDoc$", GetClassJavaDoc("Fully qualified UML " & kind & " name", "    "))
        template.Add("$Visibility$", "public ")
        template.Add("$Static$", "static ")
        template.Add("$Final$", "final")
        template.Add("$Type$", "String")
        template.Add("$Name$", "FQ_TYPE_NAME")
        template.Add("$Default$", " = """ & fqName & """")
        Return template.ToString()
    End Function

    ''' <summary>
    ''' Emits CLASSIFIER, which looks the UML class up in the repository by FQ_TYPE_NAME when the
    ''' generated class initializes. It imports IClass but not Repository, which GetProperties
    ''' imports.
    ''' </summary>
    Private Function GetClassRef() As String
        Dim template As New CodeTemplate("jField")
        template.Add("$FieldDoc$", GetClassJavaDoc("UML class reference", "    "))
        template.Add("$Visibility$", "public ")
        template.Add("$Static$", "static ")
        template.Add("$Final$", "final")
        template.Add("$Type$", "IClass")
        template.Add("$Name$", "CLASSIFIER")
        template.Add("$Default$", " = Repository.getRepository().getUMLClass(FQ_TYPE_NAME)")
        AddToImportList("rs.prinevik.soloist.server.uml.concepts.reflection.IClass")
        Return template.ToString()
    End Function

    ''' <summary>
    ''' Builds the nested PROPERTIES holder with one IProperty per attribute and per persistent
    ''' association end, each fetched from the repository by the matching FQPropertyNames constant.
    ''' Its filter must match GetFQPropertyNames, and its member names must match the
    ''' PROPERTIES.&lt;name&gt; references written by fillFields and fillAssocEnds.
    ''' </summary>
    Private Function GetProperties(ByVal cls As javaClass) As String
        Dim i As Integer

        Dim defaultValue, includes, ClassName, propertyClassName, repositoryClassName As String

        Dim methods As String = ""
        Dim template As CodeTemplate
        Dim attribute As javaAttibute
        Dim codeTemplateAssoc As CodeTemplate
        Dim assoc As javaAssocEnd

        defaultValue = ""
        ClassName = "PROPERTIES"
        repositoryClassName = "Repository.getRepository()"
        includes = "rs.prinevik.soloist.modelreader.Repository"
        propertyClassName = "rs.prinevik.soloist.server.uml.concepts.reflection.IProperty"
        methods &= vbCrLf & "    public static final class " & ClassName & " {" & vbCrLf
        For i = 0 To cls.Attribs.Count - 1
            template = New CodeTemplate("jField")
            attribute = cls.Attribs.Item(i)
            defaultValue = " = " & repositoryClassName & ".getProperty(FQPropertyNames." & attribute.name & ")"
            template.Add("$FieldDoc$", "")
            template.Add("$Visibility$", "public")
            template.Add("$Static$", " static")
            template.Add("$Final$", " final")
            template.Add("$Type$", "IProperty")
            template.Add("$Name$", attribute.name)
            template.Add("$Default$", defaultValue)
            ' Trim drops whatever whitespace the jField template puts around a declaration, so
            ' each entry gets the same fixed eight-space indent.
            methods &= "        " & template.ToString().Trim() & vbNewLine
        Next

        For Each assoc In cls.AssocEnds
            ' An end is skipped when either the referred class or the owning class is TRANSITORY.
            ' The same test in GetFQPropertyNames and fillAssocEnds keeps the three outputs
            ' consistent.
            If assoc.ReferedClassObject.Persistence = Persistence.TRANSITORY Or cls.Persistence = Persistence.TRANSITORY Then
                Continue For
            End If
            codeTemplateAssoc = New CodeTemplate("jField")
            defaultValue = " = " & repositoryClassName & ".getProperty(FQPropertyNames." & assoc.name & ")"
            codeTemplateAssoc.Add("$FieldDoc$", "")
            codeTemplateAssoc.Add("$Visibility$", "public")
            codeTemplateAssoc.Add("$Static$", " static")
            codeTemplateAssoc.Add("$Final$", " final")
            codeTemplateAssoc.Add("$Type$", "IProperty")
            codeTemplateAssoc.Add("$Name$", assoc.name)
            codeTemplateAssoc.Add("$Default$", defaultValue)
            methods += "        " & codeTemplateAssoc.ToString().Trim() & vbNewLine

        Next
        ' The private constructor keeps the generated holder class from being instantiated.
        methods += vbNewLine & "        private " & ClassName & "() { }" & vbNewLine & "    }" + vbNewLine
        AddToImportList(propertyClassName)
        AddToImportList(includes)
        Return methods
    End Function

    ''' <summary>
    ''' Emits the FQPropertyNames holder, where each String is the owner's UML fully qualified name,
    ''' then PluginConstants.UML_NAME_SEPARATOR, then the attribute or end name. For an attribute
    ''' total, that is the owning class's UML name, the separator, then total.
    ''' </summary>
    Private Function GetFQPropertyNames(ByVal cls As javaClass) As String
        Dim i As Integer
        Dim defaultValue As String

        defaultValue = ""
        Dim methods As String = ""
        methods += vbCrLf & "    public static final class FQPropertyNames {" & vbCrLf
        For i = 0 To cls.Attribs.Count - 1
            Dim template As New CodeTemplate("jField")
            With cls.Attribs.Item(i)
                ' Attribute names are qualified by each attribute's own Owner, while association
                ' end names below are qualified by cls itself.
                defaultValue = " = """ & .Owner.getUMLFullyQualifiedName() & PluginConstants.UML_NAME_SEPARATOR & .name & """"
                template.Add("$FieldDoc$", "")
                template.Add("$Visibility$", "public")
                template.Add("$Static$", " static")
                template.Add("$Final$", " final")
                template.Add("$Type$", "String")
                template.Add("$Name$", .name)
                template.Add("$Default$", defaultValue)
                methods &= "        " & template.ToString().Trim() & vbCrLf
            End With
        Next

        For Each assoc As javaAssocEnd In cls.AssocEnds
            If assoc.ReferedClassObject.Persistence = Persistence.TRANSITORY Or cls.Persistence = Persistence.TRANSITORY Then
                Continue For
            End If
            Dim template As New CodeTemplate("jField")
            defaultValue = " = """ & cls.getUMLFullyQualifiedName() & PluginConstants.UML_NAME_SEPARATOR & assoc.name & """"
            template.Add("$FieldDoc$", "")
            template.Add("$Visibility$", "public")
            template.Add("$Static$", " static")
            template.Add("$Final$", " final")
            template.Add("$Type$", "String")
            template.Add("$Name$", assoc.name)
            template.Add("$Default$", defaultValue)
            methods += "        " & template.ToString().Trim() & vbCrLf
        Next
        methods += vbCrLf & "        private FQPropertyNames() { }" & vbCrLf & "    }" + vbNewLine
        Return methods
    End Function

    ''' <summary>
    ''' Turns initial-value text into a Java expression based on the modeled type name; the caller
    ''' guarantees value is not Nothing. Boolean and enumeration values have quotes removed and are
    ''' uppercased: "red" for enumeration Color becomes Color.RED. Integer "42" becomes
    ''' Integer.valueOf(42), and Real 3.5 becomes new Real(3.5). Any other type gets exactly one
    ''' quote added at each missing end and goes through fromString: abc for String becomes
    ''' String.fromString("abc"), and an empty value becomes fromString("").
    ''' </summary>
    Private Function getInitializationConstruct(ByVal type As String, ByVal value As String, ByVal isEnumeration As Boolean) As String
        getInitializationConstruct = String.Empty
        Dim config As String = String.Empty
        If type = "Boolean" Or isEnumeration Then
            config = value.Replace("""", String.Empty)
            Return type & "." & config.ToUpper()
        End If
        Select Case type
            Case "Integer"
                config = value.Replace("""", String.Empty)
                Return type & ".valueOf(" & config & ")"
            Case "Real", "Currency"
                config = value.Replace("""", String.Empty)
                Return "new " & type & "(" & config & ")"
            Case Else
                If Not value.StartsWith("""") Then
                    config = """" & value
                Else
                    config = value
                End If
                If Not value.EndsWith("""") Then
                    config &= """"
                End If
                Return type & ".fromString(" & config & ")"
        End Select
    End Function

    ''' <summary>
    ''' Persistent ends are rendered with the jAssociationEnd template, using
    ''' PROPERTIES.&lt;name&gt; as their property path. Each one imports both association-end types
    ''' and the referred class's Java fully qualified name.
    ''' </summary>
    Protected Overrides Function fillAssocEnds(ByVal klasa As javaClass) As String
        Dim assoc As javaAssocEnd
        Dim s As String = String.Empty
        For Each assoc In klasa.AssocEnds
            If assoc.ReferedClassObject.Persistence = Persistence.TRANSITORY Or klasa.Persistence = Persistence.TRANSITORY Then
                s += MyBase.fillAssocEnd(assoc)
                Continue For
            End If
            Dim template As New CodeTemplate("jAssociationEnd")
            template.Add("$Visibility$", assoc.Visibility)
            template.Add("$Type$", assoc.ReferedClassName)
            template.Add("$RoleName$", assoc.name)
            template.Add("$AssEndFullPath$", "PROPERTIES." & assoc.name)
            s += template.ToString() & vbCrLf
            AddToImportList(SOLoistClassesTable.SOLOIST_ASSOCIATION_END_INSTANCE_CLASS_PATH)
            AddToImportList(SOLoistClassesTable.I_ASSOCIATION_END_INSTANCE_CLASS_PATH)

            AddToImportList(assoc.ReferedClassObject.getJavaFullyQualifiedName())
        Next
        Return s
    End Function

    ''' <summary>
    ''' A model base class always wins. Otherwise the stereotype decides, compared
    ''' case-insensitively: none gives ObjectOfClass, runtime_exception gives RuntimeException,
    ''' exception gives Exception, and any other stereotype gives no extends clause. VB's string "="
    ''' treats Nothing as empty, so the Or test does not fail on a missing stereotype.
    ''' </summary>
    Protected Overrides Function getClassExtendsSection(ByRef cls As javaClass) As String
        getClassExtendsSection = String.Empty
        If cls.BaseClass Is Nothing Then
            If cls.Stereotype Is Nothing Or cls.Stereotype = String.Empty Then
                getClassExtendsSection = " extends " & "ObjectOfClass"
                AddToImportList(SOLoistClassesTable.OBJECT_OF_CLASS_CLASS_PATH)
            ElseIf cls.Stereotype.ToLower = "runtime_exception" Then
                getClassExtendsSection = " extends " & "RuntimeException"
            ElseIf cls.Stereotype.ToLower = "exception" Then
                getClassExtendsSection = " extends " & "Exception"
            Else
                getClassExtendsSection = String.Empty
            End If
        Else
            getClassExtendsSection = " extends " & cls.BaseClass.name
            AddToImportList(cls.BaseClass)
        End If
    End Function

    ''' <summary>
    ''' The operation name is lowercased before comparing, so Constructor and CONSTRUCTOR match
    ''' alike.
    ''' </summary>
    Protected Overrides Function isConstructor(ByRef method As javaOperation) As Boolean
        Return PluginConstants.CONSTRUCTOR_NAME.Equals(method.name.ToLower())
    End Function

    ''' <summary>
    ''' The emitted constructor always takes owner.name, whatever the operation is called. For
    ''' example, the default operation named PluginConstants.CONSTRUCTOR_NAME is written with the
    ''' class name. A Nothing body yields an empty constructor.
    ''' </summary>
    Protected Overrides Function fillJavaConstructor(ByVal method As javaOperation, ByVal owner As javaClass, ByVal body As String) As String
        Dim template As CodeTemplate = New CodeTemplate("jSOLoistConstructor")
        Dim ConstructorName As String

        ConstructorName = owner.name
        template.Add("$MethodDoc$", String.Empty)
        template.Add("$MethodName$", ConstructorName)
        template.Add("$Visibility$", method.Visibility)
        template.Add("$ParamList$", fillParamList(method.InputParemeters))
        If body Is Nothing Then
            template.Add("$ConstructorBody$", String.Empty)
        Else
            template.Add("$ConstructorBody$", body)
        End If
        Return template.ToString()
    End Function

    ''' <summary>
    ''' Emits, in order: the load constructor taking objID, the request constructor taking req with
    ''' the attribute initializers, and then either one constructor per distinct parameter list
    ''' among the model constructors or a parameterless default. Each model or default constructor
    ''' delegates through makeConstructorBody, and its operation is also passed to fillMethod
    ''' afterwards.
    ''' </summary>
    Protected Overrides Function fillConstructors(ByVal ifc As javaClass) As String
        Dim result As String = String.Empty
        Dim Includes As String = String.Empty
        Dim body As String = String.Empty
        Dim tmpMethods As New javaModelCollection(Of javaOperation)
        Dim isInherited As Boolean
        Dim constructorsStartinFromBase As javaModelCollection(Of javaOperation)
        Dim j, i As Integer

        Dim loadConstructor As javaOperation = createJavaLoadInstanceConstructor(ifc)
        ' body is reused later for model constructors and overwritten there, so this text only
        ' reaches the load constructor.
        body += "        super(objID);"
        result += fillJavaConstructor(loadConstructor, ifc, body)

        Dim constr As javaOperation = createJavaDummyConstructor(ifc)
        Includes += "        super(req);"

        ' Each initializer collected by fillFields goes on its own line with a ";" after it,
        ' following super(req) so the attribute value objects exist before set is called.
        For i = 0 To initializationInConstructor.Count - 1
            Includes &= vbNewLine & "        " + initializationInConstructor.Item(i) + ";"
        Next
        result += fillJavaConstructor(constr, ifc, Includes)
        constructorsStartinFromBase = filterConstructors(ifc.getAllOperations())

        ' Operations are checked in getAllOperations order, and a parameter list already emitted
        ' is skipped. For example, if two operations both take (Integer), only the first one
        ' produces a constructor.
        If constructorsStartinFromBase.Count > 0 Then
            For i = 0 To constructorsStartinFromBase.Count - 1
                isInherited = False
                For j = 0 To tmpMethods.Count - 1
                    If MyBase.match(constructorsStartinFromBase.Item(i).InputParemeters, tmpMethods.Item(j).InputParemeters) Then
                        isInherited = True
                        Exit For
                    End If
                Next
                If Not isInherited Then
                    body = makeConstructorBody(ifc, constructorsStartinFromBase.Item(i).InputParemeters)
                    result += fillJavaConstructor(constructorsStartinFromBase.Item(i), ifc, body)
                    tmpMethods.Add(constructorsStartinFromBase.Item(i))
                End If
            Next
            For j = 0 To tmpMethods.Count - 1
                result += fillMethod(tmpMethods.Item(j), False, Nothing, Nothing)
            Next
        Else
            ' Reached only when no model constructor exists. The default is generated unless an
            ' ancestor class reports constructors; otherwise a warning is logged and no public
            ' constructor is emitted.
            If shouldGenerateDefaultConstructor(ifc) Then
                Dim defaultConstructor As javaOperation = createDefaultConstructor(ifc)
                Dim infoList As New javaModelCollection(Of javaParameter)
                body = makeConstructorBody(ifc, infoList)
                result += fillJavaConstructor(defaultConstructor, ifc, body)
                tmpMethods.Add(defaultConstructor)
            Else
                Logger.Warnings().Add("Default constructor is not defined for class " & ifc.getUMLFullyQualifiedName())
            End If
        End If
        AddToImportList(SOLoistClassesTable.SOLOIST_ATTRIBUTE_VALUE_CLASS_PATH)
        Return result
    End Function ' fillConstructors

    ''' <summary>
    ''' Recursion walks up BaseClass: it returns False at the first class with constructors and True
    ''' at a class with no base.
    ''' </summary>
    Protected Function shouldGenerateDefaultConstructor(ByVal cls As javaClass) As Boolean
        If filterConstructors(cls.getAllOperations()).Count > 0 Then Return False
        Dim basecls As javaClass = cls.BaseClass
        If basecls Is Nothing Then Return True
        Return shouldGenerateDefaultConstructor(basecls)
    End Function

    ''' <summary>
    ''' Java needs this(...) as the first statement. The constructor delegates to the request
    ''' constructor, which runs super(req) and the attribute initializers, then calls the generated
    ''' constructor method with the caller's arguments, and finally calls completeRequest.
    ''' </summary>
    Protected Function makeConstructorBody(ByVal clazz As javaClass, ByVal argList As javaModelCollection(Of javaParameter)) As String
        Dim body As String = String.Empty
        body &= "        this(new SOLoistCreateInstanceRequest(CLASSIFIER));" & vbCrLf
        body &= "        constructor(" & fillActualArgumentList(argList) & ");" & vbCrLf
        body &= "        completeRequest();"
        Return body
    End Function

    Protected Function getInheritedConstructors(ByVal clazz As javaClass) As javaModelCollection(Of javaOperation)
        Return clazz.getAllOperations
    End Function

    ''' <summary>
    ''' Protected constructor with a single req parameter, the target of every this(...) written by
    ''' makeConstructorBody.
    ''' </summary>
    Protected Function createJavaDummyConstructor(ByVal ifc As JavaInterface) As javaOperation
        Dim proxy As javaOperation = createOperationObject(ifc, ifc.name, PluginConstants.VISIBILITY_PROTECTED)
        proxy.InputParemeters = New javaModelCollection(Of javaParameter)
        Dim param As New javaParameter
        param.name = "req"
        param.Owner = proxy
        param.Type = SOLoistClassesTable.SOLOIST_CREATE_INSTANCE_REQUEST_CLASS_NAME
        AddToImportList(SOLoistClassesTable.SOLOIST_CREATE_INSTANCE_REQUEST_CLASS_PATH)
        proxy.InputParemeters.Add(param)
        Return proxy
    End Function

    ''' <summary>
    ''' Protected constructor taking objID, which only forwards to super.
    ''' </summary>
    Protected Function createJavaLoadInstanceConstructor(ByVal ifc As JavaInterface) As javaOperation
        Dim proxy As javaOperation = createOperationObject(ifc, ifc.name, PluginConstants.VISIBILITY_PROTECTED)
        proxy.InputParemeters = New javaModelCollection(Of javaParameter)
        Dim param As New javaParameter
        param.name = "objID"
        param.Owner = proxy
        param.Type = SOLoistClassesTable.IOBJECT_ID_CLASS_NAME
        AddToImportList(SOLoistClassesTable.IOBJECT_ID_CLASS_PATH)
        proxy.InputParemeters.Add(param)
        Return proxy
    End Function

    ''' <summary>
    ''' Named PluginConstants.CONSTRUCTOR_NAME so fillMethod and isConstructor treat it like a
    ''' modeled constructor; it is public and takes no parameters.
    ''' </summary>
    Protected Function createDefaultConstructor(ByVal ifc As JavaInterface) As javaOperation
        Dim proxy As javaOperation = createOperationObject(ifc, PluginConstants.CONSTRUCTOR_NAME, PluginConstants.VISIBILITY_PUBLIC)
        proxy.InputParemeters = New javaModelCollection(Of javaParameter)
        Return proxy
    End Function

    Protected Function createOperationObject(ByVal ifc As JavaInterface, ByVal name As String, ByVal visibility As String) As javaOperation
        Dim proxy As New javaOperation
        proxy.name = name
        proxy.Owner = ifc
        ' A fresh Guid per call gives every synthesized operation a distinct identity.
        proxy.guid = System.Guid.NewGuid
        proxy.Visibility = visibility
        Return proxy
    End Function

    ''' <summary>
    ''' Each modeled destructor becomes a destroy method whose body forwards its parameter types and
    ''' values to hDestroy. A second pass hands each operation to fillMethod, after all destroy
    ''' methods have been emitted.
    ''' </summary>
    Protected Overrides Function fillDestructors(ByVal ifc As javaClass) As String
        Dim body As String
        Dim i As Integer
        Dim result As String = String.Empty
        Dim destructors As javaModelCollection(Of javaOperation) = filterDestructors(ifc)
        For i = 0 To destructors.Count - 1
            body = String.Empty
            body += "hDestroy(" & makeDestroyArgumentList(destructors.Item(i).InputParemeters) & ");"
            result &= fillDestructor(destructors.Item(i), body) & vbCrLf
        Next
        For i = 0 To destructors.Count - 1
            result &= fillMethod(destructors.Item(i), False, Nothing, Nothing)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Parameters (String reason, Integer code) yield "new Class&lt;?&gt;[]
    ''' {String.class,Integer.class}, reason,code". With no parameters the whole argument list is
    ''' just "null".
    ''' </summary>
    Protected Function makeDestroyArgumentList(ByVal inputParams As javaModelCollection(Of javaParameter)) As String
        Dim i As Integer
        Dim valuesString As String = String.Empty
        Dim param As String = String.Empty
        If inputParams.Count = 0 Then Return "null"
        For i = 0 To inputParams.Count - 1
            Dim parameter As javaParameter = inputParams.Item(i)
            If Not valuesString.Equals(String.Empty) Then
                valuesString &= ","
            End If
            valuesString &= parameter.Type & ".class"
            If Not param.Equals(String.Empty) Then
                param &= ","
            End If
            param &= parameter.name
        Next
        Return "new Class<?>[] {" & valuesString & "}, " & param
    End Function

    ''' <summary>
    ''' A non-empty throws list from fillThrowsList gets ",ActionExecutionFailedException" appended,
    ''' and an empty one becomes " throws ActionExecutionFailedException". The emitted method is
    ''' always void and named destroy.
    ''' </summary>
    Protected Overrides Function fillDestructor(ByVal oper As javaOperation, ByVal body As String) As String
        AddToImportList(SOLoistClassesTable.ACTION_EXECUTION_FAILED_EXCEPTION_CLASS_PATH)
        Dim template As CodeTemplate = New CodeTemplate("jDestructor")

        template.Add("$MethodDoc$", String.Empty)
        template.Add("$Visibility$", oper.Visibility)
        template.Add("$ReturnType$", "void")
        template.Add("$MethodName$", "destroy")
        Dim throwsList As String = fillThrowsList(oper.ThrowsStatement)

        If Not throwsList.Equals(String.Empty) Then
            throwsList &= ","
        Else
            throwsList = " throws "
        End If
        throwsList &= "ActionExecutionFailedException"

        template.Add("$ParamList$", fillParamList(oper.InputParemeters))
        template.Add("$Throws$", throwsList)
        template.Add("$DestructorBody$", body)
        Return template.ToString
    End Function ' fillDestructor

    ''' <summary>
    ''' Lowercased before comparing, like isConstructor.
    ''' </summary>
    Protected Overrides Function isDestructor(ByRef method As javaOperation) As Boolean
        Return PluginConstants.DESTRUCTOR_NAME.Equals(method.name.ToLower())
    End Function

    ''' <summary>
    ''' Builds a bare javaClass carrying only a name and a path.
    ''' </summary>
    Protected Function createClassifier(ByVal name As String, ByVal path As String) As JavaClassifier
        Dim newClassifier As JavaClassifier = New javaClass
        newClassifier.name = name
        newClassifier.Path = path
        Return newClassifier
    End Function

    ''' <summary>
    ''' Model type names such as Integer, Real or Currency are never replaced by mapped Java types
    ''' in the base generator.
    ''' </summary>
    Protected Overrides Function shouldMapTypeToJavaType(ByVal paramType As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds a complete enumeration file from jSOLoistEnumeration. Hand-kept FileBegin, Additional
    ''' and FileEnd sections are fetched from _extractor by the enumeration's GUID, so they survive
    ''' regeneration.
    ''' </summary>
    Protected Overrides Function fillEnumeration(ByVal eenum As javaEnumeration) As String
        Dim javaDoc, enumName, enumLiteralDeclarations, enumLiteralDefinitions, additional, preservedFileEnd, preservedFileBegin As String
        Dim guidText, [imports], packageDeclaraion As String
        Dim codeTemplate2 As CodeTemplate
        Dim timeStamp As String = getTimeStamp()
        ' All imports must be registered before GetImportsFromList runs below; anything added
        ' after that call would not appear in the file.
        AddToImportList(PluginConstants.JAVA_MAP)
        AddToImportList("java.util.HashMap")
        AddToImportList(SOLoistClassesTable.SOLOIST_ENUMERATION_INSTANCE_CLASS_PATH)
        Dim template As New CodeTemplate("jSOLoistEnumeration")
        template.Add("$TimeStamp$", timeStamp)
        guidText = eenum.guid.ToString
        packageDeclaraion = "package " & eenum.getJavaPackageName() & ";" & vbNewLine

        template.Add("$PackageDeclaration$", packageDeclaraion)
        preservedFileBegin = _extractor.getSectionByID(guidText, javaMarkers.FileBegin)
        template.Add("$PreservedFileBegin$", preservedFileBegin)


        javaDoc = GetClassJavaDoc(eenum.Documentation, "")
        template.Add("$EnumDoc$", javaDoc)
        enumName = eenum.name
        template.Add("$EnumName$", enumName)

        enumLiteralDeclarations = fillEnumerationLiteralDeclarations(eenum)
        template.Add("$EnumLiteralDeclarations$", enumLiteralDeclarations)

        enumLiteralDefinitions = fillEnumerationLiteralDefinitions(eenum)
        template.Add("$EnumLiteralDefinitions$", enumLiteralDefinitions)


        ' Reuses the class helper, so enumerations get the same FQ_TYPE_NAME constant, with
        ' javadoc saying "enumeration".
        template.Add("$FQTypeNameConstant$", GetFQTypeName(eenum.getUMLFullyQualifiedName(), "enumeration"))
        additional = _extractor.getSectionByID(guidText, javaMarkers.Additional)
        template.Add("$Additional$", additional)

        preservedFileEnd = _extractor.getSectionByID(guidText, javaMarkers.FileEnd)
        template.Add("$PreservedFileEnd$", preservedFileEnd)

        codeTemplate2 = New CodeTemplate("jStandardIncludes")
        ' Collected last so that imports registered by earlier steps, including GetFQTypeName, are
        ' included.
        [imports] = GetImportsFromList()
        codeTemplate2.Add("$MoreImports$", [imports])
        template.Add("$StandardIncludes$", codeTemplate2.ToString())

        Return template.ToString()
    End Function

    ''' <summary>
    ''' Declares one public final static field per literal, typed as the enumeration itself, without
    ''' an initializer here.
    ''' </summary>
    Private Function fillEnumerationLiteralDeclarations(ByVal eenum As javaEnumeration) As String
        Dim i As Integer
        Dim result As String = String.Empty
        Dim enumLit As javaEnumerationLiteral
        For i = 0 To eenum.literals.Count - 1
            enumLit = eenum.literals.Item(i)
            result = result & "    public final static " & eenum.name & " " & enumLit.name & ";" & vbCrLf
        Next
        Return result
    End Function

    ''' <summary>
    ''' Each literal is assigned a new instance built from its UML fully qualified name. For
    ''' enumeration Color with literal RED, the result is RED = new Color("&lt;Color's UML
    ''' name&gt;&lt;separator&gt;RED").
    ''' </summary>
    Private Function fillEnumerationLiteralDefinitions(ByVal eenum As javaEnumeration) As String
        Dim i As Integer
        Dim result As String = String.Empty
        Dim enumLit As javaEnumerationLiteral
        For i = 0 To eenum.literals.Count - 1
            enumLit = eenum.literals.Item(i)
            result = result & "        " & enumLit.name & " = new " & eenum.name & "(""" & eenum.getUMLFullyQualifiedName() & PluginConstants.UML_NAME_SEPARATOR & enumLit.name & """);" & vbCrLf
        Next
        Return result
    End Function

End Class
