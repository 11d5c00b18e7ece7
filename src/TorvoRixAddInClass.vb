' Implements a StarUML COM add-in that turns each menu action into work on the currently selected
' UML element. DoMenuAction resets the shared Logger lists, resolves the selection and its
' enclosing UMLModel into the shared _starDomain, routes to a checker, auto-namer, GUID dialog,
' help project or code generator, and finally shows any logged errors or warnings. Generation
' visits the whole model through a StarUMLHost, builds a Java domain with transformer visitors,
' looks up the selected element by GUID and hands it to a generator from CodeGeneratorFactory.
' FatalException carries user-facing messages; other exceptions are reported with their stack
' trace.
Imports StarUML
Imports System.Runtime.InteropServices

''' <summary>
''' The three GUIDs here are, in order, class, interface and events. Changing any of them changes
''' the COM identity that registered clients use.
''' </summary>
<ComClass(TorvoRixAddInClass.ClassId, TorvoRixAddInClass.InterfaceId, TorvoRixAddInClass.EventsId)> _
Public Class TorvoRixAddInClass
    Inherits System.EnterpriseServices.ServicedComponent
    Implements StarUML.IStarUMLAddIn

#Region "COM GUIDs"
    ' These GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "1026A6A8-B974-4e2a-9E0E-3384C2D98235"
    Public Const EventsId As String = "764FD0F7-A45F-495d-92DD-2F354C6A3608"
    Public Const InterfaceId As String = "0EC1D725-1133-4ed6-8C00-7121D5584FEF"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Private appObject As StarUML.IStarUMLApplication ' Application object
    ''' <summary>
    ''' Shown and advanced once before the SOLoist generation action.
    ''' </summary>
    Private pb As New System.Windows.Forms.ProgressBar()

    Public Sub New()
        MyBase.New()
        ' Application handle used for the selection manager and the project manager; FinalizeAddIn
        ' and Dispose drop it.
        appObject = New StarUML.StarUMLApplication
    End Sub

    Public Sub InitializeAddIn() Implements StarUML.IStarUMLAddIn.InitializeAddIn
        ' add-in initialization code
    End Sub

    Public Sub FinalizeAddIn() Implements StarUML.IStarUMLAddIn.FinalizeAddIn
        ' add-in disposal code
        appObject = Nothing
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        appObject = Nothing
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Shared, so the domain found by getSelectedElement and the Java domain built by
    ''' generateSelected outlive a single call and are read by later steps of the same action.
    ''' </summary>
    Private Shared _starDomain As StarUML.IUMLModel
    Private Shared _javaDom As javaDomain
    ''' <summary>
    ''' Guards the one-time loading done in init; being Shared, it holds for every instance in the
    ''' process.
    ''' </summary>
    Private Shared inited As Boolean = False

    ''' <summary>
    ''' Rebuilds the Java domain for the whole UML model on each call, then generates only the
    ''' chosen element. CollectVisitor runs before TransformerVisitor, so the transformer sees
    ''' whatever the collection pass gathered; the GUID of m then finds the matching Java element.
    ''' </summary>
    Private Sub generateSelected(ByVal m As StarUML.IModel, ByVal kind As Integer, ByVal cgType As CodeGeneratorType)
        Dim host As New StarUMLHost(_starDomain)
        Dim selectedElement As JavaModelElement = Nothing
        host.accept(CollectVisitor.Instance)
        Dim ts As New TransformerVisitor()
        Dim cg As CodeGenerator
        If host.accept(ts) Then
            ' Replaces the shared domain that MenuGenerateSelected later reads for the output
            ' path.
            _javaDom = ts.getJavaDomain()
            Select Case kind
                Case Selected.sPackage
                    selectedElement = ts.getJavaPackage(m.GetGuid())
                Case Selected.sClass
                    selectedElement = ts.getJavaClass(m.GetGuid())
                Case Selected.sInterface
                    selectedElement = ts.getJavaInterface(m.GetGuid())
                Case Selected.sEnumeration
                    selectedElement = ts.getJavaEnumeration(m.GetGuid())
            End Select

        Else
            MsgBox("This should never happen", MsgBoxStyle.Critical, "Contoso Java Plug-In")
        End If

        ' Errors logged during transformation, or earlier in the same action such as by
        ' MenuChecker, stop generation here.
        If Logger.Errors.isEmpty() Then
            cg = CodeGeneratorFactory.createCodeGenerator(cgType, _javaDom)
            Select Case kind
                Case Selected.sPackage
                    ' kind picks the generator entry point; MenuGenerateSelected derived it from
                    ' the UML class name, so for example a UMLClass gives sClass and therefore
                    ' generateClass.
                    cg.generatePackage(selectedElement)
                Case Selected.sClass
                    cg.generateClass(selectedElement)
                Case Selected.sInterface
                    cg.generateInterface(selectedElement)
                Case Selected.sEnumeration
                    cg.generateEnumeration(selectedElement)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Runs at the start of every menu action. Loading happens once per process, but both log lists
    ''' are cleared each time so entries from earlier actions do not appear in the final dialog.
    ''' </summary>
    Private Sub init()
        If Not (inited) Then
            JavaNameMapper.load()
            ReadOptions.init()
            inited = True
        End If
        Logger.Warnings.clear()
        Logger.Errors.clear()
    End Sub

    Private Sub GenerateCode(ByVal m As StarUML.IModel)
    End Sub

    ''' <summary>
    ''' Takes the first selected model element and stores its enclosing UMLModel in _starDomain.
    ''' Every failure becomes the same FatalException message, whether the selection manager throws,
    ''' nothing is selected, or no UMLModel encloses the element.
    ''' </summary>
    Public Function getSelectedElement() As StarUML.IUMLModelElement
        Dim m As StarUML.IUMLModelElement = Nothing

        Try
            m = appObject.SelectionManager.GetSelectedModelAt(0)
        Catch e As System.Exception
            Throw New FatalException("Error: Wrong element selected")
        End Try

        If m Is Nothing Then
            Throw New FatalException("Error: Wrong element selected")
        End If
        _starDomain = getDomainModel(m)

        If _starDomain Is Nothing Then
            Throw New FatalException("Error: Wrong element selected")
        End If

        Return m
    End Function

    ''' <summary>
    ''' Entry point called by StarUML for each menu item. The order matters: init clears the logs,
    ''' the selection fills _starDomain, TaggedValueFetcher receives that domain, the action runs,
    ''' and ErrorAndWarningHandler then shows what was logged.
    ''' </summary>
    Public Sub DoMenuAction(ByVal actionID As Integer) Implements StarUML.IStarUMLAddIn.DoMenuAction
        Try
            init()

            Dim m As StarUML.IModel = Nothing
            ' The help action needs no selection, so m stays Nothing and _starDomain keeps the
            ' value from the last action that set it (Nothing before any).
            If actionID <> TorvoRixAddinMenuActionsEnum.mnuHelp Then
                m = getSelectedElement()
            End If


            TaggedValueFetcher.setModel(_starDomain)

            Select Case actionID
                Case TorvoRixAddinMenuActionsEnum.mnuCheckAndGenerateJava
                    ' Checker and generator run in sequence. Errors the check logs stay in
                    ' Logger.Errors and make generateSelected skip generation, while warnings
                    ' alone do not.
                    MenuChecker(m)
                    MenuGenerateSelected(m, CodeGeneratorType.JAVA_GENERATOR)
                Case TorvoRixAddinMenuActionsEnum.mnuGenerateJava
                    MenuGenerateSelected(m, CodeGeneratorType.JAVA_GENERATOR)
                Case TorvoRixAddinMenuActionsEnum.mnuCheck
                    MenuChecker(m)
                Case TorvoRixAddinMenuActionsEnum.mnuCopyInheritedMethods
                    MenuCopyInheritedMethods(m)
                Case TorvoRixAddinMenuActionsEnum.mnuAutoNaming
                    MenuAutoNaming(m)
                Case TorvoRixAddinMenuActionsEnum.mnuShowGuid
                    MenuShowGuid(m)
                Case TorvoRixAddinMenuActionsEnum.mnuHelp
                    MenuHelpFile()
                    Exit Select
                Case TorvoRixAddinMenuActionsEnum.mnuGenerateLOISCode
                    pb.Show()
                    pb.PerformStep()
                    pb.Increment(1)
                    pb.Refresh()

                    MenuGenerateSelected(m, CodeGeneratorType.SOLoist_GENERATOR)
                Case TorvoRixAddinMenuActionsEnum.mnuGenerateObjects
                    Dim result As MsgBoxResult
                    ' Both object-structure actions ask for confirmation first; answering No ends
                    ' the action with nothing generated.
                    result = MsgBox("Do you really want to generate object structure code?", MsgBoxStyle.YesNo)
                    If result.Equals(MsgBoxResult.Yes) Then
                        MenuGenerateObjectsStructure(m, CodeGeneratorType.OBJECT_CODE_GENERATOR)
                        MsgBox("Object structure code generated!", MsgBoxStyle.Information, "Contoso Java Plug-In")
                    End If
                Case TorvoRixAddinMenuActionsEnum.mnuGenerateObjectsSpecific
                    Dim result As MsgBoxResult
                    result = MsgBox("Do you really want to generate object structure code?", MsgBoxStyle.YesNo)
                    If result.Equals(MsgBoxResult.Yes) Then
                        MenuGenerateObjectsStructureSpecific(m, CodeGeneratorType.OBJECT_CODE_GENERATOR)
                        MsgBox("Object strucutre code generated!", MsgBoxStyle.Information, "Contoso Java Plug-In")
                    End If

            End Select

            ErrorAndWarningHandler()

        Catch fe As FatalException
            ' FatalException messages are meant for the user, so only the message is shown, while
            ' any other exception is shown with its stack trace.
            MsgBox(fe.Message, MsgBoxStyle.Exclamation, "Contoso Java Plug-In")
        Catch e As System.Exception
            Dim msg As String = "Detected a problem, please contact Contoso Techical Department" + ControlChars.CrLf + ControlChars.CrLf
            msg += e.Message + ControlChars.CrLf + e.StackTrace
            MsgBox(msg, MsgBoxStyle.Critical, "Contoso Java Plug-In")
        End Try

    End Sub


    ''' <summary>
    ''' Only a UMLPackage is accepted; any other element throws FatalException, which DoMenuAction
    ''' turns into a message box.
    ''' </summary>
    Public Sub MenuGenerateObjectsStructure(ByVal m As StarUML.IModel, ByVal codeGenType As CodeGeneratorType)
        Dim name As String = m.GetClassName()
        If name = "UMLPackage" Then
            generateObjects(m, Selected.sPackage, codeGenType)
        Else
            Throw New FatalException("Error: Only Packages can be generated!")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same package check as MenuGenerateObjectsStructure, but returns without a message
    ''' for any other element.
    ''' </summary>
    Public Sub MenuGenerateObjectsStructureSpecific(ByVal m As StarUML.IModel, ByVal codeGenType As CodeGeneratorType)
        Dim name As String = m.GetClassName()
        If name = "UMLPackage" Then
            generateObjectsSpecific(m, Selected.sPackage, codeGenType)
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh objects-side model for the whole domain and writes the object structure
    ''' initializer for the selected package.
    ''' </summary>
    Private Sub generateObjects(ByVal m As StarUML.IModel, ByVal kind As Integer, ByVal cgType As CodeGeneratorType)
        Dim host As New StarUMLHost(_starDomain)

        ' The visitor is a shared singleton; discarding it before and after the run keeps objects
        ' from an earlier run out of this one.
        If Not ObjectsTransformerVisitor.Instance Is Nothing Then
            ObjectsTransformerVisitor.DeleteInstance()
        End If
        host.accept(ObjectsTransformerVisitor.Instance)

        Dim selectedJavaPackage As JavaPackage = ObjectsTransformerVisitor.Instance.getJavaPackage(m)

        ' The object generator receives no javaDomain; the factory result is narrowed to
        ' ObjectsCodeGenerator, which matches what the OBJECT_CODE_GENERATOR case returns.
        Dim cg As ObjectsCodeGenerator = CodeGeneratorFactory.createCodeGenerator(CodeGeneratorType.OBJECT_CODE_GENERATOR, Nothing)
        cg.generateObjectStructureInitializer(selectedJavaPackage)

        ObjectsTransformerVisitor.DeleteInstance()

    End Sub

    ''' <summary>
    ''' Follows the same flow as generateObjects, using the specific visitor singleton and
    ''' generator.
    ''' </summary>
    Private Sub generateObjectsSpecific(ByVal m As StarUML.IModel, ByVal kind As Integer, ByVal cgType As CodeGeneratorType)
        Dim host As New StarUMLHost(_starDomain)

        If Not ObjectsTransformerVisitorSpecific.Instance Is Nothing Then
            ObjectsTransformerVisitorSpecific.DeleteInstance()
        End If

        host.accept(ObjectsTransformerVisitorSpecific.Instance)

        Dim selectedJavaPackage As JavaPackage = ObjectsTransformerVisitorSpecific.Instance.getJavaPackage(m)

        Dim cg As ObjectsCodeGeneratorSpecific = CodeGeneratorFactory.createCodeGenerator(CodeGeneratorType.OBJECT_SPECIFIC_CODE_GENERATOR, Nothing)
        cg.generateObjectStructureInitializer(selectedJavaPackage)

        ObjectsTransformerVisitorSpecific.DeleteInstance()

    End Sub

    ''' <summary>
    ''' Maps the UML class name to a Selected kind, generates, records preserved content and reports
    ''' success. UMLModel and UMLPackage both count as packages; any other kind shows a message and
    ''' sets selectedOK to False, so no success message follows.
    ''' </summary>
    Public Sub MenuGenerateSelected(ByVal m As StarUML.IModel, ByVal codeGenType As CodeGeneratorType)

        Dim selectedOK As Boolean = True
        Dim name As String = m.GetClassName()
        If name = "UMLPackage" Or name = "UMLModel" Then
            generateSelected(m, Selected.sPackage, codeGenType)
        ElseIf name = "UMLClass" Then
            generateSelected(m, Selected.sClass, codeGenType)
        ElseIf name = "UMLInterface" Then
            generateSelected(m, Selected.sInterface, codeGenType)
        ElseIf name = "UMLEnumeration" Then
            generateSelected(m, Selected.sEnumeration, codeGenType)
        Else
            selectedOK = False
            MsgBox("Error: Only Model, Packages, Classes, Interfaces and Enumerations can be generated", MsgBoxStyle.Exclamation, "Contoso Java Plug-In")
        End If

        ' Runs only once a Java domain exists with a non-empty output path. The folder is created
        ' first so that preserved.log can be written inside it; for example, a path out gives
        ' out\preserved.log.
        If Not _javaDom Is Nothing AndAlso Not _javaDom.CodeGenerationPath.Equals(String.Empty) Then
            Dim path As String = _javaDom.CodeGenerationPath
            System.IO.Directory.CreateDirectory(path)
            Dim preservedPath As String = System.IO.Path.Combine(_javaDom.CodeGenerationPath, "preserved.log")
            PreserveBin.log(preservedPath)
        End If

        ' Success is reported only when no errors were logged and the selection was a kind that
        ' can be generated; the path shown is made absolute.
        If Logger.Errors.isEmpty Then
            If selectedOK Then
                Dim msgText As String = "Code successfully generated into:" + ControlChars.CrLf + ControlChars.CrLf
                msgText += System.IO.Path.GetFullPath(_javaDom.CodeGenerationPath)
                MsgBox(msgText, vbOKOnly, "Contoso Java Plug-In")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Uses the same dispatch as MenuGenerateSelected, but through CheckStarter with a checker
    ''' host, and it also accepts UMLException. Success needs both log lists empty, so a single
    ''' warning suppresses this message and leaves reporting to ErrorAndWarningHandler.
    ''' </summary>
    Public Sub MenuChecker(ByVal m As StarUML.IModel)

        Dim selectedOK As Boolean = True
        Dim sUMLHost As StarUMLCheckerHost = New StarUMLCheckerHost(_starDomain)
        Dim _cs As New CheckStarter(sUMLHost)
        Dim name As String = m.GetClassName()
        If name = "UMLPackage" Or name = "UMLModel" Then
            _cs.checkSelected(m, Selected.sPackage)
        ElseIf name = "UMLClass" Then
            _cs.checkSelected(m, Selected.sClass)
        ElseIf name = "UMLInterface" Then
            _cs.checkSelected(m, Selected.sInterface)
        ElseIf name = "UMLException" Then
            _cs.checkSelected(m, Selected.sException)
        ElseIf name = "UMLEnumeration" Then
            _cs.checkSelected(m, Selected.sEnumeration)
        Else
            selectedOK = False
            MsgBox("Only Packages, Classes, Interfaces and Enumerations can be checked", MsgBoxStyle.Exclamation, "Contoso Java Plug-In")
        End If

        If Logger.Errors.isEmpty And Logger.Warnings.isEmpty Then
            If selectedOK Then
                MsgBox("Checking passed successfully", vbOKOnly, "Contoso Java Plug-In")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only a UMLClass is handed to InheritedMethods, whose constructor receives the element; other
    ''' kinds get a message box.
    ''' </summary>
    Public Sub MenuCopyInheritedMethods(ByVal m As StarUML.IModel)
        'Copy Inherited Methods 
        Dim name As String = m.GetClassName()
        Dim cm As InheritedMethods
        If name = "UMLClass" Then
            cm = New InheritedMethods(m)
        Else
            MsgBox("Error: Only Classes can inherit abstract methods", MsgBoxStyle.OkOnly, "Contoso Java Plug-In")
        End If

    End Sub
    ''' <summary>
    ''' Dispatches auto-naming through CheckStarter; unlike checking, it accepts UMLAssociation and
    ''' sends enumerations to the error message.
    ''' </summary>
    Public Sub MenuAutoNaming(ByVal m As StarUML.IModel)
        'Auto naming
        Dim sUMLHost As StarUMLCheckerHost = New StarUMLCheckerHost(_starDomain)
        Dim _cs As New CheckStarter(sUMLHost)
        Dim name As String = m.GetClassName()
        If name = "UMLPackage" Or name = "UMLModel" Then
            _cs.autoNameSelected(m, Selected.sPackage)
        ElseIf name = "UMLClass" Then
            _cs.autoNameSelected(m, Selected.sClass)
        ElseIf name = "UMLInterface" Then
            _cs.autoNameSelected(m, Selected.sInterface)
        ElseIf name = "UMLAssociation" Then
            _cs.autoNameSelected(m, Selected.sAssociation)
        Else
            MsgBox("Error: Only Packages, Classes, Interfaces and Association can obtain name automatically.", MsgBoxStyle.Exclamation, "Contoso Java Plug-In")
        End If

    End Sub

    Public Sub MenuShowGuid(ByVal m As StarUML.IModel)
        'Get Guid
        Dim boxGuid As GuidDialog = Nothing
        Try
            ' The dialog receives the element GUID as stored, together with its conversion by
            ' TransformerVisitor.base64toRegistryGuid.
            boxGuid = New GuidDialog(m.GetGuid(), TransformerVisitor.base64toRegistryGuid(m.GetGuid()).ToString())
            boxGuid.ShowDialog()
        Catch e As System.Exception
            ' A failure is logged rather than shown, so the error dialog at the end of
            ' DoMenuAction reports it.
            Logger.Errors.Add("Guid Dialog Exception: " + ControlChars.CrLf + e.Message)
        Finally
            If Not boxGuid Is Nothing Then
                ' Disposed in Finally so the form is released even when ShowDialog throws.
                boxGuid.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Opens the help model as a StarUML project from a fixed install path; any failure is reported
    ''' as a missing or corrupt file.
    ''' </summary>
    Public Sub MenuHelpFile()
        Dim proj As StarUML.IProjectManager
        proj = appObject.ProjectManager
        Try
            proj.OpenProject("C:\\Program Files\\StarUML\\modules\\staruml-torvorix\\Help.uml")
        Catch ex As Exception
            MsgBox("Help File Exception: " + ControlChars.CrLf + "File not found or corrupt", MsgBoxStyle.Critical, "Contoso Java Plug-In")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the errors and warnings dialog only when at least one list has entries. If the dialog
    ''' fails to show, a message box is used instead, and the form is disposed in Finally.
    ''' </summary>
    Private Sub ErrorAndWarningHandler()
        If Logger.Warnings.isEmpty() And Logger.Errors.isEmpty() Then
            Exit Sub
        End If
        Dim box As ErrorsAndWarningsDialog = Nothing
        Try
            box = New ErrorsAndWarningsDialog
            box.ShowDialog()
        Catch e As System.Exception
            MsgBox("Dialog Exception: " + ControlChars.CrLf + e.Message, MsgBoxStyle.Critical, "Contoso Java Plug-In")
        Finally
            If Not box Is Nothing Then
                box.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Walks up the Namespace chain until a UMLModel is found. For a class in package P inside
    ''' model M, P is checked and skipped, then M ends the loop and is returned; with no UMLModel
    ''' above, m ends as Nothing.
    ''' </summary>
    Public Shared Function getDomainModel(ByVal el As StarUML.IUMLModelElement) As StarUML.IUMLModel
        If el.GetClassName() = "UMLModel" Then
            Return el
        End If
        Dim m As StarUML.IUMLNamespace = el.Namespace
        While Not m Is Nothing
            If m.GetClassName() = "UMLModel" Then
                Exit While
            End If
            m = m.Namespace
        End While
        Return m
    End Function

End Class
