' Turns a model of packages, classes, interfaces and enumerations into Java source files by
' filling named code templates and writing one file per classifier. generatePackage walks the
' package tree, and each generate routine first sets the per-file state: the current package name,
' a cleared import list and a new extractor for the target path. It then calls the matching fill
' routine. The field, parameter, return-type, throws and association helpers both return text and
' record imports as a side effect, so the import block is rendered only after all of them have
' run. Overridable hooks such as isConstructor, isDestructor, shouldMapTypeToJavaType and
' fillDestructor return neutral defaults that subclasses can replace.
Imports StarUML
Public Class CodeGenerator

    ''' <summary>
    ''' Model root, read only for the default generation path and the collection class names used
    ''' for association ends.
    ''' </summary>
    Private _javaDomain As javaDomain
    ''' <summary>
    ''' Imports collected for the file being generated, keyed by fully qualified name with the same
    ''' text as the value. Because the list is sorted by key, the rendered import lines come out in
    ''' name order, and each name appears once.
    ''' </summary>
    Private packagesToBeImported As New SortedList()
    ''' <summary>
    ''' Package of the classifier currently being written. AddToImportList compares against it to
    ''' skip imports of types from the same package, so it must be set before any fill routine runs.
    ''' </summary>
    Private thisPackageName As String

    Sub New(ByVal s As javaDomain)
        Me._javaDomain = s
    End Sub

    ''' <summary>
    ''' Generates the classes, then the interfaces, then the enumerations of this package, and then
    ''' recurses into each subpackage, so the whole tree is walked depth first.
    ''' </summary>
    Public Sub generatePackage(ByVal pack As JavaPackage)
        Dim i As Integer
        For i = 0 To pack.Classes.Count - 1
            Dim cls As javaClass = pack.Classes(i)
            generateClass(cls)
        Next

        For i = 0 To pack.Interfaces.Count - 1
            Dim ifc As JavaInterface = pack.Interfaces(i)
            generateInterface(ifc)
        Next

        For i = 0 To pack.Enumerations.Count - 1
            Dim eenum As javaEnumeration = pack.Enumerations(i)
            generateEnumeration(eenum)
        Next

        For i = 0 To pack.Subpackages.Count - 1
            Dim subpack As JavaPackage = pack.Subpackages(i)
            generatePackage(subpack)
        Next
    End Sub

    ''' <summary>
    ''' The steps must run in this order: the package name, the cleared import list and the fresh
    ''' extractor are shared fields that fillClass reads. If they were set afterwards, imports or
    ''' preserved sections from the previous file would leak into this one.
    ''' </summary>
    Public Overridable Sub generateClass(ByVal klasa As javaClass)
        Dim Path As String = Me.getFullFilePath(klasa)
        thisPackageName = klasa.getJavaPackageName()
        packagesToBeImported.Clear()
        _extractor = New Extractor(Path)

        Dim s As String = fillClass(klasa)
        ' Runs after fillClass, so every section the fill routines asked the extractor for has
        ' already been requested when it logs the ones that went unused.
        _extractor.logUnused()

        ' FileMode.Create truncates an existing file or creates a new one, so the generated text
        ' fully replaces the previous contents of the path.
        Dim fileWriter As New SPFileWriter(Path, System.IO.FileMode.Create)
        fileWriter.WriteLine(s)
        fileWriter.Close()
    End Sub

    ''' <summary>
    ''' Follows the same per-file sequence as generateClass: set the package name, clear imports,
    ''' create the extractor, fill, log unused sections, then overwrite the file.
    ''' </summary>
    Public Sub generateInterface(ByVal ifc As JavaInterface)
        Dim Path As String = Me.getFullFilePath(ifc)
        thisPackageName = ifc.getJavaPackageName()
        packagesToBeImported.Clear()
        _extractor = New Extractor(Path)

        Dim s As String = fillInterface(ifc)
        _extractor.logUnused()

        Dim fileWriter As New SPFileWriter(Path, System.IO.FileMode.Create)
        fileWriter.WriteLine(s)
        fileWriter.Close()
    End Sub

    ''' <summary>
    ''' Follows the same per-file sequence as generateClass, but fills the enumeration template.
    ''' </summary>
    Public Sub generateEnumeration(ByVal eenum As javaEnumeration)
        Dim Path As String = Me.getFullFilePath(eenum)
        thisPackageName = eenum.getJavaPackageName()
        packagesToBeImported.Clear()
        _extractor = New Extractor(Path)

        Dim s As String = fillEnumeration(eenum)
        _extractor.logUnused()

        Dim fileWriter As New SPFileWriter(Path, System.IO.FileMode.Create)
        fileWriter.WriteLine(s)
        fileWriter.Close()

    End Sub
    ''' <summary>
    ''' The classifier's own generation path wins. The domain path is used only when the classifier
    ''' path is empty, and if both are missing a FatalException stops generation for this
    ''' classifier.
    ''' </summary>
    Private Function getFullFilePath(ByRef classifier As JavaClassifier) As String
        'zwraca sciezke do pliku JAVY, ktory ma byc wygenerowany dla danego klasyfikatora
        '(pelna sciezka od katalogu projektu)
        Dim Path As String = classifier.getCodeGenerationPath()
        If Path.Equals(String.Empty) Then
            If (Not (Me._javaDomain.CodeGenerationPath Is Nothing)) Then
                Path = Me._javaDomain.CodeGenerationPath
            Else
                Throw New FatalException("Couldn't generate code for the classifier: " & _
                                         classifier.getUMLFullyQualifiedName & "." & vbNewLine & _
                                         "Its destination path is undefined!")
            End If
        End If
        ' Appends the classifier's fully qualified relative path to the chosen base directory to
        ' form the full output file path.
        Path = System.IO.Path.Combine(Path, classifier.FullyQualifiedPath)
        Return Path
    End Function
    ''' <summary>
    ''' Returns the extends part but with trailing space.
    ''' </summary>
    ''' <param name="cls">the class that should be processed.</param>
    ''' <returns>String with extends</returns>
    Protected Overridable Function getClassExtendsSection(ByRef cls As javaClass) As String
        ' The returned text begins with a space so that it can sit directly after the class name
        ' in the template. Example: a class with no base class and stereotype "Exception" gives "
        ' extends Exception".
        Dim s As String = String.Empty
        ' A modelled base class takes precedence over any stereotype. The stereotype is compared
        ' in lower case, so "Runtime_Exception" also yields RuntimeException.
        If cls.BaseClass Is Nothing Then
            If cls.Stereotype Is Nothing _
            Or cls.Stereotype = String.Empty Then
                ' if no stereotype or empty stereotype, no extends part
                s = String.Empty
            ElseIf cls.Stereotype.ToLower() = "runtime_exception" Then
                ' if exception add RuntimeException to extends part
                s = " extends RuntimeException"
            ElseIf cls.Stereotype.ToLower() = "exception" Then
                ' add Exception to extends part
                s = " extends Exception"
            Else
                ' any other stereotype, so no extends part
                s = String.Empty
            End If
        Else
            ' The base class is imported through the classifier overload, so no import is added
            ' when it lives in the same package.
            s = " extends " & cls.BaseClass.name
            Me.AddToImportList(cls.BaseClass)
        End If
        Return s
    End Function
    ''' <summary>
    ''' Zwraca kod klasy.
    ''' </summary>
    ''' <param name="klasa">Klasa ktora ma byc wygenerowana</param>
    ''' <returns>String</returns>
    Protected Overridable Function fillClass(ByVal klasa As javaClass) As String
        ' Every placeholder is filled from the model or from a preserved section looked up by the
        ' class guid and a marker. The standard includes are filled last, because fields, methods,
        ' throws lists and association ends all add imports while they are being filled.
        Dim TimeStamp As String = getTimeStamp()
        Dim fields As String = String.Empty
        Dim head As String = String.Empty

        Dim template As CodeTemplate
        'sekcja standardowych wcisniec importow
        Dim [imports] As String

        template = New CodeTemplate("jClass")

        template.add("$TimeStamp$", TimeStamp)

        Dim klasaId As String = klasa.guid.ToString()

        Dim abstractPart As String
        ' The modifier strings carry a leading space and are empty when the flag is off, so the
        ' template needs no extra spacing logic.
        If klasa.isAbstract Then
            abstractPart = " abstract"
        Else
            abstractPart = ""
        End If
        template.add("$Abstract$", abstractPart)

        Dim finalPart As String
        If klasa.isFinal Then
            finalPart = " final"
        Else
            finalPart = ""
        End If
        template.add("$Final$", finalPart)

        Dim klasaName As String = klasa.name
        template.add("$ClassName$", klasaName)

        Dim extends As String = getClassExtendsSection(klasa)
        template.add("$Extends$", extends)

        Dim [implements] As String = ""
        ' Builds a comma-separated list with the keyword only before the first name. Example:
        ' interfaces A and B give " implements A, B". Each interface is imported unless it is in
        ' the same package.
        If klasa.Interfaces.Count > 0 Then
            Dim i As Integer
            For i = 0 To klasa.Interfaces.Count - 1
                If i = 0 Then [implements] = " implements "
                [implements] = [implements] & klasa.Interfaces(i).name
                If i < klasa.Interfaces.Count - 1 Then [implements] = [implements] & ", "
                Me.AddToImportList(klasa.Interfaces(i))
            Next
        End If
        template.add("$Implements$", [implements])

        'extracting <package> statement
        Dim pack As String = "package " & klasa.getJavaPackageName() & ";" & vbNewLine
        template.add("$PackageDeclaration$", pack)

        'extracting everything befor class declaration
        head = _extractor.getSectionByID(klasaId, javaMarkers.ClassBegin)
        template.add("$PreservedClassBegin$", head)

        'extracting the class Javadoc (typowy kod generowany)
        Dim doc As String = GetClassJavaDoc(klasa.Documentation, "")
        template.add("$ClassDoc$", doc)

        ' Fields, constructors, methods, destructors and association ends are all filled before
        ' the imports are rendered, since filling them is what registers most imports.
        fields = Me.fillFields(klasa)
        template.add("$Fields$", fields)

        'Zamience ponizszej metody wypelniajacej Methods i Constructors,zuzyto tu skladowa Procedures
        Dim constructors As String = Me.fillConstructors(klasa)
        template.add("$Constructors$", constructors)

        Dim methods As String = Me.fillMethodS(klasa)
        template.add("$Methods$", methods)

        Dim decontructors As String = Me.fillDestructors(klasa)
        template.add("$Destructors$", decontructors)

        Dim tail As String = _extractor.getSectionByID(klasaId, javaMarkers.ClassEnd)
        template.add("$PreservedClassEnd$", tail)

        Dim fileTrailer As String = _extractor.getSectionByID(klasaId, javaMarkers.FileEnd)
        template.add("$PreservedFileEnd$", fileTrailer)

        'Ponizej deklaracje zwiazane z asocjacjami;
        Dim assocs As String = Me.fillAssocEnds(klasa)
        template.add("$AssociationReferences$", assocs)

        'koniec deklaracji asocjacji

        Dim std As CodeTemplate
        std = New CodeTemplate("jStandardIncludes")
        ' Imports returned by the extractor go through the string overload, so they are kept even
        ' when they name the class's own package, and duplicates of model-derived imports are
        ' dropped by the list.
        Dim imp As List(Of String) = _extractor.extractImports()
        Dim idx As Integer
        For idx = 0 To imp.Count - 1
            Me.AddToImportList(imp.Item(idx))
        Next
        ' Must stay after every fill call in this function; any import added later would be
        ' missing from the generated file.
        [imports] = GetImportsFromList()


        std.add("$MoreImports$", [imports])
        template.add("$StandardIncludes$", std.ToString)

        Return template.ToString()
    End Function


    Protected Sub updateImportList(ByRef importList As List(Of String))

    End Sub
