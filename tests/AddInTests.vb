<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class AddInTests

    <Fact>
    Public Sub ShowGuidShowsTheElementsGuidAndItsRegistryForm()
        Dim model As IUMLModel = Host.NewModel()
        Dim claz As IUMLClass = Host.Named(Host.Factory.CreateClass(model), "Order")

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuShowGuid, claz)

        ' The element's GUID is stored as Base64, so decoding it to bytes and building a Guid from
        ' them gives the registry form that the single dialog must also contain.
        Dim registry As New Guid(Convert.FromBase64String(claz.GetGuid()))
        Assert.Single(shown)
        Assert.Contains(claz.GetGuid(), shown(0))
        Assert.Contains(registry.ToString(), shown(0))
    End Sub

    <Fact>
    Public Sub HelpAsksTheHostToOpenTheHelpModel()
        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuHelp, Nothing)

        Assert.Equal(New String() {}, shown)
        ' Help opens no dialog, so the only sign that it worked is the project manager's file
        ' name, which must end in the help model's path.
        Assert.EndsWith("staruml-torvorix\\Help.uml", Host.App.ProjectManager.FileName)
    End Sub

    <Fact>
    Public Sub AnActionWithNothingSelectedSaysSo()
        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheck, Nothing)

        ' With nothing selected, the action shows exactly one dialog, and that dialog holds only
        ' the error text.
        Assert.Equal({"Error: Wrong element selected"}, shown)
    End Sub

End Class
