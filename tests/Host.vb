''' <summary>
''' Does StarUML's part in a test: records the install, builds models through the host's factory,
''' selects an element and runs a menu action through a new add-in, closing every dialog that the
''' action opens and keeping what each showed.
''' </summary>
Public Class Host
    Public Shared ReadOnly App As New StarUMLApplication
    Public Shared ReadOnly Factory As IUMLFactory = App.UMLFactory

    Shared Sub New()
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\StarUML").SetValue("InstallDir", AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    ''' <summary>A model with the TorvoRix profile included, generating into a new folder.</summary>
    Public Shared Function NewModel() As IUMLModel
        Dim model As IUMLModel = Factory.CreateModel("Model")
        CType(model, UMLModel).IncludeProfile("TorvoRix")
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "torvorix-" & Guid.NewGuid().ToString("N"))
        model.SetTaggedValueAsString("TorvoRix", "DomainTagSet", "CodeGenerationPath", folder)
        Return model
    End Function

    Public Shared Function Named(Of T As IUMLModelElement)(ByVal element As T, ByVal name As String) As T
        element.Name = name
        Return element
    End Function

    Public Shared Function AddAttribute(ByVal owner As IUMLClassifier, ByVal name As String, ByVal type As String, Optional ByVal initial As String = Nothing) As IUMLAttribute
        Dim attr As IUMLAttribute = Named(Factory.CreateAttribute(owner), name)
        attr.TypeExpression = type
        attr.InitialValue = initial
        Return attr
    End Function

    ''' <summary>Parameters are given as "name:type"; a return type adds a return parameter named result.</summary>
    Public Shared Function AddOperation(ByVal owner As IUMLClassifier, ByVal name As String, ByVal returnType As String, ParamArray ByVal params As String()) As IUMLOperation
        Dim oper As IUMLOperation = Named(Factory.CreateOperation(owner), name)
        For Each param As String In params
            Named(Factory.CreateParameter(oper), param.Split(":"c)(0)).TypeExpression = param.Split(":"c)(1)
        Next
        If returnType IsNot Nothing Then
            Dim ret As IUMLParameter = Named(Factory.CreateParameter(oper), "result")
            ret.DirectionKind = UMLParameterDirectionKind.pdkReturn
            ret.TypeExpression = returnType
        End If
        Return oper
    End Function

    ''' <summary>Runs the action with an option set as the host's options dialog sets it; the earlier value comes back afterwards.</summary>
    Public Shared Function RunWithOption(ByVal key As String, ByVal value As Object, ByVal action As TorvoRixAddinMenuActionsEnum, ByVal selected As IUMLModelElement) As List(Of String)
        Dim before As Object = App.GetOptionValue("PRINEVIKJavaPlug-In", key)
        App.SetOptionValue("PRINEVIKJavaPlug-In", key, value)
        Try
            Return Run(action, selected)
        Finally
            App.SetOptionValue("PRINEVIKJavaPlug-In", key, before)
        End Try
    End Function

    Public Shared Function CodePath(ByVal model As IUMLModel) As String
        Return model.GetTaggedValueAsString("TorvoRix", "DomainTagSet", "CodeGenerationPath")
    End Function

    ''' <summary>
    ''' Runs the action with the element selected (none when Nothing). Each dialog is answered with
    ''' the given result, which closes it; the result is the text of each dialog in turn.
    ''' </summary>
    Public Shared Function Run(ByVal action As TorvoRixAddinMenuActionsEnum, ByVal selected As IUMLModelElement,
                               Optional ByVal answer As DialogResult = DialogResult.Yes) As List(Of String)
        App.SelectionManager.DeselectAll()
        If selected IsNot Nothing Then App.SelectionManager.SelectModel(selected)
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If form.Visible AndAlso form.Modal Then
                                           shown.Add(Describe(form))
                                           form.DialogResult = answer
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Dim addIn As New TorvoRixAddInClass
            addIn.InitializeAddIn()
            addIn.DoMenuAction(action)
            addIn.FinalizeAddIn()
        Finally
            timer.Dispose()
        End Try
        Return shown
    End Function

    ''' <summary>The text of a message box, or the texts of a dialog's controls.</summary>
    Private Shared Function Describe(ByVal control As Control) As String
        Dim message As Reflection.FieldInfo = control.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If message IsNot Nothing Then Return CStr(message.GetValue(control))
        Dim text As String = ""
        For Each child As Control In control.Controls
            text &= child.Text & vbLf & Describe(child)
        Next
        Return text
    End Function
End Class
