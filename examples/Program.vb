Imports StarUML

''' <summary>
''' Does StarUML's part for one menu action: records the install, builds the sample model, selects an
''' element, runs the action through the add-in, then prints the model and the project that the host
''' was asked to open.
''' Usage: Example.exe ACTION [ELEMENT] [CODE-GENERATION-FOLDER] [TagSet.Tag=value ...]
''' Each TagSet.Tag=value sets a TorvoRix tagged value on the model, as a user does in StarUML.
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Usage: Example.exe ACTION [ELEMENT] [CODE-GENERATION-FOLDER] [TagSet.Tag=value ...]")
            Console.WriteLine("ACTION: " & String.Join(", ", [Enum].GetNames(GetType(BelraNia.TorvoRixAddinMenuActionsEnum))))
            Return 2
        End If
        Dim outDir As String = IO.Path.GetFullPath(If(args.Length > 2, args(2), "generated"))
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\StarUML").SetValue("InstallDir", AppDomain.CurrentDomain.BaseDirectory)

        Dim app As New StarUMLApplication
        Dim model As IUMLModel = SampleModel.Build(app.UMLFactory, outDir)
        For Each tag As String In args.Skip(3)
            Dim parts As String() = tag.Split(New Char() {"."c, "="c}, 3)
            model.SetTaggedValueAsString("TorvoRix", parts(0), parts(1), parts(2))
        Next
        app.SelectionManager.DeselectAll()
        If args.Length > 1 Then
            Dim element As IUMLModelElement = SampleModel.Find(model, args(1))
            If element Is Nothing Then
                Console.WriteLine("No element named " & args(1))
                Return 2
            End If
            app.SelectionManager.SelectModel(element)
        End If

        Dim addIn As New BelraNia.TorvoRixAddInClass
        addIn.InitializeAddIn()
        addIn.DoMenuAction([Enum].Parse(GetType(BelraNia.TorvoRixAddinMenuActionsEnum), args(0)))
        addIn.FinalizeAddIn()

        SampleModel.Print(model, "")
        Console.WriteLine("Project opened: " & app.ProjectManager.FileName)
        Return 0
    End Function

End Module
