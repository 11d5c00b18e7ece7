''' <summary>
''' Builds a Java initializer class that recreates a package tree of model objects and their links,
''' then writes it to a .java file. generateObjectStructureInitializer walks the package
''' recursively, appending Java statements to init_body, then adds init and main operations to a new
''' class model along with their bodies. generateClass renders that class, and fillMethodS pairs
''' each operation with the bodies entry at the same index, so operations and bodies must be added
''' in the same order. The indentation counters are mutable state shared across the recursion.
''' </summary>
Public Class ObjectsCodeGenerator
    Inherits CodeGenerator

    Dim package As JavaPackage

    ''' <summary>
    ''' Folder prefix for generated files, set from the package before any class is written;
    ''' generateClass appends the class name to it directly, so it must end with its own separator.
    ''' </summary>
    Protected codeGenerationPath As String

    ''' <summary>
    ''' Collects every statement of the generated init method; nothing here clears it, so each call
    ''' on the same instance appends to earlier output.
    ''' </summary>
    Public init_body As String = ""
    Public main_body As String = ""
    ''' <summary>
    ''' generateObjectStructureInitializer adds init_body and then main_body, in the same order as
    ''' the init and main operations, and fillMethodS looks bodies up by operation index.
    ''' </summary>
    Public bodies As List(Of String) = New List(Of String)

    Public INDENT As String = "   "


    ''' <summary>
    ''' Package nesting depth; generateObjectsInPackage raises it on entry, and the caller lowers it
    ''' after each subpackage returns.
    ''' </summary>
    Public IDENT_COUNTER_PCK As Integer = 1
    Public IDENT_COUNTER_OBJ As Integer = 1

    Public Sub New(ByVal d As javaDomain)
        MyBase.New(d)
        package = d
    End Sub

    ''' <summary>
    ''' The loop bound is inclusive, so this returns IDENT_COUNTER_PCK + 1 copies of INDENT; for
    ''' example, a counter of 2 gives three copies, nine spaces.
    ''' </summary>
    Protected Function getIndentationPck() As String
        Dim ret As String = String.Empty
        Dim i As Integer
        For i = 0 To IDENT_COUNTER_PCK
            ret = ret & INDENT
        Next
        Return ret
    End Function

    Protected Function getIndentationObj() As String
        Dim ret As String = String.Empty
        Dim i As Integer
        For i = 0 To IDENT_COUNTER_OBJ
            ret = ret & INDENT
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Emits a package header comment, the package's object declarations, the subpackages
    ''' recursively, and then the package's links. Links come last so that every object they name,
    ''' in this package or its subpackages, is already declared in init_body.
    ''' </summary>
    Public Sub generateObjectsInPackage(ByVal pack As JavaPackage)
        IDENT_COUNTER_PCK = IDENT_COUNTER_PCK + 1

        init_body = init_body & vbCrLf & vbCrLf & getIndentationPck() & "// Package: " & pack.getUMLFullyQualifiedName & vbCrLf
        init_body = init_body & getIndentationPck() & vbCrLf
        Dim i As Integer
        Dim obj As JavaObject
        For i = 0 To pack.Objects.Count - 1
            obj = pack.Objects(i)
            generateObject(obj, getIndentationPck)
        Next

        Dim subPack As JavaPackage
        For i = 0 To pack.Subpackages.Count - 1
            subPack = pack.Subpackages(i)
            generateObjectsInPackage(subPack)
            ' Undoes the increment made inside the recursive call, so each sibling subpackage
            ' starts at the same depth.
            IDENT_COUNTER_PCK = IDENT_COUNTER_PCK - 1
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
    ''' Declares a variable named Owner_name and adds one setter call per attribute link. For
    ''' example, object btn of class Button owned by P gives Button P_btn = new Button(); and a
    ''' non-enumeration attribute width of type Integer with value 5 gives P_btn.width.set(new
    ''' Integer(5));
    ''' </summary>
    Public Sub generateObject(ByVal obj As JavaObject, ByVal ident As String)
        '  obj uniquejavaobjtype uniqueobjectname = uniquejavaobjtype()
        init_body = init_body & "  " & ident & obj._myClass.name & " " & getObjectNamePrefix(obj) & "_" & obj.name & " = new " & obj._myClass.name & "();" & vbCrLf
        Dim i As Integer
        For i = 0 To obj.AttributeLinks.Count - 1
            If Not obj.AttributeLinks(i).isEnumeration Then
                Dim att As JavaObjectAttribute = obj.AttributeLinks(i)
                init_body = init_body & "  " & ident & getObjectNamePrefix(obj) & "_" & obj.name & "." & att.name & ".set(new " & att.Type & "(" & att.Value & "));" & vbCrLf
            Else
                Dim att2 As JavaObjectAttribute = obj.AttributeLinks(i)
                ' An enumeration value is referenced as Type.Value rather than constructed, and
                ' the enumeration is imported so that the reference resolves.
                init_body = init_body & "  " & ident & getObjectNamePrefix(obj) & "_" & obj.name & "." & att2.name & ".set(" & att2.Type & "." & att2.Value & ");" & vbCrLf
                AddToImportList(att2.enumeration)
            End If
        Next

        AddToImportList(obj._myClass)
    End Sub

    ''' <summary>
    ''' Joins two declared objects through their association ends, for example
    ''' Action.createLink(P_a.end1, P_b.end2); both variables must already appear earlier in
    ''' init_body.
    ''' </summary>
    Protected Sub generateLink(ByVal lnk As JavaLink, ByVal ident As String)
        init_body = init_body & "  " & ident & "Action.createLink(" & getObjectNamePrefix(lnk.Object1) & "_" & lnk.Object1.name & "." & lnk.AssocEnd1.name & ", " & getObjectNamePrefix(lnk.Object2) & "_" & lnk.Object2.name & "." & lnk.AssocEnd2.name & ");" & vbCrLf
    End Sub

    Public Sub generateObjectStructureInitializer(ByVal p As JavaPackage)

        ' An empty generation path stops the run: the transformer's shared instance is deleted and
        ' a fatal exception is raised before any output is produced.
        If String.Empty.Equals(p.getCodeGenerationPath) Then
            ObjectsTransformerVisitor.DeleteInstance()
            Throw New FatalException("ERROR: Code generation path for the package must be specified!")
        End If
        codeGenerationPath = p.getCodeGenerationPath
        generateObjectsInPackage(p)
        ' init_body goes in first because the init operation is the first one added to Operations.
        bodies.Add(init_body)

        ' adding the initalizer class to the model
        Dim initalizerClass As New javaClass
        initalizerClass.name = p.name + "Initializer"
        Dim initializerMethod As javaOperation
        Dim mainMethod As javaOperation
        Dim param As javaParameter
        initalizerClass.Path = "myPackage\"
        initalizerClass.Owner = New JavaPackage
        initializerMethod = New javaOperation
        Dim exc As New javaClass
        exc.name = "ActionExecutionFailedException"
        exc.Path = "rs\prinevik\"
        initializerMethod.Visibility = PluginConstants.VISIBILITY_PUBLIC
        initializerMethod.name = "init"
        initializerMethod.guid = New System.Guid
        initializerMethod.HasBody = True
        initializerMethod.ThrowsStatement.Add(exc)
        initalizerClass.Operations.Add(initializerMethod)

        mainMethod = New javaOperation
        mainMethod.Visibility = PluginConstants.VISIBILITY_PUBLIC
        mainMethod.IsStatic = True
        mainMethod.guid = New System.Guid("00000000-0000-0000-0000-000000000001")
        mainMethod.name = "main"
        mainMethod.HasBody = True
        main_body = "      new " & initalizerClass.name & "().init();"
        bodies.Add(main_body)
        param = New javaParameter
        param.name = "args"
        param.Type = "String..."
        mainMethod.InputParemeters.Add(param)
        initalizerClass.Operations.Add(mainMethod)

        generateClass(initalizerClass)
    End Sub

    ''' <summary>
    ''' Writes klasa to codeGenerationPath + name + .java. _extractor is created for that path
    ''' before fillClass, because fillMethod reads preserved body and throws sections through it;
    ''' logUnused runs only after all of those lookups are done.
    ''' </summary>
    Public Overrides Sub generateClass(ByVal klasa As javaClass)

        Dim path As String = codeGenerationPath + klasa.name + ".java"

        _extractor = New Extractor(path)
        Dim classString As String = fillClass(klasa)
        ' wrinting out unused preserved sections
        _extractor.logUnused()
        Dim file As SPFileWriter

        ' creating the file
        file = New SPFileWriter(path, System.IO.FileMode.Create)
        file.WriteLine(classString)
        file.Close()
    End Sub

    ''' <summary>
    ''' Renders every operation except constructors and destructors. An operation with a body takes
    ''' the bodies entry at its own index, so a body operation at index n needs bodies to hold at
    ''' least n + 1 entries.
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
                    methodFromOperation = fillMethod(operation, False, bodies(counter), Nothing)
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
    ''' Picks the template: jOperation for abstract methods, with no body fields; jMethodWithBody
    ''' when a body is given; jMethod otherwise. This version always sets the return statement to
    ''' empty.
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

        ' Static wins over abstract. The flag is cleared on the model object itself, so the scope
        ' choice below and any later use of method see it as non-abstract.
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
                methodFromTemplate.add("$ReturnStatement$", String.Empty)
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

    ''' <summary>
    ''' The owner's name prefixes each variable, so objects that share a name but belong to
    ''' differently named owners get distinct Java variables.
    ''' </summary>
    Public Function getObjectNamePrefix(ByVal obj As JavaObject) As String
        Return obj.Owner.name
    End Function

End Class