#Region "---- New Refactored Import Adding Functions -----"
    ''' <summary>
    ''' Joins the collected names as "import name;" lines separated by newlines, with no trailing
    ''' newline. An empty list gives an empty string.
    ''' </summary>
    Protected Function GetImportsFromList() As String
        Dim imp As String = ""
        Dim first As Boolean = True
        Dim [imports] As String

        ' Values are enumerated in sorted key order. Example: java.util.Set added before a.b.C
        ' still renders a.b.C first.
        For Each [imports] In Me.packagesToBeImported.Values
            If first Then
                first = False
            Else
                imp = imp & vbNewLine
            End If
            imp = imp & "import " & [imports] & ";"
        Next
        Return imp
    End Function
    ''' <summary>
    ''' Imports a model classifier only when its Java package differs from the package of the file
    ''' being generated.
    ''' </summary>
    Protected Sub AddToImportList(ByRef clz As JavaClassifier)
        Dim clzFQName As String = clz.getJavaFullyQualifiedName()
        Dim clzPkgName As String = clz.getJavaPackageName()
        'if not declared in the same package...
        If clzPkgName <> Me.thisPackageName Then
            AddToImportList(clzFQName)
        End If
    End Sub
    ''' <summary>
    ''' No package check happens here; the name is added only if it is not already a key, so
    ''' repeated calls are harmless.
    ''' </summary>
    Protected Sub AddToImportList(ByVal clzFQName As String)
        If Not Me.packagesToBeImported.Contains(clzFQName) Then
            Me.packagesToBeImported.Add(clzFQName, clzFQName)
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Multiplicity "1" or "0..1" gives a single reference. Any other value, including "*", "1..*"
    ''' or an empty string, gives a collection. For collections, Unique selects a Set interface and
    ''' otherwise a List, and Ordered picks which concrete class the domain supplies.
    ''' </summary>
    Protected Overridable Function fillAssocEnd(ByVal aend As javaAssocEnd) As String
        Dim assocTmplt As CodeTemplate
        Dim collIface As String
        Dim collClass As String
        'Ponizej Szablon dla asocjacji 1 do 1
        Select Case aend.Multiplicity
            ' The match is on exact strings, so a value written as "1..1" falls to the collection
            ' case.
            Case "1", "0..1"
                assocTmplt = New CodeTemplate("jAssociationReference")
            Case Else
                'Szablon dla asocjacji 1 do wielu
                assocTmplt = New CodeTemplate("jAssociationCollection")
                ' find out property of association:
                collIface = ""
                collClass = ""
                ' Example: Unique and not Ordered gives interface Set with the domain's
                ' UnorderedSet class, and imports both the Set interface and java.util plus the
                ' unordered set name.
                If aend.Unique Then
                    collIface = "Set"
                    AddToImportList(PluginConstants.JAVA_SET)
                    If aend.Ordered Then
                        collClass = Me._javaDomain.OrderedSet
                        AddToImportList("java.util." & TaggedValueFetcher.OrderedSet)
                    Else
                        collClass = Me._javaDomain.UnorderedSet
                        AddToImportList("java.util." & TaggedValueFetcher.UnorderedSet)
                    End If
                Else
                    collIface = "List"
                    AddToImportList(PluginConstants.JAVA_LIST)
                    If aend.Ordered Then
                        collClass = Me._javaDomain.OrderedList
                        AddToImportList("java.util." & TaggedValueFetcher.OrderedList)
                    Else
                        collClass = Me._javaDomain.UnorderedList
                        AddToImportList("java.util." & TaggedValueFetcher.UnorderedList)
                    End If
                End If
                ' overload by custom collection class name:
                If Not aend.CustomCollectionName Is Nothing Then
                    collClass = aend.CustomCollectionName
                End If
                'Ponizej bez zmian
                assocTmplt.add("$CollectionInterface$", collIface)
                assocTmplt.add("$CollectionClass$", collClass)
        End Select
        ' The referred class goes through the string overload, so it is imported even when it is
        ' in the same package as the owning class.
        AddToImportList(aend.ReferedClassObject.getJavaFullyQualifiedName())
        assocTmplt.add("$Visibility$", aend.Visibility)
        assocTmplt.add("$ReferedClass$", aend.ReferedClassName)
        assocTmplt.add("$RoleName$", SharedData.genAssEndName(aend))
        Return assocTmplt.ToString()
    End Function

    ''' <summary>
    ''' Each association end's text is followed by a newline, so an empty AssocEnds collection
    ''' yields an empty string.
    ''' </summary>
    Protected Overridable Function fillAssocEnds(ByVal klasa As javaClass) As String
        Dim s As String = ""
        Dim aend As javaAssocEnd
        For Each aend In klasa.AssocEnds
            s = s & fillAssocEnd(aend) & vbNewLine
        Next
        Return s
    End Function

    ''' <summary>
    ''' Builds the interface template much like fillClass, but imports come only from the model,
    ''' with extractor-kept text placed in separate preserved sections rather than merged into the
    ''' import list.
    ''' </summary>
    Private Function fillInterface(ByVal ifc As JavaInterface) As String
        Dim TimeStamp As String = getTimeStamp()
        Dim template As New CodeTemplate("jInterface")
        template.add("$TimeStamp$", TimeStamp)
        Dim interId As String = ifc.guid.ToString()

        Dim pack As String = "package " & ifc.getJavaPackageName() + ";" & vbNewLine
        template.add("$PackageDeclaration$", pack)

        Dim fileHead As String = _extractor.getSectionByID(interId, javaMarkers.FileBegin)
        template.add("$PreservedFileBegin$", fileHead)

        Dim iDoc As String
        iDoc = GetClassJavaDoc(ifc.Documentation, "")
        template.add("$InterDoc$", iDoc)
        Dim interfName As String = ifc.name
        template.add("$InterfaceName$", interfName)
        Dim abst As String
        If ifc.isAbstract Then
            abst = " abstract"
        Else
            abst = ""
        End If
        template.add("$Abstract$", abst)
        Dim bases As String = ""
        ' Base interfaces are rendered with "extends", because Java interfaces extend other
        ' interfaces. Example: bases X and Y give " extends X, Y".
        If ifc.Interfaces.Count > 0 Then
            Dim i As Integer
            For i = 0 To ifc.Interfaces.Count - 1
                If i = 0 Then bases = " extends "
                bases = bases & ifc.Interfaces(i).name
                If i < ifc.Interfaces.Count - 1 Then bases = bases & ", "
                Me.AddToImportList(ifc.Interfaces(i))
            Next
        End If
        template.add("$Extends$", bases)

        Dim fields As String = Me.fillFields(ifc)
        template.add("$Fields$", fields)
        Dim proc As String
        proc = Me.fillMethodS(ifc)
        template.add("$Procedures$", proc)
        Dim additionalCode As String = _extractor.getSectionByID(interId, javaMarkers.Additional)
        template.add("$Additional$", additionalCode)
        Dim fileTrailer As String = _extractor.getSectionByID(interId, javaMarkers.FileEnd)
        template.add("$PreservedFileEnd$", fileTrailer)

        Dim stdInc As CodeTemplate
        stdInc = New CodeTemplate("jStandardIncludes")
        ' Rendered after fillFields and fillMethodS so that the imports those calls register are
        ' included.
        Dim [imports] As String = GetImportsFromList()
        stdInc.add("$MoreImports$", [imports])
        template.add("$StandardIncludes$", stdInc.ToString)

        ' Text kept after the standard imports is placed in its own placeholder, which is how
        ' hand-written imports survive for interfaces.
        Dim preservedImports As String = _extractor.getSectionByID(interId, javaMarkers.AfterImport)
        template.add("$PreservedAfterStandardImport$", preservedImports)

        Return template.ToString()
    End Function

    ''' <summary>
    ''' Builds the enumeration template from the package line, preserved sections, documentation and
    ''' literal list. No helper here registers imports, so the import list stays empty unless a
    ''' subclass adds to it.
    ''' </summary>
    Protected Overridable Function fillEnumeration(ByVal eenum As javaEnumeration) As String
        Dim TimeStamp As String = getTimeStamp()
        Dim template As New CodeTemplate("jEnumeration")
        template.add("$TimeStamp$", TimeStamp)
        Dim enumId As String = eenum.guid.ToString()

        Dim packageDeclaration As String = "package " & eenum.getJavaPackageName() + ";" & vbNewLine
        template.add("$PackageDeclaration$", packageDeclaration)

        Dim declarationBegin As String = _extractor.getSectionByID(enumId, javaMarkers.FileBegin)
        template.add("$PreservedFileBegin$", declarationBegin)

        Dim enumDoc As String = GetClassJavaDoc(eenum.Documentation, "")
        template.add("$EnumDoc$", enumDoc)

        Dim enumName As String = eenum.name
        template.add("$EnumName$", enumName)

        Dim enumLiterals As String = Me.fillEnumLiterals(eenum)
        template.add("$EnumLiterals$", enumLiterals)

        Dim additionalCode As String = _extractor.getSectionByID(enumId, javaMarkers.Additional)
        template.add("$Additional$", additionalCode)

        Dim fileTrailer As String = _extractor.getSectionByID(enumId, javaMarkers.FileEnd)
        template.add("$PreservedFileEnd$", fileTrailer)

        Dim stdInc As CodeTemplate
        stdInc = New CodeTemplate("jStandardIncludes")
        Dim [imports] As String = GetImportsFromList()
        stdInc.add("$MoreImports$", [imports])
        template.add("$StandardIncludes$", stdInc.ToString)

        Return template.ToString()
    End Function

    ''' <summary>
    ''' Base hook returning an empty type name, for subclasses to override.
    ''' </summary>
    Protected Overridable Function getAttributeType() As String
        Return ""
    End Function
    ''' <summary>
    ''' A missing class yields an empty collection rather than an error, so callers can always
    ''' iterate the result.
    ''' </summary>
    Protected Overridable Function filterConstructors(ByVal ifc As javaClass) As javaModelCollection(Of javaOperation)
        If ifc Is Nothing Then
            Return New javaModelCollection(Of javaOperation)
        End If
        Return Me.filterConstructors(ifc.Operations)
    End Function


    ''' <summary>
    ''' Keeps the input order and keeps only operations accepted by isConstructor. With the base
    ''' isConstructor the result is always empty.
    ''' </summary>
    Protected Overridable Function filterConstructors(ByVal operations As javaModelCollection(Of javaOperation)) As javaModelCollection(Of javaOperation)
        Dim o As New javaModelCollection(Of javaOperation)
        Dim i As Integer
        For i = 0 To operations.Count - 1
            If Me.isConstructor(operations(i)) Then
                o.Add(operations(i))
            End If
        Next
        Return o
    End Function

    'Zmieni?parametr paramList1 na paramList2
    Protected Function match(ByVal paramList1 As javaModelCollection(Of javaParameter), ByVal paramList2 As javaModelCollection(Of javaParameter)) As Boolean
        ' Two missing lists match, while exactly one missing list does not. After that, lists
        ' match only when they have the same length and pairwise equal Type strings; parameter
        ' names are ignored. Example: (int a) matches (int b), but not (long a).
        If paramList1 Is Nothing And paramList2 Is Nothing Then
            Return True
        End If
        If Not (paramList1 Is Nothing) And paramList2 Is Nothing Then
            Return False
        End If
        If paramList1 Is Nothing And Not (paramList2 Is Nothing) Then
            Return False
        End If
        If paramList1.Count <> paramList2.Count Then
            Return False
        End If
        Dim i As Integer
        For i = 0 To paramList1.Count - 1
            If Not paramList1.Item(i).Type.Equals(paramList2.Item(i).Type) Then
                Return False
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Collects operations accepted by isDestructor, in model order. A missing class gives an empty
    ''' collection.
    ''' </summary>
    Protected Overridable Function filterDestructors(ByVal ifc As javaClass) As javaModelCollection(Of javaOperation)
        Dim i As Integer

        Dim l As New javaModelCollection(Of javaOperation)
        Dim oper As javaOperation

        If ifc Is Nothing Then Return l

        For i = 0 To ifc.Operations.Count - 1
            oper = ifc.Operations(i)
            If Me.isDestructor(oper) Then
                l.Add(oper)
            End If
        Next

        Return l
    End Function

    ''' <summary>
    ''' Concatenates the constructor text for each filtered operation with no separator, so spacing
    ''' between constructors comes from the template.
    ''' </summary>
    Protected Overridable Function fillConstructors(ByVal ifc As javaClass) As String
        Dim s As String = ""

        Dim constructors As javaModelCollection(Of javaOperation)
        Dim operString As String = String.Empty

        constructors = Me.filterConstructors(ifc)
        Dim i As Integer
        For i = 0 To constructors.Count - 1
            ' No body text is passed, so the constructor body comes only from the preserved
            ' section handling inside fillJavaConstructor.
            operString = fillJavaConstructor(constructors(i), ifc, Nothing)
            ' adds to s 
            s = s & operString
        Next
        Return s
    End Function

    ''' <summary>
    ''' Concatenates the output of fillDestructor for each filtered operation. In the base class the
    ''' result is always empty.
    ''' </summary>
    Protected Overridable Function fillDestructors(ByVal ifc As javaClass) As String
        Dim destructors As javaModelCollection(Of javaOperation)
        Dim operstring As String = String.Empty

        destructors = Me.filterDestructors(ifc)
        Dim i As Integer
        For i = 0 To destructors.Count - 1
            operstring &= fillDestructor(destructors(i), Nothing)
        Next

        Return operstring

    End Function


    ''' <summary>
    ''' Renders one jField template per attribute, each followed by a newline. Static and final
    ''' modifiers carry a leading space, and importable types are registered as they are met.
    ''' </summary>
    Protected Overridable Function fillFields(ByVal ifc As JavaInterface) As String
        Dim i As Integer

        Dim fieldVis As String = String.Empty
        Dim fieldTyp As String = String.Empty
        Dim fieldScope As String = String.Empty
        Dim initValue As String = String.Empty
        Dim fieldName As String = String.Empty
        Dim finalPart As String = String.Empty

        Dim s As String = ""
        Dim a As javaAttibute
        Dim field As CodeTemplate

        ' Each attribute gets a new template instance; the modifier strings are reassigned on
        ' every pass, so values from the previous attribute never carry over.
        For i = 0 To ifc.Attribs.Count - 1


            field = New CodeTemplate("jField")
            a = ifc.Attribs.Item(i)
            fieldVis = a.Visibility
            If a.IsStatic Then
                fieldScope = " static"
            Else
                fieldScope = String.Empty
            End If
            If a.IsFinal Then
                finalPart = " final"
            Else
                finalPart = String.Empty
            End If
            fieldTyp = a.Type
            ' An attribute typed by a model classifier is imported through the classifier
            ' overload, so same-package types are skipped.
            If Not (a.RealTypeAndNotTypeNameAsItIsTypeAttribute Is Nothing) Then
                Me.AddToImportList(a.RealTypeAndNotTypeNameAsItIsTypeAttribute)
            End If

            ' A missing or empty type falls back to the default type name. A collection type
            ' becomes the mapped list type, and java List plus the element type are imported. A
            ' single-valued multiplicity such as "[0..1]" is dropped from the type.
            If fieldTyp Is Nothing OrElse fieldTyp.Equals(String.Empty) Then
                fieldTyp = JavaNameMapper.getDefaultTypeName()
            ElseIf JavaNameMapper.isCollection(fieldTyp) Then
                fieldTyp = JavaNameMapper.mapToList(fieldTyp)
                Me.AddToImportList(PluginConstants.JAVA_LIST)
                If Not (a.TemplateType Is Nothing) Then
                    Me.AddToImportList(a.TemplateType)
                End If
            Else
                fieldTyp = JavaNameMapper.verilfyType(fieldTyp)
            End If

            fieldName = a.name
            initValue = a.InitialValue
            ' A missing initial value yields no initializer. Example: InitialValue "0" becomes " =
            ' 0"; an empty string still becomes " = ".
            If initValue Is Nothing Then
                initValue = ""
            Else
                initValue = " = " & initValue
            End If

            ' Field documentation is indented by four spaces to line up inside the class body.
            field.add("$FieldDoc$", Me.GetClassJavaDoc(a.Documentation, Space(4)))
            field.add("$Visibility$", fieldVis)
            field.add("$Static$", fieldScope)
            field.add("$Type$", fieldTyp)
            field.add("$Name$", fieldName)
            field.add("$Default$", initValue)
            field.add("$Final$", finalPart)
            s = s & field.ToString & vbNewLine
        Next
        Return s
    End Function


    ''' <summary>
    ''' Joins parameter names only, without types, for use in call expressions. Example: a and b
    ''' give "a, b". A missing list gives an empty string.
    ''' </summary>
    Protected Function fillActualArgumentList(ByRef paramList As javaModelCollection(Of javaParameter)) As String
        Dim i As Integer = 0
        If paramList Is Nothing Then Return String.Empty
        Dim line As String = String.Empty

        For i = 0 To paramList.Count - 1
            ' The separator is added before every name except the first, as long as the text built
            ' so far is non-empty.
            If Not String.Empty.Equals(line) Then line = line + ", "
            line += paramList(i).name
        Next
        Return line
    End Function

    ''' <summary>
    ''' Generates every operation that is neither a constructor nor a destructor. Each one uses the
    ''' not-implemented throw, no extra body and no return statement, and results are concatenated
    ''' without separators.
    ''' </summary>
    Protected Overridable Function fillMethodS(ByVal ifc As JavaInterface) As String
        Dim i As Integer
        Dim procedures As String = String.Empty
        Dim operText As String

        Dim oper As javaOperation

        For i = 0 To ifc.Operations.Count - 1
            oper = ifc.Operations(i)
            operText = String.Empty
            ' With the base hooks returning False, every operation in the interface or class is
            ' treated as a method here.
            If Not (Me.isConstructor(oper) Or Me.isDestructor(oper)) Then
                operText = fillMethod(oper, True, Nothing, Nothing)
                procedures += operText
            End If
        Next

        Return procedures
    End Function

    'Ponizsza procedure powstala na lapowke dla konstruktora. To powinna bylac metoda fillMethod(...) 
    'Jesli jej parametr body to false.
    Protected Overridable Function fillJavaConstructor(ByVal method As javaOperation, ByVal owner As javaClass, _
                                     ByVal body As String) As String

        ' Fills the jJavaConstructor template with name, visibility, parameters, throws and a body
        ' taken from the preserved section of the operation's guid. Documentation is always left
        ' empty.
        Dim template As New CodeTemplate("jJavaConstructor")
        Dim operBody As String = String.Empty

        Dim operName As String
        Dim operThrowsPart As String = String.Empty
        Dim preservedThrows As String = String.Empty
        'doc part
        operName = method.name
        template.add("$MethodDoc$", String.Empty)
        template.add("$MethodName$", operName)
        'method signature
        template.add("$Visibility$", method.Visibility)
        'metoda ponizej liczy formal params
        template.add("$ParamList$", Me.fillParamList(method.InputParemeters))
        'implementation
        operBody = _extractor.getSectionByID(method.guid.ToString, javaMarkers.Body)
        Dim subSections As String()
        subSections = operBody.Split(New [Char]() {vbCr})
        If subSections.Length = 2 Then
            operBody = subSections(0)
            operBody = operBody & vbNewLine & Space(8) & "// TODO: implement this"

            operBody = operBody & vbNewLine & Space(8) & "throw new RuntimeException(""Not Implemented"");"

            ' The second piece keeps the line feed that followed the carriage return, so it starts
            ' on a new line after the inserted lines.
            operBody = operBody & subSections(1) & vbNewLine
        End If
        template.add("$ConstructorBody$", operBody)

        operThrowsPart = Me.fillThrowsList(method.ThrowsStatement)
        template.add("$Throws$", operThrowsPart)
        'obsluga sekcji ponizej nie zostala poprawiona.
        preservedThrows = _extractor.getSectionByID(method.guid.ToString, javaMarkers.Throws)
        template.add("$PreservedThrows$", preservedThrows)

        Return template.ToString()
    End Function

    ''' <summary>
    ''' Chooses jOperation for abstract operations, which have no body, and jMethod otherwise. It
    ''' then fills visibility, scope, synchronized, return type, documentation, name, parameters and
    ''' throws. The body comes from the preserved section, and the caller's optional body goes into
    ''' a separate placeholder.
    ''' </summary>
    Protected Function fillMethod(ByVal method As javaOperation, ByVal throwExceptionIfNotImplemented As Boolean, _
               ByVal body As String, ByVal retStmt As String) As String

        Dim doc As String
        Dim operName As String
        Dim operArguments As String
        Dim operThrowsPart As String
        Dim preservedThrows As String

        Dim operVis As String
        Dim operScope As String

        Dim returntype As String
        Dim synchroniscedPart As String = ""

        ' Java forbids static abstract methods, so static wins and a warning is logged.
        If method.IsStatic And method.IsAbstract Then

            Dim warningMsg As String = "Method " & method.name & " in class " & method.Owner.name
            warningMsg = warningMsg & " is declared both static and abstract" & vbNewLine
            warningMsg = warningMsg & "Abstract property will be ignored"
            Logger.Warnings().Add(warningMsg)

            ' The flag is cleared on the model object itself, so later readers of this operation
            ' also see it as not abstract.
            method.IsAbstract = False
        End If

        Dim mTemplate As CodeTemplate

        ' Only non-abstract methods get a final modifier and a body, since abstract Java methods
        ' can have neither.
        If method.IsAbstract Then
            mTemplate = New CodeTemplate("jOperation")
        Else
            mTemplate = New CodeTemplate("jMethod")
            Dim finalPart As String
            If method.IsFinal Then
                finalPart = "final "
            Else
                finalPart = String.Empty
            End If
            mTemplate.add("$Final$", finalPart)

            Dim methodBody As String = _extractor.getSectionByID(method.guid.ToString, javaMarkers.Body)
            Dim subSections As String()

            subSections = methodBody.Split(New [Char]() {vbCr})
            If subSections.Length = 2 Then
                methodBody = subSections(0)
                If PluginConstants.CONSTRUCTOR_NAME.Equals(method.name) Then
                    methodBody = methodBody & vbNewLine & Space(8) & "super.constructor();"
                Else
                    methodBody = methodBody & vbNewLine & Space(8) & "// TODO: implement this"
                End If
                If throwExceptionIfNotImplemented Then
                    methodBody = methodBody & vbNewLine & Space(8) & "throw new RuntimeException(""Not Implemented"");"
                End If
                methodBody = methodBody & subSections(1)
            End If
            mTemplate.add("$PreservedMethodBody$", methodBody)
        End If

        operVis = method.Visibility
        mTemplate.add("$Visibility$", operVis)

        ' Static is checked first, but static abstract was already reduced to static above, so at
        ' most one of the two keywords is emitted.
        If method.IsStatic Then
            operScope = "static "
        ElseIf method.IsAbstract Then
            operScope = "abstract "
        Else
            operScope = String.Empty
        End If

        mTemplate.add("$Scope$", operScope)

        If method.isSynchronized Then
            synchroniscedPart = "synchronized "
        End If

        mTemplate.add("$Synchronized$", synchroniscedPart)

        returntype = Me.extractReturnParameterType(method)
        mTemplate.add("$ReturnType$", returntype)

        doc = GetClassJavaDoc(method.Documentation, Space(4))
        mTemplate.add("$MethodDoc$", doc)

        'Nazwa metody
        operName = method.name
        mTemplate.add("$MethodName$", operName)

        operArguments = Me.fillParamList(method.InputParemeters)
        mTemplate.add("$ParamList$", operArguments)

        'Części throws
        operThrowsPart = Me.fillThrowsList(method.ThrowsStatement)
        mTemplate.add("$Throws$", operThrowsPart)

        preservedThrows = _extractor.getSectionByID(method.guid.ToString, javaMarkers.Throws)
        mTemplate.add("$PreservedThrows$", preservedThrows)

        'Jesli nie sa przeznaczone do zamieszczenia nic nie umieszczaj. Jesli jest 
        'conajmniej po jednej w kazdym bloku umiesc te bloki w odstepie linii.
        If body Is Nothing Then
            ' A missing body adds nothing, while a supplied body is followed by a newline so that
            ' the template text after it starts on its own line.
            mTemplate.add("$DefaultBody$", String.Empty)
        Else
            mTemplate.add("$DefaultBody$", body + vbNewLine)
        End If
        Return mTemplate.ToString()
    End Function
    ''' <summary>
    ''' Base hook that produces no destructor text; subclasses that recognise destructors override
    ''' it.
    ''' </summary>
    Protected Overridable Function fillDestructor(ByVal oper As javaOperation, ByVal body As String) As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Base hook that treats no operation as a constructor; subclasses override it to enable
    ''' constructor generation.
    ''' </summary>
    Protected Overridable Function isConstructor(ByRef method As javaOperation) As Boolean
        Return False
    End Function
    Protected Overridable Function isDestructor(ByRef method As javaOperation) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Delegates the type text to getOperationReturnType and separately registers imports. A
    ''' classifier-typed return is imported first; otherwise a collection return imports java List
    ''' and its template element type.
    ''' </summary>
    Protected Overridable Function extractReturnParameterType(ByVal method As javaOperation) As String
        Dim opRetType As String = Me.getOperationReturnType(method)
        If Not (method.ReturnParameter Is Nothing) Then
            If Not (method.ReturnParameter.RealTypeAndNotTypeNameAsItIsTypeAttribute Is Nothing) Then
                Me.AddToImportList(method.ReturnParameter.RealTypeAndNotTypeNameAsItIsTypeAttribute)
            ElseIf JavaNameMapper.isCollection(method.ReturnParameter.Type) Then
                Me.AddToImportList(PluginConstants.JAVA_LIST)
                If Not (method.ReturnParameter.TemplateType Is Nothing) Then
                    Me.AddToImportList(method.ReturnParameter.TemplateType)
                End If
            End If
        End If

        Return opRetType
    End Function
    ''' <summary>
    ''' Emits "type name" pairs joined by ", ". Example: int a and String b give "int a, String b".
    ''' An empty list gives "", because the trailing separator is only trimmed when there is at
    ''' least one parameter.
    ''' </summary>
    Protected Overridable Function fillParamList(ByVal params As javaModelCollection(Of javaParameter)) As String

        Dim s As String = ""
        Dim i As Integer
        Dim typ As String
        Dim param As javaParameter
        For i = 0 To params.Count - 1
            param = params.Item(i)
            typ = param.Type
            If Not (param.RealTypeAndNotTypeNameAsItIsTypeAttribute Is Nothing) Then
                Me.AddToImportList(param.RealTypeAndNotTypeNameAsItIsTypeAttribute)
            End If

            ' A missing type falls back to the default type name instead of producing an empty
            ' type in the signature.
            If typ Is Nothing Then
                typ = JavaNameMapper.getDefaultTypeName()
            ElseIf Me.shouldMapTypeToJavaType(typ) And JavaNameMapper.getMapList.ContainsKey(typ) Then
                typ = JavaNameMapper.getMapList.Item(typ)
                If typ.Equals(String.Empty) Then
                    typ = param.Type
                End If
            ElseIf JavaNameMapper.isCollection(typ) Then
                typ = JavaNameMapper.mapToList(typ)
                Me.AddToImportList(PluginConstants.JAVA_LIST)
                If Not (param.TemplateType Is Nothing) Then
                    Me.AddToImportList(param.TemplateType)
                End If
            Else
                typ = JavaNameMapper.verilfyType(typ)
            End If
            s = s & typ & " " & param.name & ", "

        Next

        ' Removes the final ", " left by the loop, which is two characters long.
        If params.Count > 0 Then
            s = s.Substring(0, s.Length - 2)
        End If

        Return s
    End Function
    ''' <summary>
    ''' Base hook that disables table-based type mapping for parameters and return types; subclasses
    ''' override it to enable it.
    ''' </summary>
    Protected Overridable Function shouldMapTypeToJavaType(ByVal paramType As String) As Boolean
        'Pusta implementacja - na razie;
        Return False
    End Function

    ''' <summary>
    ''' Defaults to "void". That holds silently when there is no return parameter, and with a logged
    ''' warning when the return parameter has no type. Otherwise the type is mapped through the
    ''' table when allowed, converted to a list type for collections, or verified.
    ''' </summary>
    Protected Function getOperationReturnType(ByVal oper As javaOperation) As String
        Dim RetType As String
        Dim param As javaParameter
        RetType = "void"

        param = oper.ReturnParameter
        If Not (param Is Nothing) Then
            If param.Type Is Nothing Then
                Logger.Warnings.Add("Return type not defined in " & oper.name & " assumed void")
            Else
                ' An empty table entry falls back to the model type, so mapping can never yield an
                ' empty return type.
                If Me.shouldMapTypeToJavaType(param.Type) And JavaNameMapper.getMapList.ContainsKey(param.Type) Then
                    RetType = JavaNameMapper.getMapList.Item(param.Type)
                    If RetType.Equals("") Then
                        RetType = param.Type
                    End If
                Else
                    RetType = param.Type
                    If JavaNameMapper.isCollection(RetType) Then
                        RetType = JavaNameMapper.mapToList(RetType)
                    Else
                        RetType = JavaNameMapper.verilfyType(RetType)
                    End If
                End If
            End If

        End If

        Return RetType

    End Function

    ''' <summary>
    ''' Produces "throws A, B" for two exceptions, or an empty string when there are none. Each
    ''' exception class is imported unless it is in the same package.
    ''' </summary>
    Protected Function fillThrowsList(ByVal throws As javaModelCollection(Of JavaClassifier)) As String
        Dim s As String = String.Empty
        Dim i As Integer
        Dim typ As String
        Dim param As JavaClassifier
        For i = 0 To throws.Count - 1
            param = throws.Item(i)
            typ = param.name
            Me.AddToImportList(param)

            ' Unlike parameters, exception names are always looked up in the mapping table,
            ' regardless of shouldMapTypeToJavaType. An empty mapped value keeps the model name.
            If JavaNameMapper.getMapList.ContainsKey(typ) Then
                typ = JavaNameMapper.getMapList.Item(typ)
                If typ.Equals("") Then
                    typ = param.name
                End If
            End If
            If i = 0 Then s = "throws "
            s = s & typ
            If i < throws.Count - 1 Then
                s = s & ", "
            End If
        Next

        Return s
    End Function

    ''' <summary>
    ''' Each literal is indented by four spaces and followed by a comma and a newline, including the
    ''' last one.
    ''' </summary>
    Protected Function fillEnumLiterals(ByVal eenum As javaEnumeration) As String
        Dim s As String = String.Empty
        Dim i As Integer
        For i = 0 To eenum.literals.Count - 1
            s = s & Space(4) & eenum.literals.Item(i).name & "," & vbNewLine
        Next
        Return s
    End Function

    ''' <summary>
    ''' Returns a fixed header line ending in a newline. It contains no date or time, so the text is
    ''' identical on every call.
    ''' </summary>
    Protected Function getTimeStamp() As String
        'zwraca naglowek generacji do wpisania w kodzie
        Dim s As String = "//Generated: "
        s = s & " by TorvoRix plugin" & vbNewLine

        Return s
    End Function

    ''' <summary>
    ''' Returns an empty string for missing or empty text. Otherwise it builds a doc comment with
    ''' the text wrapped to lines of under 70 characters. The opening marker carries no indent,
    ''' while each body line and the closing marker are prefixed with ident, so the template is
    ''' expected to place the opening marker at the right column.
    ''' </summary>
    Protected Function GetClassJavaDoc(ByVal text As String, ByVal ident As String) As String
        'wygenerowanie komentarza (jezeli jest cos w tekscie) UWAGA: Doc comentarz
        'jest wstawiany na poziomie klasy dlatego zmienna ident.    
        'podzielenie tekstu z odpowiednimi komentarzami
        If text Is Nothing Then Return ""
        If text.Length() = 0 Then Return ""
        'komentarz generacji klasy w kazdej z linijek
        Dim r As String = "/**" & vbNewLine

        Dim lines As System.Collections.Specialized.StringCollection
        lines = Me.splitToLines(text, 70)
        Dim s As String
        For Each s In lines
            r = r & ident & " * " & s & vbNewLine
        Next

        r = r & ident & " */"

        Return r
    End Function

    ''' <summary>
    ''' Splits the text into paragraphs, then word-wraps each one. Every paragraph after the first
    ''' is preceded by an empty line and starts with "&lt;p&gt;", unless its trimmed text begins
    ''' with "&lt;" or "@".
    ''' </summary>
    Private Shared Function splitToLines(ByVal text As String, ByVal lineLen As Integer) As System.Collections.Specialized.StringCollection
        Dim r As New Collections.Specialized.StringCollection
        Dim i As Integer
        Dim inputLines As String()
        Dim w As String

        'like new strings split;
        inputLines = text.Split(New Char(3) {vbCr, vbCrLf, vbLf, vbNullChar})
        ' The separator array holds four characters, so vbCrLf contributes only its carriage
        ' return. A CR LF pair therefore splits into two pieces with an empty piece between them,
        ' and that empty piece becomes its own blank paragraph.
        For i = 0 To inputLines.Length - 1
            Dim line As String = inputLines(i)
            Dim ok As Boolean = False
            ' Strips any leading carriage returns or line feeds before wrapping, so a piece never
            ' starts with a line break.
            While line.Length() > 0 And Not ok
                If line(0) = vbCr Or line(0) = vbLf Then line = line.Substring(1) Else ok = True
            End While
            If line.Length > 0 AndAlso (line(0) = vbCr Or line(0) = vbLf) Then line = line.Substring(1)
            Dim s As String = ""
            ' The empty entry creates a blank doc line between paragraphs.
            If i > 0 Then
                r.Add("")
                If Not (line.Trim.StartsWith("<") Or line.Trim.StartsWith("@")) Then s = "<p>"
            End If

            Dim words As String() = line.Split(" ")
            Dim j As Integer
            For j = 0 To words.Length - 1
                w = words(j)
                ' A word is appended while the current line plus a space plus the word stays under
                ' lineLen. Example: with lineLen 70, a 60-character line and a 9-character word
                ' total 70, so the line is flushed and the word starts the next line.
                If (s.Length() + w.Length() + 1) < lineLen Then
                    If s.Length() > 0 Then
                        s = s + " "
                    End If
                    s = s + w
                Else
                    r.Add(s)
                    s = w
                End If
            Next
            ' Flushes the last partial line of each paragraph; an empty remainder is not added.
            If s.Length > 0 Then r.Add(s)
        Next

        Return r
    End Function
    ''' <summary>
    ''' Created anew by each generate routine for the target path, and read by all fill routines, so
    ''' fill routines must only be called after a generate routine has set it.
    ''' </summary>
    Protected _extractor As Extractor
End Class
